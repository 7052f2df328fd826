Imports System.IO
Imports App.Strings

Namespace EpubValidation
''' <summary>
''' Shared-only helper with a private constructor. Every lookup method signals "nothing found" with
''' the value from StringTable.GetString444(), and callers compare against that value instead of
''' testing for Nothing.
''' </summary>
Friend NotInheritable Class InstallLocator
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Tries its sources in a fixed order and stops at the first hit: the caller's value, then the
    ''' saved file, then a list of well-known folders, then uninstall registry entries. Only hits
    ''' from the last two are written back with SaveInstallPath, so a later call is answered from
    ''' the saved file without scanning disk or registry.
    ''' </summary>
    Public Shared Function FindInstallPath(Optional ByVal viewerInput As String = "") As String
        Dim viewerPath As String

        ' An argument that does not name an existing file with the expected extension normalizes
        ' to the not-found value, and the search falls through to the saved location.
        viewerPath = NormalizeViewerPath(viewerInput)
        If viewerPath <> StringTable.GetString444() Then
            Return viewerPath
        End If

        ' ReadSavedViewerPath returns raw text, so it is normalized here as well. A saved file that
        ' points to a program that no longer exists is therefore ignored.
        viewerPath = NormalizeViewerPath(ReadSavedViewerPath())
        If viewerPath <> StringTable.GetString444() Then
            Return viewerPath
        End If

        Dim candidates As New List(Of String)()
        Dim localAppData As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        Dim programFiles As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        Dim programFilesX86 As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86)
        ' AddUnique drops repeats case-insensitively because the folder roots can resolve to the
        ' same path, for example ProgramFiles and ProgramFilesX86 in a 32-bit process. Insertion
        ' order is the search order, so per-user folders are tried before machine-wide ones.
        AddUnique(candidates, Path.Combine(localAppData, StringTable.GetString583(), StringTable.GetString584()))
        AddUnique(candidates, Path.Combine(localAppData, StringTable.GetString583(), StringTable.GetString585()))
        AddUnique(candidates, Path.Combine(localAppData, StringTable.GetString583(), StringTable.t()))
        AddUnique(candidates, Path.Combine(programFiles, StringTable.GetString583(), StringTable.GetString584()))
        AddUnique(candidates, Path.Combine(programFiles, StringTable.GetString583(), StringTable.GetString585()))
        AddUnique(candidates, Path.Combine(programFiles, StringTable.GetString584()))
        AddUnique(candidates, Path.Combine(programFiles, StringTable.GetString585()))
        AddUnique(candidates, Path.Combine(programFilesX86, StringTable.GetString583(), StringTable.GetString584()))
        AddUnique(candidates, Path.Combine(programFilesX86, StringTable.GetString583(), StringTable.GetString585()))
        AddUnique(candidates, Path.Combine(programFilesX86, StringTable.GetString584()))
        AddUnique(candidates, Path.Combine(programFilesX86, StringTable.GetString585()))

        ' Each candidate may start a recursive scan in FindViewerInFolder. The first folder that
        ' yields a match wins, and the remaining folders are never touched.
        For Each candidate As String In candidates
            viewerPath = FindViewerInFolder(candidate)
            If viewerPath <> StringTable.GetString444() Then
                SaveInstallPath(viewerPath)
                Return viewerPath
            End If
        Next

        viewerPath = FindViewerFromRegistry()
        If viewerPath <> StringTable.GetString444() Then
            SaveInstallPath(viewerPath)
            Return viewerPath
        End If

        Return StringTable.GetString444()
    End Function

    ''' <summary>
    ''' Persists a location only if it normalizes to an existing file; any other input is ignored
    ''' without notice. Directory and write failures are swallowed, so callers cannot tell whether
    ''' the save succeeded.
    ''' </summary>
    Public Shared Sub SaveInstallPath(ByVal viewerInput As String)
        Dim normalizedPath As String = NormalizeViewerPath(viewerInput)
        If normalizedPath = StringTable.GetString444() Then
            Return
        End If

        Try
            Dim configurationDirectory As String = BuildConfigurationDirectory()

            ' CreateDirectory does nothing when the folder already exists, so first-time saves and
            ' overwrites take the same path.
            Directory.CreateDirectory(configurationDirectory)
            File.WriteAllText(Path.Combine(configurationDirectory, StringTable.GetString586()), normalizedPath)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Deletes only the file in the current configuration directory. A file that is already gone,
    ''' or an IO error, ends the call silently.
    ''' </summary>
    Public Shared Sub ClearSavedPath()
        Try
            Dim settingsFile As String = Path.Combine(BuildConfigurationDirectory(), StringTable.GetString586())
            If File.Exists(settingsFile) Then
                File.Delete(settingsFile)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' viewerPath is the program to run and epubPath is the file to hand to it. Both are
    ''' checked before starting, so a missing program or missing file surfaces as
    ''' FileNotFoundException rather than as a shell error.
    ''' </summary>
    Public Shared Sub LaunchWithFile(ByVal viewerPath As String, ByVal epubPath As String)
        Dim normalizedViewerPath As String = NormalizeViewerPath(viewerPath)

        If normalizedViewerPath = StringTable.GetString444() Then
            Throw New FileNotFoundException(StringTable.GetString587())
        End If

        If String.IsNullOrWhiteSpace(epubPath) OrElse Not File.Exists(epubPath) Then
            Throw New FileNotFoundException(StringTable.GetString588(), epubPath)
        End If

        ' The file path is made absolute and wrapped by QuoteArgument, so a path containing
        ' spaces stays a single argument. The working directory is set to the program's own
        ' folder.
        Process.Start(New ProcessStartInfo With {
            .FileName = normalizedViewerPath,
            .Arguments = QuoteArgument(Path.GetFullPath(epubPath)),
            .UseShellExecute = True,
            .WorkingDirectory = Path.GetDirectoryName(normalizedViewerPath)
        })
    End Sub

    ''' <summary>
    ''' First looks for either of two fixed file names directly in the folder, which is cheap, and
    ''' only then scans the whole tree. Any enumeration error, such as a denied subfolder, ends the
    ''' scan at that point and yields the not-found value.
    ''' </summary>
    Private Shared Function FindViewerInFolder(ByVal directoryPath As String) As String
        If String.IsNullOrWhiteSpace(directoryPath) OrElse Not Directory.Exists(directoryPath) Then
            Return StringTable.GetString444()
        End If

        For Each candidateFileName As String In New String() {StringTable.GetString589(), StringTable.GetString590()}
            Dim candidatePath As String = Path.Combine(directoryPath, candidateFileName)

            If File.Exists(candidatePath) Then
                Return Path.GetFullPath(candidatePath)
            End If
        Next

        Try
            ' The search pattern only narrows what the file system returns. The name test below
            ' decides the match, ignoring both case and extension.
            For Each filePath As String In Directory.EnumerateFiles(directoryPath, StringTable.GetString591(), SearchOption.AllDirectories)
                Dim fileNameWithoutExtension As String = Path.GetFileNameWithoutExtension(filePath)

                If fileNameWithoutExtension.Equals(StringTable.GetString592(), StringComparison.OrdinalIgnoreCase) OrElse
                   fileNameWithoutExtension.Equals(StringTable.t(), StringComparison.OrdinalIgnoreCase) Then
                    Return Path.GetFullPath(filePath)
                End If
            Next
        Catch
        End Try

        Return StringTable.GetString444()
    End Function

    ''' <summary>
    ''' Searches the current user's hive before the machine hive, and within each hive both
    ''' uninstall key paths. It returns the first entry whose install folder FindViewerInFolder can
    ''' resolve.
    ''' </summary>
    Private Shared Function FindViewerFromRegistry() As String
        Dim registryRoots As Microsoft.Win32.RegistryKey() = {Microsoft.Win32.Registry.CurrentUser, Microsoft.Win32.Registry.LocalMachine}
        Dim uninstallKeys As String() = {StringTable.GetString593(), StringTable.GetString594()}

        For Each hive As Microsoft.Win32.RegistryKey In registryRoots
            For Each uninstallKey As String In uninstallKeys
                ' The Try covers a whole uninstall key. An error on one subkey therefore abandons
                ' that key's remaining subkeys, and the search moves on to the next key path.
                Try
                    Using registryKey As Microsoft.Win32.RegistryKey = hive.OpenSubKey(uninstallKey)
                        If registryKey Is Nothing Then
                            Continue For
                        End If

                        For Each subKeyName As String In registryKey.GetSubKeyNames()
                            Using subKey As Microsoft.Win32.RegistryKey = registryKey.OpenSubKey(subKeyName)
                                If subKey Is Nothing Then
                                    Continue For
                                End If

                                ' Convert.ToString turns a missing registry value into an empty
                                ' string, so entries without a value don't throw here. An empty
                                ' install location makes FindViewerInFolder return the not-found
                                ' value.
                                Dim displayName As String = Convert.ToString(subKey.GetValue(StringTable.GetString595()))

                                If displayName.IndexOf(StringTable.t(), StringComparison.OrdinalIgnoreCase) < 0 Then
                                    Continue For
                                End If

                                Dim viewerPath As String = FindViewerInFolder(Convert.ToString(subKey.GetValue(StringTable.GetString596())))

                                If viewerPath <> StringTable.GetString444() Then
                                    Return viewerPath
                                End If
                            End Using
                        Next
                    End Using
                Catch
                End Try
            Next
        Next

        Return StringTable.GetString444()
    End Function

    ''' <summary>
    ''' Prefers the file in the current configuration directory and returns its text as-is for the
    ''' caller to normalize. A valid file under the older folder name is copied to the current
    ''' location, so later reads take the first branch.
    ''' </summary>
    Private Shared Function ReadSavedViewerPath() As String
        Try
            Dim settingsFile As String = Path.Combine(BuildConfigurationDirectory(), StringTable.GetString586())
            If File.Exists(settingsFile) Then
                Return File.ReadAllText(settingsFile).Trim()
            End If

            Dim legacyFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), StringTable.GetString459(), StringTable.GetString586())
            If File.Exists(legacyFile) Then
                Dim legacyPath As String = File.ReadAllText(legacyFile).Trim()

                If NormalizeViewerPath(legacyPath) <> StringTable.GetString444() Then
                    SaveInstallPath(legacyPath)
                    Return legacyPath
                End If
            End If
        Catch
        End Try

        Return StringTable.GetString444()
    End Function

    ''' <summary>
    ''' This same folder holds LicenseStorage's license file, because GetLicensePath combines
    ''' LocalApplicationData with the same StringTable.H() name.
    ''' </summary>
    Private Shared Function BuildConfigurationDirectory() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), StringTable.H())
    End Function

    ''' <summary>
    ''' Surrounding spaces and double quotes are trimmed and the path is made absolute. The result
    ''' is returned only if that file exists with the expected extension. Invalid path characters
    ''' throw inside GetFullPath, and that case ends in the not-found value.
    ''' </summary>
    Private Shared Function NormalizeViewerPath(ByVal candidate As String) As String
        If String.IsNullOrWhiteSpace(candidate) Then
            Return StringTable.GetString444()
        End If

        Try
            Dim fullPath As String = Path.GetFullPath(candidate.Trim().Trim(ControlChars.Quote))

            If File.Exists(fullPath) AndAlso String.Equals(Path.GetExtension(fullPath), StringTable.GetString460(), StringComparison.OrdinalIgnoreCase) Then
                Return fullPath
            End If
        Catch
        End Try

        Return StringTable.GetString444()
    End Function

    ''' <summary>
    ''' Uses a linear, case-insensitive scan and appends to the end, so the search order built up in
    ''' FindInstallPath is preserved.
    ''' </summary>
    Private Shared Sub AddUnique(ByVal values As List(Of String), ByVal value As String)
        If String.IsNullOrWhiteSpace(value) Then
            Return
        End If

        For Each existingValue As String In values

            If String.Equals(existingValue, value, StringComparison.OrdinalIgnoreCase) Then
                Return
            End If
        Next

        values.Add(value)
    End Sub

    Private Shared Function QuoteArgument(ByVal value As String) As String
        Dim quote As String = StringTable.w()

        Return quote & value & quote
    End Function
End Class
End Namespace
