''' <summary>
''' The result of FirefoxOptimization. Sizes hold what roundObjectSize returns, and FolderSize is
''' the scratch byte count reused for each measurement.
''' </summary>
Public Class FirefoxClass
    Public ProfileFolder As String
    Public LocalProfileFolder As String
    Public FolderSize As Double
    Public ProfileFolderSize As String
    Public LocalProfileFolderSize As String
    Public DefaultProfile As String
    Public DefaultProfileString As String
    Public DefaultProfileFolder As String
    Public CrashReportsFolder As String
    Public CrashReportsSize As String
    Public BookmarkbackupsFolder As String
    Public BookmarkbackupsSize As String
    Public MiniDumpsFolder As String
    Public MiniDumpsSize As String
    Public CacheFolder As String
    Public CacheFolderSize As String
    Public ThumbnailFolder As String
    Public ThumbnailFolderSize As String
    Public Version As String
End Class
