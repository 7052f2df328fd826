Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Xml.Linq
Imports WordToVerticalEpub

Namespace EpubValidation

    ''' <summary>
    ''' Static reader that turns a docx package into a DocxBook. ReadDocxBook loads styles, images,
    ''' hyperlink targets and notes first, then walks the main document body. The style, image and
    ''' hyperlink maps built there are passed down through ReadParagraph, ReadRun and
    ''' ReadTableParagraphs. ReadCoreMetadata is a separate, lighter entry point. Every member is
    ''' Shared, so no state is kept between calls.
    ''' </summary>
    Friend NotInheritable Class DocxBookReader

        ''' <summary>
        ''' Size cap for a single embedded image: 64 × 1024 × 1024 = 67,108,864 bytes.
        ''' LoadEmbeddedImageMap compares it with the zip entry's uncompressed Length before reading
        ''' any bytes, so a larger image is skipped with a warning.
        ''' </summary>
        Private Const MaxEmbeddedImageByteLength As Long = 64L * 1024L * 1024L

        ''' <summary>
        ''' XML namespaces used to build qualified element and attribute names with the + operator.
        ''' Every lookup in this class must use the matching namespace, because an XName with the
        ''' wrong namespace never matches and the lookup quietly returns nothing.
        ''' </summary>
        Private Shared ReadOnly WordMlNs As XNamespace = XNamespace.Get(Global.App.Strings.StringTable.x())
        Private Shared ReadOnly DublinCoreNs As XNamespace = XNamespace.Get(Global.App.Strings.StringTable.aD())
        Private Shared ReadOnly DrawingNs As XNamespace = XNamespace.Get(Global.App.Strings.StringTable.dC())
        Private Shared ReadOnly RelationshipsNs As XNamespace = XNamespace.Get(Global.App.Strings.StringTable.aE())
        Private Shared ReadOnly WpDrawingNs As XNamespace = XNamespace.Get(Global.App.Strings.StringTable.dD())
        Private Shared ReadOnly PackageRelationshipsNs As XNamespace = XNamespace.Get(Global.App.Strings.StringTable.aF())

        ''' <summary>
        ''' The private constructor stops instances from being created; callers use only the Shared
        ''' functions.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>docx のメタデータからタイトルと作成者を読み取る。</summary>
        Public Shared Function ReadCoreMetadata(docxPath As String) As CoreMetadata
            Dim metadata As New CoreMetadata()
            ' ZipFile.OpenRead throws if the path cannot be opened; this method does no existence
            ' check of its own, unlike ReadDocxBook.
            Using archive As ZipArchive = ZipFile.OpenRead(docxPath)
                Dim coreEntry As ZipArchiveEntry = archive.GetEntry(Global.App.Strings.StringTable.dE())
                ' A package without the metadata entry is not an error: the caller gets a
                ' CoreMetadata with its default values. A missing root, title or creator element
                ' also leaves that field untouched. Found values are trimmed of surrounding
                ' whitespace.
                If coreEntry Is Nothing Then Return metadata
                Using stream As Stream = coreEntry.Open()
                    Dim doc As XDocument = XDocument.Load(stream)
                    If doc.Root IsNot Nothing Then
                        Dim titleEl As XElement = doc.Root.Element(DublinCoreNs + Global.App.Strings.StringTable.aG())
                        Dim creatorEl As XElement = doc.Root.Element(DublinCoreNs + Global.App.Strings.StringTable.dF())
                        If titleEl IsNot Nothing Then metadata.Title = titleEl.Value.Trim()
                        If creatorEl IsNot Nothing Then metadata.Creator = creatorEl.Value.Trim()
                    End If
                End Using
            End Using
            Return metadata
        End Function

        ''' <summary>Word の docx を読み取り中間モデルに変換する。</summary>
        Public Shared Function ReadDocxBook(docxPath As String) As DocxBook
            ' A blank or missing path fails at once with FileNotFoundException, before the archive
            ' is opened. A package without the main document entry fails just below with
            ' InvalidDataException.
            If String.IsNullOrWhiteSpace(docxPath) OrElse Not File.Exists(docxPath) Then
                Throw New FileNotFoundException(Global.App.Strings.StringTable.aH(), docxPath)
            End If
            Dim book As New DocxBook()

            Using archive As ZipArchive = ZipFile.OpenRead(docxPath)
                Dim documentEntry As ZipArchiveEntry = archive.GetEntry(Global.App.Strings.StringTable.Y())
                If documentEntry Is Nothing Then
                    Throw New InvalidDataException(Global.App.Strings.StringTable.dG())
                End If
                ' Each auxiliary part is loaded in its own Try block and starts as an empty
                ' case-insensitive map. If styles, images or hyperlink targets fail to load, the
                ' failure becomes a warning and reading continues with the empty map, so
                ' paragraphs lose that formatting or those links instead of the whole book
                ' failing.
                Dim styleMap As Dictionary(Of String, StyleDefinition) = New Dictionary(Of String, StyleDefinition)(StringComparer.OrdinalIgnoreCase)
                Try
                    styleMap = LoadParagraphStyleMap(archive)
                Catch ex As Exception
                    book.Warnings.Add(Global.App.Strings.StringTable.aI() + ex.Message)
                End Try
                Dim imageMap As Dictionary(Of String, DocxImage) = New Dictionary(Of String, DocxImage)(StringComparer.OrdinalIgnoreCase)
                Try
                    imageMap = LoadEmbeddedImageMap(archive, book.Warnings)
                Catch ex As Exception
                    book.Warnings.Add(Global.App.Strings.StringTable.dH() + ex.Message)
                End Try
                Dim hyperlinkTargetMap As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Try
                    hyperlinkTargetMap = LoadHyperlinkTargetMap(archive, Global.App.Strings.StringTable.aJ())
                Catch ex As Exception
                    book.Warnings.Add(Global.App.Strings.StringTable.dI() + ex.Message)
                End Try

                ' Notes from the two note parts are loaded before the body so that
                ' ResolveDocxNoteLabels can match body references against them at the end. A
                ' failure in either part only adds a warning and drops that part's notes.
                Try
                    book.Notes.AddRange(LoadOpenXmlNotes(archive, Global.App.Strings.StringTable.aK(), Global.App.Strings.StringTable.dJ(), Global.App.Strings.StringTable.aL(), styleMap, book.Warnings))
                Catch ex As Exception
                    book.Warnings.Add(Global.App.Strings.StringTable.dK() + ex.Message)
                End Try

                Try
                    book.Notes.AddRange(LoadOpenXmlNotes(archive, Global.App.Strings.StringTable.aM(), Global.App.Strings.StringTable.dL(), Global.App.Strings.StringTable.aN(), styleMap, book.Warnings))
                Catch ex As Exception
                    book.Warnings.Add(Global.App.Strings.StringTable.dM() + ex.Message)
                End Try

                Using stream As Stream = documentEntry.Open()
                    Dim doc As XDocument
                    Try
                        ' PreserveWhitespace keeps whitespace-only text content, which LINQ to XML
                        ' drops by default; without it, spaces held in their own text nodes would
                        ' vanish from run text. A parse error is rethrown as InvalidDataException
                        ' with the XML error as its inner exception.
                        doc = XDocument.Load(stream, LoadOptions.PreserveWhitespace)
                    Catch ex As System.Xml.XmlException
                        Throw New InvalidDataException(Global.App.Strings.StringTable.aO(), ex)
                    End Try
                    If doc.Root Is Nothing Then Throw New InvalidDataException(Global.App.Strings.StringTable.dN())

                    Dim bodyEl As XElement = doc.Root.Element(WordMlNs + Global.App.Strings.StringTable.hE())
                    If bodyEl Is Nothing Then Throw New InvalidDataException(Global.App.Strings.StringTable.dN())

                    ' Page layout and the TOC entries are read from the whole body before the
                    ' paragraph loop. The loop relies on WordTocEntries already being filled in
                    ' order to decide whether TOC paragraphs should be skipped.
                    book.PageLayout = ReadPageLayout(bodyEl)
                    book.WordTocEntries.AddRange(ReadWordTocEntries(bodyEl, styleMap))

                    ' hasWordToc is true only when ReadWordTocEntries found at least one entry
                    ' with a heading level and non-blank text; only then are TOC-like paragraphs
                    ' left out of book.Paragraphs.
                    Dim hasWordToc As Boolean = book.WordTocEntries.Count > 0
                    Dim tableCount As Integer = 0
                    ' These "expected" counts are taken over every descendant of the body,
                    ' including content inside tables, before any reading happens. They are used
                    ' only to build warnings after the loop and do not affect what is read.
                    Dim expectedWordImageCount As Integer = _
                        bodyEl.Descendants(WordMlNs + Global.App.Strings.StringTable.aP()).ToList().Count
                    Dim expectedWordRubyCount As Integer = _
                        bodyEl.Descendants(WordMlNs + Global.App.Strings.StringTable.hG()).ToList().Count
                    Dim expectedWordCommentReferenceCount As Integer = _
                        bodyEl.Descendants(WordMlNs + Global.App.Strings.StringTable.aQ()).ToList().Count
                    Dim expectedWordFootnoteReferenceCount As Integer = _
                        bodyEl.Descendants(WordMlNs + Global.App.Strings.StringTable.dP()).ToList().Count
                    Dim expectedWordEndnoteReferenceCount As Integer = _
                        bodyEl.Descendants(WordMlNs + Global.App.Strings.StringTable.aR()).ToList().Count
                    ' The hyperlink count adds every element named by StringTable.dQ() to those
                    ' StringTable.aS() elements whose eE() attribute contains the GetString899()
                    ' text in any letter case. Each matching element counts once, however many
                    ' runs it contains.
                    Dim expectedHyperlinkCount As Integer = _
                        bodyEl.Descendants(WordMlNs + Global.App.Strings.StringTable.dQ()).ToList().Count + _
                        bodyEl.Descendants(WordMlNs + Global.App.Strings.StringTable.aS()).Where(Function(simpleField As XElement) _
                            GetWordAttributeValue(simpleField, WordMlNs + Global.App.Strings.StringTable.eE()).IndexOf( _
                                Global.App.Strings.StringTable.GetString899(), _
                                StringComparison.OrdinalIgnoreCase) >= 0).ToList().Count
                    ' This counts StringTable.hH() elements whose text content contains the
                    ' GetString899() text, ignoring case.
                    Dim expectedFieldHyperlinkCount As Integer = _
                        bodyEl.Descendants(WordMlNs + Global.App.Strings.StringTable.hH()).Where(Function(instrTextEl As XElement) _
                            instrTextEl.Value.IndexOf( _
                                Global.App.Strings.StringTable.GetString899(), _
                                StringComparison.OrdinalIgnoreCase) >= 0).ToList().Count
                    Dim fallbackParagraphCount As Integer = 0

                    ' Only direct children of the body are visited. Children that are neither
                    ' paragraphs nor tables are ignored, so their content never reaches
                    ' book.Paragraphs.
                    For Each bodyChild As XElement In bodyEl.Elements()
                        If bodyChild.Name = WordMlNs + Global.App.Strings.StringTable.Z() Then
                            ' With a Word TOC present, any paragraph that IsTocParagraph accepts
                            ' is left out; its text is already represented by a WordTocEntry.
                            If hasWordToc AndAlso IsTocParagraph(bodyChild, styleMap) Then Continue For
                            Try
                                ' If ReadParagraph throws for any reason, the paragraph is kept as
                                ' plain text with no style or formatting. The failure is counted
                                ' so that one summary warning can be added after the loop, rather
                                ' than losing the text.
                                book.Paragraphs.Add(ReadParagraph(bodyChild, styleMap, imageMap, hyperlinkTargetMap))
                            Catch
                                book.Paragraphs.Add(ParagraphFromPlainText(bodyChild))
                                fallbackParagraphCount += 1
                            End Try
                        ElseIf bodyChild.Name = WordMlNs + Global.App.Strings.StringTable.aT() Then
                            tableCount += 1
                            ReadTableParagraphs(bodyChild, book.Paragraphs, styleMap, imageMap, hyperlinkTargetMap, fallbackParagraphCount)
                        End If
                    Next

                    ' The count is formatted with InvariantCulture and placed between two fixed
                    ' message parts, giving one warning for all plain-text fallbacks.
                    If fallbackParagraphCount > 0 Then
                        book.Warnings.Add(Global.App.Strings.StringTable.dR() + fallbackParagraphCount.ToString( _
                            CultureInfo.InvariantCulture) + Global.App.Strings.StringTable.aU())
                    End If

                    If tableCount > 0 Then
                        book.Warnings.Add(String.Format( _
                                Global.App.Strings.StringTable.dS(), tableCount))
                    End If

                    ' Image runs are counted only in body and table paragraphs read into
                    ' book.Paragraphs. For example, 5 expected drawings with 3 image runs produce
                    ' a warning carrying 5 and 3. Drawings whose relationship was missing, too
                    ' large or of an unsupported extension account for the gap.
                    If expectedWordImageCount > 0 Then
                        Dim readWordImageCount As Integer = 0
                        For Each paragraph As DocxParagraph In book.Paragraphs
                            For Each run As DocxRun In paragraph.Runs
                                If run.Image IsNot Nothing Then
                                    readWordImageCount += 1
                                End If
                            Next
                        Next

                        If readWordImageCount < expectedWordImageCount Then
                            book.Warnings.Add(String.Format( _
                                Global.App.Strings.StringTable.aV(), _
                                expectedWordImageCount, _
                                readWordImageCount))
                        End If
                    End If

                    ' The ruby, comment, footnote, endnote and hyperlink warnings below are added
                    ' whenever their expected count is above zero. They report the counts only and
                    ' do not compare them with what was actually read.
                    If expectedWordRubyCount > 0 Then
                        book.Warnings.Add(String.Format( _
                                Global.App.Strings.StringTable.dT(), _
                                expectedWordRubyCount))
                    End If

                    If expectedWordCommentReferenceCount > 0 Then
                        book.Warnings.Add(String.Format( _
                                Global.App.Strings.StringTable.aW(), _
                                expectedWordCommentReferenceCount))
                    End If

                    If expectedWordFootnoteReferenceCount > 0 Then
                        book.Warnings.Add(String.Format( _
                                Global.App.Strings.StringTable.dU(), _
                                expectedWordFootnoteReferenceCount))
                    End If

                    If expectedWordEndnoteReferenceCount > 0 Then
                        book.Warnings.Add(String.Format( _
                                Global.App.Strings.StringTable.aX(), _
                                expectedWordEndnoteReferenceCount))
                    End If

                    If expectedHyperlinkCount > 0 Then
                        book.Warnings.Add(String.Format( _
                                Global.App.Strings.StringTable.dV(), _
                                expectedHyperlinkCount))
                    End If

                    If expectedFieldHyperlinkCount > 0 Then
                        book.Warnings.Add(String.Format( _
                            Global.App.Strings.StringTable.aY(), expectedFieldHyperlinkCount))
                    End If

                    ' Labels are resolved inside the Using blocks, after every body paragraph and
                    ' note is in the book, because numbering depends on the order in which
                    ' references occur in book.Paragraphs.
                    ResolveDocxNoteLabels(book)
                End Using
            End Using

            ' An archive that parsed but gave no paragraphs at all is rejected. This check runs
            ' after the archive is closed, so nothing is held open when the exception leaves.
            If book.Paragraphs.Count = 0 Then
                Throw New InvalidDataException(Global.App.Strings.StringTable.dW())
            End If

            ' 先頭ページの段落数は最初の改ページで決め、改ページが読めない場合のみ見出し位置から推定する。
            Dim firstPageBoundaryWasFallback As Boolean = False
            ' The ByRef flag comes back true only when no page break was found and the boundary
            ' was guessed from the first level-1 heading.
            book.FirstPageParagraphCount = _
                DetectFirstPageParagraphCount(book.Paragraphs, firstPageBoundaryWasFallback)
            book.FirstPageBoundaryWasFallback = firstPageBoundaryWasFallback
            Return book
        End Function

        ''' <summary>
        ''' TOC entries come from every descendant paragraph, table cells included, whose style
        ''' gives a heading level through GetParagraphTocHeadingLevel. Paragraphs with level 0 or
        ''' blank cleaned text are skipped.
        ''' </summary>
        Private Shared Function ReadWordTocEntries(bodyEl As XElement, styleMap As Dictionary(Of String, StyleDefinition)) As List(Of WordTocEntry)
            Dim entries As New List(Of WordTocEntry)()
            If bodyEl Is Nothing Then Return entries
            For Each paragraphEl As XElement In bodyEl.Descendants(WordMlNs + Global.App.Strings.StringTable.Z())
                Dim headingLevel As Integer = GetParagraphTocHeadingLevel(paragraphEl, styleMap)
                If headingLevel <= 0 Then Continue For
                Dim entryTitle As String = ExtractTocEntryTitle(paragraphEl)
                If String.IsNullOrWhiteSpace(entryTitle) Then Continue For
                ' Level is clamped to 1..3: a style level of 5 is stored as 3. TargetBookmark is
                ' empty when no jump target is found.
                entries.Add(New WordTocEntry() With {
                    .Title = entryTitle,
                    .Level = Math.Max(1, Math.Min(3, headingLevel)),
                    .TargetBookmark = ReadJumpTargetBookmark(paragraphEl)
                })
            Next
            Return entries
        End Function

        ''' <summary>
        ''' A paragraph counts as part of the Word TOC when it has a TOC heading level, when its
        ''' normalized style id or style name equals StringTable.aZ() or StringTable.dB(), or when
        ''' its trimmed text equals one of two fixed titles.
        ''' </summary>
        Private Shared Function IsTocParagraph(paragraphEl As XElement, styleMap As Dictionary(Of String, StyleDefinition)) As Boolean
            If paragraphEl Is Nothing Then Return False
            If GetParagraphTocHeadingLevel(paragraphEl, styleMap) > 0 Then Return True
            Dim pPr As XElement = paragraphEl.Element(WordMlNs + Global.App.Strings.StringTable.aA())
            Dim rawStyleId As String = GetWordAttributeValue(If(pPr Is Nothing, Nothing, pPr.Element(WordMlNs + Global.App.Strings.StringTable.dA())), WordMlNs + Global.App.Strings.StringTable.aB())
            Dim normalizedStyleId As String = NormalizeWordStyleKey(rawStyleId)
            ' Both sides pass through NormalizeWordStyleKey, so differences in letter case and in
            ' the characters it strips do not matter.
            If normalizedStyleId = Global.App.Strings.StringTable.aZ() OrElse normalizedStyleId = Global.App.Strings.StringTable.dB() Then Return True
            If Not String.IsNullOrWhiteSpace(rawStyleId) Then
                Dim styleInfo As StyleDefinition = Nothing
                If styleMap.TryGetValue(rawStyleId, styleInfo) AndAlso styleInfo IsNot Nothing Then
                    Dim normalizedStyleName As String = NormalizeWordStyleKey(styleInfo.Name)
                    If normalizedStyleName = Global.App.Strings.StringTable.aZ() OrElse normalizedStyleName = Global.App.Strings.StringTable.dB() Then Return True
                End If
            End If
            ' This text check joins only the StringTable.hF() text nodes, without tabs, and
            ' compares the trimmed result exactly, so the paragraph must hold nothing but the
            ' title text.
            Dim paragraphText As String = String.Concat(paragraphEl.Descendants(WordMlNs + Global.App.Strings.StringTable.hF()).Select(Function(textEl As XElement) textEl.Value)).Trim()
            Return paragraphText = Global.App.Strings.StringTable.aC() OrElse paragraphText = Global.App.Strings.StringTable.dX()
        End Function

        ''' <summary>
        ''' Looks for a level in the style id first, then in the style's display name from styleMap.
        ''' Both are normalized and matched with the StringTable.BA() pattern. Returns 0 when
        ''' neither yields a level, and also for a paragraph with no style.
        ''' </summary>
        Private Shared Function GetParagraphTocHeadingLevel(paragraphEl As XElement, styleMap As Dictionary(Of String, StyleDefinition)) As Integer
            If paragraphEl Is Nothing Then Return 0
            Dim pPr As XElement = paragraphEl.Element(WordMlNs + Global.App.Strings.StringTable.aA())
            Dim styleId As String = GetWordAttributeValue(If(pPr Is Nothing, Nothing, pPr.Element(WordMlNs + Global.App.Strings.StringTable.dA())), WordMlNs + Global.App.Strings.StringTable.aB())
            Dim headingLevel As Integer = GetTocLevelFromStyleKey(NormalizeWordStyleKey(styleId))
            If headingLevel > 0 Then Return headingLevel
            If Not String.IsNullOrWhiteSpace(styleId) Then
                Dim styleInfo As StyleDefinition = Nothing
                If styleMap.TryGetValue(styleId, styleInfo) AndAlso styleInfo IsNot Nothing Then
                    headingLevel = GetTocLevelFromStyleKey(NormalizeWordStyleKey(styleInfo.Name))
                    If headingLevel > 0 Then Return headingLevel
                End If
            End If
            Return 0
        End Function

        ''' <summary>
        ''' The pattern's first capture group must parse as an integer. A match whose group is not a
        ''' number returns 0, the same as no match at all.
        ''' </summary>
        Private Shared Function GetTocLevelFromStyleKey(styleValue As String) As Integer
            If String.IsNullOrWhiteSpace(styleValue) Then Return 0
            Dim matched As Match = Regex.Match(styleValue, Global.App.Strings.StringTable.BA(), RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            If Not matched.Success Then Return 0
            Dim levelValue As Integer
            If Integer.TryParse(matched.Groups(1).Value, levelValue) Then Return levelValue
            Return 0
        End Function

        ''' <summary>
        ''' Builds the entry title from text nodes and tab elements in document order. Everything
        ''' from the last tab onward is then dropped, and StringTable.BB() matches are removed. For
        ''' example, text "Intro", a tab, then "12" gives "Intro". With no tab, the whole trimmed
        ''' text is kept.
        ''' </summary>
        Private Shared Function ExtractTocEntryTitle(paragraphEl As XElement) As String
            Dim builder As New StringBuilder()
            For Each descendantEl As XElement In paragraphEl.Descendants()
                If descendantEl.Name = WordMlNs + Global.App.Strings.StringTable.hF() Then
                    builder.Append(descendantEl.Value)
                ElseIf descendantEl.Name = WordMlNs + Global.App.Strings.StringTable.dY() Then
                    builder.Append(ControlChars.Tab)
                End If
            Next
            Dim titleText As String = builder.ToString().Trim()
            If titleText.Length = 0 Then Return String.Empty
            Dim tabIndex As Integer = titleText.LastIndexOf(ControlChars.Tab)
            If tabIndex >= 0 Then titleText = titleText.Substring(0, tabIndex).Trim()
            ' The trim is applied again after the replace, because removing matches can leave
            ' leading or trailing spaces.
            Return Regex.Replace(titleText, Global.App.Strings.StringTable.BB(), String.Empty, RegexOptions.CultureInvariant).Trim()
        End Function

        ''' <summary>
        ''' The first non-blank eB() attribute on a StringTable.dQ() element wins outright.
        ''' Otherwise, field text from StringTable.hH() elements and eE() attribute values from
        ''' StringTable.aS() elements are joined, each preceded by StringTable.BC(), and searched
        ''' once with the BD() pattern.
        ''' </summary>
        Private Shared Function ReadJumpTargetBookmark(paragraphEl As XElement) As String
            For Each hyperlinkEl As XElement In paragraphEl.Descendants(WordMlNs + Global.App.Strings.StringTable.dQ())
                Dim anchor As String = GetWordAttributeValue(hyperlinkEl, WordMlNs + Global.App.Strings.StringTable.eB())
                If Not String.IsNullOrWhiteSpace(anchor) Then Return anchor.Trim()
            Next
            ' The whole match value is returned, not a capture group, so the BD() pattern itself
            ' decides exactly which characters make up the bookmark.
            Dim instructionText As New StringBuilder()
            For Each instrTextEl As XElement In paragraphEl.Descendants(WordMlNs + Global.App.Strings.StringTable.hH())
                instructionText.Append(Global.App.Strings.StringTable.BC()).Append(instrTextEl.Value)
            Next
            For Each simpleFieldEl As XElement In paragraphEl.Descendants(WordMlNs + Global.App.Strings.StringTable.aS())
                instructionText.Append(Global.App.Strings.StringTable.BC()).Append(GetWordAttributeValue(simpleFieldEl, WordMlNs + Global.App.Strings.StringTable.eE()))
            Next
            Dim bookmarkMatch As Match = Regex.Match(instructionText.ToString(), Global.App.Strings.StringTable.BD(), RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            If bookmarkMatch.Success Then Return bookmarkMatch.Value
            Return String.Empty
        End Function

        ''' <summary>
        ''' Maps relationship id to target for one relationships part. A missing part gives an empty
        ''' map, while malformed XML throws to the caller, which turns it into a warning.
        ''' </summary>
        Private Shared Function LoadHyperlinkTargetMap(archive As ZipArchive, relationshipPath As String) As Dictionary(Of String, String)
            Dim targetMap As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim relEntry As ZipArchiveEntry = archive.GetEntry(relationshipPath)
            If relEntry Is Nothing Then Return targetMap
            Dim relDoc As XDocument
            Using stream As Stream = relEntry.Open()
                relDoc = XDocument.Load(stream)
            End Using
            For Each relationshipEl As XElement In relDoc.Descendants(PackageRelationshipsNs + Global.App.Strings.StringTable.eH())
                Dim relationshipType As String = _
                    If(relationshipEl.Attribute(Global.App.Strings.StringTable.BE()) Is Nothing, String.Empty, _
                       relationshipEl.Attribute(Global.App.Strings.StringTable.BE()).Value)
                ' Only relationships whose type ends with StringTable.eK() are kept; any other
                ' type is ignored here.
                If relationshipType.EndsWith(Global.App.Strings.StringTable.eK(), StringComparison.OrdinalIgnoreCase) Then
                    Dim relationshipId As String = _
                        If(relationshipEl.Attribute(Global.App.Strings.StringTable.BF()) Is Nothing, String.Empty, _
                           relationshipEl.Attribute(Global.App.Strings.StringTable.BF()).Value)
                    Dim target As String = _
                        If(relationshipEl.Attribute(Global.App.Strings.StringTable.eN()) Is Nothing, String.Empty, _
                           relationshipEl.Attribute(Global.App.Strings.StringTable.eN()).Value)
                    If Not String.IsNullOrWhiteSpace(relationshipId) AndAlso Not String.IsNullOrWhiteSpace(target) Then
                        ' Ids or targets that are blank are skipped. A repeated id overwrites the
                        ' earlier target, and ids compare case-insensitively because of the
                        ' dictionary comparer.
                        targetMap(relationshipId) = target.Trim()
                    End If
                End If
            Next
            Return targetMap
        End Function

        ''' <summary>
        ''' Sets HyperlinkAnchor and/or HyperlinkTarget on a run from the nearest enclosing link
        ''' element. An enclosing StringTable.dQ() element always takes priority; the instruction
        ''' text of a StringTable.aS() element is consulted only for runs that have no such
        ''' ancestor.
        ''' </summary>
        Private Shared Sub ApplyRunHyperlinkTarget(run As DocxRun, runEl As XElement, hyperlinkTargetMap As Dictionary(Of String, String))
            If run Is Nothing OrElse runEl Is Nothing Then Return
            ' FirstOrDefault on Ancestors picks the innermost enclosing element. An inline eB()
            ' value becomes the anchor, and a relationship id found in hyperlinkTargetMap becomes
            ' the target, so one run can end up with both.
            Dim hyperlinkEl As XElement = runEl.Ancestors(WordMlNs + Global.App.Strings.StringTable.dQ()).FirstOrDefault()
            If hyperlinkEl IsNot Nothing Then
                Dim hyperlinkAnchor As String = GetWordAttributeValue(hyperlinkEl, WordMlNs + Global.App.Strings.StringTable.eB())
                If Not String.IsNullOrWhiteSpace(hyperlinkAnchor) Then _
                    run.HyperlinkAnchor = hyperlinkAnchor.Trim()
                Dim hyperlinkRelationshipId As String = _
                    GetWordAttributeValue(hyperlinkEl, RelationshipsNs + Global.App.Strings.StringTable.BG())
                If Not String.IsNullOrWhiteSpace(hyperlinkRelationshipId) AndAlso hyperlinkTargetMap IsNot Nothing Then
                    Dim targetUri As String = Nothing
                    If hyperlinkTargetMap.TryGetValue(hyperlinkRelationshipId, targetUri) AndAlso _
                       Not String.IsNullOrWhiteSpace(targetUri) Then
                        run.HyperlinkTarget = targetUri.Trim()
                        Return
                    End If
                End If
                ' Once inside a StringTable.dQ() element, the method returns here even when
                ' neither value was found. An unresolved relationship id therefore leaves the run
                ' without a target instead of falling through to instruction parsing.
                Return
            End If

            ' The target is taken from the first capture group of the eQ() pattern and the anchor
            ' from the first group of the BH() pattern. Each is set independently, so an
            ' instruction can provide either one, both or neither.
            Dim simpleFieldEl As XElement = runEl.Ancestors(WordMlNs + Global.App.Strings.StringTable.aS()).FirstOrDefault()
            If simpleFieldEl Is Nothing Then Return
            Dim instructionText As String = GetWordAttributeValue(simpleFieldEl, WordMlNs + Global.App.Strings.StringTable.eE())
            If String.IsNullOrWhiteSpace(instructionText) Then Return
            Dim targetMatch As Match = Regex.Match( _
                instructionText, _
                Global.App.Strings.StringTable.eQ(), _
                RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            If targetMatch.Success Then run.HyperlinkTarget = targetMatch.Groups(1).Value.Trim()
            Dim anchorMatch As Match = Regex.Match( _
                instructionText, _
                Global.App.Strings.StringTable.BH(), _
                RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            If anchorMatch.Success Then run.HyperlinkAnchor = anchorMatch.Groups(1).Value.Trim()
        End Sub

        ''' <summary>
        ''' Reads one notes part into DocxNote objects. noteKind sets both the Kind stored on each
        ''' note and which element name is iterated. Each notes part has its own relationships file,
        ''' so links inside notes resolve against that file and not the main document's.
        ''' </summary>
        Private Shared Function LoadOpenXmlNotes(archive As ZipArchive, notesPath As String, notesRelationshipPath As String, noteKind As String, styleMap As Dictionary(Of String, StyleDefinition), warnings As List(Of String)) As List(Of DocxNote)

            Dim notes As New List(Of DocxNote)()
            Dim notesEntry As ZipArchiveEntry = archive.GetEntry(notesPath)
            If notesEntry Is Nothing Then Return notes
            Dim hyperlinkTargetMap As Dictionary(Of String, String) = _
                LoadHyperlinkTargetMap(archive, notesRelationshipPath)
            ' Note paragraphs get an empty image map, so ResolveEmbeddedImage returns Nothing for
            ' every drawing inside a note and note paragraphs carry no image runs.
            Dim imageMap = New Dictionary(Of String, DocxImage)(StringComparer.OrdinalIgnoreCase)
            Dim notesDoc As XDocument
            Using stream As Stream = notesEntry.Open()
                notesDoc = XDocument.Load(stream, LoadOptions.PreserveWhitespace)
            End Using
            If notesDoc.Root Is Nothing Then Return notes
            ' Any noteKind other than StringTable.aN(), compared case-insensitively, selects the
            ' StringTable.aL() element name.
            Dim qualifiedNoteElementName As XName = _
                If(noteKind.Equals(Global.App.Strings.StringTable.aN(), StringComparison.OrdinalIgnoreCase), _
                   WordMlNs + Global.App.Strings.StringTable.aN(), _
                   WordMlNs + Global.App.Strings.StringTable.aL())

            For Each noteEl As XElement In notesDoc.Root.Elements(qualifiedNoteElementName)
                Dim noteType As String = GetWordAttributeValue(noteEl, WordMlNs + Global.App.Strings.StringTable.eT())
                ' Notes whose type attribute equals StringTable.BI() or StringTable.eW() are
                ' skipped, as are notes with no id.
                If noteType.Equals(Global.App.Strings.StringTable.BI(), StringComparison.OrdinalIgnoreCase) _
                    OrElse noteType.Equals(Global.App.Strings.StringTable.eW(), StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim noteId As String = GetWordAttributeValue(noteEl, WordMlNs + Global.App.Strings.StringTable.BG())
                If String.IsNullOrWhiteSpace(noteId) Then Continue For
                Dim numericNoteId As Integer
                ' Numeric ids below zero are skipped. Ids that do not parse as integers are kept
                ' as they are, so only the sign of numeric ids is checked.
                If Integer.TryParse(noteId, numericNoteId) AndAlso numericNoteId < 0 Then Continue For

                Dim note As New DocxNote() With {.Id = noteId, .Kind = noteKind}
                Dim noteParagraphFailureCount As Integer = 0

                For Each child As XElement In noteEl.Elements()
                    If child.Name = WordMlNs + Global.App.Strings.StringTable.Z() Then
                        Try
                            note.Paragraphs.Add(ReadParagraph(child, styleMap, imageMap, hyperlinkTargetMap))
                        Catch
                            note.Paragraphs.Add(ParagraphFromPlainText(child))
                            noteParagraphFailureCount += 1
                        End Try
                    ElseIf child.Name = WordMlNs + Global.App.Strings.StringTable.aT() Then
                        ReadTableParagraphs(child, note.Paragraphs, styleMap, imageMap, hyperlinkTargetMap, noteParagraphFailureCount)
                    End If
                Next
                If noteParagraphFailureCount > 0 Then
                    warnings.Add(Global.App.Strings.StringTable.dR() + noteParagraphFailureCount.ToString(CultureInfo.InvariantCulture) + Global.App.Strings.StringTable.aU())
                End If
                notes.Add(note)
            Next
            Return notes
        End Function

        ''' <summary>
        ''' Numbers note references in the order they first appear in book.Paragraphs, with separate
        ''' counters for endnotes and all other kinds. It then copies each label to the matching
        ''' note and warns about references that have no note. It must run after both notes and
        ''' paragraphs are loaded.
        ''' </summary>
        Private Shared Sub ResolveDocxNoteLabels(book As DocxBook)
            If book Is Nothing Then Return

            Dim footnoteLabels As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim endnoteLabels As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim nextFootnoteNumber As Integer = 0
            Dim nextEndnoteNumber As Integer = 0

            ' A repeated reference reuses its label. For example, footnote ids "3", "1", "3" get
            ' labels "1", "2", "1". Endnotes start again from 1. References inside note paragraphs
            ' are not scanned, because only book.Paragraphs is walked.
            For Each paragraph As DocxParagraph In book.Paragraphs
                For Each run As DocxRun In paragraph.Runs
                    If Not run.IsNoteReference Then Continue For
                    Dim labelMap As Dictionary(Of String, String)
                    If run.NoteKind.Equals(Global.App.Strings.StringTable.aN(), StringComparison.OrdinalIgnoreCase) Then
                        labelMap = endnoteLabels
                        If Not labelMap.ContainsKey(run.NoteId) Then
                            nextEndnoteNumber += 1
                            labelMap(run.NoteId) = nextEndnoteNumber.ToString( _
                                CultureInfo.InvariantCulture)
                        End If
                    Else
                        labelMap = footnoteLabels
                        If Not labelMap.ContainsKey(run.NoteId) Then
                            nextFootnoteNumber += 1
                            labelMap(run.NoteId) = nextFootnoteNumber.ToString( _
                                CultureInfo.InvariantCulture)
                        End If
                    End If
                    ' The lookup cannot miss, because the branch above has just ensured that the
                    ' key exists in the chosen map.
                    run.NoteLabel = labelMap(run.NoteId)
                Next
            Next

            ' A note that no body paragraph refers to keeps whatever Label it already had, since
            ' TryGetValue leaves it untouched.
            For Each note As DocxNote In book.Notes
                Dim labelMap As Dictionary(Of String, String) = _
                If(note.Kind.Equals(Global.App.Strings.StringTable.aN(), StringComparison.OrdinalIgnoreCase), _
                   endnoteLabels, footnoteLabels)
                Dim label As String = Nothing
                If labelMap.TryGetValue(note.Id, label) Then note.Label = label
            Next

            ' Each reference occurrence with no note of the same kind and id counts separately, so
            ' two references to one missing note add 2. The references stay in the paragraphs;
            ' only the warning reports them.
            Dim unresolvedNoteReferenceCount As Integer = 0
            For Each paragraph As DocxParagraph In book.Paragraphs
                For Each run As DocxRun In paragraph.Runs
                    If run.IsNoteReference AndAlso _
                       Not book.Notes.Any(Function(candidateNote As DocxNote) candidateNote.Kind.Equals(run.NoteKind, _
                           StringComparison.OrdinalIgnoreCase) AndAlso _
                           candidateNote.Id.Equals(run.NoteId, StringComparison.OrdinalIgnoreCase)) Then
                        unresolvedNoteReferenceCount += 1
                    End If
                Next
            Next
            If unresolvedNoteReferenceCount > 0 Then
                book.Warnings.Add(String.Format( _
                        Global.App.Strings.StringTable.BJ(), unresolvedNoteReferenceCount))
            End If
        End Sub

        ''' <summary>ZIP 内の画像バイナリを、document.xml.rels の参照 ID とファイル名へ対応付ける。</summary>
        Private Shared Function LoadEmbeddedImageMap(archive As ZipArchive, warnings As List(Of String)) As Dictionary(Of String, DocxImage)
            ' Only the main document's relationships part is read, so the map holds images
            ' referenced from the body. Keys are relationship ids compared case-insensitively, and
            ' a later duplicate id replaces the earlier image.
            Dim images As New Dictionary(Of String, DocxImage)(StringComparer.OrdinalIgnoreCase)
            Dim relEntry As ZipArchiveEntry = archive.GetEntry(Global.App.Strings.StringTable.aJ())
            If relEntry Is Nothing Then Return images
            Dim relDoc As XDocument
            Using stream As Stream = relEntry.Open()
                relDoc = XDocument.Load(stream)
            End Using
            ' The sequence grows only after an image has been read successfully. Skipped or failed
            ' relationships therefore leave no gaps: if the second of three image relationships
            ' has an unsupported extension, the other two get sequence values 1 and 2.
            Dim sequence As Integer = 1
            For Each rel As XElement In relDoc.Descendants(PackageRelationshipsNs + Global.App.Strings.StringTable.eH())
                Dim relationshipType As String = If(rel.Attribute(Global.App.Strings.StringTable.BE()) Is Nothing, String.Empty, rel.Attribute(Global.App.Strings.StringTable.BE()).Value)
                If Not relationshipType.EndsWith(Global.App.Strings.StringTable.eZ(), StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim targetMode As String = If(rel.Attribute(Global.App.Strings.StringTable.BK()) Is Nothing, String.Empty, rel.Attribute(Global.App.Strings.StringTable.BK()).Value)
                ' Relationships whose TargetMode attribute equals StringTable.fC() are skipped,
                ' because their target is not looked up as an archive entry.
                If targetMode.Equals(Global.App.Strings.StringTable.fC(), StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim relationshipId As String = If(rel.Attribute(Global.App.Strings.StringTable.BF()) Is Nothing, String.Empty, rel.Attribute(Global.App.Strings.StringTable.BF()).Value)
                Dim target As String = If(rel.Attribute(Global.App.Strings.StringTable.eN()) Is Nothing, String.Empty, rel.Attribute(Global.App.Strings.StringTable.eN()).Value)
                If String.IsNullOrWhiteSpace(relationshipId) OrElse String.IsNullOrWhiteSpace(target) Then Continue For
                ' A relative target is prefixed with StringTable.BL() and normalized by
                ' NormalizeZipPath so that it becomes an entry path in the archive; an absolute
                ' one already is. A target with no matching entry is skipped without a warning.
                Dim entryPath As String = NormalizeZipPath(If(target.StartsWith(Global.App.Strings.StringTable.gG()), target, Global.App.Strings.StringTable.BL() + target))
                Dim imageEntry As ZipArchiveEntry = archive.GetEntry(entryPath)
                If imageEntry Is Nothing Then Continue For
                ' The size check uses the entry's declared uncompressed length, so an oversized
                ' image is rejected before any of its bytes are read.
                If imageEntry.Length > MaxEmbeddedImageByteLength Then
                    If warnings IsNot Nothing Then
                        warnings.Add(Global.App.Strings.StringTable.fF() + System.IO.Path.GetFileName(entryPath) + Global.App.Strings.StringTable.BM())
                    End If
                    Continue For
                End If
                ' Only two media types are produced: StringTable.fI() maps to BN(), and fL() or
                ' BO() map to fO(). Any other extension is skipped without a warning, so such
                ' images are later reported only through the image-count warning.
                Dim extension As String = System.IO.Path.GetExtension(entryPath).ToLowerInvariant()
                Dim mediaType As String
                If extension = Global.App.Strings.StringTable.fI() Then
                    mediaType = Global.App.Strings.StringTable.BN()
                ElseIf extension = Global.App.Strings.StringTable.fL() OrElse extension = Global.App.Strings.StringTable.BO() Then
                    mediaType = Global.App.Strings.StringTable.fO()
                Else
                    Continue For
                End If
                ' A BO() extension is renamed to fL() in the output file name, so both spellings
                ' give the same extension.
                Dim normalizedFileExtension As String = If(extension = Global.App.Strings.StringTable.BO(), _
                                                            Global.App.Strings.StringTable.fL(), _
                                                            extension)
                Dim image As New DocxImage()
                image.RelationshipId = relationshipId
                ' EpubId is the BP() prefix followed by the sequence formatted with the fR()
                ' format string, and FileName is that id plus the normalized extension. Because
                ' the sequence is shared, file names never collide within one book.
                image.EpubId = Global.App.Strings.StringTable.BP() + sequence.ToString(Global.App.Strings.StringTable.fR(), _
                                                        CultureInfo.InvariantCulture)
                image.FileName = image.EpubId + normalizedFileExtension
                image.MediaType = mediaType
                Try
                    Using input As Stream = imageEntry.Open()
                        Using memory As New MemoryStream()
                            input.CopyTo(memory)
                            image.Data = memory.ToArray()
                        End Using
                    End Using
                    ' The image is stored and the sequence advanced only after the copy finished.
                    ' A read failure adds a warning naming the file and leaves the image out of
                    ' the map.
                    images(relationshipId) = image
                    sequence += 1
                Catch ex As Exception
                    If warnings IsNot Nothing Then
                        warnings.Add(Global.App.Strings.StringTable.fF() + System.IO.Path.GetFileName(entryPath) + Global.App.Strings.StringTable.BQ() + ex.Message)
                    End If
                End Try
            Next
            Return images
        End Function

        ''' <summary>
        ''' Returns a new run holding a copy of the mapped image, or Nothing when the drawing has no
        ''' blip element, no relationship id, or an id that is not in the map.
        ''' </summary>
        Private Shared Function ResolveEmbeddedImage(drawingEl As XElement, images As Dictionary(Of String, DocxImage)) As DocxRun
            If drawingEl Is Nothing OrElse images Is Nothing Then Return Nothing
            Dim blipEl As XElement = drawingEl.Descendants(DrawingNs + Global.App.Strings.StringTable.fU()).FirstOrDefault()
            If blipEl Is Nothing Then Return Nothing
            Dim relationshipId As String = GetWordAttributeValue(blipEl, RelationshipsNs + Global.App.Strings.StringTable.BR())
            If String.IsNullOrWhiteSpace(relationshipId) Then Return Nothing
            Dim docImage As DocxImage = Nothing
            If Not images.TryGetValue(relationshipId, docImage) OrElse docImage Is Nothing Then Return Nothing
            ' The copy keeps per-occurrence alt text and size off the shared map entry, so the
            ' same image used twice can carry different values. Data is an array and only its
            ' reference is copied; both runs share the same bytes.
            Dim imageCopy As New DocxImage() With {
                .RelationshipId = docImage.RelationshipId,
                .EpubId = docImage.EpubId,
                .FileName = docImage.FileName,
                .MediaType = docImage.MediaType,
                .Data = docImage.Data
            }
            Dim docPrEl As XElement = drawingEl.Descendants(WpDrawingNs + Global.App.Strings.StringTable.fX()).FirstOrDefault()
            If docPrEl IsNot Nothing Then
                ' Alt text prefers a non-blank BS() attribute and falls back to the aG()
                ' attribute; the value is trimmed. With neither present, AltText keeps its
                ' default.
                Dim descrAttr As XAttribute = docPrEl.Attribute(Global.App.Strings.StringTable.BS())
                Dim nameAttr As XAttribute = docPrEl.Attribute(Global.App.Strings.StringTable.aG())
                If descrAttr IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(descrAttr.Value) Then
                    imageCopy.AltText = descrAttr.Value.Trim()
                ElseIf nameAttr IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(nameAttr.Value) Then
                    imageCopy.AltText = nameAttr.Value.Trim()
                End If
            End If
            ' Width and height are parsed as Long and stored without unit conversion. A missing or
            ' unparsable value leaves that property at its default.
            Dim extentEl As XElement = drawingEl.Descendants(WpDrawingNs + Global.App.Strings.StringTable.gA()).FirstOrDefault()
            If extentEl IsNot Nothing Then
                Dim widthValue As Long
                If Long.TryParse(If(extentEl.Attribute(Global.App.Strings.StringTable.BT()) Is Nothing, String.Empty, extentEl.Attribute(Global.App.Strings.StringTable.BT()).Value), widthValue) Then _
                    imageCopy.WidthEmu = widthValue
                Dim heightValue As Long
                If Long.TryParse(If(extentEl.Attribute(Global.App.Strings.StringTable.gD()) Is Nothing, String.Empty, extentEl.Attribute(Global.App.Strings.StringTable.gD()).Value), heightValue) Then _
                    imageCopy.HeightEmu = heightValue
            End If
            Return New DocxRun() With {.Image = imageCopy}
        End Function

        ''' <summary>
        ''' Replaces StringTable.BU() with gG() and splits on '/'. Empty and StringTable.F()
        ''' segments are dropped, and a BV() segment removes the previous kept segment. A BV() at
        ''' the start has nothing to remove and is dropped, so the result can never climb above the
        ''' archive root.
        ''' </summary>
        Private Shared Function NormalizeZipPath(path As String) As String
            If String.IsNullOrWhiteSpace(path) Then Return String.Empty

            Dim segments As New List(Of String)()
            For Each segment As String In path.Replace(Global.App.Strings.StringTable.BU(), Global.App.Strings.StringTable.gG()).Split("/"c)
                If segment.Length = 0 OrElse segment = Global.App.Strings.StringTable.F() Then Continue For
                If segment = Global.App.Strings.StringTable.BV() Then
                    If segments.Count > 0 Then segments.RemoveAt(segments.Count - 1)
                Else
                    segments.Add(segment)
                End If
            Next
            Return String.Join(Global.App.Strings.StringTable.gG(), segments)
        End Function

        ''' <summary>
        ''' Picks one section-properties element and reads page size and margins from it. Any
        ''' attribute that is missing or out of range keeps the WordPageLayout default.
        ''' </summary>
        Private Shared Function ReadPageLayout(bodyEl As XElement) As WordPageLayout
            Dim layout As New WordPageLayout()
            '段落内の既定用紙設定に引きずられないよう、まず body の直接子である sectPr を採用する。
            Dim sectionProperties As XElement = bodyEl.Element(WordMlNs + Global.App.Strings.StringTable.gJ())
            ' The fallback takes the last matching descendant, so a document without a direct
            ' body-level element uses the section properties that appear last.
            If sectionProperties Is Nothing Then
                sectionProperties = bodyEl.Descendants(WordMlNs + Global.App.Strings.StringTable.gJ()).LastOrDefault()
            End If
            If sectionProperties Is Nothing Then Return layout

            Dim pageSizeElement As XElement = sectionProperties.Element(WordMlNs + Global.App.Strings.StringTable.BW())
            Dim pageMarginElement As XElement = sectionProperties.Element(WordMlNs + Global.App.Strings.StringTable.gM())

            ' Width and height must be positive; "0" or a non-number keeps the default. Values
            ' stay integers in the units stored in the file.
            layout.WidthTwips = ParsePositiveInteger( _
                GetWordAttributeValue(pageSizeElement, WordMlNs + Global.App.Strings.StringTable.BX()), layout.WidthTwips)
            layout.HeightTwips = ParsePositiveInteger( _
                GetWordAttributeValue(pageSizeElement, WordMlNs + Global.App.Strings.StringTable.gP()), layout.HeightTwips)

            ' Margins accept zero but reject negative values, which keep the default instead of
            ' producing a negative margin.
            layout.MarginTopTwips = ParseNonNegativeInteger( _
                GetWordAttributeValue(pageMarginElement, WordMlNs + Global.App.Strings.StringTable.BY()), layout.MarginTopTwips)
            layout.MarginBottomTwips = ParseNonNegativeInteger( _
                GetWordAttributeValue(pageMarginElement, WordMlNs + Global.App.Strings.StringTable.gS()), layout.MarginBottomTwips)
            layout.MarginLeftTwips = ParseNonNegativeInteger( _
                GetWordAttributeValue(pageMarginElement, WordMlNs + Global.App.Strings.StringTable.BZ()), layout.MarginLeftTwips)
            layout.MarginRightTwips = ParseNonNegativeInteger( _
                GetWordAttributeValue(pageMarginElement, WordMlNs + Global.App.Strings.StringTable.gV()), layout.MarginRightTwips)

            Return layout
        End Function

        ''' <summary>
        ''' Two passes. The first records each style's own values and its BasedOn id. The second
        ''' resolves inheritance, so every entry in the returned map already includes what it gets
        ''' from its base styles. Callers therefore never walk BasedOn chains themselves.
        ''' </summary>
        Private Shared Function LoadParagraphStyleMap(archive As ZipArchive) As Dictionary(Of String, StyleDefinition)
            Dim styles As New Dictionary(Of String, StyleDefinition)(StringComparer.OrdinalIgnoreCase)
            Dim stylesEntry As ZipArchiveEntry = archive.GetEntry(Global.App.Strings.StringTable.dZ())
            If stylesEntry Is Nothing Then Return styles

            Using stream As Stream = stylesEntry.Open()
                Dim doc As XDocument = XDocument.Load(stream)
                For Each styleEl As XElement In doc.Descendants(WordMlNs + Global.App.Strings.StringTable.eA())
                    Dim styleId As String = GetWordAttributeValue(styleEl, WordMlNs + Global.App.Strings.StringTable.eC())
                    If String.IsNullOrWhiteSpace(styleId) Then Continue For

                    Dim styleInfo As New StyleDefinition()
                    styleInfo.StyleId = styleId
                    styleInfo.Name = GetWordAttributeValue(styleEl.Element(WordMlNs + Global.App.Strings.StringTable.eD()), WordMlNs + Global.App.Strings.StringTable.aB())
                    styleInfo.BasedOn = GetWordAttributeValue(styleEl.Element(WordMlNs + Global.App.Strings.StringTable.eF()), WordMlNs + Global.App.Strings.StringTable.aB())

                    ApplyStyleParagraphProperties(styleEl.Element(WordMlNs + Global.App.Strings.StringTable.aA()), styleInfo)
                    ApplyStyleRunProperties(styleEl.Element(WordMlNs + Global.App.Strings.StringTable.eG()), styleInfo)
                    styles(styleId) = styleInfo
                Next
            End Using

            ' Every style gets a fresh cycle-tracking set. The resolved map is shared across
            ' calls, so a base style resolved once is reused by every style derived from it.
            Dim resolvedStyles As New Dictionary(Of String, StyleDefinition)(StringComparer.OrdinalIgnoreCase)
            For Each styleId As String In styles.Keys
                ResolveParagraphStyle(styleId, styles, resolvedStyles, New HashSet(Of String)(StringComparer.OrdinalIgnoreCase))
            Next

            Return resolvedStyles
        End Function

        ''' <summary>
        ''' Memoized and recursive. It returns Nothing for an unknown id. Otherwise it builds the
        ''' base style first and overlays this style's own set values. Example: Heading with size 16
        ''' based on Normal with size 10.5 and bold false resolves to size 16 and bold false.
        ''' </summary>
        Private Shared Function ResolveParagraphStyle(styleId As String, rawStyles As Dictionary(Of String, StyleDefinition), resolvedStyles As Dictionary(Of String, StyleDefinition), stack As HashSet(Of String)) As StyleDefinition
            Dim resolvedStyle As StyleDefinition = Nothing
            If resolvedStyles.TryGetValue(styleId, resolvedStyle) Then Return resolvedStyle

            Dim rawStyle As StyleDefinition = Nothing
            If Not rawStyles.TryGetValue(styleId, rawStyle) Then Return Nothing
            ' A style already on the current chain means BasedOn loops back. The loop is cut by
            ' returning a clone of the raw style, without inheritance. For A based on B based on
            ' A, resolving A yields A's raw values overlaid by B's, then by A's own.
            If stack.Contains(styleId) Then Return rawStyle.Clone()

            stack.Add(styleId)

            Dim resultStyle As New StyleDefinition()
            ' The base values are copied first and this style's own values second, so anything the
            ' style sets itself wins over the base.
            If Not String.IsNullOrWhiteSpace(rawStyle.BasedOn) Then
                Dim baseStyle As StyleDefinition = ResolveParagraphStyle(rawStyle.BasedOn, rawStyles, resolvedStyles, stack)
                If baseStyle IsNot Nothing Then CopyStyleInfo(resultStyle, baseStyle)
            End If
            CopyStyleInfo(resultStyle, rawStyle)

            stack.Remove(styleId)
            resolvedStyles(styleId) = resultStyle
            Return resultStyle
        End Function

        ''' <summary>
        ''' Copies only values that are set: non-blank strings and nullable fields with a value. An
        ''' unset property in source never clears a value already in target, which is what lets
        ''' inherited values survive the overlay.
        ''' </summary>
        Private Shared Sub CopyStyleInfo(target As StyleDefinition, source As StyleDefinition)
            If source Is Nothing Then Return

            If Not String.IsNullOrWhiteSpace(source.StyleId) Then target.StyleId = source.StyleId
            If Not String.IsNullOrWhiteSpace(source.Name) Then target.Name = source.Name
            If Not String.IsNullOrWhiteSpace(source.BasedOn) Then target.BasedOn = source.BasedOn
            If source.OutlineLevel.HasValue Then target.OutlineLevel = source.OutlineLevel
            If Not String.IsNullOrWhiteSpace(source.Alignment) Then target.Alignment = source.Alignment
            If source.SpacingBeforePoints.HasValue Then target.SpacingBeforePoints = source.SpacingBeforePoints
            If source.SpacingAfterPoints.HasValue Then target.SpacingAfterPoints = source.SpacingAfterPoints
            If source.LeftIndentPoints.HasValue Then target.LeftIndentPoints = source.LeftIndentPoints
            If source.RightIndentPoints.HasValue Then target.RightIndentPoints = source.RightIndentPoints
            If source.FirstLineIndentPoints.HasValue Then target.FirstLineIndentPoints = source.FirstLineIndentPoints
            If source.FontSizePoints.HasValue Then target.FontSizePoints = source.FontSizePoints
            If Not String.IsNullOrWhiteSpace(source.FontName) Then target.FontName = source.FontName
            If source.Bold.HasValue Then target.Bold = source.Bold
            If source.Italic.HasValue Then target.Italic = source.Italic
            If source.Underline.HasValue Then target.Underline = source.Underline
        End Sub

        ''' <summary>
        ''' Reads paragraph-level style properties, converting twip values to points by dividing by
        ''' 20. Each value stays Nothing when the file omits it, so CopyStyleInfo can tell "not set"
        ''' from zero.
        ''' </summary>
        Private Shared Sub ApplyStyleParagraphProperties(pPr As XElement, styleInfo As StyleDefinition)
            If pPr Is Nothing Then Return

            Dim outlineLevel As Integer
            If Integer.TryParse(GetWordAttributeValue(pPr.Element(WordMlNs + Global.App.Strings.StringTable.eI()), WordMlNs + Global.App.Strings.StringTable.aB()), outlineLevel) Then
                styleInfo.OutlineLevel = outlineLevel
            End If

            styleInfo.Alignment = ConvertAlignment(GetWordAttributeValue(pPr.Element(WordMlNs + Global.App.Strings.StringTable.eJ()), WordMlNs + Global.App.Strings.StringTable.aB()))

            Dim spacingElement As XElement = pPr.Element(WordMlNs + Global.App.Strings.StringTable.eL())
            ' For example, a spacing-before of 240 twips becomes 12 points.
            styleInfo.SpacingBeforePoints = ReadTwipAttribute(spacingElement, WordMlNs + Global.App.Strings.StringTable.eM())
            styleInfo.SpacingAfterPoints = ReadTwipAttribute(spacingElement, WordMlNs + Global.App.Strings.StringTable.eO())

            Dim indentElement As XElement = pPr.Element(WordMlNs + Global.App.Strings.StringTable.eP())
            styleInfo.LeftIndentPoints = ReadTwipAttribute(indentElement, WordMlNs + Global.App.Strings.StringTable.BZ())
            If Not styleInfo.LeftIndentPoints.HasValue Then styleInfo.LeftIndentPoints = ReadTwipAttribute(indentElement, WordMlNs + Global.App.Strings.StringTable.eR())
            styleInfo.RightIndentPoints = ReadTwipAttribute(indentElement, WordMlNs + Global.App.Strings.StringTable.gV())
            If Not styleInfo.RightIndentPoints.HasValue Then styleInfo.RightIndentPoints = ReadTwipAttribute(indentElement, WordMlNs + Global.App.Strings.StringTable.eS())

            styleInfo.FirstLineIndentPoints = ReadTwipAttribute(indentElement, WordMlNs + Global.App.Strings.StringTable.eU())
            ' A hanging indent replaces any first-line indent with its negative: 360 twips hanging
            ' becomes a first-line indent of -18 points, even if a first-line value was also
            ' given.
            Dim styleHangingIndentPoints As Single? = ReadTwipAttribute(indentElement, WordMlNs + Global.App.Strings.StringTable.eV())
            If styleHangingIndentPoints.HasValue Then
                styleInfo.FirstLineIndentPoints = -styleHangingIndentPoints.Value
            End If
        End Sub

        ''' <summary>
        ''' Reads the run-level defaults of a style. Each property is assigned even when its element
        ''' is missing, in which case it is Nothing and means "inherit".
        ''' </summary>
        Private Shared Sub ApplyStyleRunProperties(rPr As XElement, styleInfo As StyleDefinition)
            If rPr Is Nothing Then Return

            styleInfo.FontSizePoints = ReadFontSize(rPr.Element(WordMlNs + Global.App.Strings.StringTable.eX()))
            styleInfo.FontName = ReadFontName(rPr.Element(WordMlNs + Global.App.Strings.StringTable.eY()))
            styleInfo.Bold = ReadBooleanProperty(rPr.Element(WordMlNs + Global.App.Strings.StringTable.fA()))
            styleInfo.Italic = ReadBooleanProperty(rPr.Element(WordMlNs + Global.App.Strings.StringTable.fB()))
            styleInfo.Underline = ReadUnderlineProperty(rPr.Element(WordMlNs + Global.App.Strings.StringTable.fD()))
        End Sub

        ''' <summary>
        ''' Builds one DocxParagraph. Values are layered in order: resolved paragraph style first,
        ''' then the paragraph's own properties. Runs are then read one run element at a time, and
        ''' each run's formatting starts from the paragraph defaults. Exceptions propagate to the
        ''' caller, which falls back to ParagraphFromPlainText.
        ''' </summary>
        Private Shared Function ReadParagraph(paragraphEl As XElement, styleMap As Dictionary(Of String, StyleDefinition), images As Dictionary(Of String, DocxImage), hyperlinkTargetMap As Dictionary(Of String, String)) As DocxParagraph
            Dim paragraph As New DocxParagraph()

            Dim pPr As XElement = paragraphEl.Element(WordMlNs + Global.App.Strings.StringTable.aA())
            Dim styleId As String = GetWordAttributeValue(If(pPr Is Nothing, Nothing, pPr.Element(WordMlNs + Global.App.Strings.StringTable.dA())), WordMlNs + Global.App.Strings.StringTable.aB())
            Dim styleInfo As StyleDefinition = Nothing
            If Not String.IsNullOrWhiteSpace(styleId) Then
                styleMap.TryGetValue(styleId, styleInfo)
            End If

            paragraph.StyleId = styleId
            ' Without a known style, the paragraph keeps DocxParagraph's own defaults. With one,
            ' unset spacing and indents become 0 and an unset font size becomes 11 points.
            If styleInfo IsNot Nothing Then
                paragraph.StyleName = styleInfo.Name
                paragraph.Alignment = styleInfo.Alignment

                paragraph.SpacingBeforePoints = If(styleInfo.SpacingBeforePoints, 0F)
                paragraph.SpacingAfterPoints = If(styleInfo.SpacingAfterPoints, 0F)
                paragraph.LeftIndentPoints = If(styleInfo.LeftIndentPoints, 0F)
                paragraph.RightIndentPoints = If(styleInfo.RightIndentPoints, 0F)
                paragraph.FirstLineIndentPoints = If(styleInfo.FirstLineIndentPoints, 0F)
                paragraph.DefaultFontSizePoints = If(styleInfo.FontSizePoints, 11F)
                paragraph.DefaultFontName = styleInfo.FontName
                paragraph.DefaultBold = If(styleInfo.Bold, False)
                paragraph.DefaultItalic = If(styleInfo.Italic, False)
                paragraph.DefaultUnderline = If(styleInfo.Underline, False)
            End If

            ' The heading level comes from GetHeadingLevel, not from the TOC level logic.
            ' IsHeading1 is what DetectFirstPageParagraphCount later uses for its fallback
            ' boundary.
            paragraph.HeadingLevel = GetHeadingLevel(styleId, pPr, styleMap)
            paragraph.IsHeading1 = paragraph.HeadingLevel = 1
            paragraph.PageBreakBefore = pPr IsNot Nothing AndAlso pPr.Element(WordMlNs + Global.App.Strings.StringTable.fE()) IsNot Nothing
            paragraph.PageBreakAfter = ContainsPageBreak(paragraphEl)

            ' Bookmark names are kept once each, compared case-insensitively. Blank names and the
            ' name equal to StringTable.fH() are skipped.
            For Each bookmarkEl As XElement In paragraphEl.Descendants(WordMlNs + Global.App.Strings.StringTable.fG())
                Dim bookmarkName As String = GetWordAttributeValue(bookmarkEl, WordMlNs + Global.App.Strings.StringTable.eD())
                If Not String.IsNullOrWhiteSpace(bookmarkName) AndAlso _
                    Not bookmarkName.Equals(Global.App.Strings.StringTable.fH(), StringComparison.OrdinalIgnoreCase) AndAlso _
                    Not paragraph.BookmarkNames.Any(Function(name As String) _
                        name.Equals(bookmarkName, StringComparison.OrdinalIgnoreCase)) Then
                    paragraph.BookmarkNames.Add(bookmarkName)
                End If
            Next

            ' Direct alignment replaces the style's alignment only when ConvertAlignment
            ' recognizes it. An unknown value becomes empty and leaves the style value in place.
            Dim alignment As String = ConvertAlignment(GetWordAttributeValue(If(pPr Is Nothing, Nothing, pPr.Element(WordMlNs + Global.App.Strings.StringTable.eJ())), WordMlNs + Global.App.Strings.StringTable.aB()))
            If Not String.IsNullOrWhiteSpace(alignment) Then paragraph.Alignment = alignment

            Dim spacingElement As XElement = If(pPr Is Nothing, Nothing, pPr.Element(WordMlNs + Global.App.Strings.StringTable.eL()))
            Dim paragraphSpacingBeforePoints As Single? = ReadTwipAttribute(spacingElement, WordMlNs + Global.App.Strings.StringTable.eM())
            Dim paragraphSpacingAfterPoints As Single? = ReadTwipAttribute(spacingElement, WordMlNs + Global.App.Strings.StringTable.eO())
            If paragraphSpacingBeforePoints.HasValue Then paragraph.SpacingBeforePoints = paragraphSpacingBeforePoints.Value
            If paragraphSpacingAfterPoints.HasValue Then paragraph.SpacingAfterPoints = paragraphSpacingAfterPoints.Value

            Dim indentElement As XElement = If(pPr Is Nothing, Nothing, pPr.Element(WordMlNs + Global.App.Strings.StringTable.eP()))
            Dim paragraphLeftIndentPoints As Single? = ReadTwipAttribute(indentElement, WordMlNs + Global.App.Strings.StringTable.BZ())
            If Not paragraphLeftIndentPoints.HasValue Then paragraphLeftIndentPoints = ReadTwipAttribute(indentElement, WordMlNs + Global.App.Strings.StringTable.eR())
            Dim paragraphRightIndentPoints As Single? = ReadTwipAttribute(indentElement, WordMlNs + Global.App.Strings.StringTable.gV())
            If Not paragraphRightIndentPoints.HasValue Then paragraphRightIndentPoints = ReadTwipAttribute(indentElement, WordMlNs + Global.App.Strings.StringTable.eS())
            Dim paragraphFirstLineIndentPoints As Single? = ReadTwipAttribute(indentElement, WordMlNs + Global.App.Strings.StringTable.eU())
            Dim paragraphHangingIndentPoints As Single? = ReadTwipAttribute(indentElement, WordMlNs + Global.App.Strings.StringTable.eV())
            If paragraphLeftIndentPoints.HasValue Then paragraph.LeftIndentPoints = paragraphLeftIndentPoints.Value
            If paragraphRightIndentPoints.HasValue Then paragraph.RightIndentPoints = paragraphRightIndentPoints.Value
            If paragraphFirstLineIndentPoints.HasValue Then paragraph.FirstLineIndentPoints = paragraphFirstLineIndentPoints.Value
            ' The direct hanging indent is applied last, so when a paragraph gives both first-line
            ' and hanging values, the negative hanging value wins.
            If paragraphHangingIndentPoints.HasValue Then paragraph.FirstLineIndentPoints = -paragraphHangingIndentPoints.Value

            ' Run elements are taken from all descendants, so runs nested inside link or ruby
            ' containers are reached too. Runs under a StringTable.fK() ancestor, and runs
            ' containing fM() or fN() elements, are skipped completely.
            For Each runEl As XElement In paragraphEl.Descendants(WordMlNs + Global.App.Strings.StringTable.fJ())
                If runEl.Ancestors(WordMlNs + Global.App.Strings.StringTable.fK()).Any() OrElse _
                   runEl.Descendants(WordMlNs + Global.App.Strings.StringTable.fM()).Any() OrElse _
                   runEl.Descendants(WordMlNs + Global.App.Strings.StringTable.fN()).Any() Then Continue For

                ' A note reference becomes a run with empty text that carries the note kind and
                ' id. The label is filled in later by ResolveDocxNoteLabels. The footnote check
                ' comes first, so a run holding both kinds of reference is treated as a footnote.
                Dim footnoteReference As XElement = _
                    runEl.Descendants(WordMlNs + Global.App.Strings.StringTable.dP()).FirstOrDefault()
                If footnoteReference IsNot Nothing Then
                    Dim noteRun As DocxRun = ReadRun(runEl, String.Empty, paragraph, styleMap)
                    noteRun.NoteKind = Global.App.Strings.StringTable.aL()
                    noteRun.NoteId = GetWordAttributeValue(footnoteReference, WordMlNs + Global.App.Strings.StringTable.BG())
                    ApplyRunHyperlinkTarget(noteRun, runEl, hyperlinkTargetMap)
                    paragraph.Runs.Add(noteRun)
                Else
                    Dim endnoteReference As XElement = _
                        runEl.Descendants(WordMlNs + Global.App.Strings.StringTable.aR()).FirstOrDefault()
                    If endnoteReference IsNot Nothing Then
                        Dim noteRun As DocxRun = ReadRun(runEl, String.Empty, paragraph, styleMap)
                        noteRun.NoteKind = Global.App.Strings.StringTable.aN()
                        noteRun.NoteId = GetWordAttributeValue(endnoteReference, _
                            WordMlNs + Global.App.Strings.StringTable.BG())
                        ApplyRunHyperlinkTarget(noteRun, runEl, hyperlinkTargetMap)
                        paragraph.Runs.Add(noteRun)
                    Else
                        ' Each drawing in the run becomes its own image run, added before any text
                        ' run from the same element. Drawings that ResolveEmbeddedImage cannot
                        ' match are dropped here without notice.
                        For Each drawingEl As XElement In runEl.Descendants(WordMlNs + Global.App.Strings.StringTable.aP())
                            Dim imageRun As DocxRun = ResolveEmbeddedImage(drawingEl, images)
                            If imageRun IsNot Nothing Then paragraph.Runs.Add(imageRun)
                        Next
                        ' Runs inside ruby are handled as a group. Runs in the ruby-text part are
                        ' skipped. Only the first run of the base container emits a run, holding
                        ' the whole container's text and the ruby text, and it uses that first
                        ' run's formatting. The other base runs add nothing, so the base text is
                        ' not duplicated.
                        Dim rubyEl As XElement = runEl.Ancestors(WordMlNs + Global.App.Strings.StringTable.hG()).FirstOrDefault()
                        If rubyEl IsNot Nothing Then
                            If Not runEl.Ancestors(WordMlNs + Global.App.Strings.StringTable.fP()).Any() Then
                                Dim rubyContainer As XElement = _
                                    runEl.Ancestors(WordMlNs + Global.App.Strings.StringTable.fQ()).FirstOrDefault()
                                If rubyContainer IsNot Nothing Then
                                    Dim firstBaseRun As XElement = _
                                        rubyContainer.Descendants(WordMlNs + Global.App.Strings.StringTable.fJ()).FirstOrDefault()
                                    ' ReferenceEquals holds only for the first run found in
                                    ' document order within the container, so exactly one run per
                                    ' ruby group gets through.
                                    If firstBaseRun IsNot Nothing AndAlso ReferenceEquals(runEl, firstBaseRun) Then
                                        Dim groupText As String = ExtractRunsText(rubyContainer)
                                        If groupText.Length <> 0 Then
                                            Dim rubyTextElement As XElement = rubyEl.Element(WordMlNs + Global.App.Strings.StringTable.fP())
                                            If rubyTextElement Is Nothing Then
                                                rubyTextElement = rubyEl.Descendants(WordMlNs + Global.App.Strings.StringTable.fP()).FirstOrDefault()
                                            End If
                                            Dim groupRubyText As String = _
                                                ExtractRunsText(rubyTextElement)
                                            Dim rubyRun As DocxRun = ReadRun(runEl, groupText, paragraph, styleMap)
                                            rubyRun.RubyText = groupRubyText
                                            ApplyRunHyperlinkTarget(rubyRun, runEl, hyperlinkTargetMap)
                                            paragraph.Runs.Add(rubyRun)
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' A run whose text comes out empty, for example one holding only a
                            ' drawing, adds no text run.
                            Dim runText As String = GetRunElementText(runEl)
                            If runText.Length <> 0 Then
                                Dim normalRun As DocxRun = ReadRun(runEl, runText, paragraph, styleMap)
                                ApplyRunHyperlinkTarget(normalRun, runEl, hyperlinkTargetMap)
                                paragraph.Runs.Add(normalRun)
                            End If
                        End If
                    End If
                End If
            Next

            Return paragraph
        End Function

        ''' <summary>
        ''' Formatting is layered as paragraph defaults, then the character style named in the run
        ''' properties, then direct run properties, so the most specific source wins. runText is
        ''' passed in because note and ruby runs supply their own text.
        ''' </summary>
        Private Shared Function ReadRun(runEl As XElement, runText As String, paragraph As DocxParagraph, styleMap As Dictionary(Of String, StyleDefinition)) As DocxRun
            Dim run As New DocxRun()
            run.Text = runText

            run.Bold = paragraph.DefaultBold
            run.Italic = paragraph.DefaultItalic
            run.Underline = paragraph.DefaultUnderline
            run.FontSizePoints = paragraph.DefaultFontSizePoints
            run.FontName = paragraph.DefaultFontName

            ' A character style id not found in styleMap is ignored, and the run keeps the
            ' paragraph defaults.
            Dim rPr As XElement = runEl.Element(WordMlNs + Global.App.Strings.StringTable.eG())
            Dim styleId As String = GetWordAttributeValue(If(rPr Is Nothing, Nothing, rPr.Element(WordMlNs + Global.App.Strings.StringTable.fS())), WordMlNs + Global.App.Strings.StringTable.aB())
            If Not String.IsNullOrWhiteSpace(styleId) Then
                Dim styleInfo As StyleDefinition = Nothing
                If styleMap.TryGetValue(styleId, styleInfo) AndAlso styleInfo IsNot Nothing Then
                    ApplyRunStyleInfo(run, styleInfo)
                End If
            End If

            ApplyRunProperties(run, rPr)
            Return run
        End Function

        ''' <summary>
        ''' Joins GetRunElementText over every run descendant, so tabs and breaks are converted the
        ''' same way as in ordinary runs. A Nothing container gives an empty string.
        ''' </summary>
        Private Shared Function ExtractRunsText(textContainer As XElement) As String
            If textContainer Is Nothing Then Return String.Empty

            Dim builder As New StringBuilder()
            For Each runEl As XElement In textContainer.Descendants(WordMlNs + Global.App.Strings.StringTable.fJ())
                builder.Append(GetRunElementText(runEl))
            Next
            Return builder.ToString()
        End Function

        ''' <summary>
        ''' Only values the style sets overwrite the run; unset nullable fields and blank font names
        ''' leave the paragraph defaults in place.
        ''' </summary>
        Private Shared Sub ApplyRunStyleInfo(run As DocxRun, styleInfo As StyleDefinition)
            If styleInfo.FontSizePoints.HasValue Then run.FontSizePoints = styleInfo.FontSizePoints.Value
            If Not String.IsNullOrWhiteSpace(styleInfo.FontName) Then run.FontName = styleInfo.FontName
            If styleInfo.Bold.HasValue Then run.Bold = styleInfo.Bold.Value
            If styleInfo.Italic.HasValue Then run.Italic = styleInfo.Italic.Value
            If styleInfo.Underline.HasValue Then run.Underline = styleInfo.Underline.Value
        End Sub

        ''' <summary>run 単位のフォント・サイズ等を反映する。styleMap より直接指定を優先する。</summary>
        Private Shared Sub ApplyRunProperties(run As DocxRun, rPr As XElement)
            ' A run with no properties element keeps the values from the paragraph defaults and
            ' the character style unchanged.
            If rPr Is Nothing Then Return
            Dim runFontSizePoints As Single? = ReadFontSize(rPr.Element(WordMlNs + Global.App.Strings.StringTable.eX()))
            If runFontSizePoints.HasValue Then run.FontSizePoints = runFontSizePoints.Value
            Dim runFontName As String = ReadFontName(rPr.Element(WordMlNs + Global.App.Strings.StringTable.eY()))
            If Not String.IsNullOrWhiteSpace(runFontName) Then run.FontName = runFontName
            Dim runBold As Boolean? = ReadBooleanProperty(rPr.Element(WordMlNs + Global.App.Strings.StringTable.fA()))
            Dim runItalic As Boolean? = ReadBooleanProperty(rPr.Element(WordMlNs + Global.App.Strings.StringTable.fB()))
            Dim runUnderline As Boolean? = ReadUnderlineProperty(rPr.Element(WordMlNs + Global.App.Strings.StringTable.fD()))
            If runBold.HasValue Then run.Bold = runBold.Value
            If runItalic.HasValue Then run.Italic = runItalic.Value
            If runUnderline.HasValue Then run.Underline = runUnderline.Value
        End Sub

        ''' <summary>
        ''' Flattens a table into the paragraph list row by row. Only paragraphs that are direct
        ''' children of a cell are read, so tables nested inside a cell are not read. Rows get no
        ''' separator of their own.
        ''' </summary>
        Private Shared Sub ReadTableParagraphs(tableEl As XElement, paragraphs As List(Of DocxParagraph), styleMap As Dictionary(Of String, StyleDefinition), images As Dictionary(Of String, DocxImage), hyperlinkTargetMap As Dictionary(Of String, String), ByRef fallbackParagraphCount As Integer)
            For Each rowEl As XElement In tableEl.Elements(WordMlNs + Global.App.Strings.StringTable.fT())
                Dim isFirstCellInRow As Boolean = True
                For Each cellEl As XElement In rowEl.Elements(WordMlNs + Global.App.Strings.StringTable.fV())
                    ' Between cells of one row, a paragraph holding the StringTable.fW() text is
                    ' inserted. A row of two cells with one paragraph each adds three paragraphs:
                    ' cell, separator, cell.
                    If Not isFirstCellInRow Then
                        Dim separatorParagraph As New DocxParagraph()
                        separatorParagraph.Runs.Add(New DocxRun() With {
                            .Text = Global.App.Strings.StringTable.fW()
                        })
                        paragraphs.Add(separatorParagraph)
                    End If
                    ' Each cell paragraph falls back to plain text on failure, and the failure is
                    ' added to the caller's counter through the ByRef parameter.
                    For Each paragraphEl As XElement In cellEl.Elements(WordMlNs + Global.App.Strings.StringTable.Z())
                        Try
                            paragraphs.Add(ReadParagraph(paragraphEl, styleMap, images, hyperlinkTargetMap))
                        Catch
                            paragraphs.Add(ParagraphFromPlainText(paragraphEl))
                            fallbackParagraphCount += 1
                        End Try
                    Next
                    isFirstCellInRow = False
                Next
            Next
        End Sub

        ''' <summary>
        ''' Fallback used when ReadParagraph throws. It keeps the joined text as a single
        ''' unformatted run and nothing else, apart from the page-break flag.
        ''' </summary>
        Private Shared Function ParagraphFromPlainText(paragraphEl As XElement) As DocxParagraph
            Dim paragraph As New DocxParagraph()
            If paragraphEl Is Nothing Then Return paragraph
            Dim textBuilder As New StringBuilder()
            For Each textEl As XElement In paragraphEl.Descendants(WordMlNs + Global.App.Strings.StringTable.hF())
                textBuilder.Append(textEl.Value)
            Next
            If textBuilder.Length > 0 Then paragraph.Runs.Add(New DocxRun() With {.Text = textBuilder.ToString()})
            ' The page-break flag is kept so that a failed paragraph still marks the first-page
            ' boundary for DetectFirstPageParagraphCount.
            paragraph.PageBreakAfter = ContainsPageBreak(paragraphEl)
            Return paragraph
        End Function

        ''' <summary>
        ''' Converts only direct children of a run element, in order. Text is appended as is. Tabs
        ''' become StringTable.fY(). Breaks become character 10, except those of the
        ''' StringTable.gB() type, which ContainsPageBreak treats as a page break and which add
        ''' nothing here. Other unlisted children are ignored.
        ''' </summary>
        Private Shared Function GetRunElementText(runEl As XElement) As String
            Dim sb As New StringBuilder()
            For Each child As XElement In runEl.Elements()
                If child.Name = WordMlNs + Global.App.Strings.StringTable.hF() Then
                    sb.Append(child.Value)
                ElseIf child.Name = WordMlNs + Global.App.Strings.StringTable.dY() Then
                    sb.Append(Global.App.Strings.StringTable.fY())
                ElseIf child.Name = WordMlNs + Global.App.Strings.StringTable.fZ() Then
                    If Not GetWordAttributeValue(child, WordMlNs + Global.App.Strings.StringTable.eT()).Equals( _
                        Global.App.Strings.StringTable.gB(), StringComparison.OrdinalIgnoreCase) Then
                        sb.Append(ControlChars.Lf)
                    End If
                ElseIf child.Name = WordMlNs + Global.App.Strings.StringTable.gC() Then
                    sb.Append(ControlChars.Lf)
                ElseIf child.Name = WordMlNs + Global.App.Strings.StringTable.gE() Then
                    sb.Append(Global.App.Strings.StringTable.gF())
                ElseIf child.Name = WordMlNs + Global.App.Strings.StringTable.gH() Then
                    ' A StringTable.gH() child becomes character code 173, and a gE() child
                    ' becomes the gF() text.
                    sb.Append(Convert.ToChar(173))
                End If
            Next
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' True when any descendant break has the StringTable.gB() type, or when any gI() element
        ''' is present. The result sets PageBreakAfter on both read and fallback paragraphs.
        ''' </summary>
        Private Shared Function ContainsPageBreak(paragraphEl As XElement) As Boolean
            For Each br As XElement In paragraphEl.Descendants(WordMlNs + Global.App.Strings.StringTable.fZ())
                If GetWordAttributeValue(br, WordMlNs + Global.App.Strings.StringTable.eT()).Equals( _
                    Global.App.Strings.StringTable.gB(), StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            ' Word の自動分割ページは型付き w:br として保存されないため別経路で検出する。
            Return paragraphEl.Descendants(WordMlNs + Global.App.Strings.StringTable.gI()).Any()
        End Function

        ''' <summary>
        ''' Returns how many leading paragraphs make up the first page, or 0 when no boundary can be
        ''' found. A break before paragraph i (for i &gt; 0) gives i, and a break inside paragraph i
        ''' gives i + 1. For example, with a break inside paragraph 2, the result is 3.
        ''' </summary>
        Private Shared Function DetectFirstPageParagraphCount(paragraphs As List(Of DocxParagraph), ByRef boundaryWasFallback As Boolean) As Integer
            boundaryWasFallback = False
            For i As Integer = 0 To paragraphs.Count - 1
                Dim currentParagraph As DocxParagraph = paragraphs(i)
                ' PageBreakBefore on the very first paragraph is ignored, because it would give an
                ' empty first page. The first matching paragraph ends the scan.
                If i > 0 AndAlso currentParagraph.PageBreakBefore Then Return i
                If currentParagraph.PageBreakAfter Then Return i + 1
            Next

            ' Fallback scan up to and including the first level-1 heading. It records whether any
            ' paragraph in that range, the heading itself included, matches
            ' IsTitleStyleParagraph.
            Dim firstHeading1Index As Integer = -1
            Dim hasTitleParagraph As Boolean = False
            For i As Integer = 0 To paragraphs.Count - 1
                If IsTitleStyleParagraph(paragraphs(i)) Then hasTitleParagraph = True
                If paragraphs(i).IsHeading1 Then
                    firstHeading1Index = i
                    Exit For
                End If
            Next
            ' The heading's index becomes the boundary only when such a paragraph was seen and the
            ' heading is not the first paragraph. For example, paragraphs [title-style,
            ' text, Heading1] give 2 with the fallback flag set. Otherwise the result is 0.
            If hasTitleParagraph AndAlso firstHeading1Index > 0 Then
                boundaryWasFallback = True
                Return firstHeading1Index
            End If
            Return 0
        End Function

        ''' <summary>
        ''' True when the normalized style id or style name equals one of four fixed keys: aG(),
        ''' gK(), gL() or gN().
        ''' </summary>
        Private Shared Function IsTitleStyleParagraph(paragraph As DocxParagraph) As Boolean
            Dim styleId As String = NormalizeWordStyleKey(paragraph.StyleId)
            Dim styleName As String = NormalizeWordStyleKey(paragraph.StyleName)
            Return styleId = Global.App.Strings.StringTable.aG() OrElse styleId = Global.App.Strings.StringTable.gK() OrElse _
                   styleId = Global.App.Strings.StringTable.gL() OrElse styleId = Global.App.Strings.StringTable.gN() OrElse _
                   styleName = Global.App.Strings.StringTable.aG() OrElse styleName = Global.App.Strings.StringTable.gK() OrElse _
                   styleName = Global.App.Strings.StringTable.gL() OrElse styleName = Global.App.Strings.StringTable.gN()
        End Function

        ''' <summary>
        ''' Resolves the body heading level in priority order: the paragraph's own outline level,
        ''' the style id as a name, the style's outline level, then the style's name. Outline levels
        ''' 0..2 map to levels 1..3, so outline 1 gives level 2. Outline levels outside 0..2 are
        ''' skipped and later checks are tried.
        ''' </summary>
        Private Shared Function GetHeadingLevel(styleId As String, pPr As XElement, styleMap As Dictionary(Of String, StyleDefinition)) As Integer
            Dim outlineLevel As Integer
            ' A direct outline level outranks everything else, including a style id that maps to a
            ' different level.
            If Integer.TryParse(GetWordAttributeValue(If(pPr Is Nothing, Nothing, pPr.Element(WordMlNs + Global.App.Strings.StringTable.eI())), WordMlNs + Global.App.Strings.StringTable.aB()), outlineLevel) AndAlso outlineLevel >= 0 AndAlso outlineLevel <= 2 Then
                Return outlineLevel + 1
            End If

            If Not String.IsNullOrWhiteSpace(styleId) Then
                Dim levelFromStyleId As Integer = GetHeadingLevelByName(NormalizeWordStyleKey(styleId))
                If levelFromStyleId > 0 Then Return levelFromStyleId

                Dim styleInfo As StyleDefinition = Nothing
                If styleMap.TryGetValue(styleId, styleInfo) AndAlso styleInfo IsNot Nothing Then
                    If styleInfo.OutlineLevel.HasValue AndAlso styleInfo.OutlineLevel.Value >= 0 AndAlso styleInfo.OutlineLevel.Value <= 2 Then Return styleInfo.OutlineLevel.Value + 1
                    Dim levelFromStyleName As Integer = GetHeadingLevelByName(NormalizeWordStyleKey(styleInfo.Name))
                    If levelFromStyleName > 0 Then Return levelFromStyleName
                End If
            End If

            Return 0
        End Function

        ''' <summary>
        ''' Exact comparison against normalized keys, two per level, so callers must pass the value
        ''' through NormalizeWordStyleKey first. Anything else is 0, meaning not a heading.
        ''' </summary>
        Private Shared Function GetHeadingLevelByName(styleName As String) As Integer
            Select Case styleName
                Case Global.App.Strings.StringTable.gO(), Global.App.Strings.StringTable.gQ()
                    Return 1
                Case Global.App.Strings.StringTable.gR(), Global.App.Strings.StringTable.gT()
                    Return 2
                Case Global.App.Strings.StringTable.gU(), Global.App.Strings.StringTable.gW()
                    Return 3
                Case Else
                    Return 0
            End Select
        End Function

        ''' <summary>
        ''' Makes style ids and names comparable by removing the BC(), fW(), gX() and gF() strings
        ''' and lowercasing with the invariant culture. Blank input gives an empty string, so
        ''' callers can compare without null checks.
        ''' </summary>
        Private Shared Function NormalizeWordStyleKey(value As String) As String
            If String.IsNullOrWhiteSpace(value) Then Return String.Empty
            Return value.Replace(Global.App.Strings.StringTable.BC(), String.Empty).Replace(Global.App.Strings.StringTable.fW(), String.Empty).Replace(Global.App.Strings.StringTable.gX(), String.Empty).Replace(Global.App.Strings.StringTable.gF(), String.Empty).ToLowerInvariant()
        End Function

        ''' <summary>
        ''' Maps an alignment value, lowercased, onto one of three outputs. Several input spellings
        ''' share each output. Unrecognized values return an empty string, which ReadParagraph
        ''' treats as "no direct alignment".
        ''' </summary>
        Private Shared Function ConvertAlignment(value As String) As String
            If String.IsNullOrWhiteSpace(value) Then Return String.Empty

            Select Case value.ToLowerInvariant()
                Case Global.App.Strings.StringTable.CA()
                    Return Global.App.Strings.StringTable.CA()
                Case Global.App.Strings.StringTable.gV(), Global.App.Strings.StringTable.eS()
                    Return Global.App.Strings.StringTable.eS()
                Case Global.App.Strings.StringTable.BZ(), Global.App.Strings.StringTable.eR(), Global.App.Strings.StringTable.gY(), Global.App.Strings.StringTable.CB()
                    Return Global.App.Strings.StringTable.eR()
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Tries three font attributes in fixed order, gZ(), then CC(), then hA(), and returns the
        ''' first non-blank one. If none is set, the result is an empty string, so the caller keeps
        ''' the inherited font.
        ''' </summary>
        Private Shared Function ReadFontName(rFontsElement As XElement) As String
            If rFontsElement Is Nothing Then Return String.Empty

            Dim fontName As String = GetWordAttributeValue(rFontsElement, WordMlNs + Global.App.Strings.StringTable.gZ())
            If String.IsNullOrWhiteSpace(fontName) Then fontName = GetWordAttributeValue(rFontsElement, WordMlNs + Global.App.Strings.StringTable.CC())
            If String.IsNullOrWhiteSpace(fontName) Then fontName = GetWordAttributeValue(rFontsElement, WordMlNs + Global.App.Strings.StringTable.hA())
            Return fontName
        End Function

        ''' <summary>
        ''' Sizes are stored in half-points: "24" becomes 12 points. Parsing uses the invariant
        ''' culture, so the result does not depend on the machine's decimal separator. An unparsable
        ''' value returns Nothing, meaning "inherit".
        ''' </summary>
        Private Shared Function ReadFontSize(szElement As XElement) As Single?
            If szElement Is Nothing Then Return Nothing

            Dim halfPoints As Single
            If Single.TryParse(GetWordAttributeValue(szElement, WordMlNs + Global.App.Strings.StringTable.aB()), NumberStyles.Float, CultureInfo.InvariantCulture, halfPoints) Then
                Return halfPoints / 2F
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Converts twips to points by dividing by 20, so "567" becomes 28.35. A missing parent
        ''' element or an unparsable value gives Nothing, which callers treat as "not set", not as
        ''' zero.
        ''' </summary>
        Private Shared Function ReadTwipAttribute(parent As XElement, attributeName As XName) As Single?
            If parent Is Nothing Then Return Nothing

            Dim twipValue As Single
            If Single.TryParse(GetWordAttributeValue(parent, attributeName), NumberStyles.Float, CultureInfo.InvariantCulture, twipValue) Then
                Return twipValue / 20F
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Tri-state toggle. A missing element gives Nothing, meaning inherit. An element present
        ''' with no value gives True. Only the CD(), hB() and CE() values give False; any other
        ''' value counts as True.
        ''' </summary>
        Private Shared Function ReadBooleanProperty(element As XElement) As Boolean?
            If element Is Nothing Then Return Nothing

            Dim value As String = GetWordAttributeValue(element, WordMlNs + Global.App.Strings.StringTable.aB())
            If String.IsNullOrEmpty(value) Then Return True
            If value.Equals(Global.App.Strings.StringTable.CD(), StringComparison.OrdinalIgnoreCase) OrElse value.Equals(Global.App.Strings.StringTable.hB(), StringComparison.OrdinalIgnoreCase) OrElse value.Equals(Global.App.Strings.StringTable.CE(), StringComparison.OrdinalIgnoreCase) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' A missing element gives Nothing. Only the hC(), CD() and hB() values give False. Every
        ''' other value, including an absent one (the empty string matches none of them), gives
        ''' True.
        ''' </summary>
        Private Shared Function ReadUnderlineProperty(element As XElement) As Boolean?
            If element Is Nothing Then Return Nothing

            Dim value As String = GetWordAttributeValue(element, WordMlNs + Global.App.Strings.StringTable.aB())
            If value.Equals(Global.App.Strings.StringTable.hC(), StringComparison.OrdinalIgnoreCase) OrElse value.Equals(Global.App.Strings.StringTable.CD(), StringComparison.OrdinalIgnoreCase) OrElse value.Equals(Global.App.Strings.StringTable.hB(), StringComparison.OrdinalIgnoreCase) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Never returns Nothing: a missing parent or attribute gives an empty string, so callers
        ''' can call Equals, IndexOf or TryParse on the result directly.
        ''' </summary>
        Private Shared Function GetWordAttributeValue(parent As XElement, attributeName As XName) As String
            If parent Is Nothing Then Return String.Empty

            Dim attribute As XAttribute = parent.Attribute(attributeName)
            Return If(attribute Is Nothing, String.Empty, attribute.Value)
        End Function

        ''' <summary>
        ''' "0", negative numbers and non-numbers all return the default; only values of 1 and above
        ''' are taken.
        ''' </summary>
        Private Shared Function ParsePositiveInteger(value As String, defaultValue As Integer) As Integer
            Dim parsed As Integer

            If Integer.TryParse(value, parsed) AndAlso parsed > 0 Then Return parsed
            Return defaultValue
        End Function

        Private Shared Function ParseNonNegativeInteger(value As String, defaultValue As Integer) As Integer
            Dim parsed As Integer

            If Integer.TryParse(value, parsed) AndAlso parsed >= 0 Then Return parsed
            Return defaultValue
        End Function

        ''' <summary>
        ''' Style values after parsing or inheritance resolution. Nullable members mean "not set by
        ''' this style", and CopyStyleInfo relies on that distinction.
        ''' </summary>
        Private NotInheritable Class StyleDefinition

            ''' <summary>
            ''' String members start as empty, not Nothing, so normalization and blank checks on
            ''' them can never meet a null reference.
            ''' </summary>
            Public Sub New()
                StyleId = String.Empty
                Name = String.Empty
                BasedOn = String.Empty
                Alignment = String.Empty
                FontName = String.Empty
            End Sub

            Public Property StyleId As String
            Public Property Name As String
            Public Property BasedOn As String
            ''' <summary>
            ''' Stored as read from the file. GetHeadingLevel uses only values 0 to 2 and ignores
            ''' the rest.
            ''' </summary>
            Public Property OutlineLevel As Integer?
            Public Property Alignment As String
            Public Property SpacingBeforePoints As Single?
            Public Property SpacingAfterPoints As Single?
            Public Property LeftIndentPoints As Single?
            Public Property RightIndentPoints As Single?
            Public Property FirstLineIndentPoints As Single?
            Public Property FontSizePoints As Single?
            Public Property FontName As String
            Public Property Bold As Boolean?
            Public Property Italic As Boolean?
            Public Property Underline As Boolean?

            ''' <summary>
            ''' Member-by-member copy of every property. Used when a BasedOn cycle is found, so the
            ''' caller gets a separate object rather than the raw map entry.
            ''' </summary>
            Public Function Clone() As StyleDefinition
                Return New StyleDefinition() With {
                    .StyleId = StyleId,
                    .Name = Name,
                    .BasedOn = BasedOn,
                    .OutlineLevel = OutlineLevel,
                    .Alignment = Alignment,
                    .SpacingBeforePoints = SpacingBeforePoints,
                    .SpacingAfterPoints = SpacingAfterPoints,
                    .LeftIndentPoints = LeftIndentPoints,
                    .RightIndentPoints = RightIndentPoints,
                    .FirstLineIndentPoints = FirstLineIndentPoints,
                    .FontSizePoints = FontSizePoints,
                    .FontName = FontName,
                    .Bold = Bold,
                    .Italic = Italic,
                    .Underline = Underline
                }
            End Function

        End Class

    End Class

End Namespace
