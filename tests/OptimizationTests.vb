''' <summary>
''' Each test makes a browser's folders under temporary roaming and local roots, which
''' XDG_CONFIG_HOME and XDG_DATA_HOME point at, and an install folder holding a copy of this
''' assembly (FileVersion 1.2.3.4) under the browser's executable name.
''' </summary>
Public Class OptimizationTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets a fresh random folder under the temp path, so the roaming, local and
    ''' install roots below never collide with leftovers from an earlier test.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Roaming As String = Root & "/roaming"
    Private ReadOnly Local As String = Root & "/local"
    Private ReadOnly Install As String = Root & "/install"

    Public Sub New()
        ' .NET on Unix resolves the roaming and local application-data special folders from these
        ' two variables. That sends every browser lookup into this test's Root instead of the real
        ' user profile, and the variables stay set for the whole process.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Roaming)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Local)
        ' Only the install folder is made up front. The profile roots stay absent until a test
        ' builds them, which lets MissingProfileFoldersReturnThePathsAlone see them missing.
        Directory.CreateDirectory(Install)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Recursive delete removes every profile file and copied executable made under Root. The
        ' /Opera tree is outside Root, so its test deletes it separately.
        Directory.Delete(Root, True)
    End Sub

    ''' <summary>
    ''' Writes a file of exactly Bytes zero bytes, creating its parent folders first. The sizes the
    ''' tests expect are therefore plain sums of these Bytes arguments.
    ''' </summary>
    Private Shared Sub MakeFile(ByVal FileName As String, ByVal Bytes As Integer)
        Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        ' New Byte(Bytes - 1) {} declares an upper bound, so it holds Bytes elements. For example,
        ' 1536 gives 1536 bytes, and 0 gives an empty array.
        File.WriteAllBytes(FileName, New Byte(Bytes - 1) {})
    End Sub

    Private Sub MakeExecutable(ByVal Name As String)
        ' The file name must be the executable the optimization method looks for in SettingFolder.
        ' Otherwise Version would not be read from this copy.
        File.Copy(GetType(OptimizationTests).Assembly.Location, Install & "/" & Name)
    End Sub

    ''' <summary>
    ''' A Chrome-style Default profile: 1.5 KB of cache, 2 KB of application cache one level down
    ''' and 512 bytes of media cache.
    ''' </summary>
    Private Sub MakeChromeProfile(ByVal Profile As String)
        ' Together the three files total 1536 + 2048 + 512 = 4096 bytes. That is why
        ' CheckChromeResult expects "4 KB" for the whole Default profile.
        MakeFile(Profile & "\Cache\data_1", 1536)
        MakeFile(Profile & "\Application Cache\Cache\index\data_2", 2048)
        MakeFile(Profile & "\Media Cache\data_3", 512)
    End Sub

    ''' <summary>
    ''' Takes GoogleChromeClass, so it also checks the GoogleChromeCanaryClass result, which
    ''' inherits every member it reads.
    ''' </summary>
    Private Shared Sub CheckChromeResult(ByVal Profile As String, ByVal ff As GoogleChromeClass)
        Assert.Equal(Profile, ff.LocalProfileFolder)
        ' The profile holds 4096 bytes, and 4096 / 1024 = 4 gives "4 KB". The application cache is
        ' checked one level down at Application Cache\Cache, where its 2048 bytes give "2 KB".
        Assert.Equal("4 KB", ff.LocalProfileFolderSize)
        Assert.Equal(Profile & "\Cache", ff.CacheFolder)
        Assert.Equal("1.5 KB", ff.CacheFolderSize)
        Assert.Equal(Profile & "\Application Cache\Cache", ff.ApplicationCacheFolder)
        Assert.Equal("2 KB", ff.ApplicationCacheFolderSize)
        Assert.Equal(Profile & "\Media Cache", ff.MediaCacheFolder)
        Assert.Equal("512 bytes", ff.MediaCacheFolderSize)
        Assert.Equal("1.2.3.4", ff.Version)
    End Sub

    ''' <summary>
    ''' A Firefox-style pair of roots. profiles.ini names Profiles/x.default in Profile0 after
    ''' another profile, and is padded with blanks to 1 KB. The roaming root holds 7.5 KB in all and
    ''' the local one 4.5 KB, with the cache folder named CacheName.
    ''' </summary>
    Private Sub MakeFirefoxProfile(ByVal RoamingRoot As String, ByVal LocalRoot As String, ByVal CacheName As String)
        Directory.CreateDirectory(RoamingRoot)
        ' Profile1 comes first with its own Path line, so the code under test must take the Path
        ' from the Profile0 section rather than the first Path in the file. PadRight(1024) makes
        ' the text 1024 ASCII characters, so the file counts as 1024 bytes in the roaming total.
        File.WriteAllText(RoamingRoot & "\profiles.ini", ("[General]" & vbLf & "StartWithLastProfile=1" & vbLf & "[Profile1]" & vbLf & "Path=Profiles/other" & vbLf &
                          "[Profile0]" & vbLf & "Name=default" & vbLf & "IsRelative=1" & vbLf & "Path=Profiles/x.default" & vbLf).PadRight(1024))
        MakeFile(RoamingRoot & "\Crash Reports\pending\a.dmp", 2048)
        MakeFile(RoamingRoot & "\Profiles\x.default\bookmarkbackups\a.jsonlz4", 3072)
        MakeFile(RoamingRoot & "\Profiles\x.default\minidumps\a.dmp", 1536)
        ' CacheName varies only the local cache folder's name, which is "Cache" for IceDragon and
        ' "cache2" for the Firefox-style browsers.
        MakeFile(LocalRoot & "\Profiles\x.default\" & CacheName & "\entries\a", 4096)
        MakeFile(LocalRoot & "\Profiles\x.default\Thumbnails\a.png", 512)
    End Sub

    ''' <summary>
    ''' Roaming is 1024 + 2048 + 3072 + 1536 = 7680 bytes, or "7.5 KB". Local is 4096 + 512 = 4608
    ''' bytes, or "4.5 KB".
    ''' </summary>
    Private Shared Sub CheckFirefoxResult(ByVal RoamingRoot As String, ByVal LocalRoot As String, ByVal ff As FirefoxClass)
        Dim Profile As String = RoamingRoot & "\Profiles\x.default"
        Assert.Equal("7.5 KB", ff.ProfileFolderSize)
        Assert.Equal("4.5 KB", ff.LocalProfileFolderSize)
        Assert.Equal(RoamingRoot & "\profiles.ini", ff.DefaultProfile)
        ' The Path value Profiles/x.default is expected back with a backslash in place of the
        ' slash.
        Assert.Equal("Profiles\x.default", ff.DefaultProfileString)
        Assert.Equal(Profile, ff.DefaultProfileFolder)
        Assert.Equal(RoamingRoot & "\Crash Reports", ff.CrashReportsFolder)
        Assert.Equal("2 KB", ff.CrashReportsSize)
        Assert.Equal(Profile & "\bookmarkbackups", ff.BookmarkbackupsFolder)
        Assert.Equal("3 KB", ff.BookmarkbackupsSize)
        Assert.Equal(Profile & "\minidumps", ff.MiniDumpsFolder)
        Assert.Equal("1.5 KB", ff.MiniDumpsSize)
        ' The cache name is fixed at cache2 here, so only browsers built with "cache2" can share
        ' this check.
        Assert.Equal(LocalRoot & "\Profiles\x.default\cache2", ff.CacheFolder)
        Assert.Equal("4 KB", ff.CacheFolderSize)
        Assert.Equal(LocalRoot & "\Profiles\x.default\Thumbnails", ff.ThumbnailFolder)
        Assert.Equal("512 bytes", ff.ThumbnailFolderSize)
        Assert.Equal("1.2.3.4", ff.Version)
    End Sub

    ''' <summary>
    ''' Unlike CheckFirefoxResult, this check takes CacheName and asserts nothing about crash
    ''' reports or minidumps, which PaleMoonClass does not have.
    ''' </summary>
    Private Shared Sub CheckPaleMoonResult(ByVal RoamingRoot As String, ByVal LocalRoot As String, ByVal CacheName As String, ByVal ff As PaleMoonClass)
        Assert.Equal("7.5 KB", ff.ProfileFolderSize)
        Assert.Equal("4.5 KB", ff.LocalProfileFolderSize)
        Assert.Equal("Profiles\x.default", ff.DefaultProfileString)
        Assert.Equal(RoamingRoot & "\Profiles\x.default\bookmarkbackups", ff.BookmarkbackupsFolder)
        Assert.Equal("3 KB", ff.BookmarkbackupsSize)
        Assert.Equal(LocalRoot & "\Profiles\x.default\" & CacheName, ff.CacheFolder)
        Assert.Equal("4 KB", ff.CacheFolderSize)
        Assert.Equal(LocalRoot & "\Profiles\x.default\Thumbnails", ff.ThumbnailFolder)
        Assert.Equal("512 bytes", ff.ThumbnailFolderSize)
        Assert.Equal("1.2.3.4", ff.Version)
    End Sub

    <Fact>
    Public Sub FirefoxMeasuresTheProfileNamedInProfilesIni()
        MakeFirefoxProfile(Roaming & "\Mozilla\Firefox", Local & "\Mozilla\Firefox", "cache2")
        MakeExecutable("firefox.exe")
        CheckFirefoxResult(Roaming & "\Mozilla\Firefox", Local & "\Mozilla\Firefox", New optimization.optimization().FirefoxOptimization(Install))
    End Sub

    <Fact>
    Public Sub CyberfoxMeasuresTheProfileNamedInProfilesIni()
        MakeFirefoxProfile(Roaming & "\8pecxstudios\Cyberfox", Local & "\8pecxstudios\Cyberfox", "cache2")
        MakeExecutable("Cyberfox.exe")
        ' Cyberfox reuses the Firefox check, since CyberFoxClass inherits FirefoxClass and is
        ' expected to fill the same members.
        CheckFirefoxResult(Roaming & "\8pecxstudios\Cyberfox", Local & "\8pecxstudios\Cyberfox", New optimization.optimization().CyberfoxOptimization(Install))
    End Sub

    <Fact>
    Public Sub PaleMoonMeasuresTheProfileNamedInProfilesIni()
        MakeFirefoxProfile(Roaming & "\Moonchild Productions\Pale Moon", Local & "\Moonchild Productions\Pale Moon", "cache2")
        MakeExecutable("palemoon.exe")
        CheckPaleMoonResult(Roaming & "\Moonchild Productions\Pale Moon", Local & "\Moonchild Productions\Pale Moon", "cache2", New optimization.optimization().PaleMoonOptimization(Install))
    End Sub

    <Fact>
    Public Sub IceDragonMeasuresTheProfileNamedInProfilesIni()
        MakeFirefoxProfile(Roaming & "\Comodo\IceDragon", Local & "\Comodo\IceDragon", "Cache")
        MakeExecutable("icedragon.exe")
        ' IceDragon passes "Cache" both when building and when checking, so its cache folder and 4
        ' KB size are still found under the other name.
        CheckPaleMoonResult(Roaming & "\Comodo\IceDragon", Local & "\Comodo\IceDragon", "Cache", New optimization.optimization().ComodoIceDragonOptimization(Install))
    End Sub

    <Fact>
    Public Sub OperaMeasuresCachesAndOldVersionFolders()
        Dim Profile As String = Local & "\Opera Software\Opera Stable"
        MakeFile(Roaming & "\Opera Software\Opera Stable\Preferences", 1024)
        MakeFile(Profile & "\Cache\data_1", 1536)
        MakeFile(Profile & "\Media Cache\data_2", 512)
        MakeExecutable("opera.exe")
        ' The old-version scan always reads ProgramFilesX86 & "\Opera", which is /Opera here.
        Try
            MakeFile("/Opera/1.2.3.4/opera.exe", 100)
            MakeFile("/Opera/1.0.0.0/opera.exe", 2048)
            MakeFile("/Opera/1.1.0.0/a.dll", 1024)
            ' old_status is not a version folder, and its 4096 bytes must not reach
            ' OldVersionsSize.
            MakeFile("/Opera/old_status/a", 4096)
            Dim ff As OperaClass = New optimization.optimization().OperaOptimization(Install)
            Assert.Equal("1 KB", ff.ProfileFolderSize)
            Assert.Equal(Profile, ff.LocalProfileFolder)
            ' The local profile holds 1536 + 512 = 2048 bytes, giving "2 KB". The roaming
            ' Preferences file alone gives "1 KB".
            Assert.Equal("2 KB", ff.LocalProfileFolderSize)
            Assert.Equal(Profile & "\Cache", ff.CacheFolder)
            Assert.Equal("1.5 KB", ff.CacheFolderSize)
            Assert.Equal(Profile & "\Media Cache", ff.MediaCacheFolder)
            Assert.Equal("512 bytes", ff.MediaCacheFolderSize)
            Assert.Equal("1.2.3.4", ff.Version)
            ' OldVersions holds full paths in no promised order. The test therefore compares the
            ' sorted leaf names only.
            Assert.Equal({"1.0.0.0", "1.1.0.0"}, ff.OldVersions.Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
            Assert.Equal("3 KB", ff.OldVersionsSize)
        Finally
            Directory.Delete("/Opera", True)
        End Try
    End Sub

    <Fact>
    Public Sub ComodoDragonMeasuresTheDefaultProfile()
        Dim Profile As String = Local & "\Comodo\Dragon\User Data\Default"
        MakeFile(Profile & "\Cache\data_1", 1536)
        MakeFile(Profile & "\Preferences", 512)
        MakeExecutable("dragon.exe")
        Dim ff As DragonClass = New optimization.optimization().ComodoDragonOptimization(Install)
        Assert.Equal(Profile, ff.LocalProfileFolder)
        ' The profile holds the 1536-byte cache plus the 512-byte Preferences file, so 2048 bytes
        ' give "2 KB".
        Assert.Equal("2 KB", ff.LocalProfileFolderSize)
        Assert.Equal(Profile & "\Cache", ff.CacheFolder)
        Assert.Equal("1.5 KB", ff.CacheFolderSize)
        Assert.Equal("1.2.3.4", ff.Version)
    End Sub

    <Fact>
    Public Sub MaxthonMeasuresTheCacheOfThePublicUserFolder()
        Dim Profile As String = Roaming & "\Maxthon3\"
        MakeFile(Profile & "Public\user\Cache\data_1", 1536)
        MakeFile(Profile & "Public\user\History", 512)
        MakeExecutable("Maxthon.exe")
        Dim ff As MaxthonClass = New optimization.optimization().MaxthonOptimization(Install)
        Assert.Equal(Profile, ff.ProfileFolder)
        Assert.Equal("2 KB", ff.ProfileFolderSize)
        ' Only the tail is checked, since the cache folder is located by searching under Public
        ' rather than built as one fixed path.
        Assert.EndsWith("user\Cache\", ff.CacheFolder)
        Assert.Equal("1.5 KB", ff.CacheFolderSize)
        ' No executable version is assumed here: Maxthon.exe is copied like the others, so the
        ' assembly's FileVersion is expected.
        Assert.Equal("1.2.3.4", ff.Version)
    End Sub

    <Fact>
    Public Sub GoogleChromeMeasuresTheDefaultProfile()
        Dim Profile As String = Local & "\Google\Chrome\User Data\Default"
        MakeChromeProfile(Profile)
        MakeExecutable("chrome.exe")
        CheckChromeResult(Profile, New optimization.optimization().GoogleChromeOptimization(Install))
    End Sub

    <Fact>
    Public Sub GoogleChromeCanaryMeasuresTheDefaultProfile()
        Dim Profile As String = Local & "\Google\Chrome SxS\User Data\Default"
        MakeChromeProfile(Profile)
        ' Canary uses a Chrome SxS profile root but the same chrome.exe name as Chrome.
        MakeExecutable("chrome.exe")
        CheckChromeResult(Profile, New optimization.optimization().GoogleChromeCanaryOptimization(Install))
    End Sub

    <Fact>
    Public Sub VivaldiMeasuresTheDefaultProfile()
        Dim Profile As String = Local & "\Vivaldi\User Data\Default"
        MakeChromeProfile(Profile)
        MakeExecutable("vivaldi.exe")
        CheckChromeResult(Profile, New optimization.optimization().VivaldiOptimization(Install))
    End Sub

    <Fact>
    Public Sub EpicMeasuresTheDefaultProfile()
        Dim Profile As String = Local & "\Epic Privacy Browser\User Data\Default"
        MakeChromeProfile(Profile)
        MakeExecutable("epic.exe")
        CheckChromeResult(Profile, New optimization.optimization().EpicOptimization(Install))
    End Sub

    <Fact>
    Public Sub RoundObjectSizeScalesToTheLargestUnitAtOneOrMore()
        Dim TamanhoArquivo As New filesize.filesize
        Assert.Equal("0 bytes", TamanhoArquivo.roundObjectSize(0))
        Assert.Equal("1023 bytes", TamanhoArquivo.roundObjectSize(1023))
        Assert.Equal("1 KB", TamanhoArquivo.roundObjectSize(1024))
        Assert.Equal("1.33 KB", TamanhoArquivo.roundObjectSize(1365))
        Assert.Equal("2.5 MB", TamanhoArquivo.roundObjectSize(2.5 * 1024 ^ 2))
        Assert.Equal("1 GB", TamanhoArquivo.roundObjectSize(1024 ^ 3))
        Assert.Equal("1024 TB", TamanhoArquivo.roundObjectSize(1024 ^ 5))
    End Sub

    <Fact>
    Public Sub MissingProfileFoldersReturnThePathsAlone()
        ' Called with no SettingFolder and no profile folders made. The expected paths are still
        ' filled from the environment roots, while the sizes and the cache path stay Nothing.
        Dim Chrome As GoogleChromeClass = New optimization.optimization().GoogleChromeOptimization()
        Assert.Equal(Local & "\Google\Chrome\User Data\Default", Chrome.LocalProfileFolder)
        Assert.Null(Chrome.LocalProfileFolderSize)
        Assert.Null(Chrome.CacheFolder)

        Dim ff As FirefoxClass = New optimization.optimization().FirefoxOptimization()
        Assert.Equal(Roaming & "\Mozilla\Firefox", ff.ProfileFolder)
        Assert.Equal(Local & "\Mozilla\Firefox", ff.LocalProfileFolder)
        Assert.Null(ff.ProfileFolderSize)

        ' With the roaming root alone, its size is kept and nothing past the local check is set.
        MakeFile(Roaming & "\Mozilla\Firefox\profiles.ini", 1024)
        ' A new instance is used, so the first call's result cannot carry over.
        ff = New optimization.optimization().FirefoxOptimization()
        Assert.Equal("1 KB", ff.ProfileFolderSize)
        Assert.Null(ff.LocalProfileFolderSize)
        Assert.Null(ff.DefaultProfile)
    End Sub

    <Fact>
    Public Sub ProfilesIniWithoutProfile0PathLeavesFoldersUnderTheRoots()
        Dim RoamingRoot As String = Roaming & "\Moonchild Productions\Pale Moon"
        Dim LocalRoot As String = Local & "\Moonchild Productions\Pale Moon"
        MakeFile(RoamingRoot & "\bookmarkbackups\a", 300)
        MakeFile(LocalRoot & "\cache2\a", 200)
        ' The Profile0 section is absent, so no Path is read and DefaultProfileString is expected
        ' to come back empty.
        File.WriteAllText(RoamingRoot & "\profiles.ini", "[General]" & vbLf & "[Profile1]" & vbLf & "Path=Profiles/other" & vbLf)
        Dim ff As PaleMoonClass = New optimization.optimization().PaleMoonOptimization(Install)
        Assert.Equal("", ff.DefaultProfileString)
        ' An empty profile string leaves the default folder as the roaming root plus a trailing
        ' separator. The bookmark backups are then measured straight under that root, giving 300
        ' bytes.
        Assert.Equal(RoamingRoot & "\", ff.DefaultProfileFolder)
        Assert.Equal("300 bytes", ff.BookmarkbackupsSize)
        ' Joining the local root, the empty profile string and cache2 is expected to give a
        ' doubled backslash.
        Assert.Equal(LocalRoot & "\\cache2", ff.CacheFolder)
        Assert.Equal("200 bytes", ff.CacheFolderSize)
    End Sub

    <Fact>
    Public Sub DirectorySizeTotalsNestedFoldersAndCountsMissingOnesAsZero()
        Dim Profile As String = Local & "\Comodo\Dragon\User Data\Default"
        MakeFile(Profile & "\a", 100)
        MakeFile(Profile & "\x\b", 200)
        MakeFile(Profile & "\x\y\c", 300)
        MakeFile(Profile & "\z\d", 400)
        MakeExecutable("dragon.exe")
        ' No cache folder is made here, so this call also exercises measuring a folder that does
        ' not exist.
        Dim ff As DragonClass = New optimization.optimization().ComodoDragonOptimization(Install)
        ' The nested files give 100 + 200 + 300 + 400 = 1000 bytes. That is under 1024, so no unit
        ' step is taken and the result is "1000 bytes".
        Assert.Equal("1000 bytes", ff.LocalProfileFolderSize)
        ' The missing Cache folder is counted as zero bytes rather than raising an error. It is
        ' reported as "0 bytes".
        Assert.Equal("0 bytes", ff.CacheFolderSize)
    End Sub
End Class
