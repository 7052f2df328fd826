Namespace WordToVerticalEpub
''' <summary>
''' A run is treated as an image only when Image is set, not by looking at Text, which still starts
''' as an empty string.
''' </summary>
Public NotInheritable Class DocxRun
    Public Property Text As String = String.Empty
    Public Property RubyText As String = String.Empty
    Public Property Bold As Boolean
    Public Property Italic As Boolean
    Public Property Underline As Boolean
    Public Property FontSizePoints As Single = 11.0F
    Public Property FontName As String = String.Empty
    Public Property Image As DocxImage
    Public Property HyperlinkTarget As String = String.Empty
    Public Property HyperlinkAnchor As String = String.Empty
    Public Property ResolvedHyperlink As String = String.Empty
    Public Property NoteId As String = String.Empty
    Public Property NoteKind As String = String.Empty
    Public Property NoteLabel As String = String.Empty
    Public Property NoteTargetId As String = String.Empty
    Public Property NoteReferenceId As String = String.Empty

    Public ReadOnly Property IsNoteReference As Boolean
        Get
            ' The run counts as a note reference only when both NoteId and NoteKind hold
            ' non-whitespace text. If either is blank, the run is treated as ordinary text.
            ' NoteLabel, NoteTargetId and NoteReferenceId play no part in this test.
            Return Not String.IsNullOrWhiteSpace(NoteId) AndAlso Not String.IsNullOrWhiteSpace(NoteKind)
        End Get
    End Property

    Public ReadOnly Property IsImage As Boolean
        Get
            Return Image IsNot Nothing
        End Get
    End Property
End Class
End Namespace
