''' <summary>
''' The result of ComodoDragonOptimization: the local Default profile and its cache.
''' </summary>
Public Class DragonClass
    Public LocalProfileFolder As String
    Public FolderSize As Double
    Public LocalProfileFolderSize As String
    Public CacheFolder As String
    Public CacheFolderSize As String
    Public Version As String
End Class
