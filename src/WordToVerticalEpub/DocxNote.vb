Namespace WordToVerticalEpub
    ''' <summary>
    ''' Word脚注/尾注です。
    ''' 本文中の脚注番号から脚注本文へ移動しやすくするため、EPUB本文の参照リンク情報も保持します。
    ''' </summary>
    Public NotInheritable Class DocxNote

        ''' <summary>
        ''' Wordの脚注/尾注ID。
        ''' </summary>
        Public Property Id As String = String.Empty

        ''' <summary>
        ''' Footnote または Endnote。
        ''' </summary>
        Public Property Kind As String = String.Empty

        ''' <summary>
        ''' 表示上の番号ラベル。
        ''' </summary>
        Public Property Label As String = String.Empty

        ''' <summary>
        ''' EPUB本文側の脚注参照へ割り当てたID。
        ''' </summary>
        Public Property EpubId As String = String.Empty

        ''' <summary>
        ''' 脚注本文から本文参照へ戻るリンク先。
        ''' </summary>
        Public Property BackHref As String = String.Empty

        ''' <summary>
        ''' Body paragraphs of the note. The list starts empty, so callers can add to it without a
        ''' null check. It uses the same DocxParagraph type as EpubSection.Paragraphs, so note text
        ''' is held in the same form as page text.
        ''' </summary>
        Public Property Paragraphs As List(Of DocxParagraph) = New List(Of DocxParagraph)()

    End Class

End Namespace
