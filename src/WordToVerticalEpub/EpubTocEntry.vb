Namespace WordToVerticalEpub
    ''' <summary>
    ''' 生成するEPUBの目次項目です。
    ''' </summary>
    Public NotInheritable Class EpubTocEntry

        ''' <summary>
        ''' 目次へ出力する章名です。
        ''' </summary>
        Public Property Title As String = String.Empty

        ''' <summary>
        ''' EPUB目次の段階。初期値は1です。
        ''' </summary>
        Public Property Level As Integer = 1

        ''' <summary>
        ''' 目次項目のリンク先です。
        ''' </summary>
        Public Property Href As String = String.Empty

    End Class

End Namespace
