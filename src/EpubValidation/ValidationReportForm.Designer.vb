Namespace EpubValidation
Partial Class ValidationReportForm
    Inherits System.Windows.Forms.Form

    Private ReadOnly reportTextBox As New System.Windows.Forms.TextBox()
End Class
End Namespace
