Namespace EpubValidation
Partial Friend NotInheritable Class EpubCheckResultForm
    Inherits Form

    Private ReadOnly _outputBox As TextBox
End Class
End Namespace
