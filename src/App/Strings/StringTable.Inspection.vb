' String table entries used by EpubValidation/EpubInspector.vb, EpubValidation/EpubValidator.vb, EpubValidation/EpubReport.vb, EpubValidation/EpubConverter.vb, EpubValidation/EpubCheckResultForm.vb, EpubValidation/TitlePageRenderer.vb and WordToVerticalEpub/MainForm.vb.
Namespace App.Strings
    Partial Friend NotInheritable Class StringTable
        ''' <summary>
        ''' An XML lookup for dc:title, dc:creator or dc:language must pair this URI with the local
        ''' name, for example GetString488. The dc prefix in a file is only an alias, so the URI is
        ''' what decides a match.
        ''' </summary>
        Public Shared Function GetString58() As String
            Return "http://purl.org/dc/elements/1.1/"
        End Function

        Public Shared Function GetString116() As String
            Return "linear"
        End Function

        ''' <summary>
        ''' Zip entry names use forward slashes. A path built as OEBPS\images\a.png names the same
        ''' entry as OEBPS/images/a.png only after each backslash is replaced with GetString145.
        ''' </summary>
        Public Shared Function GetString144() As String
            Return "\"
        End Function

        Public Shared Function GetString145() As String
            Return "/"
        End Function

        ''' <summary>
        ''' As a path segment, .. steps up one folder: from OEBPS/text, ../images/a.png resolves to
        ''' OEBPS/images/a.png. The . from CurrentDirectorySegment stays in the same folder and can
        ''' be dropped.
        ''' </summary>
        Public Shared Function GetString146() As String
            Return ".."
        End Function

        Public Shared Function GetString235() As String
            Return " / "
        End Function

        Public Shared Function GetString277() As String
            Return "mimetype"
        End Function

        ''' <summary>
        ''' Reading systems look for container.xml at this fixed path. Its rootfile must point to
        ''' GetString288.
        ''' </summary>
        Public Shared Function GetString279() As String
            Return "META-INF/container.xml"
        End Function

        Public Shared Function GetString280() As String
            Return "OEBPS/style.css"
        End Function

        Public Shared Function GetString283() As String
            Return "OEBPS/nav.xhtml"
        End Function

        Public Shared Function GetString288() As String
            Return "OEBPS/content.opf"
        End Function

        Public Shared Function GetString469() As String
            Return "対象ファイル: "
        End Function

        Public Shared Function GetString480() As String
            Return "mimetypeがアーカイブの先頭のエントリではありません。"
        End Function

        ''' <summary>
        ''' The text reads "mimetype is not the first entry in the archive". GetString481 covers the
        ''' other mimetype rule, that its content must be application/epub+zip.
        ''' </summary>
        Public Shared Function GetString481() As String
            Return "mimetypeの内容がapplication/epub+zipではありません。"
        End Function

        ''' <summary>
        ''' OPF namespace URI. Finding spine, metadata or manifest by local name (GetString483,
        ''' GetString487, GetString491) needs this URI as well, because the OPF puts them in a
        ''' default namespace.
        ''' </summary>
        Public Shared Function GetString482() As String
            Return "http://www.idpf.org/2007/opf"
        End Function

        Public Shared Function GetString483() As String
            Return "spine"
        End Function

        Public Shared Function GetString484() As String
            Return "page-progression-direction"
        End Function

        Public Shared Function GetString485() As String
            Return "rtl"
        End Function

        ''' <summary>
        ''' Message for when spine's page-progression-direction is not rtl, built from the attribute
        ''' name GetString484 and the value GetString485.
        ''' </summary>
        Public Shared Function GetString486() As String
            Return "spineのpage-progression-directionがrtl（右から左）になっていません。"
        End Function

        Public Shared Function GetString487() As String
            Return "metadata"
        End Function

        Public Shared Function GetString488() As String
            Return "language"
        End Function

        Public Shared Function GetString489() As String
            Return "ja"
        End Function

        Public Shared Function GetString490() As String
            Return "dc:languageがja（日本語）になっていません。"
        End Function

        Public Shared Function GetString491() As String
            Return "manifest"
        End Function

        Public Shared Function GetString492() As String
            Return "item"
        End Function

        Public Shared Function GetString493() As String
            Return "href"
        End Function

        ''' <summary>
        ''' Joined with / and a manifest href, this folder name gives the archive entry to look up.
        ''' For example, style.css becomes OEBPS/style.css, and a missing entry is reported with
        ''' GetString495.
        ''' </summary>
        Public Shared Function GetString494() As String
            Return "OEBPS"
        End Function

        Public Shared Function GetString495() As String
            Return "manifestに記載されたファイルがアーカイブにありません: "
        End Function

        Public Shared Function GetString496() As String
            Return "idref"
        End Function

        Public Shared Function GetString497() As String
            Return "id"
        End Function

        Public Shared Function GetString498() As String
            Return "properties"
        End Function

        Public Shared Function GetString499() As String
            Return "itemref"
        End Function

        ''' <summary>
        ''' Message for a spine itemref that carries an attribute outside the allowed ones. The
        ''' trailing colon and space expect the attribute name after it.
        ''' </summary>
        Public Shared Function GetString500() As String
            Return "spineのitemrefに使用できない属性があります: "
        End Function

        ''' <summary>
        ''' The literal that the vertical-writing check uses. The stylesheet lines in GetString297
        ''' to GetString299 all contain it; GetString502 is the message when it is absent.
        ''' </summary>
        Public Shared Function GetString501() As String
            Return "vertical-rl"
        End Function

        Public Shared Function GetString502() As String
            Return "スタイルシートに縦書きの指定（vertical-rl）がありません。"
        End Function

        Public Shared Function GetString503() As String
            Return "http://www.w3.org/1999/xhtml"
        End Function

        Public Shared Function GetString504() As String
            Return "img"
        End Function

        ''' <summary>
        ''' Names of img attributes whose values GetString510 and GetString511 report when they are
        ''' not integers of 0 or more. For example, 600 passes, while 600px or -1 is reported.
        ''' </summary>
        Public Shared Function GetString505() As String
            Return "width"
        End Function

        Public Shared Function GetString506() As String
            Return "height"
        End Function

        Public Shared Function GetString507() As String
            Return "XHTMLファイルを読み込めません: "
        End Function

        ''' <summary>
        ''' Messages ending in a colon and space expect detail text, such as an exception message or
        ''' a file name, to be appended after them.
        ''' </summary>
        Public Shared Function GetString508() As String
            Return "EPUBの構造検証中にエラーが発生しました: "
        End Function

        Public Shared Function GetString509() As String
            Return "EPUBの構造検証に合格しました。"
        End Function

        Public Shared Function GetString510() As String
            Return "img要素の"
        End Function

        Public Shared Function GetString511() As String
            Return "属性が0以上の整数ではありません: "
        End Function

        Public Shared Function GetString512() As String
            Return "必須ファイルがありません: "
        End Function

        Public Shared Function GetString513() As String
            Return "XMLとして正しく読み込めません: "
        End Function

        Public Shared Function GetString658() As String
            Return "×"
        End Function

        Public Shared Function GetString704() As String
            Return "EPUB検査レポート"
        End Function

        ''' <summary>
        ''' Separator under the report title GetString704.
        ''' </summary>
        Public Shared Function GetString705() As String
            Return "========================================"
        End Function

        Public Shared Function GetString706() As String
            Return "ファイルサイズ: "
        End Function

        Public Shared Function GetString707() As String
            Return "エラー: "
        End Function

        ''' <summary>
        ''' The statistics line is built by alternating labels and counts. For example, XHTML: 3,
        ''' then " / 画像: " with 2, then " / 目次リンク: " with 5 gives XHTML: 3 / 画像: 2 / 目次リンク: 5.
        ''' </summary>
        Public Shared Function GetString710() As String
            Return "XHTML: "
        End Function

        Public Shared Function GetString711() As String
            Return " / 画像: "
        End Function

        Public Shared Function GetString712() As String
            Return " / 目次リンク: "
        End Function

        Public Shared Function GetString713() As String
            Return " / 内部リンク: "
        End Function

        Public Shared Function GetString714() As String
            Return " / 外部リンク: "
        End Function

        Public Shared Function GetString715() As String
            Return " / 注釈参照: "
        End Function

        Public Shared Function GetString716() As String
            Return " / ルビ: "
        End Function

        Public Shared Function GetString717() As String
            Return " / 縦中横: "
        End Function

        Public Shared Function GetString718() As String
            Return " / メタ表現: "
        End Function

        ''' <summary>
        ''' Verdict lines: "no errors found", or "there are errors, see the Error section below".
        ''' GetString721 adds a note that warnings exist.
        ''' </summary>
        Public Shared Function GetString719() As String
            Return "判定: エラーは見つかりませんでした。"
        End Function

        Public Shared Function GetString720() As String
            Return "判定: エラーがあります。下の「エラー」の項目を確認してください。"
        End Function

        Public Shared Function GetString721() As String
            Return "警告があります。必要に応じて内容を確認してください。"
        End Function

        Public Shared Function GetString722() As String
            Return "【メタ表現の検出】"
        End Function

        Public Shared Function GetString723() As String
            Return "検出数: "
        End Function

        Public Shared Function GetString724() As String
            Return "件"
        End Function

        ''' <summary>
        ''' Bullet for one detected item. GetString726 adds ほか ("and others") to show that the list
        ''' of examples was cut short.
        ''' </summary>
        Public Shared Function GetString725() As String
            Return "・"
        End Function

        Public Shared Function GetString726() As String
            Return "・ほか"
        End Function

        Public Shared Function GetString727() As String
            Return "原稿に注記や記法の記号がそのまま残っていないか確認してください。"
        End Function

        ''' <summary>
        ''' Severity labels meaning error, warning and information.
        ''' </summary>
        Public Shared Function GetString728() As String
            Return "エラー"
        End Function

        Public Shared Function GetString729() As String
            Return "警告"
        End Function

        Public Shared Function GetString730() As String
            Return "情報"
        End Function

        Public Shared Function GetString731() As String
            Return "■ "
        End Function

        Public Shared Function GetString732() As String
            Return " バイト"
        End Function

        ''' <summary>
        ''' .NET custom numeric format with exactly one decimal place: 2.46 becomes 2.5 and 12
        ''' becomes 12.0. It is followed by the KB or MB unit in GetString734 or GetString736, while
        ''' GetString732 labels plain byte counts.
        ''' </summary>
        Public Shared Function GetString733() As String
            Return "0.0"
        End Function

        Public Shared Function GetString734() As String
            Return " KB"
        End Function

        Public Shared Function GetString735() As String
            Return "0.0"
        End Function

        Public Shared Function GetString736() As String
            Return " MB"
        End Function

        Public Shared Function GetString737() As String
            Return "EPUBファイルが見つかりません。"
        End Function

        Public Shared Function GetString738() As String
            Return "EPUBの基本構造チェックに合格しました。"
        End Function

        Public Shared Function GetString739() As String
            Return "EPUBの検査中にエラーが発生しました: "
        End Function

        Public Shared Function GetString740() As String
            Return "問題は見つかりませんでした。"
        End Function

        Public Shared Function GetString741() As String
            Return ".xhtml"
        End Function

        Public Shared Function GetString742() As String
            Return "XHTMLを解析できません: "
        End Function

        Public Shared Function GetString743() As String
            Return "XHTMLファイルがありません。"
        End Function

        Public Shared Function GetString744() As String
            Return "OPFにmetadata要素がありません。"
        End Function

        Public Shared Function GetString745() As String
            Return "タイトル（dc:title）が空です。"
        End Function

        Public Shared Function GetString746() As String
            Return "著者名（dc:creator）が空です。"
        End Function

        Public Shared Function GetString747() As String
            Return "言語（dc:language）がjaではありません: "
        End Function

        Public Shared Function GetString748() As String
            Return "OPFにmanifest要素がありません。"
        End Function

        Public Shared Function GetString749() As String
            Return "idのないmanifest項目があります。"
        End Function

        ''' <summary>
        ''' Duplicate-id message for the manifest. The similar message in GetString771 has no
        ''' manifest qualifier and is paired with GetString772's " / id: " label.
        ''' </summary>
        Public Shared Function GetString750() As String
            Return "manifestのidが重複しています: "
        End Function

        Public Shared Function GetString751() As String
            Return "hrefのないmanifest項目があります: "
        End Function

        Public Shared Function GetString752() As String
            Return "manifestのhrefが重複しています: "
        End Function

        Public Shared Function GetString753() As String
            Return "nav"
        End Function

        Public Shared Function GetString754() As String
            Return "vertical-rl"
        End Function

        Public Shared Function GetString755() As String
            Return "ナビゲーション文書（properties=""nav""）がmanifestにありません。"
        End Function

        ''' <summary>
        ''' Two opposite notes: one says the manifest carries a vertical-rl property, the other says
        ''' it has none because vertical writing is set through the stylesheet's writing-mode. The
        ''' first pairs with the literal in GetString754.
        ''' </summary>
        Public Shared Function GetString756() As String
            Return "manifestに縦書き（vertical-rl）のプロパティ指定があります。"
        End Function

        Public Shared Function GetString757() As String
            Return "manifestには縦書きのプロパティ指定はありません（縦書きはスタイルシートのwriting-modeで指定します）。"
        End Function

        Public Shared Function GetString758() As String
            Return "OPFにspine要素がありません。"
        End Function

        Public Shared Function GetString759() As String
            Return "idrefのないitemrefがspineにあります。"
        End Function

        Public Shared Function GetString760() As String
            Return "spineのidrefに対応するmanifest項目がありません: "
        End Function

        Public Shared Function GetString761() As String
            Return "spineにitemrefがありません。"
        End Function

        Public Shared Function GetString762() As String
            Return "ナビゲーション文書の目次（nav）にリンクがありません。"
        End Function

        ''' <summary>
        ''' Count messages put the number between the label and 件 ("items"). For example, 4 links
        ''' gives ナビゲーション文書の目次リンク: 4件.
        ''' </summary>
        Public Shared Function GetString763() As String
            Return "ナビゲーション文書の目次リンク: "
        End Function

        Public Shared Function GetString764() As String
            Return "件"
        End Function

        Public Shared Function GetString765() As String
            Return "ナビゲーション文書が見つかりません。"
        End Function

        Public Shared Function GetString766() As String
            Return "目次ページにリンクがありません。"
        End Function

        Public Shared Function GetString767() As String
            Return "目次ページのリンク: "
        End Function

        Public Shared Function GetString768() As String
            Return "件"
        End Function

        Public Shared Function GetString769() As String
            Return "目次ページはありません。"
        End Function

        Public Shared Function GetString770() As String
            Return "OPFを読み込めません: "
        End Function

        Public Shared Function GetString771() As String
            Return "idが重複しています: "
        End Function

        Public Shared Function GetString772() As String
            Return " / id: "
        End Function

        Public Shared Function GetString773() As String
            Return "ルビ（rt）が空です: "
        End Function

        Public Shared Function GetString774() As String
            Return "rt要素のないルビがあります: "
        End Function

        Public Shared Function GetString775() As String
            Return "class"
        End Function

        Public Shared Function GetString776() As String
            Return "src"
        End Function

        Public Shared Function GetString777() As String
            Return "alt"
        End Function

        Public Shared Function GetString778() As String
            Return "src属性のない画像があります: "
        End Function

        Public Shared Function GetString779() As String
            Return "画像ファイルが見つかりません"
        End Function

        Public Shared Function GetString780() As String
            Return "画像に代替テキスト（alt）がありません: "
        End Function

        Public Shared Function GetString781() As String
            Return "a"
        End Function

        ''' <summary>
        ''' Namespace URI for epub:type attributes. A lookup for values such as GetString980 or
        ''' GetString818 has to use this URI, whatever prefix the file declares.
        ''' </summary>
        Public Shared Function GetString782() As String
            Return "http://www.idpf.org/2007/ops"
        End Function

        Public Shared Function GetString783() As String
            Return "外部リンク: "
        End Function

        Public Shared Function GetString784() As String
            Return "注釈への参照: "
        End Function

        Public Shared Function GetString785() As String
            Return "ルビ: "
        End Function

        Public Shared Function GetString786() As String
            Return "メタ表現の可能性がある記述: "
        End Function

        ''' <summary>
        ''' Follows a count of possible markup leftovers and tells the reader to see the detection
        ''' section of the report headed by GetString722.
        ''' </summary>
        Public Shared Function GetString787() As String
            Return "件（レポートの「メタ表現の検出」を確認してください）"
        End Function

        Public Shared Function GetString788() As String
            Return "縦中横: "
        End Function

        ''' <summary>
        ''' A count goes between the two pieces. For example, 3 gives 文字化けを示す置換文字（U+FFFD）が3文字あります。,
        ''' meaning three replacement characters that signal garbled text. GetString791 and
        ''' GetString792 do the same for private-use characters, which some devices cannot display.
        ''' </summary>
        Public Shared Function GetString789() As String
            Return "文字化けを示す置換文字（U+FFFD）が"
        End Function

        Public Shared Function GetString790() As String
            Return "文字あります。"
        End Function

        Public Shared Function GetString791() As String
            Return "私用領域の文字（外字）が"
        End Function

        Public Shared Function GetString792() As String
            Return "文字あります。端末によっては正しく表示されません。"
        End Function

        Public Shared Function GetString793() As String
            Return "nav.xhtml"
        End Function

        Public Shared Function GetString794() As String
            Return "toc.xhtml"
        End Function

        ''' <summary>
        ''' Regular expression with seven alternatives. They match: full-width ［＃…］ notes; ASCII
        ''' [#…] notes; a bar, then 1–40 base characters and a 《…》 reading; a bare 《…》;
        ''' {base|reading}; 1–4 letters, digits or ! ? between carets; and HTML-like tags. For
        ''' example, ｜漢字《かんじ》 matches the third alternative, and &lt;b&gt; matches the last.
        ''' </summary>
        Public Shared Function GetString795() As String
            Return "［＃[^］]*］|\[#[^\]]*\]|[|｜][^|｜《》]{1,40}《[^《》]{1,40}》|《[^《》]{1,40}》|\{[^{}|｜]{1,40}[|｜][^{}]{1,40}\}|\^[0-9A-Za-z!?！？]{1,4}\^|</?[A-Za-z][A-Za-z0-9]*(?:\s[^<>]*)?/?>"
        End Function

        ''' <summary>
        ''' Pieces that wrap a found passage in corner brackets and its location in parentheses, for
        ''' example 「…」（x.xhtml）. GetString800 marks shortened text, and GetString799 indents a
        ''' line.
        ''' </summary>
        Public Shared Function GetString796() As String
            Return "「"
        End Function

        Public Shared Function GetString797() As String
            Return "」（"
        End Function

        Public Shared Function GetString798() As String
            Return "）"
        End Function

        Public Shared Function GetString799() As String
            Return "  "
        End Function

        Public Shared Function GetString800() As String
            Return "…"
        End Function

        Public Shared Function GetString801() As String
            Return "画像ファイルが空です: "
        End Function

        Public Shared Function GetString802() As String
            Return "画像のサイズを取得できません: "
        End Function

        ''' <summary>
        ''' Warning that the cover image's longer side is under 1200 pixels. GetString804 opens the
        ''' parenthesis placed around the measured size that follows.
        ''' </summary>
        Public Shared Function GetString803() As String
            Return "表紙画像の長辺が1200ピクセル未満です: "
        End Function

        Public Shared Function GetString804() As String
            Return "（"
        End Function

        Public Shared Function GetString805() As String
            Return "画像が小さいため、表示が粗くなる可能性があります: "
        End Function

        Public Shared Function GetString806() As String
            Return "画像を読み込めません: "
        End Function

        Public Shared Function GetString807() As String
            Return "画像ファイル: "
        End Function

        Public Shared Function GetString808() As String
            Return "件"
        End Function

        Public Shared Function GetString809() As String
            Return "スタイルシートに縦書きの指定（vertical-rl）がありません。"
        End Function

        Public Shared Function GetString810() As String
            Return "ruby"
        End Function

        Public Shared Function GetString811() As String
            Return "ルビがありますが、スタイルシートにルビの指定がありません。"
        End Function

        ''' <summary>
        ''' Property name looked for in the stylesheet when tate-chu-yoko (horizontal-in-vertical)
        ''' text is present; GetString813 is the message when it is missing. GetString318 includes
        ''' this name.
        ''' </summary>
        Public Shared Function GetString812() As String
            Return "text-combine-upright"
        End Function

        Public Shared Function GetString813() As String
            Return "縦中横がありますが、スタイルシートにtext-combine-uprightの指定がありません。"
        End Function

        Public Shared Function GetString814() As String
            Return "リンク先のファイルが見つかりません: "
        End Function

        ''' <summary>
        ''' Arrow placed between a link's source and its missing target. GetString816 is used when
        ''' the file exists but the id after # does not.
        ''' </summary>
        Public Shared Function GetString815() As String
            Return " → "
        End Function

        Public Shared Function GetString816() As String
            Return "リンク先のidが見つかりません: "
        End Function

        Public Shared Function GetString817() As String
            Return ": "
        End Function

        Public Shared Function GetString818() As String
            Return "toc"
        End Function

        ''' <summary>
        ''' Cover file names in the images folder, each with a matching media type: jpg and jpeg
        ''' take GetString133, and png takes GetString130.
        ''' </summary>
        Public Shared Function GetString819() As String
            Return "cover.jpg"
        End Function

        Public Shared Function GetString820() As String
            Return "cover.jpeg"
        End Function

        Public Shared Function GetString821() As String
            Return "cover.png"
        End Function

        Public Shared Function GetString980() As String
            Return "noteref"
        End Function

        ''' <summary>
        ''' Same text as GetString235; editing one leaves the other unchanged.
        ''' </summary>
        Public Shared Function Cn() As String
            Return " / "
        End Function

        Public Shared Function CurrentDirectorySegment() As String
            Return "."
        End Function

        Public Shared Function G() As String
            Return "tcy"
        End Function

        Public Shared Function cG() As String
            Return "title.xhtml"
        End Function

        ''' <summary>
        ''' These return the same text as GetString280, GetString284, GetString288, GetString283 and
        ''' GetString285. The texts must stay equal for both sets of names to refer to the same
        ''' archive entries.
        ''' </summary>
        Public Shared Function cK() As String
            Return "OEBPS/style.css"
        End Function

        Public Shared Function cM() As String
            Return "OEBPS/toc.xhtml"
        End Function

        Public Shared Function cO() As String
            Return "OEBPS/content.opf"
        End Function

        Public Shared Function cl() As String
            Return "OEBPS/nav.xhtml"
        End Function

        Public Shared Function hD() As String
            Return "OEBPS/"
        End Function
    End Class
End Namespace
