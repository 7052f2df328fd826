Imports System.Text

Namespace WordToVerticalEpub
Public NotInheritable Class DocxParagraph
    Public Property Runs As List(Of DocxRun) = New List(Of DocxRun)()
    Public Property IsHeading1 As Boolean
    Public Property HeadingLevel As Integer
    Public Property HeadingAnchor As String = String.Empty
    Public Property BookmarkNames As List(Of String) = New List(Of String)()
    Public Property IsWordTocParagraph As Boolean
    Public Property StyleId As String = String.Empty
    Public Property StyleName As String = String.Empty
    Public Property Alignment As String = String.Empty
    Public Property PageBreakBefore As Boolean
    Public Property PageBreakAfter As Boolean
    Public Property SpacingBeforePoints As Single
    Public Property SpacingAfterPoints As Single
    Public Property LeftIndentPoints As Single
    Public Property RightIndentPoints As Single
    Public Property FirstLineIndentPoints As Single
    ''' <summary>
    ''' This starts at 11 points, the same default as DocxRun.FontSizePoints.
    ''' </summary>
    Public Property DefaultFontSizePoints As Single = 11.0F
    Public Property DefaultFontName As String = String.Empty
    Public Property DefaultBold As Boolean
    Public Property DefaultItalic As Boolean
    Public Property DefaultUnderline As Boolean

    ''' <summary>
    ''' The method joins the text of all runs except image runs, removes every line-feed character,
    ''' then trims both ends; note-reference runs still add their Text. Example: runs " 本文", an
    ''' image, "続き " give "本文続き".
    ''' </summary>
    Public Function PlainText() As String
        Dim sb As StringBuilder = New StringBuilder()
        For Each run In Runs
            If run.Image IsNot Nothing Then
                Continue For
            End If

            ' Only character code 10 is removed here; carriage returns and other whitespace inside
            ' the text are kept.
            sb.Append(run.Text.Replace(vbLf, String.Empty))
        Next

        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' The paragraph counts as empty only when every run has whitespace-only text. One image or
    ''' note reference makes it non-empty, even with no text. A paragraph with no runs returns True.
    ''' </summary>
    Public Function IsVisuallyEmpty() As Boolean
        For Each run In Runs
            If run.Image IsNot Nothing OrElse run.IsNoteReference Then
                Return False
            End If

            If Not String.IsNullOrWhiteSpace(run.Text) Then
                Return False
            End If
        Next

        Return True
    End Function

    Public Function HasImages() As Boolean
        For Each run In Runs
            If run.Image IsNot Nothing Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' The method returns True only if there is at least one image and every other run is
    ''' whitespace. A paragraph with no runs, or with only whitespace, returns False, which is the
    ''' opposite of IsVisuallyEmpty.
    ''' </summary>
    Public Function HasOnlyImagesOrWhitespace() As Boolean
        Dim hasImage = False
        For Each run In Runs
            If run.Image IsNot Nothing Then
                ' An image run's own Text is never checked, so any text it holds cannot make this
                ' return False.
                hasImage = True
            ElseIf Not String.IsNullOrWhiteSpace(run.Text) Then
                Return False
            End If
        Next

        Return hasImage
    End Function
End Class
End Namespace
