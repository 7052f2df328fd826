Namespace EpubValidation
Partial Class ValidationReportForm
    Inherits System.Windows.Forms.Form

    Private ReadOnly reportTextBox As New System.Windows.Forms.TextBox()
End Class

Partial Class SettingsForm
    Inherits System.Windows.Forms.Form

    Private ReadOnly purifyRuleTextBox As New System.Windows.Forms.TextBox()
    Private ReadOnly chineseEnvTextBox As New System.Windows.Forms.TextBox()
    Private ReadOnly englishEnvTextBox As New System.Windows.Forms.TextBox()
    Private ReadOnly purifyRuleStatusLabel As New System.Windows.Forms.Label()
    Private ReadOnly chineseEnvStatusLabel As New System.Windows.Forms.Label()
    Private ReadOnly englishEnvStatusLabel As New System.Windows.Forms.Label()

End Class
End Namespace
