Namespace WordToVerticalEpub
Public NotInheritable Class ConversionProgress
    ''' <summary>
    ''' Both values are set only here and never change afterwards; percent is stored as given, with
    ''' no range check.
    ''' </summary>
    Public Sub New(percent As Integer, message As String)
        Me.Percent = percent
        Me.Message = message
    End Sub

    Public ReadOnly Property Percent As Integer

    Public ReadOnly Property Message As String
End Class
End Namespace
