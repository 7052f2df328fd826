' Tests that finding the viewer tries a given path, then a saved path, then a known folder under
' local application data, saving whatever it finds, and that launching opens the EPUB in that
' viewer. Each test instance copies a stub viewer into the known folder and first records the
' saved-path file and whether the known root existed. Dispose restores both and removes the
' temporary folder.
Imports System.IO.Compression
Imports EpubValidation

Public Class ViewerTests
    Implements IDisposable

    Private ReadOnly localData As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
    Private ReadOnly knownRoot As String = Path.Combine(localData, "EpubViewer")
    ''' <summary>
    ''' Read before the constructor copies the stub, so Dispose can tell whether to delete only the
    ''' copied exe or the whole root it created.
    ''' </summary>
    Private ReadOnly knownRootExisted As Boolean = Directory.Exists(knownRoot)
    Private ReadOnly knownViewer As String = Path.Combine(knownRoot, "EpubViewer", "EpubViewer.exe")
    Private ReadOnly savedFile As String = Path.Combine(localData, "KantanTategakiConverter", "viewer_path.txt")
    ''' <summary>
    ''' Captured before ClearSavedPath runs, so Dispose can write back the previous saved path;
    ''' Nothing means there was nothing to restore.
    ''' </summary>
    Private ReadOnly savedBefore As String = If(File.Exists(savedFile), File.ReadAllText(savedFile), Nothing)
    ''' <summary>
    ''' The "a b" leaf puts a space in every test path; Dispose deletes its GUID-named parent.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "a b")).FullName

    Public Sub New()
        InstallLocator.ClearSavedPath()
        PlaceViewer(knownViewer)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Path.GetDirectoryName(folder), True)
        If knownRootExisted Then File.Delete(knownViewer) Else If Directory.Exists(knownRoot) Then Directory.Delete(knownRoot, True)
        InstallLocator.ClearSavedPath()
        If savedBefore IsNot Nothing Then File.WriteAllText(savedFile, savedBefore)
    End Sub

    Private Shared Sub PlaceViewer(target As String)
        Dim root = AppContext.BaseDirectory
        ' Walks up from the test output directory until a folder containing stubs/EpubViewer.exe
        ' is found.
        Do Until File.Exists(Path.Combine(root, "stubs", "EpubViewer.exe"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Directory.CreateDirectory(Path.GetDirectoryName(target))
        File.Copy(Path.Combine(root, "stubs", "EpubViewer.exe"), target, True)
    End Sub

    <Fact>
    Public Sub FindsViewerInKnownFolderSavesItAndOpensTheEpubInIt()
        Dim epub = Path.Combine(folder, "本.epub")
        Using archive = ZipFile.Open(epub, ZipArchiveMode.Create)
            Using writer As New StreamWriter(archive.CreateEntry("OEBPS/content.opf").Open())
                writer.Write("<package><metadata><dc:title id=""t"">吾輩の本</dc:title></metadata></package>")
            End Using
        End Using
        Dim log = Path.Combine(folder, "stub.log")
        Environment.SetEnvironmentVariable("STUB_LOG", log)

        Dim found = InstallLocator.FindInstallPath("")
        InstallLocator.LaunchWithFile(found, epub)

        Assert.Equal(knownViewer, found)
        Assert.Equal(knownViewer, File.ReadAllText(savedFile))
        Dim waited = Diagnostics.Stopwatch.StartNew()
        ' The launch does not wait for the viewer, so this polls up to 5 seconds for the log; the
        ' extra 100 ms gives the stub time to finish writing before the read.
        Do Until File.Exists(log) OrElse waited.ElapsedMilliseconds > 5000
            Threading.Thread.Sleep(50)
        Loop
        Threading.Thread.Sleep(100)
        Assert.Equal("EpubViewer.exe: " & epub & " | 吾輩の本", File.ReadAllText(log).TrimEnd())
    End Sub

    <Fact>
    Public Sub LooksUpGivenThenSavedThenKnownFoldersAndRefusesWrongOrMissingFiles()
        Dim given = Path.Combine(folder, "given", "EpubViewer.exe")
        Dim saved = Path.Combine(folder, "saved", "Other.exe")
        Dim wrongExtension = Path.Combine(folder, "EpubViewer.sh")
        Dim missing = Path.Combine(folder, "missing.exe")
        PlaceViewer(given)
        PlaceViewer(saved)
        PlaceViewer(wrongExtension)
        InstallLocator.SaveInstallPath(saved)

        ' The surrounding quotes and trailing space are stripped, so the given path wins over the
        ' saved one.
        Assert.Equal(given, InstallLocator.FindInstallPath("""" & given & """ "))
        ' A non-.exe or missing given path falls back to the saved path.
        Assert.Equal(saved, InstallLocator.FindInstallPath(wrongExtension))
        Assert.Equal(saved, InstallLocator.FindInstallPath(missing))
        ' Saving a non-.exe path leaves the saved file unchanged.
        InstallLocator.SaveInstallPath(wrongExtension)
        Assert.Equal(saved, File.ReadAllText(savedFile))

        File.Delete(saved)
        ' Once the saved file is gone, the known folder is used and saved in its place.
        Assert.Equal(knownViewer, InstallLocator.FindInstallPath(""))
        Assert.Equal(knownViewer, File.ReadAllText(savedFile))

        File.Delete(knownViewer)
        ' When no candidate exists, the result is an empty string.
        Assert.Equal("", InstallLocator.FindInstallPath(""))

        ' Launching throws FileNotFoundException both for a non-.exe viewer and for a missing
        ' book.
        Assert.Throws(Of FileNotFoundException)(Sub() InstallLocator.LaunchWithFile(wrongExtension, wrongExtension))
        Assert.Throws(Of FileNotFoundException)(Sub() InstallLocator.LaunchWithFile(given, missing))
    End Sub
End Class
