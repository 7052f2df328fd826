Namespace WordToVerticalEpub
    ''' <summary>
    ''' docx内に残っているWord本来の目次の項目です。
    ''' </summary>
    Public NotInheritable Class WordTocEntry

        ''' <summary>
        ''' Word目次に表示する項目名。
        ''' </summary>
        Public Property Title As String = String.Empty

        ''' <summary>
        ''' Word目次の段階。初期値は1です。
        ''' </summary>
        Public Property Level As Integer = 1

        ''' <summary>
        ''' Word本文中の見出しブックマーク名。
        ''' </summary>
        Public Property TargetBookmark As String = String.Empty

    End Class

End Namespace
