''' <summary>
''' Measures how much disk space several browsers' profile, cache and backup folders use for the
''' current user, and reads each browser's installed executable version, returning one result object
''' per browser. Each public method builds its folder paths from the roaming and local
''' application-data folders. It checks that the main profile folder exists and returns early with
''' only the paths filled in if it does not. It then sizes each subfolder through DirectorySize and
''' passes every byte count to roundObjectSize on a filesize.filesize instance. The result object's
''' FolderSize field is scratch space that holds each raw byte count just before the rounded value
''' is stored in the matching size field. Methods for profiles.ini layouts resolve the profile
''' subfolder through IniRead, which wraps the Win32 profile-string API declared at the top;
''' IniWrite is the matching writer.
''' </summary>
Public Class optimization
    ''' <summary>
    ''' Win32 INI reader: it copies the value of Key in Section into the caller's buffer, or
    ''' lpDefault when the key is absent, and returns the number of characters copied. Auto selects
    ''' the Unicode entry point on NT-based Windows.
    ''' </summary>
    Private Declare Auto Function GetPrivateProfileString Lib "kernel32.dll" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Win32 INI writer; a zero return means failure, which IniWrite turns into False.
    ''' </summary>
    Private Declare Auto Function WritePrivateProfileString Lib "kernel32.dll" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Builds the result for a profiles.ini layout: the roaming and local roots, crash reports,
    ''' bookmark backups, minidumps, cache2 and thumbnails, plus the executable version.
    ''' SettingFolder is an optional install folder that is checked before the standard Program
    ''' Files locations.
    ''' </summary>
    Public Function FirefoxOptimization(Optional ByVal SettingFolder As String = Nothing) As FirefoxClass
        Dim ff As New FirefoxClass
        ' The roaming and local roots share the same relative path. The profile subfolder named in
        ' profiles.ini exists under both, so the cache folders below are built from
        ' LocalProfileFolder plus the same DefaultProfileString.
        ff.ProfileFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Mozilla\Firefox"
        ff.LocalProfileFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Mozilla\Firefox"
        Dim TamanhoArquivo As New filesize.filesize
        ff.FolderSize = 0.0
            ' The roaming root decides everything. When it is missing, the object is returned with
            ' only the two root paths set and every size left at its default.
            If My.Computer.FileSystem.DirectoryExists(ff.ProfileFolder) Then
                ' Sizes the whole roaming tree, so the subfolder sizes measured later are already
                ' included in this total.
                ff.FolderSize = DirectorySize(ff.ProfileFolder, True)
                ff.ProfileFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
            Else
                Return ff
            End If
        ' The local size is written straight into LocalProfileFolderSize and then replaced by its
        ' rounded form, so FolderSize stays zero across this block.
        ff.FolderSize = 0.0
        If My.Computer.FileSystem.DirectoryExists(ff.LocalProfileFolder) Then
            ff.LocalProfileFolderSize = DirectorySize(ff.LocalProfileFolder, True)
            ff.LocalProfileFolderSize = TamanhoArquivo.roundObjectSize(ff.LocalProfileFolderSize)
        Else
            ' A missing local root also ends the method here, after the roaming size has already
            ' been stored.
            Return ff
        End If

            ff.DefaultProfile = ff.ProfileFolder & "\profiles.ini"
            ' Reads Path from the first profile section. With bRaiseError False, a missing file or
            ' key yields an empty string, and DefaultProfileFolder then becomes ProfileFolder plus
            ' a trailing backslash.
            ff.DefaultProfileString = IniRead(ff.DefaultProfile, "Profile0", "Path", "", False)
            ' profiles.ini stores relative paths with forward slashes, so Profiles/ab12.default
            ' becomes Profiles\ab12.default and joins cleanly with the Windows roots.
            ff.DefaultProfileString = ff.DefaultProfileString.Replace("/", "\")
            ' The roaming copy of the profile holds the bookmark backups and minidumps measured
            ' below.
            ff.DefaultProfileFolder = ff.ProfileFolder & "\" & ff.DefaultProfileString
            ' Crash reports sit directly under the roaming root, not inside the profile.
            ff.CrashReportsFolder = ff.ProfileFolder & "\Crash Reports"
            ' DirectorySize returns 0 for a folder that does not exist, so each optional subfolder
            ' can be sized without its own existence check.
            ff.FolderSize = DirectorySize(ff.CrashReportsFolder, True)
            ff.CrashReportsSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
            ff.BookmarkbackupsFolder = ff.DefaultProfileFolder & "\bookmarkbackups"
            ff.FolderSize = DirectorySize(ff.BookmarkbackupsFolder, True)
            ff.BookmarkbackupsSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
            ff.MiniDumpsFolder = ff.DefaultProfileFolder & "\minidumps"
            ff.FolderSize = DirectorySize(ff.MiniDumpsFolder, True)
            ff.MiniDumpsSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
            ' Cache and thumbnails live under the local root and mirror the profile's relative
            ' path, e.g. LocalProfileFolder\Profiles\ab12.default\cache2.
            ff.CacheFolder = ff.LocalProfileFolder & "\" & ff.DefaultProfileString & "\cache2"
            ff.FolderSize = DirectorySize(ff.CacheFolder, True)
            ff.CacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
            ff.ThumbnailFolder = ff.LocalProfileFolder & "\" & ff.DefaultProfileString & "\Thumbnails"
            ff.FolderSize = DirectorySize(ff.ThumbnailFolder, True)
            ff.ThumbnailFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)


            Dim ArquivoEncontradoVersao As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
            ' Each candidate is tested with FileExists before GetFiles runs, so GetFiles is only
            ' called on a folder that holds the executable. The order gives SettingFolder
            ' priority, then the 32-bit Program Files folder, then the native one.
            If My.Computer.FileSystem.FileExists(SettingFolder & "\firefox.exe") Then
                ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(SettingFolder, FileIO.SearchOption.SearchTopLevelOnly, "firefox.exe")
            ElseIf My.Computer.FileSystem.FileExists(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\Mozilla Firefox\firefox.exe") Then
                ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\Mozilla Firefox", FileIO.SearchOption.SearchTopLevelOnly, "firefox.exe")
            ElseIf My.Computer.FileSystem.FileExists(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\Mozilla Firefox\firefox.exe") Then
                ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\Mozilla Firefox", FileIO.SearchOption.SearchTopLevelOnly, "firefox.exe")
            End If
            ' With SearchTopLevelOnly and an exact file name, at most one path comes back, so
            ' Item(0) is the executable. If no candidate matched, Version keeps its default.
            If ArquivoEncontradoVersao IsNot Nothing AndAlso ArquivoEncontradoVersao.Count > 0 Then
                ' FileVersion is the version string from the file's version resource, and it is
                ' Nothing when the file has none.
                Dim FileInfoVersao As FileVersionInfo = FileVersionInfo.GetVersionInfo(ArquivoEncontradoVersao.Item(0))
                ff.Version = FileInfoVersao.FileVersion
            End If

            Return ff
    End Function

    ''' <summary>
    ''' Follows the same pattern for a layout without profiles.ini: Cache and Media Cache sit
    ''' directly under the local root. It also sums the size of leftover version folders in the
    ''' install directory.
    ''' </summary>
    Public Function OperaOptimization(Optional ByVal SettingFolder As String = Nothing) As OperaClass
        Dim ff As New OperaClass
        ff.ProfileFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Opera Software\Opera Stable"
        ff.LocalProfileFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Opera Software\Opera Stable"
        Dim TamanhoArquivo As New filesize.filesize
        ff.FolderSize = 0.0
        If My.Computer.FileSystem.DirectoryExists(ff.ProfileFolder) Then
            ff.FolderSize = DirectorySize(ff.ProfileFolder, True)
            ff.ProfileFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        Else
            Return ff
        End If
        ff.FolderSize = 0.0
        If My.Computer.FileSystem.DirectoryExists(ff.LocalProfileFolder) Then
            ff.LocalProfileFolderSize = DirectorySize(ff.LocalProfileFolder, True)
            ff.LocalProfileFolderSize = TamanhoArquivo.roundObjectSize(ff.LocalProfileFolderSize)
        Else
            Return ff
        End If

        ' Both caches are under the local root only; the roaming root is measured only as a whole.
        ff.CacheFolder = ff.LocalProfileFolder & "\Cache"
        ff.FolderSize = DirectorySize(ff.CacheFolder, True)
        ff.CacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ff.MediaCacheFolder = ff.LocalProfileFolder & "\Media Cache"
        ff.FolderSize = DirectorySize(ff.MediaCacheFolder, True)
        ff.MediaCacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)

        Dim ArquivoEncontradoVersao As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
        If My.Computer.FileSystem.FileExists(SettingFolder & "\opera.exe") Then
            ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(SettingFolder, FileIO.SearchOption.SearchTopLevelOnly, "opera.exe")
        Else
            ' The fallback searches the 32-bit install folder recursively, because the executable
            ' can sit inside per-version subfolders as well as at the top.
            ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\Opera", FileIO.SearchOption.SearchAllSubDirectories, "opera.exe")
        End If
        If ArquivoEncontradoVersao IsNot Nothing AndAlso ArquivoEncontradoVersao.Count > 0 Then
            ' A recursive search can return several copies of the executable, and the last path in
            ' the returned collection supplies the version.
            Dim FileInfoVersao As FileVersionInfo = FileVersionInfo.GetVersionInfo(ArquivoEncontradoVersao.Item(ArquivoEncontradoVersao.Count - 1))
            ff.Version = FileInfoVersao.FileVersion

        End If
        'old_history
        Dim ArquivoEncontradoOldHistory As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetDirectories(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\Opera", FileIO.SearchOption.SearchTopLevelOnly)
        ' Every top-level folder of the install directory is a candidate leftover. This listing
        ' ignores SettingFolder.
        For Each OldHistoryFolder In ArquivoEncontradoOldHistory
            ' Keeps folders whose full path contains neither old_status nor the current version
            ' string. With Version 40.0.1, for example, ...\40.0.1 is skipped and ...\39.0.5 is
            ' added; any other folder that matches neither text is added too.
            If Not OldHistoryFolder.Contains("old_status") And Not OldHistoryFolder.Contains(ff.Version) Then
                ff.OldVersions.Add(OldHistoryFolder)

            End If
        Next
        ' FolderSize is reset and then accumulates across all kept folders, so OldVersionsSize is
        ' one rounded total. For example, 120 MB plus 95 MB is passed as a single byte count. With
        ' no kept folders, OldVersionsSize keeps its default.
        If ff.OldVersions.Count > 0 Then
            ff.FolderSize = 0.0
            For i = 0 To ff.OldVersions.Count - 1
                ' Each DirectorySize call is recursive, so nested files inside a leftover folder
                ' count too.
                ff.FolderSize = ff.FolderSize + DirectorySize(ff.OldVersions.Item(i), True)
            Next
            ff.OldVersionsSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        End If

        Return ff

    End Function
    ''' <summary>
    ''' Uses the same profiles.ini pattern as the first method, without crash reports and minidumps.
    ''' The version lookup is wrapped so that a failure there cannot discard the sizes already
    ''' measured.
    ''' </summary>
    Public Function PaleMoonOptimization(Optional ByVal SettingFolder As String = Nothing) As PaleMoonClass
        Dim ff As New PaleMoonClass
        ff.ProfileFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Moonchild Productions\Pale Moon"
        ff.LocalProfileFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Moonchild Productions\Pale Moon"
        Dim TamanhoArquivo As New filesize.filesize
        ff.FolderSize = 0.0
        If My.Computer.FileSystem.DirectoryExists(ff.ProfileFolder) Then
            ff.FolderSize = DirectorySize(ff.ProfileFolder, True)
            ff.ProfileFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        Else
            Return ff
        End If
        ff.FolderSize = 0.0
        If My.Computer.FileSystem.DirectoryExists(ff.LocalProfileFolder) Then
            ff.LocalProfileFolderSize = DirectorySize(ff.LocalProfileFolder, True)
            ff.LocalProfileFolderSize = TamanhoArquivo.roundObjectSize(ff.LocalProfileFolderSize)
        Else
            Return ff
        End If

        ff.DefaultProfile = ff.ProfileFolder & "\profiles.ini"
        ' Path in section Profile0 drives all three profile-relative folders below. An empty
        ' result points them at subfolders of the roots themselves.
        ff.DefaultProfileString = IniRead(ff.DefaultProfile, "Profile0", "Path", "", False)
        ff.DefaultProfileString = ff.DefaultProfileString.Replace("/", "\")
        ff.DefaultProfileFolder = ff.ProfileFolder & "\" & ff.DefaultProfileString
        ff.BookmarkbackupsFolder = ff.DefaultProfileFolder & "\bookmarkbackups"
        ff.FolderSize = DirectorySize(ff.BookmarkbackupsFolder, True)
        ff.BookmarkbackupsSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ff.CacheFolder = ff.LocalProfileFolder & "\" & ff.DefaultProfileString & "\cache2"
        ff.FolderSize = DirectorySize(ff.CacheFolder, True)
        ff.CacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ff.ThumbnailFolder = ff.LocalProfileFolder & "\" & ff.DefaultProfileString & "\Thumbnails"
        ff.FolderSize = DirectorySize(ff.ThumbnailFolder, True)
        ff.ThumbnailFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)

        ' Any exception from the lookup, for instance GetFiles on an install folder that does not
        ' exist, is swallowed and leaves Version unset.
        Try
            Dim ArquivoEncontradoVersao As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
            If My.Computer.FileSystem.FileExists(SettingFolder & "\palemoon.exe") Then
                ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(SettingFolder, FileIO.SearchOption.SearchTopLevelOnly, "palemoon.exe")
            Else
                ' This fallback looks only in the native Program Files folder, not the 32-bit one.
                ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\Pale Moon", FileIO.SearchOption.SearchTopLevelOnly, "palemoon.exe")
            End If
            If ArquivoEncontradoVersao IsNot Nothing AndAlso ArquivoEncontradoVersao.Count > 0 Then
                Dim FileInfoVersao As FileVersionInfo = FileVersionInfo.GetVersionInfo(ArquivoEncontradoVersao.Item(0))
                ff.Version = FileInfoVersao.FileVersion
            End If
        Catch ex As Exception

        End Try
        Return ff
    End Function

    ''' <summary>
    ''' Uses the same profiles.ini pattern, except that the local cache subfolder is named Cache
    ''' rather than cache2.
    ''' </summary>
    Public Function ComodoIceDragonOptimization(Optional ByVal SettingFolder As String = Nothing) As IceDragonClass
        Dim ff As New IceDragonClass
        ff.ProfileFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Comodo\IceDragon"
        ff.LocalProfileFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Comodo\IceDragon"
        Dim TamanhoArquivo As New filesize.filesize
        ff.FolderSize = 0.0
        If My.Computer.FileSystem.DirectoryExists(ff.ProfileFolder) Then
            ff.FolderSize = DirectorySize(ff.ProfileFolder, True)
            ff.ProfileFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        Else
            Return ff
        End If
        ff.FolderSize = 0.0
        If My.Computer.FileSystem.DirectoryExists(ff.LocalProfileFolder) Then
            ff.LocalProfileFolderSize = DirectorySize(ff.LocalProfileFolder, True)
            ff.LocalProfileFolderSize = TamanhoArquivo.roundObjectSize(ff.LocalProfileFolderSize)
        Else
            Return ff
        End If

        ff.DefaultProfile = ff.ProfileFolder & "\profiles.ini"
        ff.DefaultProfileString = IniRead(ff.DefaultProfile, "Profile0", "Path", "", False)
        ff.DefaultProfileString = ff.DefaultProfileString.Replace("/", "\")
        ff.DefaultProfileFolder = ff.ProfileFolder & "\" & ff.DefaultProfileString
        ff.BookmarkbackupsFolder = ff.DefaultProfileFolder & "\bookmarkbackups"
        ff.FolderSize = DirectorySize(ff.BookmarkbackupsFolder, True)
        ff.BookmarkbackupsSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ff.CacheFolder = ff.LocalProfileFolder & "\" & ff.DefaultProfileString & "\Cache"
        ff.FolderSize = DirectorySize(ff.CacheFolder, True)
        ff.CacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ff.ThumbnailFolder = ff.LocalProfileFolder & "\" & ff.DefaultProfileString & "\Thumbnails"
        ff.FolderSize = DirectorySize(ff.ThumbnailFolder, True)
        ff.ThumbnailFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ' This lookup has no Try and no FileExists check on the fallback folder, so an exception
        ' from GetFiles there reaches the caller.
        Dim ArquivoEncontradoVersao As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
        If My.Computer.FileSystem.FileExists(SettingFolder & "\icedragon.exe") Then
            ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(SettingFolder, FileIO.SearchOption.SearchTopLevelOnly, "icedragon.exe")
        Else
            ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\Comodo\IceDragon", FileIO.SearchOption.SearchTopLevelOnly, "icedragon.exe")
        End If
        If ArquivoEncontradoVersao IsNot Nothing AndAlso ArquivoEncontradoVersao.Count > 0 Then
            Dim FileInfoVersao As FileVersionInfo = FileVersionInfo.GetVersionInfo(ArquivoEncontradoVersao.Item(0))
            ff.Version = FileInfoVersao.FileVersion
        End If
        Return ff
    End Function
    ''' <summary>
    ''' Handles a single-root layout: only the local Default user-data folder is measured, so
    ''' ProfileFolder and its size stay at their defaults.
    ''' </summary>
    Public Function ComodoDragonOptimization(Optional ByVal SettingFolder As String = Nothing) As DragonClass
        Dim ff As New DragonClass

        ff.LocalProfileFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Comodo\Dragon\User Data\Default"
        Dim TamanhoArquivo As New filesize.filesize
        ff.FolderSize = 0.0
        ' A missing Default folder returns the object with only LocalProfileFolder set.
        If My.Computer.FileSystem.DirectoryExists(ff.LocalProfileFolder) Then
            ff.FolderSize = DirectorySize(ff.LocalProfileFolder, True)
            ff.LocalProfileFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        Else
            Return ff
        End If
        ff.CacheFolder = ff.LocalProfileFolder & "\Cache"
        ff.FolderSize = DirectorySize(ff.CacheFolder, True)
        ff.CacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)

        Dim ArquivoEncontradoVersao As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
        If My.Computer.FileSystem.FileExists(SettingFolder & "\dragon.exe") Then
            ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(SettingFolder, FileIO.SearchOption.SearchTopLevelOnly, "dragon.exe")
        Else
            ' The fallback is the 32-bit Program Files folder only, and like the previous method
            ' it is not wrapped in a Try.
            ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\Comodo\Dragon", FileIO.SearchOption.SearchTopLevelOnly, "dragon.exe")
        End If
        If ArquivoEncontradoVersao IsNot Nothing AndAlso ArquivoEncontradoVersao.Count > 0 Then
            Dim FileInfoVersao As FileVersionInfo = FileVersionInfo.GetVersionInfo(ArquivoEncontradoVersao.Item(0))
            ff.Version = FileInfoVersao.FileVersion
        End If

        Return ff
    End Function
    ''' <summary>
    ''' Handles a roaming-only layout in which the cache is found inside the last subfolder of the
    ''' profile's Public folder.
    ''' </summary>
    Public Function MaxthonOptimization(Optional ByVal SettingFolder As String = Nothing) As MaxthonClass
        Dim ff As New MaxthonClass
        ' The trailing backslash is relied on below, where Public\ is appended without a
        ' separator.
        ff.ProfileFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Maxthon3\"

        Dim TamanhoArquivo As New filesize.filesize
        ff.FolderSize = 0.0
        If My.Computer.FileSystem.DirectoryExists(ff.ProfileFolder) Then
            ff.FolderSize = DirectorySize(ff.ProfileFolder, True)
            ff.ProfileFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        Else
            Return ff
        End If
        ' GetDirectories lists the subfolders of Public and Last takes the final entry, which then
        ' gets \Cache\ appended, e.g. ...\Public\abc\Cache\.
        ff.CacheFolder = My.Computer.FileSystem.GetDirectories(ff.ProfileFolder & "Public\").Last & "\Cache\"
        ' If that subfolder has no Cache folder, DirectorySize reports 0.
        ff.FolderSize = DirectorySize(ff.CacheFolder, True)
        ff.CacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        Dim ArquivoEncontradoVersao As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
        If My.Computer.FileSystem.FileExists(SettingFolder & "\Maxthon.exe") Then
            ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(SettingFolder, FileIO.SearchOption.SearchTopLevelOnly, "Maxthon.exe")
        Else
            ' The fallback looks in the Bin subfolder of the 32-bit install folder.
            ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\Maxthon\Bin", FileIO.SearchOption.SearchTopLevelOnly, "Maxthon.exe")
        End If
        If ArquivoEncontradoVersao IsNot Nothing AndAlso ArquivoEncontradoVersao.Count > 0 Then
            Dim FileInfoVersao As FileVersionInfo = FileVersionInfo.GetVersionInfo(ArquivoEncontradoVersao.Item(0))
            ff.Version = FileInfoVersao.FileVersion
        End If
        Return ff
    End Function
    ''' <summary>
    ''' Handles the User Data\Default layout: three caches under the single local root, plus the
    ''' executable's version.
    ''' </summary>
    Public Function GoogleChromeOptimization(Optional ByVal SettingFolder As String = Nothing) As GoogleChromeClass
        Dim ff As New GoogleChromeClass
        ff.LocalProfileFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Google\Chrome\User Data\Default"
        Dim TamanhoArquivo As New filesize.filesize
        ff.FolderSize = 0.0
        If My.Computer.FileSystem.DirectoryExists(ff.LocalProfileFolder) Then
            ff.FolderSize = DirectorySize(ff.LocalProfileFolder, True)
            ff.LocalProfileFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        Else
            Return ff
        End If
        ff.CacheFolder = ff.LocalProfileFolder & "\Cache"
        ff.FolderSize = DirectorySize(ff.CacheFolder, True)
        ff.CacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ' The application cache is nested one level deeper, in Application Cache\Cache.
        ff.ApplicationCacheFolder = ff.LocalProfileFolder & "\Application Cache\Cache"
        ff.FolderSize = DirectorySize(ff.ApplicationCacheFolder, True)
        ff.ApplicationCacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ff.MediaCacheFolder = ff.LocalProfileFolder & "\Media Cache"
        ff.FolderSize = DirectorySize(ff.MediaCacheFolder, True)
        ff.MediaCacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)


        Dim ArquivoEncontradoVersao As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
        If My.Computer.FileSystem.FileExists(SettingFolder & "\chrome.exe") Then
            ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(SettingFolder, FileIO.SearchOption.SearchTopLevelOnly, "chrome.exe")
        Else
            ' Without a FileExists check on this folder, a GetFiles failure here propagates to the
            ' caller.
            ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\Google\Chrome\Application", FileIO.SearchOption.SearchTopLevelOnly, "chrome.exe")
        End If
        If ArquivoEncontradoVersao IsNot Nothing AndAlso ArquivoEncontradoVersao.Count > 0 Then
            Dim FileInfoVersao As FileVersionInfo = FileVersionInfo.GetVersionInfo(ArquivoEncontradoVersao.Item(0))
            ff.Version = FileInfoVersao.FileVersion
        End If

        Return ff
    End Function
    ''' <summary>
    ''' Same steps as the previous method, for a side-by-side install under a different local
    ''' folder.
    ''' </summary>
    Public Function GoogleChromeCanaryOptimization(Optional ByVal SettingFolder As String = Nothing) As GoogleChromeCanaryClass
        Dim ff As New GoogleChromeCanaryClass
        ff.LocalProfileFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Google\Chrome SxS\User Data\Default"
        Dim TamanhoArquivo As New filesize.filesize
        ff.FolderSize = 0.0
        If My.Computer.FileSystem.DirectoryExists(ff.LocalProfileFolder) Then
            ff.FolderSize = DirectorySize(ff.LocalProfileFolder, True)
            ff.LocalProfileFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        Else
            Return ff
        End If
        ff.CacheFolder = ff.LocalProfileFolder & "\Cache"
        ff.FolderSize = DirectorySize(ff.CacheFolder, True)
        ff.CacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ff.ApplicationCacheFolder = ff.LocalProfileFolder & "\Application Cache\Cache"
        ff.FolderSize = DirectorySize(ff.ApplicationCacheFolder, True)
        ff.ApplicationCacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ff.MediaCacheFolder = ff.LocalProfileFolder & "\Media Cache"
        ff.FolderSize = DirectorySize(ff.MediaCacheFolder, True)
        ff.MediaCacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)


        Dim ArquivoEncontradoVersao As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
        If My.Computer.FileSystem.FileExists(SettingFolder & "\chrome.exe") Then
            ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(SettingFolder, FileIO.SearchOption.SearchTopLevelOnly, "chrome.exe")
        Else
            ' The fallback executable is looked up under the per-user local application-data
            ' folder rather than Program Files, which matches a per-user install.
            ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Google\Chrome SxS\Application", FileIO.SearchOption.SearchTopLevelOnly, "chrome.exe")
        End If
        If ArquivoEncontradoVersao IsNot Nothing AndAlso ArquivoEncontradoVersao.Count > 0 Then
            Dim FileInfoVersao As FileVersionInfo = FileVersionInfo.GetVersionInfo(ArquivoEncontradoVersao.Item(0))
            ff.Version = FileInfoVersao.FileVersion
        End If


        Return ff
    End Function
    ''' <summary>
    ''' Mirrors the first method step for step, with its own roots and executable name.
    ''' </summary>
    Public Function CyberfoxOptimization(Optional ByVal SettingFolder As String = Nothing) As CyberFoxClass
        Dim ff As New CyberFoxClass
        ff.ProfileFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\8pecxstudios\Cyberfox"

        ff.LocalProfileFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\8pecxstudios\Cyberfox"
        Dim TamanhoArquivo As New filesize.filesize
        ff.FolderSize = 0.0
        If My.Computer.FileSystem.DirectoryExists(ff.ProfileFolder) Then
            ff.FolderSize = DirectorySize(ff.ProfileFolder, True)
            ff.ProfileFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        Else
            Return ff

        End If
        ff.FolderSize = 0.0
        If My.Computer.FileSystem.DirectoryExists(ff.LocalProfileFolder) Then
            ff.LocalProfileFolderSize = DirectorySize(ff.LocalProfileFolder, True)
            ff.LocalProfileFolderSize = TamanhoArquivo.roundObjectSize(ff.LocalProfileFolderSize)
        Else
            Return ff
        End If


        ' Profile resolution works as in the first method, including the empty-path case when
        ' profiles.ini or its key is missing.
        ff.DefaultProfile = ff.ProfileFolder & "\profiles.ini"
        ff.DefaultProfileString = IniRead(ff.DefaultProfile, "Profile0", "Path", "", False)
        ff.DefaultProfileString = ff.DefaultProfileString.Replace("/", "\")


        ff.DefaultProfileFolder = ff.ProfileFolder & "\" & ff.DefaultProfileString
        ff.CrashReportsFolder = ff.ProfileFolder & "\Crash Reports"
        ff.FolderSize = DirectorySize(ff.CrashReportsFolder, True)
        ff.CrashReportsSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ff.BookmarkbackupsFolder = ff.DefaultProfileFolder & "\bookmarkbackups"
        ff.FolderSize = DirectorySize(ff.BookmarkbackupsFolder, True)
        ff.BookmarkbackupsSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ff.MiniDumpsFolder = ff.DefaultProfileFolder & "\minidumps"
        ff.FolderSize = DirectorySize(ff.MiniDumpsFolder, True)
        ff.MiniDumpsSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ff.CacheFolder = ff.LocalProfileFolder & "\" & ff.DefaultProfileString & "\cache2"
        ff.FolderSize = DirectorySize(ff.CacheFolder, True)
        ff.CacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ff.ThumbnailFolder = ff.LocalProfileFolder & "\" & ff.DefaultProfileString & "\Thumbnails"
        ff.FolderSize = DirectorySize(ff.ThumbnailFolder, True)
        ff.ThumbnailFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)

        Dim ArquivoEncontradoVersao As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
        ' Uses the same three-step lookup as the first method, with an existence check before each
        ' GetFiles.
        If My.Computer.FileSystem.FileExists(SettingFolder & "\Cyberfox.exe") Then
            ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(SettingFolder, FileIO.SearchOption.SearchTopLevelOnly, "Cyberfox.exe")
        ElseIf My.Computer.FileSystem.FileExists(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\Cyberfox\Cyberfox.exe") Then
            ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\Cyberfox", FileIO.SearchOption.SearchTopLevelOnly, "Cyberfox.exe")
        ElseIf My.Computer.FileSystem.FileExists(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\Cyberfox\Cyberfox.exe") Then
            ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\Cyberfox", FileIO.SearchOption.SearchTopLevelOnly, "Cyberfox.exe")
        End If
        If ArquivoEncontradoVersao IsNot Nothing AndAlso ArquivoEncontradoVersao.Count > 0 Then
            Dim FileInfoVersao As FileVersionInfo = FileVersionInfo.GetVersionInfo(ArquivoEncontradoVersao.Item(0))
            ff.Version = FileInfoVersao.FileVersion
        End If
        Return ff
    End Function

    ''' <summary>
    ''' Reuses GoogleChromeClass because the folders follow the same User Data\Default structure;
    ''' only the roots and the executable name differ.
    ''' </summary>
    Public Function VivaldiOptimization(Optional ByVal SettingFolder As String = Nothing) As GoogleChromeClass
        Dim ff As New GoogleChromeClass
        ff.LocalProfileFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Vivaldi\User Data\Default"
        Dim TamanhoArquivo As New filesize.filesize
        ff.FolderSize = 0.0
        If My.Computer.FileSystem.DirectoryExists(ff.LocalProfileFolder) Then
            ff.FolderSize = DirectorySize(ff.LocalProfileFolder, True)
            ff.LocalProfileFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        Else
            Return ff
        End If
        ff.CacheFolder = ff.LocalProfileFolder & "\Cache"
        ff.FolderSize = DirectorySize(ff.CacheFolder, True)
        ff.CacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ff.ApplicationCacheFolder = ff.LocalProfileFolder & "\Application Cache\Cache"
        ff.FolderSize = DirectorySize(ff.ApplicationCacheFolder, True)
        ff.ApplicationCacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ff.MediaCacheFolder = ff.LocalProfileFolder & "\Media Cache"
        ff.FolderSize = DirectorySize(ff.MediaCacheFolder, True)
        ff.MediaCacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ' Wrapped in a Try as in the third method, so the object is still returned with its sizes
        ' when the lookup fails.
        Try
            Dim ArquivoEncontradoVersao As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
            If My.Computer.FileSystem.FileExists(SettingFolder & "\vivaldi.exe") Then
                ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(SettingFolder, FileIO.SearchOption.SearchTopLevelOnly, "vivaldi.exe")
            Else
                ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\Vivaldi\Application", FileIO.SearchOption.SearchTopLevelOnly, "vivaldi.exe")
            End If
            If ArquivoEncontradoVersao IsNot Nothing AndAlso ArquivoEncontradoVersao.Count > 0 Then
                Dim FileInfoVersao As FileVersionInfo = FileVersionInfo.GetVersionInfo(ArquivoEncontradoVersao.Item(0))

                ff.Version = FileInfoVersao.FileVersion
            End If
        Catch ex As Exception

        End Try

        Return ff
    End Function

    ''' <summary>
    ''' Also returns GoogleChromeClass for the shared layout; its install fallback is per-user,
    ''' under local application data.
    ''' </summary>
    Public Function EpicOptimization(Optional ByVal SettingFolder As String = Nothing) As GoogleChromeClass
        Dim ff As New GoogleChromeClass
        ff.LocalProfileFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Epic Privacy Browser\User Data\Default"
        Dim TamanhoArquivo As New filesize.filesize
        ff.FolderSize = 0.0
        If My.Computer.FileSystem.DirectoryExists(ff.LocalProfileFolder) Then
            ff.FolderSize = DirectorySize(ff.LocalProfileFolder, True)
            ff.LocalProfileFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        Else
            Return ff
        End If
        ff.CacheFolder = ff.LocalProfileFolder & "\Cache"
        ff.FolderSize = DirectorySize(ff.CacheFolder, True)
        ff.CacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ff.ApplicationCacheFolder = ff.LocalProfileFolder & "\Application Cache\Cache"
        ff.FolderSize = DirectorySize(ff.ApplicationCacheFolder, True)
        ff.ApplicationCacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        ff.MediaCacheFolder = ff.LocalProfileFolder & "\Media Cache"
        ff.FolderSize = DirectorySize(ff.MediaCacheFolder, True)
        ff.MediaCacheFolderSize = TamanhoArquivo.roundObjectSize(ff.FolderSize)
        Try
            Dim ArquivoEncontradoVersao As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
            If My.Computer.FileSystem.FileExists(SettingFolder & "\epic.exe") Then
                ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(SettingFolder, FileIO.SearchOption.SearchTopLevelOnly, "epic.exe")
            Else
                ' Looks beside the profile data in local application data instead of Program
                ' Files.
                ArquivoEncontradoVersao = My.Computer.FileSystem.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Epic Privacy Browser\Application", FileIO.SearchOption.SearchTopLevelOnly, "epic.exe")
            End If
            If ArquivoEncontradoVersao IsNot Nothing AndAlso ArquivoEncontradoVersao.Count > 0 Then
                Dim FileInfoVersao As FileVersionInfo = FileVersionInfo.GetVersionInfo(ArquivoEncontradoVersao.Item(0))

                ff.Version = FileInfoVersao.FileVersion
            End If


        Catch ex As Exception

        End Try
        Return ff
    End Function

    ''' <summary>
    ''' Returns the total byte length of the files in sPath, and of every subfolder when bRecursive
    ''' is True, using depth-first recursion. Any exception, including a missing or inaccessible
    ''' folder, makes that call return 0.
    ''' </summary>
    Private Function DirectorySize(ByVal sPath As String, ByVal bRecursive As Boolean) As Long
        Dim lDirSize As Long = 0
        ' Creating a DirectoryInfo does not touch the disk, so a nonexistent path only fails at
        ' GetFiles, inside the Try.
        Dim sFolderInfo As New IO.DirectoryInfo(sPath)
        Try
            ' Only direct files are summed here. Files of 100 and 250 bytes plus a subfolder
            ' totalling 650 bytes give 1000.
            For Each sFile As IO.FileInfo In sFolderInfo.GetFiles()
                lDirSize += sFile.Length
            Next
            If bRecursive Then
                For Each sDir As IO.DirectoryInfo In sFolderInfo.GetDirectories()
                    ' Each recursive call has its own Try, so an unreadable subfolder contributes
                    ' 0 while its siblings are still counted. An exception at this level, by
                    ' contrast, turns this whole level's total into 0.
                    lDirSize += DirectorySize(sDir.FullName, True)
                Next
            End If
            Return lDirSize
        Catch ex As IO.FileNotFoundException
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the value of Key in Section of Filename, or lpDefault when the key or file is
    ''' absent. The 255-character buffer caps the result, and the API truncates longer values.
    ''' </summary>
    Friend Overloads Function IniRead(ByVal Filename As String, ByVal Section As String, ByVal Key As String, Optional ByVal lpDefault As String = "", Optional ByVal bRaiseError As Boolean = False) As String
        ' Pre-filled buffer that the API writes into; its length is passed as nSize.
        Dim sBuffer As String = New String(" "c, 255)
        Dim lLenRes As Integer = GetPrivateProfileString(Section, Key, lpDefault, sBuffer, sBuffer.Length, Filename)
        ' A zero count can mean an empty value, an empty default, or a missing file or key, so an
        ' exception is raised only when the caller opts in. The message depends on whether the
        ' file exists.
        If lLenRes = 0 AndAlso bRaiseError Then
            Throw New Exception(If(IO.File.Exists(Filename), "La sezione o la chiave sono errate oppure l'accesso al file non è consentito", "Impossibile aprire il file INI" & Filename))
        End If
        ' Keeps only the characters the API reported and drops the space padding, so a
        ' 20-character value returns exactly those 20.
        Return sBuffer.Substring(0, lLenRes)
    End Function

    ''' <summary>
    ''' Writes Value to Key in Section; the Win32 call creates the file, section or key when absent.
    ''' It returns False on failure, or throws instead when bRaiseError is True.
    ''' </summary>
    Friend Overloads Function IniWrite(ByVal Filename As String, ByVal Section As String, ByVal Key As String, ByVal Value As String, Optional ByVal bRaiseError As Boolean = False) As Boolean
        Dim lResult As Integer = WritePrivateProfileString(Section, Key, Value, Filename)
        If lResult = 0 And bRaiseError Then
            Throw New Exception(If(IO.File.Exists(Filename), "Accesso al file non consentito", "Impossibile aprire il file INI" & Filename))
        End If
        ' IIf yields an Object that is converted to Boolean on return; any nonzero API result
        ' means success.
        Return IIf(lResult = 0, False, True)
    End Function


End Class
