Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Convert
Imports System.Math
Imports System.Net.WebUtility
Imports App.Strings

Namespace EpubValidation
''' <summary>
''' Turns text and DocxRun values into escaped markup, adding note links, note-reference wrapping,
''' numeral conversion, ruby, underline, italic, bold and link wrappers.
''' </summary>
Friend NotInheritable Class DocxRunFormatter
    Private Shared ReadOnly ShortAsciiTcyRegex As Regex = New Regex(StringTable.GetString548(), RegexOptions.Compiled Or RegexOptions.CultureInvariant)
    Private Shared ReadOnly NumberRegex As Regex = New Regex(StringTable.GetString549(), RegexOptions.Compiled Or RegexOptions.CultureInvariant)
    ''' <summary>
    ''' Ten entries indexed by digit value, zero first; entry 0 is also the whole result for "0".
    ''' </summary>
    Private Shared ReadOnly DecimalDigits As String() = {StringTable.GetString550(), StringTable.GetString551(), StringTable.GetString552(), StringTable.GetString553(), StringTable.GetString554(), StringTable.GetString555(), StringTable.GetString556(), StringTable.GetString557(), StringTable.GetString558(), StringTable.GetString559()}
    ''' <summary>
    ''' One entry per four-digit group counted from the right, index 0 for the lowest group. Six
    ''' entries cap place-value conversion at 24 digits.
    ''' </summary>
    Private Shared ReadOnly LargeUnits As String() = {StringTable.GetString444(), StringTable.GetString560(), StringTable.GetString561(), StringTable.GetString562(), StringTable.GetString563(), StringTable.GetString564()}

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Null becomes an empty string before HTML encoding.
    ''' </summary>
    Public Shared Function EncodeHtml(ByVal text As String) As String
        Return HtmlEncode(If(text, String.Empty))
    End Function

    ''' <summary>
    ''' Numerals are converted before escaping, so converted text is encoded too. Carriage returns
    ''' are dropped and the text is split on line feeds, so "a" CR LF "b" becomes EncodeLine("a"),
    ''' then GetString565, then EncodeLine("b"). Tcy wrapping applies only when autoTcy is set
    ''' and convertNumbersToKanji is not.
    ''' </summary>
    Public Shared Function FormatText(ByVal value As String, ByVal autoTcy As Boolean, ByVal convertNumbersToKanji As Boolean) As String
        If String.IsNullOrEmpty(value) Then
            Return String.Empty
        End If

        Dim text As String = value

        If convertNumbersToKanji Then
            text = ToKanjiNumerals(text)
        End If

        Dim lines As String() = text.Replace(vbCr, String.Empty).
                          Split(New Char() {ControlChars.Lf})

        Dim builder As StringBuilder = New StringBuilder()
        For lineIndex As Integer = 0 To lines.Length - 1
            If lineIndex > 0 Then builder.Append(StringTable.GetString565())
            builder.Append(EncodeLine(lines(lineIndex), autoTcy AndAlso Not convertNumbersToKanji))
        Next

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Encodes the text between ShortAsciiTcyRegex matches and puts each encoded match between
    ''' GetString566 and GetString567. Matches are non-overlapping and in increasing order, so
    ''' position only moves forward and the tail after the last match is appended at the end.
    ''' </summary>
    Private Shared Function EncodeLine(ByVal line As String, ByVal autoTcy As Boolean) As String
        If Not autoTcy OrElse String.IsNullOrEmpty(line) Then
            Return EncodeHtml(line)
        End If

        Dim builder As StringBuilder = New StringBuilder()
        Dim position As Integer = 0

        For Each tcyMatch As Match In ShortAsciiTcyRegex.Matches(line)
            If tcyMatch.Index > position Then
                builder.Append(EncodeHtml(line.Substring(position, tcyMatch.Index - position)))
            End If

            builder.Append(StringTable.GetString566())
            builder.Append(EncodeHtml(tcyMatch.Value))
            builder.Append(StringTable.GetString567())
            position = tcyMatch.Index + tcyMatch.Length
        Next

        If position < line.Length Then
            builder.Append(EncodeHtml(line.Substring(position)))
        End If

        Return builder.ToString()
    End Function

    Public Shared Function ToKanjiNumerals(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then
            Return text
        End If

        Return NumberRegex.Replace(text, AddressOf ConvertMatch)
    End Function

    Private Shared Function ConvertMatch(ByVal numberMatch As Match) As String
        If String.IsNullOrEmpty(numberMatch.Value) Then
            Return String.Empty
        End If

        ' The first character decides the conversion: an ASCII digit gets place-value conversion,
        ' anything else gets character-for-character replacement.
        If IsAsciiDigit(numberMatch.Value(0)) Then
            Return ConvertNumber(numberMatch.Value)
        End If

        Return ConvertFullWidthDigits(numberMatch.Value)
    End Function

    Private Shared Function IsAsciiDigit(ByVal ch As Char) As Boolean
        Return ch >= "0"c AndAlso ch <= "9"c
    End Function

    ''' <summary>
    ''' Each character from ChrW(65296) through ChrW(65305) becomes the DecimalDigits entry at its
    ''' offset from the first code point. No place-value units are added, and other characters pass
    ''' through unchanged.
    ''' </summary>
    Private Shared Function ConvertFullWidthDigits(ByVal digits As String) As String
        Dim builder As New StringBuilder(digits.Length)

        For Each ch As Char In digits
            Dim code As Integer = ToInt32(ch)
            Dim first As Integer = ToInt32(ChrW(65296))
            Dim last As Integer = ToInt32(ChrW(65305))

            If (code >= first) AndAlso (code <= last) Then
                builder.Append(DecimalDigits(code - first))
            Else
                builder.Append(ch)
            End If
        Next

        Return builder.ToString
    End Function

    ''' <summary>
    ''' Shifts each character in that same ten-code-point range to the character at the same offset
    ''' from "0"c; other characters are kept.
    ''' </summary>
    Private Shared Function ToHalfWidthDigits(ByVal digits As String) As String
        Dim sb As New StringBuilder(digits.Length)

        For Each ch As Char In digits
            Dim code As Integer = ToInt32(ch)

            If (code >= ToInt32(ChrW(65296))) AndAlso (code <= ToInt32(ChrW(65305))) Then
                sb.Append(ToChar(ToInt32("0"c) + (code - ToInt32(ChrW(65296)))))
            Else
                sb.Append(ch)
            End If
        Next

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' A multi-digit string with a leading zero, or one longer than 24 digits, is converted digit
    ''' by digit, so "007" keeps three digits. Otherwise the string is cut into four-digit groups
    ''' from the right. Each non-zero group is written by ConvertFourDigits, followed by the
    ''' LargeUnits entry for its position, and inserted in front; zero groups add nothing.
    ''' </summary>
    Private Shared Function ConvertNumber(ByVal digits As String) As String
        If String.IsNullOrEmpty(digits) Then
            Return String.Empty
        End If

        If digits.Length > 1 AndAlso digits(0) = "0"c Then
            Return ConvertDigitByDigit(digits)
        End If

        If digits.Length > LargeUnits.Length * 4 Then
            Return ConvertDigitByDigit(digits)
        End If

        ' Only "0" can reach this test as all zeros, because longer all-zero strings start with a
        ' zero and were handled above.
        If IsAllZeros(digits) Then
            Return StringTable.GetString550()
        End If

        Dim builder As StringBuilder = New StringBuilder()
        Dim unitIndex As Integer = 0
        Dim endIndex As Integer = digits.Length

        ' For "10010000", the low group "0000" is skipped and "1001" becomes GetString568, then
        ' DecimalDigits(1), then LargeUnits(1).
        Do While endIndex > 0
            Dim startIndex As Integer = Max(0, endIndex - 4)
            Dim groupValue As Integer = Integer.Parse(digits.Substring(startIndex, endIndex - startIndex), Globalization.CultureInfo.InvariantCulture)

            If groupValue <> 0 Then
                Dim groupText As String = ConvertFourDigits(groupValue)
                builder.Insert(0, groupText & LargeUnits(unitIndex))
            End If

            unitIndex += 1
            endIndex = startIndex
        Loop

        Return builder.ToString()
    End Function

    Private Shared Function IsAllZeros(ByVal digits As String) As Boolean
        For Each ch As Char In digits
            If ch <> "0"c Then
                Return False
            End If
        Next

        Return True
    End Function

    Private Shared Function ConvertDigitByDigit(ByVal digits As String) As String
        Dim builder As StringBuilder = New StringBuilder(digits.Length)

        For Each ch As Char In digits
            Dim digit As Integer = ToInt32(ch) - ToInt32("0"c)

            If (digit >= 0) AndAlso (digit <= 9) Then
                builder.Append(DecimalDigits(digit))
            Else
                builder.Append(ch)
            End If
        Next

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Receives 1 to 9999. Thousands, hundreds and tens each add their unit only when non-zero, and
    ''' their digit only when above one; the ones digit appears whenever it is non-zero. For
    ''' example, 2345 gives 2, GetString568, 3, GetString569, 4, GetString570, 5, and 1011 gives
    ''' GetString568, GetString570, 1.
    ''' </summary>
    Private Shared Function ConvertFourDigits(ByVal value As Integer) As String
        Dim thousands As Integer = value \ 1000
        Dim hundreds As Integer = (value \ 100) Mod 10
        Dim tens As Integer = (value \ 10) Mod 10
        Dim ones As Integer = value Mod 10
        Dim builder As StringBuilder = New StringBuilder()

        If thousands > 0 Then
            If thousands > 1 Then
                builder.Append(DecimalDigits(thousands))
            End If

            builder.Append(StringTable.GetString568())
        End If

        If hundreds > 0 Then
            If hundreds > 1 Then
                builder.Append(DecimalDigits(hundreds))
            End If

            builder.Append(StringTable.GetString569())
        End If

        If tens > 0 Then
            If tens > 1 Then
                builder.Append(DecimalDigits(tens))
            End If

            builder.Append(StringTable.GetString570())
        End If

        If ones > 0 Then
            builder.Append(DecimalDigits(ones))
        End If

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' A null run yields an empty string. A note-reference run becomes only its label: plain
    ''' encoded text without a target id, otherwise a link that carries an id attribute when
    ''' NoteReferenceId is set. Other runs go through FormatText and are wrapped from the inside out
    ''' in ruby, underline, italic, bold, then the link.
    ''' </summary>
    Public Shared Function FormatRun(ByVal run As WordToVerticalEpub.DocxRun, ByVal autoTcy As Boolean, ByVal convertNumbersToKanji As Boolean) As String
        If run Is Nothing Then
            Return String.Empty
        End If

        If run.IsNoteReference Then
            Dim label As String = If(String.IsNullOrWhiteSpace(run.NoteLabel), StringTable.GetString571(), run.NoteLabel)

            If String.IsNullOrWhiteSpace(run.NoteTargetId) Then
                Return EncodeHtml(label)
            End If

            Dim idAttribute As String = If(String.IsNullOrWhiteSpace(run.NoteReferenceId), String.Empty, StringTable.GetString365() & EncodeHtml(run.NoteReferenceId) & StringTable.NoteReferenceIdEnd())
            Return StringTable.GetString572() & idAttribute & StringTable.GetString573() & EncodeHtml(run.NoteTargetId) & StringTable.GetString353() & EncodeHtml(label) & StringTable.GetString354()
        End If

        ' The autoTcy parameter only controls tcy wrapping of short runs inside ordinary text;
        ' it is separate from run.IsNoteReference.
        Dim html As String = FormatText(run.Text, autoTcy, convertNumbersToKanji)
        ' Empty text returns nothing, so ruby, emphasis and links on an empty run are dropped.
        If String.IsNullOrEmpty(html) Then
            Return String.Empty
        End If

        If Not String.IsNullOrWhiteSpace(run.RubyText) Then
            ' Ruby text is escaped and line-joined but never converted or note-wrapped.
            Dim ruby As String = FormatText(run.RubyText, False, False)
            html = StringTable.GetString574() & html & StringTable.GetString575() & ruby & StringTable.GetString576()
        End If

        If run.Underline Then
            html = StringTable.GetString577() & html & StringTable.GetString567()
        End If

        If run.Italic Then
            html = StringTable.GetString578() & html & StringTable.GetString579()
        End If

        If run.Bold Then
            html = StringTable.GetString580() & html & StringTable.GetString581()
        End If

        ' The link is the first non-blank of ResolvedHyperlink, HyperlinkTarget, and GetString262
        ' followed by the trimmed HyperlinkAnchor. It is HTML-encoded before going into the
        ' attribute.
        Dim link As String = run.ResolvedHyperlink

        If String.IsNullOrWhiteSpace(link) Then
            link = run.HyperlinkTarget
        End If

        If String.IsNullOrWhiteSpace(link) AndAlso Not String.IsNullOrWhiteSpace(run.HyperlinkAnchor) Then
            link = StringTable.GetString262() & run.HyperlinkAnchor.Trim()
        End If

        If Not String.IsNullOrWhiteSpace(link) Then
            html = StringTable.GetString582() & EncodeHtml(link) & StringTable.GetString353() & html & StringTable.GetString354()
        End If

        Return html
    End Function
End Class
End Namespace
