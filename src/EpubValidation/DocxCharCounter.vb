Imports System.IO
Imports System.IO.Compression
Imports System.Xml.Linq
Imports App.Strings

Namespace EpubValidation
''' <summary>
''' Counts the non-whitespace characters in a .docx body by opening the file as a zip archive,
''' parsing the document entry named by the string table, and walking every paragraph element under
''' the body in WordNamespace. Paragraphs that IsExcludedParagraph matches by style are skipped
''' whole, and only text elements inside the remaining paragraphs add to the total.
''' </summary>
Friend NotInheritable Class DocxCharCounter
    Private Shared ReadOnly WordNamespace As XNamespace = StringTable.GetString47()

    Private Sub New()
    End Sub

    Public Shared Function CountCharacters(docxPath As String) As Integer
        ' A blank path, missing file, missing entry, rootless document or missing body all yield
        ' 0; an unreadable archive or malformed XML still throws.
        If String.IsNullOrWhiteSpace(docxPath) OrElse Not File.Exists(docxPath) Then
            Return 0
        End If

        Using archive = ZipFile.OpenRead(docxPath)
            Dim documentEntry = archive.GetEntry(StringTable.GetString48())
            If documentEntry Is Nothing Then
                Return 0
            End If

            Using documentStream = documentEntry.Open()
                Dim document = XDocument.Load(documentStream)
                If document.Root Is Nothing Then
                    Return 0
                End If

                Dim body = document.Root.Element(WordNamespace + StringTable.GetString49())
                If body Is Nothing Then
                    Return 0
                End If

                Dim totalCharacters = 0
                ' Descendants reaches paragraphs at any depth under the body, so paragraphs inside
                ' tables and other nested containers are counted too.
                For Each paragraphNode In body.Descendants(WordNamespace + StringTable.GetString50())
                    If IsExcludedParagraph(paragraphNode) Then
                        Continue For
                    End If

                    ' Text of a paragraph nested inside this one, such as a text box, is left to
                    ' that paragraph, so it is counted once and an excluded one is not counted.
                    For Each textNode In paragraphNode.Descendants(WordNamespace + StringTable.GetString51()).Where(Function(t) t.Ancestors(WordNamespace + StringTable.GetString50()).First() Is paragraphNode)
                        Dim text = textNode.Value
                        For Each currentChar In text
                            ' Every whitespace character is skipped, so the text "あ い" counts as
                            ' 2.
                            If Not Char.IsWhiteSpace(currentChar) Then
                                totalCharacters += 1
                            End If
                        Next
                    Next
                Next

                Return totalCharacters
            End Using
        End Using
    End Function

    Private Shared Function IsExcludedParagraph(paragraphNode As XElement) As Boolean
        ' A paragraph is counted unless it has properties, a style element and a value attribute;
        ' a missing link at any level means it is kept.
        Dim propertiesNode = paragraphNode.Element(WordNamespace + StringTable.GetString52())
        If propertiesNode Is Nothing Then
            Return False
        End If

        Dim styleNode = propertiesNode.Element(WordNamespace + StringTable.GetString53())
        If styleNode Is Nothing Then
            Return False
        End If

        Dim valueAttribute = styleNode.Attribute(WordNamespace + StringTable.GetString54())
        If valueAttribute Is Nothing Then
            Return False
        End If

        Dim styleText = valueAttribute.Value.Trim()
        ' After trimming, a case-insensitive prefix match or either of two exact style names
        ' excludes the paragraph.
        If styleText.StartsWith(StringTable.GetString55(), StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        If String.Equals(styleText, StringTable.GetString56(), StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(styleText, StringTable.GetString57(), StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        Return False
    End Function

End Class
End Namespace
