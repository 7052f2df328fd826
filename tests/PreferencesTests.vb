' Covers three application-level checks. SettingsStore round-trips user settings through a JSON
' file and gives defaults for unreadable content, LicenseStorage refuses empty and wrong
' activation codes, and a manual is shipped beside the program. The settings test backs up any
' existing file and restores or removes it in Finally, so a developer's settings survive.
Imports App.Strings
Imports EpubValidation
Imports WordToVerticalEpub

Public Class PreferencesTests
    <Fact>
    Public Sub SettingsSurviveSaveAndLoadAndBrokenFilesGiveDefaults()
        ' The test expects the store to read and write this exact file, built from the local
        ' application data folder and two StringTable entries.
        Dim settingsPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), StringTable.GetString14(), StringTable.GetString15())
        Dim folderExisted = Directory.Exists(Path.GetDirectoryName(settingsPath))
        Dim backup = If(File.Exists(settingsPath), File.ReadAllBytes(settingsPath), Nothing)
        Try
            File.Delete(settingsPath)
            ' With no file at all, Load returns default settings.
            Assert.Equal(StringTable.GetString12(), SettingsStore.Load().TextMode)

            SettingsStore.Save(New AppUserSettings() With {.LastAuthor = "夏目テスト", .LastOutputDirectory = "/tmp/本", .TextMode = StringTable.GetString654(),
                .TitlePageMode = StringTable.ModeNone(), .CreateToc = False, .PreferWordToc = False, .SplitAtHeading1 = False, .MainWindowWidth = 1000, .MainWindowHeight = 760})
            Dim json = File.ReadAllText(settingsPath)
            ' The saved JSON is indented by two spaces and uses LF line ends.
            Assert.Contains(vbLf & "  ""MainWindowWidth"": 1000", json)
            Dim loaded = SettingsStore.Load()
            Assert.Equal({"夏目テスト", "/tmp/本", "kanji-numbers", "none"}, {loaded.LastAuthor, loaded.LastOutputDirectory, loaded.TextMode, loaded.TitlePageMode})
            Assert.Equal({False, False, False}, {loaded.CreateToc, loaded.PreferWordToc, loaded.SplitAtHeading1})
            Assert.Equal({1000, 760}, {loaded.MainWindowWidth, loaded.MainWindowHeight})

            ' An empty file, truncated JSON, a JSON null and an array each load as defaults: an
            ' empty author and a 980 by 840 window.
            For Each broken In {"", "{ ""LastAuthor"": ", "null", "[1, 2]"}
                File.WriteAllText(settingsPath, broken)
                loaded = SettingsStore.Load()
                Assert.Equal({String.Empty, StringTable.GetString12(), StringTable.GetString13()}, {loaded.LastAuthor, loaded.TextMode, loaded.TitlePageMode})
                Assert.Equal({980, 840}, {loaded.MainWindowWidth, loaded.MainWindowHeight})
            Next
        Finally
            If backup IsNot Nothing Then
                File.WriteAllBytes(settingsPath, backup)
            Else
                File.Delete(settingsPath)
                If Not folderExisted Then Directory.Delete(Path.GetDirectoryName(settingsPath))
            End If
        End Try
    End Sub

    <Theory>
    <InlineData("", "609")>
    <InlineData(" - ", "609")>
    <InlineData("ABCD-1234-EFGH-5678", "610")>
    <InlineData("wrong code", "610")>
    Public Sub ActivationRefusesEmptyAndWrongCodes(code As String, expected As String)
        Dim message As String = Nothing

        ' Blank input, including a code of only a space and a dash, gives the 609 message. Any
        ' non-blank wrong code gives 610.
        Assert.False(LicenseStorage.TryActivate(code, message))

        Assert.Equal(If(expected = "609", StringTable.GetString609(), StringTable.GetString610()), message)
        ' A refused code leaves the program unactivated and the status text unchanged.
        Assert.False(LicenseStorage.IsActivated())
        Assert.Equal(StringTable.GetString615(), LicenseStorage.GetStatusText())
    End Sub

    <Fact>
    Public Sub ManualIsShippedNextToTheProgram()
        ' The manual must be copied into the test output folder next to the program.
        Dim manual = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, StringTable.GetString543()))

        Assert.Contains("lang=""ja""", manual)
        Assert.Contains(StringTable.GetString649(), manual)
    End Sub
End Class
