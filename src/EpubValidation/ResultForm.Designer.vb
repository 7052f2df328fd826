Imports System.Windows.Forms

Namespace EpubValidation
Partial Class ResultForm
    Inherits Form

End Class
End Namespace
