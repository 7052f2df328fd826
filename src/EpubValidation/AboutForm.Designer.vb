Imports System.Windows.Forms

Namespace EpubValidation
Partial Class AboutForm
    Inherits Form

End Class
End Namespace
