Namespace EpubValidation
Friend NotInheritable Class ValidationResult

    ''' <summary>
    ''' Strings start non-null so the form can concatenate them unchecked; ExitCode, ErrorCount and
    ''' WarningCount stay zero until ValidateEpubAsync sets them.
    ''' </summary>
    Public Sub New()
        JarPath = String.Empty
        JavaPath = String.Empty
        EpubPath = String.Empty
        Output = String.Empty
    End Sub
    Public Property JarPath As String
    Public Property JavaPath As String
    Public Property EpubPath As String
    Public Property ExitCode As Integer
    Public Property ErrorCount As Integer
    Public Property WarningCount As Integer
    Public Property Output As String

End Class
End Namespace
