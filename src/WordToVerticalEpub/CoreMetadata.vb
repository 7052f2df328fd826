Namespace WordToVerticalEpub
    ''' <summary>
    ''' Wordのdocx/core.xmlから読み取った標準メタデータです。
    ''' </summary>
    Public NotInheritable Class CoreMetadata

        ''' <summary>
        ''' docx/core.xml の dc:title。
        ''' </summary>
        Public Property Title As String = String.Empty

        ''' <summary>
        ''' docx/core.xml の dc:creator。
        ''' </summary>
        Public Property Creator As String = String.Empty

    End Class

End Namespace
