Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Globalization
Imports System.IO
Imports App.Strings

Namespace EpubValidation

    ''' <summary>
    ''' Draws one page of word-processor paragraphs into a PNG 1600 pixels wide, whose height
    ''' follows the page's proportions. Text wraps at any character and drawing stops at the bottom
    ''' margin.
    ''' </summary>
    Friend NotInheritable Class ParagraphPageRenderer

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Fixed output width; the twip-to-pixel scale is derived from it.
        ''' </summary>
        Private Const s_pageWidth As Integer = 1600

        ''' <summary>
        ''' The typographic format that atoms are drawn with, keeping the width of spaces, so each
        ''' atom is measured as wide as it is drawn.
        ''' </summary>
        Private Shared ReadOnly s_measureFormat As New StringFormat(StringFormat.GenericTypographic) With {
            .FormatFlags = StringFormat.GenericTypographic.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces}

        ''' <summary>
        ''' One measured unit of a line: either a single text element with its font and size, or a
        ''' break marker with no font. The Font is shared with other atoms from the same run and is
        ''' owned by RenderParagraph's list, not by this object.
        ''' </summary>
        Private NotInheritable Class LayoutRun

            Public Sub New(text As String,
                   font As Font,
                   width As Single,
                   height As Single,
                   isBreak As Boolean)
                Me.Text = text
                Me.Font = font
                Me.Width = width
                Me.Height = height
                Me.IsBreak = isBreak
            End Sub

            Public Property Text As String
            Public Property Font As Font
            Public Property Width As Single
            Public Property Height As Single
            Public Property IsBreak As Boolean

            ''' <summary>
            ''' Break markers have zero size and no font. BreakLines ends the current line on them,
            ''' and they are never drawn.
            ''' </summary>
            Public Shared Function CreateLineBreak() As LayoutRun

                Return New LayoutRun(String.Empty,
                          Nothing,
                          0.0F,
                          0.0F,
                          True)

            End Function

        End Class

        ''' <summary>
        ''' Lays out the paragraphs from the top margin downward and returns the page as PNG bytes.
        ''' A null layout is replaced by a default one, and a null or empty paragraph list throws
        ''' InvalidDataException. Content past the bottom margin is not drawn.
        ''' </summary>
        Public Shared Function RenderParagraphsPng(layout As WordToVerticalEpub.WordPageLayout,
                                                   paragraphs As IList(Of WordToVerticalEpub.DocxParagraph),
                                                   convertNumerals As Boolean) As Byte()

            If layout Is Nothing Then layout = New WordToVerticalEpub.WordPageLayout()

            If paragraphs Is Nothing OrElse paragraphs.Count = 0 Then

                Throw New InvalidDataException(StringTable.GetString896())

            End If

            ' The floor of 1 keeps the divisions below from using zero or a negative size.
            Dim widthTwips As Integer = Math.Max(1,
                                                 layout.WidthTwips)
            Dim heightTwips As Integer = Math.Max(1,
                                                  layout.HeightTwips)
            ' Pixels per twip, chosen so the page width maps to 1600. An 11906 by 16838 twip page
            ' gives about 0.1344 and a height of 2263.
            Dim scale As Single = CSng(s_pageWidth) / widthTwips
            Dim pageHeight As Integer = CInt(CDbl(heightTwips) * scale)
            ' Clamps very short or very tall pages to between 1600 and 3400 pixels.
            pageHeight = Math.Max(1600,
                                  Math.Min(3400,
                                           pageHeight))
            ' After clamping, the smaller of the two scales is used so the whole page fits. For
            ' 12240 by 40000 twips the height clamps to 3400 and the scale drops from about 0.1307
            ' to 0.085, so horizontal positions shrink too and the right side is left blank.
            scale = Math.Min(CSng(s_pageWidth) / widthTwips, pageHeight / CSng(heightTwips))

            Using pageBitmap As New Bitmap(s_pageWidth,
                                           pageHeight,
                                           PixelFormat.Format24bppRgb)

                pageBitmap.SetResolution(300.0F,
                                         300.0F)

                Using canvas As Graphics = Graphics.FromImage(pageBitmap)
                    canvas.Clear(Color.White)
                    canvas.SmoothingMode = SmoothingMode.HighQuality
                    canvas.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
                    canvas.CompositingQuality = CompositingQuality.HighQuality
                    canvas.InterpolationMode = InterpolationMode.HighQualityBicubic
                    canvas.PixelOffsetMode = PixelOffsetMode.HighQuality

                    ' Margins are stored in twips; multiplying by the scale turns them into
                    ' pixels.
                    Dim marginLeft As Single = layout.MarginLeftTwips * scale
                    Dim marginRight As Single = layout.MarginRightTwips * scale
                    Dim marginTop As Single = layout.MarginTopTwips * scale
                    Dim marginBottom As Single = layout.MarginBottomTwips * scale
                    Dim cursorY As Single = marginTop
                    Dim bottomLimit As Single = pageHeight - marginBottom

                    For Each paragraph As WordToVerticalEpub.DocxParagraph In paragraphs

                        ' Space before is added even for the first paragraph.
                        cursorY += PointsToPixels(paragraph.SpacingBeforePoints,
                                                  scale)

                        ' Once the cursor reaches the bottom limit, the remaining paragraphs are
                        ' skipped and no further page is produced.
                        If cursorY >= bottomLimit Then Exit For

                        Dim usedHeight As Single = RenderParagraph(canvas,
                                                                   paragraph,
                                                                   marginLeft,
                                                                   marginRight,
                                                                   cursorY,
                                                                   bottomLimit,
                                                                   scale,
                                                                   convertNumerals)

                        ' RenderParagraph returns at least 1 pixel, so the cursor always moves
                        ' down.
                        cursorY += usedHeight
                        cursorY += PointsToPixels(paragraph.SpacingAfterPoints,
                                                  scale)

                    Next

                End Using

                Using stream As New MemoryStream()
                    pageBitmap.Save(stream,
                                    ImageFormat.Png)

                    Return stream.ToArray()

                End Using

            End Using

        End Function

        ''' <summary>
        ''' Lays out one paragraph inside the margins and indents, draws the lines that fit above
        ''' bottom, and returns the height used. An empty or visually empty paragraph draws nothing
        ''' and returns a height based on its default font size.
        ''' </summary>
        Private Shared Function RenderParagraph(canvas As Graphics,
                                                paragraph As WordToVerticalEpub.DocxParagraph,
                                                marginLeft As Single,
                                                marginRight As Single,
                                                top As Single,
                                                bottom As Single,
                                                scale As Single,
                                                convertNumerals As Boolean) As Single

            Dim leftIndent As Single = PointsToPixels(paragraph.LeftIndentPoints,
                                                      scale)
            Dim rightIndent As Single = PointsToPixels(paragraph.RightIndentPoints,
                                                       scale)
            Dim firstIndent As Single = PointsToPixels(paragraph.FirstLineIndentPoints,
                                                       scale)
            Dim lineLeft As Single = marginLeft + leftIndent
            Dim lineRight As Single = s_pageWidth - marginRight - rightIndent
            ' The line width never drops below 40 pixels, even when the indents overlap the
            ' margins.
            Dim availableWidth As Single = Math.Max(40.0F, lineRight - lineLeft)

            If paragraph.Runs.Count = 0 OrElse paragraph.IsVisuallyEmpty() Then

                ' A default of 10.5 pt at scale 0.1344 gives 13.125 pt after the 1.25 factor, or
                ' about 35.3 pixels. The result is never less than 20.
                Dim emptyFontSize As Single = Math.Max(8.0F, paragraph.DefaultFontSizePoints)

                Return Math.Max(20.0F, PointsToPixels(emptyFontSize * 1.25F, scale))

            End If

            ' The fonts must stay alive until every line is drawn, because the atoms reference
            ' them. The Finally block disposes them all, even if drawing throws.
            Dim fonts As New List(Of Font)()
            Dim atoms As New List(Of LayoutRun)()

            Try

                For Each run As WordToVerticalEpub.DocxRun In paragraph.Runs

                    Dim runFont As Font = CreateRunFont(run, scale)

                    fonts.Add(runFont)

                    ' Numerals are converted before measuring, so the widths match the converted
                    ' text.
                    Dim runText As String = If(convertNumerals,
                                               DocxRunFormatter.ToKanjiNumerals(run.Text),
                                               run.Text)

                    AppendAtoms(atoms,
                                runText,
                                runFont,
                                canvas)

                Next

                Dim lines As List(Of List(Of LayoutRun)) = BreakLines(atoms,
                                                                      availableWidth,
                                                                      firstIndent)
                Dim cursorY As Single = top
                Dim consumed As Single = 0.0F

                For lineIndex As Integer = 0 To lines.Count - 1

                    Dim line As List(Of LayoutRun) = lines(lineIndex)

                    ' An empty line comes from a leading break or two breaks in a row. It advances
                    ' by the same height an empty paragraph uses.
                    If line.Count = 0 Then

                        Dim emptyHeight As Single = Math.Max(20.0F, PointsToPixels(paragraph.DefaultFontSizePoints * 1.25F, scale))

                        cursorY += emptyHeight
                        consumed += emptyHeight

                        Continue For

                    End If

                    Dim lineWidth As Single = 0.0F
                    Dim lineHeight As Single = 0.0F

                    For Each atom As LayoutRun In line

                        lineWidth += atom.Width
                        lineHeight = Math.Max(lineHeight,
                                              atom.Height)

                    Next

                    ' Adds 15 percent on top of the tallest atom, with a floor of 18 pixels.
                    lineHeight = Math.Max(lineHeight * 1.15F,
                                          18.0F)

                    ' The first line that does not fit ends the paragraph. Later lines are
                    ' dropped, and consumed counts only the lines drawn.
                    If cursorY + lineHeight > bottom Then Exit For

                    ' Only the first line gets the first-line indent; a negative value shifts it
                    ' left of lineLeft.
                    Dim indent As Single = If(lineIndex = 0,
                                              firstIndent,
                                              0.0F)
                    Dim startX As Single = lineLeft + indent
                    Dim boxWidth As Single = Math.Max(20.0F, availableWidth - indent)
                    Dim drawX As Single
                    Dim alignment As String = paragraph.Alignment

                    ' Alignment is compared with the string-table values for center and right; any
                    ' other value draws left-aligned. Math.Max keeps an overlong line starting at
                    ' startX.
                    If alignment = StringTable.GetAlignCenterString() Then

                        drawX = startX + Math.Max(0.0F,
                                                  (boxWidth - lineWidth) / 2.0F)

                    ElseIf alignment = StringTable.GetAlignRightString() Then

                        drawX = startX + Math.Max(0.0F,
                                                  boxWidth - lineWidth)

                    Else

                        drawX = startX

                    End If

                    Using brush As New SolidBrush(Color.Black)

                        For Each atom As LayoutRun In line

                            ' Atoms shorter than the line are centered vertically within it, so
                            ' mixed sizes share a middle line rather than a baseline.
                            Dim offset As Single = Math.Max(0.0F,
                                                            (lineHeight - atom.Height) / 2.0F)

                            canvas.DrawString(atom.Text,
                                              atom.Font,
                                              brush,
                                              New PointF(drawX,
                                                         cursorY + offset),
                                              StringFormat.GenericTypographic)

                            drawX += atom.Width

                        Next

                    End Using

                    cursorY += lineHeight
                    consumed += lineHeight

                Next

                ' Returns at least 1 so the caller's cursor moves even when no line fit.
                Return Math.Max(consumed,
                                1.0F)

            Finally

                For Each createdFont As Font In fonts
                    createdFont.Dispose()
                Next

            End Try

        End Function

        ''' <summary>
        ''' Splits text into text elements and appends one atom per element, so wrapping can happen
        ''' between any two characters regardless of words. A lone LF or CR element becomes a break
        ''' atom.
        ''' </summary>
        Private Shared Sub AppendAtoms(atoms As List(Of LayoutRun),
                                       text As String,
                                       runFont As Font,
                                       canvas As Graphics)

            If String.IsNullOrEmpty(text) Then Return

            Dim elements As TextElementEnumerator = StringInfo.GetTextElementEnumerator(text)

            While elements.MoveNext()

                Dim atomText As String = CType(elements.Current,
                                             String)

                If atomText = vbLf OrElse atomText = vbCr Then

                    atoms.Add(LayoutRun.CreateLineBreak())
                    Continue While

                End If

                Dim measured As SizeF = canvas.MeasureString(atomText,
                                                               runFont,
                                                               PointF.Empty,
                                                               s_measureFormat)
                ' The width is at least 1 pixel so zero-width elements still count, and the height
                ' is at least the font's line spacing.
                Dim atomWidth As Single = Math.Max(1.0F,
                                                   measured.Width)
                Dim atomHeight As Single = Math.Max(CSng(runFont.Height),
                                                    measured.Height)

                atoms.Add(New LayoutRun(atomText,
                                        runFont,
                                        atomWidth,
                                        atomHeight,
                                        False))

            End While

        End Sub

        ''' <summary>
        ''' Greedy wrap: atoms are added to the current line until the next one would exceed the
        ''' limit. On the first line the limit is maxWidth minus any positive first indent, and it
        ''' is never below 20. With maxWidth 1000, an indent of 40 and atoms 30 wide, the first line
        ''' takes 32 atoms (960) and the 33rd starts line two, which allows 33.
        ''' </summary>
        Private Shared Function BreakLines(atoms As List(Of LayoutRun),
                                           maxWidth As Single,
                                           firstIndent As Single) As List(Of List(Of LayoutRun))

            Dim lines As New List(Of List(Of LayoutRun))()
            Dim current As New List(Of LayoutRun)()
            Dim currentWidth As Single = 0.0F
            Dim isFirstLine As Boolean = True

            For Each atom As LayoutRun In atoms

                ' A break closes the current line even when it is empty, so two breaks in a row
                ' give an empty line.
                If atom.IsBreak Then

                    lines.Add(current)
                    current = New List(Of LayoutRun)()
                    currentWidth = 0.0F
                    isFirstLine = False
                    Continue For

                End If

                Dim limit As Single = maxWidth - If(isFirstLine,
                                                    Math.Max(0.0F,
                                                             firstIndent),
                                                    0.0F)

                limit = Math.Max(20.0F,
                                 limit)

                ' Because of the Count check, an atom wider than the limit is placed on a line by
                ' itself.
                If current.Count > 0 AndAlso currentWidth + atom.Width > limit Then

                    lines.Add(current)
                    current = New List(Of LayoutRun)()
                    currentWidth = 0.0F
                    isFirstLine = False

                End If

                current.Add(atom)
                currentWidth += atom.Width

            Next

            ' A trailing break adds no extra empty line. With no atoms at all, a single empty line
            ' is returned.
            If current.Count > 0 OrElse lines.Count = 0 Then

                lines.Add(current)

            End If

            Return lines

        End Function

        ''' <summary>
        ''' Converts the run's points to a pixel size, with points raised to at least 1 and the
        ''' result to at least 10 pixels; bold, italic and underline combine into one style. For
        ''' example, 12 pt at scale 0.1344 gives about 32.3 pixels.
        ''' </summary>
        Private Shared Function CreateRunFont(run As WordToVerticalEpub.DocxRun,
                                              scale As Single) As Font

            Dim fontSize As Single = Math.Max(10.0F,
                                              PointsToPixels(Math.Max(1.0F,
                                                                      run.FontSizePoints),
                                                             scale))
            Dim style As FontStyle = FontStyle.Regular

            If run.Bold Then style = style Or FontStyle.Bold
            If run.Italic Then style = style Or FontStyle.Italic
            If run.Underline Then style = style Or FontStyle.Underline

            Dim family As FontFamily = ResolveFontFamily(run.FontName)

            ' The Font constructor throws ArgumentException when the family lacks this style.
            ' GenericSerif is then used at the same size and style.
            Try

                Return New Font(family,
                                fontSize,
                                style,
                                GraphicsUnit.Pixel)

            Catch ex As ArgumentException

                Return New Font(FontFamily.GenericSerif,
                                fontSize,
                                style,
                                GraphicsUnit.Pixel)

            Finally

                ' The font keeps its own handle, so the family is released once it is made.
                family.Dispose()

            End Try

        End Function

        ''' <summary>
        ''' Tries the run's own font name, then the string-table fallbacks in order, then
        ''' GenericSerif. A family that is not installed throws ArgumentException and is skipped.
        ''' </summary>
        Private Shared Function ResolveFontFamily(fontName As String) As FontFamily

            If Not String.IsNullOrWhiteSpace(fontName) Then

                Try
                    Return New FontFamily(fontName)
                Catch ex As ArgumentException
                End Try

            End If

            Dim fallbackCandidates As String() = New String() {StringTable.GetString853(),
                StringTable.GetString854(),
                StringTable.GetString855(),
                StringTable.GetString856(),
                StringTable.GetString897(),
                StringTable.GetString898()}

            For Each candidate As String In fallbackCandidates

                Try
                    Return New FontFamily(candidate)
                Catch ex As ArgumentException
                    Continue For
                End Try

            Next

            Return FontFamily.GenericSerif

        End Function

        ''' <summary>
        ''' Converts points to pixels: 20 twips per point, times pixels per twip.
        ''' </summary>
        Private Shared Function PointsToPixels(points As Single,
                                               scale As Single) As Single

            Return points * 20.0F * scale

        End Function

    End Class

End Namespace
