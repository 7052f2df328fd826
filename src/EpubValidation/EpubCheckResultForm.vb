Imports System.IO
Imports System.Text
Imports App.Strings

Namespace EpubValidation
Partial Friend NotInheritable Class EpubCheckResultForm

    ''' <summary>
    ''' Set once in the constructor and then only read, by BuildLayout and BuildReportText.
    ''' </summary>
    Private ReadOnly _result As ValidationResult

    ''' <summary>
    ''' _outputBox is ReadOnly in the Designer partial, so it can only be created here; it, _result
    ''' and Font must all be set before BuildLayout, which reads them.
    ''' </summary>
    Public Sub New(result As ValidationResult)
        _outputBox = New TextBox()
        AppInfo.SetIcon(Me)
        _result = result

        Text = StringTable.GetString461()
        StartPosition = FormStartPosition.CenterParent
        MinimumSize = New Size(760, 520)
        Size = New Size(920, 700)
        ' Set before BuildLayout because the summary label derives its bold font from this one.
        Font = New Font(StringTable.GetUiFontName(), 10.0F)

        BuildLayout()
    End Sub

    Private Sub BuildLayout()
        ' Three rows: an auto-sized summary, the output box taking all remaining height, and an
        ' auto-sized button bar.
        Dim layout As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
        .ColumnCount = 1,
        .RowCount = 3,
        .Padding = New Padding(14)
    }
        layout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        layout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Controls.Add(layout)

        ' For example, 2 errors, 5 warnings and exit code 1 give those three numbers joined by the
        ' GetString462, GetString463 and GetString464 labels.
        Dim summary As String = StringTable.GetString462() & _result.ErrorCount.ToString() & StringTable.GetString463() & _result.WarningCount.ToString() & StringTable.GetString464() & _result.ExitCode.ToString()
        Dim summaryLabel As New Label() With {
            .Text = summary,
            .AutoSize = True,
            .Font = New Font(Font, FontStyle.Bold),
            .Margin = New Padding(0, 0, 0, 8)
        }
        layout.Controls.Add(summaryLabel, 0, 0)

        _outputBox.Dock = DockStyle.Fill
        _outputBox.Multiline = True
        _outputBox.ReadOnly = True
        _outputBox.ScrollBars = ScrollBars.Both
        ' With wrapping off and both scroll bars shown, each validator line stays on one row.
        _outputBox.WordWrap = False
        _outputBox.Font = New Font(StringTable.GetString465(), 9.5F)
        ' The box holds the only copy of the report; copy and save both read _outputBox.Text
        ' rather than rebuilding it.
        _outputBox.Text = BuildReportText()
        layout.Controls.Add(_outputBox, 0, 1)

        Dim buttonPanel As New FlowLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .AutoSize = True,
            .FlowDirection = FlowDirection.LeftToRight,
            .Margin = New Padding(0, 10, 0, 0)
        }

        Dim copyButton As New Button()
        copyButton.Text = StringTable.GetString466()
        copyButton.AutoSize = True
        copyButton.Padding = New Padding(10, 5, 10, 5)
        ' Clipboard access can fail, for example when another process holds the clipboard; the
        ' error is shown as a warning and the form stays open.
        AddHandler copyButton.Click, Sub(sender As Object, args As EventArgs)
                                         Try
                                             Clipboard.SetText(_outputBox.Text)
                                         Catch ex As Exception
                                             MessageBox.Show(Me, ex.Message, StringTable.GetString479(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                         End Try
                                     End Sub
        buttonPanel.Controls.Add(copyButton)

        Dim saveButton As New Button()
        saveButton.Text = StringTable.GetString467()
        saveButton.AutoSize = True
        saveButton.Padding = New Padding(10, 5, 10, 5)
        AddHandler saveButton.Click, AddressOf SaveButton_Click
        buttonPanel.Controls.Add(saveButton)

        Dim closeButton As New Button()
        closeButton.Text = StringTable.GetCloseButtonText()
        closeButton.AutoSize = True
        closeButton.Padding = New Padding(10, 5, 10, 5)
        AddHandler closeButton.Click, Sub()
                                          Close()
                                      End Sub
        buttonPanel.Controls.Add(closeButton)

        layout.Controls.Add(buttonPanel, 0, 2)
    End Sub

    ''' <summary>
    ''' Header lines with the paths, exit code and counts come first, then a blank line, then the
    ''' combined validator output unchanged.
    ''' </summary>
    Private Function BuildReportText() As String
        Dim builder As New StringBuilder()
        builder.AppendLine(StringTable.GetString461())
        builder.AppendLine(StringTable.GetString468())
        builder.AppendLine(StringTable.GetString469() & _result.EpubPath)
        builder.AppendLine(StringTable.GetString470() & _result.JarPath)
        builder.AppendLine(StringTable.GetString471() & _result.JavaPath)
        builder.AppendLine(StringTable.GetString472() & _result.ExitCode.ToString())
        builder.AppendLine(StringTable.GetString462() & _result.ErrorCount.ToString())
        builder.AppendLine(StringTable.GetString473() & _result.WarningCount.ToString())
        builder.AppendLine()
        builder.AppendLine(_result.Output)
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Cancelling the dialog writes nothing; write errors such as a read-only target are shown as a
    ''' warning and the form stays open.
    ''' </summary>
    Private Sub SaveButton_Click(sender As Object, e As EventArgs)
        Using dialog As New SaveFileDialog()
            dialog.Title = StringTable.GetString474()
            dialog.Filter = StringTable.GetString475()
            dialog.DefaultExt = StringTable.GetString476()
            dialog.AddExtension = True
            dialog.FileName = StringTable.GetString477()

            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return

            Try
                ' Overwrites an existing file; SaveFileDialog asks about overwriting by default
                ' before returning OK.
                File.WriteAllText(dialog.FileName, _outputBox.Text, Encoding.UTF8)
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, StringTable.GetString478(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Using
    End Sub
End Class
End Namespace
