' Produces minimal Word packages as raw XML strings zipped by hand, so a test can describe a body
' as a list of paragraph fragments. Paragraph, Heading and TocLine return w:p fragments, and
' SampleBody mixes them with hand-written ones. Write wraps any such list in a document part whose
' root declares the w, r, wp, a and pic prefixes the fragments use, then adds fixed styles, notes,
' relationships, properties and an image around it. Text is concatenated without escaping, so
' callers must pass text that is already valid XML.
Imports System.IO.Compression
Imports System.Text

' libgdiplus and Pango are not safe to draw with from several threads at once, so the test
' classes, several of which render pages, run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds small Word packages in code for the tests: the parts that DocxBookReader reads (document,
''' styles, footnotes, endnotes, relationships, core properties and one PNG image).
''' </summary>
Friend Module DocxFactory
    ''' <summary>
    ''' The WordprocessingML main namespace, used by the document, styles and notes parts.
    ''' </summary>
    Private Const W As String = "http://schemas.openxmlformats.org/wordprocessingml/2006/main"

    Friend Function Paragraph(text As String, Optional style As String = Nothing) As String
        ' The style value is a style id such as TOC1 or Heading2, which must match a w:styleId
        ' that Write declares.
        Dim properties = If(style Is Nothing, "", "<w:pPr><w:pStyle w:val=""" & style & """/></w:pPr>")
        ' xml:space preserve keeps leading, trailing and repeated spaces in the text.
        Return "<w:p>" & properties & "<w:r><w:t xml:space=""preserve"">" & text & "</w:t></w:r></w:p>"
    End Function

    Friend Function Heading(text As String, level As Integer, bookmark As String, id As Integer) As String
        ' The bookmark surrounds the run, so a contents line or internal hyperlink naming the same
        ' bookmark can find this heading. The id pairs bookmarkStart with bookmarkEnd and should
        ' differ from heading to heading.
        Return "<w:p><w:pPr><w:pStyle w:val=""Heading" & level & """/></w:pPr><w:bookmarkStart w:id=""" & id & """ w:name=""" & bookmark & """/><w:r><w:t>" & text & "</w:t></w:r><w:bookmarkEnd w:id=""" & id & """/></w:p>"
    End Function

    Friend Function TocLine(text As String, bookmark As String, level As Integer) As String
        ' Shaped like a generated Word contents line: a hyperlink anchored on the bookmark,
        ' holding the text, a tab and the page number 1.
        Return "<w:p><w:pPr><w:pStyle w:val=""TOC" & level & """/></w:pPr><w:hyperlink w:anchor=""" & bookmark & """><w:r><w:t>" & text & "</w:t></w:r><w:r><w:tab/></w:r><w:r><w:t>1</w:t></w:r></w:hyperlink></w:p>"
    End Function

    ''' <summary>A title block and page break, Word's contents, headings 1 to 3 with bookmarks, a
    ''' footnote, an endnote, ruby, an inline image, an internal hyperlink and short ASCII words.</summary>
    Friend Function SampleBody() As String()
        ' Footnote and endnote references use id 1, the only note in each notes part Write
        ' creates. The image embeds rIdImg1, the relationship Write adds for media/image1.png, and
        ' its 762000 by 1143000 extent has the same 2:3 ratio as the 40 by 60 PNG. The internal
        ' hyperlink points at _Toc004, the bookmark on the second Heading 1.
        Return {
            Paragraph("吾輩の本", "Title"), Paragraph("副題のテキスト", "Subtitle"), Paragraph("夏目テスト"),
            "<w:p><w:r><w:br w:type=""page""/></w:r></w:p>",
            TocLine("第一章　始まり", "_Toc001", 1), TocLine("一節　朝", "_Toc002", 2), TocLine("小見出し", "_Toc003", 3), TocLine("第二章　続き", "_Toc004", 1),
            Heading("第一章　始まり", 1, "_Toc001", 1),
            Paragraph("吾輩は猫である。名前はまだ無い。"),
            "<w:p><w:r><w:t>彼はCDを12枚買った。注</w:t></w:r><w:r><w:footnoteReference w:id=""1""/></w:r><w:r><w:t>と文末注</w:t></w:r><w:r><w:endnoteReference w:id=""1""/></w:r></w:p>",
            "<w:p><w:r><w:ruby><w:rubyPr/><w:rt><w:r><w:t>かんじ</w:t></w:r></w:rt><w:rubyBase><w:r><w:t>漢字</w:t></w:r></w:rubyBase></w:ruby></w:r><w:r><w:t>にはルビがある。</w:t></w:r></w:p>",
            Heading("一節　朝", 2, "_Toc002", 2),
            "<w:p><w:r><w:drawing><wp:inline><wp:extent cx=""762000"" cy=""1143000""/><wp:docPr id=""1"" name=""Picture 1""/><a:graphic><a:graphicData><pic:pic><pic:blipFill><a:blip r:embed=""rIdImg1""/></pic:blipFill></pic:pic></a:graphicData></a:graphic></wp:inline></w:drawing></w:r></w:p>",
            Heading("小見出し", 3, "_Toc003", 3),
            "<w:p><w:r><w:t>詳しくは</w:t></w:r><w:hyperlink w:anchor=""_Toc004""><w:r><w:t>第二章</w:t></w:r></w:hyperlink><w:r><w:t>を参照。</w:t></w:r></w:p>",
            Heading("第二章　続き", 1, "_Toc004", 4),
            Paragraph("二章の本文は2024年に3行ほど書いた。")}
    End Function

    Friend Sub Write(path As String, body As IEnumerable(Of String), Optional title As String = "吾輩の本", Optional creator As String = "夏目テスト")
        ' Word places w:sectPr last in the body. Its page size of 11906 by 16838 twentieths of a
        ' point is A4.
        Dim document = "<w:document xmlns:w=""" & W & """ xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships"" xmlns:wp=""http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing"" xmlns:a=""http://schemas.openxmlformats.org/drawingml/2006/main"" xmlns:pic=""http://schemas.openxmlformats.org/drawingml/2006/picture""><w:body>" &
            String.Concat(body) & "<w:sectPr><w:pgSz w:w=""11906"" w:h=""16838""/></w:sectPr></w:body></w:document>"
        Dim styles As New StringBuilder("<w:styles xmlns:w=""" & W & """>")
        ' Each pair is a style id and a style name. Fragments refer to the id, and the name is the
        ' built-in name such as heading 1 or toc 1.
        For Each pair In {"Normal|Normal", "Title|Title", "Subtitle|Subtitle", "Heading1|heading 1", "Heading2|heading 2", "Heading3|heading 3", "TOC1|toc 1", "TOC2|toc 2", "TOC3|toc 3", "Caption|caption"}
            Dim parts = pair.Split("|"c)
            styles.Append("<w:style w:type=""paragraph"" w:styleId=""" & parts(0) & """><w:name w:val=""" & parts(1) & """/></w:style>")
        Next
        styles.Append("</w:styles>")
        ' rIdImg1 must match the r:embed in SampleBody's image fragment. rId1 to rId3 link the
        ' styles and notes parts.
        Dim relationships = "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">" &
            "<Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/styles"" Target=""styles.xml""/>" &
            "<Relationship Id=""rId2"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/footnotes"" Target=""footnotes.xml""/>" &
            "<Relationship Id=""rId3"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/endnotes"" Target=""endnotes.xml""/>" &
            "<Relationship Id=""rIdImg1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/image"" Target=""media/image1.png""/></Relationships>"
        ' Create mode needs a path that does not exist yet, so callers delete the file or choose a
        ' fresh name first.
        Using archive = ZipFile.Open(path, ZipArchiveMode.Create)
            ' Only default content types by extension, xml and png, are declared, and together
            ' they cover every part written below.
            AddText(archive, "[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""xml"" ContentType=""application/xml""/><Default Extension=""png"" ContentType=""image/png""/></Types>")
            AddText(archive, "_rels/.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"" Target=""word/document.xml""/></Relationships>")
            ' The title and creator default to the sample manuscript's own values.
            AddText(archive, "docProps/core.xml", "<cp:coreProperties xmlns:cp=""http://schemas.openxmlformats.org/package/2006/metadata/core-properties"" xmlns:dc=""http://purl.org/dc/elements/1.1/""><dc:title>" & title & "</dc:title><dc:creator>" & creator & "</dc:creator></cp:coreProperties>")
            AddText(archive, "word/document.xml", document)
            AddText(archive, "word/styles.xml", styles.ToString())
            ' One footnote and one endnote, both with id 1, so a body reference with id 1 always
            ' finds note text.
            AddText(archive, "word/footnotes.xml", "<w:footnotes xmlns:w=""" & W & """><w:footnote w:id=""1""><w:p><w:r><w:footnoteRef/></w:r><w:r><w:t>脚注の本文。</w:t></w:r></w:p></w:footnote></w:footnotes>")
            AddText(archive, "word/endnotes.xml", "<w:endnotes xmlns:w=""" & W & """><w:endnote w:id=""1""><w:p><w:r><w:endnoteRef/></w:r><w:r><w:t>文末注の本文。</w:t></w:r></w:p></w:endnote></w:endnotes>")
            AddText(archive, "word/_rels/document.xml.rels", relationships)
            ' The image bytes are written directly, not through AddText, which would put an XML
            ' declaration in front of them.
            Using stream = archive.CreateEntry("word/media/image1.png").Open()
                Dim image = Png(40, 60)
                stream.Write(image, 0, image.Length)
            End Using
        End Using
    End Sub

    ''' <summary>A plain PNG of one colour, drawn with System.Drawing.</summary>
    Friend Function Png(width As Integer, height As Integer) As Byte()
        ' The bitmap and the stream are disposed together, and ToArray copies the encoded bytes
        ' out before that happens.
        Using bitmap As New Drawing.Bitmap(width, height), stream As New MemoryStream()
            Using graphics = Drawing.Graphics.FromImage(bitmap)
                graphics.Clear(Drawing.Color.SteelBlue)
            End Using
            bitmap.Save(stream, Drawing.Imaging.ImageFormat.Png)
            Return stream.ToArray()
        End Using
    End Function

    Private Sub AddText(archive As ZipArchive, name As String, text As String)
        ' UTF8Encoding(False) writes no byte order mark, so each part starts with the XML
        ' declaration itself.
        Using writer As New StreamWriter(archive.CreateEntry(name).Open(), New UTF8Encoding(False))
            writer.Write("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>" & text)
        End Using
    End Sub
End Module
