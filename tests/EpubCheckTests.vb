' Exercises EpubCheckRunner: running EPUBCheck on a converted book, and finding, saving and
' clearing the Java and jar paths. Every test runs inside Isolated, which removes the saved path
' files and JAVA_HOME first and afterwards restores them, PATH and the settings folder. Lookups
' therefore see only what the test sets up, and a developer's own saved paths survive. The lookup
' tests show the order: explicit argument, then saved file, then a search of PATH, where a Java
' found on PATH is saved as a side effect.
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports EpubValidation
Imports WordToVerticalEpub

''' <summary>
''' The EPUBCheck job (real jar, real Java through stubs/java.exe) and the jar and Java lookups that
''' Settings saves and clears. Each test puts the saved path files, PATH and JAVA_HOME back.
''' </summary>
Public Class EpubCheckTests
    ''' <summary>
    ''' The EPUBCheck jar at the location a system package installs it. The check test copies it and
    ''' so needs it present.
    ''' </summary>
    Private Const DebianJar As String = "/usr/share/java/epubcheck.jar"

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub ChecksConvertedEpubWithRealEpubCheck(broken As Boolean)
        Isolated(
            Sub(folder)
                ' Walks up from the test output folder to the first ancestor that contains
                ' stubs/java.exe.
                Dim root = New DirectoryInfo(AppContext.BaseDirectory)
                Do Until File.Exists(Path.Combine(root.FullName, "stubs", "java.exe"))
                    root = root.Parent
                Loop
                Dim stubs = Path.Combine(root.FullName, "stubs")
                ' Putting the stubs folder first on PATH makes the runner's search find this
                ' java.exe before any other.
                Environment.SetEnvironmentVariable("PATH", stubs & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
                Dim docx = Path.Combine(folder, "sample.docx")
                DocxFactory.Write(docx, DocxFactory.SampleBody())
                Dim options As New ConversionOptions() With {.DocxPath = docx, .OutputPath = Path.Combine(folder, "sample.epub"), .Title = "吾輩の本", .Author = "夏目テスト"}
                EpubConverter.ConvertDocxToEpub(options, Nothing)
                ' Removing a chapter that the manifest still lists makes EPUBCheck report a
                ' missing resource, RSC-001.
                If broken Then
                    Using archive = ZipFile.Open(options.OutputPath, ZipArchiveMode.Update)
                        archive.GetEntry("OEBPS/chapter002.xhtml").Delete()
                    End Using
                End If
                ' A space in the jar's folder must not split the argument.
                Dim jar = Path.Combine(Directory.CreateDirectory(Path.Combine(folder, "epub check")).FullName, "epubcheck.jar")
                File.Copy(DebianJar, jar)
                ' The runner creates work folders under the temp folder. The folders that already
                ' exist are recorded, so the test can require that the run leaves none of its own
                ' behind.
                Dim workRoot = Path.Combine(Path.GetTempPath(), "KantanTategakiConverter", "epubcheck")
                Dim workBefore = If(Directory.Exists(workRoot), Directory.GetDirectories(workRoot), New String() {})

                Dim result = EpubCheckRunner.ValidateEpubAsync(jar, options.OutputPath).Result

                ' The Java used must be the stub reached through PATH.
                Assert.Equal(Path.Combine(stubs, "java.exe"), result.JavaPath)
                ' EPUBCheck's own totals line: "Messages: F fatals / E errors / W warnings / I infos".
                Dim totals = Regex.Match(result.Output, "(\d+) fatals? / (\d+) errors? / (\d+) warnings?")
                Assert.True(totals.Success, result.Output)
                ' The runner's error count is fatals plus errors from the totals line, and its
                ' warning count is the warnings figure.
                Assert.Equal(CInt(totals.Groups(1).Value) + CInt(totals.Groups(2).Value), result.ErrorCount)
                Assert.Equal(CInt(totals.Groups(3).Value), result.WarningCount)
                If broken Then
                    Assert.Contains("ERROR(RSC-001)", result.Output)
                Else
                    ' Mono's ZipArchive deflates the mimetype entry (PKG-007); nothing else may be reported.
                    Assert.Equal(Regex.Matches(result.Output, "ERROR\(PKG-007\)").Count, result.ErrorCount)
                End If
                ' The exit code follows the error count: 1 when anything is reported as an error
                ' or fatal, otherwise 0.
                Assert.Equal(If(result.ErrorCount > 0, 1, 0), result.ExitCode)
                ' Every work folder the run created must have been deleted by the time the task
                ' completes.
                Assert.Empty(Directory.GetDirectories(workRoot).Except(workBefore))
            End Sub)
    End Sub

    <Fact>
    Public Sub LooksUpExplicitThenSavedThenSearchAndSavesOrClears()
        Isolated(
            Sub(folder)
                Dim javaFile = Path.Combine(SettingsFolder(), "java_path.txt")
                ' Three empty java.exe files in separate folders, so each lookup source returns a
                ' distinct path.
                Dim explicitJava = MakeFile(folder, "explicit", "java.exe"), savedJava = MakeFile(folder, "saved", "java.exe"), foundJava = MakeFile(folder, "search", "java.exe")
                Environment.SetEnvironmentVariable("PATH", Path.GetDirectoryName(foundJava) & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
                ' With nothing saved and no explicit path, the lookup searches PATH and writes
                ' what it finds to java_path.txt.
                Assert.Equal(foundJava, EpubCheckRunner.FindJavaExecutable())
                Assert.Equal(foundJava, File.ReadAllText(javaFile).Trim())
                EpubCheckRunner.SaveJavaPath(savedJava)
                ' A saved path outranks the PATH search, and an explicit argument outranks both.
                Assert.Equal(savedJava, EpubCheckRunner.FindJavaExecutable())
                Assert.Equal(explicitJava, EpubCheckRunner.FindJavaExecutable(explicitJava))
                ' Once the saved file no longer exists, the lookup falls back to searching PATH
                ' again.
                File.Delete(savedJava)
                Assert.Equal(foundJava, EpubCheckRunner.FindJavaExecutable())
                EpubCheckRunner.ClearJavaPath()
                ' Clearing deletes the path file itself, not just its contents.
                Assert.False(File.Exists(javaFile))

                Dim jarFile = Path.Combine(SettingsFolder(), "epubcheck_path.txt")
                Dim explicitJar = MakeFile(folder, "explicit", "epubcheck.jar"), savedJar = MakeFile(folder, "saved", "epubcheck.jar")
                ' With no explicit or saved jar, the result is an empty string, not Nothing.
                Assert.Equal("", EpubCheckRunner.FindValidatorJar())
                EpubCheckRunner.SaveJarPath(savedJar)
                Assert.Equal(savedJar, File.ReadAllText(jarFile).Trim())
                Assert.Equal(savedJar, EpubCheckRunner.FindValidatorJar())
                Assert.Equal(explicitJar, EpubCheckRunner.FindValidatorJar(explicitJar))
                EpubCheckRunner.ClearJarPath()
                Assert.False(File.Exists(jarFile))
                ' After clearing, the jar lookup is empty again.
                Assert.Equal("", EpubCheckRunner.FindValidatorJar())
            End Sub)
    End Sub

    ''' <summary>The jar must carry exactly its file name; Java only needs the .exe extension. Case is
    ''' ignored. A refused name falls back to the saved path and is not saved over it.</summary>
    <Theory>
    <InlineData("epubcheck.jar", "java.exe", True)>
    <InlineData("EPUBCheck.JAR", "javaw.EXE", True)>
    <InlineData("epubcheck-4.2.6.jar", "java", False)>
    Public Sub AcceptsOnlyTheJarNameAndTheJavaExtension(jarName As String, javaName As String, accepted As Boolean)
        Isolated(
            Sub(folder)
                ' Valid paths are saved first, so a refused input has a saved value to fall back
                ' to.
                Dim savedJar = MakeFile(folder, "saved", "epubcheck.jar"), savedJava = MakeFile(folder, "saved", "java.exe")
                EpubCheckRunner.SaveJarPath(savedJar)
                EpubCheckRunner.SaveJavaPath(savedJava)
                Dim jar = MakeFile(folder, "input", jarName), java = MakeFile(folder, "input", javaName)
                ' epubcheck-4.2.6.jar fails the exact-name rule and java without an extension
                ' fails the .exe rule, so both lookups return the saved paths. The other two rows
                ' pass regardless of case.
                Assert.Equal(If(accepted, jar, savedJar), EpubCheckRunner.FindValidatorJar(jar))
                Assert.Equal(If(accepted, java, savedJava), EpubCheckRunner.FindJavaExecutable(java))
                ' For refused names these saves must leave the saved files unchanged, which the
                ' lookups below check.
                EpubCheckRunner.SaveJarPath(jar)
                EpubCheckRunner.SaveJavaPath(java)
                Assert.Equal(If(accepted, jar, savedJar), EpubCheckRunner.FindValidatorJar())
                Assert.Equal(If(accepted, java, savedJava), EpubCheckRunner.FindJavaExecutable())
            End Sub)
    End Sub

    Private Shared Function SettingsFolder() As String
        ' The folder where the runner keeps java_path.txt and epubcheck_path.txt.
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "KantanTategakiConverter")
    End Function

    Private Shared Function MakeFile(folder As String, subfolder As String, name As String) As String
        Dim filePath = Path.Combine(Directory.CreateDirectory(Path.Combine(folder, subfolder)).FullName, name)
        File.WriteAllText(filePath, "")
        Return filePath
    End Function

    ''' <summary>Runs the test in a fresh temp folder with no saved jar or Java path and no JAVA_HOME,
    ''' then restores the saved files, PATH and JAVA_HOME and deletes what the test made.</summary>
    Private Shared Sub Isolated(test As Action(Of String))
        ' Recorded so the settings folder is removed afterwards only if the test created it and
        ' left it empty.
        Dim hadFolder = Directory.Exists(SettingsFolder())
        Dim files = {"epubcheck_path.txt", "java_path.txt"}.Select(Function(name) Path.Combine(SettingsFolder(), name)).ToArray()
        ' Holds each file's bytes, or Nothing if the file is absent, in the same order as files,
        ' for the restore.
        Dim kept = files.Select(Function(f) If(File.Exists(f), File.ReadAllBytes(f), Nothing)).ToArray()
        Dim pathVariable = Environment.GetEnvironmentVariable("PATH"), javaHome = Environment.GetEnvironmentVariable("JAVA_HOME")
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Try
            For Each f In files.Where(AddressOf File.Exists)
                File.Delete(f)
            Next
            ' Cleared so the results depend only on what each test sets up.
            Environment.SetEnvironmentVariable("JAVA_HOME", Nothing)
            test(folder)
        Finally
            Environment.SetEnvironmentVariable("PATH", pathVariable)
            Environment.SetEnvironmentVariable("JAVA_HOME", javaHome)
            ' Restores each file as it was: rewritten if it existed before, deleted if the test
            ' created it.
            For i = 0 To files.Length - 1
                If kept(i) IsNot Nothing Then
                    File.WriteAllBytes(files(i), kept(i))
                ElseIf File.Exists(files(i)) Then
                    File.Delete(files(i))
                End If
            Next
            ' Deletes the settings folder only when it did not exist before and is now empty, so
            ' nothing else in it is lost.
            If Not hadFolder AndAlso Directory.Exists(SettingsFolder()) AndAlso Not Directory.EnumerateFileSystemEntries(SettingsFolder()).Any() Then Directory.Delete(SettingsFolder())
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class
