Namespace WordToVerticalEpub
''' <summary>
''' Every list and the page layout are created with the object, so a new book is empty but never
''' holds Nothing.
''' </summary>
Public NotInheritable Class DocxBook
    Public Property Paragraphs As List(Of DocxParagraph) = New List(Of DocxParagraph)()
    Public Property Warnings As List(Of String) = New List(Of String)()
    Public Property PageLayout As WordPageLayout = New WordPageLayout()
    Public Property FirstPageParagraphCount As Integer
    Public Property FirstPageBoundaryWasFallback As Boolean
    Public Property WordTocEntries As List(Of WordTocEntry) = New List(Of WordTocEntry)()
    Public Property Notes As List(Of DocxNote) = New List(Of DocxNote)()
End Class
End Namespace
