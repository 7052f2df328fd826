' String table entries used by EpubValidation/DocxBookReader.vb and EpubValidation/EpubInspector.vb.
Namespace App.Strings
    Partial Friend NotInheritable Class StringTable
        ''' <summary>
        ''' Holds the names, paths, patterns and messages for reading a Word .docx package as Open
        ''' XML. They include part paths inside the ZIP, namespace URIs, WordprocessingML element
        ''' and attribute local names, attribute values from the standard, regular expressions for
        ''' field codes and contents lines, and warning texts with {0} placeholders. Element names
        ''' are bare local names, so each one matches real elements only when paired with the right
        ''' namespace: x() for WordprocessingML, dC() or dD() for drawing, and aE() or aF() for
        ''' relationships. A few literals appear twice under different members, such as instrText in
        ''' hH and fN.
        ''' </summary>
        Public Shared Function GetString899() As String
            Return "HYPERLINK"
        End Function

        ''' <summary>
        ''' Anchored match for a whole value made of toc or 目次 followed only by digits, capturing
        ''' the digits as group 1. For example, toc2 yields 2, while toc or toc2a do not match.
        ''' Letter case matters unless the pattern is run with IgnoreCase.
        ''' </summary>
        Public Shared Function BA() As String
            Return "^(?:toc|目次)(\d+)$"
        End Function

        ''' <summary>
        ''' Matches a trailing dot leader with an optional page number: optional ASCII or full-width
        ''' spaces, two or more of the listed dot characters, optional spaces, then optional digits
        ''' up to the end. In 第一章……12 it matches ……12; a single period does not count as a leader.
        ''' </summary>
        Public Shared Function BB() As String
            Return "[ 　]*[\.．・…‥]{2,}[ 　]*\d*$"
        End Function

        Public Shared Function BC() As String
            Return " "
        End Function

        ''' <summary>
        ''' Uses a variable-length lookbehind, which .NET allows, so the match is only the target
        ''' token. HYPERLINK \l "mark1" and PAGEREF mark1 \h both yield mark1. The token stops at
        ''' whitespace, a quote or a backslash.
        ''' </summary>
        Public Shared Function BD() As String
            Return "(?<=HYPERLINK\s+\\l\s+""?|PAGEREF\s+)[^\s""\\]+"
        End Function

        Public Shared Function BE() As String
            Return "Type"
        End Function

        Public Shared Function BF() As String
            Return "Id"
        End Function

        Public Shared Function BG() As String
            Return "id"
        End Function

        ''' <summary>
        ''' Captures in group 1 the token after a \l switch with an optional opening quote. Unlike
        ''' BD, it consumes the switch, so the value has to be read from the group, not the whole
        ''' match.
        ''' </summary>
        Public Shared Function BH() As String
            Return "\\l\s+""?([^""\s\\]+)"
        End Function

        Public Shared Function BI() As String
            Return "separator"
        End Function

        Public Shared Function BJ() As String
            Return "本文中の注の参照のうち、対応する注が見つからないものが {0} 件あります。"
        End Function

        ''' <summary>
        ''' In the package relationship format, a TargetMode attribute of External (fC) marks a
        ''' Target outside the package, such as a web link, rather than a part inside it.
        ''' </summary>
        Public Shared Function BK() As String
            Return "TargetMode"
        End Function

        ''' <summary>
        ''' Relationship Targets in word/_rels files are relative to the word folder. Prefixing this
        ''' gives the part name, for example media/image1.png becomes word/media/image1.png.
        ''' </summary>
        Public Shared Function BL() As String
            Return "word/"
        End Function

        ''' <summary>
        ''' Begins with a closing bracket, so fF's opening 画像「 and an image name come before it. BQ
        ''' follows the same pattern and then takes an error text.
        ''' </summary>
        Public Shared Function BM() As String
            Return "」は 64MB を超えるため読み込みませんでした。"
        End Function

        ''' <summary>
        ''' MIME types for PNG and JPEG (fO). .jpg and .jpeg (fL, BO) are both listed as extensions.
        ''' </summary>
        Public Shared Function BN() As String
            Return "image/png"
        End Function

        Public Shared Function BO() As String
            Return ".jpeg"
        End Function

        Public Shared Function BP() As String
            Return "img"
        End Function

        Public Shared Function BQ() As String
            Return "」を読み込めませんでした: "
        End Function

        Public Shared Function BR() As String
            Return "embed"
        End Function

        Public Shared Function BS() As String
            Return "descr"
        End Function

        Public Shared Function BT() As String
            Return "cx"
        End Function

        Public Shared Function BU() As String
            Return "\"
        End Function

        ''' <summary>
        ''' A relative Target may contain .. segments that climb out of the word folder. BU is the
        ''' backslash that Windows-style paths use instead of a slash.
        ''' </summary>
        Public Shared Function BV() As String
            Return ".."
        End Function

        ''' <summary>
        ''' In WordprocessingML, pgSz's w attribute is the page width in twentieths of a point.
        ''' pgMar (gM) carries top, left, bottom and right margins in the same unit.
        ''' </summary>
        Public Shared Function BW() As String
            Return "pgSz"
        End Function

        Public Shared Function BX() As String
            Return "w"
        End Function

        Public Shared Function BY() As String
            Return "top"
        End Function

        Public Shared Function BZ() As String
            Return "left"
        End Function

        ''' <summary>
        ''' jc alignment values. both (gY) means justified, and distribute spreads characters across
        ''' the whole line.
        ''' </summary>
        Public Shared Function CA() As String
            Return "center"
        End Function

        Public Shared Function CB() As String
            Return "distribute"
        End Function

        ''' <summary>
        ''' rFonts attributes that each name a font for one script range: ascii, eastAsia (gZ) and
        ''' hAnsi (hA).
        ''' </summary>
        Public Shared Function CC() As String
            Return "ascii"
        End Function

        ''' <summary>
        ''' Under the standard's on/off type, a toggle such as b, i or u is switched off by a val of
        ''' false, off or 0 (hB). A bare element with no val means on.
        ''' </summary>
        Public Shared Function CD() As String
            Return "false"
        End Function

        Public Shared Function CE() As String
            Return "off"
        End Function

        Public Shared Function F() As String
            Return "."
        End Function

        ''' <summary>
        ''' Main document part. Its absence is what dG's message describes as a file that is
        ''' probably not a .docx.
        ''' </summary>
        Public Shared Function Y() As String
            Return "word/document.xml"
        End Function

        Public Shared Function Z() As String
            Return "p"
        End Function

        Public Shared Function aA() As String
            Return "pPr"
        End Function

        Public Shared Function aB() As String
            Return "val"
        End Function

        Public Shared Function aC() As String
            Return "目次"
        End Function

        ''' <summary>
        ''' Dublin Core namespace, used in docProps/core.xml (dE) for title (aG) and creator (dF).
        ''' </summary>
        Public Shared Function aD() As String
            Return "http://purl.org/dc/elements/1.1/"
        End Function

        ''' <summary>
        ''' officeDocument relationships namespace, which holds the r:id attributes on hyperlink and
        ''' the r:embed attribute on blip.
        ''' </summary>
        Public Shared Function aE() As String
            Return "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
        End Function

        ''' <summary>
        ''' Package relationships namespace for elements inside .rels parts, such as Relationship
        ''' (eH) with its Id, Type and Target attributes.
        ''' </summary>
        Public Shared Function aF() As String
            Return "http://schemas.openxmlformats.org/package/2006/relationships"
        End Function

        Public Shared Function aG() As String
            Return "title"
        End Function

        Public Shared Function aH() As String
            Return "Word ファイルが見つかりません。"
        End Function

        Public Shared Function aI() As String
            Return "スタイル定義 (styles.xml) を読み込めませんでした: "
        End Function

        ''' <summary>
        ''' Each part has its own .rels file: aJ for the document, dJ and dL for footnotes and
        ''' endnotes. An image or link inside a note therefore resolves through the note part's
        ''' file, not the document's.
        ''' </summary>
        Public Shared Function aJ() As String
            Return "word/_rels/document.xml.rels"
        End Function

        Public Shared Function aK() As String
            Return "word/footnotes.xml"
        End Function

        ''' <summary>
        ''' With type separator (BI) or continuationSeparator (eW), a footnote or endnote element is
        ''' a built-in separator line rather than a user's note.
        ''' </summary>
        Public Shared Function aL() As String
            Return "footnote"
        End Function

        Public Shared Function aM() As String
            Return "word/endnotes.xml"
        End Function

        Public Shared Function aN() As String
            Return "endnote"
        End Function

        Public Shared Function aO() As String
            Return "本文 (document.xml) を XML として読み込めませんでした。ファイルが壊れている可能性があります。"
        End Function

        Public Shared Function aP() As String
            Return "drawing"
        End Function

        Public Shared Function aQ() As String
            Return "commentReference"
        End Function

        Public Shared Function aR() As String
            Return "endnoteReference"
        End Function

        Public Shared Function [aS]() As String
            Return "fldSimple"
        End Function

        Public Shared Function aT() As String
            Return "tbl"
        End Function

        ''' <summary>
        ''' Starts with a space and a counter word, so a count has to come before it. dR reads as
        ''' the opening half, giving dR, number, aU.
        ''' </summary>
        Public Shared Function aU() As String
            Return " 件あり、文字だけを取り込みました。"
        End Function

        ''' <summary>
        ''' Two placeholders: {0} is the number of images found and {1} the number loaded.
        ''' </summary>
        Public Shared Function aV() As String
            Return "Word 文書には画像が {0} 個ありますが、読み込めたのは {1} 個です。PNG・JPEG 以外の画像や大きすぎる画像は取り込まれません。"
        End Function

        Public Shared Function aW() As String
            Return "コメントが {0} 件あります。コメントは EPUB に出力されません。"
        End Function

        Public Shared Function aX() As String
            Return "文末脚注が {0} 件あります。注の位置と番号を確認してください。"
        End Function

        Public Shared Function aY() As String
            Return "フィールドで作成されたハイパーリンクが {0} 件あります。リンク先を確認してください。"
        End Function

        ''' <summary>
        ''' Lower case, so a style written as TOCHeading matches only when the comparison ignores or
        ''' folds case.
        ''' </summary>
        Public Shared Function aZ() As String
            Return "tocheading"
        End Function

        Public Shared Function dA() As String
            Return "pStyle"
        End Function

        Public Shared Function dB() As String
            Return "目次の見出し"
        End Function

        Public Shared Function dC() As String
            Return "http://schemas.openxmlformats.org/drawingml/2006/main"
        End Function

        Public Shared Function dD() As String
            Return "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing"
        End Function

        Public Shared Function dE() As String
            Return "docProps/core.xml"
        End Function

        Public Shared Function dF() As String
            Return "creator"
        End Function

        Public Shared Function dG() As String
            Return "word/document.xml が見つかりません。docx 形式の Word 文書ではない可能性があります。"
        End Function

        Public Shared Function dH() As String
            Return "画像を読み込めませんでした: "
        End Function

        Public Shared Function dI() As String
            Return "ハイパーリンクのリンク先を読み込めませんでした: "
        End Function

        Public Shared Function dJ() As String
            Return "word/_rels/footnotes.xml.rels"
        End Function

        Public Shared Function dK() As String
            Return "脚注を読み込めませんでした: "
        End Function

        Public Shared Function dL() As String
            Return "word/_rels/endnotes.xml.rels"
        End Function

        Public Shared Function dM() As String
            Return "文末脚注を読み込めませんでした: "
        End Function

        Public Shared Function dN() As String
            Return "本文 (document.xml) に body 要素がありません。"
        End Function

        ''' <summary>
        ''' A ruby element holds rt (fP, the reading) and rubyBase (fQ, the base text), each
        ''' containing ordinary runs.
        ''' </summary>
        Public Shared Function hG() As String
            Return "ruby"
        End Function

        Public Shared Function hH() As String
            Return "instrText"
        End Function

        Public Shared Function dP() As String
            Return "footnoteReference"
        End Function

        Public Shared Function dQ() As String
            Return "hyperlink"
        End Function

        Public Shared Function dR() As String
            Return "書式を読み取れなかった段落が "
        End Function

        Public Shared Function dS() As String
            Return "表が {0} 個あります。表の枠やレイアウトは再現されず、セルの文字を段落として取り込みました。"
        End Function

        Public Shared Function dT() As String
            Return "ルビが {0} 件あります。変換後の表示を確認してください。"
        End Function

        Public Shared Function dU() As String
            Return "脚注が {0} 件あります。注の位置と番号を確認してください。"
        End Function

        Public Shared Function dV() As String
            Return "ハイパーリンクが {0} 件あります。リンク先を確認してください。"
        End Function

        Public Shared Function dW() As String
            Return "Word 文書から本文の段落を読み取れませんでした。"
        End Function

        ''' <summary>
        ''' Hiragana form of "contents", listed alongside the kanji form in aC and the heading
        ''' wording in dB.
        ''' </summary>
        Public Shared Function dX() As String
            Return "もくじ"
        End Function

        Public Shared Function dY() As String
            Return "tab"
        End Function

        Public Shared Function dZ() As String
            Return "word/styles.xml"
        End Function

        ''' <summary>
        ''' Styles in styles.xml are found by styleId and can inherit through basedOn (eF). A
        ''' property missing on one style may therefore come from its parent.
        ''' </summary>
        Public Shared Function eA() As String
            Return "style"
        End Function

        Public Shared Function eB() As String
            Return "anchor"
        End Function

        Public Shared Function eC() As String
            Return "styleId"
        End Function

        Public Shared Function eD() As String
            Return "name"
        End Function

        ''' <summary>
        ''' Attribute of fldSimple that holds the whole field code, where complex fields spread it
        ''' across instrText runs.
        ''' </summary>
        Public Shared Function eE() As String
            Return "instr"
        End Function

        Public Shared Function eF() As String
            Return "basedOn"
        End Function

        Public Shared Function eG() As String
            Return "rPr"
        End Function

        Public Shared Function eH() As String
            Return "Relationship"
        End Function

        ''' <summary>
        ''' outlineLvl counts from zero, so a val of 0 is the top outline level.
        ''' </summary>
        Public Shared Function eI() As String
            Return "outlineLvl"
        End Function

        Public Shared Function eJ() As String
            Return "jc"
        End Function

        ''' <summary>
        ''' Endings of relationship Type URIs, which identify hyperlink and image relationships
        ''' without spelling out the full URI.
        ''' </summary>
        Public Shared Function eK() As String
            Return "/hyperlink"
        End Function

        ''' <summary>
        ''' spacing before and after (eO) are measured in twentieths of a point.
        ''' </summary>
        Public Shared Function eL() As String
            Return "spacing"
        End Function

        Public Shared Function eM() As String
            Return "before"
        End Function

        Public Shared Function eN() As String
            Return "Target"
        End Function

        Public Shared Function eO() As String
            Return "after"
        End Function

        ''' <summary>
        ''' ind uses start, end, firstLine and hanging. Many documents write left and right (BZ, gV)
        ''' instead of start and end.
        ''' </summary>
        Public Shared Function eP() As String
            Return "ind"
        End Function

        ''' <summary>
        ''' Captures the quoted target of an external HYPERLINK field in group 1. For example,
        ''' HYPERLINK "chapter2.html" gives chapter2.html. A field with only a \l switch and no
        ''' quoted target does not match.
        ''' </summary>
        Public Shared Function eQ() As String
            Return "HYPERLINK\s+""([^""]+)"""
        End Function

        Public Shared Function eR() As String
            Return "start"
        End Function

        Public Shared Function eS() As String
            Return "end"
        End Function

        ''' <summary>
        ''' The type attribute on br, where page means a page break. cr (gC) is a plain
        ''' carriage-return break.
        ''' </summary>
        Public Shared Function eT() As String
            Return "type"
        End Function

        Public Shared Function eU() As String
            Return "firstLine"
        End Function

        Public Shared Function eV() As String
            Return "hanging"
        End Function

        Public Shared Function eW() As String
            Return "continuationSeparator"
        End Function

        ''' <summary>
        ''' sz is in half-points, so 21 means 10.5 pt.
        ''' </summary>
        Public Shared Function eX() As String
            Return "sz"
        End Function

        Public Shared Function eY() As String
            Return "rFonts"
        End Function

        Public Shared Function eZ() As String
            Return "/image"
        End Function

        Public Shared Function fA() As String
            Return "b"
        End Function

        Public Shared Function fB() As String
            Return "i"
        End Function

        Public Shared Function fC() As String
            Return "External"
        End Function

        Public Shared Function fD() As String
            Return "u"
        End Function

        Public Shared Function fE() As String
            Return "pageBreakBefore"
        End Function

        Public Shared Function fF() As String
            Return "画像「"
        End Function

        ''' <summary>
        ''' bookmarkStart carries its label in the name attribute. _GoBack is the hidden bookmark
        ''' name Word itself writes.
        ''' </summary>
        Public Shared Function fG() As String
            Return "bookmarkStart"
        End Function

        Public Shared Function fH() As String
            Return "_GoBack"
        End Function

        Public Shared Function fI() As String
            Return ".png"
        End Function

        Public Shared Function fJ() As String
            Return "r"
        End Function

        ''' <summary>
        ''' Tracked deletions wrap runs in del, and their text sits in delText instead of t (hF).
        ''' </summary>
        Public Shared Function fK() As String
            Return "del"
        End Function

        Public Shared Function fL() As String
            Return ".jpg"
        End Function

        Public Shared Function fM() As String
            Return "delText"
        End Function

        Public Shared Function fN() As String
            Return "instrText"
        End Function

        Public Shared Function fO() As String
            Return "image/jpeg"
        End Function

        Public Shared Function fP() As String
            Return "rt"
        End Function

        Public Shared Function fQ() As String
            Return "rubyBase"
        End Function

        Public Shared Function fR() As String
            Return "D3"
        End Function

        Public Shared Function fS() As String
            Return "rStyle"
        End Function

        ''' <summary>
        ''' Table, row and cell element names.
        ''' </summary>
        Public Shared Function fT() As String
            Return "tr"
        End Function

        ''' <summary>
        ''' blip's r:embed holds a relationship id. docPr's descr is the alt text. extent's cx and
        ''' cy are in EMUs, 914400 per inch, so cx 914400 is one inch wide.
        ''' </summary>
        Public Shared Function fU() As String
            Return "blip"
        End Function

        Public Shared Function fV() As String
            Return "tc"
        End Function

        Public Shared Function fW() As String
            Return "　"
        End Function

        Public Shared Function fX() As String
            Return "docPr"
        End Function

        Public Shared Function fY() As String
            Return "　"
        End Function

        Public Shared Function fZ() As String
            Return "br"
        End Function

        Public Shared Function gA() As String
            Return "extent"
        End Function

        Public Shared Function gB() As String
            Return "page"
        End Function

        Public Shared Function gC() As String
            Return "cr"
        End Function

        Public Shared Function gD() As String
            Return "cy"
        End Function

        ''' <summary>
        ''' noBreakHyphen and softHyphen are run elements with no text of their own. gF is a plain
        ''' hyphen character.
        ''' </summary>
        Public Shared Function gE() As String
            Return "noBreakHyphen"
        End Function

        Public Shared Function gF() As String
            Return "-"
        End Function

        Public Shared Function gG() As String
            Return "/"
        End Function

        Public Shared Function gH() As String
            Return "softHyphen"
        End Function

        ''' <summary>
        ''' lastRenderedPageBreak reflects only the last layout an application saved and may be
        ''' missing entirely, so page boundaries taken from it are approximate.
        ''' </summary>
        Public Shared Function gI() As String
            Return "lastRenderedPageBreak"
        End Function

        Public Shared Function gJ() As String
            Return "sectPr"
        End Function

        ''' <summary>
        ''' Subtitle, title and heading style names are given in both English and Japanese forms
        ''' (gL, gN, gQ, gT, gW).
        ''' </summary>
        Public Shared Function gK() As String
            Return "subtitle"
        End Function

        Public Shared Function gL() As String
            Return "表題"
        End Function

        Public Shared Function gM() As String
            Return "pgMar"
        End Function

        Public Shared Function gN() As String
            Return "副題"
        End Function

        Public Shared Function gO() As String
            Return "heading1"
        End Function

        Public Shared Function gP() As String
            Return "h"
        End Function

        Public Shared Function gQ() As String
            Return "見出し1"
        End Function

        Public Shared Function gR() As String
            Return "heading2"
        End Function

        Public Shared Function gS() As String
            Return "bottom"
        End Function

        Public Shared Function gT() As String
            Return "見出し2"
        End Function

        Public Shared Function gU() As String
            Return "heading3"
        End Function

        Public Shared Function gV() As String
            Return "right"
        End Function

        Public Shared Function gW() As String
            Return "見出し3"
        End Function

        Public Shared Function gX() As String
            Return "_"
        End Function

        Public Shared Function gY() As String
            Return "both"
        End Function

        Public Shared Function gZ() As String
            Return "eastAsia"
        End Function

        Public Shared Function hA() As String
            Return "hAnsi"
        End Function

        Public Shared Function hB() As String
            Return "0"
        End Function

        ''' <summary>
        ''' As a u value, none means no underline.
        ''' </summary>
        Public Shared Function hC() As String
            Return "none"
        End Function

        Public Shared Function hE() As String
            Return "body"
        End Function

        Public Shared Function hF() As String
            Return "t"
        End Function

        ''' <summary>
        ''' WordprocessingML main namespace, the w: prefix for nearly every element and attribute
        ''' name in this file.
        ''' </summary>
        Public Shared Function x() As String
            Return "http://schemas.openxmlformats.org/wordprocessingml/2006/main"
        End Function
    End Class
End Namespace
