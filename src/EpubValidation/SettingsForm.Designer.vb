Namespace EpubValidation
Partial Class SettingsForm
    Inherits System.Windows.Forms.Form

    Private ReadOnly viewerPathTextBox As New System.Windows.Forms.TextBox()
    Private ReadOnly epubCheckJarTextBox As New System.Windows.Forms.TextBox()
    Private ReadOnly javaPathTextBox As New System.Windows.Forms.TextBox()
    Private ReadOnly viewerStatusLabel As New System.Windows.Forms.Label()
    Private ReadOnly epubCheckJarStatusLabel As New System.Windows.Forms.Label()
    Private ReadOnly javaStatusLabel As New System.Windows.Forms.Label()

End Class
End Namespace
