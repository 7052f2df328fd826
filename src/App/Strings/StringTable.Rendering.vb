' String table entries used by EpubValidation/DocxCharCounter.vb, EpubValidation/DocxRunFormatter.vb, EpubValidation/TitlePageRenderer.vb and EpubValidation/ParagraphPageRenderer.vb.
Namespace App.Strings
    Partial Friend NotInheritable Class StringTable
        ''' <summary>
        ''' WordprocessingML main namespace URI from the Office Open XML standard; the element names
        ''' below belong to this namespace, so one changed character in it stops them from matching.
        ''' </summary>
        Public Shared Function GetString47() As String
            Return "http://schemas.openxmlformats.org/wordprocessingml/2006/main"
        End Function

        ''' <summary>
        ''' Path of the main document part inside a .docx ZIP package, relative to the package root
        ''' and written with forward slashes.
        ''' </summary>
        Public Shared Function GetString48() As String
            Return "word/document.xml"
        End Function

        Public Shared Function GetString49() As String
            Return "body"
        End Function

        Public Shared Function GetString51() As String
            Return "t"
        End Function

        Public Shared Function GetString52() As String
            Return "pPr"
        End Function

        ''' <summary>
        ''' In WordprocessingML, "pStyle" sits inside "pPr" and carries the style id in its "val"
        ''' attribute, so reading a paragraph's style goes pPr, then pStyle, then val; "t" above is
        ''' the element holding a run's text.
        ''' </summary>
        Public Shared Function GetString53() As String
            Return "pStyle"
        End Function

        Public Shared Function GetString54() As String
            Return "val"
        End Function

        Public Shared Function GetString55() As String
            Return "TOC"
        End Function

        Public Shared Function GetString57() As String
            Return "目次見出し"
        End Function

        ''' <summary>
        ''' Matches a run of one to three ASCII letters or digits with no ASCII letter or digit
        ''' directly before or after it, or exactly two "!"/"?" characters not touching a third:
        ''' "第12話" gives "12", "2024" gives nothing, "!?" matches and "!!!" does not. Full-width
        ''' digits are outside this pattern.
        ''' </summary>
        Public Shared Function GetString548() As String
            Return "(?<![0-9A-Za-z])[0-9A-Za-z]{1,3}(?![0-9A-Za-z])|(?<![!?])[!?]{2}(?![!?])"
        End Function

        ''' <summary>
        ''' Matches a run of ASCII digits or a run of full-width digits U+FF10–U+FF19, never a mix:
        ''' "１2" gives two matches, "１" and "2", while "２０" gives one.
        ''' </summary>
        Public Shared Function GetString549() As String
            Return "[0-9]+|[\uFF10-\uFF19]+"
        End Function

        ''' <summary>
        ''' GetString550 through GetString559 return the kanji numerals for zero through nine in
        ''' order, so digit d corresponds to the entry numbered 550 + d.
        ''' </summary>
        Public Shared Function GetString550() As String
            Return "〇"
        End Function

        Public Shared Function GetString551() As String
            Return "一"
        End Function

        Public Shared Function GetString552() As String
            Return "二"
        End Function

        Public Shared Function GetString553() As String
            Return "三"
        End Function

        Public Shared Function GetString554() As String
            Return "四"
        End Function

        Public Shared Function GetString555() As String
            Return "五"
        End Function

        Public Shared Function GetString556() As String
            Return "六"
        End Function

        Public Shared Function GetString557() As String
            Return "七"
        End Function

        Public Shared Function GetString558() As String
            Return "八"
        End Function

        Public Shared Function GetString559() As String
            Return "九"
        End Function

        ''' <summary>
        ''' GetString560 through GetString564 are large-number units, each ten thousand times the
        ''' one before: 万 is 10^4, 億 10^8, 兆 10^12, 京 10^16 and 垓 10^20.
        ''' </summary>
        Public Shared Function GetString560() As String
            Return "万"
        End Function

        Public Shared Function GetString561() As String
            Return "億"
        End Function

        Public Shared Function GetString562() As String
            Return "兆"
        End Function

        Public Shared Function GetString563() As String
            Return "京"
        End Function

        Public Shared Function GetString564() As String
            Return "垓"
        End Function

        ''' <summary>
        ''' Self-closing form with a slash so the line break stays well-formed XML, as XHTML
        ''' requires.
        ''' </summary>
        Public Shared Function GetString565() As String
            Return "<br />"
        End Function

        ''' <summary>
        ''' Opens a span with class "tcy" and has no closing tag of its own; the "&lt;/span&gt;" of
        ''' GetString567 is the same one that ends the underline span of GetString577.
        ''' </summary>
        Public Shared Function GetString566() As String
            Return "<span class=""tcy"">"
        End Function

        Public Shared Function GetString567() As String
            Return "</span>"
        End Function

        ''' <summary>
        ''' 千, 百 and 十 are the units 1000, 100 and 10 below 万, so 三千二百十五 reads 3215.
        ''' </summary>
        Public Shared Function GetString568() As String
            Return "千"
        End Function

        Public Shared Function GetString569() As String
            Return "百"
        End Function

        Public Shared Function GetString570() As String
            Return "十"
        End Function

        Public Shared Function GetString571() As String
            Return "※"
        End Function

        ''' <summary>
        ''' Has no trailing space because GetString573 starts with one; joining both, an id such as
        ''' n1 and NoteReferenceIdEnd gives &lt;a epub:type="noteref" href="notes.xhtml#n1" with the
        ''' tag still unclosed.
        ''' </summary>
        Public Shared Function GetString572() As String
            Return "<a"
        End Function

        Public Shared Function GetString573() As String
            Return " epub:type=""noteref"" href=""notes.xhtml#"
        End Function

        ''' <summary>
        ''' GetString576 closes rt and ruby together, so the base text goes between GetString574 and
        ''' GetString575 and the reading after it, as in
        ''' &lt;ruby&gt;漢字&lt;rt&gt;かんじ&lt;/rt&gt;&lt;/ruby&gt;, with no rb element.
        ''' </summary>
        Public Shared Function GetString574() As String
            Return "<ruby>"
        End Function

        Public Shared Function GetString575() As String
            Return "<rt>"
        End Function

        Public Shared Function GetString576() As String
            Return "</rt></ruby>"
        End Function

        Public Shared Function GetString577() As String
            Return "<span style=""text-decoration: underline;"">"
        End Function

        Public Shared Function GetString578() As String
            Return "<i>"
        End Function

        Public Shared Function GetString579() As String
            Return "</i>"
        End Function

        Public Shared Function GetString580() As String
            Return "<b>"
        End Function

        Public Shared Function GetString581() As String
            Return "</b>"
        End Function

        Public Shared Function GetString582() As String
            Return "<a href="""
        End Function

        ''' <summary>
        ''' The character after 著 is the ideographic space U+3000, a full-width space distinct from
        ''' an ASCII space.
        ''' </summary>
        Public Shared Function GetString852() As String
            Return "著　"
        End Function

        ''' <summary>
        ''' Mincho font family names; GetString857 and GetString897 return the same name but are
        ''' separate entries, so editing one leaves the other unchanged.
        ''' </summary>
        Public Shared Function GetString853() As String
            Return "Yu Mincho"
        End Function

        Public Shared Function GetString854() As String
            Return "MS Mincho"
        End Function

        Public Shared Function GetString855() As String
            Return "IPAexMincho"
        End Function

        Public Shared Function GetString856() As String
            Return "IPAMincho"
        End Function

        Public Shared Function GetString857() As String
            Return "Noto Serif CJK JP"
        End Function

        ''' <summary>
        ''' Closing corner bracket, followed by Japanese bracket pairs: 『』 at 859/860, full-width
        ''' parentheses at 861/862, 【】 at 865/866, 〈〉 at 867/868 and 《》 at 869/870, with the
        ''' ideographic comma and full stop at 863/864.
        ''' </summary>
        Public Shared Function GetString858() As String
            Return "」"
        End Function

        Public Shared Function GetString859() As String
            Return "『"
        End Function

        Public Shared Function GetString860() As String
            Return "』"
        End Function

        Public Shared Function GetString861() As String
            Return "（"
        End Function

        Public Shared Function GetString862() As String
            Return "）"
        End Function

        Public Shared Function GetString863() As String
            Return "、"
        End Function

        Public Shared Function GetString864() As String
            Return "。"
        End Function

        Public Shared Function GetString865() As String
            Return "【"
        End Function

        Public Shared Function GetString866() As String
            Return "】"
        End Function

        Public Shared Function GetString867() As String
            Return "〈"
        End Function

        Public Shared Function GetString868() As String
            Return "〉"
        End Function

        Public Shared Function GetString869() As String
            Return "《"
        End Function

        Public Shared Function GetString870() As String
            Return "》"
        End Function

        ''' <summary>
        ''' GetString871 to GetString879 are nine distinct look-alike code points: U+002D, U+2010,
        ''' U+2011, U+2012, U+2013, U+2014, U+2212, U+FF0D and U+2500; retyping them or saving the
        ''' file in a lossy encoding would merge them.
        ''' </summary>
        Public Shared Function GetString871() As String
            Return "-"
        End Function

        Public Shared Function GetString872() As String
            Return "‐"
        End Function

        Public Shared Function GetString873() As String
            Return "‑"
        End Function

        Public Shared Function GetString874() As String
            Return "‒"
        End Function

        Public Shared Function GetString875() As String
            Return "–"
        End Function

        Public Shared Function GetString876() As String
            Return "—"
        End Function

        Public Shared Function GetString877() As String
            Return "−"
        End Function

        Public Shared Function GetString878() As String
            Return "－"
        End Function

        Public Shared Function GetString879() As String
            Return "─"
        End Function

        ''' <summary>
        ''' Vertical presentation forms: ﹁﹂ and ﹃﹄ corner brackets, ︵︶ parentheses, ︑︒ comma and
        ''' full stop, ︻︼ lenticular brackets, ︿﹀ and ︽︾ angle brackets, ︙ the vertical ellipsis and
        ''' ︱ a vertical em dash.
        ''' </summary>
        Public Shared Function GetString880() As String
            Return "﹁"
        End Function

        Public Shared Function GetString881() As String
            Return "﹂"
        End Function

        Public Shared Function GetString882() As String
            Return "﹃"
        End Function

        Public Shared Function GetString883() As String
            Return "﹄"
        End Function

        Public Shared Function GetString884() As String
            Return "︵"
        End Function

        Public Shared Function GetString885() As String
            Return "︶"
        End Function

        Public Shared Function GetString886() As String
            Return "︑"
        End Function

        Public Shared Function GetString887() As String
            Return "︒"
        End Function

        Public Shared Function GetString888() As String
            Return "︻"
        End Function

        Public Shared Function GetString889() As String
            Return "︼"
        End Function

        Public Shared Function GetString890() As String
            Return "︿"
        End Function

        Public Shared Function GetString891() As String
            Return "﹀"
        End Function

        Public Shared Function GetString892() As String
            Return "︽"
        End Function

        Public Shared Function GetString893() As String
            Return "︾"
        End Function

        Public Shared Function GetString894() As String
            Return "︙"
        End Function

        Public Shared Function GetString895() As String
            Return "︱"
        End Function

        Public Shared Function GetString896() As String
            Return "描画する段落がありません。"
        End Function

        ''' <summary>
        ''' Same font name as GetString857; GetString898 is the sans-serif counterpart.
        ''' </summary>
        Public Shared Function GetString897() As String
            Return "Noto Serif CJK JP"
        End Function

        Public Shared Function GetString898() As String
            Return "Noto Sans CJK JP"
        End Function

        Public Shared Function GetAlignCenterString() As String
            Return "center"
        End Function

        Public Shared Function GetAlignRightString() As String
            Return "right"
        End Function

        ''' <summary>
        ''' U+2015 horizontal bar, a different code point from the em dash U+2014 of GetString876.
        ''' </summary>
        Public Shared Function GetDashString() As String
            Return "―"
        End Function

        Public Shared Function GetEllipsisString() As String
            Return "…"
        End Function

        ''' <summary>
        ''' U+30FC katakana prolonged sound mark, not a dash even though it looks like one.
        ''' </summary>
        Public Shared Function GetMarkString() As String
            Return "ー"
        End Function

        ''' <summary>
        ''' VB writes a literal quote as two quotes inside a string, so these four quotes yield one
        ''' character, which closes the href opened by GetString573.
        ''' </summary>
        Public Shared Function NoteReferenceIdEnd() As String
            Return """"
        End Function
    End Class
End Namespace
