Imports System.Drawing
Imports App.Strings

Namespace EpubValidation
''' <summary>
''' Shared helpers that give a window the executable's associated icon and format the assembly
''' version for display; the private constructor blocks instances.
''' </summary>
Friend NotInheritable Class AppInfo
    Public Const AppTitle As String = "かんたん縦書きコンバータ"

    Private Sub New()
    End Sub

    Public Shared Sub SetIcon(window As Form)
        If window Is Nothing Then
            Return
        End If

        ' Any failure while reading the path or extracting the icon is swallowed, so the window
        ' just keeps its default icon.
        Try
            Dim executablePath = Application.ExecutablePath
            If String.IsNullOrWhiteSpace(executablePath) Then
                Return
            End If

            Dim formIcon = Icon.ExtractAssociatedIcon(executablePath)
            If formIcon IsNot Nothing Then
                window.Icon = formIcon
            End If
        Catch
        End Try
    End Sub

    Public Shared ReadOnly Property VersionText As String
        Get
            Dim version = Reflection.Assembly.GetExecutingAssembly().GetName().Version
            If version Is Nothing Then
                Return StringTable.GetString9()
            End If

            Return version.Major.ToString() & StringTable.GetString10() & version.Minor.ToString() & StringTable.GetString10() & version.Build.ToString()
        End Get
    End Property

    Public Shared ReadOnly Property DisplayName As String
        Get
            Return StringTable.GetString11() & VersionText
        End Get
    End Property
End Class
End Namespace
