' ConvertedEpub is an xUnit class fixture. It converts the sample manuscript plus one paragraph of
' meta expressions once, and InspectionTests receives that same instance through its constructor
' for every test. Tests either inspect the untouched book with EpubInspector, or take a Broken
' copy with one entry edited and check which issue is reported and at what severity. EpubValidator
' is checked the same way against edited manifest hrefs. Each copy gets a fresh GUID name inside
' the fixture folder, so the original is never changed, and Dispose removes everything once the
' class is done.
Imports System.IO.Compression
Imports EpubValidation
Imports WordToVerticalEpub

''' <summary>
''' The sample manuscript with two meta expressions, converted once for the class; the tests inspect
''' it and copies of it with one entry changed.
''' </summary>
Public Class ConvertedEpub
    Implements IDisposable

    Public ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
    ''' <summary>
    ''' Field initialisers run in order, so Folder already exists when this path is built from it.
    ''' </summary>
    Public ReadOnly EpubPath As String = Path.Combine(Folder, "sample.epub")

    Public Sub New()
        Dim docx = Path.Combine(Folder, "sample.docx")
        ' The extra paragraph is appended after the last heading, so it ends up in chapter003, as
        ' the summary assertion expects.
        DocxFactory.Write(docx, DocxFactory.SampleBody().Concat({DocxFactory.Paragraph("｜漢字《かんじ》と［＃改ページ］")}))
        EpubConverter.ConvertDocxToEpub(New ConversionOptions() With {.DocxPath = docx, .OutputPath = EpubPath, .Title = "吾輩の本", .Author = "夏目テスト"}, Nothing)
    End Sub

    ''' <summary>A copy whose entry has find replaced, or its whole text when find is empty; the
    ''' entry is written again at the end of the archive.</summary>
    Public Function Broken(entryName As String, find As String, replacement As String) As String
        Dim copy = Path.Combine(Folder, Guid.NewGuid().ToString("N") & ".epub")
        File.Copy(EpubPath, copy)
        Using archive = ZipFile.Open(copy, ZipArchiveMode.Update)
            Dim entry = archive.GetEntry(entryName)
            Dim text As String
            Using reader As New StreamReader(entry.Open())
                text = reader.ReadToEnd()
            End Using
            ' Deleting and re-creating the entry moves it to the end of the archive. This is how
            ' the mimetype case stops being the first entry.
            entry.Delete()
            Using writer As New StreamWriter(archive.CreateEntry(entryName).Open())
                ' An empty find replaces the whole text, as in the mimetype and image cases.
                ' Otherwise every occurrence of find is replaced.
                writer.Write(If(find = "", replacement, text.Replace(find, replacement)))
            End Using
        End Using
        Return copy
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub
End Class

Public Class InspectionTests
    Implements IClassFixture(Of ConvertedEpub)

    Private ReadOnly book As ConvertedEpub

    Public Sub New(book As ConvertedEpub)
        Me.book = book
    End Sub

    <Fact>
    Public Sub InspectsConvertedEpub()
        Dim report = EpubInspector.Validate(book.EpubPath)

        Assert.Equal(New FileInfo(book.EpubPath).Length, report.FileSizeBytes)
        ' pages, images, contents links, internal, external, note references, ruby, tate-chu-yoko, meta
        Assert.Equal({7, 2, 1, 15, 0, 2, 1, 3, 2}, {report.XhtmlCount, report.ImageCount, report.TocLinkCount, report.InternalLinkCount, report.ExternalLinkCount, report.NoteReferenceCount, report.RubyCount, report.TcyCount, report.MetaExpressionCount})
        Assert.Equal(0, report.ErrorCount)
        Dim summary = report.BuildSummary()
        ' The summary names the inspected file on its own line.
        Assert.Contains("対象ファイル: " & book.EpubPath & Environment.NewLine, summary)
        Assert.Contains("判定: エラーは見つかりませんでした。", summary)
        ' Each meta expression example shows the text in brackets followed by the page it appears
        ' on.
        Assert.Contains("・「｜漢字《かんじ》と［＃改ページ］」（chapter003.xhtml）", summary)
    End Sub

    <Theory>
    <InlineData("mimetype", "", "application/epub+zip", "mimetypeがアーカイブの先頭のエントリではありません。", True)>
    <InlineData("OEBPS/content.opf", "<item id=""chapter003"" href=""chapter003.xhtml"" media-type=""application/xhtml+xml""/>", "", "spineのidrefに対応するmanifest項目がありません: chapter003", True)>
    <InlineData("OEBPS/content.opf", "</manifest>", "<item id=""ghost"" href=""ghost.xhtml"" media-type=""application/xhtml+xml""/></manifest>", "manifestに記載されたファイルがアーカイブにありません: OEBPS/ghost.xhtml", True)>
    <InlineData("OEBPS/chapter001.xhtml", "</body>", "<p>", "XHTMLを解析できません: OEBPS/chapter001.xhtml / ", True)>
    <InlineData("OEBPS/chapter002.xhtml", "chapter003.xhtml#_Toc004", "chapter009.xhtml", "リンク先のファイルが見つかりません: OEBPS/chapter002.xhtml → chapter009.xhtml", True)>
    <InlineData("OEBPS/images/img001.png", "", "not a png", "画像を読み込めません: OEBPS/images/img001.png / ", False)>
    Public Sub ReportsBrokenPackageUnderItsSeverity(entryName As String, find As String, replacement As String, message As String, isError As Boolean)
        Dim report = EpubInspector.Validate(book.Broken(entryName, find, replacement))

        ' Issues expected to block are Secondary and the rest are Primary. HasBlockingErrors must
        ' agree, so the unreadable image alone does not block.
        Dim severity = If(isError, IssueSeverity.Secondary, IssueSeverity.Primary)
        ' StartsWith is used because some messages continue after the slash with a parser or
        ' loader detail.
        Assert.Contains(report.Issues, Function(issue) issue.Severity = severity AndAlso issue.Message.StartsWith(message, StringComparison.Ordinal))
        Assert.Equal(isError, report.HasBlockingErrors)
    End Sub

    <Fact>
    Public Sub ReportsMissingFileAsItsOnlyError()
        Dim report = EpubInspector.Validate(Path.Combine(book.Folder, "none.epub"))

        ' A missing file ends the inspection at once, leaving exactly one issue.
        Dim issue = Assert.Single(report.Issues)
        Assert.Equal(IssueSeverity.Secondary, issue.Severity)
        Assert.Equal("EPUBファイルが見つかりません。", issue.Message)
    End Sub

    <Fact>
    Public Sub SummaryGroupsIssuesBySeverityAfterMetaExpressions()
        ' 1536 bytes appears in the summary as 1.5 KB.
        Dim report As New EpubReport() With {.EpubPath = "/books/本.epub", .FileSizeBytes = 1536, .TcyCount = 4, .MetaExpressionCount = 3}
        report.MetaExpressionExamples.Add("「［＃改ページ］」（a.xhtml）")
        report.AddInfo("情報の行")
        report.AddWarning("警告の行")
        ' Messages are trimmed and blank ones are dropped, so this line yields one error and the
        ' next yields none.
        report.AddError("  エラーの行 ")
        report.AddError(" ")

        ' With three meta expressions and only one example, the remainder is summed up as ほか2件.
        ' The issue sections then follow in the order error, warning, info, each followed by a
        ' blank line.
        Assert.Equal(String.Join(Environment.NewLine, {
            "EPUB検査レポート", New String("="c, 40), "対象ファイル: /books/本.epub", "ファイルサイズ: 1.5 KB", "エラー: 1 / 警告: 1 / 情報: 1",
            "XHTML: 0 / 画像: 0 / 目次リンク: 0 / 内部リンク: 0 / 外部リンク: 0 / 注釈参照: 0 / ルビ: 0 / 縦中横: 4 / メタ表現: 3", "",
            "判定: エラーがあります。下の「エラー」の項目を確認してください。", "警告があります。必要に応じて内容を確認してください。", "",
            "【メタ表現の検出】", "検出数: 3件", "・「［＃改ページ］」（a.xhtml）", "・ほか2件", "原稿に注記や記法の記号がそのまま残っていないか確認してください。", "",
            "■ エラー", "・エラーの行", "", "■ 警告", "・警告の行", "", "■ 情報", "・情報の行", "", ""}), report.BuildSummary())
    End Sub

    <Theory>
    <InlineData(1023L, "1023 バイト")>
    <InlineData(1024L, "1.0 KB")>
    <InlineData(1048575L, "1024.0 KB")>
    <InlineData(3145728L, "3.0 MB")>
    Public Sub SummaryFormatsFileSize(size As Long, expected As String)
        ' Sizes below 1024 bytes are shown in bytes, and sizes below 1024 KB in KB with one
        ' decimal. So 1048575 rounds up to 1024.0 KB and is not shown in MB.
        Dim report As New EpubReport() With {.FileSizeBytes = size}

        Assert.Contains("ファイルサイズ: " & expected & Environment.NewLine, report.BuildSummary())
    End Sub

    <Theory>
    <InlineData("images/../style.css", Nothing)>
    <InlineData(".\images\\img001.png", Nothing)>
    <InlineData("../../OEBPS/style.css", Nothing)>
    <InlineData("../style.css", "style.css")>
    <InlineData("images/./../chapter009.xhtml", "OEBPS/chapter009.xhtml")>
    Public Sub ValidatorResolvesManifestHrefsAgainstPackageFolder(href As String, missing As String)
        ' The manifest href is resolved against the OEBPS folder, and backslashes and dot segments
        ' are normalised. ../../OEBPS/style.css still reaches OEBPS/style.css, while ../style.css
        ' points to a style.css at the archive root that does not exist, and
        ' images/./../chapter009.xhtml points to a page that is missing.
        Dim report = EpubValidator.Validate(book.Broken("OEBPS/content.opf", "</manifest>", "<item id=""extra"" href=""" & href & """ media-type=""text/css""/></manifest>"))

        If missing Is Nothing Then
            Assert.Equal({"EPUBの構造検証に合格しました。"}, report.Messages)
        Else
            Assert.Equal({"manifestに記載されたファイルがアーカイブにありません: " & missing}, report.Messages)
        End If
        Assert.Equal(missing Is Nothing, report.IsValid)
    End Sub
End Class
