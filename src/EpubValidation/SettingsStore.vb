Imports System.IO
Imports WordToVerticalEpub
Imports App.Strings

Namespace EpubValidation
''' <summary>
''' Persists AppUserSettings as indented JSON in a fixed file under the user's local application
''' data folder, and never lets file or JSON errors reach the caller.
''' </summary>
Friend NotInheritable Class SettingsStore
    Private Shared ReadOnly SettingsPath As String = Path.Combine(
        Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
        StringTable.GetString14(),
        StringTable.GetString15())

    Private Sub New()
    End Sub

    Public Shared Function Load() As AppUserSettings
        Try
            If Not File.Exists(SettingsPath) Then
                Return New AppUserSettings()
            End If

            ' A file holding JSON null deserializes to Nothing, which falls back to defaults;
            ' properties absent from the file keep the constructor defaults.
            Return If(System.Text.Json.JsonSerializer.Deserialize(Of AppUserSettings)(File.ReadAllText(SettingsPath)), New AppUserSettings())
        Catch
            Return New AppUserSettings()
        End Try
    End Function

    Public Shared Sub Save(settings As AppUserSettings)
        If settings Is Nothing Then
            Return
        End If

        Try
            Dim folder = Path.GetDirectoryName(SettingsPath)
            If Not String.IsNullOrWhiteSpace(folder) Then
                ' Creates the settings folder on first save; any failure here or in writing is
                ' silently ignored.
                Directory.CreateDirectory(folder)
            End If

            Dim options = New System.Text.Json.JsonSerializerOptions With {
                .WriteIndented = True
            }
            File.WriteAllText(SettingsPath, System.Text.Json.JsonSerializer.Serialize(settings, options))
        Catch
        End Try
    End Sub

End Class
End Namespace
