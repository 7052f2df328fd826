Namespace EpubValidation
Partial Class HelpForm
    Inherits System.Windows.Forms.Form

    Private ReadOnly helpTextBox As System.Windows.Forms.RichTextBox = New System.Windows.Forms.RichTextBox()
End Class
End Namespace
