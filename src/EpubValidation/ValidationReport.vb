Namespace EpubValidation
Friend NotInheritable Class ValidationReport
    Public Property IsValid As Boolean
    ''' <summary>
    ''' Starts as an empty list, so items can be added immediately.
    ''' </summary>
    Public Property Messages As New List(Of String)()
End Class
End Namespace
