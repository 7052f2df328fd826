Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports App.Strings

Namespace EpubValidation
''' <summary>
''' Shows one EpubReport as a summary line over a read-only text view of report.BuildSummary(), with
''' buttons to copy that text or save it as a file.
''' </summary>
Friend NotInheritable Class ValidationReportForm
    Inherits Form

    ''' <summary>
    ''' Kept after construction because the save handler reads EpubPath from it to suggest a folder
    ''' and file name.
    ''' </summary>
    Private ReadOnly report As EpubReport

    ''' <summary>
    ''' The report must be assigned and the form Font set before BuildLayout runs, because the
    ''' layout reads the report's counts and derives the bold summary font from the form Font.
    ''' </summary>
    Public Sub New(report As EpubReport)
        AppInfo.SetIcon(Me)
        Me.report = report
        Text = StringTable.GetString650()
        StartPosition = FormStartPosition.CenterParent
        MinimumSize = New Size(720, 560)
        Size = New Size(880, 700)
        Font = New Font(StringTable.GetString1(), 10)
        AutoScaleMode = AutoScaleMode.Dpi
        BuildLayout()
    End Sub

    Private Sub BuildLayout()
        ' Three rows: the summary and the button strip take their natural height, and the middle
        ' row with the report text gets all remaining space, so only the text grows when the
        ' window is resized.
        Dim root As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 3,
            .Padding = New Padding(14)
        }
        root.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        root.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        root.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Controls.Add(root)

        Dim summaryText As String
        ' Errors take precedence: 2 errors and 5 warnings shows both counts, 0 errors and 3
        ' warnings shows only the warning count, and zero of both shows the third message.
        If report.ErrorCount > 0 Then
            summaryText = StringTable.GetString822() & report.ErrorCount.ToString() & StringTable.GetString823() & report.WarningCount.ToString()
        ElseIf report.WarningCount > 0 Then
            summaryText = StringTable.GetString824() & report.WarningCount.ToString()
        Else
            summaryText = StringTable.GetString825()
        End If
        Dim summary As New Label() With {
            .Text = summaryText,
            .AutoSize = True,
            .Dock = DockStyle.Top,
            .Font = New Font(Font, FontStyle.Bold),
            .Margin = New Padding(0, 0, 0, 10)
        }
        root.Controls.Add(summary, 0, 0)

        ' reportTextBox is a field created in the partial class, so it exists before this runs and
        ' the copy and save handlers can read the same text later.
        reportTextBox.Dock = DockStyle.Fill
        reportTextBox.Multiline = True
        reportTextBox.ReadOnly = True
        reportTextBox.ScrollBars = ScrollBars.Both
        ' With wrapping off and both scroll bars on, long report lines stay on one line and scroll
        ' horizontally.
        reportTextBox.WordWrap = False
        reportTextBox.Font = New Font(StringTable.GetString1(), 9.5F)
        reportTextBox.Text = report.BuildSummary()
        root.Controls.Add(reportTextBox, 0, 1)

        ' Buttons flow right to left, so the first one added (close) ends up rightmost, then save,
        ' then copy.
        Dim buttons As New FlowLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .AutoSize = True,
            .FlowDirection = FlowDirection.RightToLeft,
            .WrapContents = False,
            .Margin = New Padding(0, 10, 0, 0)
        }
        Dim closeButton As New Button() With {
            .Text = StringTable.GetString8(),
            .AutoSize = True,
            .Padding = New Padding(12, 5, 12, 5)
        }
        AddHandler closeButton.Click, Sub()
                                          Close()
                                      End Sub
        buttons.Controls.Add(closeButton)

        Dim saveButton As New Button() With {
            .Text = StringTable.GetString826(),
            .AutoSize = True,
            .Padding = New Padding(12, 5, 12, 5)
        }
        AddHandler saveButton.Click, AddressOf SaveReportButton_Click
        buttons.Controls.Add(saveButton)

        Dim copyButton As New Button() With {
            .Text = StringTable.GetString827(),
            .AutoSize = True,
            .Padding = New Padding(12, 5, 12, 5)
        }
        AddHandler copyButton.Click, AddressOf CopyReportButton_Click
        buttons.Controls.Add(copyButton)

        root.Controls.Add(buttons, 0, 2)
        ' Close is both the accept and cancel button, so Enter and Escape both close the dialog.
        AcceptButton = closeButton
        CancelButton = closeButton
    End Sub

    ''' <summary>
    ''' Copies the text box contents, not a fresh BuildSummary, so it matches what the user sees.
    ''' </summary>
    Private Sub CopyReportButton_Click(sender As Object, e As EventArgs)
        Try
            ' Clipboard.SetText throws on an empty string and when another process holds the
            ' clipboard; the catch turns any such failure into a warning box.
            Clipboard.SetText(reportTextBox.Text)
            MessageBox.Show(Me, StringTable.GetString828(), StringTable.GetString650(), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, StringTable.GetString479(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Suggests a file next to the e-book, then writes the report text only if the user confirms
    ''' the dialog.
    ''' </summary>
    Private Sub SaveReportButton_Click(sender As Object, e As EventArgs)
        Using dialog As New SaveFileDialog()
            dialog.Title = StringTable.GetString829()
            dialog.Filter = StringTable.GetString830()
            dialog.DefaultExt = StringTable.GetString476()
            dialog.AddExtension = True
            ' Any failure while deriving the suggested folder and name is swallowed, so the dialog
            ' still opens with its default location.
            Try
                ' For an EpubPath of C:\Books\novel.epub this gives C:\Books and novel, and the
                ' proposed file name is novel followed by the table suffix.
                Dim directoryName = Path.GetDirectoryName(report.EpubPath)
                Dim fileNameWithoutExt = Path.GetFileNameWithoutExtension(report.EpubPath)
                ' A bare file name yields an empty directory, in which case InitialDirectory is
                ' left unset.
                If Not String.IsNullOrWhiteSpace(directoryName) Then
                    dialog.InitialDirectory = directoryName
                End If
                dialog.FileName = fileNameWithoutExt & StringTable.GetString831()
            Catch
            End Try

            ' Cancelling the dialog writes nothing.
            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If

            ' UTF8Encoding(False) writes UTF-8 without a byte order mark, and an existing file of
            ' that name is overwritten. A write error, such as a read-only target, is shown as a
            ' warning.
            Try
                File.WriteAllText(dialog.FileName, reportTextBox.Text, New System.Text.UTF8Encoding(False))
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, StringTable.GetString478(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Using
    End Sub

End Class
End Namespace
