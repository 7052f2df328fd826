Namespace WordToVerticalEpub
Partial Class MainForm
    Inherits Form

    Private ReadOnly docxPathTextBox As TextBox = New TextBox()
    Private ReadOnly coverPathTextBox As TextBox = New TextBox()
    Private ReadOnly titleTextBox As TextBox = New TextBox()
    Private ReadOnly subtitleTextBox As TextBox = New TextBox()
    Private ReadOnly authorTextBox As TextBox = New TextBox()
    Private ReadOnly outputPathTextBox As TextBox = New TextBox()
    Private ReadOnly viewerPathTextBox As TextBox = New TextBox()
    Private ReadOnly validatorJarTextBox As TextBox = New TextBox()
    Private ReadOnly autoTcyRadioButton As RadioButton = New RadioButton()
    Private ReadOnly kanjiNumbersRadioButton As RadioButton = New RadioButton()
    Private ReadOnly noTextConversionRadioButton As RadioButton = New RadioButton()
    Private ReadOnly createTocCheckBox As CheckBox = New CheckBox()
    Private ReadOnly preferWordTocCheckBox As CheckBox = New CheckBox()
    Private ReadOnly splitAtHeading1CheckBox As CheckBox = New CheckBox()
    Private ReadOnly createTitlePageRadioButton As RadioButton = New RadioButton()
    Private ReadOnly wordFirstPageTitleRadioButton As RadioButton = New RadioButton()
    Private ReadOnly noTitlePageRadioButton As RadioButton = New RadioButton()
    Private ReadOnly convertButton As Button = New Button()
    Private ReadOnly openFolderButton As Button = New Button()
    Private ReadOnly inspectButton As Button = New Button()
    Private ReadOnly openInViewerButton As Button = New Button()
    Private ReadOnly epubCheckButton As Button = New Button()
    Private ReadOnly settingsButton As Button = New Button()
    Private ReadOnly showHelpButton As Button = New Button()
    Private ReadOnly resetOptionsButton As Button = New Button()
    Private ReadOnly progressBar As ProgressBar = New ProgressBar()
    Private ReadOnly statusLabel As Label = New Label()
    Private ReadOnly logTextBox As TextBox = New TextBox()
    Private ReadOnly licenseStatusLabel As Label = New Label()
    Private ReadOnly characterCountLabel As Label = New Label()
    Private ReadOnly activateButton As Button = New Button()
    Private ReadOnly toolTip As ToolTip = New ToolTip()

End Class
End Namespace
