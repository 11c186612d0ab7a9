''' <summary>
''' The result of ComodoIceDragonOptimization, which sets the same members as Pale Moon.
''' </summary>
Public Class IceDragonClass
    Inherits PaleMoonClass
End Class
