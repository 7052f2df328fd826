' String table entries used by EpubValidation/EpubConverter.vb, EpubValidation/EpubValidator.vb, EpubValidation/DocxCharCounter.vb, EpubValidation/DocxRunFormatter.vb and EpubValidation/ResultForm.vb.
Namespace App.Strings
    Partial Friend NotInheritable Class StringTable
        ''' <summary>
        ''' Closes an attribute value opened by a fragment ending in =", such as GetString364 or
        ''' GetString365, and returns the same text as GetString375. Any text joined in before it
        ''' must not contain an unescaped double quote, or the attribute ends early and the XHTML is
        ''' no longer well formed.
        ''' </summary>
        Public Shared Function GetString45() As String
            Return """"
        End Function

        ''' <summary>
        ''' This element name is combined with GetString363, GetString366 and GetString370 to build
        ''' paragraph tags. The p rule in GetString308 gives every such paragraph no margin and a
        ''' 1em first-line indent.
        ''' </summary>
        Public Shared Function GetString50() As String
            Return "p"
        End Function

        ''' <summary>
        ''' GetString348 and GetString403 hold the same heading characters inline, so changing the
        ''' text here does not change the headings those two fragments write.
        ''' </summary>
        Public Shared Function GetString56() As String
            Return "目次"
        End Function

        ''' <summary>
        ''' Used as an aside class value after GetString383. The selector in GetString335 matches
        ''' only this exact word or the endnote word of GetString78, so a renamed kind would lose
        ''' its 1em margin.
        ''' </summary>
        Public Shared Function GetString74() As String
            Return "footnote"
        End Function

        Public Shared Function GetString78() As String
            Return "endnote"
        End Function

        ''' <summary>
        ''' Media types for the cover item, placed between GetString429 and GetString430. The value
        ''' has to agree with the file's real format: a cover.jpg (GetString819) takes image/jpeg,
        ''' and the title image in GetString424 is declared image/png.
        ''' </summary>
        Public Shared Function GetString130() As String
            Return "image/png"
        End Function

        Public Shared Function GetString133() As String
            Return "image/jpeg"
        End Function

        ''' <summary>
        ''' The letter h is not an element by itself; it needs a level number after it. For example,
        ''' h plus 2 gives h2, which GetString310 sizes at 1.3em. Only h1 to h3 have heading rules
        ''' in this stylesheet.
        ''' </summary>
        Public Shared Function GetString151() As String
            Return "h"
        End Function

        Public Shared Function GetString169() As String
            Return "end"
        End Function

        ''' <summary>
        ''' Returns the same text as GetString359. Both match the .center selector of GetString312,
        ''' which also sets the indent to zero so a centred line is not shifted by the paragraph's
        ''' 1em indent.
        ''' </summary>
        Public Shared Function GetString208() As String
            Return "center"
        End Function

        ''' <summary>
        ''' URN prefix for a book identifier. Followed by a GUID's standard hyphenated text
        ''' (8-4-4-4-12 hex groups), it forms a valid UUID URN. The dc:identifier it ends up in
        ''' carries id BookId, and GetString407 names that id as the package's unique identifier.
        ''' </summary>
        Public Shared Function GetString275() As String
            Return "urn:uuid:"
        End Function

        ''' <summary>
        ''' This is a .NET custom date format. The quoted T and Z are copied as literal text, and
        ''' the Z converts nothing, so the DateTime being formatted must already be in UTC. The
        ''' output has the CCYY-MM-DDThh:mm:ssZ shape that EPUB 3 expects inside the
        ''' dcterms:modified meta opened by GetString416.
        ''' </summary>
        Public Shared Function GetString276() As String
            Return "yyyy-MM-dd'T'HH:mm:ss'Z'"
        End Function

        ''' <summary>
        ''' Exact content of the mimetype entry (GetString277). GetString480 and GetString481 report
        ''' the cases where that entry is not first in the archive or does not hold this text. The
        ''' OCF container format also requires the entry to be stored uncompressed, with nothing
        ''' after this text.
        ''' </summary>
        Public Shared Function GetString278() As String
            Return "application/epub+zip"
        End Function

        ''' <summary>
        ''' Full archive path of the title image. GetString424 and GetString342 refer to the same
        ''' file as images/title.png, because hrefs in the OPF and in XHTML resolve relative to the
        ''' OEBPS folder that holds them.
        ''' </summary>
        Public Shared Function GetString281() As String
            Return "OEBPS/images/title.png"
        End Function

        Public Shared Function GetString282() As String
            Return "OEBPS/title.xhtml"
        End Function

        Public Shared Function GetString284() As String
            Return "OEBPS/toc.xhtml"
        End Function

        ''' <summary>
        ''' Folder prefix for content entries. Manifest hrefs are relative to content.opf, so the
        ''' entry OEBPS/notes.xhtml (GetString286) is listed as notes.xhtml in GetString427. hD
        ''' returns the same text.
        ''' </summary>
        Public Shared Function GetString285() As String
            Return "OEBPS/"
        End Function

        Public Shared Function GetString286() As String
            Return "OEBPS/notes.xhtml"
        End Function

        Public Shared Function GetString287() As String
            Return "OEBPS/images/"
        End Function

        ''' <summary>
        ''' An XML declaration is only valid as the very first text of a document. Putting it after
        ''' any other text, even whitespace, makes XML parsers reject the file.
        ''' </summary>
        Public Shared Function GetString289() As String
            Return "<?xml version=""1.0"" encoding=""UTF-8""?>"
        End Function

        ''' <summary>
        ''' Together with the lines through GetString294, written in order, this makes up a complete
        ''' container.xml. The full-path in GetString292 must equal the OPF entry path GetString288,
        ''' or reading systems cannot locate the package document.
        ''' </summary>
        Public Shared Function GetString290() As String
            Return "<container version=""1.0"" xmlns=""urn:oasis:names:tc:opendocument:xmlns:container"">"
        End Function

        Public Shared Function GetString291() As String
            Return "  <rootfiles>"
        End Function

        Public Shared Function GetString292() As String
            Return "    <rootfile full-path=""OEBPS/content.opf"" media-type=""application/oebps-package+xml""/>"
        End Function

        Public Shared Function GetString293() As String
            Return "  </rootfiles>"
        End Function

        Public Shared Function GetString294() As String
            Return "</container>"
        End Function

        Public Shared Function GetString295() As String
            Return "@charset ""UTF-8"";"
        End Function

        Public Shared Function GetString296() As String
            Return "html {"
        End Function

        ''' <summary>
        ''' The writing mode is declared three times. The -epub- and -webkit- prefixed forms serve
        ''' older engines, and the unprefixed form in GetString299 is listed last so engines that
        ''' support it use the standard value. vertical-rl runs text top to bottom in columns
        ''' ordered right to left. GetString501 looks for this literal.
        ''' </summary>
        Public Shared Function GetString297() As String
            Return "  -epub-writing-mode: vertical-rl;"
        End Function

        Public Shared Function GetString298() As String
            Return "  -webkit-writing-mode: vertical-rl;"
        End Function

        Public Shared Function GetString299() As String
            Return "  writing-mode: vertical-rl;"
        End Function

        ''' <summary>
        ''' strict applies the tightest Japanese line-breaking rules. For example, small kana and
        ''' the prolonged sound mark may not begin a line.
        ''' </summary>
        Public Shared Function GetString300() As String
            Return "  line-break: strict;"
        End Function

        Public Shared Function GetString301() As String
            Return "}"
        End Function

        Public Shared Function GetString302() As String
            Return "body {"
        End Function

        Public Shared Function GetString303() As String
            Return "  margin: 0;"
        End Function

        Public Shared Function GetString304() As String
            Return "  padding: 0;"
        End Function

        Public Shared Function GetString305() As String
            Return "  font-family: serif;"
        End Function

        ''' <summary>
        ''' In vertical-rl the line height sets the distance between columns. Because the value has
        ''' no unit, it is inherited as a factor, so headings at 1.5em keep proportional spacing
        ''' rather than a fixed length.
        ''' </summary>
        Public Shared Function GetString306() As String
            Return "  line-height: 1.75;"
        End Function

        Public Shared Function GetString307() As String
            Return "  text-align: justify;"
        End Function

        Public Shared Function GetString308() As String
            Return "p { margin: 0; text-indent: 1em; }"
        End Function

        ''' <summary>
        ''' The margin shorthand order is top, right, bottom, left. In vertical-rl the left side
        ''' comes after the heading in reading order, so this 2em gap separates an h1 from the next
        ''' column. The h2 and h3 rules use 1.5em and 1em.
        ''' </summary>
        Public Shared Function GetString309() As String
            Return "h1 { font-size: 1.5em; font-weight: bold; margin: 0 0 0 2em; text-indent: 0; }"
        End Function

        Public Shared Function GetString310() As String
            Return "h2 { font-size: 1.3em; font-weight: bold; margin: 0 0 0 1.5em; text-indent: 0; }"
        End Function

        Public Shared Function GetString311() As String
            Return "h3 { font-size: 1.15em; font-weight: bold; margin: 0 0 0 1em; text-indent: 0; }"
        End Function

        Public Shared Function GetString312() As String
            Return ".center { text-align: center; text-indent: 0; }"
        End Function

        ''' <summary>
        ''' Two text-align declarations act as a fallback. A reader that does not know the logical
        ''' value end keeps right; one that does replaces it with end, which in vertical text means
        ''' the bottom of the column.
        ''' </summary>
        Public Shared Function GetString313() As String
            Return ".align-end { text-align: right; text-align: end; text-indent: 0; }"
        End Function

        ''' <summary>
        ''' Both the older page-break-before and the newer break-before are given, so engines that
        ''' know either one start the element on a new page. The matching class name is
        ''' GetString361.
        ''' </summary>
        Public Shared Function GetString314() As String
            Return ".page-break { page-break-before: always; break-before: page; }"
        End Function

        Public Shared Function GetString315() As String
            Return ".blank { text-indent: 0; }"
        End Function

        Public Shared Function GetString316() As String
            Return ".image-block { margin: 1em 0; text-align: center; text-indent: 0; }"
        End Function

        ''' <summary>
        ''' max-width and max-height at 100%, combined with height auto, shrink large images to fit
        ''' the page while keeping their aspect ratio.
        ''' </summary>
        Public Shared Function GetString317() As String
            Return "img { max-width: 100%; max-height: 100%; height: auto; }"
        End Function

        ''' <summary>
        ''' With text-combine-upright: all, a whole run such as the digits 12 is set horizontally
        ''' inside a single vertical character cell. The class name is the text returned by G.
        ''' GetString812 searches the stylesheet for this property name.
        ''' </summary>
        Public Shared Function GetString318() As String
            Return ".tcy { -epub-text-combine: horizontal; -webkit-text-combine: horizontal; text-combine-upright: all; }"
        End Function

        ''' <summary>
        ''' upright stands Latin letters one per cell in the column. The sideways rule in
        ''' GetString320 instead rotates them 90 degrees.
        ''' </summary>
        Public Shared Function GetString319() As String
            Return ".upright { -epub-text-orientation: upright; -webkit-text-orientation: upright; text-orientation: upright; }"
        End Function

        Public Shared Function GetString320() As String
            Return ".sideways { -epub-text-orientation: sideways; -webkit-text-orientation: sideways; text-orientation: sideways; }"
        End Function

        ''' <summary>
        ''' Places readings over the base text, which is to its right in vertical writing. The
        ''' -webkit- form spells the same position with the older keyword before. GetString322 makes
        ''' the rt half the size of the base characters.
        ''' </summary>
        Public Shared Function GetString321() As String
            Return "ruby { -epub-ruby-position: over; -webkit-ruby-position: before; ruby-position: over; }"
        End Function

        Public Shared Function GetString322() As String
            Return "rt { font-size: 0.5em; }"
        End Function

        Public Shared Function GetString323() As String
            Return "b, strong { font-weight: bold; }"
        End Function

        Public Shared Function GetString324() As String
            Return "u, .underline { text-decoration: underline; }"
        End Function

        Public Shared Function GetString325() As String
            Return "a { text-decoration: none; }"
        End Function

        Public Shared Function GetString326() As String
            Return "sup { font-size: 0.75em; }"
        End Function

        ''' <summary>
        ''' .contents is the section class used in GetString348 and GetString403. notes-title is the
        ''' heading class written by GetString378.
        ''' </summary>
        Public Shared Function GetString327() As String
            Return ".contents h1, .notes-title { margin: 0 0 0 1em; }"
        End Function

        Public Shared Function GetString328() As String
            Return "nav ol, .toc-list, .toc-list ol { list-style: none; margin: 0; padding: 0; }"
        End Function

        ''' <summary>
        ''' In vertical-rl, top padding is the start of the column. Each nested ol from GetString351
        ''' therefore begins its entries 1em further down, showing nesting the way a left indent
        ''' does in horizontal text.
        ''' </summary>
        Public Shared Function GetString329() As String
            Return ".toc-list ol { padding-top: 1em; }"
        End Function

        Public Shared Function GetString330() As String
            Return ".toc-list li { margin: 0; text-indent: 0; }"
        End Function

        ''' <summary>
        ''' This selector matches class titlepage (GetString339) on the html element. That differs
        ''' from the title-page class on the body in GetString340. GetString393 leaves the html
        ''' start tag open so an attribute can be added before GetString394 closes it.
        ''' </summary>
        Public Shared Function GetString331() As String
            Return "html.titlepage body { text-align: center; }"
        End Function

        Public Shared Function GetString332() As String
            Return ".title-block { margin: 0; text-align: center; text-indent: 0; }"
        End Function

        Public Shared Function GetString333() As String
            Return ".title-image { max-width: 100%; max-height: 100%; }"
        End Function

        Public Shared Function GetString334() As String
            Return ".note-group { margin: 0 0 0 1em; }"
        End Function

        Public Shared Function GetString335() As String
            Return "aside.footnote, aside.endnote { margin: 0 0 0 1em; }"
        End Function

        Public Shared Function GetString336() As String
            Return ".note-label { font-weight: bold; text-indent: 0; }"
        End Function

        Public Shared Function GetString337() As String
            Return ".note-back { font-size: 0.85em; text-indent: 0; }"
        End Function

        ''' <summary>
        ''' The landmarks nav in GetString403 carries the hidden attribute. This rule keeps it out
        ''' of view in readers that apply the stylesheet, while navigation can still read it.
        ''' </summary>
        Public Shared Function GetString338() As String
            Return "[hidden] { display: none; }"
        End Function

        Public Shared Function GetString339() As String
            Return "titlepage"
        End Function

        Public Shared Function GetString340() As String
            Return "<body class=""title-page"" epub:type=""frontmatter"">"
        End Function

        Public Shared Function GetString341() As String
            Return "<section class=""title-block"" epub:type=""titlepage"">"
        End Function

        ''' <summary>
        ''' Opens the alt attribute; the alt text goes next and GetString343 closes the tag. Quotes,
        ''' ampersands and less-than signs in that text must be written as entities for the page to
        ''' stay well-formed XHTML.
        ''' </summary>
        Public Shared Function GetString342() As String
            Return "<img class=""title-image"" src=""images/title.png"" alt="""
        End Function

        Public Shared Function GetString343() As String
            Return """/>"
        End Function

        Public Shared Function GetString344() As String
            Return "</section>"
        End Function

        Public Shared Function GetString345() As String
            Return "</body>"
        End Function

        Public Shared Function GetString346() As String
            Return "</html>"
        End Function

        Public Shared Function GetString347() As String
            Return "<body class=""toc-page"" epub:type=""frontmatter"">"
        End Function

        Public Shared Function GetString348() As String
            Return "<section class=""contents"" epub:type=""toc""><h1>目次</h1>"
        End Function

        Public Shared Function GetString349() As String
            Return "<ol class=""toc-list"">"
        End Function

        Public Shared Function GetString350() As String
            Return "</ol>"
        End Function

        Public Shared Function GetString351() As String
            Return "<ol>"
        End Function

        ''' <summary>
        ''' GetString352, the href, GetString353, the label, GetString354 and GetString355 together
        ''' form one entry. For example, x.xhtml#a with label A gives &lt;li&gt;&lt;a
        ''' href="x.xhtml#a"&gt;A&lt;/a&gt;&lt;/li&gt;.
        ''' </summary>
        Public Shared Function GetString352() As String
            Return "<li><a href="""
        End Function

        Public Shared Function GetString353() As String
            Return """>"
        End Function

        Public Shared Function GetString354() As String
            Return "</a>"
        End Function

        Public Shared Function GetString355() As String
            Return "</li>"
        End Function

        Public Shared Function GetString356() As String
            Return "<body epub:type=""bodymatter"">"
        End Function

        Public Shared Function GetString357() As String
            Return "div"
        End Function

        ''' <summary>
        ''' The image-block class (GetString358) is applied to this element. GetString316 gives the
        ''' block a 1em margin above and below and centres the image.
        ''' </summary>
        Public Shared Function GetString358() As String
            Return "image-block"
        End Function

        ''' <summary>
        ''' The class names here must match the stylesheet selectors .image-block, .center,
        ''' .align-end, .page-break and .blank exactly. Renaming one means changing its CSS rule
        ''' too.
        ''' </summary>
        Public Shared Function GetString359() As String
            Return "center"
        End Function

        Public Shared Function GetString360() As String
            Return "align-end"
        End Function

        Public Shared Function GetString361() As String
            Return "page-break"
        End Function

        Public Shared Function GetString362() As String
            Return "blank"
        End Function

        ''' <summary>
        ''' Generic tag pieces. For example, &lt;, p, GetString364, center, a quote and then
        ''' GetString366 give &lt;p class="center"&gt;. GetString370, the name and GetString366 form
        ''' the end tag &lt;/p&gt;.
        ''' </summary>
        Public Shared Function GetString363() As String
            Return "<"
        End Function

        Public Shared Function GetString364() As String
            Return " class="""
        End Function

        Public Shared Function GetString365() As String
            Return " id="""
        End Function

        Public Shared Function GetString366() As String
            Return ">"
        End Function

        ''' <summary>
        ''' An empty span that gives a link target an id without adding any visible content.
        ''' </summary>
        Public Shared Function GetString367() As String
            Return "<span id="""
        End Function

        Public Shared Function GetString368() As String
            Return """></span>"
        End Function

        ''' <summary>
        ''' XHTML is parsed as XML, so the break must be self-closing. A bare &lt;br&gt; would leave
        ''' an unclosed element, and the file would not load (GetString513).
        ''' </summary>
        Public Shared Function GetString369() As String
            Return "<br/>"
        End Function

        Public Shared Function GetString370() As String
            Return "</"
        End Function

        ''' <summary>
        ''' The src resolves from an XHTML file in OEBPS to OEBPS/images/ (GetString287). Any width
        ''' value written after GetString373 must be a non-negative integer, which is the rule
        ''' GetString511 reports against.
        ''' </summary>
        Public Shared Function GetString371() As String
            Return "<img src=""images/"
        End Function

        Public Shared Function GetString372() As String
            Return """ alt="""
        End Function

        Public Shared Function GetString373() As String
            Return " width="""
        End Function

        Public Shared Function GetString374() As String
            Return "0"
        End Function

        Public Shared Function GetString375() As String
            Return """"
        End Function

        Public Shared Function GetString376() As String
            Return " />"
        End Function

        Public Shared Function GetString377() As String
            Return "注"
        End Function

        ''' <summary>
        ''' Opens the notes page body together with its heading. The heading text is inline here, in
        ''' addition to GetString377.
        ''' </summary>
        Public Shared Function GetString378() As String
            Return "<body epub:type=""backmatter""><h1 class=""notes-title"">注</h1>"
        End Function

        Public Shared Function GetString379() As String
            Return "脚注"
        End Function

        Public Shared Function GetString380() As String
            Return "文末脚注"
        End Function

        ''' <summary>
        ''' Opens a group section whose aria-label value follows next, for example the label
        ''' GetString379 or GetString380. The value is inside quotes, so escaping rules apply to it.
        ''' </summary>
        Public Shared Function GetString381() As String
            Return "<section class=""note-group"" aria-label="""
        End Function

        ''' <summary>
        ''' The leading space shows that this attribute is added inside a start tag that is already
        ''' open, before it is closed with &gt;.
        ''' </summary>
        Public Shared Function GetString382() As String
            Return " epub:type=""footnote"""
        End Function

        ''' <summary>
        ''' The class value written after this must be GetString74 or GetString78 for the aside
        ''' selector in GetString335 to apply. GetString384 then adds the id, which links elsewhere
        ''' point to.
        ''' </summary>
        Public Shared Function GetString383() As String
            Return "<aside class="""
        End Function

        Public Shared Function GetString384() As String
            Return " id="""
        End Function

        Public Shared Function GetString385() As String
            Return "<p class=""note-label"">"
        End Function

        Public Shared Function GetString386() As String
            Return "</p>"
        End Function

        Public Shared Function GetString387() As String
            Return "<p>"
        End Function

        ''' <summary>
        ''' The back link's href goes between this and GetString389, which supplies the link text
        ''' 本文へ戻る ("back to the main text"). The href must name an existing id, such as one from
        ''' GetString367, or GetString816 reports it.
        ''' </summary>
        Public Shared Function GetString388() As String
            Return "<p class=""note-back""><a href="""
        End Function

        Public Shared Function GetString389() As String
            Return """>本文へ戻る</a></p>"
        End Function

        Public Shared Function GetString390() As String
            Return "</aside>"
        End Function

        Public Shared Function GetString391() As String
            Return "</section>"
        End Function

        Public Shared Function GetString392() As String
            Return "<!DOCTYPE html>"
        End Function

        ''' <summary>
        ''' The start tag is left without its closing &gt;, so extra attributes can be placed before
        ''' GetString394. GetString400 is the same tag already closed.
        ''' </summary>
        Public Shared Function GetString393() As String
            Return "<html xmlns=""http://www.w3.org/1999/xhtml"" xmlns:epub=""http://www.idpf.org/2007/ops"" xml:lang=""ja"" lang=""ja"""
        End Function

        Public Shared Function GetString394() As String
            Return ">"
        End Function

        Public Shared Function GetString395() As String
            Return "<head><title>"
        End Function

        Public Shared Function GetString396() As String
            Return "</title>"
        End Function

        Public Shared Function GetString397() As String
            Return "<link rel=""stylesheet"" type=""text/css"" href=""style.css""/>"
        End Function

        Public Shared Function GetString398() As String
            Return "<meta charset=""UTF-8""/>"
        End Function

        Public Shared Function GetString399() As String
            Return "</head>"
        End Function

        Public Shared Function GetString400() As String
            Return "<html xmlns=""http://www.w3.org/1999/xhtml"" xmlns:epub=""http://www.idpf.org/2007/ops"" xml:lang=""ja"" lang=""ja"">"
        End Function

        ''' <summary>
        ''' Ends the title and adds the charset meta in one piece. Unlike GetString397, no
        ''' stylesheet link is included.
        ''' </summary>
        Public Shared Function GetString401() As String
            Return "</title><meta charset=""UTF-8""/>"
        End Function

        Public Shared Function GetString402() As String
            Return "</head>"
        End Function

        ''' <summary>
        ''' Both the toc and the landmarks nav link to chapter001.xhtml, so the body document has to
        ''' exist under exactly that name in OEBPS or both links break. The trailing section, headed
        ''' 見出し一覧 ("list of headings"), holds entries built from GetString406 and is closed by
        ''' GetString404 and GetString405.
        ''' </summary>
        Public Shared Function GetString403() As String
            Return "<body><nav epub:type=""toc"" id=""toc""><h1>目次</h1><ol><li><a href=""chapter001.xhtml"">本文</a></li></ol></nav><nav epub:type=""landmarks"" id=""landmarks"" hidden=""hidden""><ol><li><a epub:type=""bodymatter"" href=""chapter001.xhtml"">本文</a></li></ol></nav><section class=""contents""><h1>見出し一覧</h1>"
        End Function

        Public Shared Function GetString404() As String
            Return "</section>"
        End Function

        Public Shared Function GetString405() As String
            Return "</body></html>"
        End Function

        Public Shared Function GetString406() As String
            Return "<li><a href="""
        End Function

        ''' <summary>
        ''' unique-identifier names BookId, which must equal the id on dc:identifier in
        ''' GetString409. Without a match the package has no valid unique identifier.
        ''' </summary>
        Public Shared Function GetString407() As String
            Return "<package xmlns=""http://www.idpf.org/2007/opf"" version=""3.0"" unique-identifier=""BookId"" xml:lang=""ja"">"
        End Function

        Public Shared Function GetString408() As String
            Return "<metadata xmlns:dc=""http://purl.org/dc/elements/1.1/"">"
        End Function

        Public Shared Function GetString409() As String
            Return "<dc:identifier id=""BookId"">"
        End Function

        Public Shared Function GetString410() As String
            Return "</dc:identifier>"
        End Function

        Public Shared Function GetString411() As String
            Return "<dc:title>"
        End Function

        Public Shared Function GetString412() As String
            Return "</dc:title>"
        End Function

        Public Shared Function GetString413() As String
            Return "<dc:creator>"
        End Function

        Public Shared Function GetString414() As String
            Return "</dc:creator>"
        End Function

        ''' <summary>
        ''' The language is fixed as ja. GetString490 and GetString747 report a package whose
        ''' dc:language differs from this.
        ''' </summary>
        Public Shared Function GetString415() As String
            Return "<dc:language>ja</dc:language>"
        End Function

        Public Shared Function GetString416() As String
            Return "<meta property=""dcterms:modified"">"
        End Function

        Public Shared Function GetString417() As String
            Return "</meta>"
        End Function

        ''' <summary>
        ''' The rendition prefix is reserved in EPUB 3, so rendition:layout needs no prefix
        ''' declaration on the package element.
        ''' </summary>
        Public Shared Function GetString418() As String
            Return "<meta property=""rendition:layout"">reflowable</meta>"
        End Function

        ''' <summary>
        ''' This cover meta names the manifest id cover-image, which is the id GetString428 gives
        ''' the cover item. GetString430 additionally marks that item with the EPUB 3 cover-image
        ''' property.
        ''' </summary>
        Public Shared Function GetString419() As String
            Return "<meta name=""cover"" content=""cover-image""/>"
        End Function

        Public Shared Function GetString420() As String
            Return "</metadata>"
        End Function

        Public Shared Function GetString421() As String
            Return "<manifest>"
        End Function

        Public Shared Function GetString422() As String
            Return "<item id=""style"" href=""style.css"" media-type=""text/css""/>"
        End Function

        ''' <summary>
        ''' The manifest needs one item with properties nav; GetString755 reports its absence. This
        ''' item's href is nav.xhtml, which is stored at GetString283.
        ''' </summary>
        Public Shared Function GetString423() As String
            Return "<item id=""nav"" href=""nav.xhtml"" media-type=""application/xhtml+xml"" properties=""nav""/>"
        End Function

        Public Shared Function GetString424() As String
            Return "<item id=""titlepage-image"" href=""images/title.png"" media-type=""image/png""/>"
        End Function

        Public Shared Function GetString425() As String
            Return "<item id=""titlepage"" href=""title.xhtml"" media-type=""application/xhtml+xml""/>"
        End Function

        Public Shared Function GetString426() As String
            Return "<item id=""toc"" href=""toc.xhtml"" media-type=""application/xhtml+xml""/>"
        End Function

        Public Shared Function GetString427() As String
            Return "<item id=""notes"" href=""notes.xhtml"" media-type=""application/xhtml+xml""/>"
        End Function

        ''' <summary>
        ''' Built in order, GetString428, cover.jpg, GetString429, image/jpeg and GetString430 give
        ''' &lt;item id="cover-image" href="images/cover.jpg" media-type="image/jpeg"
        ''' properties="cover-image"/&gt;.
        ''' </summary>
        Public Shared Function GetString428() As String
            Return "<item id=""cover-image"" href=""images/"
        End Function

        Public Shared Function GetString429() As String
            Return """ media-type="""
        End Function

        Public Shared Function GetString430() As String
            Return """ properties=""cover-image""/>"
        End Function

        ''' <summary>
        ''' The id and href placed between these pieces must each be unique in the manifest.
        ''' GetString750 and GetString752 report duplicates.
        ''' </summary>
        Public Shared Function GetString431() As String
            Return "<item id="""
        End Function

        Public Shared Function GetString432() As String
            Return """ href=""images/"
        End Function

        Public Shared Function GetString433() As String
            Return """ href="""
        End Function

        Public Shared Function GetString434() As String
            Return """ media-type=""application/xhtml+xml""/>"
        End Function

        Public Shared Function GetString435() As String
            Return "</manifest>"
        End Function

        ''' <summary>
        ''' rtl makes pages turn right to left, which fits vertical-rl text. GetString484 to
        ''' GetString486 check for this attribute value.
        ''' </summary>
        Public Shared Function GetString436() As String
            Return "<spine page-progression-direction=""rtl"">"
        End Function

        ''' <summary>
        ''' Each idref must equal a manifest id, such as titlepage from GetString425; GetString760
        ''' reports ones that do not. The order in which itemrefs are written becomes the reading
        ''' order.
        ''' </summary>
        Public Shared Function GetString437() As String
            Return "<itemref idref=""titlepage""/>"
        End Function

        Public Shared Function GetString438() As String
            Return "<itemref idref="""
        End Function

        Public Shared Function GetString439() As String
            Return "<itemref idref=""toc""/>"
        End Function

        Public Shared Function GetString440() As String
            Return "<itemref idref=""notes""/>"
        End Function

        Public Shared Function GetString441() As String
            Return "</spine>"
        End Function

        Public Shared Function GetString442() As String
            Return "</package>"
        End Function

        Public Shared Function GetString443() As String
            Return "cover"
        End Function
    End Class
End Namespace
