''' <summary>
''' The result of GoogleChromeCanaryOptimization, which sets the same members as Chrome.
''' </summary>
Public Class GoogleChromeCanaryClass
    Inherits GoogleChromeClass
End Class
