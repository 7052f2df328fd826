Imports App.Strings

Namespace WordToVerticalEpub
''' <summary>
''' Plain settings bag holding the last author, output folder, conversion choices and main window
''' size, which SettingsStore saves and loads as JSON.
''' </summary>
Friend NotInheritable Class AppUserSettings

    ''' <summary>
    ''' These defaults apply to a new user and to any property missing from a loaded JSON file.
    ''' </summary>
    Public Sub New()
        LastAuthor = String.Empty
        LastOutputDirectory = String.Empty
        TextMode = StringTable.GetString12()
        TitlePageMode = StringTable.GetString13()
        CreateToc = True
        PreferWordToc = True
        SplitAtHeading1 = True
        MainWindowWidth = 980
        MainWindowHeight = 840
    End Sub

    Public Property LastAuthor As String

    Public Property LastOutputDirectory As String

    Public Property TextMode As String

    Public Property TitlePageMode As String

    Public Property CreateToc As Boolean

    Public Property PreferWordToc As Boolean

    Public Property SplitAtHeading1 As Boolean

    Public Property MainWindowWidth As Integer

    Public Property MainWindowHeight As Integer

End Class
End Namespace
