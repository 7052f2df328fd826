Imports System.Diagnostics
Imports System.Drawing
Imports System.Windows.Forms
Imports App.Strings

Namespace EpubValidation
''' <summary>
''' Shows the outcome of one conversion: a title, validation counts from the EpubReport, a verdict
''' line, section, TOC, image and markup counts, and the output path, followed by buttons to open
''' the file in an installed viewer, view the full report, open the output folder, or close. The
''' constructor checks and stores the result and report, resolves the viewer install path once, then
''' builds the layout. The click handlers read only those three read-only fields, so the window
''' always reflects the data passed in when it was created.
''' </summary>
Friend NotInheritable Class ResultForm

    Private ReadOnly _result As WordToVerticalEpub.ConversionResult
    Private ReadOnly _report As EpubReport
    ''' <summary>
    ''' Blank when InstallLocator finds nothing; both the launch button's enabled state and its
    ''' click handler test for that.
    ''' </summary>
    Private ReadOnly _viewerPath As String

    Public Sub New(result As WordToVerticalEpub.ConversionResult, report As EpubReport, viewerPathHint As String)
        AppInfo.SetIcon(Me)

        ' Both arguments are required because BuildUi and every handler use them without further
        ' null checks.
        If result Is Nothing Then
            Throw New ArgumentNullException(StringTable.GetString16())
        End If

        If report Is Nothing Then
            Throw New ArgumentNullException(StringTable.GetString17())
        End If

        _result = result
        _report = report
        ' Looked up once here rather than on each click, so a viewer installed while the window is
        ' open is not picked up.
        _viewerPath = InstallLocator.FindInstallPath(viewerPathHint)

        Text = StringTable.GetString18()
        StartPosition = FormStartPosition.CenterParent
        MinimumSize = New Size(620, 430)
        Size = New Size(700, 500)
        Font = New Font(StringTable.GetString1(), 10.0F)
        AutoScaleMode = AutoScaleMode.Dpi

        BuildUi()
    End Sub

    Private Sub BuildUi()
        Dim root = New TableLayoutPanel With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 6,
            .Padding = New Padding(22)
        }
        root.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        root.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        root.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        root.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        ' Only the fifth row, holding the output path box, stretches; the rows above keep their
        ' natural height and the button row stays at the bottom as the window is resized.
        root.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        root.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Controls.Add(root)

        Dim titleLabel = New Label With {
            .Text = StringTable.GetString19(),
            .AutoSize = True,
            .Font = New Font(Font.FontFamily, 16.0F, FontStyle.Bold),
            .Margin = New Padding(0, 0, 0, 14)
        }
        root.Controls.Add(titleLabel, 0, 0)

        Dim summaryLabel = New Label With {
            .AutoSize = True,
            .Font = New Font(Font.FontFamily, 12.0F, FontStyle.Bold),
            .Margin = New Padding(0, 0, 0, 12)
        }
        ' Joins the three report counts into one line; for example 0 errors, 2 warnings and 5
        ' infos give the table prefix, "0", separator, "2", separator, "5".
        summaryLabel.Text = StringTable.GetString20() & _report.ErrorCount.ToString() & StringTable.GetString21() & _report.WarningCount.ToString() & StringTable.GetString22() & _report.InfoCount.ToString()
        root.Controls.Add(summaryLabel, 0, 1)

        Dim detailLabel = New Label With {
            .AutoSize = True,
            .MaximumSize = New Size(630, 0),
            .Margin = New Padding(0, 0, 0, 14)
        }
        ' Errors outrank warnings: with ErrorCount 0 and WarningCount 2 the warning message is
        ' shown, and only a report with neither gets the third message.
        If _report.ErrorCount > 0 Then
            detailLabel.Text = StringTable.GetString23()
        ElseIf _report.WarningCount > 0 Then
            detailLabel.Text = StringTable.GetString24()
        Else
            detailLabel.Text = StringTable.GetString25()
        End If
        root.Controls.Add(detailLabel, 0, 2)

        Dim statisticsLabel = New Label With {
            .AutoSize = True,
            .MaximumSize = New Size(630, 0),
            .Margin = New Padding(0, 0, 0, 12)
        }
        Dim tocSourceText = _result.TocSource
        ' A blank TOC source from the conversion is replaced by a table fallback, so the last
        ' summary line never ends empty.
        If String.IsNullOrWhiteSpace(tocSourceText) Then
            tocSourceText = StringTable.GetString26()
        End If
        ' Three lines: section, TOC entry and image counts; then ruby, tcy, external link and note
        ' reference counts; then the TOC source.
        statisticsLabel.Text = StringTable.GetString27() & _result.SectionCount.ToString() & StringTable.GetString28() & _result.TocEntryCount.ToString() & StringTable.GetString29() & _report.ImageCount.ToString() & Environment.NewLine &
                           StringTable.GetString30() & _report.RubyCount.ToString() & StringTable.GetString31() & _report.TcyCount.ToString() & StringTable.GetString32() & _report.ExternalLinkCount.ToString() & StringTable.GetString33() & _report.NoteReferenceCount.ToString() & Environment.NewLine &
                           StringTable.GetString34() & tocSourceText
        root.Controls.Add(statisticsLabel, 0, 3)

        ' Read-only so the path can be selected and copied but not edited; it shows the path even
        ' if the file no longer exists.
        Dim pathTextBox = New TextBox With {
            .Dock = DockStyle.Top,
            .ReadOnly = True,
            .Text = _result.OutputPath,
            .Margin = New Padding(0, 4, 0, 10)
        }
        root.Controls.Add(pathTextBox, 0, 4)

        Dim buttonPanel = New FlowLayoutPanel With {
            .Dock = DockStyle.Fill,
            .AutoSize = True,
            .FlowDirection = FlowDirection.LeftToRight,
            .WrapContents = True,
            .Margin = New Padding(0, 8, 0, 0)
        }

        Dim launchButton = New Button With {
            .Text = StringTable.GetString35(),
            .AutoSize = True,
            .Padding = New Padding(12, 6, 12, 6),
            .Enabled = Not String.IsNullOrWhiteSpace(_viewerPath)
        }
        AddHandler launchButton.Click, AddressOf OnLaunchButtonClick
        buttonPanel.Controls.Add(launchButton)

        Dim detailButton = New Button With {
            .Text = StringTable.GetString36(),
            .AutoSize = True,
            .Padding = New Padding(12, 6, 12, 6),
            .Margin = New Padding(10, 0, 0, 0)
        }
        AddHandler detailButton.Click, AddressOf OnShowDetailButtonClick
        buttonPanel.Controls.Add(detailButton)

        Dim openFolderButton = New Button With {
            .Text = StringTable.GetString37(),
            .AutoSize = True,
            .Padding = New Padding(12, 6, 12, 6),
            .Margin = New Padding(10, 0, 0, 0)
        }
        AddHandler openFolderButton.Click, AddressOf OnOpenFolderButtonClick
        buttonPanel.Controls.Add(openFolderButton)

        Dim closeButton = New Button With {
            .Text = StringTable.GetString8(),
            .AutoSize = True,
            .Padding = New Padding(18, 6, 18, 6),
            .Margin = New Padding(10, 0, 0, 0),
            .DialogResult = DialogResult.OK
        }
        buttonPanel.Controls.Add(closeButton)

        AcceptButton = closeButton
        CancelButton = closeButton
        root.Controls.Add(buttonPanel, 0, 5)
    End Sub

    Private Sub OnLaunchButtonClick(sender As Object, e As EventArgs)
        ' Repeats the enabled-state test, so a call with no viewer path shows an information
        ' message instead of trying to launch.
        If String.IsNullOrWhiteSpace(_viewerPath) Then
            MessageBox.Show(Me, StringTable.GetString38(), StringTable.GetString39(), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Try
            ' Any exception from InstallLocator.LaunchWithFile is shown in a warning box instead
            ' of escaping the click handler.
            InstallLocator.LaunchWithFile(_viewerPath, _result.OutputPath)
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, StringTable.GetString40(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub OnShowDetailButtonClick(sender As Object, e As EventArgs)
        ' The report dialog is modal to this window and disposed as soon as it closes; a new one
        ' is built on every click.
        Using detailDialog As New ValidationReportForm(_report)
            detailDialog.ShowDialog(Me)
        End Using
    End Sub

    Private Sub OnOpenFolderButtonClick(sender As Object, e As EventArgs)
        ' The file is checked at click time, so an output moved or deleted after conversion
        ' produces a warning rather than a failed launch.
        If String.IsNullOrWhiteSpace(_result.OutputPath) OrElse Not IO.File.Exists(_result.OutputPath) Then
            MessageBox.Show(Me, StringTable.GetString41(), StringTable.GetString42(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Try
            ' Starts a shell-executed process whose program and argument come from the string
            ' table, with the output path placed between two table strings in the argument.
            Process.Start(New ProcessStartInfo(StringTable.GetString43(), StringTable.GetString44() & _result.OutputPath & StringTable.GetString45()) With {
                .UseShellExecute = True
            })
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, StringTable.GetString46(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

End Class
End Namespace
