Option Strict On
Option Explicit On

Namespace EpubValidation
    ''' <summary>EPUBの検査で出力する1行分の報告です。</summary>
    Friend NotInheritable Class ValidationIssue
        ''' <summary>報告の重大度です。</summary>
        Public Property Severity As IssueSeverity
        ''' <summary>利用者向けのメッセージです。</summary>
        Public Property Message As String = String.Empty
    End Class

    ''' <summary>EPUBの検査結果の報告です。</summary>
    Friend NotInheritable Class EpubReport
        ''' <summary>対象EPUBファイルのパスです。</summary>
        Public Property EpubPath As String = String.Empty
        ''' <summary>対象ファイルのサイズ（バイト）です。</summary>
        Public Property FileSizeBytes As Long
        ''' <summary>XHTMLファイル数です。</summary>
        Public Property XhtmlCount As Integer
        ''' <summary>画像ファイル数です。</summary>
        Public Property ImageCount As Integer
        ''' <summary>目次リンク数です。</summary>
        Public Property TocLinkCount As Integer
        ''' <summary>ruby要素数です。</summary>
        Public Property RubyCount As Integer
        ''' <summary>tcy要素数です。</summary>
        Public Property TcyCount As Integer
        ''' <summary>内部リンク数です。</summary>
        Public Property InternalLinkCount As Integer
        ''' <summary>外部リンク数です。</summary>
        Public Property ExternalLinkCount As Integer
        ''' <summary>脚注または後注への参照数です。</summary>
        Public Property NoteReferenceCount As Integer
        ''' <summary>メタ表現数です。</summary>
        Public Property MetaExpressionCount As Integer
        ''' <summary>メタ表現の例です。</summary>
        Public Property MetaExpressionExamples As List(Of String) = New List(Of String)()
        ''' <summary>個別の報告行の一覧です。</summary>
        Public Property Issues As List(Of ValidationIssue) = New List(Of ValidationIssue)()

        ''' <summary>エラー件数です。</summary>
        Public ReadOnly Property ErrorCount As Integer
            Get
                ' Counts by scanning Issues on every read, so the value always matches the list.
                ' This getter counts entries whose Severity is IssueSeverity.Secondary, and both
                ' BuildSummary and HasBlockingErrors rely on it.
                Dim count As Integer = 0
                For Each issue As ValidationIssue In Issues
                    If issue.Severity = IssueSeverity.Secondary Then
                        count = count + 1
                    End If
                Next
                Return count
            End Get
        End Property

        ''' <summary>警告件数です。</summary>
        Public ReadOnly Property WarningCount As Integer
            Get
                ' Same scan as ErrorCount, here counting IssueSeverity.Primary entries. BuildSummary
                ' adds an extra line after the verdict when this is non-zero.
                Dim count As Integer = 0
                For Each issue As ValidationIssue In Issues
                    If issue.Severity = IssueSeverity.Primary Then
                        count = count + 1
                    End If
                Next
                Return count
            End Get
        End Property

        ''' <summary>情報件数です。</summary>
        Public ReadOnly Property InfoCount As Integer
            Get
                ' Same scan again, for IssueSeverity.None entries. An empty Issues list gives zero
                ' for all three counts.
                Dim count As Integer = 0
                For Each issue As ValidationIssue In Issues
                    If issue.Severity = IssueSeverity.None Then
                        count = count + 1
                    End If
                Next
                Return count
            End Get
        End Property

        ''' <summary>致命的な問題があるかどうかです。</summary>
        Public ReadOnly Property HasBlockingErrors As Boolean
            Get
                ' True as soon as one IssueSeverity.Secondary entry exists, because it derives
                ' directly from ErrorCount.
                Return ErrorCount > 0
            End Get
        End Property

        ''' <summary>重大度 IssueSeverity.None の報告行を追加します。</summary>
        Public Sub AddInfo(message As String)
            ' Each of the three public adders only picks a severity and passes the message to
            ' AddIssue, so the blank filtering and trimming apply to all of them.
            Me.AddIssue(IssueSeverity.None, message)
        End Sub

        ''' <summary>重大度 IssueSeverity.Primary の報告行を追加します。</summary>
        Public Sub AddWarning(message As String)
            Me.AddIssue(IssueSeverity.Primary, message)
        End Sub

        ''' <summary>重大度 IssueSeverity.Secondary の報告行を追加します。</summary>
        Public Sub AddError(message As String)
            Me.AddIssue(IssueSeverity.Secondary, message)
        End Sub

        ''' <summary>空でない報告行を追加します。</summary>
        Private Sub AddIssue(severity As IssueSeverity, message As String)
            ' Null, empty or whitespace-only messages are dropped silently, so no blank report
            ' line is ever stored. Kept messages are trimmed, e.g. "  missing file " is stored as
            ' "missing file". Duplicates are not merged.
            If Not String.IsNullOrWhiteSpace(message) Then
                Issues.Add(New ValidationIssue() With {
                    .Severity = severity,
                    .Message = message.Trim()
                })
            End If
        End Sub

        ''' <summary>報告書の本文を作成します。</summary>
        Public Function BuildSummary() As String
            ' Builds the report top to bottom: header lines, path, formatted size, the three
            ' severity counts, all element counts on one line, a verdict, an optional
            ' meta-expression block, and finally the issues grouped by severity. All labels come
            ' from App.Strings.StringTable.
            Dim builder As Text.StringBuilder = New Text.StringBuilder()
            builder.AppendLine(App.Strings.StringTable.GetString704())
            builder.AppendLine(App.Strings.StringTable.GetString705())
            builder.Append(App.Strings.StringTable.GetString469()).AppendLine(EpubPath)
            builder.Append(App.Strings.StringTable.GetString706()).Append(FormatFileSize(FileSizeBytes)).AppendLine()
            builder.Append(App.Strings.StringTable.GetString707()).Append(ErrorCount).Append(App.Strings.StringTable.GetString708()).Append(WarningCount).Append(App.Strings.StringTable.GetString709()).Append(InfoCount).AppendLine()
            builder.Append(App.Strings.StringTable.GetString710()).Append(XhtmlCount)
            builder.Append(App.Strings.StringTable.GetString711()).Append(ImageCount)
            builder.Append(App.Strings.StringTable.GetString712()).Append(TocLinkCount)
            builder.Append(App.Strings.StringTable.GetString713()).Append(InternalLinkCount)
            builder.Append(App.Strings.StringTable.GetString714()).Append(ExternalLinkCount)
            builder.Append(App.Strings.StringTable.GetString715()).Append(NoteReferenceCount)
            builder.Append(App.Strings.StringTable.GetString716()).Append(RubyCount)
            builder.Append(App.Strings.StringTable.GetString717()).Append(TcyCount)
            builder.Append(App.Strings.StringTable.GetString718()).Append(MetaExpressionCount).AppendLine()
            builder.AppendLine()
            ' The verdict depends only on ErrorCount. Warnings add a line but never change which
            ' verdict line is chosen.
            If ErrorCount = 0 Then
                builder.AppendLine(App.Strings.StringTable.GetString719())
            Else
                builder.AppendLine(App.Strings.StringTable.GetString720())
            End If
            If WarningCount > 0 Then
                builder.AppendLine(App.Strings.StringTable.GetString721())
            End If
            builder.AppendLine()

            ' The block appears only when MetaExpressionCount is positive. It lists every stored
            ' example, and when the count exceeds the examples held it prints the remainder; a
            ' count of 12 with 5 examples gives 5 example lines followed by 7.
            If MetaExpressionCount > 0 Then
                builder.AppendLine(App.Strings.StringTable.GetString722())
                builder.Append(App.Strings.StringTable.GetString723()).Append(MetaExpressionCount).AppendLine(App.Strings.StringTable.GetString724())
                For Each example As String In MetaExpressionExamples
                    builder.Append(App.Strings.StringTable.GetString725()).AppendLine(example)
                Next
                If MetaExpressionCount > MetaExpressionExamples.Count Then
                    builder.Append(App.Strings.StringTable.GetString726()).Append(MetaExpressionCount - MetaExpressionExamples.Count).AppendLine(App.Strings.StringTable.GetString724())
                End If
                builder.AppendLine(App.Strings.StringTable.GetString727())
                builder.AppendLine()
            End If

            ' Groups are written in the order Secondary, Primary, None. A group with no entries
            ' produces no heading and no blank line.
            AppendIssues(builder, IssueSeverity.Secondary, App.Strings.StringTable.GetString728())
            AppendIssues(builder, IssueSeverity.Primary, App.Strings.StringTable.GetString729())
            AppendIssues(builder, IssueSeverity.None, App.Strings.StringTable.GetString730())
            Return builder.ToString()
        End Function

        ''' <summary>指定した重大度の報告行をまとめて追加します。</summary>
        Private Sub AppendIssues(builder As Text.StringBuilder, severity As IssueSeverity, heading As String)
            ' The heading is written just before the first matching issue, and issues keep their
            ' insertion order within the group. The trailing blank line is added only when at
            ' least one line was written, so empty severities leave no trace in the summary.
            Dim headingWritten As Boolean = False
            For Each issue As ValidationIssue In Issues
                If issue.Severity = severity Then
                    If Not headingWritten Then
                        ' Heading lines and issue lines each get a prefix from the string table.
                        ' The issue prefix is the same one used for the meta-expression examples.
                        builder.Append(App.Strings.StringTable.GetString731()).AppendLine(heading)
                        headingWritten = True
                    End If
                    builder.Append(App.Strings.StringTable.GetString725()).AppendLine(issue.Message)
                End If
            Next
            If headingWritten Then
                builder.AppendLine()
            End If
        End Sub

        ''' <summary>利用者が読みやすい形式でファイルサイズを表します。</summary>
        Private Shared Function FormatFileSize(size As Long) As String
            Dim result As String
            ' There are three ranges. Below 1024 bytes the raw integer is shown. Below 1048576 the
            ' size is divided by 1024.0 to give a Double, e.g. 1536 gives 1.5. Otherwise it is
            ' divided by 1048576.0, e.g. 3145728 gives 3.0. The numeric formats and unit suffixes
            ' come from the string table, and a negative size falls into the first branch.
            If size < 1024L Then
                result = size.ToString() & App.Strings.StringTable.GetString732()
            ElseIf size < 1048576L Then
                result = (size / 1024.0R).ToString(App.Strings.StringTable.GetString733()) & App.Strings.StringTable.GetString734()
            Else
                result = (size / 1048576.0R).ToString(App.Strings.StringTable.GetString735()) & App.Strings.StringTable.GetString736()
            End If
            Return result
        End Function
    End Class
End Namespace
