''' <summary>
''' The result of MaxthonOptimization: the roaming root and the cache found under Public.
''' </summary>
Public Class MaxthonClass
    Public ProfileFolder As String
    Public FolderSize As Double
    Public ProfileFolderSize As String
    Public CacheFolder As String
    Public CacheFolderSize As String
    Public Version As String
End Class
