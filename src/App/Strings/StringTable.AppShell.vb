' String table entries used by EpubValidation/AboutForm.vb, AppInfo.vb, SettingsStore.vb, HelpForm.vb, ActivationForm.vb, LicenseStorage.vb and Program.vb.
Namespace App.Strings
    Partial Friend NotInheritable Class StringTable
        ''' <summary>
        ''' Returns fixed Japanese interface text and a few bare file names for the about box, help
        ''' page, manual lookup, activation, license storage and crash messages. Each entry is a
        ''' Shared function that returns a literal. The private constructor and NotInheritable keep
        ''' the type from being created or subclassed, so it is reached only through these shared
        ''' members. Because the class is Partial, these members share one type with the converter
        ''' and document-reader parts, so each member name has to be unique across all three files.
        ''' Several entries are fragments that are only complete once a value is joined to them.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Shared Function GetString0() As String
            Return "バージョン情報"
        End Function

        ''' <summary>
        ''' Application title. GetString11 repeats the same wording with a version marker, so
        ''' renaming the title means editing both strings.
        ''' </summary>
        Public Shared Function GetString2() As String
            Return "かんたん縦書きコンバータ"
        End Function

        ''' <summary>
        ''' Ends with a space so that a value can be appended directly after the label. GetString4
        ''' follows the same pattern for the license state.
        ''' </summary>
        Public Shared Function GetString3() As String
            Return "バージョン: "
        End Function

        Public Shared Function GetString4() As String
            Return "ライセンス: "
        End Function

        Public Shared Function GetString5() As String
            Return "Word 原稿（.docx）から縦書きの電子書籍（EPUB 3）を作成し、その仕上がりを確認するためのツールです。"
        End Function

        Public Shared Function GetString6() As String
            Return "EPUB の検証には、W3C が公開しているオープンソースの検証ツール EPUBCheck と Java を利用しています。"
        End Function

        Public Shared Function GetString7() As String
            Return "使い方の詳細は、メイン画面のヘルプとマニュアルをご覧ください。"
        End Function

        ''' <summary>
        ''' Means "unknown". It is the fallback text when a value such as the version cannot be
        ''' determined.
        ''' </summary>
        Public Shared Function GetString9() As String
            Return "不明"
        End Function

        ''' <summary>
        ''' Ends with the abbreviation for version but has no number, so a version string has to be
        ''' appended to make a complete title.
        ''' </summary>
        Public Shared Function GetString11() As String
            Return "かんたん縦書きコンバータ Ver."
        End Function

        ''' <summary>
        ''' ASCII-only identifier with no spaces or path separators, so it can be used as a single
        ''' folder or key segment where the Japanese title could not.
        ''' </summary>
        Public Shared Function GetString14() As String
            Return "KantanTategakiConverter"
        End Function

        ''' <summary>
        ''' Bare file name with no folder part. It has to be combined with a directory before it can
        ''' be opened or written.
        ''' </summary>
        Public Shared Function GetString15() As String
            Return "settings.json"
        End Function

        ''' <summary>
        ''' Ends with a spaced dash, so another title is meant to follow it in a window caption.
        ''' </summary>
        Public Shared Function GetString514() As String
            Return "使い方 - "
        End Function

        Public Shared Function GetString515() As String
            Return "かんたん縦書きコンバータの使い方"
        End Function

        Public Shared Function GetString516() As String
            Return "マニュアルを開く"
        End Function

        Public Shared Function GetString517() As String
            Return "このプログラムは、Word で書いた原稿（.docx）を縦書きの電子書籍（EPUB 3）に変換し、仕上がりを確認するためのツールです。画面の上から順に設定して変換ボタンを押すだけで EPUB ファイルができあがります。"
        End Function

        ''' <summary>
        ''' From here through GetString541, bracketed section headings numbered 1 to 8 alternate
        ''' with the paragraphs under them. Adding a section means renumbering the headings that
        ''' follow it by hand.
        ''' </summary>
        Public Shared Function GetString518() As String
            Return "【1. ファイルを選ぶ】"
        End Function

        Public Shared Function GetString519() As String
            Return "原稿の欄に Word 原稿（.docx）を、表紙の欄に表紙画像（JPEG または PNG）を指定します。各欄の右にあるボタンで選ぶほか、ファイルを欄にドラッグ＆ドロップしても指定できます。表紙は省略できます。"
        End Function

        Public Shared Function GetString520() As String
            Return "原稿を選ぶと、タイトル・著者・出力先が自動で入力され、原稿の文字数が表示されます。タイトル、サブタイトル、著者は自由に書き換えられます。出力先には、作成する EPUB ファイルの保存場所とファイル名を指定します。"
        End Function

        Public Shared Function GetString521() As String
            Return "【2. 本文の変換】"
        End Function

        Public Shared Function GetString522() As String
            Return "半角英数字を自動で縦中横にする: 本文中の短い半角の数字や英字（「12」「OK」など）を自動で縦中横にし、縦書きでも横向きに倒れずに読めるようにします。"
        End Function

        Public Shared Function GetString523() As String
            Return "数字を漢数字に変換する: 算用数字を「百二十三」のような漢数字に置き換えます。変換しない: 原稿の文字をそのまま使います。"
        End Function

        Public Shared Function GetString524() As String
            Return "【3. 目次と章の分割】"
        End Function

        Public Shared Function GetString525() As String
            Return "目次を作成する設定をオンにすると、見出し 1～3 の段落から目次を作ります。原稿に Word の目次がある場合は、そちらを優先して使うこともできます。見出し 1 で分割する設定をオンにすると、見出し 1 ごとにファイルを分け、章の始まりが必ず新しいページになります。"
        End Function

        Public Shared Function GetString526() As String
            Return "【4. 扉（タイトルページ）】"
        End Function

        Public Shared Function GetString527() As String
            Return "タイトルページを自動作成する: 入力したタイトル・サブタイトル・著者から扉のページを作ります。Word の 1 ページ目をタイトルページにする: 原稿の 1 ページ目を画像にして扉として使い、本文は 2 ページ目から始まります。タイトルページなし: 扉を付けません。"
        End Function

        ''' <summary>
        ''' Describes in prose which settings the reset button restores and which it keeps. Nothing
        ''' in this string enforces that behaviour.
        ''' </summary>
        Public Shared Function GetString528() As String
            Return "タイトルページの設定の横にある「既定値に戻す」ボタンを押すと、本文の変換・目次・扉の設定とウィンドウの大きさが最初の状態に戻ります（原稿、出力先、著者名はそのままです）。"
        End Function

        Public Shared Function GetString529() As String
            Return "【5. 変換】"
        End Function

        Public Shared Function GetString530() As String
            Return "設定が済んだら変換ボタンを押します。同じ名前のファイルがすでにある場合は、上書きしてよいかを確認します。変換が終わると自動で内容を検査して結果を表示します。進み具合と記録は画面下のログに表示されます。"
        End Function

        Public Shared Function GetString531() As String
            Return "【6. 変換後の確認】"
        End Function

        Public Shared Function GetString532() As String
            Return "EPUB 検査: 作成した EPUB の構成やルビ、縦中横などをこのプログラム自身で調べ、エラーと警告を一覧にします。結果はコピーしたり、ファイルに保存したりできます。EPUBCheck で検証: Java と EPUBCheck を使って、EPUB が規格に合っているかを検証します。"
        End Function

        Public Shared Function GetString533() As String
            Return "ビューアで開く: パソコンにインストールされている電子書籍ビューアで、作成した EPUB を開きます。フォルダを開く: 保存先のフォルダを開き、作成したファイルを選択した状態で表示します。"
        End Function

        Public Shared Function GetString534() As String
            Return "【7. EPUB チェックと設定】"
        End Function

        Public Shared Function GetString535() As String
            Return "EPUB チェックを使うには、Java と EPUBCheck（W3C が公開している EPUB の検証ツール）をあらかじめ用意しておく必要があります。"
        End Function

        ''' <summary>
        ''' Says that the viewer, EPUBCheck and Java locations are detected automatically and can be
        ''' set in the settings screen. GetString537 continues the same topic.
        ''' </summary>
        Public Shared Function GetString536() As String
            Return "電子書籍ビューア、EPUBCheck、Java の場所は自動で探します。見つからない場合は、画面右上のボタンから設定画面を開いて、場所を指定してください。"
        End Function

        Public Shared Function GetString537() As String
            Return "設定画面では、それぞれのファイルを選び直したり、自動検出をやり直したりできます。"
        End Function

        Public Shared Function GetString538() As String
            Return "著者名、出力先のフォルダ、各オプション、ウィンドウの大きさは自動で保存され、次に起動したときに復元されます。"
        End Function

        Public Shared Function GetString539() As String
            Return "【8. 無料版とライセンス認証】"
        End Function

        ''' <summary>
        ''' The 15,000-character free limit is written as literal text here and in GetString599,
        ''' GetString611 and GetString615. The number is not a parameter, so changing the limit
        ''' means editing each of these strings.
        ''' </summary>
        Public Shared Function GetString540() As String
            Return "無料版では、本文が 15,000 文字までの原稿を変換できます。15,000 文字を超える原稿を変換するには、ライセンス認証のボタンを押してライセンスコードを入力し、Pro 版として認証してください。認証の状態は画面上部に表示されます。"
        End Function

        ''' <summary>
        ''' Names manual.pdf and manual.html in prose. The same names are the values of GetString542
        ''' and GetString543 and appear again in GetString547, so a rename has to touch all four.
        ''' </summary>
        Public Shared Function GetString541() As String
            Return "詳しい説明は、「マニュアルを開く」ボタンから、プログラムのフォルダにあるマニュアル（manual.pdf または manual.html）をご覧ください。"
        End Function

        ''' <summary>
        ''' Bare file names, PDF first and then HTML. Which one is tried first is decided where they
        ''' are used, not here.
        ''' </summary>
        Public Shared Function GetString542() As String
            Return "manual.pdf"
        End Function

        Public Shared Function GetString543() As String
            Return "manual.html"
        End Function

        ''' <summary>
        ''' Shown when a manual file exists but cannot be opened. GetString546 and GetString547
        ''' cover the case where neither file is present.
        ''' </summary>
        Public Shared Function GetString544() As String
            Return "マニュアルを開けませんでした。"
        End Function

        Public Shared Function GetString545() As String
            Return "マニュアル"
        End Function

        Public Shared Function GetString546() As String
            Return "マニュアルが見つかりませんでした。"
        End Function

        Public Shared Function GetString547() As String
            Return "プログラムのフォルダに manual.pdf または manual.html があるか確認してください。"
        End Function

        Public Shared Function GetString598() As String
            Return "Pro 版のライセンス認証"
        End Function

        Public Shared Function GetString599() As String
            Return "購入時にお知らせしたライセンスコードを入力して、「認証する」を押してください。認証すると、15,000 文字を超える原稿も変換できるようになります。"
        End Function

        ''' <summary>
        ''' Tells the user that hyphens, spaces and letter case in the license code do not matter.
        ''' The string only states this and does no normalising itself.
        ''' </summary>
        Public Shared Function GetString600() As String
            Return "ハイフンや空白は入力してもしなくてもかまいません。英字の大文字と小文字は区別しません。"
        End Function

        Public Shared Function GetString601() As String
            Return "認証する"
        End Function

        Public Shared Function GetString604() As String
            Return "39077ba2edffa5f0"
        End Function

        Public Shared Function GetString605() As String
            Return "e6c318307933d3dc"
        End Function

        Public Shared Function GetString606() As String
            Return "0bb34d24f91d8d4a"
        End Function

        Public Shared Function GetString607() As String
            Return "16490fa32e67c0cc"
        End Function

        Public Shared Function GetString608() As String
            Return "EVC-PRO|2|ACTIVATED"
        End Function

        ''' <summary>
        ''' Empty-input and wrong-code messages for activation. GetString611 and GetString612 cover
        ''' success and a failed save.
        ''' </summary>
        Public Shared Function GetString609() As String
            Return "ライセンスコードを入力してください。"
        End Function

        Public Shared Function GetString610() As String
            Return "ライセンスコードが正しくありません。入力した内容を確認してください。"
        End Function

        Public Shared Function GetString611() As String
            Return "ライセンス認証が完了しました。15,000 文字を超える原稿も変換できるようになりました。"
        End Function

        Public Shared Function GetString612() As String
            Return "認証情報を保存できませんでした。"
        End Function

        ''' <summary>
        ''' Bare file name with no folder part, like GetString15.
        ''' </summary>
        Public Shared Function GetString613() As String
            Return "license.dat"
        End Function

        ''' <summary>
        ''' The two license status labels. Only the free label quotes the character limit.
        ''' </summary>
        Public Shared Function GetString614() As String
            Return "Pro 版（認証済み）"
        End Function

        Public Shared Function GetString615() As String
            Return "無料版（15,000 文字まで）"
        End Function

        ''' <summary>
        ''' Message for an error the program can continue after; it asks for a restart only if work
        ''' cannot go on. GetString701 is the matching short caption word.
        ''' </summary>
        Public Shared Function GetString700() As String
            Return "予期しないエラーが発生しました。作業を続けられない場合は、プログラムを再起動してください。"
        End Function

        Public Shared Function GetString701() As String
            Return "エラー"
        End Function

        ''' <summary>
        ''' Fatal counterpart: this message says the program will now end, and GetString703 is its
        ''' caption.
        ''' </summary>
        Public Shared Function GetString702() As String
            Return "予期しない重大なエラーが発生したため、プログラムを終了します。"
        End Function

        Public Shared Function GetString703() As String
            Return "重大なエラー"
        End Function

        ''' <summary>
        ''' Button caption meaning "Close".
        ''' </summary>
        Public Shared Function CloseText() As String
            Return "閉じる"
        End Function

        ''' <summary>
        ''' Font family name. a() returns the identical literal, so changing the interface font
        ''' means editing both functions.
        ''' </summary>
        Public Shared Function FontName() As String
            Return "Yu Gothic UI"
        End Function

        Public Shared Function a() As String
            Return "Yu Gothic UI"
        End Function
    End Class
End Namespace
