''' <summary>
''' The result of GoogleChromeOptimization, VivaldiOptimization and EpicOptimization: the local
''' Default profile and its three caches.
''' </summary>
Public Class GoogleChromeClass
    Public LocalProfileFolder As String
    Public FolderSize As Double
    Public LocalProfileFolderSize As String
    Public CacheFolder As String
    Public CacheFolderSize As String
    Public ApplicationCacheFolder As String
    Public ApplicationCacheFolderSize As String
    Public MediaCacheFolder As String
    Public MediaCacheFolderSize As String
    Public Version As String
End Class
