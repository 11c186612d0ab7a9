''' <summary>
''' The result of OperaOptimization. OldVersions lists the install's old version folders, and
''' OldVersionsSize is their rounded total.
''' </summary>
Public Class OperaClass
    Public ProfileFolder As String
    Public LocalProfileFolder As String
    Public FolderSize As Double
    Public ProfileFolderSize As String
    Public LocalProfileFolderSize As String
    Public CacheFolder As String
    Public CacheFolderSize As String
    Public MediaCacheFolder As String
    Public MediaCacheFolderSize As String
    Public Version As String
    Public OldVersions As New List(Of String)
    Public OldVersionsSize As String
End Class
