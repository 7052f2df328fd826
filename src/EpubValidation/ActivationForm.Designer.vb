Namespace EpubValidation
Partial Class ActivationForm
    Inherits Form

    Private ReadOnly _codeTextBox As New TextBox()
    Private ReadOnly _validationLabel As New Label()
End Class
End Namespace
