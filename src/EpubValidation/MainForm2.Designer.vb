Imports System.Windows.Forms

Namespace EpubValidation
Partial Class MainForm2
    Inherits Form

End Class
End Namespace
