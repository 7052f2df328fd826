' String table entries used by EpubValidation/EpubConverter.vb, EpubValidation/AppInfo.vb and EpubValidation/DocxRunFormatter.vb.
Namespace App.Strings
    Partial Friend NotInheritable Class StringTable
        ''' <summary>
        ''' Supplies the converter's progress messages, validation errors, warnings, file extensions
        ''' and format patterns, each as a literal returned by a shared function. Read in numbering
        ''' order, the progress texts go from counting characters to reading the document, building
        ''' a title page from page one, splitting chapters and the contents, writing the EPUB and
        ''' checking the result. Format patterns use .NET standard numeric specifiers and composite
        ''' placeholders, so their output depends on the value passed in and, for N and N0, on the
        ''' current culture. Several messages have no placeholder and read as sentence halves that
        ''' need a number joined between them.
        ''' </summary>
        Public Shared Function GetString10() As String
            Return "."
        End Function

        Public Shared Function GetString108() As String
            Return " "
        End Function

        ''' <summary>
        ''' Lower-case extensions with a leading dot. .jpg and .jpeg are separate entries, so both
        ''' spellings have to be listed wherever extensions are compared.
        ''' </summary>
        Public Shared Function GetString129() As String
            Return ".png"
        End Function

        Public Shared Function GetString131() As String
            Return ".jpg"
        End Function

        Public Shared Function GetString132() As String
            Return ".jpeg"
        End Function

        Public Shared Function GetString218() As String
            Return "入力内容を確認しました。原稿の文字数を数えています…"
        End Function

        ''' <summary>
        ''' By its grammar, the over-limit message is built from this text, a count formatted with
        ''' GetString220, GetString221, a second count, and then GetString222. None of the four has
        ''' a placeholder.
        ''' </summary>
        Public Shared Function GetString219() As String
            Return "無料版で変換できる原稿は"
        End Function

        ''' <summary>
        ''' N0 gives group separators and no decimals. For example, 15000 formats as 15,000 under a
        ''' culture that groups with commas; the separator follows the culture in use.
        ''' </summary>
        Public Shared Function GetString220() As String
            Return "N0"
        End Function

        Public Shared Function GetString221() As String
            Return "文字までです。この原稿は"
        End Function

        Public Shared Function GetString222() As String
            Return "文字あるため、変換できません。"
        End Function

        Public Shared Function GetString223() As String
            Return "Word 文書を読み込んでいます…"
        End Function

        Public Shared Function GetString224() As String
            Return "Word 文書の1ページ目からタイトルページを作成しています…"
        End Function

        Public Shared Function GetString225() As String
            Return "Word 文書の1ページ目の範囲を判定できませんでした。タイトルページにする段落が見つかりません。"
        End Function

        Public Shared Function GetString226() As String
            Return "Word 文書が1ページ目だけで構成されているため、本文がありません。1ページ目をタイトルページにする設定を外すか、本文を追加してください。"
        End Function

        ''' <summary>
        ''' Unlike GetString225 and GetString226, this is a warning: the text says the split went
        ''' ahead at an estimated position.
        ''' </summary>
        Public Shared Function GetString227() As String
            Return "1ページ目の終わりを特定できなかったため、推定した位置でタイトルページと本文を分けました。タイトルページの内容を確認してください。"
        End Function

        ''' <summary>
        ''' Spaced slash, for joining two texts on one line.
        ''' </summary>
        Public Shared Function GetString228() As String
            Return " / "
        End Function

        Public Shared Function GetString229() As String
            Return "章の分割と目次を作成しています…"
        End Function

        Public Shared Function GetString230() As String
            Return "EPUB ファイルを書き出しています…"
        End Function

        ''' <summary>
        ''' N without a precision uses the culture's default decimal digits, unlike N0. For example,
        ''' 1234 gives 1,234.00 when that default is two.
        ''' </summary>
        Public Shared Function GetString231() As String
            Return "N"
        End Function

        ''' <summary>
        ''' A suffix only, with its own leading dot, so it is appended to another name rather than
        ''' used alone.
        ''' </summary>
        Public Shared Function GetString232() As String
            Return ".tmp"
        End Function

        Public Shared Function GetString233() As String
            Return "作成した EPUB を検証しています…"
        End Function

        Public Shared Function GetString234() As String
            Return "作成した EPUB の検証で問題が見つかりました："
        End Function

        ''' <summary>
        ''' Covers a file that appears at the output path during conversion after the earlier
        ''' existence check behind GetString248 has passed.
        ''' </summary>
        Public Shared Function GetString236() As String
            Return "変換中に出力先へ同じ名前のファイルが作成されました。上書きが許可されていないため、保存を中止しました。"
        End Function

        ''' <summary>
        ''' Dots on both sides, so something has to follow it. For example, name plus .bak. plus a
        ''' further suffix.
        ''' </summary>
        Public Shared Function GetString237() As String
            Return ".bak."
        End Function

        Public Shared Function GetString238() As String
            Return "変換が完了しました。"
        End Function

        Public Shared Function GetString239() As String
            Return "options"
        End Function

        Public Shared Function GetString240() As String
            Return "原稿の Word ファイルが見つかりません。"
        End Function

        Public Shared Function GetString241() As String
            Return ".docx"
        End Function

        Public Shared Function GetString242() As String
            Return "原稿には Word 文書（.docx）を指定してください。"
        End Function

        Public Shared Function GetString243() As String
            Return "タイトルを入力してください。"
        End Function

        Public Shared Function GetString244() As String
            Return "著者名を入力してください。"
        End Function

        Public Shared Function GetString245() As String
            Return "出力先の EPUB ファイルを指定してください。"
        End Function

        Public Shared Function GetString246() As String
            Return ".epub"
        End Function

        Public Shared Function GetString247() As String
            Return "出力先のファイル名は拡張子を「.epub」にしてください。"
        End Function

        Public Shared Function GetString248() As String
            Return "出力先に同じ名前のファイルがあります。上書きを許可するか、別のファイル名を指定してください。"
        End Function

        ''' <summary>
        ''' The two mutually exclusive pairs of options, one pair in this message and one in
        ''' GetString250. Each message names both choices of its pair.
        ''' </summary>
        Public Shared Function GetString249() As String
            Return "「タイトルページを作成する」と「Word の1ページ目をタイトルページにする」は同時に選べません。"
        End Function

        Public Shared Function GetString250() As String
            Return "「半角英数字の縦中横」と「数字の漢数字変換」は同時に選べません。"
        End Function

        Public Shared Function GetString251() As String
            Return "表紙画像のファイルが見つかりません。"
        End Function

        Public Shared Function GetString252() As String
            Return "表紙画像には JPEG（.jpg / .jpeg）または PNG（.png）のファイルを指定してください。"
        End Function

        Public Shared Function GetString253() As String
            Return "出力先のフォルダーを特定できません。保存先のフォルダーを含めて指定してください。"
        End Function

        ''' <summary>
        ''' If joined with a number formatted by GetString255, 7 becomes heading-0007. D4 pads to at
        ''' least four digits but does not truncate, so 12345 stays 12345.
        ''' </summary>
        Public Shared Function GetString254() As String
            Return "heading-"
        End Function

        Public Shared Function GetString255() As String
            Return "D4"
        End Function

        ''' <summary>
        ''' D3 pads to at least three digits, so 1 gives chapter001 and 1000 gives chapter1000.
        ''' GetString257 uses the same specifier, so an id and its file name formatted from one
        ''' number match as long as both keep D3.
        ''' </summary>
        Public Shared Function GetString256() As String
            Return "chapter{0:D3}"
        End Function

        Public Shared Function GetString257() As String
            Return "chapter{0:D3}.xhtml"
        End Function

        ''' <summary>
        ''' String.Format fills {0}, which sits between full-width parentheses.
        ''' </summary>
        Public Shared Function GetString258() As String
            Return "無題の章（{0}）"
        End Function

        Public Shared Function GetString259() As String
            Return "本文"
        End Function

        Public Shared Function GetString260() As String
            Return "前付け"
        End Function

        Public Shared Function GetString261() As String
            Return "Word 文書に本文の段落がありません。"
        End Function

        ''' <summary>
        ''' A single hash mark, the character that starts a fragment reference inside a link target.
        ''' </summary>
        Public Shared Function GetString262() As String
            Return "#"
        End Function

        Public Shared Function GetString263() As String
            Return "Word の目次"
        End Function

        ''' <summary>
        ''' Two halves of one sentence around a count: this text, the number, then GetString265.
        ''' </summary>
        Public Shared Function GetString264() As String
            Return "Word の目次のうち "
        End Function

        Public Shared Function GetString265() As String
            Return " 件は、本文の見出しやブックマークと対応付けられなかったため目次から除外しました。"
        End Function

        Public Shared Function GetString266() As String
            Return "Word の目次の項目を本文の見出しやブックマークと対応付けられなかったため、本文の見出しから目次を作成しました。"
        End Function

        Public Shared Function GetString267() As String
            Return "本文の見出し"
        End Function

        Public Shared Function GetString268() As String
            Return ":"
        End Function

        ''' <summary>
        ''' Id prefixes that each end in a hyphen, so a number is meant to follow. endnote-,
        ''' footnote- and noteref- are distinct, so note ids and reference ids do not collide.
        ''' </summary>
        Public Shared Function GetString269() As String
            Return "endnote-"
        End Function

        Public Shared Function GetString270() As String
            Return "footnote-"
        End Function

        Public Shared Function GetString271() As String
            Return "noteref-"
        End Function

        Public Shared Function GetString272() As String
            Return "notes.xhtml"
        End Function

        ''' <summary>
        ''' Two halves around the count of unresolved internal links, the same pattern as
        ''' GetString264 and GetString265.
        ''' </summary>
        Public Shared Function GetString273() As String
            Return "リンク先が見つからない文書内リンクが "
        End Function

        Public Shared Function GetString274() As String
            Return " 件あります。これらのリンクは正しく移動できない可能性があります。"
        End Function
    End Class
End Namespace
