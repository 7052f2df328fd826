' Each test writes a small Word package with DocxFactory, converts it through Convert and reads
' parts back from the resulting EPUB with Entry. The rules checked are the ones visible in the
' output: chapter splitting, resolution of the table of contents, note numbering, tate-chu-yoko
' and kanji numerals, the free-plan character limit, character counting, title-page drawing and
' package validation. Convert always rewrites in.docx and out.epub in the same folder, so a second
' conversion in a test replaces the first, and Entry always reads the latest book. Dispose deletes
' the folder after each test.
Imports System.IO.Compression
Imports EpubValidation
Imports WordToVerticalEpub

Public Class ConversionRuleTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a fresh instance for every test, so each test gets its own temp folder and
    ''' tests never see each other's files.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    Private Function Convert(body As IEnumerable(Of String), Optional configure As Action(Of ConversionOptions) = Nothing) As ConversionResult
        Dim docx = Path.Combine(folder, "in.docx")
        ' Deleted first because DocxFactory.Write opens the path in ZipArchiveMode.Create, which
        ' fails on an existing file.
        File.Delete(docx)
        DocxFactory.Write(docx, body)
        ' These are the defaults for every test. Overwriting is allowed because out.epub is
        ' reused, and no title page is requested. The configure callback may change any option
        ' before the conversion runs.
        Dim options As New ConversionOptions() With {.DocxPath = docx, .OutputPath = Path.Combine(folder, "out.epub"), .Title = "本", .Author = "著者", .AllowOverwrite = True, .CreateTitlePage = False}
        configure?.Invoke(options)
        Return EpubConverter.ConvertDocxToEpub(options, Nothing)
    End Function

    Private Function Entry(name As String) As String
        Using archive = ZipFile.OpenRead(Path.Combine(folder, "out.epub"))
            Dim found = archive.GetEntry(name)
            ' Returns Nothing for a missing entry so that tests can assert its absence, as with
            ' toc.xhtml when contents creation is turned off.
            Return If(found Is Nothing, Nothing, New StreamReader(found.Open()).ReadToEnd())
        End Using
    End Function

    <Fact>
    Public Sub SplitsAtHeading1WithLeadingFrontMatter()
        ' Body text before the first Heading 1 becomes its own section, so two headings give three
        ' sections. 前書き lands in chapter001, and the second heading, heading-0002, lands in
        ' chapter003.
        Dim result = Convert({DocxFactory.Paragraph("前書き"), DocxFactory.Heading("一章", 1, "a", 1), DocxFactory.Paragraph("本文"), DocxFactory.Heading("二章", 1, "b", 2)})
        Assert.Equal(3, result.SectionCount)
        ' The text is decoded before searching, so the check holds whether the text is written
        ' literally or as character references.
        Assert.Contains("前書き", Net.WebUtility.HtmlDecode(Entry("OEBPS/chapter001.xhtml")))
        Assert.Contains("id=""heading-0002""", Entry("OEBPS/chapter003.xhtml"))

        ' With splitting and contents creation both off, everything stays in one section and the
        ' archive has no toc.xhtml entry.
        result = Convert({DocxFactory.Paragraph("前書き"), DocxFactory.Heading("一章", 1, "a", 1)}, Sub(o)
                                                                                                     o.SplitAtHeading1 = False
                                                                                                     o.CreateTocFromHeading1 = False
                                                                                                 End Sub)
        Assert.Equal(1, result.SectionCount)
        Assert.Null(Entry("OEBPS/toc.xhtml"))
    End Sub

    <Fact>
    Public Sub ResolvesWordContentsByBookmarkThenRepeatedTitlesAndWarnsForTheRest()
        ' The contents lines are: one that reaches a bookmark under different text, two unlinked
        ' lines sharing a title that two headings also share, and one line that matches nothing.
        Dim result = Convert({
            DocxFactory.TocLine("別名の項目", "mark", 1), DocxFactory.Paragraph("同じ", "TOC1"), DocxFactory.Paragraph("同じ", "TOC1"), DocxFactory.Paragraph("どこにもない", "TOC2"),
            DocxFactory.Heading("同じ", 1, "x1", 1), DocxFactory.Heading("同じ", 1, "x2", 2), DocxFactory.Heading("印", 2, "mark", 3)})
        ' Three entries resolve: the bookmark link and the two repeated titles. The line that
        ' matches nothing is dropped and counted in a warning containing " 1 件".
        Assert.Equal(3, result.TocEntryCount)
        Dim toc = Net.WebUtility.HtmlDecode(Entry("OEBPS/toc.xhtml"))
        ' The bookmark outranks the text. The entry keeps its own text 別名の項目 but points to the
        ' Heading 2 that carries the bookmark mark, heading-0003 in chapter002.
        Assert.Contains("chapter002.xhtml#heading-0003"">別名の項目", toc)
        ' Repeated titles are matched in order: the first line goes to the first heading and the
        ' second line to the second.
        Assert.True(toc.IndexOf("chapter001.xhtml#heading-0001") < toc.IndexOf("chapter002.xhtml#heading-0002"))
        Assert.Contains(result.Warnings, Function(w) w.Contains(" 1 件"))

        ' When no contents line resolves, the converter warns and builds the contents from the
        ' body headings. Both headings then count, and the Heading 2 appears in nav.xhtml.
        result = Convert({DocxFactory.Paragraph("どこにもない", "TOC1"), DocxFactory.Heading("一章", 1, "a", 1), DocxFactory.Heading("一節", 2, "b", 2)})
        Assert.Equal(2, result.TocEntryCount)
        Assert.Contains(result.Warnings, Function(w) w.Contains("本文の見出しから目次"))
        Assert.Contains("一節", Net.WebUtility.HtmlDecode(Entry("OEBPS/nav.xhtml")))
    End Sub

    <Fact>
    Public Sub NumbersNotesAndLinksThemBothWays()
        ' Footnote 1 is referenced twice and endnote 1 once. References are numbered by order of
        ' appearance (the footnote is noteref-1, the endnote noteref-2), while the targets keep
        ' the Word ids, footnote-1 and endnote-1.
        Dim notes = "<w:p><w:r><w:t>甲</w:t></w:r><w:r><w:footnoteReference w:id=""1""/></w:r><w:r><w:endnoteReference w:id=""1""/></w:r><w:r><w:footnoteReference w:id=""1""/></w:r></w:p>"
        Convert({DocxFactory.Heading("一章", 1, "a", 1), notes})
        Dim chapter = Entry("OEBPS/chapter001.xhtml")
        Assert.Contains("id=""noteref-1"" epub:type=""noteref"" href=""notes.xhtml#footnote-1""", chapter)
        Assert.Contains("id=""noteref-2"" epub:type=""noteref"" href=""notes.xhtml#endnote-1""", chapter)
        Dim notesPage = Entry("OEBPS/notes.xhtml")
        ' The notes page holds each note under its Word id and links back to the reference in the
        ' chapter.
        Assert.Contains("id=""footnote-1""", notesPage)
        Assert.Contains("href=""chapter001.xhtml#noteref-1""", notesPage)
        Assert.Contains("href=""chapter001.xhtml#noteref-2""", notesPage)
    End Sub

    <Fact>
    Public Sub FormatsTateChuYokoAndKanjiNumerals()
        ' With the first flag on and the second off, the short runs CD and 12 become tcy spans,
        ' while the four-digit 2024 is left as it is.
        Assert.Equal("<span class=""tcy"">CD</span>を<span class=""tcy"">12</span>枚、2024年", Net.WebUtility.HtmlDecode(DocxRunFormatter.FormatText("CDを12枚、2024年", True, False)))
        ' Half-width numbers are written as values, so 2024 becomes 二千二十四 and 110 becomes 百十. The
        ' full-width １２ is converted digit by digit to 一二.
        Assert.Equal("二千二十四年に百十冊、一二号", DocxRunFormatter.ToKanjiNumerals("2024年に110冊、１２号"))
        ' With only the second flag on, 12 becomes 十二 and no tcy span appears.
        Assert.Equal("CDを十二枚", Net.WebUtility.HtmlDecode(DocxRunFormatter.FormatText("CDを12枚", False, True)))
    End Sub

    <Fact>
    Public Sub BlocksTheFreePlanAbove15000Characters()
        ' Fifteen paragraphs of 1000 characters make exactly 15000 characters, which still
        ' converts.
        Dim page = Enumerable.Repeat(DocxFactory.Paragraph(New String("あ"c, 1000)), 15).ToList()
        Assert.False(Convert(page).WasBlockedByFreeLimit)
        ' Removed so that the check below shows the blocked conversion writes no file at all.
        File.Delete(Path.Combine(folder, "out.epub"))
        page.Add(DocxFactory.Paragraph("い"))
        Dim result = Convert(page)
        Assert.True(result.WasBlockedByFreeLimit)
        ' The count is still reported when the conversion is blocked: 15000 plus the one added
        ' character.
        Assert.Equal(15001, result.SourceCharacterCount)
        Assert.False(File.Exists(Path.Combine(folder, "out.epub")))
    End Sub

    <Fact>
    Public Sub CountsCharactersWithoutContentsStyles()
        Dim docx = Path.Combine(folder, "count.docx")
        ' A body paragraph whose run holds a VML text box with two paragraphs of its own, one of
        ' them in the TOC1 style.
        Dim textBox = "<w:p><w:r><w:t>外</w:t></w:r><w:r><w:pict><v:shape xmlns:v=""urn:schemas-microsoft-com:vml""><v:textbox><w:txbxContent>" &
            DocxFactory.Paragraph("内") & DocxFactory.Paragraph("目次", "TOC1") & "</w:txbxContent></v:textbox></v:shape></w:pict></w:r></w:p>"
        DocxFactory.Write(docx, {DocxFactory.Paragraph("目次の行", "TOC1"), DocxFactory.Paragraph("本文 です"), textBox})
        ' Six characters are counted. 本文 です gives four, because the space is not counted, and the
        ' text box adds 外 and 内. Both TOC1 paragraphs, the one in the body and the one inside the
        ' text box, are skipped.
        Assert.Equal(6, DocxCharCounter.CountCharacters(docx))
    End Sub

    <Fact>
    Public Sub DrawsTheAuthorLineUnderATitleAtItsSmallestSize()
        ' Renders a 40-character title with a 30-character author line and passes Nothing as the
        ' second argument.
        Using page As New Drawing.Bitmap(New MemoryStream(TitlePageRenderer.RenderTitlePng(New String("長"c, 40), Nothing, New String("著"c, 30))))
            ' Counts dark pixels in column 220 from y 1200 to 2299. Any ink there shows the author
            ' line was drawn below the title and not dropped.
            Dim inked = Enumerable.Range(1200, 1100).Count(Function(y) page.GetPixel(220, y).GetBrightness() < 0.5F)
            Assert.True(inked > 0)
        End Using
    End Sub

    <Fact>
    Public Sub ValidatorRejectsAPackageWithoutItsPackageDocument()
        Convert({DocxFactory.Paragraph("本文")})
        Dim broken = Path.Combine(folder, "broken.epub")
        File.Copy(Path.Combine(folder, "out.epub"), broken)
        Using archive = ZipFile.Open(broken, ZipArchiveMode.Update)
            ' Only the copy loses content.opf, so the original must still validate and the copy
            ' must fail.
            archive.GetEntry("OEBPS/content.opf").Delete()
        End Using
        Assert.True(EpubValidator.Validate(Path.Combine(folder, "out.epub")).IsValid)
        Assert.False(EpubValidator.Validate(broken).IsValid)
    End Sub
End Class
