Namespace WordToVerticalEpub
    ''' <summary>
    ''' EPUBへ出力する1ページ分の内容です。
    ''' </summary>
    Public NotInheritable Class EpubSection

        ''' <summary>
        ''' ページのIDです。
        ''' </summary>
        Public Property Id As String = String.Empty

        ''' <summary>
        ''' EPUB内のページ用xhtmlのファイル名です。
        ''' </summary>
        Public Property FileName As String = String.Empty

        ''' <summary>
        ''' ページ名です。
        ''' </summary>
        Public Property Title As String = String.Empty

        ''' <summary>
        ''' 目次の項目にするページかどうかです。
        ''' </summary>
        Public Property IncludeInToc As Boolean

        ''' <summary>
        ''' 前付けのページかどうかです。
        ''' </summary>
        Public Property IsFrontMatter As Boolean

        ''' <summary>
        ''' ページの本文段落です。
        ''' </summary>
        Public Property Paragraphs As List(Of DocxParagraph) = New List(Of DocxParagraph)()

    End Class

End Namespace
