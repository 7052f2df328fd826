Namespace WordToVerticalEpub
''' <summary>
''' Every property can be changed and starts with a value: strings start as String.Empty rather than
''' Nothing, so code that reads an unset path or title never meets a null.
''' </summary>
Public NotInheritable Class ConversionOptions
    ' 入出力ファイルは、必須入力（原稿）とオプション項目（表紙/出力）に分離する。
    Public Property DocxPath As String = String.Empty
    Public Property CoverPath As String = String.Empty
    Public Property OutputPath As String = String.Empty

    ' EPUB メタデータ。
    Public Property Title As String = String.Empty
    Public Property Subtitle As String = String.Empty
    Public Property Author As String = String.Empty

    ' 縦書き変換に関わるオプション。
    Public Property AutoShortAsciiTcy As Boolean = True
    ''' <summary>
    ''' This starts off, so digits stay as they are unless the caller turns it on.
    ''' </summary>
    Public Property ConvertNumbersToKanji As Boolean = False

    ' ナビゲーション生成に関わるオプション。
    Public Property CreateTocFromHeading1 As Boolean = True
    Public Property PreferWordToc As Boolean = True
    Public Property SplitAtHeading1 As Boolean = True

    ' タイトルページ関連。
    Public Property CreateTitlePage As Boolean = True
    ''' <summary>
    ''' Both title-page flags are separate booleans, and nothing here stops both from being True at
    ''' once.
    ''' </summary>
    Public Property UseWordFirstPageAsTitlePage As Boolean = False

    ' 同じパスへの出力を許可するかどうか。
    Public Property AllowOverwrite As Boolean = False

    ' Free 制限（原稿長）を解除するライセンス状態。
    Public Property IsProLicensed As Boolean = False
End Class
End Namespace
