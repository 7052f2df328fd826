Imports System.Drawing
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports App.Strings

Namespace EpubValidation

''' <summary>
''' Shared-only inspector that builds one EpubReport for an EPUB path. It reads the ZIP archive once
''' and runs the check steps in a fixed order. The steps share the report's counters and a map of
''' parsed XHTML documents, which later steps read.
''' </summary>
Friend NotInheritable Class EpubInspector

    ''' <summary>
    ''' The private constructor means the class is never instantiated; callers only use the shared
    ''' Validate entry point.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns a report in every case. A missing path, an unreadable archive or a failing step is
    ''' recorded as a report entry rather than thrown.
    ''' </summary>
    Public Shared Function Validate(epubPath As String) As EpubReport
        Dim result As New EpubReport() With {.EpubPath = epubPath}

        ' A blank or nonexistent path gets one error entry and an otherwise empty report, so no
        ' FileInfo or ZIP call ever sees a bad path.
        If String.IsNullOrWhiteSpace(epubPath) OrElse Not File.Exists(epubPath) Then
            result.AddError(StringTable.GetString737())
            Return result
        End If

        result.FileSizeBytes = New FileInfo(epubPath).Length

        ' The separate EpubValidator pass runs on the path before the archive is opened here. When
        ' its IsValid is false, each of its messages is copied into this report as an error entry.
        Dim archiveResult As ValidationReport = EpubValidator.Validate(epubPath)
        If archiveResult.IsValid Then
            result.AddInfo(StringTable.GetString738())
        Else
            For Each message As String In archiveResult.Messages
                result.AddError(message)
            Next
        End If

        Try
            ' A single ZipArchive is shared by every step and disposed at the end of the Using
            ' block. Any exception escaping a step, such as a bad ZIP or a stylesheet read
            ' failure, skips the remaining steps and lands in the catch below.
            Using archive As ZipArchive = ZipFile.OpenRead(epubPath)
                ' Keyed by entry FullName, ignoring case. LoadXhtmlDocuments fills it, and
                ' the OPF, content and link checks then look up the parsed documents without
                ' reloading them.
                Dim xmlDocuments As New Dictionary(Of String, XDocument)(StringComparer.OrdinalIgnoreCase)

                ' The order matters: documents must be parsed before the OPF and content steps
                ' read the map. ValidateStyleStructure must come after ValidateContentStructure
                ' because it tests the RubyCount and TcyCount totals that step sets.
                LoadXhtmlDocuments(archive, xmlDocuments, result)
                ValidateOpfStructure(archive, xmlDocuments, result)
                ValidateContentStructure(archive, xmlDocuments, result)
                ValidateImageStructure(archive, result)
                ValidateStyleStructure(archive, result)
            End Using
        Catch ex As Exception
            result.AddError(StringTable.GetString739() & ex.Message)
        End Try

        ' Tested only after every step has run, so it sees the final error and warning totals,
        ' including entries from the catch above.
        If result.ErrorCount = 0 AndAlso result.WarningCount = 0 Then
            result.AddInfo(StringTable.GetString740())
        End If

        Return result
    End Function

    ''' <summary>
    ''' Parses every entry whose name ends with the GetString741 suffix into the shared map and
    ''' counts them in XhtmlCount. Documents keep their whitespace because the later text and
    ''' character scans read node values.
    ''' </summary>
    Private Shared Sub LoadXhtmlDocuments(
        archive As ZipArchive,
        xmlDocuments As Dictionary(Of String, XDocument),
        result As EpubReport)

        For Each entry As ZipArchiveEntry In archive.Entries
            If Not entry.FullName.EndsWith(StringTable.GetString741(), StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If

            ' Counted before parsing, so a file that fails to load still adds to XhtmlCount but is
            ' missing from the map. Later checks therefore skip it silently.
            result.XhtmlCount += 1

            Try
                Using stream = entry.Open()
                    ' The indexer assigns rather than adds, so if two entries share a name apart
                    ' from case, the later one replaces the earlier in the map, while both are
                    ' counted.
                    xmlDocuments(entry.FullName) = XDocument.Load(stream, LoadOptions.PreserveWhitespace)
                End Using
            Catch ex As Exception
                result.AddError(StringTable.GetString742() & entry.FullName & StringTable.Cn() & ex.Message)
            End Try
        Next

        If result.XhtmlCount = 0 Then
            result.AddError(StringTable.GetString743())
        End If
    End Sub

    ''' <summary>
    ''' Reads the package document at the cO() path and checks its metadata, manifest and spine. It
    ''' then checks the navigation document and TOC page already held in the map. A missing
    ''' package entry ends the step with no report entry.
    ''' </summary>
    Private Shared Sub ValidateOpfStructure(
        archive As ZipArchive,
        xmlDocuments As Dictionary(Of String, XDocument),
        result As EpubReport)

        Dim opfEntry As ZipArchiveEntry = archive.GetEntry(StringTable.cO())
        If opfEntry Is Nothing Then
            Return
        End If

        Try
            Dim opfDoc As XDocument

            Using stream = opfEntry.Open()
                ' Loaded without PreserveWhitespace, unlike the XHTML documents, since only
                ' element and attribute values are read from it.
                opfDoc = XDocument.Load(stream)
            End Using

            Dim opfNs As XNamespace = StringTable.GetString482()
            Dim dcNs As XNamespace = StringTable.aD()

            ' The null-conditional on Root leaves all three elements Nothing for a rootless
            ' document, so each is reported below as missing instead of throwing.
            Dim metadataElement As XElement = opfDoc.Root?.Element(opfNs + StringTable.GetString487())
            Dim manifestElement As XElement = opfDoc.Root?.Element(opfNs + StringTable.GetString491())
            Dim spineElement As XElement = opfDoc.Root?.Element(opfNs + StringTable.GetString483())

            If metadataElement Is Nothing Then
                result.AddError(StringTable.GetString744())
            Else
                ' Appending String.Empty turns a missing element's Nothing into an empty string,
                ' so Trim and the comparisons below never see Nothing.
                Dim titleValue As String = (metadataElement.Element(dcNs + StringTable.aG())?.Value & String.Empty).Trim()
                Dim authorValue As String = (metadataElement.Element(dcNs + StringTable.dF())?.Value & String.Empty).Trim()
                Dim languageValue As String = (metadataElement.Element(dcNs + StringTable.GetString488())?.Value & String.Empty).Trim()

                If titleValue = StringTable.GetString444() Then
                    result.AddError(StringTable.GetString745())
                End If

                If authorValue = StringTable.GetString444() Then
                    result.AddWarning(StringTable.GetString746())
                End If

                ' The language check is case-insensitive. The warning carries the value actually
                ' found, which is empty when the element is absent.
                If Not String.Equals(languageValue, StringTable.GetString489(), StringComparison.OrdinalIgnoreCase) Then
                    result.AddWarning(StringTable.GetString747() & languageValue)
                End If
            End If

            ' Without a manifest the step returns here, so the spine, navigation document and
            ' TOC page checks below are also skipped.
            If manifestElement Is Nothing Then
                result.AddError(StringTable.GetString748())
                Return
            End If

            ' Ids are compared case-sensitively and hrefs ignoring case, so two hrefs differing
            ' only in case count as a duplicate, while such ids do not.
            Dim manifestIds As New HashSet(Of String)(StringComparer.Ordinal)
            Dim manifestHrefs As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim manifestItems As New Dictionary(Of String, XElement)(StringComparer.Ordinal)
            Dim hasNavigationDocument As Boolean = False
            Dim hasVerticalWritingMode As Boolean = False

            ' One pass over the items records ids, hrefs and the two property flags. Items with an
            ' empty id never enter manifestItems, so a spine reference to them is reported as
            ' unknown.
            For Each itemElement As XElement In manifestElement.Elements(opfNs + StringTable.GetString492())
                Dim id As String = itemElement.Attribute(StringTable.BG())?.Value & String.Empty
                Dim href As String = itemElement.Attribute(StringTable.GetString493())?.Value & String.Empty
                Dim properties As String = itemElement.Attribute(StringTable.GetString498())?.Value & String.Empty

                If id = StringTable.GetString444() Then
                    result.AddError(StringTable.GetString749())
                Else
                    ' HashSet.Add returns False for a repeat, so each extra occurrence of an id
                    ' produces its own entry.
                    If Not manifestIds.Add(id) Then
                        result.AddError(StringTable.GetString750() & id)
                    End If

                    ' Keeps the first item for a repeated id, so spine lookups resolve to the
                    ' earliest declaration.
                    If Not manifestItems.ContainsKey(id) Then
                        manifestItems.Add(id, itemElement)
                    End If
                End If

                If href = StringTable.GetString444() Then
                    result.AddError(StringTable.GetString751() & id)
                ElseIf Not manifestHrefs.Add(href) Then
                    result.AddWarning(StringTable.GetString752() & href)
                End If

                ' ContainsToken splits the properties value on spaces only, so a token separated
                ' by a tab or newline is not seen.
                If ContainsToken(properties, StringTable.GetString753()) Then
                    hasNavigationDocument = True
                End If

                If ContainsToken(properties, StringTable.GetString754()) Then
                    hasVerticalWritingMode = True
                End If
            Next

            If Not hasNavigationDocument Then
                result.AddError(StringTable.GetString755())
            End If

            If hasVerticalWritingMode Then
                result.AddInfo(StringTable.GetString756())
            Else
                result.AddInfo(StringTable.GetString757())
            End If

            If spineElement Is Nothing Then
                result.AddError(StringTable.GetString758())
            Else
                Dim spineItemCount As Integer = 0

                ' Counts every itemref, including those with empty or unknown idref values, so
                ' spineItemCount is zero only when the spine has no itemref children at all.
                For Each itemRef As XElement In spineElement.Elements(opfNs + StringTable.GetString499())
                    spineItemCount += 1

                    Dim idRef As String = itemRef.Attribute(StringTable.GetString496())?.Value & String.Empty
                    If idRef = StringTable.GetString444() Then
                        result.AddError(StringTable.GetString759())
                    ElseIf Not manifestItems.ContainsKey(idRef) Then
                        result.AddError(StringTable.GetString760() & idRef)
                    End If
                Next

                If spineItemCount = 0 Then
                    result.AddError(StringTable.GetString761())
                End If
            End If

            Dim navDocument As XDocument = Nothing
            ' Looked up by the cl() path in the map. The lookup ignores case, and a document that
            ' failed to parse counts as absent.
            If xmlDocuments.TryGetValue(StringTable.cl(), navDocument) Then
                Dim tocLinkCount As Integer = CountTocLinks(navDocument)
                result.TocLinkCount = tocLinkCount

                If tocLinkCount = 0 Then
                    result.AddError(StringTable.GetString762())
                Else
                    result.AddInfo(StringTable.GetString763() & tocLinkCount.ToString() &
                                    StringTable.GetString764())
                End If
            Else
                result.AddError(StringTable.GetString765())
            End If

            If xmlDocuments.ContainsKey(StringTable.cM()) Then
                ' CountHrefAnchors counts every link element carrying the GetString493 attribute
                ' in the cM() document, whatever it points to.
                Dim tocPageLinkCount As Integer = CountHrefAnchors(xmlDocuments(StringTable.cM()))
                If tocPageLinkCount = 0 Then
                    result.AddWarning(StringTable.GetString766())
                Else
                    result.AddInfo(StringTable.GetString767() & tocPageLinkCount.ToString() &
                                    StringTable.GetString768())
                End If
            Else
                result.AddInfo(StringTable.GetString769())
            End If
        Catch ex As Exception
            result.AddError(StringTable.GetString770() & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Counts the links inside the first nav element whose eT() attribute, in any namespace, contains
    ''' GetString818 as a case-insensitive substring. It returns 0 when the document has no root or
    ''' no such nav exists.
    ''' </summary>
    Private Shared Function CountTocLinks(navDocument As XDocument) As Integer
        If navDocument.Root Is Nothing Then
            Return 0
        End If

        Dim hasTocNav As Boolean = False
        Dim linkCount As Integer = 0

        ' DescendantsAndSelf walks in document order, so with several matching nav elements only
        ' the earliest is counted, because the loop exits after it.
        For Each navElement As XElement In navDocument.Root.DescendantsAndSelf()
            If Not String.Equals(navElement.Name.LocalName, StringTable.GetString753(), StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If

            Dim isTocNav As Boolean = False
            For Each navAttribute As XAttribute In navElement.Attributes()
                If String.Equals(navAttribute.Name.LocalName, StringTable.eT(), StringComparison.OrdinalIgnoreCase) AndAlso
                   navAttribute.Value.IndexOf(StringTable.GetString818(), StringComparison.OrdinalIgnoreCase) >= 0 Then
                    isTocNav = True
                    Exit For
                End If
            Next

            If Not isTocNav Then
                Continue For
            End If

            hasTocNav = True

            ' Only link elements with the GetString493 attribute count; an empty attribute value
            ' still counts. For example, a matching nav holding three such links and one without
            ' the attribute yields 3.
            For Each linkElement As XElement In navElement.Descendants()
                If String.Equals(linkElement.Name.LocalName, StringTable.GetString781(), StringComparison.OrdinalIgnoreCase) AndAlso
                   linkElement.Attribute(StringTable.GetString493()) IsNot Nothing Then
                    linkCount += 1
                End If
            Next

            Exit For
        Next

        If Not hasTocNav Then
            Return 0
        End If

        Return linkCount
    End Function

    ''' <summary>
    ''' Walks every parsed document once. For each it checks duplicate ids, ruby and tcy markup,
    ''' image references, link kinds and targets, and stray characters, then runs the text-marker
    ''' scan. It adds the summary entries only after all documents are done, so totals cover the
    ''' whole book.
    ''' </summary>
    Private Shared Sub ValidateContentStructure(
        archive As ZipArchive,
        xmlDocuments As Dictionary(Of String, XDocument),
        result As EpubReport)

        ' These two tallies stay local and are summed across documents, while the ruby, tcy, link
        ' and note counters accumulate directly on the report.
        Dim replacementCharacterCount As Integer = 0
        Dim privateUseCharacterCount As Integer = 0

        For Each pair As KeyValuePair(Of String, XDocument) In xmlDocuments
            Dim fullName As String = pair.Key
            Dim xmlDoc As XDocument = pair.Value

            If xmlDoc.Root Is Nothing Then
                Continue For
            End If

            ' Created per document, so the same id used in two different files is not reported;
            ' only a repeat within one file is.
            Dim elementIds As New HashSet(Of String)(StringComparer.Ordinal)

            For Each element As XElement In xmlDoc.Root.DescendantsAndSelf()
                Dim idAttribute As XAttribute = element.Attribute(StringTable.BG())
                ' Blank ids are ignored. Each repeat after the first adds its own entry, so an id
                ' used three times yields two entries.
                If idAttribute IsNot Nothing AndAlso
                   Not String.IsNullOrWhiteSpace(idAttribute.Value) AndAlso
                   Not elementIds.Add(idAttribute.Value) Then
                    result.AddError(StringTable.GetString771() & fullName & StringTable.GetString772() & idAttribute.Value)
                End If

                If String.Equals(element.Name.LocalName, StringTable.hG(), StringComparison.OrdinalIgnoreCase) Then
                    result.RubyCount += 1

                    Dim hasRt As Boolean = False

                    ' Only direct children named fP() are considered. A fP() element nested deeper
                    ' inside the ruby element leaves hasRt False and triggers the missing-child
                    ' warning.
                    For Each childElement As XElement In element.Elements()
                        If String.Equals(childElement.Name.LocalName, StringTable.fP(), StringComparison.OrdinalIgnoreCase) Then
                            hasRt = True
                            If String.IsNullOrWhiteSpace(childElement.Value) Then
                                result.AddWarning(StringTable.GetString773() & fullName)
                            End If
                        End If
                    Next

                    If Not hasRt Then
                        result.AddWarning(StringTable.GetString774() & fullName)
                    End If
                End If

                Dim classAttribute As XAttribute = element.Attribute(StringTable.GetString775())
                ' HasToken splits on spaces and compares ignoring case. The attribute is matched
                ' by its plain name with no namespace.
                If classAttribute IsNot Nothing AndAlso
                   HasToken(classAttribute.Value, StringTable.G()) Then
                    result.TcyCount += 1
                End If

                If String.Equals(element.Name.LocalName, StringTable.GetString504(), StringComparison.OrdinalIgnoreCase) Then
                    Dim srcValue As String = element.Attribute(StringTable.GetString776())?.Value & String.Empty
                    ' A missing alt is treated the same as an empty or whitespace-only one, so
                    ' both produce the warning below.
                    Dim altValue As String = element.Attribute(StringTable.GetString777())?.Value
                    If altValue Is Nothing Then
                        altValue = String.Empty
                    End If

                    If srcValue = StringTable.GetString444() Then
                        result.AddError(StringTable.GetString778() & fullName)
                    Else
                        ' The src value is resolved against the referencing document's folder.
                        ' External URLs are skipped inside ValidateImageReference, so only
                        ' in-archive targets are checked.
                        ValidateImageReference(archive, fullName, srcValue, result, StringTable.GetString779())
                    End If

                    If String.IsNullOrWhiteSpace(altValue) Then
                        result.AddWarning(StringTable.GetString780() & fullName & StringTable.Cn() & srcValue)
                    End If
                End If

                If String.Equals(element.Name.LocalName, StringTable.GetString781(), StringComparison.OrdinalIgnoreCase) Then
                    Dim hrefValue As String = element.Attribute(StringTable.GetString493())?.Value & String.Empty
                    Dim typeValue As String = String.Empty

                    ' The type attribute is matched by local name eT() and the exact namespace
                    ' GetString782. An attribute with the same local name in another namespace is
                    ' ignored.
                    For Each attribute As XAttribute In element.Attributes()
                        If attribute.Name.LocalName.Equals(StringTable.eT(), StringComparison.OrdinalIgnoreCase) AndAlso
                           attribute.Name.NamespaceName = StringTable.GetString782() Then
                            typeValue = attribute.Value
                            Exit For
                        End If
                    Next

                    ' Splits on spaces and tabs, unlike ContainsToken and HasToken, which split on
                    ' spaces only.
                    Dim typeTokens As String() = typeValue.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)

                    If typeTokens.Any(Function(token) token.Equals(StringTable.GetString980(), StringComparison.OrdinalIgnoreCase)) Then
                        result.NoteReferenceCount += 1
                    End If

                    ' Links whose href is empty or absent are counted neither as internal nor as
                    ' external.
                    If hrefValue <> StringTable.GetString444() Then
                        If IsExternalReference(hrefValue) Then
                            result.ExternalLinkCount += 1
                        Else
                            result.InternalLinkCount += 1
                            ValidateInternalLink(archive, xmlDocuments, fullName, hrefValue, result)
                        End If
                    End If
                End If
            Next

            ' Root.Value concatenates every descendant text node, so the scan below covers all
            ' text in the document, including text inside ruby and link elements.
            For Each ch As Char In xmlDoc.Root.Value
                ' U+FFFD is the Unicode replacement character, which usually marks text that was
                ' decoded with the wrong encoding.
                If ch = Convert.ToChar(&HFFFD) Then
                    replacementCharacterCount += 1
                End If

                ' The range is the Basic Multilingual Plane private-use area. A character outside
                ' that plane arrives as two surrogate chars and is not counted.
                If ch >= Convert.ToChar(&HE000) AndAlso ch <= Convert.ToChar(&HF8FF) Then
                    privateUseCharacterCount += 1
                End If
            Next

            ValidateMetaExpressions(fullName, xmlDoc, result)
        Next

        ' The summary entries use the totals over all documents. Each adds at most one entry
        ' however many items were found.
        If result.ExternalLinkCount > 0 Then
            result.AddInfo(StringTable.GetString783() & result.ExternalLinkCount.ToString() & StringTable.GetString724())
        End If

        If result.NoteReferenceCount > 0 Then
            result.AddInfo(StringTable.GetString784() & result.NoteReferenceCount.ToString() & StringTable.GetString724())
        End If

        If result.RubyCount > 0 Then
            result.AddInfo(StringTable.GetString785() & result.RubyCount.ToString() & StringTable.GetString724())
        End If

        If result.MetaExpressionCount > 0 Then
            result.AddInfo(StringTable.GetString786() & result.MetaExpressionCount.ToString() & StringTable.GetString787())
        End If

        If result.TcyCount > 0 Then
            result.AddInfo(StringTable.GetString788() & result.TcyCount.ToString() & StringTable.GetString724())
        End If

        If replacementCharacterCount > 0 Then
            result.AddError(StringTable.GetString789() & replacementCharacterCount.ToString() & StringTable.GetString790())
        End If

        If privateUseCharacterCount > 0 Then
            result.AddWarning(StringTable.GetString791() & privateUseCharacterCount.ToString() & StringTable.GetString792())
        End If
    End Sub

    ''' <summary>
    ''' Scans text elements of documents under the hD() path prefix, except three named files. It
    ''' counts regex matches from the GetString795 pattern and keeps previews of the first few.
    ''' </summary>
    Private Shared Sub ValidateMetaExpressions(
        xhtmlPath As String,
        xmlDoc As XDocument,
        result As EpubReport)

        If Not xhtmlPath.StartsWith(StringTable.hD(), StringComparison.OrdinalIgnoreCase) Then
            Return
        End If

        Dim fileName As String = Path.GetFileName(xhtmlPath)
        If String.Equals(fileName, StringTable.GetString793(), StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(fileName, StringTable.GetString794(), StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(fileName, StringTable.cG(), StringComparison.OrdinalIgnoreCase) Then
            Return
        End If

        If xmlDoc.Root Is Nothing Then
            Return
        End If

        Dim metaPattern As String = StringTable.GetString795()
        ' The pattern is compiled once per document call and reused for every text element in that
        ' document.
        Dim metaRegex As New Regex(metaPattern, RegexOptions.CultureInvariant)

        For Each textElement As XElement In xmlDoc.Root.Descendants()
            If Not String.Equals(textElement.Name.LocalName, StringTable.Z(), StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If

            ' Each element's Value includes the text of its descendants, so newlines and
            ' whitespace runs are normalized before matching.
            Dim normalizedText As String = NormalizeTextForMetaValidation(textElement.Value)
            If normalizedText = StringTable.GetString444() Then
                Continue For
            End If

            For Each match As Match In metaRegex.Matches(normalizedText)
                If Not match.Success Then
                    Continue For
                End If

                result.MetaExpressionCount += 1

                ' The list lives on the report, so the cap of 20 previews applies across all
                ' documents. MetaExpressionCount keeps counting past it.
                If result.MetaExpressionExamples.Count < 20 Then
                    result.MetaExpressionExamples.Add(StringTable.GetString796() & ExtractMetaPreview(normalizedText, match.Index, match.Length) & StringTable.GetString797() & fileName & StringTable.GetString798())
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Turns CR and LF into BC() and collapses GetString799 sequences, so a pattern match is not
    ''' split by line breaks. Whitespace-only input returns GetString444 early.
    ''' </summary>
    Private Shared Function NormalizeTextForMetaValidation(rawText As String) As String
        If String.IsNullOrWhiteSpace(rawText) Then
            Return StringTable.GetString444()
        End If

        Dim normalized As String = rawText.Replace(vbCr, StringTable.BC())
        normalized = normalized.Replace(vbLf, StringTable.BC())

        ' Replace runs repeatedly because one pass can leave new occurrences formed from the
        ' replacements. The loop only ends if BC() does not itself rebuild GetString799.
        While normalized.Contains(StringTable.GetString799())
            normalized = normalized.Replace(StringTable.GetString799(), StringTable.BC())
        End While

        Return normalized.Trim()
    End Function

    ''' <summary>
    ''' Returns the match with up to 18 characters of context on each side. It adds a GetString800
    ''' marker on any side where text was cut off.
    ''' </summary>
    Private Shared Function ExtractMetaPreview(normalizedText As String, startIndex As Integer, length As Integer) As String
        ' For example, with text length 100, startIndex 40 and length 5, the window runs from 22
        ' to 63 (41 characters). Both ends are cut, so both get the marker.
        Dim previewStart As Integer = Math.Max(0, startIndex - 18)
        Dim previewEnd As Integer = Math.Min(normalizedText.Length, startIndex + length + 18)
        Dim preview As String = normalizedText.Substring(previewStart, previewEnd - previewStart).Trim()

        If previewStart > 0 Then
            preview = StringTable.GetString800() & preview
        End If

        If previewEnd < normalizedText.Length Then
            preview = preview & StringTable.GetString800()
        End If

        Return preview
    End Function

    ''' <summary>
    ''' Counts every PNG-like entry by its three lowercased suffixes, fI(), fL() and BO(), and
    ''' decodes each to check its pixel size. Each image's failure is caught on its own so one bad
    ''' file does not stop the rest.
    ''' </summary>
    Private Shared Sub ValidateImageStructure(
        archive As ZipArchive,
        result As EpubReport)

        For Each entry As ZipArchiveEntry In archive.Entries
            Dim lowerFullName As String = entry.FullName.ToLowerInvariant()

            If Not (lowerFullName.EndsWith(StringTable.fI(), StringComparison.Ordinal) OrElse
                    lowerFullName.EndsWith(StringTable.fL(), StringComparison.Ordinal) OrElse
                    lowerFullName.EndsWith(StringTable.BO(), StringComparison.Ordinal)) Then
                Continue For
            End If

            result.ImageCount += 1

            ' A zero-length entry is reported and not decoded, since decoding an empty stream
            ' could only fail.
            If entry.Length <= 0 Then
                result.AddError(StringTable.GetString801() & entry.FullName)
                Continue For
            End If

            Try
                Using stream = entry.Open()
                    Using loadedImage As Image = Image.FromStream(stream)
                        If loadedImage.Width <= 0 OrElse loadedImage.Height <= 0 Then
                            result.AddError(StringTable.GetString802() & entry.FullName)
                        ElseIf IsEpubCoverImage(entry.FullName) Then
                            If Math.Max(loadedImage.Width, loadedImage.Height) < 1200 Then
                                result.AddWarning(StringTable.GetString803() & entry.FullName & StringTable.GetString804() & loadedImage.Width.ToString() & StringTable.GetString658() & loadedImage.Height.ToString() & StringTable.GetString798())
                            End If
                        ElseIf loadedImage.Width < 200 AndAlso loadedImage.Height < 200 Then
                            result.AddWarning(StringTable.GetString805() & entry.FullName & StringTable.GetString804() & loadedImage.Width.ToString() & StringTable.GetString658() & loadedImage.Height.ToString() & StringTable.GetString798())
                        End If
                    End Using
                End Using
            Catch ex As Exception
                result.AddWarning(StringTable.GetString806() & entry.FullName & StringTable.Cn() & ex.Message)
            End Try
        Next

        If result.ImageCount > 0 Then
            result.AddInfo(StringTable.GetString807() & result.ImageCount.ToString() & StringTable.GetString808())
        End If
    End Sub

    ''' <summary>
    ''' Reads the single stylesheet at the cK() path and tests for three fixed substrings. The ruby
    ''' and tcy tests only warn when the content step found such markup, which is why this runs
    ''' after it.
    ''' </summary>
    Private Shared Sub ValidateStyleStructure(
        archive As ZipArchive,
        result As EpubReport)

        Dim styleEntry As ZipArchiveEntry = archive.GetEntry(StringTable.cK())
        If styleEntry Is Nothing Then
            Return
        End If

        Dim cssText As String

        Using stream = styleEntry.Open()
            ' The reader is set to UTF-8 with byte-order-mark detection, so a stylesheet with a
            ' BOM in another Unicode encoding is still read correctly.
            Using reader As New StreamReader(stream, Encoding.UTF8, True)
                cssText = reader.ReadToEnd()
            End Using
        End Using

        If cssText.IndexOf(StringTable.GetString501(), StringComparison.Ordinal) < 0 Then
            result.AddError(StringTable.GetString809())
        End If

        If cssText.IndexOf(StringTable.GetString810(), StringComparison.Ordinal) < 0 AndAlso result.RubyCount > 0 Then
            result.AddWarning(StringTable.GetString811())
        End If

        If cssText.IndexOf(StringTable.GetString812(), StringComparison.Ordinal) < 0 AndAlso result.TcyCount > 0 Then
            result.AddWarning(StringTable.GetString813())
        End If
    End Sub

    ''' <summary>
    ''' Counts every element with local name GetString781 that carries the GetString493 attribute,
    ''' regardless of what the value points to. It returns 0 for a document with no root.
    ''' </summary>
    Private Shared Function CountHrefAnchors(xmlDoc As XDocument) As Integer
        If xmlDoc.Root Is Nothing Then
            Return 0
        End If

        Dim linkCount As Integer = 0

        For Each element As XElement In xmlDoc.Root.DescendantsAndSelf()
            If Not String.Equals(element.Name.LocalName, StringTable.GetString781(), StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If

            If element.Attribute(StringTable.GetString493()) Is Nothing Then
                Continue For
            End If

            linkCount += 1
        Next

        Return linkCount
    End Function

    ''' <summary>
    ''' Checks that an in-archive link target exists and, for fragment links into a parsed document,
    ''' that an element with that id exists. It stops at the first failed check.
    ''' </summary>
    Private Shared Sub ValidateInternalLink(
        archive As ZipArchive,
        xmlDocuments As Dictionary(Of String, XDocument),
        referencingFullName As String,
        hrefValue As String,
        result As EpubReport)

        Dim pathComponent As String = hrefValue
        Dim fragment As String = String.Empty
        ' Splits only at the first '#'. Everything after it, decoded, is the fragment; everything
        ' before is the path.
        Dim separatorIndex As Integer = hrefValue.IndexOf("#"c)

        If separatorIndex >= 0 Then
            pathComponent = hrefValue.Substring(0, separatorIndex)

            If separatorIndex + 1 < hrefValue.Length Then
                fragment = DecodeValue(hrefValue.Substring(separatorIndex + 1))
            End If
        End If

        Dim resolvedPath As String

        ' A fragment-only link resolves to the referencing file itself. For example, '#n1' in
        ' A/b.xhtml checks for id n1 in A/b.xhtml.
        If String.IsNullOrWhiteSpace(pathComponent) Then
            resolvedPath = referencingFullName
        Else
            resolvedPath = BuildArchiveTargetPath(referencingFullName, DecodeValue(pathComponent))
        End If

        If archive.GetEntry(resolvedPath) Is Nothing Then
            result.AddError(StringTable.GetString814() & referencingFullName & StringTable.GetString815() & hrefValue)
            Return
        End If

        If fragment = StringTable.GetString444() Then
            Return
        End If

        ' Targets without the GetString741 suffix, and documents that failed to parse, have their
        ' fragment left unchecked.
        If Not resolvedPath.EndsWith(StringTable.GetString741(), StringComparison.OrdinalIgnoreCase) Then
            Return
        End If

        Dim targetDocument As XDocument = Nothing

        If Not xmlDocuments.TryGetValue(resolvedPath, targetDocument) Then
            Return
        End If

        If targetDocument.Root Is Nothing Then
            Return
        End If

        Dim hasIdValue As Boolean = False

        For Each element As XElement In targetDocument.Root.DescendantsAndSelf()
            Dim idAttribute As XAttribute = element.Attribute(StringTable.BG())

            ' Id matching is case-sensitive and compares the decoded fragment with the raw
            ' attribute value.
            If idAttribute IsNot Nothing AndAlso String.Equals(idAttribute.Value, fragment, StringComparison.Ordinal) Then
                hasIdValue = True
                Exit For
            End If
        Next

        If Not hasIdValue Then
            result.AddError(StringTable.GetString816() & referencingFullName & StringTable.GetString815() & hrefValue)
        End If
    End Sub

    ''' <summary>
    ''' Reports an in-archive image target that does not exist, using the caller's message prefix.
    ''' External references, fragment-only values and empty paths are skipped.
    ''' </summary>
    Private Shared Sub ValidateImageReference(
        archive As ZipArchive,
        referencingPath As String,
        imageSrc As String,
        result As EpubReport,
        messagePrefix As String)

        If IsExternalReference(imageSrc) Then
            Return
        End If

        Dim targetPathPart As String = imageSrc
        Dim separatorIndex As Integer = targetPathPart.IndexOf("#"c)

        If separatorIndex >= 0 Then
            targetPathPart = targetPathPart.Substring(0, separatorIndex)
        End If

        If targetPathPart = StringTable.GetString444() Then
            Return
        End If

        Dim resolvedPath As String = BuildArchiveTargetPath(referencingPath, DecodeValue(targetPathPart))

        If archive.GetEntry(resolvedPath) Is Nothing Then
            result.AddError(messagePrefix & StringTable.GetString817() & referencingPath & StringTable.GetString815() & imageSrc)
        End If
    End Sub

    ''' <summary>
    ''' Resolves relativePath against the folder of basePath. Segments equal to F() are skipped, and
    ''' segments equal to BV() drop the last folder. For example, a two-folder base with a relative
    ''' BV() then name gives the first folder plus that name.
    ''' </summary>
    Private Shared Function BuildArchiveTargetPath(basePath As String, relativePath As String) As String
        Dim slashIndex As Integer = basePath.LastIndexOf("/"c)
        Dim baseDirectory As String = If(slashIndex >= 0, basePath.Substring(0, slashIndex), String.Empty)
        Dim segments As New List(Of String)

        For Each segment As String In baseDirectory.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
            segments.Add(segment)
        Next

        ' The BU() to gG() replacement runs before splitting on '/'. Empty segments from repeated
        ' or leading separators are dropped.
        Dim relativeSegments As String() = relativePath.Replace(StringTable.BU(), StringTable.gG()).Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)

        For Each relativeSegment As String In relativeSegments
            If relativeSegment = StringTable.F() Then
                Continue For
            ElseIf relativeSegment = StringTable.BV() Then
                ' A BV() segment at the archive root is ignored rather than failing, so the path
                ' never climbs above the root.
                If segments.Count > 0 Then
                    segments.RemoveAt(segments.Count - 1)
                End If
            Else
                segments.Add(relativeSegment)
            End If
        Next

        Return String.Join(StringTable.gG(), segments)
    End Function

    ''' <summary>
    ''' Percent-decodes a value. If decoding throws, the raw text is returned so link checks can
    ''' still proceed.
    ''' </summary>
    Private Shared Function DecodeValue(value As String) As String
        Try
            Return Uri.UnescapeDataString(value)
        Catch
            Return value
        End Try
    End Function

    ''' <summary>
    ''' A value counts as external only if it parses as an absolute URI with a scheme. Relative
    ''' paths and fragment-only values return False, as do blank ones.
    ''' </summary>
    Private Shared Function IsExternalReference(href As String) As Boolean
        If String.IsNullOrWhiteSpace(href) Then
            Return False
        End If

        Dim parsedUri As Uri = Nothing
        Return Uri.TryCreate(href.Trim(), UriKind.Absolute, parsedUri) AndAlso parsedUri IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(parsedUri.Scheme)
    End Function

    ''' <summary>
    ''' Splits the value on spaces only and compares each token ignoring case. A token separated by
    ''' a tab or newline stays joined to its neighbour and does not match.
    ''' </summary>
    Private Shared Function ContainsToken(
        tokenValue As String,
        expectedToken As String) As Boolean

        Dim tokens As String() = tokenValue.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)

        For Each token In tokens
            If String.Equals(token, expectedToken, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Works exactly like ContainsToken; the content step uses it for the tcy attribute test.
    ''' </summary>
    Private Shared Function HasToken(
        tokenValue As String,
        expectedToken As String) As Boolean

        Dim tokens As String() = tokenValue.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)

        For Each token In tokens
            If String.Equals(token, expectedToken, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Compares the lowercased name against three suffixes, so matching ignores case provided the
    ''' suffixes are themselves lowercase.
    ''' </summary>
    Private Shared Function IsEpubCoverImage(fullName As String) As Boolean
        Dim lowerFullName As String = fullName.ToLowerInvariant()

        Return lowerFullName.EndsWith(StringTable.GetString819(), StringComparison.Ordinal) OrElse
               lowerFullName.EndsWith(StringTable.GetString820(), StringComparison.Ordinal) OrElse
               lowerFullName.EndsWith(StringTable.GetString821(), StringComparison.Ordinal)
    End Function

End Class

End Namespace
