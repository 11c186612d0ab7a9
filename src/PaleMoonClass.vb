''' <summary>
''' The result of PaleMoonOptimization: the Firefox layout without crash reports or minidumps.
''' </summary>
Public Class PaleMoonClass
    Public ProfileFolder As String
    Public LocalProfileFolder As String
    Public FolderSize As Double
    Public ProfileFolderSize As String
    Public LocalProfileFolderSize As String
    Public DefaultProfile As String
    Public DefaultProfileString As String
    Public DefaultProfileFolder As String
    Public BookmarkbackupsFolder As String
    Public BookmarkbackupsSize As String
    Public CacheFolder As String
    Public CacheFolderSize As String
    Public ThumbnailFolder As String
    Public ThumbnailFolderSize As String
    Public Version As String
End Class
