Namespace EpubValidation
Partial Class ReportForm
    Inherits System.Windows.Forms.Form

    Private ReadOnly reportTextBox As System.Windows.Forms.RichTextBox = New System.Windows.Forms.RichTextBox()
End Class
End Namespace
