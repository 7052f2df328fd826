Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Globalization
Imports System.IO
Imports App.Strings

Namespace EpubValidation

    ''' <summary>
    ''' Renders a fixed 1600 by 2560 pixel title page with three columns: the title and an optional
    ''' subtitle anchored at their tops, and the author anchored at its bottom near the left edge.
    ''' Each column is drawn one text element at a time, from top to bottom.
    ''' </summary>
    Friend NotInheritable Class TitlePageRenderer

        ''' <summary>
        ''' Page size in pixels. Every column position below is an absolute coordinate on this
        ''' canvas, so changing these sizes does not move the columns.
        ''' </summary>
        Private Const s_pageWidth As Integer = 1600
        Private Const s_pageHeight As Integer = 2560

        ''' <summary>
        ''' Result of MeasureColumn. Length holds the summed vertical advance of every element, which
        ''' is the column's length down the page.
        ''' </summary>
        Private Structure TextExtent

            Public Length As Single

        End Structure

        ''' <summary>
        ''' Private constructor: the class is used only through its shared members.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Draws the title, optional subtitle and author onto a white 24-bit bitmap and returns it
        ''' encoded as PNG bytes. Null arguments are treated as empty and all text is trimmed.
        ''' </summary>
        Public Shared Function RenderTitlePng(title As String,
                                              subtitle As String,
                                              author As String) As Byte()
            Using pageBitmap As New Bitmap(s_pageWidth, s_pageHeight, PixelFormat.Format24bppRgb)

                ' Sets only the DPI stored in the file. Fonts are created in pixel units, so text
                ' sizes on the canvas are not affected.
                pageBitmap.SetResolution(300.0F, 300.0F)

                Using canvas As Graphics = Graphics.FromImage(pageBitmap)
                    canvas.Clear(Color.White)
                    canvas.SmoothingMode = SmoothingMode.HighQuality
                    canvas.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
                    canvas.CompositingQuality = CompositingQuality.HighQuality
                    canvas.InterpolationMode = InterpolationMode.HighQualityBicubic
                    canvas.PixelOffsetMode = PixelOffsetMode.HighQuality

                    ' Resolved once so all three columns share the same family.
                    Dim family As FontFamily = ResolveFontFamily()
                    Dim titleText As String = If(title, String.Empty).Trim()
                    Dim subtitleText As String = If(subtitle, String.Empty).Trim()
                    Dim authorText As String = If(author, String.Empty).Trim()

                    ' With a subtitle, the title column moves right of center to 980 and the
                    ' subtitle takes 780, making the title the right-hand column. Without one, the
                    ' title is centered on 800, half the page width.
                    Dim titleX As Single = If(String.IsNullOrWhiteSpace(subtitleText), 800.0F, 980.0F)
                    ' The title tries bold sizes from 136 down to 68 in steps of 2 until its
                    ' column fits within 1540 pixels from y 285. The size actually used is kept to
                    ' size the author line.
                    Dim titleSize As Single = DrawFittedColumn(canvas,
                                                               titleText,
                                                               family,
                                                               136.0F,
                                                               68.0F,
                                                               titleX,
                                                               285.0F,
                                                               1540.0F,
                                                               True)

                    If Not String.IsNullOrWhiteSpace(subtitleText) Then

                        ' The subtitle starts lower, at y 360, in regular weight, sized between 78
                        ' and 44.
                        Call DrawFittedColumn(canvas,
                                              subtitleText,
                                              family,
                                              78.0F,
                                              44.0F,
                                              780.0F,
                                              360.0F,
                                              1540.0F,
                                              False)

                    End If

                    ' The author text follows a fixed string-table prefix in the same column.
                    Dim authorLine As String = StringTable.GetString852() & authorText
                    ' The author size follows the title: a title drawn at 100 gives 78, while a
                    ' title at 136 gives 106.08, which is capped to 92.
                    Dim authorSize As Single = Math.Min(92.0F, titleSize * 0.78F)

                    ' The author column is anchored at its bottom on y 2360 at x 220 and may be up
                    ' to 1040 pixels long before it shrinks.
                    Call DrawBottomColumn(canvas,
                                          authorLine,
                                          family,
                                          authorSize,
                                          220.0F,
                                          2360.0F,
                                          1040.0F)

                    family.Dispose()

                End Using

                ' Encoding happens after the Graphics is disposed, so all drawing is already in
                ' the bitmap.
                Using stream As New MemoryStream()

                    pageBitmap.Save(stream, ImageFormat.Png)

                    Return stream.ToArray()

                End Using

            End Using

        End Function

        ''' <summary>
        ''' Returns the first installed family from the string-table candidates, in array order. The
        ''' FontFamily constructor throws ArgumentException for a family that is not installed,
        ''' which moves on to the next candidate; GenericSerif is the last resort.
        ''' </summary>
        Private Shared Function ResolveFontFamily() As FontFamily

            Dim candidates As String() = New String() {StringTable.GetString853(),
                                                       StringTable.GetString854(),
                                                       StringTable.GetString855(),
                                                       StringTable.GetString856(),
                                                       StringTable.GetString857()}

            For Each candidate As String In candidates

                Try

                    Return New FontFamily(candidate)

                Catch ex As ArgumentException
                    Continue For
                End Try

            Next

            Return FontFamily.GenericSerif

        End Function

        ''' <summary>
        ''' Shrinks the font 2 pixels per try, from maxSize toward minSize, until the measured
        ''' column length fits maxHeight, then draws the column from top and returns that size. At
        ''' minSize the column is drawn even if it still overflows. A title measuring 1700 at 136 is
        ''' retried at 134, 132 and so on until its length is 1540 or less. Empty text draws nothing
        ''' and returns minSize.
        ''' </summary>
        Private Shared Function DrawFittedColumn(canvas As Graphics,
                                                 text As String,
                                                 family As FontFamily,
                                                 maxSize As Single,
                                                 minSize As Single,
                                                 centerX As Single,
                                                 top As Single,
                                                 maxHeight As Single,
                                                 bold As Boolean) As Single

            If String.IsNullOrEmpty(text) Then Return minSize

            Dim fontSize As Single = maxSize

            While fontSize >= minSize

                ' Each trial font is disposed whether or not it was drawn, since DrawColumn
                ' finishes before the Using block ends.
                Using columnFont As Font = CreateFont(family, fontSize, bold)

                    Dim extent As TextExtent = MeasureColumn(canvas, text, columnFont)

                    If extent.Length <= maxHeight OrElse fontSize <= minSize Then

                        Call DrawColumn(canvas,
                                        text,
                                        columnFont,
                                        centerX,
                                        top)

                        Return fontSize

                    End If

                End Using

                fontSize -= 2.0F

            End While

            Return minSize

        End Function

        ''' <summary>
        ''' Works like DrawFittedColumn but with a fixed floor of 48 and regular weight, drawing at
        ''' the last size not below 48 when none fits. The column is anchored at its bottom: its
        ''' top is bottom minus the measured length.
        ''' </summary>
        Private Shared Sub DrawBottomColumn(canvas As Graphics,
                                            text As String,
                                            family As FontFamily,
                                            startSize As Single,
                                            centerX As Single,
                                            bottom As Single,
                                            maxHeight As Single)

            If String.IsNullOrEmpty(text) Then Return

            Dim fontSize As Single = startSize

            While fontSize >= 48.0F

                Using columnFont As Font = CreateFont(family, fontSize, False)

                    Dim extent As TextExtent = MeasureColumn(canvas, text, columnFont)

                    If extent.Length <= maxHeight OrElse fontSize - 2.0F < 48.0F Then

                        ' A length of 900 gives a top of 1460, so the text ends at 2360. The top
                        ' never goes above 120, so a column longer than 2240 extends below bottom.
                        Dim top As Single = Math.Max(120.0F, bottom - extent.Length)

                        Call DrawColumn(canvas,
                                        text,
                                        columnFont,
                                        centerX,
                                        top)

                        Exit While

                    End If

                End Using

                fontSize -= 2.0F

            End While

        End Sub

        ''' <summary>
        ''' The Font constructor throws ArgumentException when the family lacks the requested style,
        ''' such as bold; that case retries with GenericSerif at the same size and style. Pixel
        ''' units make fontSize a pixel count on the canvas.
        ''' </summary>
        Private Shared Function CreateFont(family As FontFamily,
                                           fontSize As Single,
                                           bold As Boolean) As Font

            Dim style As FontStyle = If(bold, FontStyle.Bold, FontStyle.Regular)

            Try

                Return New Font(family, fontSize, style, GraphicsUnit.Pixel)

            Catch ex As ArgumentException

                Return New Font(FontFamily.GenericSerif, fontSize, style, GraphicsUnit.Pixel)

            End Try

        End Function

        ''' <summary>
        ''' Sums MeasureElementHeight over every text element, the same per-element advance
        ''' DrawColumn uses, so the measured length equals the drawn length.
        ''' </summary>
        Private Shared Function MeasureColumn(canvas As Graphics,
                                              text As String,
                                              columnFont As Font) As TextExtent

            Dim total As Single = 0.0F

            ' Text elements keep surrogate pairs and combining sequences together, so each visible
            ' character is measured and placed as one unit.
            Dim elements As TextElementEnumerator = StringInfo.GetTextElementEnumerator(text)

            While elements.MoveNext()

                Dim element As String = CType(elements.Current, String)

                total += MeasureElementHeight(canvas, element, columnFont)

            End While

            Return New TextExtent() With {
                .Length = total
            }

        End Function

        ''' <summary>
        ''' Places each text element on its own row down the column, starting at top. cursorY
        ''' advances by the element's advance from MeasureElementHeight.
        ''' </summary>
        Private Shared Sub DrawColumn(canvas As Graphics,
                                      text As String,
                                      columnFont As Font,
                                      centerX As Single,
                                      top As Single)

            Dim cursorY As Single = top

            Dim elements As TextElementEnumerator = StringInfo.GetTextElementEnumerator(text)

            While elements.MoveNext()

                Dim element As String = CType(elements.Current, String)
                Dim advance As Single = MeasureElementHeight(canvas, element, columnFont)

                ' The dash and ellipsis strings take up 0.82 of the font size but draw nothing,
                ' leaving a blank gap in the column.
                If element = StringTable.GetDashString() OrElse
                       element = StringTable.GetEllipsisString() Then

                    cursorY += advance
                    Continue While

                End If

                ' The substituted form is what gets measured and drawn, matching
                ' MeasureElementHeight.
                Dim glyph As String = ToVerticalForm(element)
                Dim glyphSize As SizeF = canvas.MeasureString(glyph, columnFont)
                ' Each glyph is centered on centerX individually, so narrow and wide glyphs share
                ' the same axis.
                Dim x As Single = centerX - glyphSize.Width / 2.0F
                ' Centers the glyph vertically inside its advance cell. A glyph taller than the
                ' cell gets no offset and starts at cursorY.
                Dim offset As Single = Math.Max(0.0F, (advance - glyphSize.Height) / 2.0F)

                Using brush As New SolidBrush(Color.Black)

                    canvas.DrawString(glyph,
                                      columnFont,
                                      brush,
                                      New PointF(x, cursorY + offset),
                                      StringFormat.GenericTypographic)

                End Using

                cursorY += advance

            End While

        End Sub

        ''' <summary>
        ''' Gives the advance of one element down the column: 1.05 times the font size, or 1.02
        ''' times the measured height of its substituted form if that is larger. At size 100, a
        ''' glyph measuring 120 high gets 122.4 and one measuring 90 gets 105.
        ''' </summary>
        Private Shared Function MeasureElementHeight(canvas As Graphics,
                                                     element As String,
                                                     columnFont As Font) As Single

            If element = StringTable.GetDashString() OrElse
               element = StringTable.GetEllipsisString() Then

                Return columnFont.Size * 0.82F

            End If

            Dim glyph As String = ToVerticalForm(element)
            Dim glyphSize As SizeF = canvas.MeasureString(glyph, columnFont)

            Return Math.Max(columnFont.Size * 1.05F, glyphSize.Height * 1.02F)

        End Function

        ''' <summary>
        ''' Swaps each listed element for a string-table replacement before it is measured and
        ''' drawn. Several inputs share one replacement, and any element not listed is returned
        ''' unchanged.
        ''' </summary>
        Private Shared Function ToVerticalForm(element As String) As String

            Select Case element

                Case StringTable.GetString796() : Return StringTable.GetString880()
                Case StringTable.GetString858() : Return StringTable.GetString881()
                Case StringTable.GetString859() : Return StringTable.GetString882()
                Case StringTable.GetString860() : Return StringTable.GetString883()
                Case StringTable.GetString861() : Return StringTable.GetString884()
                Case StringTable.GetString862() : Return StringTable.GetString885()
                Case StringTable.GetString863() : Return StringTable.GetString886()
                Case StringTable.GetString864() : Return StringTable.GetString887()
                Case StringTable.GetString865() : Return StringTable.GetString888()
                Case StringTable.GetString866() : Return StringTable.GetString889()
                Case StringTable.GetString867() : Return StringTable.GetString890()
                Case StringTable.GetString868() : Return StringTable.GetString891()
                Case StringTable.GetString869() : Return StringTable.GetString892()
                Case StringTable.GetString870() : Return StringTable.GetString893()
                Case StringTable.GetString800() : Return StringTable.GetString894()
                Case StringTable.GetMarkString(),
                     StringTable.GetString871(),
                     StringTable.GetString872(),
                     StringTable.GetString873(),
                     StringTable.GetString874(),
                     StringTable.GetString875(),
                     StringTable.GetString876(),
                     StringTable.GetString877(),
                     StringTable.GetString878(),
                     StringTable.GetString879() : Return StringTable.GetString895()
                Case Else : Return element

            End Select

        End Function

    End Class

End Namespace
