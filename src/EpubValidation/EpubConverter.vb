Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports App.Strings
Imports WordToVerticalEpub

Namespace EpubValidation
''' <summary>
''' Turns a Word document into a packaged EPUB and returns either a result describing the written
''' file or a blocked result when the free character limit is exceeded. ConvertDocxToEpub drives the
''' flow: it validates options, reads the book, optionally cuts off or generates a title page, then
''' builds sections, table-of-contents entries and notes before anything is written. The section
''' list is the shared backbone: CreateSections assigns the heading anchors and file names that
''' CreateTocEntries, CreateNoteSections and the page builders all use to form hrefs, so it must run
''' first. CreateEpubFile writes each entry from string builders into a temporary file, which is
''' validated and only then moved or swapped into place. All members are shared, and the only state
''' the class holds is one UTF-8 encoder.
''' </summary>
Friend NotInheritable Class EpubConverter
    ''' <summary>
    ''' Encoding shared by every text entry; it emits no byte-order mark, so each XML or XHTML entry
    ''' begins directly with its own text.
    ''' </summary>
    Private Shared ReadOnly Utf8NoBom As New UTF8Encoding(encoderShouldEmitUTF8Identifier:=False)

    ''' <summary>
    ''' Private constructor, so the class can't be instantiated and is used only through its shared
    ''' members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Runs the whole conversion. Every failure other than the free limit is thrown. Progress is
    ''' optional and is reported at fixed percentages: 3, 5, 18 (only with a Word first-page title),
    ''' 25, 40, 82 and 100.
    ''' </summary>
    Public Shared Function ConvertDocxToEpub(options As ConversionOptions, progress As IProgress(Of ConversionProgress)) As ConversionResult
        ' Runs first so bad paths and conflicting options fail before the document is opened; it
        ' also creates the output directory as a side effect.
        ValidateForBuild(options)
        progress?.Report(New ConversionProgress(3, StringTable.GetString218()))

        ' The count is taken before the full read, so an over-limit free conversion stops without
        ' parsing the book.
        Dim sourceCharacterCount = DocxCharCounter.CountCharacters(options.DocxPath)
        ' Free use allows at most 15000 characters: 15000 passes and 15001 is blocked. The block
        ' is returned rather than thrown, carrying the count and a message, and no output file is
        ' created or touched.
        If Not options.IsProLicensed AndAlso sourceCharacterCount > 15000 Then
            ' Both numbers are formatted with the same format string from the table so the limit
            ' and the count read alike.
            Dim blockMessage = StringTable.GetString219() &
                (15000).ToString(StringTable.GetString220()) &
                StringTable.GetString221() &
                sourceCharacterCount.ToString(StringTable.GetString220()) &
                StringTable.GetString222()
            Return New ConversionResult With {
                .SourceCharacterCount = sourceCharacterCount,
                .WasBlockedByFreeLimit = True,
                .BlockMessage = blockMessage
            }
        End If

        progress?.Report(New ConversionProgress(5, StringTable.GetString223()))
        ' sourceBook keeps the notes, Word TOC entries and warnings for the whole run; bodyBook
        ' may become a reduced copy holding only body paragraphs, which is why the TOC and note
        ' steps below are given sourceBook.
        Dim sourceBook = DocxBookReader.ReadDocxBook(options.DocxPath)
        Dim titlePagePng As Byte() = Nothing
        Dim titlePageLabel As String = String.Empty
        Dim bodyBook As DocxBook = sourceBook

        ' The two title-page modes are exclusive (ValidateForBuild rejects both together); with
        ' neither, titlePagePng stays Nothing and no title-page entries are written.
        If options.UseWordFirstPageAsTitlePage Then
            progress?.Report(New ConversionProgress(18, StringTable.GetString224()))
            ' A count of zero or less means no first-page boundary is known, so there is nothing
            ' to cut off as a title page.
            If sourceBook.FirstPageParagraphCount <= 0 Then
                Throw New InvalidDataException(StringTable.GetString225())
            End If

            ' Example: with a count of 3 and 20 paragraphs, paragraphs 0 to 2 become the title
            ' image and label, and paragraphs 3 to 19 form the body.
            Dim titleParagraphs = sourceBook.Paragraphs.Take(sourceBook.FirstPageParagraphCount).ToList()
            titlePagePng = ParagraphPageRenderer.RenderParagraphsPng(sourceBook.PageLayout, titleParagraphs, False)
            ' Blank paragraphs are dropped before joining, so the label holds only visible text,
            ' joined with a separator from the table.
            titlePageLabel = String.Join(StringTable.GetString108(), titleParagraphs.Select(Function(paragraph) paragraph.PlainText()).Where(Function(text) Not String.IsNullOrWhiteSpace(text)))
            ' The new book copies only PageLayout and the body paragraphs; the warning added below
            ' goes to sourceBook, whose warnings are the ones reported in the result.
            bodyBook = New DocxBook With {
                .PageLayout = sourceBook.PageLayout
            }
            bodyBook.Paragraphs.AddRange(sourceBook.Paragraphs.Skip(sourceBook.FirstPageParagraphCount))
            ' A document that is entirely title page is rejected here, since CreateSections would
            ' otherwise throw a less specific error for an empty book.
            If bodyBook.Paragraphs.Count = 0 Then
                Throw New InvalidDataException(StringTable.GetString226())
            End If

            ' The boundary was estimated rather than found, so the split is kept but flagged to
            ' the user.
            If sourceBook.FirstPageBoundaryWasFallback Then
                sourceBook.Warnings.Add(StringTable.GetString227())
            End If
        ElseIf options.CreateTitlePage Then
            Dim displayTitle = options.Title
            Dim displaySubtitle = options.Subtitle
            Dim displayAuthor = options.Author
            ' Kanji numerals are applied only to the shown strings; options.Title and
            ' options.Author stay unchanged and are what the package metadata uses.
            If options.ConvertNumbersToKanji Then
                displayTitle = DocxRunFormatter.ToKanjiNumerals(displayTitle)
                displaySubtitle = DocxRunFormatter.ToKanjiNumerals(displaySubtitle)
                displayAuthor = DocxRunFormatter.ToKanjiNumerals(displayAuthor)
            End If

            titlePagePng = TitlePageRenderer.RenderTitlePng(displayTitle, displaySubtitle, displayAuthor)
            ' titlePageLabel becomes the title, then a separator and the trimmed subtitle when one
            ' is given, then another table separator and the author; it becomes the alt text of
            ' the title image on the title page.
            titlePageLabel = displayTitle
            If Not String.IsNullOrWhiteSpace(displaySubtitle) Then
                titlePageLabel &= StringTable.GetString108() & displaySubtitle.Trim()
            End If
            titlePageLabel &= StringTable.GetString228() & displayAuthor
        End If

        progress?.Report(New ConversionProgress(25, StringTable.GetString229()))
        ' Order matters: CreateSections assigns HeadingAnchor values that both CreateTocEntries
        ' and CreateNoteSections read when building hrefs.
        Dim sections = CreateSections(bodyBook, options)
        Dim tocSource = String.Empty
        ' tocSource is filled by reference to say which path produced the entries; the count is
        ' kept for the result.
        Dim tocEntries = CreateTocEntries(sections, sourceBook, options, tocSource)
        Dim tocEntryCount = tocEntries.Count
        ' Besides collecting notes, this numbers them and rewrites hyperlink targets on runs,
        ' changing the section paragraphs before any XHTML is generated.
        Dim noteSections = CreateNoteSections(sections, sourceBook)

        progress?.Report(New ConversionProgress(40, StringTable.GetString230()))
        Dim outputDirectory = Path.GetDirectoryName(Path.GetFullPath(options.OutputPath))
        Dim outputFileName = Path.GetFileName(options.OutputPath)
        ' The temporary file sits beside the output so the final move or File.Replace stays on one
        ' volume; the fresh GUID keeps the name unique, which matters because CreateEpubFile opens
        ' it with FileMode.CreateNew.
        Dim temporaryPath = Path.Combine(outputDirectory, StringTable.GetString10() & outputFileName & StringTable.GetString10() & Guid.NewGuid().ToString(StringTable.GetString231()) & StringTable.GetString232())
        Dim backupPath = String.Empty

        Try
            CreateEpubFile(temporaryPath, options, sections, tocEntries, titlePagePng, titlePageLabel, noteSections)
            progress?.Report(New ConversionProgress(82, StringTable.GetString233()))

            ' The package is checked before the output path is touched, so an invalid build never
            ' replaces an existing file; the throw below lands in the cleanup path.
            Dim packageValidation = EpubValidator.Validate(temporaryPath)
            If Not packageValidation.IsValid Then
                Throw New InvalidDataException(StringTable.GetString234() & String.Join(StringTable.GetString235(), packageValidation.Messages))
            End If

            ' Checked again because the output file may have appeared since ValidateForBuild ran.
            If File.Exists(options.OutputPath) Then
                If Not options.AllowOverwrite Then
                    Throw New IOException(StringTable.GetString236())
                End If

                ' File.Replace swaps the new file in and keeps the old one at a GUID-suffixed
                ' backup path; True tells it to ignore metadata merge errors.
                backupPath = options.OutputPath & StringTable.GetString237() & Guid.NewGuid().ToString(StringTable.GetString231())
                File.Replace(temporaryPath, options.OutputPath, backupPath, True)
                ' Removing the backup is best effort; a failure leaves a stray backup but doesn't
                ' fail a conversion that has already succeeded.
                Try
                    If File.Exists(backupPath) Then
                        File.Delete(backupPath)
                    End If
                Catch
                End Try
            Else
                ' File.Move throws if a file appeared at the target in the meantime, and that
                ' lands in the cleanup path below.
                File.Move(temporaryPath, options.OutputPath)
            End If

            progress?.Report(New ConversionProgress(100, StringTable.GetString238()))
            Dim result = New ConversionResult() With {
                .OutputPath = options.OutputPath,
                .SectionCount = sections.Count,
                .TocEntryCount = tocEntryCount,
                .TocSource = tocSource,
                .SourceCharacterCount = sourceCharacterCount
            }
            ' sourceBook's warnings include those added by the reader and by the title-page, TOC
            ' and note steps; validation messages are copied even when the package was valid.
            result.Warnings.AddRange(sourceBook.Warnings)
            result.ValidationMessages.AddRange(packageValidation.Messages)
            Return result
        Catch
            ' On any failure the temporary file is removed; errors while deleting are swallowed so
            ' the original exception is the one that surfaces.
            If File.Exists(temporaryPath) Then
                Try
                    File.Delete(temporaryPath)
                Catch
                End Try
            End If

            ' If File.Replace had already moved the old output to the backup and the output is now
            ' missing, the backup is moved back so the user keeps their previous file.
            If Not String.IsNullOrWhiteSpace(backupPath) AndAlso File.Exists(backupPath) AndAlso Not File.Exists(options.OutputPath) Then
                Try
                    File.Move(backupPath, options.OutputPath)
                Catch
                End Try
            End If

            ' A bare Throw rethrows the original exception with its stack trace intact.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Checks options in a fixed order and throws on the first problem found, using argument,
    ''' file-not-found or IO exceptions depending on the kind of problem.
    ''' </summary>
    Private Shared Sub ValidateForBuild(options As ConversionOptions)
        If options Is Nothing Then
            Throw New ArgumentNullException(StringTable.GetString239())
        End If

        If Not File.Exists(options.DocxPath) Then
            Throw New FileNotFoundException(StringTable.GetString240(), options.DocxPath)
        End If

        ' The source extension is compared with a table value without regard to case.
        If Not options.DocxPath.EndsWith(StringTable.GetString241(), StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException(StringTable.GetString242())
        End If

        If String.IsNullOrWhiteSpace(options.Title) Then
            Throw New ArgumentException(StringTable.GetString243())
        End If

        If String.IsNullOrWhiteSpace(options.Author) Then
            Throw New ArgumentException(StringTable.GetString244())
        End If

        If String.IsNullOrWhiteSpace(options.OutputPath) Then
            Throw New ArgumentException(StringTable.GetString245())
        End If

        If Not options.OutputPath.EndsWith(StringTable.GetString246(), StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException(StringTable.GetString247())
        End If

        ' Early refusal to overwrite; ConvertDocxToEpub checks again right before writing.
        If File.Exists(options.OutputPath) AndAlso Not options.AllowOverwrite Then
            Throw New IOException(StringTable.GetString248())
        End If

        ' These option pairs are mutually exclusive, so later formatting calls never see both
        ' flags of a pair set to True.
        If options.CreateTitlePage AndAlso options.UseWordFirstPageAsTitlePage Then
            Throw New ArgumentException(StringTable.GetString249())
        End If

        If options.AutoShortAsciiTcy AndAlso options.ConvertNumbersToKanji Then
            Throw New ArgumentException(StringTable.GetString250())
        End If

        ' A blank cover path means no cover; otherwise the file must exist and carry one of three
        ' table extensions, the same values AddCoverEntry maps to media types.
        If Not String.IsNullOrWhiteSpace(options.CoverPath) Then
            If Not File.Exists(options.CoverPath) Then
                Throw New FileNotFoundException(StringTable.GetString251(), options.CoverPath)
            End If

            Dim coverExtension = Path.GetExtension(options.CoverPath).ToLowerInvariant()
            If coverExtension <> StringTable.GetString131() AndAlso coverExtension <> StringTable.GetString132() AndAlso coverExtension <> StringTable.GetString129() Then
                Throw New ArgumentException(StringTable.GetString252())
            End If
        End If

        ' GetFullPath resolves a relative path against the current directory; GetDirectoryName
        ' returns Nothing for a root path, which the blank check also catches.
        Dim outputDirectory = Path.GetDirectoryName(Path.GetFullPath(options.OutputPath))
        If String.IsNullOrWhiteSpace(outputDirectory) Then
            Throw New ArgumentException(StringTable.GetString253())
        End If

        ' Creates the directory when missing and does nothing when it exists; this happens even if
        ' the conversion is later blocked by the free limit.
        Directory.CreateDirectory(outputDirectory)
    End Sub

    ''' <summary>
    ''' Splits paragraphs into sections and numbers anchors. Example with splitting on: [text, text,
    ''' H1 A, text, H1 B] gives section 1 with the two leading paragraphs as front matter, section 2
    ''' starting at A, and section 3 starting at B; with neither split option all five land in
    ''' section 1.
    ''' </summary>
    Private Shared Function CreateSections(book As DocxBook, options As ConversionOptions) As List(Of EpubSection)
        Dim sections As New List(Of EpubSection)()
        Dim current As EpubSection = Nothing
        ' nextNumber advances only when a section is pushed, so ids and file names run 1, 2, 3
        ' without gaps.
        Dim nextNumber = 1
        Dim nextAnchorNumber = 1

        ' Both flags scan the whole book first because the leading section's title, TOC flag and
        ' front-matter flag depend on headings that come later.
        Dim hasHeading1 = book.Paragraphs.Any(Function(paragraph) paragraph.HeadingLevel = 1)
        Dim hasTocHeadings = book.Paragraphs.Any(Function(paragraph) paragraph.HeadingLevel >= 1 AndAlso paragraph.HeadingLevel <= 3)
        For Each paragraph In book.Paragraphs
            ' AndAlso binds tighter than OrElse, so a paragraph gets an anchor if it is a level 1
            ' to 3 heading or carries any bookmark. Anchors count up across the whole book in
            ' document order, so each is unique.
            If paragraph.HeadingLevel >= 1 AndAlso paragraph.HeadingLevel <= 3 OrElse paragraph.BookmarkNames.Count > 0 Then
                paragraph.HeadingAnchor = StringTable.GetString254() & nextAnchorNumber.ToString(StringTable.GetString255(), System.Globalization.CultureInfo.InvariantCulture)
                nextAnchorNumber += 1
            End If

            ' A level-1 heading opens a new section when either splitting or the heading TOC is
            ' on; otherwise it falls to the branch below and stays in the current section.
            If paragraph.HeadingLevel = 1 AndAlso (options.SplitAtHeading1 OrElse options.CreateTocFromHeading1) Then
                ' The finished section is pushed before the new one starts; the heading itself
                ' becomes the first paragraph of the new section.
                If current IsNot Nothing AndAlso current.Paragraphs.Count > 0 Then
                    sections.Add(current)
                    nextNumber += 1
                End If

                ' A blank heading falls back to a numbered title from the table; IncludeInToc
                ' follows the TOC option.
                current = New EpubSection() With {
                    .Id = String.Format(StringTable.GetString256(), nextNumber),
                    .FileName = String.Format(StringTable.GetString257(), nextNumber),
                    .Title = If(String.IsNullOrWhiteSpace(paragraph.PlainText()), String.Format(StringTable.GetString258(), nextNumber), paragraph.PlainText()),
                    .IncludeInToc = options.CreateTocFromHeading1,
                    .IsFrontMatter = False
                }
                current.Paragraphs.Add(paragraph)
            Else
                ' Paragraphs before the first split form a leading section: it is front matter
                ' when a level-1 heading exists anywhere, and it is listed in the TOC only when
                ' the book has no level 1 to 3 headings at all.
                If current Is Nothing Then
                    current = New EpubSection() With {
                        .Id = String.Format(StringTable.GetString256(), nextNumber),
                        .FileName = String.Format(StringTable.GetString257(), nextNumber),
                        .Title = If(hasTocHeadings, If(hasHeading1, StringTable.GetString260(), StringTable.GetString259()), StringTable.GetString259()),
                        .IncludeInToc = Not hasTocHeadings,
                        .IsFrontMatter = hasHeading1
                    }
                End If

                current.Paragraphs.Add(paragraph)
            End If
        Next

        ' The last open section is flushed after the loop, since only a following heading pushes
        ' sections inside it.
        If current IsNot Nothing AndAlso current.Paragraphs.Count > 0 Then
            sections.Add(current)
        End If

        ' Reached only when the book has no paragraphs, since every created section receives a
        ' paragraph immediately.
        If sections.Count = 0 Then
            Throw New InvalidDataException(StringTable.GetString261())
        End If

        Return sections
    End Function

    ''' <summary>
    ''' Builds TOC entries and reports through tocSource which path produced them: it stays empty
    ''' when the TOC option is off, takes one table value when Word's own TOC was used, and another
    ''' for the heading scan or its single-entry fallback.
    ''' </summary>
    Private Shared Function CreateTocEntries(sections As List(Of EpubSection), book As DocxBook, options As ConversionOptions, ByRef tocSource As String) As List(Of EpubTocEntry)
        Dim entries As New List(Of EpubTocEntry)()
        tocSource = String.Empty
        If Not options.CreateTocFromHeading1 Then
            Return entries
        End If

        ' Word's TOC is used only when requested and present; each of its entries is mapped to a
        ' paragraph first by bookmark, then by title.
        If options.PreferWordToc AndAlso book IsNot Nothing AndAlso book.WordTocEntries.Count > 0 Then
            Dim locator = New Dictionary(Of String, SectionParagraphPair)(StringComparer.OrdinalIgnoreCase)
            Dim headingLocator = New Dictionary(Of String, List(Of SectionParagraphPair))(StringComparer.OrdinalIgnoreCase)

            For Each section In sections
                For Each paragraph In section.Paragraphs
                    ' Only anchored paragraphs can be link targets; CreateSections anchors every
                    ' heading and every bookmarked paragraph.
                    If String.IsNullOrWhiteSpace(paragraph.HeadingAnchor) Then
                        Continue For
                    End If

                    Dim target = New SectionParagraphPair(section, paragraph)
                    For Each bookmarkName In paragraph.BookmarkNames
                        ' The first paragraph holding a bookmark name wins; later duplicates are
                        ' ignored, and names match without regard to case.
                        If Not String.IsNullOrWhiteSpace(bookmarkName) AndAlso Not locator.ContainsKey(bookmarkName) Then
                            locator(bookmarkName) = target
                        End If
                    Next

                    If paragraph.HeadingLevel >= 1 AndAlso paragraph.HeadingLevel <= 3 Then
                        ' Headings are grouped by normalized title in document order, so a
                        ' repeated title keeps a list of every paragraph that uses it.
                        Dim normalizedTitle = NormalizeTocKey(paragraph.PlainText())
                        If normalizedTitle.Length > 0 Then
                            Dim targets As List(Of SectionParagraphPair) = Nothing
                            If Not headingLocator.TryGetValue(normalizedTitle, targets) Then
                                targets = New List(Of SectionParagraphPair)()
                                headingLocator(normalizedTitle) = targets
                            End If

                            targets.Add(target)
                        End If
                    End If
                Next
            Next

            ' Counts how many Word entries have already used each title, so repeated titles map to
            ' successive headings.
            Dim headingCursor As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            Dim unresolved = 0
            For Each wordEntry In book.WordTocEntries
                Dim resolved As SectionParagraphPair = Nothing
                ' An explicit bookmark target is tried before any title match.
                If Not String.IsNullOrWhiteSpace(wordEntry.TargetBookmark) Then
                    locator.TryGetValue(wordEntry.TargetBookmark, resolved)
                End If

                If resolved Is Nothing Then
                    Dim normalizedTitle = NormalizeTocKey(wordEntry.Title)
                    If normalizedTitle.Length > 0 Then
                        Dim targets As List(Of SectionParagraphPair) = Nothing
                        ' Example: two headings share one title; the first Word entry with that
                        ' title maps to the first heading, the second to the second, and a third
                        ' reuses the second because the index is clamped to the last target.
                        If headingLocator.TryGetValue(normalizedTitle, targets) AndAlso targets.Count > 0 Then
                            Dim currentIndex = 0
                            headingCursor.TryGetValue(normalizedTitle, currentIndex)
                            If currentIndex >= targets.Count Then
                                currentIndex = targets.Count - 1
                            End If

                            resolved = targets(currentIndex)
                            headingCursor(normalizedTitle) = currentIndex + 1
                        End If
                    End If
                End If

                ' Entries that match neither way are skipped and counted for the warning below.
                If resolved Is Nothing Then
                    unresolved += 1
                    Continue For
                End If

                ' The Word entry keeps its own title; its level is clamped to 1 to 3 (0 becomes 1,
                ' 5 becomes 3), and the href is the section file, a table separator, then the
                ' paragraph anchor.
                entries.Add(New EpubTocEntry() With {
                    .Title = wordEntry.Title,
                    .Level = Math.Max(1, Math.Min(3, wordEntry.Level)),
                    .Href = resolved.Section.FileName & StringTable.GetString262() & resolved.Paragraph.HeadingAnchor
                })
            Next

            ' At least one resolved entry means Word's TOC is used; a partial match adds a warning
            ' with the number that were dropped.
            If entries.Count > 0 Then
                tocSource = StringTable.GetString263()
                If unresolved > 0 Then
                    book.Warnings.Add(StringTable.GetString264() & unresolved.ToString(System.Globalization.CultureInfo.InvariantCulture) & StringTable.GetString265())
                End If

                Return entries
            End If

            ' None resolved, so a warning is added and the heading scan below runs instead.
            book.Warnings.Add(StringTable.GetString266())
        End If

        ' Heading scan: level 1 to 3 paragraphs with an anchor and non-blank text, in section and
        ' paragraph order, each keeping its own level.
        For Each section In sections
            For Each paragraph In section.Paragraphs
                If paragraph.HeadingLevel >= 1 AndAlso paragraph.HeadingLevel <= 3 AndAlso Not String.IsNullOrWhiteSpace(paragraph.HeadingAnchor) Then
                    Dim title = paragraph.PlainText()
                    If Not String.IsNullOrWhiteSpace(title) Then
                        entries.Add(New EpubTocEntry() With {
                            .Title = title,
                            .Level = paragraph.HeadingLevel,
                            .Href = section.FileName & StringTable.GetString262() & paragraph.HeadingAnchor
                        })
                    End If
                End If
            Next
        Next

        ' With no usable headings, one level-1 entry points at the first section file with no
        ' anchor, so the TOC page and navigation document are never empty while sections exist.
        If entries.Count = 0 AndAlso sections.Count > 0 Then
            entries.Add(New EpubTocEntry() With {
                .Title = sections(0).Title,
                .Level = 1,
                .Href = sections(0).FileName
            })
        End If

        ' Both the heading scan and its fallback report the same source value.
        tocSource = StringTable.GetString267()
        Return entries
    End Function

    ''' <summary>
    ''' Builds a lookup key by dropping every whitespace and control character and keeping the rest
    ''' unchanged; case is ignored by the dictionaries that use it. Example: " Chapter 1" plus a tab
    ''' becomes "Chapter1". Blank input gives an empty key, which callers skip.
    ''' </summary>
    Private Shared Function NormalizeTocKey(value As String) As String
        If String.IsNullOrWhiteSpace(value) Then
            Return String.Empty
        End If

        Dim builder As New StringBuilder()
        For Each character In value
            If Char.IsWhiteSpace(character) OrElse Char.IsControl(character) Then
                Continue For
            End If

            builder.Append(character)
        Next

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Numbers the notes that are actually referenced, links each reference to its note and back,
    ''' resolves internal hyperlinks in body and note text, and returns the notes in order of first
    ''' reference; notes never referenced are left out.
    ''' </summary>
    Private Shared Function CreateNoteSections(sections As List(Of EpubSection), book As DocxBook) As List(Of DocxNote)
        ' Maps each bookmark name to its section file plus separator plus the name itself, with
        ' the first section holding a name winning; GetVerticalXhtml writes every bookmark name
        ' into its paragraph, which these hrefs target.
        Dim anchors = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each section In sections
            For Each paragraph In section.Paragraphs
                For Each bookmarkName In paragraph.BookmarkNames
                    If Not String.IsNullOrWhiteSpace(bookmarkName) AndAlso Not anchors.ContainsKey(bookmarkName) Then
                        anchors(bookmarkName) = section.FileName & StringTable.GetString262() & bookmarkName
                    End If
                Next
            Next
        Next

        ' Notes are keyed by kind and id joined with a table separator, so a footnote and an
        ' endnote sharing an id stay apart; the first note with a key wins, and a missing book
        ' yields no notes.
        Dim notesById = New Dictionary(Of String, DocxNote)(StringComparer.OrdinalIgnoreCase)
        If book IsNot Nothing Then
            For Each note In book.Notes
                Dim key = note.Kind & StringTable.GetString268() & note.Id
                If Not notesById.ContainsKey(key) Then
                    notesById(key) = note
                End If
            Next
        End If
        Dim outputNotes = New List(Of DocxNote)()
        Dim includedNoteIds = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Separate counters let footnotes and endnotes each number from 1.
        Dim footnoteNumber = 0
        Dim endnoteNumber = 0
        Dim referenceNumber = 0
        Dim unresolvedHyperlinkCount = 0

        For Each section In sections
            For Each paragraph In section.Paragraphs
                For Each run In paragraph.Runs
                    ' Hyperlinks are resolved for every run, not only note references, before the
                    ' note check skips the rest.
                    ResolveHyperlinkTarget(run, anchors, unresolvedHyperlinkCount, section.FileName)
                    If Not run.IsNoteReference Then
                        Continue For
                    End If

                    Dim lookupKey = run.NoteKind & StringTable.GetString268() & run.NoteId
                    Dim note As DocxNote = Nothing
                    ' A reference to an unknown note is skipped and gets no target id; it doesn't
                    ' use up a reference number.
                    If Not notesById.TryGetValue(lookupKey, note) OrElse note Is Nothing Then
                        Continue For
                    End If

                    ' EpubId is set once, at the first reference, so a note referenced three times
                    ' keeps one number. A kind equal to the endnote table value counts in the
                    ' endnote sequence; any other kind counts as a footnote.
                    If String.IsNullOrWhiteSpace(note.EpubId) Then
                        If run.NoteKind.Equals(StringTable.GetString78(), StringComparison.OrdinalIgnoreCase) Then
                            endnoteNumber += 1
                            note.EpubId = StringTable.GetString269() & endnoteNumber.ToString(System.Globalization.CultureInfo.InvariantCulture)
                        Else
                            footnoteNumber += 1
                            note.EpubId = StringTable.GetString270() & footnoteNumber.ToString(System.Globalization.CultureInfo.InvariantCulture)
                        End If
                    End If

                    ' Every reference gets its own id, numbered 1, 2, 3 across both kinds, but a
                    ' note's back link keeps only the location of its first reference.
                    referenceNumber += 1
                    run.NoteTargetId = note.EpubId
                    run.NoteReferenceId = StringTable.GetString271() & referenceNumber.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    If String.IsNullOrWhiteSpace(note.BackHref) Then
                        note.BackHref = section.FileName & StringTable.GetString262() & run.NoteReferenceId
                    End If

                    ' HashSet.Add returns False for a repeat, so each note is added once, at its
                    ' first reference.
                    If includedNoteIds.Add(lookupKey) Then
                        outputNotes.Add(note)
                    End If
                Next
            Next
        Next

        ' Hyperlinks inside note text are resolved after the loop, so only notes that reached the
        ' output are processed; they use a fixed file name from the table as their current file.
        For Each note In outputNotes
            For Each paragraph In note.Paragraphs
                For Each run In paragraph.Runs
                    ResolveHyperlinkTarget(run, anchors, unresolvedHyperlinkCount, StringTable.GetString272())
                Next
            Next
        Next

        ' One warning reports the combined count of unresolved links in body and note text.
        If book IsNot Nothing AndAlso unresolvedHyperlinkCount > 0 Then
            book.Warnings.Add(StringTable.GetString273() & unresolvedHyperlinkCount.ToString(System.Globalization.CultureInfo.InvariantCulture) & StringTable.GetString274())
        End If

        Return outputNotes
    End Function

    ''' <summary>
    ''' Sets ResolvedHyperlink for a run carrying an internal anchor. When the target lies in the
    ''' current file the file name is cut off: current file F and target F + separator + bm3 give
    ''' separator + bm3. Otherwise the full href is kept. An anchor not found leaves the run
    ''' unchanged and raises the count.
    ''' </summary>
    Private Shared Sub ResolveHyperlinkTarget(
        run As DocxRun,
        sectionFiles As Dictionary(Of String, String),
        ByRef unresolvedHyperlinkCount As Integer,
        currentSectionFileName As String)
        ' Runs without an anchor are ignored and not counted.
        If run Is Nothing OrElse String.IsNullOrWhiteSpace(run.HyperlinkAnchor) Then
            Return
        End If

        Dim resolvedHref As String = Nothing
        If sectionFiles IsNot Nothing AndAlso sectionFiles.TryGetValue(run.HyperlinkAnchor, resolvedHref) Then
            Dim currentPrefix = If(String.IsNullOrWhiteSpace(currentSectionFileName), String.Empty, currentSectionFileName & StringTable.GetString262())
            If currentPrefix.Length > 0 AndAlso resolvedHref.StartsWith(currentPrefix, StringComparison.OrdinalIgnoreCase) Then
                run.ResolvedHyperlink = resolvedHref.Substring(currentSectionFileName.Length)
                Return
            End If

            run.ResolvedHyperlink = resolvedHref
            Return
        End If

        unresolvedHyperlinkCount += 1
    End Sub

    ''' <summary>
    ''' Writes the archive at the temporary path; entries appear in the order of these calls. The
    ''' book id and modified time are fresh on every run, so two conversions of the same document
    ''' get different identifiers.
    ''' </summary>
    Private Shared Sub CreateEpubFile(epubPath As String, options As ConversionOptions, sections As List(Of EpubSection), tocEntries As List(Of EpubTocEntry), titlePagePng As Byte(), titlePageLabel As String, noteSections As List(Of DocxNote))
        Dim bookId = StringTable.GetString275() & Guid.NewGuid().ToString()
        Dim modified = DateTime.UtcNow.ToString(StringTable.GetString276(), System.Globalization.CultureInfo.InvariantCulture)

        ' FileMode.CreateNew throws if the file exists, so nothing is overwritten here. Disposing
        ' the archive writes the zip central directory, so the file is complete only after both
        ' Using blocks end, before EpubValidator reads it.
        Using outputStream As New FileStream(epubPath, FileMode.CreateNew, FileAccess.ReadWrite, FileShare.None)
            Using archive As New ZipArchive(outputStream, ZipArchiveMode.Create, leaveOpen:=False)
                ' Written first and uncompressed; its position and storage are fixed by the order
                ' of these calls, so it must stay the first entry.
                WriteTextEntry(archive, StringTable.GetString277(), StringTable.GetString278(), CompressionLevel.NoCompression)
                WriteTextEntry(archive, StringTable.GetString279(), GetContainerXml(), CompressionLevel.Optimal)
                WriteTextEntry(archive, StringTable.GetString280(), GetStyleSheet(), CompressionLevel.Optimal)
                ' The title page is written only for non-empty bytes; the same test is passed to
                ' GetPackageDocument so archive and manifest agree.
                If titlePagePng IsNot Nothing AndAlso titlePagePng.Length > 0 Then
                    WriteBinaryEntry(archive, StringTable.GetString281(), titlePagePng, CompressionLevel.Optimal)
                    WriteTextEntry(archive, StringTable.GetString282(), GetTitlePageXhtml(options, titlePageLabel), CompressionLevel.Optimal)
                End If

                ' The navigation document is always written; when the TOC option is off its entry
                ' list is empty.
                WriteTextEntry(archive, StringTable.GetString283(), GetNavXhtml(options, tocEntries), CompressionLevel.Optimal)
                ' The TOC page is written only with the heading TOC option, the same option that
                ' adds it to the manifest and spine.
                If options.CreateTocFromHeading1 Then
                    WriteTextEntry(archive, StringTable.GetString284(), GetTocXhtml(options, tocEntries), CompressionLevel.Optimal)
                End If

                ' Section file names come from CreateSections, placed under a folder prefix from
                ' the table.
                For Each section In sections
                    WriteTextEntry(archive, StringTable.GetString285() & section.FileName, GetVerticalXhtml(section, options), CompressionLevel.Optimal)
                Next

                ' The notes page exists only when at least one note was referenced.
                If noteSections IsNot Nothing AndAlso noteSections.Count > 0 Then
                    WriteTextEntry(archive, StringTable.GetString286(), GetNotesXhtml(noteSections, options), CompressionLevel.Optimal)
                End If

                ' Only images with a name and bytes are packed, once per file name; the same list
                ' feeds the manifest.
                Dim imageEntries = CollectImageEntries(sections)
                For Each imageEntry In imageEntries
                    WriteBinaryEntry(archive, StringTable.GetString287() & imageEntry.FileName, imageEntry.Data, CompressionLevel.Optimal)
                Next

                ' The cover is copied before the package document because its manifest item is
                ' needed there; the package document goes last because it lists everything else.
                Dim coverEntry = AddCoverEntry(archive, options.CoverPath)
                WriteTextEntry(archive, StringTable.GetString288(), GetPackageDocument(options, sections, imageEntries, bookId, modified, coverEntry, titlePagePng IsNot Nothing AndAlso titlePagePng.Length > 0, noteSections), CompressionLevel.Optimal)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Pairs a paragraph with the section that holds it, so a TOC entry can build its href from the
    ''' section file and the paragraph anchor.
    ''' </summary>
    Private NotInheritable Class SectionParagraphPair
        Public Sub New(sourceSection As EpubSection, sourceParagraph As DocxParagraph)
            Me.Section = sourceSection
            Me.Paragraph = sourceParagraph
        End Sub

        Public ReadOnly Property Section As EpubSection
        Public ReadOnly Property Paragraph As DocxParagraph
    End Class

    ''' <summary>
    ''' Returns a fixed container document built from table lines joined by Environment.NewLine; it
    ''' takes no input from the book.
    ''' </summary>
    Private Shared Function GetContainerXml() As String
        Return StringTable.GetString289() & Environment.NewLine &
               StringTable.GetString290() & Environment.NewLine &
               StringTable.GetString291() & Environment.NewLine &
               StringTable.GetString292() & Environment.NewLine &
               StringTable.GetString293() & Environment.NewLine &
               StringTable.GetString294()
    End Function

    ''' <summary>
    ''' Returns a fixed style sheet assembled line by line from the table, ending with a
    ''' trailing newline; one table line is used twice, and nothing depends on the book.
    ''' </summary>
    Private Shared Function GetStyleSheet() As String
        Return StringTable.GetString295() & Environment.NewLine &
               StringTable.GetString296() & Environment.NewLine &
               StringTable.GetString297() & Environment.NewLine &
               StringTable.GetString298() & Environment.NewLine &
               StringTable.GetString299() & Environment.NewLine &
               StringTable.GetString300() & Environment.NewLine &
               StringTable.GetString301() & Environment.NewLine &
               StringTable.GetString302() & Environment.NewLine &
               StringTable.GetString303() & Environment.NewLine &
               StringTable.GetString304() & Environment.NewLine &
               StringTable.GetString305() & Environment.NewLine &
               StringTable.GetString306() & Environment.NewLine &
               StringTable.GetString307() & Environment.NewLine &
               StringTable.GetString301() & Environment.NewLine &
               StringTable.GetString308() & Environment.NewLine &
               StringTable.GetString309() & Environment.NewLine &
               StringTable.GetString310() & Environment.NewLine &
               StringTable.GetString311() & Environment.NewLine &
               StringTable.GetString312() & Environment.NewLine &
               StringTable.GetString313() & Environment.NewLine &
               StringTable.GetString314() & Environment.NewLine &
               StringTable.GetString315() & Environment.NewLine &
               StringTable.GetString316() & Environment.NewLine &
               StringTable.GetString317() & Environment.NewLine &
               StringTable.GetString318() & Environment.NewLine &
               StringTable.GetString319() & Environment.NewLine &
               StringTable.GetString320() & Environment.NewLine &
               StringTable.GetString321() & Environment.NewLine &
               StringTable.GetString322() & Environment.NewLine &
               StringTable.GetString323() & Environment.NewLine &
               StringTable.GetString324() & Environment.NewLine &
               StringTable.GetString325() & Environment.NewLine &
               StringTable.GetString326() & Environment.NewLine &
               StringTable.GetString327() & Environment.NewLine &
               StringTable.GetString328() & Environment.NewLine &
               StringTable.GetString329() & Environment.NewLine &
               StringTable.GetString330() & Environment.NewLine &
               StringTable.GetString331() & Environment.NewLine &
               StringTable.GetString332() & Environment.NewLine &
               StringTable.GetString333() & Environment.NewLine &
               StringTable.GetString334() & Environment.NewLine &
               StringTable.GetString335() & Environment.NewLine &
               StringTable.GetString336() & Environment.NewLine &
               StringTable.GetString337() & Environment.NewLine &
               StringTable.GetString338() & Environment.NewLine
    End Function

    ''' <summary>
    ''' Builds the page written next to the title page bytes: the shared page head with the book
    ''' title and a type value, then a body labeled with titlePageLabel, or with the plain title
    ''' when titlePageLabel is blank; the label is HTML-encoded.
    ''' </summary>
    Private Shared Function GetTitlePageXhtml(options As ConversionOptions, titlePageLabel As String) As String
        Dim builder As New StringBuilder()
        AppendXhtmlHead(builder, options.Title, StringTable.GetString339())
        builder.AppendLine(StringTable.GetString340())
        builder.AppendLine(StringTable.GetString341())
        Dim imageAltText = If(String.IsNullOrWhiteSpace(titlePageLabel), options.Title, titlePageLabel)
        builder.Append(StringTable.GetString342()).Append(DocxRunFormatter.EncodeHtml(imageAltText)).AppendLine(StringTable.GetString343())
        builder.AppendLine(StringTable.GetString344())
        builder.AppendLine(StringTable.GetString345())
        builder.AppendLine(StringTable.GetString346())
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Builds the TOC page from the entries arranged into a tree, then closes it with the same
    ''' three lines the other pages use.
    ''' </summary>
    Private Shared Function GetTocXhtml(options As ConversionOptions, tocEntries As List(Of EpubTocEntry)) As String
        Dim builder As New StringBuilder()
        AppendXhtmlHead(builder, StringTable.GetString56(), Nothing)
        builder.AppendLine(StringTable.GetString347())
        builder.AppendLine(StringTable.GetString348())
        AppendTocList(builder, BuildTocTree(tocEntries), options)
        builder.AppendLine(StringTable.GetString344())
        builder.AppendLine(StringTable.GetString345())
        builder.AppendLine(StringTable.GetString346())
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' The top-level list opens with one table line and nested lists with another; both close with
    ''' the same line.
    ''' </summary>
    Private Shared Sub AppendTocList(builder As StringBuilder, nodes As List(Of TocNode), options As ConversionOptions)
        builder.AppendLine(StringTable.GetString349())
        For Each node In nodes
            AppendTocNode(builder, node, options)
        Next
        builder.AppendLine(StringTable.GetString350())
    End Sub

    Private Shared Sub AppendNestedTocList(builder As StringBuilder, nodes As List(Of TocNode), options As ConversionOptions)
        builder.AppendLine(StringTable.GetString351())
        For Each node In nodes
            AppendTocNode(builder, node, options)
        Next
        builder.AppendLine(StringTable.GetString350())
    End Sub

    ''' <summary>
    ''' Writes one entry as a link to its href, then its children. The title goes through FormatText
    ''' with both formatting options, unlike GetNavXhtml, which applies only kanji numerals and
    ''' encodes plain text.
    ''' </summary>
    Private Shared Sub AppendTocNode(builder As StringBuilder, node As TocNode, options As ConversionOptions)
        builder.Append(StringTable.GetString352()).Append(DocxRunFormatter.EncodeHtml(node.Entry.Href)).Append(StringTable.GetString353())
        builder.Append(DocxRunFormatter.FormatText(node.Entry.Title, options.AutoShortAsciiTcy, options.ConvertNumbersToKanji)).Append(StringTable.GetString354())
        If node.Children.Count > 0 Then
            AppendNestedTocList(builder, node.Children, options)
        End If
        builder.AppendLine(StringTable.GetString355())
    End Sub

    ''' <summary>
    ''' Renders one section page; each paragraph becomes one element whose tag, classes, anchor and
    ''' bookmark markers depend on its heading level, content and layout flags.
    ''' </summary>
    Private Shared Function GetVerticalXhtml(section As EpubSection, options As ConversionOptions) As String
        Dim builder As New StringBuilder()
        AppendXhtmlHead(builder, section.Title, Nothing)
        builder.AppendLine(StringTable.GetString356())

        For Each paragraph In section.Paragraphs
            ' Only levels 1 to 3 count as headings; paragraphs at any other level render as
            ' ordinary paragraphs.
            Dim isHeading = paragraph.HeadingLevel >= 1 AndAlso paragraph.HeadingLevel <= 3
            ' A heading never counts as image-only, even when it holds only images.
            Dim hasOnlyImages = Not isHeading AndAlso paragraph.HasOnlyImagesOrWhitespace()
            Dim tagName = StringTable.GetString50()
            If hasOnlyImages Then
                tagName = StringTable.GetString357()
            ElseIf isHeading Then
                ' The heading tag is a table prefix plus the level, so level 2 gives the prefix
                ' followed by 2.
                tagName = StringTable.GetString151() & paragraph.HeadingLevel.ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If

            Dim classNames As New List(Of String)()
            If hasOnlyImages Then
                classNames.Add(StringTable.GetString358())
            End If

            ' Alignment is compared against two table values exactly, with case mattering.
            If paragraph.Alignment = StringTable.GetString208() Then
                classNames.Add(StringTable.GetString359())
            End If

            If paragraph.Alignment = StringTable.GetString169() Then
                classNames.Add(StringTable.GetString360())
            End If

            ' The page-break class applies only to non-headings.
            If paragraph.PageBreakBefore AndAlso Not isHeading Then
                classNames.Add(StringTable.GetString361())
            End If

            If Not isHeading AndAlso paragraph.IsVisuallyEmpty() Then
                classNames.Add(StringTable.GetString362())
            End If

            builder.Append(StringTable.GetString363()).Append(tagName)
            If classNames.Count > 0 Then
                ' All classes go into one attribute, joined with a table separator.
                builder.Append(StringTable.GetString364()).Append(String.Join(StringTable.GetString108(), classNames)).Append(StringTable.GetString45())
            End If

            ' The anchor CreateSections assigned is written here; TOC hrefs point at it.
            If Not String.IsNullOrWhiteSpace(paragraph.HeadingAnchor) Then
                builder.Append(StringTable.GetString365()).Append(DocxRunFormatter.EncodeHtml(paragraph.HeadingAnchor)).Append(StringTable.GetString45())
            End If

            builder.Append(StringTable.GetString366())
            ' Each non-blank bookmark name gets its own marker, so hrefs built from bookmark names
            ' in CreateNoteSections have something to land on.
            For Each bookmarkName In paragraph.BookmarkNames
                If Not String.IsNullOrWhiteSpace(bookmarkName) Then
                    builder.Append(StringTable.GetString367()).Append(DocxRunFormatter.EncodeHtml(bookmarkName)).Append(StringTable.GetString368())
                End If
            Next

            ' A paragraph without runs gets filler content so the element isn't empty.
            If paragraph.Runs.Count = 0 Then
                builder.Append(StringTable.GetString369())
            Else
                For Each run In paragraph.Runs
                    ' Image runs become image elements; all other runs go through FormatRun with
                    ' the two formatting options.
                    If run.Image IsNot Nothing Then
                        builder.Append(GetImageXhtml(run.Image))
                    Else
                        builder.Append(DocxRunFormatter.FormatRun(run, options.AutoShortAsciiTcy, options.ConvertNumbersToKanji))
                    End If
                Next

                ' Runs that render as visually empty also get the filler.
                If paragraph.IsVisuallyEmpty() Then
                    builder.Append(StringTable.GetString369())
                End If
            End If

            ' Closes the element with the tag chosen above.
            builder.Append(StringTable.GetString370()).Append(tagName).AppendLine(StringTable.GetString366())
        Next

        builder.AppendLine(StringTable.GetString345())
        builder.AppendLine(StringTable.GetString346())
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Returns an image element, or an empty string when the image has no file name. Width is EMUs
    ''' divided by 9525: WidthEmu 952500 gives 100, formatted with a table format in the invariant
    ''' culture; zero or negative widths omit the width attribute.
    ''' </summary>
    Private Shared Function GetImageXhtml(image As DocxImage) As String
        If image Is Nothing OrElse String.IsNullOrWhiteSpace(image.FileName) Then
            Return String.Empty
        End If

        Dim builder As New StringBuilder()
        builder.Append(StringTable.GetString371()).Append(DocxRunFormatter.EncodeHtml(image.FileName)).Append(StringTable.GetString372())
        builder.Append(DocxRunFormatter.EncodeHtml(image.AltText)).Append(StringTable.GetString45())
        If image.WidthEmu > 0 Then
            Dim widthPixels = image.WidthEmu / 9525.0R
            If widthPixels > 0 Then
                builder.Append(StringTable.GetString373()).Append(widthPixels.ToString(StringTable.GetString374(), System.Globalization.CultureInfo.InvariantCulture)).Append(StringTable.GetString375())
            End If
        End If

        builder.Append(StringTable.GetString376())
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Builds the notes page: the footnote group first, then the endnote group, each only when
    ''' non-empty, keeping the order CreateNoteSections produced.
    ''' </summary>
    Private Shared Function GetNotesXhtml(noteSections As List(Of DocxNote), options As ConversionOptions) As String
        Dim builder As New StringBuilder()
        AppendXhtmlHead(builder, StringTable.GetString377(), Nothing)
        builder.AppendLine(StringTable.GetString378())

        Dim footnotes = noteSections.Where(Function(note) note.Kind.Equals(StringTable.GetString74(), StringComparison.OrdinalIgnoreCase)).ToList()
        Dim endnotes = noteSections.Where(Function(note) note.Kind.Equals(StringTable.GetString78(), StringComparison.OrdinalIgnoreCase)).ToList()
        If footnotes.Count > 0 Then
            AppendNoteSection(builder, footnotes, options, StringTable.GetString379())
        End If

        If endnotes.Count > 0 Then
            AppendNoteSection(builder, endnotes, options, StringTable.GetString380())
        End If

        builder.AppendLine(StringTable.GetString345())
        builder.AppendLine(StringTable.GetString346())
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Writes one group under its label. Each note's wrapper carries a kind class, an extra class
    ''' for footnotes only, and its EpubId; then the encoded label, each paragraph's text, and a
    ''' back link when BackHref was set.
    ''' </summary>
    Private Shared Sub AppendNoteSection(builder As StringBuilder, notes As List(Of DocxNote), options As ConversionOptions, sectionLabel As String)
        builder.Append(StringTable.GetString381()).Append(sectionLabel).AppendLine(StringTable.GetString353())
        For Each note In notes
            Dim noteClass = If(note.Kind.Equals(StringTable.GetString78(), StringComparison.OrdinalIgnoreCase), StringTable.GetString78(), StringTable.GetString74())
            Dim noteRoleClass = If(note.Kind.Equals(StringTable.GetString78(), StringComparison.OrdinalIgnoreCase), String.Empty, StringTable.GetString382())
            builder.Append(StringTable.GetString383()).Append(noteClass).Append(StringTable.GetString45()).Append(noteRoleClass).Append(StringTable.GetString384()).Append(DocxRunFormatter.EncodeHtml(note.EpubId)).AppendLine(StringTable.GetString353())
            builder.Append(StringTable.GetString385()).Append(DocxRunFormatter.EncodeHtml(note.Label)).AppendLine(StringTable.GetString386())
            For Each paragraph In note.Paragraphs
                builder.Append(StringTable.GetString387())
                For Each run In paragraph.Runs
                    ' Image runs inside notes are skipped; CollectImageEntries scans section runs
                    ' only, so note images would not be packed anyway.
                    If run.Image Is Nothing Then
                        builder.Append(DocxRunFormatter.FormatRun(run, options.AutoShortAsciiTcy, options.ConvertNumbersToKanji))
                    End If
                Next

                ' Visually empty note paragraphs get the same filler as body paragraphs.
                If paragraph.IsVisuallyEmpty() Then
                    builder.Append(StringTable.GetString369())
                End If

                builder.AppendLine(StringTable.GetString386())
            Next

            If Not String.IsNullOrWhiteSpace(note.BackHref) Then
                builder.Append(StringTable.GetString388()).Append(DocxRunFormatter.EncodeHtml(note.BackHref)).AppendLine(StringTable.GetString389())
            End If

            builder.AppendLine(StringTable.GetString390())
        Next

        builder.AppendLine(StringTable.GetString391())
    End Sub

    ''' <summary>
    ''' Gathers images from section runs in document order, keyed by file name without regard to
    ''' case; the first image with a name wins, and images with no bytes are skipped.
    ''' </summary>
    Private Shared Function CollectImageEntries(sections As List(Of EpubSection)) As List(Of DocxImage)
        Dim entries As New List(Of DocxImage)()
        Dim added As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each section In sections
            For Each paragraph In section.Paragraphs
                For Each run In paragraph.Runs
                    Dim image = run.Image
                    If image IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(image.FileName) AndAlso image.Data IsNot Nothing AndAlso image.Data.Length > 0 AndAlso added.Add(image.FileName) Then
                        entries.Add(image)
                    End If
                Next
            Next
        Next

        Return entries
    End Function

    ''' <summary>
    ''' Writes the head shared by every generated page: fixed opening lines, the root element with a
    ''' type attribute added only when epubType is non-blank, and the encoded title; callers then
    ''' add their own body.
    ''' </summary>
    Private Shared Sub AppendXhtmlHead(builder As StringBuilder, title As String, Optional epubType As String = Nothing)
        builder.AppendLine(StringTable.GetString289())
        builder.AppendLine(StringTable.GetString392())
        builder.Append(StringTable.GetString393())
        If Not String.IsNullOrWhiteSpace(epubType) Then
            builder.Append(StringTable.GetString364()).Append(DocxRunFormatter.EncodeHtml(epubType)).Append(StringTable.GetString45())
        End If

        builder.AppendLine(StringTable.GetString394())
        builder.Append(StringTable.GetString395()).Append(DocxRunFormatter.EncodeHtml(title)).AppendLine(StringTable.GetString396())
        builder.AppendLine(StringTable.GetString397())
        builder.AppendLine(StringTable.GetString398())
        builder.AppendLine(StringTable.GetString399())
    End Sub

    ''' <summary>
    ''' Builds the navigation document from options.Title (encoded, without kanji conversion) and
    ''' the same tree the TOC page uses.
    ''' </summary>
    Private Shared Function GetNavXhtml(options As ConversionOptions, tocEntries As List(Of EpubTocEntry)) As String
        Dim builder As New StringBuilder()
        builder.AppendLine(StringTable.GetString289())
        builder.AppendLine(StringTable.GetString392())
        builder.AppendLine(StringTable.GetString400())
        builder.Append(StringTable.GetString395()).Append(DocxRunFormatter.EncodeHtml(options.Title)).AppendLine(StringTable.GetString401())
        builder.AppendLine(StringTable.GetString397())
        builder.AppendLine(StringTable.GetString402())
        builder.AppendLine(StringTable.GetString403())
        AppendNavList(builder, BuildTocTree(tocEntries), options)
        builder.AppendLine(StringTable.GetString404())
        builder.AppendLine(StringTable.GetString405())
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Recursive: each level opens with the same table line, unlike AppendTocList. Labels are
    ''' encoded plain text, with kanji numerals applied only when that option is on.
    ''' </summary>
    Private Shared Sub AppendNavList(builder As StringBuilder, nodes As List(Of TocNode), options As ConversionOptions)
        builder.AppendLine(StringTable.GetString351())
        For Each node In nodes
            builder.Append(StringTable.GetString406()).Append(DocxRunFormatter.EncodeHtml(node.Entry.Href)).Append(StringTable.GetString353())
            Dim displayTitle = node.Entry.Title
            If options.ConvertNumbersToKanji Then
                displayTitle = DocxRunFormatter.ToKanjiNumerals(displayTitle)
            End If

            builder.Append(DocxRunFormatter.EncodeHtml(displayTitle)).Append(StringTable.GetString354())
            If node.Children.Count > 0 Then
                AppendNavList(builder, node.Children, options)
            End If

            builder.AppendLine(StringTable.GetString355())
        Next
        builder.AppendLine(StringTable.GetString350())
    End Sub

    ''' <summary>
    ''' Nests flat entries using a stack of open ancestors. Example with levels 1, 3, 2, 1: A
    ''' becomes a root; 3 is capped to 2 and B becomes A's child; 2 pops B, so C becomes A's child;
    ''' 1 pops everything, so D becomes a root.
    ''' </summary>
    Private Shared Function BuildTocTree(entries As List(Of EpubTocEntry)) As List(Of TocNode)
        Dim roots = New List(Of TocNode)()
        Dim stack = New List(Of TocNode)()
        If entries Is Nothing Then
            Return roots
        End If

        For Each entry In entries
            ' Levels are clamped to 1 to 3, then capped at one deeper than the open chain, so a
            ' first entry at level 2 becomes a root.
            Dim level = Math.Max(1, Math.Min(3, entry.Level))
            If level > stack.Count + 1 Then
                level = stack.Count + 1
            End If

            ' Pops until the top of the stack is the parent for this level.
            While stack.Count >= level
                stack.RemoveAt(stack.Count - 1)
            End While

            Dim node = New TocNode(entry)
            If stack.Count = 0 Then
                roots.Add(node)
            Else
                stack(stack.Count - 1).Children.Add(node)
            End If

            stack.Add(node)
        Next

        Return roots
    End Function

    ''' <summary>
    ''' Builds the package document: metadata, a manifest of every written entry, and the reading
    ''' order. Example with a title page, the TOC option, front matter and notes: title page, front
    ''' matter, TOC page, remaining sections, notes.
    ''' </summary>
    Private Shared Function GetPackageDocument(options As ConversionOptions,
                                               sections As List(Of EpubSection),
                                               imageEntries As List(Of DocxImage),
                                               bookId As String,
                                               modified As String,
                                               coverEntry As ImageManifestItem,
                                               hasTitlePage As Boolean,
                                               noteSections As List(Of DocxNote)) As String
        Dim builder As New StringBuilder()
        builder.AppendLine(StringTable.GetString289())
        builder.AppendLine(StringTable.GetString407())
        builder.AppendLine(StringTable.GetString408())
        ' The book id is encoded; the modified value comes from a fixed format string and is
        ' appended as it is.
        builder.Append(StringTable.GetString409()).Append(DocxRunFormatter.EncodeHtml(bookId)).AppendLine(StringTable.GetString410())
        builder.Append(StringTable.GetString411()).Append(DocxRunFormatter.EncodeHtml(options.Title)).AppendLine(StringTable.GetString412())
        builder.Append(StringTable.GetString413()).Append(DocxRunFormatter.EncodeHtml(options.Author)).AppendLine(StringTable.GetString414())
        builder.AppendLine(StringTable.GetString415())
        builder.Append(StringTable.GetString416()).Append(modified).AppendLine(StringTable.GetString417())
        builder.AppendLine(StringTable.GetString418())
        ' The cover metadata line is added only when a cover was copied.
        If coverEntry IsNot Nothing Then
            builder.AppendLine(StringTable.GetString419())
        End If
        builder.AppendLine(StringTable.GetString420())
        builder.AppendLine(StringTable.GetString421())
        builder.AppendLine(StringTable.GetString422())
        builder.AppendLine(StringTable.GetString423())
        ' A title page adds two manifest lines, matching the two entries CreateEpubFile wrote.
        If hasTitlePage Then
            builder.AppendLine(StringTable.GetString424())
            builder.AppendLine(StringTable.GetString425())
        End If
        If options.CreateTocFromHeading1 Then
            builder.AppendLine(StringTable.GetString426())
        End If
        If noteSections IsNot Nothing AndAlso noteSections.Count > 0 Then
            builder.AppendLine(StringTable.GetString427())
        End If
        If coverEntry IsNot Nothing Then
            builder.Append(StringTable.GetString428()).Append(DocxRunFormatter.EncodeHtml(coverEntry.FileName)).Append(StringTable.GetString429())
            builder.Append(coverEntry.MediaType).AppendLine(StringTable.GetString430())
        End If

        If imageEntries IsNot Nothing Then
            ' Each image is listed under its EpubId with its encoded file name and media type.
            For Each imageEntry In imageEntries
                builder.Append(StringTable.GetString431()).Append(DocxRunFormatter.EncodeHtml(imageEntry.EpubId)).Append(StringTable.GetString432())
                builder.Append(DocxRunFormatter.EncodeHtml(imageEntry.FileName)).Append(StringTable.GetString429()).Append(DocxRunFormatter.EncodeHtml(imageEntry.MediaType)).AppendLine(StringTable.GetString343())
            Next
        End If

        For Each section In sections
            ' Section ids and file names come from CreateSections, so manifest and spine refer to
            ' the same sections.
            builder.Append(StringTable.GetString431()).Append(section.Id).Append(StringTable.GetString433()).Append(DocxRunFormatter.EncodeHtml(section.FileName))
            builder.AppendLine(StringTable.GetString434())
        Next

        builder.AppendLine(StringTable.GetString435())
        builder.AppendLine(StringTable.GetString436())
        ' The title page, when present, opens the reading order.
        If hasTitlePage Then
            builder.AppendLine(StringTable.GetString437())
        End If

        Dim firstBodySpineIndex = 0
        ' Front matter is read before the TOC page, and only when the TOC option is on; the loop
        ' below then starts after it.
        If options.CreateTocFromHeading1 AndAlso sections.Count > 0 AndAlso sections(0).IsFrontMatter Then
            builder.Append(StringTable.GetString438()).Append(sections(0).Id).AppendLine(StringTable.GetString343())
            firstBodySpineIndex = 1
        End If

        If options.CreateTocFromHeading1 Then
            builder.AppendLine(StringTable.GetString439())
        End If

        ' Remaining sections follow in document order.
        For sectionIndex = firstBodySpineIndex To sections.Count - 1
            builder.Append(StringTable.GetString438()).Append(sections(sectionIndex).Id).AppendLine(StringTable.GetString343())
        Next

        ' The notes page closes the reading order.
        If noteSections IsNot Nothing AndAlso noteSections.Count > 0 Then
            builder.AppendLine(StringTable.GetString440())
        End If

        builder.AppendLine(StringTable.GetString441())
        builder.AppendLine(StringTable.GetString442())
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Copies the cover into the archive and returns its manifest item, or Nothing when no cover is
    ''' set; the bytes are copied unchanged.
    ''' </summary>
    Private Shared Function AddCoverEntry(archive As ZipArchive, coverPath As String) As ImageManifestItem
        If String.IsNullOrWhiteSpace(coverPath) Then
            Return Nothing
        End If

        Dim extension = Path.GetExtension(coverPath).ToLowerInvariant()
        ' Two accepted extensions are folded into one, so the stored name is a fixed base plus one
        ' of two extensions; the third extension maps to one media type and the folded pair to
        ' another.
        Dim normalizedExtension = If(extension = StringTable.GetString132(), StringTable.GetString131(), extension)
        Dim fileName = StringTable.GetString443() & normalizedExtension
        Dim mediaType = If(normalizedExtension = StringTable.GetString129(), StringTable.GetString130(), StringTable.GetString133())
        ' Stored under the same folder prefix as the document images.
        Dim entry = archive.CreateEntry(StringTable.GetString287() & fileName, CompressionLevel.Optimal)
        Using source = File.OpenRead(coverPath),
              target = entry.Open()
            source.CopyTo(target)
        End Using

        Return New ImageManifestItem() With {
            .FileName = fileName,
            .MediaType = mediaType
        }
    End Function

    ''' <summary>
    ''' Describes the copied cover for the manifest; defaults are empty strings, never Nothing.
    ''' </summary>
    Private NotInheritable Class ImageManifestItem
        Public Property FileName As String = String.Empty
        Public Property MediaType As String = String.Empty
    End Class

    ''' <summary>
    ''' One TOC entry with its nested children, built by BuildTocTree and read by both the TOC page
    ''' and the navigation document.
    ''' </summary>
    Private NotInheritable Class TocNode
        Public Sub New(tocEntry As EpubTocEntry)
            Me.Entry = tocEntry
        End Sub

        Public Property Entry As EpubTocEntry
        Public Property Children As New List(Of TocNode)()
    End Class

    ''' <summary>
    ''' Writes text as UTF-8 without a byte-order mark. The writer is created with leaveOpen False,
    ''' so disposing it also closes the entry stream, which must be closed before the next entry is
    ''' created in an archive opened in Create mode.
    ''' </summary>
    Private Shared Sub WriteTextEntry(archive As ZipArchive, fileName As String, content As String, level As CompressionLevel)
        Using entryStream = archive.CreateEntry(fileName, level).Open(),
              writer = New StreamWriter(entryStream, Utf8NoBom, 4096, False)
            writer.Write(content)
        End Using
    End Sub

    ''' <summary>
    ''' Writes the whole array as one entry and closes the entry stream before returning.
    ''' </summary>
    Private Shared Sub WriteBinaryEntry(archive As ZipArchive, fileName As String, content As Byte(), level As CompressionLevel)
        Using entryStream = archive.CreateEntry(fileName, level).Open()
            entryStream.Write(content, 0, content.Length)
        End Using
    End Sub
End Class
End Namespace
