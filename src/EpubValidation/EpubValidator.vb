Imports App.Strings

Namespace EpubValidation
''' <summary>
''' Checks a packaged e-book archive for structural problems and returns them all in one
''' ValidationReport. It has only shared members and a private constructor, so it is never
''' instantiated.
''' </summary>
Friend NotInheritable Class EpubValidator
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Opens the archive read-only and runs the checks in a fixed order. Each failure goes through
    ''' AddError, and checking continues afterwards, so one report can list many problems. An
    ''' exception not caught by an inner handler skips all remaining checks and becomes a single
    ''' message that starts with GetString508.
    ''' </summary>
    Public Shared Function Validate(ByVal epubPath As String) As ValidationReport
        Dim result As ValidationReport = New ValidationReport With {.IsValid = True}

        Try
            Using archive As IO.Compression.ZipArchive = IO.Compression.ZipFile.OpenRead(epubPath)
                ' Order is checked as well as presence: the GetString277 entry must be the
                ' archive's first entry. Count is tested first so that an empty archive gets a
                ' message instead of throwing on Entries(0).
                If archive.Entries.Count = 0 OrElse archive.Entries(0).FullName <> StringTable.GetString277() Then
                    AddError(result, StringTable.GetString480())
                End If

                ' ReadEntryText returns an empty string for a missing entry, so an absent entry
                ' shows up here as a content mismatch instead of an exception. The comparison is
                ' exact, with no trimming.
                If ReadEntryText(archive, StringTable.GetString277()) <> StringTable.GetString278() Then
                    AddError(result, StringTable.GetString481())
                End If

                ' Presence is checked before well-formedness. CheckWellFormedXml skips missing
                ' entries, so a missing file gives only the RequireEntry message. The GetString280
                ' entry is never parsed as XML; its text is searched further down.
                RequireEntry(archive, StringTable.GetString279(), result)
                RequireEntry(archive, StringTable.GetString288(), result)
                RequireEntry(archive, StringTable.GetString283(), result)
                RequireEntry(archive, StringTable.GetString280(), result)
                CheckWellFormedXml(archive, StringTable.GetString279(), result)
                CheckWellFormedXml(archive, StringTable.GetString288(), result)
                CheckWellFormedXml(archive, StringTable.GetString283(), result)

                Dim packageEntry As IO.Compression.ZipArchiveEntry = archive.GetEntry(StringTable.GetString288())
                If packageEntry IsNot Nothing Then
                    Using packageStream As IO.Stream = packageEntry.Open()
                        ' This load has no handler of its own. If the package document is
                        ' malformed, CheckWellFormedXml has already reported it, and the exception
                        ' raised here reaches the outer catch. That adds a second message and
                        ' skips every later check, including the content scan.
                        Dim packageDocument As System.Xml.Linq.XDocument = System.Xml.Linq.XDocument.Load(packageStream)
                        Dim packageNamespace As System.Xml.Linq.XNamespace = StringTable.GetString482()
                        Dim metadataNamespace As System.Xml.Linq.XNamespace = StringTable.GetString58()
                        Dim spine As System.Xml.Linq.XElement = packageDocument.Root?.Element(packageNamespace + StringTable.GetString483())

                        ' A missing spine or attribute compares as an empty string, so it is
                        ' reported the same way as a wrong value.
                        If (If(spine?.Attribute(StringTable.GetString484())?.Value, String.Empty)) <> StringTable.GetString485() Then
                            AddError(result, StringTable.GetString486())
                        End If

                        ' Only the first matching child of the first matching metadata element is
                        ' read.
                        If (If(packageDocument.Root?.Element(packageNamespace + StringTable.GetString487())?.Element(metadataNamespace + StringTable.GetString488())?.Value, String.Empty)) <> StringTable.GetString489() Then
                            AddError(result, StringTable.GetString490())
                        End If

                        Dim manifest As System.Xml.Linq.XElement = packageDocument.Root?.Element(packageNamespace + StringTable.GetString491())
                        If manifest IsNot Nothing Then
                            ' Each item with a non-blank href is resolved against the GetString494
                            ' base. It must exist as an archive entry under exactly that resolved
                            ' name. Items with blank hrefs are skipped silently.
                            For Each item As System.Xml.Linq.XElement In manifest.Elements(packageNamespace + StringTable.GetString492())
                                Dim href As String = If(item.Attribute(StringTable.GetString493())?.Value, String.Empty)
                                If Not String.IsNullOrWhiteSpace(href) Then
                                    Dim targetPath As String = ResolvePath(StringTable.GetString494(), href)
                                    If archive.GetEntry(targetPath) Is Nothing Then
                                        AddError(result, StringTable.GetString495() & targetPath)
                                    End If
                                End If
                            Next
                        End If

                        If spine IsNot Nothing Then
                            ' Attributes are matched by local name only, ordinal and
                            ' case-sensitive, so a namespaced attribute with an allowed local name
                            ' passes. Each disallowed attribute on each itemref adds its own
                            ' message, so the same name can repeat.
                            Dim allowedAttributes As HashSet(Of String) = New HashSet(Of String)(StringComparer.Ordinal) From {StringTable.GetString496(), StringTable.GetString116(), StringTable.GetString497(), StringTable.GetString498()}
                            For Each itemRef As System.Xml.Linq.XElement In spine.Elements(packageNamespace + StringTable.GetString499())
                                For Each attribute As System.Xml.Linq.XAttribute In itemRef.Attributes()
                                    If Not allowedAttributes.Contains(attribute.Name.LocalName) Then
                                        AddError(result, StringTable.GetString500() & attribute.Name.LocalName)
                                    End If
                                Next
                            Next
                        End If
                    End Using
                End If

                ' Ordinal, case-sensitive substring test over the whole entry text.
                If Not ReadEntryText(archive, StringTable.GetString280()).Contains(StringTable.GetString501()) Then
                    AddError(result, StringTable.GetString502())
                End If

                ' Entries are selected by a case-insensitive suffix match on the full name. Each
                ' entry has its own handler, so an unreadable or malformed document is reported
                ' with its name and the exception text, and the loop goes on to the next entry.
                For Each contentEntry As IO.Compression.ZipArchiveEntry In archive.Entries.Where(Function(candidate) candidate.FullName.EndsWith(StringTable.GetString741(), StringComparison.OrdinalIgnoreCase))
                    Try
                        Using contentStream As IO.Stream = contentEntry.Open()
                            Dim contentDocument As System.Xml.Linq.XDocument = System.Xml.Linq.XDocument.Load(contentStream)
                            Dim contentNamespace As System.Xml.Linq.XNamespace = StringTable.GetString503()
                            For Each element As System.Xml.Linq.XElement In contentDocument.Descendants(contentNamespace + StringTable.GetString504())
                                CheckNonNegativeInteger(element, StringTable.GetString505(), contentEntry.FullName, result)
                                CheckNonNegativeInteger(element, StringTable.GetString506(), contentEntry.FullName, result)
                            Next
                        End Using
                    Catch ex As System.Exception
                        AddError(result, StringTable.GetString507() & contentEntry.FullName & StringTable.GetString235() & ex.Message)
                    End Try
                Next
            End Using
        Catch ex As System.Exception
            AddError(result, StringTable.GetString508() & ex.Message)
        End Try

        ' The success message is added only when no check failed.
        If result.IsValid Then
            result.Messages.Add(StringTable.GetString509())
        End If

        Return result
    End Function

    ''' <summary>
    ''' An absent attribute passes. Otherwise the value must parse as Integer and be zero or more.
    ''' For example, "3" and "0" pass, while "-1", "1.5", an empty value and values beyond Integer's
    ''' range are reported.
    ''' </summary>
    Private Shared Sub CheckNonNegativeInteger(ByVal element As System.Xml.Linq.XElement, ByVal attributeName As String, ByVal entryName As String, ByVal report As ValidationReport)
        Dim attribute As System.Xml.Linq.XAttribute = element.Attribute(attributeName)
        If attribute Is Nothing Then Exit Sub

        Dim value As Integer
        If Not Integer.TryParse(attribute.Value, value) OrElse value < 0 Then
            AddError(report, StringTable.GetString510() & attributeName & StringTable.GetString511() & entryName)
        End If
    End Sub

    Private Shared Sub RequireEntry(ByVal archive As IO.Compression.ZipArchive, ByVal entryName As String, ByVal report As ValidationReport)
        If archive.GetEntry(entryName) Is Nothing Then
            AddError(report, StringTable.GetString512() & entryName)
        End If
    End Sub

    ''' <summary>
    ''' The parsed document is thrown away; only whether it loads matters. Missing entries are
    ''' skipped because RequireEntry reports them.
    ''' </summary>
    Private Shared Sub CheckWellFormedXml(ByVal archive As IO.Compression.ZipArchive, ByVal entryName As String, ByVal report As ValidationReport)
        Dim entry As IO.Compression.ZipArchiveEntry = archive.GetEntry(entryName)
        If entry Is Nothing Then Exit Sub

        Try
            Using stream As IO.Stream = entry.Open()
                System.Xml.Linq.XDocument.Load(stream)
            End Using
        Catch ex As System.Exception
            AddError(report, StringTable.GetString513() & entryName & StringTable.GetString235() & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string for a missing entry, so callers need no null check. The reader
    ''' assumes UTF-8 but detects a byte-order mark and keeps it out of the returned text.
    ''' </summary>
    Private Shared Function ReadEntryText(ByVal archive As IO.Compression.ZipArchive, ByVal entryName As String) As String
        Dim entry As IO.Compression.ZipArchiveEntry = archive.GetEntry(entryName)
        If entry Is Nothing Then
            Return String.Empty
        End If

        Using stream As IO.Stream = entry.Open()
            Using reader As IO.StreamReader = New IO.StreamReader(stream, System.Text.Encoding.UTF8, True)
                Return reader.ReadToEnd()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Walks the target's segments over a copy of the base's segments. The current-directory
    ''' segment is skipped. A GetString146 segment drops the last kept segment, or does nothing once
    ''' none are left, so the path cannot climb above the archive root. Any other segment is
    ''' appended, and empty segments vanish in both Split calls. For example, base "a/b" with target
    ''' segments x, GetString146, y gives a,b,x, then a,b, then a,b,y, joined with GetString145.
    ''' </summary>
    Private Shared Function ResolvePath(ByVal baseDirectory As String, ByVal targetPath As String) As String
        Dim parts As List(Of String) = New List(Of String)(baseDirectory.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries))
        Dim segments As String() = targetPath.Replace(StringTable.GetString144(), StringTable.GetString145()).Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)

        For Each segment As String In segments
            If segment = StringTable.CurrentDirectorySegment() Then
                Continue For
            End If

            If segment = StringTable.GetString146() Then
                If parts.Count > 0 Then
                    parts.RemoveAt(parts.Count - 1)
                End If
            Else
                parts.Add(segment)
            End If
        Next

        Return String.Join(StringTable.GetString145(), parts)
    End Function

    ''' <summary>
    ''' The only place IsValid becomes False, so a problem affects the result only if it is reported
    ''' through here.
    ''' </summary>
    Private Shared Sub AddError(ByVal report As ValidationReport, ByVal message As String)
        report.IsValid = False
        report.Messages.Add(message)
    End Sub
End Class
End Namespace
