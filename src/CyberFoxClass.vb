''' <summary>
''' The result of CyberfoxOptimization, which sets the same members as Firefox.
''' </summary>
Public Class CyberFoxClass
    Inherits FirefoxClass
End Class
