Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports App.Strings

Namespace EpubValidation
''' <summary>
''' Lets the user pick or auto-detect three file paths, shows whether each file exists, and on apply
''' checks them and saves or clears each stored setting.
''' </summary>
Friend NotInheritable Class SettingsForm
    Inherits Form

    ''' <summary>
    ''' DetectToolPaths runs after BuildLayout so the detected paths and status texts go into
    ''' controls that are already placed in the grid.
    ''' </summary>
    Public Sub New()
        AppInfo.SetIcon(Me)
        Text = StringTable.GetString832() & AppInfo.DisplayName
        StartPosition = FormStartPosition.CenterParent
        MinimumSize = New Size(760, 380)
        Size = New Size(860, 430)
        Font = New Font(StringTable.GetString1(), 10)
        AutoScaleMode = AutoScaleMode.Dpi
        BuildLayout()
        DetectToolPaths()
    End Sub

    Private Sub BuildLayout()
        ' Rows are title, description, the settings grid taking the remaining height, and the
        ' button strip.
        Dim root As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 4,
            .Padding = New Padding(18)
        }
        root.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        root.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        root.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        root.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Controls.Add(root)

        Dim titleLabel As New Label() With {
            .Text = StringTable.GetString833(),
            .AutoSize = True,
            .Font = New Font(Font.FontFamily, 14, FontStyle.Bold),
            .Margin = New Padding(0, 0, 0, 6)
        }
        root.Controls.Add(titleLabel, 0, 0)

        Dim descriptionLabel As New Label() With {
            .Text = StringTable.GetString834(),
            .AutoSize = True,
            .Margin = New Padding(0, 0, 0, 14)
        }
        root.Controls.Add(descriptionLabel, 0, 1)

        Dim settingsGrid As New TableLayoutPanel() With {
            .Dock = DockStyle.Top,
            .ColumnCount = 4,
            .RowCount = 3,
            .AutoSize = True,
            .Margin = New Padding(0)
        }
        ' The first column has a fixed width of 145 so the three name labels line up; the path
        ' column takes all spare width, and the two button columns fit their buttons.
        settingsGrid.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 145))
        settingsGrid.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        settingsGrid.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        settingsGrid.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        root.Controls.Add(settingsGrid, 0, 2)

        ' Each row pairs a text box and status label from the partial class with a browse handler
        ' and a handler that reruns detection on the current text.
        AddToolPathRow(settingsGrid, 0, StringTable.GetString39(), viewerPathTextBox, viewerStatusLabel, AddressOf ViewerBrowseButton_Click, AddressOf ViewerAutoDetectButton_Click)
        AddToolPathRow(settingsGrid, 1, StringTable.GetString448(), epubCheckJarTextBox, epubCheckJarStatusLabel, AddressOf EpubCheckJarBrowseButton_Click, AddressOf EpubCheckJarAutoDetectButton_Click)
        AddToolPathRow(settingsGrid, 2, StringTable.GetString835(), javaPathTextBox, javaStatusLabel, AddressOf JavaBrowseButton_Click, AddressOf JavaAutoDetectButton_Click)

        ' Right-to-left flow puts apply rightmost, then close, then about.
        Dim buttons As New FlowLayoutPanel() With {
            .Dock = DockStyle.Bottom,
            .AutoSize = True,
            .FlowDirection = FlowDirection.RightToLeft,
            .WrapContents = False,
            .Margin = New Padding(0, 16, 0, 0)
        }
        Dim applyButton As New Button() With {
            .Text = StringTable.GetString836(),
            .AutoSize = False,
            .Height = 38,
            .Width = 118,
            .Padding = New Padding(0)
        }
        AddHandler applyButton.Click, AddressOf ApplyButton_Click
        buttons.Controls.Add(applyButton)

        Dim closeButton As New Button() With {
            .Text = StringTable.GetString602(),
            .AutoSize = False,
            .Height = 38,
            .Width = 100,
            .Padding = New Padding(0),
            .Margin = New Padding(8, 0, 0, 0)
        }
        AddHandler closeButton.Click, Sub()
                                          ' Close sets Cancel explicitly so a caller can tell it
                                          ' apart from the OK set by a successful apply.
                                          DialogResult = System.Windows.Forms.DialogResult.Cancel
                                          Close()
                                      End Sub
        buttons.Controls.Add(closeButton)

        Dim aboutButton As New Button() With {
            .Text = StringTable.GetString837(),
            .AutoSize = False,
            .Height = 38,
            .Width = 118,
            .Padding = New Padding(0),
            .Margin = New Padding(8, 0, 0, 0)
        }
        AddHandler aboutButton.Click, Sub()
                                          ' The about form is shown modally and disposed when it
                                          ' closes.
                                          Using aboutForm As New AboutForm()
                                              aboutForm.ShowDialog(Me)
                                          End Using
                                      End Sub
        buttons.Controls.Add(aboutButton)

        root.Controls.Add(buttons, 0, 3)
        ' Enter runs the same validation and save as clicking apply; Escape closes without saving.
        AcceptButton = applyButton
        CancelButton = closeButton
    End Sub

    ''' <summary>
    ''' Shared and driven only by its parameters, so all three rows get identical layout; row styles
    ''' are appended in call order, so rows must be added as 0, 1, 2 for each style to match its
    ''' row.
    ''' </summary>
    Private Shared Sub AddToolPathRow(grid As TableLayoutPanel, rowIndex As Integer, labelText As String, textBox As TextBox, statusLabel As Label, browseClick As EventHandler, autoDetectClick As EventHandler)
        grid.RowStyles.Add(New RowStyle(SizeType.AutoSize))

        Dim nameLabel As New Label() With {
            .Text = labelText,
            .AutoSize = True,
            .Anchor = AnchorStyles.Left,
            .Margin = New Padding(0, 10, 8, 10)
        }
        grid.Controls.Add(nameLabel, 0, rowIndex)

        ' A nested one-column table stacks the path box above its status label inside one grid
        ' cell.
        Dim pathContainer As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 2,
            .AutoSize = True,
            .Margin = New Padding(0, 4, 8, 4)
        }
        With pathContainer.RowStyles
            .Add(New RowStyle(SizeType.AutoSize))
            .Add(New RowStyle(SizeType.AutoSize))
        End With

        textBox.Dock = DockStyle.Top
        pathContainer.Controls.Add(textBox, 0, 0)

        statusLabel.AutoSize = True
        statusLabel.Margin = New Padding(0, 3, 0, 0)
        pathContainer.Controls.Add(statusLabel, 0, 1)
        grid.Controls.Add(pathContainer, 1, rowIndex)

        Dim browseButton As New Button() With {
            .Text = StringTable.GetString620(),
            .AutoSize = False,
            .Width = 82,
            .Height = 34,
            .Padding = New Padding(0),
            .Anchor = AnchorStyles.Top,
            .Margin = New Padding(0, 5, 6, 0)
        }
        AddHandler browseButton.Click, browseClick
        grid.Controls.Add(browseButton, 2, rowIndex)

        Dim autoDetectButton As New Button() With {
            .Text = StringTable.GetString838(),
            .AutoSize = False,
            .Width = 92,
            .Height = 34,
            .Padding = New Padding(0),
            .Anchor = AnchorStyles.Top,
            .Margin = New Padding(0, 5, 0, 0)
        }
        AddHandler autoDetectButton.Click, autoDetectClick
        grid.Controls.Add(autoDetectButton, 3, rowIndex)
    End Sub

    ''' <summary>
    ''' Fills every box from detection and then refreshes all three status labels in one pass.
    ''' </summary>
    Private Sub DetectToolPaths()
        viewerPathTextBox.Text = InstallLocator.FindInstallPath(StringTable.GetString444())
        epubCheckJarTextBox.Text = EpubCheckRunner.FindValidatorJar(StringTable.GetString444())
        ' Unlike the first two rows, detection here is seeded with the box's current text.
        javaPathTextBox.Text = EpubCheckRunner.FindJavaExecutable(javaPathTextBox.Text.Trim())
        UpdateToolPathStatus()
    End Sub

    ''' <summary>
    ''' Only existence is checked here; the extension and file name rules are enforced when
    ''' applying. File.Exists returns false for an empty path, so a blank box shows the missing
    ''' status.
    ''' </summary>
    Private Sub UpdateToolPathStatus()
        SetToolPathStatus(viewerStatusLabel, File.Exists(viewerPathTextBox.Text), StringTable.GetString839(), StringTable.GetString840())
        SetToolPathStatus(epubCheckJarStatusLabel, File.Exists(epubCheckJarTextBox.Text), StringTable.GetString839(), StringTable.GetString840())
        SetToolPathStatus(javaStatusLabel, File.Exists(javaPathTextBox.Text), StringTable.GetString839(), StringTable.GetString840())
    End Sub

    ''' <summary>
    ''' Both states use the same prefix and differ only in the appended text and the colour: dark
    ''' green when the file exists, firebrick when it is missing.
    ''' </summary>
    Private Shared Sub SetToolPathStatus(label As Label, exists As Boolean, existsText As String, missingText As String)
        If exists Then
            label.Text = StringTable.GetString841() & existsText
            label.ForeColor = Color.DarkGreen
        Else
            label.Text = StringTable.GetString841() & missingText
            label.ForeColor = Color.Firebrick
        End If
    End Sub

    ''' <summary>
    ''' CheckFileExists makes the dialog refuse names that do not exist, so a confirmed pick always
    ''' shows the found status; cancelling leaves the box unchanged.
    ''' </summary>
    Private Sub ViewerBrowseButton_Click(sender As Object, e As EventArgs)
        Using dialog As New OpenFileDialog()
            dialog.Title = StringTable.GetString842()
            dialog.Filter = StringTable.GetString843()
            dialog.CheckFileExists = True
            SetInitialFileDialogPath(dialog, viewerPathTextBox.Text)

            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If

            viewerPathTextBox.Text = dialog.FileName
            UpdateToolPathStatus()
        End Using
    End Sub

    Private Sub EpubCheckJarBrowseButton_Click(sender As Object, e As EventArgs)
        Using dialog As New OpenFileDialog()
            dialog.Title = StringTable.GetString844()
            dialog.Filter = StringTable.GetString845()
            dialog.CheckFileExists = True
            SetInitialFileDialogPath(dialog, epubCheckJarTextBox.Text)

            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If

            epubCheckJarTextBox.Text = dialog.FileName
            UpdateToolPathStatus()
        End Using
    End Sub

    Private Sub JavaBrowseButton_Click(sender As Object, e As EventArgs)
        Using dialog As New OpenFileDialog()
            dialog.Title = StringTable.GetString846()
            dialog.Filter = StringTable.GetString847()
            dialog.CheckFileExists = True
            SetInitialFileDialogPath(dialog, javaPathTextBox.Text)

            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If

            javaPathTextBox.Text = dialog.FileName
            UpdateToolPathStatus()
        End Using
    End Sub

    ''' <summary>
    ''' Replaces the box with whatever the locator returns for the trimmed current text, then
    ''' refreshes the status.
    ''' </summary>
    Private Sub ViewerAutoDetectButton_Click(sender As Object, e As EventArgs)
        viewerPathTextBox.Text = InstallLocator.FindInstallPath(viewerPathTextBox.Text.Trim())
        UpdateToolPathStatus()
    End Sub

    Private Sub EpubCheckJarAutoDetectButton_Click(sender As Object, e As EventArgs)
        epubCheckJarTextBox.Text = EpubCheckRunner.FindValidatorJar(epubCheckJarTextBox.Text.Trim())
        UpdateToolPathStatus()
    End Sub

    Private Sub JavaAutoDetectButton_Click(sender As Object, e As EventArgs)
        javaPathTextBox.Text = EpubCheckRunner.FindJavaExecutable(javaPathTextBox.Text.Trim())
        UpdateToolPathStatus()
    End Sub

    ''' <summary>
    ''' All three paths are checked before anything is saved, so one bad path stops the apply with
    ''' its warning and nothing is persisted or cleared.
    ''' </summary>
    Private Sub ApplyButton_Click(sender As Object, e As EventArgs)
        If Not ValidateToolPath(viewerPathTextBox.Text, StringTable.GetString460(), StringTable.GetString39()) Then
            Return
        End If

        If Not ValidateEpubCheckJarPath(epubCheckJarTextBox.Text) Then
            Return
        End If

        If Not ValidateJavaPath(javaPathTextBox.Text) Then
            Return
        End If

        ' A blank box clears the stored setting and an existing file is saved; validation above
        ' has already rejected any other non-blank value.
        If String.IsNullOrWhiteSpace(viewerPathTextBox.Text) Then
            InstallLocator.ClearSavedPath()
        ElseIf File.Exists(viewerPathTextBox.Text) Then
            InstallLocator.SaveInstallPath(viewerPathTextBox.Text)
        End If

        If String.IsNullOrWhiteSpace(epubCheckJarTextBox.Text) Then
            EpubCheckRunner.ClearJarPath()
        ElseIf File.Exists(epubCheckJarTextBox.Text) Then
            EpubCheckRunner.SaveJarPath(epubCheckJarTextBox.Text)
        End If

        If String.IsNullOrWhiteSpace(javaPathTextBox.Text) Then
            EpubCheckRunner.ClearJavaPath()
        ElseIf File.Exists(javaPathTextBox.Text) Then
            EpubCheckRunner.SaveJavaPath(javaPathTextBox.Text)
        End If

        ' OK is set only after every setting has been written.
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Blank is valid and means clear the setting; otherwise the file must exist and its extension
    ''' must match ignoring case. Path.GetExtension keeps the leading dot, so C:\a\b.TXT yields
    ''' .TXT.
    ''' </summary>
    Private Function ValidateToolPath(filePath As String, extension As String, fileTypeDisplayName As String) As Boolean
        If String.IsNullOrWhiteSpace(filePath) OrElse (File.Exists(filePath) AndAlso String.Equals(Path.GetExtension(filePath), extension, StringComparison.OrdinalIgnoreCase)) Then
            Return True
        End If

        MessageBox.Show(Me, fileTypeDisplayName & StringTable.GetString848(), StringTable.GetString849(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

    ''' <summary>
    ''' Stricter than an extension check: the whole file name must equal the expected name ignoring
    ''' case, so a renamed copy of the file is rejected.
    ''' </summary>
    Private Function ValidateEpubCheckJarPath(filePath As String) As Boolean
        If String.IsNullOrWhiteSpace(filePath) OrElse (File.Exists(filePath) AndAlso String.Equals(Path.GetFileName(filePath), StringTable.GetString445(), StringComparison.OrdinalIgnoreCase)) Then
            Return True
        End If

        MessageBox.Show(Me, StringTable.GetString850(), StringTable.GetString849(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

    ''' <summary>
    ''' Same rule as the previous check, with a different expected file name and message.
    ''' </summary>
    Private Function ValidateJavaPath(filePath As String) As Boolean
        If String.IsNullOrWhiteSpace(filePath) OrElse (File.Exists(filePath) AndAlso String.Equals(Path.GetFileName(filePath), StringTable.GetString453(), StringComparison.OrdinalIgnoreCase)) Then
            Return True
        End If

        MessageBox.Show(Me, StringTable.GetString851(), StringTable.GetString849(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

    ''' <summary>
    ''' Opens the dialog at the folder of the current path with that file preselected; a blank path
    ''' leaves the dialog defaults.
    ''' </summary>
    Private Shared Sub SetInitialFileDialogPath(dialog As OpenFileDialog, filePath As String)
        If String.IsNullOrWhiteSpace(filePath) Then
            Return
        End If

        ' GetFullPath resolves a relative path against the current directory; malformed paths
        ' throw, and the catch lets the dialog open anyway.
        Try
            Dim fullPath = Path.GetFullPath(filePath)
            dialog.InitialDirectory = Path.GetDirectoryName(fullPath)
            dialog.FileName = Path.GetFileName(fullPath)
        Catch
        End Try
    End Sub

End Class
End Namespace
