' Converts the full sample manuscript from DocxFactory.SampleBody with default options and checks
' the book as a whole. It checks that the conversion is not blocked, that there are four contents
' entries, that mimetype is the first archive entry and that the package document sets
' right-to-left page progression. The second chapter must contain ruby, tate-chu-yoko and a
' footnote link. Finally removes the temp folder even when an assertion fails.
Imports System.IO.Compression
Imports EpubValidation
Imports WordToVerticalEpub

Public Class ConversionTests
    <Fact>
    Public Sub ConvertsSampleManuscriptIntoVerticalEpub()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Dim docx = Path.Combine(folder, "sample.docx")
        DocxFactory.Write(docx, DocxFactory.SampleBody())
        Dim options As New ConversionOptions() With {.DocxPath = docx, .OutputPath = Path.Combine(folder, "sample.epub"), .Title = "吾輩の本", .Author = "夏目テスト"}

        Try
            Dim result = EpubConverter.ConvertDocxToEpub(options, Nothing)

            Assert.False(result.WasBlockedByFreeLimit)
            ' One entry for each of the four TocLine paragraphs in the sample.
            Assert.Equal(4, result.TocEntryCount)
            Using archive = ZipFile.OpenRead(options.OutputPath)
                Assert.Equal("mimetype", archive.Entries(0).FullName)
                Dim opf = New StreamReader(archive.GetEntry("OEBPS/content.opf").Open()).ReadToEnd()
                Assert.Contains("page-progression-direction=""rtl""", opf)
                Dim chapter = New StreamReader(archive.GetEntry("OEBPS/chapter002.xhtml").Open()).ReadToEnd()
                Assert.Contains("<ruby>", chapter)
                Assert.Contains("class=""tcy""", chapter)
                Assert.Contains("href=""notes.xhtml#footnote-1""", chapter)
            End Using
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class
