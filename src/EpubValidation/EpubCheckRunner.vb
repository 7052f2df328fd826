Imports System.IO
Imports System.Text
Imports System.Threading.Tasks
Imports App.Strings

Namespace EpubValidation
''' <summary>
''' Only shared members; Private Sub New blocks instances. The jar and Java lookups use the same
''' order: explicit input, then the saved settings file, then a search. Only a hit from the search
''' is written to the settings folder, so later lookups stop at the saved-path step.
''' </summary>
Friend NotInheritable Class EpubCheckRunner
    Private Sub New()
    End Sub

    ' =============================================================
    ' EPUBCheck JAR location
    ' =============================================================

    Public Shared Function FindValidatorJar(Optional jarInput As String = "") As String
        ' Explicit input wins only when it names an existing file whose name matches GetString445;
        ' any other input falls through to the next step rather than failing.
        Dim normalized As String = NormalizeJarPath(jarInput)
        If normalized <> StringTable.GetString444() Then Return normalized

        ' ReadSavedJarPath can return unvalidated text, so it is normalized again here; a saved
        ' path whose file no longer exists falls through to the search.
        Dim savedJar As String = NormalizeJarPath(ReadSavedJarPath())
        If savedJar <> StringTable.GetString444() Then Return savedJar


        ' Search order is the application folder, then a GetString446 subfolder, then
        ' GetString447\GetString446, then a GetString448 folder under LocalApplicationData,
        ' Program Files and Program Files (x86); the first existing match wins.
        Dim candidates As New List(Of String)()
        Dim baseDir As String = AppContext.BaseDirectory
        candidates.Add(Path.Combine(baseDir, StringTable.GetString445()))
        candidates.Add(Path.Combine(baseDir, StringTable.GetString446(), StringTable.GetString445()))
        candidates.Add(Path.Combine(baseDir, StringTable.GetString447(), StringTable.GetString446(), StringTable.GetString445()))

        Dim localAppData As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        Dim programFiles As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        Dim programFilesX86 As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86)
        candidates.Add(Path.Combine(localAppData, StringTable.GetString448(), StringTable.GetString445()))
        candidates.Add(Path.Combine(programFiles, StringTable.GetString448(), StringTable.GetString445()))
        candidates.Add(Path.Combine(programFilesX86, StringTable.GetString448(), StringTable.GetString445()))

        ' Saving the hit means the next call returns it from the settings file without walking
        ' this list.
        For Each candidate As String In candidates
            Dim found As String = NormalizeJarPath(candidate)
            If found <> StringTable.GetString444() Then
                SaveJarPath(found)
                Return found
            End If
        Next

        ' GetString444 is the shared not-found sentinel; every caller compares against it instead
        ' of checking for Nothing.
        Return StringTable.GetString444()
    End Function

    ''' <summary>
    ''' Input is normalized before saving, so only an existing file with the expected name is
    ''' persisted; other input returns without touching the settings file.
    ''' </summary>
    Public Shared Sub SaveJarPath(jarInput As String)
        Dim normalized As String = NormalizeJarPath(jarInput)
        If normalized = StringTable.GetString444() Then Return

        Try
            Dim settingsFolder As String = GetSettingsFolder()
            Directory.CreateDirectory(settingsFolder)
            ' Overwrites any previous saved jar path; a write failure is ignored and leaves the
            ' old file as it was.
            File.WriteAllText(Path.Combine(settingsFolder, StringTable.GetString449()), normalized, Encoding.UTF8)
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Deletes only the primary settings file; the second location read by ReadSavedJarPath is left
    ''' alone, so a valid path there is copied back on the next lookup.
    ''' </summary>
    Public Shared Sub ClearJarPath()
        Try
            Dim settingsFile As String = Path.Combine(GetSettingsFolder(), StringTable.GetString449())
            If File.Exists(settingsFile) Then
                File.Delete(settingsFile)
            End If
        Catch

        End Try
    End Sub

    ' =============================================================
    ' Running EPUBCheck
    ' =============================================================

    Public Shared Async Function ValidateEpubAsync(jarInput As String, epubInput As String) As Task(Of ValidationResult)

        ' The jar must resolve from jarInput itself; unlike FindValidatorJar, no saved path or
        ' search is tried, and failure throws FileNotFoundException.
        Dim jarPath As String = NormalizeJarPath(jarInput)
        If jarPath = StringTable.GetString444() Then
            Throw New FileNotFoundException(StringTable.GetString900())
        End If

        ' The raw input is checked before GetFullPath, so blank input throws FileNotFoundException
        ' rather than an argument error.
        If String.IsNullOrWhiteSpace(epubInput) OrElse Not File.Exists(epubInput) Then
            Throw New FileNotFoundException(StringTable.GetString901(), epubInput)
        End If

        Dim epubPath As String = Path.GetFullPath(epubInput)
        ' Passing the sentinel skips the explicit-input step, so Java comes from the saved path or
        ' the environment and folder search.
        Dim javaPath As String = FindJavaExecutable(StringTable.GetString444())

        If javaPath = StringTable.GetString444() Then
            Throw New InvalidOperationException(StringTable.GetString902())
        End If


        Dim tempRoot As String = Path.GetTempPath()
        Dim appFolder As String = StringTable.GetAppFolderName()
        Dim checkFolder As String = StringTable.GetString903()
        Dim runId As Guid = Guid.NewGuid()

        ' Each run gets its own folder under the temp path, keyed by a new Guid, so checks running
        ' at the same time do not share files.
        Dim workDir As String = Path.Combine(tempRoot, appFolder, checkFolder, runId.ToString(StringTable.GetGuidFormat()))

        ' The validator works on a copy with a fixed name inside workDir, so the user's file is
        ' only read, once, by File.Copy.
        Dim epubCopy As String = Path.Combine(workDir, StringTable.GetString904())

        Try
            Directory.CreateDirectory(workDir)
            File.Copy(epubPath, epubCopy, True)
            Dim startInfo As New ProcessStartInfo()
            startInfo.FileName = javaPath
            ' UseShellExecute must be False for stream redirection.
            startInfo.UseShellExecute = False
            startInfo.CreateNoWindow = True
            startInfo.RedirectStandardOutput = True
            startInfo.RedirectStandardError = True
            startInfo.StandardOutputEncoding = Encoding.UTF8
            startInfo.StandardErrorEncoding = Encoding.UTF8
            startInfo.WorkingDirectory = workDir
            ' Each argument is quoted, so paths with spaces stay one argument; three fixed
            ' arguments come first, then the jar path, with the EPUB copy last.
            startInfo.Arguments = """" & String.Join(""" """, StringTable.GetString905(), StringTable.GetString906(), StringTable.GetString907(), jarPath, epubCopy) & """"

            Using validatorProcess As New Process()
                validatorProcess.StartInfo = startInfo

                If Not validatorProcess.Start() Then
                    Throw New InvalidOperationException(StringTable.GetString908())
                End If

                ' Both streams are drained before waiting for exit; waiting first could block for
                ' good once the child fills a pipe buffer.
                Dim stdoutTask As Task(Of String) = validatorProcess.StandardOutput.ReadToEndAsync()
                Dim stderrTask As Task(Of String) = validatorProcess.StandardError.ReadToEndAsync()

                Await Task.Run(Sub() validatorProcess.WaitForExit())

                Dim stdoutText As String = Await stdoutTask
                Dim stderrText As String = Await stderrTask

                ' Counts run on the combined text, so matching lines from either stream are
                ' included.
                Dim output As String = CombineOutput(stdoutText, stderrText)
                Dim errorCount As Integer = CountMatches(output, StringTable.GetString909())
                Dim warningCount As Integer = CountMatches(output, StringTable.GetString910())

                ' ExitCode is read here, inside the Using, because the Process is disposed when
                ' the block exits.
                Return New ValidationResult() With {
                    .JarPath = jarPath,
                    .JavaPath = javaPath,
                    .EpubPath = epubPath,
                    .ExitCode = validatorProcess.ExitCode,
                    .ErrorCount = errorCount,
                    .WarningCount = warningCount,
                    .Output = output
                }
            End Using

        Finally
            ' Runs after the result is built and the process is disposed, both on success and on
            ' any thrown error; a failed delete, for example of a still-locked file, is ignored,
            ' so it cannot replace the result or the original exception.
            Try
                If Directory.Exists(workDir) Then
                    Directory.Delete(workDir, True)
                End If
            Catch

            End Try
        End Try

    End Function

    ''' <summary>
    ''' stderr comes first, then a blank line, then stdout. For example, stderr "A" and stdout "B"
    ''' give A, an empty line, B. If both are blank, the GetString450 line is used, so the result is
    ''' never empty.
    ''' </summary>
    Private Shared Function CombineOutput(stdoutText As String, stderrText As String) As String
        Dim builder As New StringBuilder()

        If Not String.IsNullOrWhiteSpace(stderrText) Then
            builder.AppendLine(stderrText.TrimEnd())
        End If

        If Not String.IsNullOrWhiteSpace(stdoutText) Then
            If builder.Length > 0 Then
                builder.AppendLine()
            End If

            builder.AppendLine(stdoutText.TrimEnd())
        End If

        If builder.Length = 0 Then
            builder.AppendLine(StringTable.GetString450())
        End If

        ' TrimEnd drops the newline added by the last AppendLine.
        Return builder.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' The pattern is a regular expression and each non-overlapping match counts once, so a line
    ''' that matches twice adds two.
    ''' </summary>
    Private Shared Function CountMatches(text As String, pattern As String) As Integer
        If String.IsNullOrEmpty(text) Then Return 0
        Return System.Text.RegularExpressions.Regex.Matches(text, pattern).Count
    End Function

    ' =============================================================
    ' EPUBCheck Java path
    ' =============================================================

    Public Shared Function FindJavaExecutable(Optional javaInput As String = "") As String
        ' Same precedence as FindValidatorJar: explicit input, then the saved path, then searches
        ' whose first hit is saved.
        Dim normalized As String = NormalizeJavaPath(javaInput)
        If normalized <> StringTable.GetString444() Then Return normalized

        Dim savedJava As String = NormalizeJavaPath(ReadSavedJavaPath())
        If savedJava <> StringTable.GetString444() Then Return savedJava

        ' The executable is looked for two levels in: the folder named by this variable, then a
        ' GetString452 subfolder, then the GetString453 file.
        Dim javaHome As String = Environment.GetEnvironmentVariable(StringTable.GetString451())
        If Not String.IsNullOrWhiteSpace(javaHome) Then
            Dim homeJava As String = NormalizeJavaPath(Path.Combine(javaHome, StringTable.GetString452(), StringTable.GetString453()))
            If homeJava <> StringTable.GetString444() Then
                SaveJavaPath(homeJava)
                Return homeJava
            End If
        End If

        Dim pathVariable As String = Environment.GetEnvironmentVariable(StringTable.GetString454())
        If Not String.IsNullOrWhiteSpace(pathVariable) Then
            ' Blank entries are skipped, and each entry has spaces and surrounding double quotes
            ' removed before the executable name is appended; the first entry holding it wins.
            Dim pathEntries As String() = pathVariable.Split({Path.PathSeparator}, StringSplitOptions.None)
            For Each pathEntry As String In pathEntries
                If String.IsNullOrWhiteSpace(pathEntry) Then Continue For
                Dim entryJava As String = NormalizeJavaPath(Path.Combine(pathEntry.Trim().Trim(""""c), StringTable.GetString453()))
                If entryJava <> StringTable.GetString444() Then
                    SaveJavaPath(entryJava)
                    Return entryJava
                End If
            Next
        End If


        Dim programFiles As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        ' Each vendor folder is scanned one level deep; the first runtime folder with the
        ' executable in its GetString452 subfolder wins, in the order the file system lists them.
        Dim vendorFolders As String() = {
            Path.Combine(programFiles, StringTable.GetString455()),
            Path.Combine(programFiles, StringTable.GetString456()),
            Path.Combine(programFiles, StringTable.GetString457())
        }

        For Each vendorFolder As String In vendorFolders
            If Not Directory.Exists(vendorFolder) Then
                Continue For
            End If

            ' An enumeration failure, such as access denied, abandons that vendor folder and moves
            ' on to the next.
            Try
                For Each runtimeFolder As String In Directory.EnumerateDirectories(vendorFolder)
                    Dim runtimeJava As String = NormalizeJavaPath(Path.Combine(runtimeFolder, StringTable.GetString452(), StringTable.GetString453()))
                    If runtimeJava <> StringTable.GetString444() Then
                        SaveJavaPath(runtimeJava)
                        Return runtimeJava
                    End If
                Next
            Catch

            End Try
        Next

        Return StringTable.GetString444()
    End Function

    ''' <summary>
    ''' Same as SaveJarPath, but writes the GetString458 file.
    ''' </summary>
    Public Shared Sub SaveJavaPath(javaInput As String)
        Dim normalized As String = NormalizeJavaPath(javaInput)
        If normalized = StringTable.GetString444() Then Return

        Try
            Dim settingsFolder As String = GetSettingsFolder()
            Directory.CreateDirectory(settingsFolder)
            File.WriteAllText(Path.Combine(settingsFolder, StringTable.GetString458()), normalized, Encoding.UTF8)
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Same as ClearJarPath for the Java settings file; the second location is likewise left in
    ''' place.
    ''' </summary>
    Public Shared Sub ClearJavaPath()
        Try
            Dim settingsFile As String = Path.Combine(GetSettingsFolder(), StringTable.GetString458())
            If File.Exists(settingsFile) Then
                File.Delete(settingsFile)
            End If
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' The primary file's text is returned trimmed but unvalidated, and callers normalize it; the
    ''' second location is validated first and copied into the primary file only when valid.
    ''' </summary>
    Private Shared Function ReadSavedJavaPath() As String
        Try
            Dim settingsFile As String = Path.Combine(GetSettingsFolder(), StringTable.GetString458())
            If File.Exists(settingsFile) Then
                Return File.ReadAllText(settingsFile, Encoding.UTF8).Trim()
            End If

            Dim legacyFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), StringTable.GetString459(), StringTable.GetString458())
            If File.Exists(legacyFile) Then
                Dim legacyPath As String = File.ReadAllText(legacyFile, Encoding.UTF8).Trim()
                If NormalizeJavaPath(legacyPath) <> StringTable.GetString444() Then
                    SaveJavaPath(legacyPath)
                    Return legacyPath
                End If
            End If
        Catch

        End Try

        Return StringTable.GetString444()
    End Function

    ''' <summary>
    ''' Returns a full path only for an existing file whose name equals GetString445, ignoring case;
    ''' blank input, a GetFullPath exception or any other name gives the sentinel.
    ''' </summary>
    Private Shared Function NormalizeJarPath(candidate As String) As String
        If String.IsNullOrWhiteSpace(candidate) Then Return StringTable.GetString444()

        Try
            ' Whitespace and surrounding double quotes are stripped first, so a pasted quoted path
            ' works; relative paths resolve against the current directory.
            Dim fullPath As String = Path.GetFullPath(candidate.Trim().Trim(""""c))
            If File.Exists(fullPath) AndAlso String.Equals(Path.GetFileName(fullPath), StringTable.GetString445(), StringComparison.OrdinalIgnoreCase) Then
                Return fullPath
            End If
        Catch

        End Try

        Return StringTable.GetString444()
    End Function

    ''' <summary>
    ''' Like NormalizeJarPath, except only the extension is checked, so any existing file with the
    ''' GetString460 extension is accepted.
    ''' </summary>
    Private Shared Function NormalizeJavaPath(candidate As String) As String
        If String.IsNullOrWhiteSpace(candidate) Then Return StringTable.GetString444()

        Try
            Dim fullPath As String = Path.GetFullPath(candidate.Trim().Trim(""""c))
            If File.Exists(fullPath) AndAlso String.Equals(Path.GetExtension(fullPath), StringTable.GetString460(), StringComparison.OrdinalIgnoreCase) Then
                Return fullPath
            End If
        Catch

        End Try

        Return StringTable.GetString444()
    End Function

    ''' <summary>
    ''' Same two-location read as ReadSavedJavaPath, using the jar settings file GetString449.
    ''' </summary>
    Private Shared Function ReadSavedJarPath() As String

        Try
            Dim settingsFile As String = Path.Combine(GetSettingsFolder(), StringTable.GetString449())
            If File.Exists(settingsFile) Then
                Return File.ReadAllText(settingsFile, Encoding.UTF8).Trim()
            End If

            Dim legacyFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), StringTable.GetString459(), StringTable.GetString449())
            If File.Exists(legacyFile) Then
                Dim legacyPath As String = File.ReadAllText(legacyFile, Encoding.UTF8).Trim()
                If NormalizeJarPath(legacyPath) <> StringTable.GetString444() Then
                    SaveJarPath(legacyPath)
                    Return legacyPath
                End If
            End If
        Catch

        End Try

        Return StringTable.GetString444()
    End Function

    ''' <summary>
    ''' Both settings files live in one folder under LocalApplicationData, named by
    ''' GetAppFolderName, the same name used for the temp work folder.
    ''' </summary>
    Private Shared Function GetSettingsFolder() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), StringTable.GetAppFolderName())
    End Function

End Class
End Namespace
