Namespace EpubValidation
Partial Friend NotInheritable Class ResultForm2
    Inherits Form

    Private ReadOnly _outputBox As TextBox
End Class
End Namespace
