Imports System.IO
Imports EpubValidation
Imports App.Strings

Namespace WordToVerticalEpub
''' <summary>
''' Main window that gathers the conversion inputs, runs the conversion and the follow-up checks,
''' and keeps user preferences between sessions. Controls are declared in the partial designer class
''' and laid out in code, so the constructor must build the layout before anything writes into those
''' controls.
''' </summary>
Public NotInheritable Class MainForm

    ''' <summary>
    ''' Full path of the EPUB produced by the last successful conversion. It is cleared when a new
    ''' conversion starts and stays empty if the free-plan gate blocks the result. The inspect,
    ''' viewer, EPUB-check and open-folder handlers all refuse to act unless this path is non-blank
    ''' and the file still exists.
    ''' </summary>
    Private lastOutputPath As String = String.Empty
    ''' <summary>
    ''' Incremented by every call to UpdateCharacterCount. Each background count compares the id it
    ''' captured with the current value, so a count that finishes after a newer one has started is
    ''' discarded instead of overwriting the label.
    ''' </summary>
    Private characterCountRequestId As Integer
    ''' <summary>
    ''' Loaded by LoadUserSettings, which replaces this initial instance. It is then changed in
    ''' place by the save, reset and browse paths, which write it back through SettingsStore.Save.
    ''' </summary>
    Private userSettings As AppUserSettings = New AppUserSettings()

    ''' <summary>
    ''' Fixed heights for the buttons. Widths are computed from the measured caption text in
    ''' StyleActionButton and StyleButton.
    ''' </summary>
    Private Const ActionButtonHeight As Integer = 38
    Private Const ButtonHeight As Integer = 34
    ''' <summary>
    ''' Reset target for the window size. OnResetOptionsClick applies these values to the form and
    ''' writes them to the stored settings.
    ''' </summary>
    Private Const DefaultWindowWidth As Integer = 980
    Private Const DefaultWindowHeight As Integer = 840

    ''' <summary>
    ''' Order matters here. BuildLayout creates and places the controls that LoadUserSettings fills
    ''' in. The status refreshes write into the log box, so they must come after it exists. The size
    ''' set here is replaced by ApplyMainWindowSize once the settings are loaded.
    ''' </summary>
    Public Sub New()
        AppInfo.SetIcon(Me)
        Me.Text = AppInfo.DisplayName
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MinimumSize = New Size(900, 720)
        Me.Size = New Size(DefaultWindowWidth, DefaultWindowHeight)
        Me.Font = New Font(StringTable.FontFamilyName(), 10.0F)
        Me.AutoScaleMode = AutoScaleMode.Dpi
        BuildLayout()
        LoadUserSettings()
        UpdateLicenseUi()
        RefreshViewerStatus()
        RefreshValidatorStatus()
        AddHandler Me.FormClosing, AddressOf MainForm_FormClosing
    End Sub

    Private Sub BuildLayout()
        ' Five stacked rows: header, input fields, options, action buttons, status. Only the last
        ' row is percent-sized, so the status area with the log takes up whatever height the other
        ' auto-sized rows leave.
        Dim rootPanel = New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 5, .Padding = New Padding(18)}
        rootPanel.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        rootPanel.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        rootPanel.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        rootPanel.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        rootPanel.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.Controls.Add(rootPanel)
        ' The first column is 100% wide and the other two auto-size, so the title label takes up
        ' the slack and the help and settings buttons sit at the right edge.
        Dim headerPanel = New TableLayoutPanel() With {.Dock = DockStyle.Top, .ColumnCount = 3, .AutoSize = True, .Margin = New Padding(0, 0, 0, 14)}
        With headerPanel
            .ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
            .ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            .ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        End With
        ' Left: app title
        Dim lblAppTitle = New Label() With {.Text = StringTable.GetString616(), .Dock = DockStyle.Fill, .AutoSize = True, .Font = New Font(Me.Font, FontStyle.Bold), .Anchor = AnchorStyles.Left, .Margin = New Padding(0, 7, 12, 0)}
        headerPanel.Controls.Add(lblAppTitle, 0, 0)
        ' Center: help button
        showHelpButton.Text = StringTable.GetString617()
        ' Captions must be assigned before StyleButton runs, because the button width is measured
        ' from the current text.
        StyleButton(showHelpButton)
        showHelpButton.Margin = New Padding(0)
        AddHandler showHelpButton.Click, AddressOf OnHelpClick
        headerPanel.Controls.Add(showHelpButton, 1, 0)
        ' Right: settings button
        settingsButton.Text = StringTable.GetString618()
        StyleButton(settingsButton)
        settingsButton.Margin = New Padding(8, 0, 0, 0)
        AddHandler settingsButton.Click, AddressOf OnSettingsClick
        headerPanel.Controls.Add(settingsButton, 2, 0)
        rootPanel.Controls.Add(headerPanel, 0, 0)
        ' Three columns: a fixed 110-pixel label column, a stretching text column and a fixed
        ' 100-pixel column for Browse buttons. Rows without a button let their text box span the
        ' last two columns.
        Dim inputPanel = New TableLayoutPanel() With {.Dock = DockStyle.Top, .ColumnCount = 3, .AutoSize = True, .Margin = New Padding(0)}
        With inputPanel
            .ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 110.0!))
            .ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
            .ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100.0!))
        End With

        rootPanel.Controls.Add(inputPanel, 0, 1)
        AddInputRow(inputPanel, 0, StringTable.GetString619(), docxPathTextBox, StringTable.GetString620(), AddressOf OnBrowseDocx)
        AddInputRow(inputPanel, 1, StringTable.GetString621(), coverPathTextBox, StringTable.GetString620(), AddressOf OnBrowseCover)
        ' Called here because the two path boxes it wires up have just been given their rows
        ' above.
        EnableDragAndDrop()

        AddInputRow(inputPanel, 2, StringTable.GetString622(), titleTextBox)
        AddInputRow(inputPanel, 3, StringTable.GetString623(), subtitleTextBox)
        AddInputRow(inputPanel, 4, StringTable.GetString624(), authorTextBox)
        AddInputRow(inputPanel, 5, StringTable.GetString625(), outputPathTextBox, StringTable.GetString620(), AddressOf OnBrowseOutput)


        ' Options stack top-down without wrapping: license row, text mode, contents options, title
        ' page. Each group holds its radio buttons in its own inner FlowLayoutPanel. Radio buttons
        ' are mutually exclusive per container, so the text-mode and title-page choices don't
        ' clear each other.
        Dim optionsPanel = New FlowLayoutPanel() With {.Dock = DockStyle.Top, .AutoSize = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .Margin = New Padding(0, 14, 0, 8)}

        ' Top row: license status, activation button and character count
        Dim topRow = New FlowLayoutPanel() With {.AutoSize = True, .FlowDirection = FlowDirection.LeftToRight, .WrapContents = False, .Margin = New Padding(0, 0, 0, 8)}
        licenseStatusLabel.AutoSize = True
        licenseStatusLabel.Font = New Font(Me.Font, FontStyle.Bold)
        licenseStatusLabel.Margin = New Padding(0, 8, 12, 0)
        activateButton.Text = StringTable.GetString597()
        StyleButton(activateButton)
        AddHandler activateButton.Click, AddressOf OnActivateClick
        characterCountLabel.AutoSize = True
        characterCountLabel.Text = StringTable.GetString626()
        characterCountLabel.Margin = New Padding(18, 8, 0, 0)
        topRow.Controls.Add(licenseStatusLabel)
        topRow.Controls.Add(activateButton)
        topRow.Controls.Add(characterCountLabel)
        optionsPanel.Controls.Add(topRow)

        Dim textModeGroup As GroupBox = New GroupBox() With {.Text = StringTable.GetString627(), .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Margin = New Padding(0, 2, 0, 8), .Padding = New Padding(10, 6, 10, 8)}
        Dim modeRow = New FlowLayoutPanel() With {.AutoSize = True, .FlowDirection = FlowDirection.LeftToRight, .WrapContents = False, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Location = textModeGroup.DisplayRectangle.Location}
        autoTcyRadioButton.Text = StringTable.GetString628()
        autoTcyRadioButton.AutoSize = True
        kanjiNumbersRadioButton.Text = StringTable.GetString629()
        kanjiNumbersRadioButton.AutoSize = True
        noTextConversionRadioButton.Text = StringTable.GetString630()
        noTextConversionRadioButton.AutoSize = True
        modeRow.Controls.Add(autoTcyRadioButton)
        modeRow.Controls.Add(kanjiNumbersRadioButton)
        modeRow.Controls.Add(noTextConversionRadioButton)
        textModeGroup.Controls.Add(modeRow)
        optionsPanel.Controls.Add(textModeGroup)

        Dim tocGroup As GroupBox = New GroupBox() With {.Text = StringTable.GetString631(), .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Margin = New Padding(0, 2, 0, 8), .Padding = New Padding(10, 6, 10, 8)}
        Dim tocRow = New FlowLayoutPanel() With {.AutoSize = True, .FlowDirection = FlowDirection.LeftToRight, .WrapContents = True}
        tocRow.AutoSizeMode = AutoSizeMode.GrowAndShrink : tocRow.Location = tocGroup.DisplayRectangle.Location
        ' A width cap of 900 with WrapContents on lets the three contents check boxes wrap onto a
        ' second line, rather than widen the group, when their captions are long.
        tocRow.MaximumSize = New Size(900, 0)
        createTocCheckBox.Text = StringTable.GetString632()
        ' These defaults only last until LoadUserSettings overwrites them from the stored
        ' settings. The CheckedChanged handler is attached after this assignment, so it doesn't
        ' fire during construction.
        createTocCheckBox.Checked = True
        createTocCheckBox.AutoSize = True
        AddHandler createTocCheckBox.CheckedChanged, AddressOf OnTocOptionChanged
        preferWordTocCheckBox.Text = StringTable.GetString633()
        preferWordTocCheckBox.Checked = True
        preferWordTocCheckBox.AutoSize = True
        preferWordTocCheckBox.Margin = New Padding(14, 3, 0, 0)
        splitAtHeading1CheckBox.Text = StringTable.GetString634()
        splitAtHeading1CheckBox.Checked = True
        splitAtHeading1CheckBox.AutoSize = True
        splitAtHeading1CheckBox.Margin = New Padding(14, 3, 0, 0)
        tocRow.Controls.Add(createTocCheckBox)
        tocRow.Controls.Add(preferWordTocCheckBox)
        tocRow.Controls.Add(splitAtHeading1CheckBox)
        tocGroup.Controls.Add(tocRow)
        optionsPanel.Controls.Add(tocGroup)

        Dim titlePageGroup As GroupBox = New GroupBox() With {.Text = StringTable.GetString635(), .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Margin = New Padding(0, 8, 0, 0), .Padding = New Padding(10, 6, 10, 8)}
        Dim titlePageRow = New FlowLayoutPanel() With {.AutoSize = True, .FlowDirection = FlowDirection.LeftToRight, .WrapContents = False, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Location = titlePageGroup.DisplayRectangle.Location}
        createTitlePageRadioButton.Text = StringTable.GetString636()
        createTitlePageRadioButton.AutoSize = True
        wordFirstPageTitleRadioButton.Text = StringTable.GetString637()
        wordFirstPageTitleRadioButton.AutoSize = True
        noTitlePageRadioButton.Text = StringTable.GetString638()
        noTitlePageRadioButton.AutoSize = True
        titlePageRow.Controls.Add(createTitlePageRadioButton)
        titlePageRow.Controls.Add(wordFirstPageTitleRadioButton)
        titlePageRow.Controls.Add(noTitlePageRadioButton)
        resetOptionsButton.Text = StringTable.GetString639()
        StyleButton(resetOptionsButton)
        resetOptionsButton.Margin = New Padding(24, 0, 0, 0)
        AddHandler resetOptionsButton.Click, AddressOf OnResetOptionsClick
        ' The reset button shares the title-page row, but it is a Button, so it takes no part in
        ' the radio-button grouping.
        titlePageRow.Controls.Add(resetOptionsButton)
        titlePageGroup.Controls.Add(titlePageRow)
        optionsPanel.Controls.Add(titlePageGroup)
        toolTip.SetToolTip(resetOptionsButton, StringTable.GetString640())
        toolTip.SetToolTip(textModeGroup, StringTable.GetString641())
        toolTip.SetToolTip(autoTcyRadioButton, StringTable.GetString642())
        toolTip.SetToolTip(kanjiNumbersRadioButton, StringTable.GetString643())
        toolTip.SetToolTip(createTocCheckBox, StringTable.GetString644())
        toolTip.SetToolTip(preferWordTocCheckBox, StringTable.GetString645())
        toolTip.SetToolTip(splitAtHeading1CheckBox, StringTable.GetString646())
        toolTip.SetToolTip(createTitlePageRadioButton, StringTable.GetString647())
        toolTip.SetToolTip(wordFirstPageTitleRadioButton, StringTable.GetString648())

        rootPanel.Controls.Add(optionsPanel, 0, 2)

        ' Five auto-sized button columns plus a trailing 100% column that absorbs the extra width,
        ' which keeps the buttons packed to the left.
        Dim actionPanel = New TableLayoutPanel() With {.Dock = DockStyle.Top, .ColumnCount = 6, .AutoSize = True, .Margin = New Padding(0, 8, 0, 10)}

        With actionPanel
            .ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            .ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            .ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            .ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            .ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            .ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        End With
        ' Col 0: Convert (primary action)
        convertButton.Text = StringTable.GetString649()
        ' The convert button is the only emphasized one, so it gets a bold font and wider padding.
        StyleActionButton(convertButton, True)
        AddHandler convertButton.Click, AddressOf OnConvertClick
        actionPanel.Controls.Add(convertButton, 0, 0)
        ' Col 1: Inspect output
        inspectButton.Text = StringTable.GetString650()
        StyleActionButton(inspectButton, False)
        ' The follow-up buttons start disabled. Only a successful, unblocked conversion in
        ' OnConvertClick enables them.
        inspectButton.Enabled = False
        inspectButton.Margin = New Padding(10, 0, 0, 0)
        AddHandler inspectButton.Click, AddressOf OnInspectClick
        actionPanel.Controls.Add(inspectButton, 1, 0)
        ' Col 2: Open in viewer
        openInViewerButton.Text = StringTable.OpenInViewerButtonText()
        StyleActionButton(openInViewerButton, False)
        openInViewerButton.Enabled = False
        openInViewerButton.Margin = New Padding(10, 0, 0, 0)
        AddHandler openInViewerButton.Click, AddressOf OnOpenInViewerClick
        actionPanel.Controls.Add(openInViewerButton, 2, 0)
        ' Col 3: EPUB check
        epubCheckButton.Text = StringTable.GetString651()
        StyleActionButton(epubCheckButton, False)
        epubCheckButton.Enabled = False
        epubCheckButton.Margin = New Padding(10, 0, 0, 0)
        AddHandler epubCheckButton.Click, AddressOf OnEpubCheckClick
        actionPanel.Controls.Add(epubCheckButton, 3, 0)
        ' Col 4: Open output folder
        openFolderButton.Text = StringTable.OpenFolderButtonText()
        StyleActionButton(openFolderButton, False)
        openFolderButton.Enabled = False
        openFolderButton.Margin = New Padding(10, 0, 0, 0)
        AddHandler openFolderButton.Click, AddressOf OnOpenFolderClick
        actionPanel.Controls.Add(openFolderButton, 4, 0)
        rootPanel.Controls.Add(actionPanel, 0, 3)

        Dim statusPanel = New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 4, .Margin = New Padding(0)}
        statusPanel.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        statusPanel.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        statusPanel.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        statusPanel.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        progressBar.Dock = DockStyle.Top
        progressBar.Minimum = 0
        ' The 0–100 range matches the clamp applied to ConversionProgress.Percent in
        ' OnConvertClick. Values outside it would make setting Value throw.
        progressBar.Maximum = 100
        progressBar.Height = 22
        statusPanel.Controls.Add(progressBar, 0, 0)
        statusLabel.Text = StringTable.GetString652()
        statusLabel.AutoSize = True
        statusLabel.Margin = New Padding(0, 6, 0, 8)
        statusPanel.Controls.Add(statusLabel, 0, 1)
        Dim lblLogLabel = New Label() With {.Text = StringTable.GetString653(), .AutoSize = True, .Margin = New Padding(0, 0, 0, 4)}
        statusPanel.Controls.Add(lblLogLabel, 0, 2)
        logTextBox.Dock = DockStyle.Fill
        ' The minimum height keeps the log readable when the window is at its minimum size and the
        ' auto-sized rows above take most of the space.
        logTextBox.MinimumSize = New Size(0, 120)
        logTextBox.Multiline = True
        logTextBox.ReadOnly = True
        logTextBox.ScrollBars = ScrollBars.Vertical
        logTextBox.WordWrap = True
        statusPanel.Controls.Add(logTextBox, 0, 3)
        rootPanel.Controls.Add(statusPanel, 0, 4)
    End Sub

    ''' <summary>
    ''' The bold font is applied before measuring, so the width fits the bold text. Width = measured
    ''' caption + 36 when emphasized, else + 26. For example, a caption measuring 100 pixels gives
    ''' 136 or 126. AutoSize is turned off so the fixed height and computed width stick.
    ''' </summary>
    Private Shared Sub StyleActionButton(button As Button, Optional emphasize As Boolean = False)
        If emphasize Then
            button.Font = New Font(button.Font, FontStyle.Bold)
        End If

        button.AutoSize = False
        button.Height = ActionButtonHeight
        Dim extraHorizontalPadding As Integer = If(emphasize, 36, 26)
        button.Width = TextRenderer.MeasureText(button.Text, button.Font).Width + extraHorizontalPadding
        button.Padding = New Padding(0)
    End Sub
    ''' <summary>
    ''' Same sizing as StyleActionButton, but with the shorter ButtonHeight and a flat 22-pixel
    ''' allowance over the measured caption.
    ''' </summary>
    Private Shared Sub StyleButton(button As Button)
        button.AutoSize = False
        button.Height = ButtonHeight
        button.Width = TextRenderer.MeasureText(button.Text, button.Font).Width + 22
        button.Padding = New Padding(0)
    End Sub

    ''' <summary>
    ''' Each call adds one auto-sized row style. Callers pass consecutive row indexes starting at 0,
    ''' so the style count matches the rows used. The text box spans columns 1 and 2 because this
    ''' overload has no Browse button to fill column 2.
    ''' </summary>
    Private Shared Sub AddInputRow(panel As TableLayoutPanel, row As Integer, labelText As String, textBox As TextBox)
        panel.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Dim label = New Label() With {.Text = labelText, .AutoSize = True, .Anchor = AnchorStyles.Left, .Margin = New Padding(0, 8, 8, 8)}
        textBox.Dock = DockStyle.Fill
        textBox.Margin = New Padding(0, 5, 8, 5)
        panel.Controls.Add(label, 0, row)
        panel.Controls.Add(textBox, 1, row)
        panel.SetColumnSpan(textBox, 2)
    End Sub

    ''' <summary>
    ''' Browse-button variant. The caller's handler is attached directly, and the button goes into
    ''' the fixed 100-pixel third column.
    ''' </summary>
    Private Shared Sub AddInputRow(panel As TableLayoutPanel, row As Integer, labelText As String, textBox As TextBox, buttonText As String, clickHandler As EventHandler)
        panel.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Dim label = New Label() With {.Text = labelText, .AutoSize = True, .Anchor = AnchorStyles.Left, .Margin = New Padding(0, 8, 8, 8)}
        textBox.Dock = DockStyle.Fill
        textBox.Margin = New Padding(0, 5, 8, 5)
        Dim button = New Button() With {.Text = buttonText, .Anchor = AnchorStyles.Left}
        StyleButton(button)
        AddHandler button.Click, clickHandler
        panel.Controls.Add(label, 0, row)
        panel.Controls.Add(textBox, 1, row)
        panel.Controls.Add(button, 2, row)
    End Sub


    ''' <summary>
    ''' Preferring the Word contents only has meaning when contents are created at all, so the
    ''' second box is greyed out while the first is unchecked.
    ''' </summary>
    Private Sub OnTocOptionChanged(sender As Object, e As EventArgs)
        preferWordTocCheckBox.Enabled = createTocCheckBox.Checked
    End Sub


    ''' <summary>
    ''' Copies stored preferences into the controls. Text and title-page modes are stored as
    ''' StringTable keys. Any value that matches neither known key falls to the default radio
    ''' button, so a missing or unknown stored value still leaves exactly one option selected in
    ''' each group.
    ''' </summary>
    Private Sub LoadUserSettings()
        userSettings = SettingsStore.Load()
        authorTextBox.Text = userSettings.LastAuthor
        createTocCheckBox.Checked = userSettings.CreateToc
        preferWordTocCheckBox.Checked = userSettings.PreferWordToc
        splitAtHeading1CheckBox.Checked = userSettings.SplitAtHeading1

        Select Case userSettings.TextMode
            Case StringTable.GetString654()
                kanjiNumbersRadioButton.Checked = True
            Case StringTable.ModeNone()
                noTextConversionRadioButton.Checked = True
            Case Else
                autoTcyRadioButton.Checked = True
        End Select

        Select Case userSettings.TitlePageMode
            Case StringTable.GetString655()
                wordFirstPageTitleRadioButton.Checked = True
            Case StringTable.ModeNone()
                noTitlePageRadioButton.Checked = True
            Case Else
                createTitlePageRadioButton.Checked = True
        End Select

        ' Synchronized explicitly because CheckedChanged only fires when the value actually
        ' changes. If the stored value equals the constructor default, the handler never runs.
        preferWordTocCheckBox.Enabled = createTocCheckBox.Checked
        ApplyMainWindowSize()
    End Sub

    ''' <summary>
    ''' Non-positive stored sizes fall back to 980×840. The result is then clamped between
    ''' MinimumSize and the primary screen's working area. For example, stored 3000×500 on a
    ''' 1920×1040 working area with a 900×720 minimum gives 1920×720. The form is forced to Normal
    ''' so the size takes effect.
    ''' </summary>
    Private Sub ApplyMainWindowSize()
        Dim width = userSettings.MainWindowWidth
        Dim height = userSettings.MainWindowHeight
        If width <= 0 Then
            width = DefaultWindowWidth
        End If
        If height <= 0 Then
            height = DefaultWindowHeight
        End If

        Dim screenBounds = Screen.PrimaryScreen.WorkingArea
        ' Math.Max keeps the upper bound from falling below the minimum on a small working area.
        ' Without it, the later clamp could produce a size under MinimumSize.
        Dim maxWidth = Math.Max(Me.MinimumSize.Width, screenBounds.Width)
        Dim maxHeight = Math.Max(Me.MinimumSize.Height, screenBounds.Height)

        width = Math.Max(Me.MinimumSize.Width, Math.Min(width, maxWidth))
        height = Math.Max(Me.MinimumSize.Height, Math.Min(height, maxHeight))

        Me.WindowState = FormWindowState.Normal
        Me.Size = New Size(width, height)
    End Sub

    Private Sub RememberMainWindowSize()
        ' When the window is maximized or minimized, RestoreBounds holds the normal-state size.
        ' Storing that size means the next launch doesn't reopen at the maximized dimensions.
        Dim targetBounds = If(Me.WindowState = FormWindowState.Normal, Me.Bounds, Me.RestoreBounds)
        ' Bounds smaller than the minimum are not stored, so the previously saved size stays in
        ' place.
        If targetBounds.Width < Me.MinimumSize.Width OrElse targetBounds.Height < Me.MinimumSize.Height Then
            Return
        End If

        userSettings.MainWindowWidth = targetBounds.Width
        userSettings.MainWindowHeight = targetBounds.Height
    End Sub

    ''' <summary>
    ''' Called on every close and before every conversion. Radio choices are written back as the
    ''' same StringTable keys LoadUserSettings recognizes, and the auto-TCY choice is stored as
    ''' StringTable.DefaultTextMode.
    ''' </summary>
    Private Sub SaveUserSettings()
        userSettings.LastAuthor = authorTextBox.Text.Trim()
        userSettings.CreateToc = createTocCheckBox.Checked
        userSettings.PreferWordToc = preferWordTocCheckBox.Checked
        userSettings.SplitAtHeading1 = splitAtHeading1CheckBox.Checked
        If kanjiNumbersRadioButton.Checked Then
            userSettings.TextMode = StringTable.GetString654()
        ElseIf noTextConversionRadioButton.Checked Then
            userSettings.TextMode = StringTable.ModeNone()
        Else
            userSettings.TextMode = StringTable.DefaultTextMode()
        End If

        If wordFirstPageTitleRadioButton.Checked Then
            userSettings.TitlePageMode = StringTable.GetString655()
        ElseIf noTitlePageRadioButton.Checked Then
            userSettings.TitlePageMode = StringTable.ModeNone()
        Else
            userSettings.TitlePageMode = StringTable.DefaultTitlePageMode()
        End If

        ' Path.GetFullPath throws on malformed text in the output box. The empty Catch lets the
        ' remaining settings still be saved, leaving LastOutputDirectory unchanged.
        Try
            If Not String.IsNullOrWhiteSpace(outputPathTextBox.Text) Then
                Dim outputDirectory = Path.GetDirectoryName(Path.GetFullPath(outputPathTextBox.Text))
                If Not String.IsNullOrWhiteSpace(outputDirectory) Then
                    userSettings.LastOutputDirectory = outputDirectory
                End If
            End If
        Catch
        End Try

        RememberMainWindowSize()
        SettingsStore.Save(userSettings)
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs)
        SaveUserSettings()
    End Sub

    ''' <summary>
    ''' Resets both the controls and the stored settings, then saves right away rather than waiting
    ''' for close. Author, paths and license are not touched. Setting autoTcyRadioButton alone would
    ''' already clear its siblings, since they share a container.
    ''' </summary>
    Private Sub OnResetOptionsClick(sender As Object, e As EventArgs)
        autoTcyRadioButton.Checked = True
        kanjiNumbersRadioButton.Checked = False
        noTextConversionRadioButton.Checked = False
        createTocCheckBox.Checked = True
        preferWordTocCheckBox.Checked = True
        splitAtHeading1CheckBox.Checked = True
        createTitlePageRadioButton.Checked = True
        wordFirstPageTitleRadioButton.Checked = False
        noTitlePageRadioButton.Checked = False
        Me.WindowState = FormWindowState.Normal
        Me.Size = New Size(DefaultWindowWidth, DefaultWindowHeight)
        userSettings.TextMode = StringTable.DefaultTextMode()
        userSettings.TitlePageMode = StringTable.DefaultTitlePageMode()
        userSettings.CreateToc = True
        userSettings.PreferWordToc = True
        userSettings.SplitAtHeading1 = True
        userSettings.MainWindowWidth = DefaultWindowWidth
        userSettings.MainWindowHeight = DefaultWindowHeight
        SettingsStore.Save(userSettings)
        statusLabel.Text = StringTable.GetString656()
        AppendLog(StringTable.GetString657() + DefaultWindowWidth.ToString() + StringTable.GetString658() + DefaultWindowHeight.ToString() + StringTable.GetString659())
    End Sub

    ''' <summary>
    ''' The label colour and the activate button caption both follow LicenseStorage.IsActivated, and
    ''' the check runs again on each call. OnActivateClick calls this after a successful activation
    ''' dialog.
    ''' </summary>
    Private Sub UpdateLicenseUi()
        If LicenseStorage.IsActivated() Then
            licenseStatusLabel.Text = StringTable.GetString660()
            licenseStatusLabel.ForeColor = Color.DarkGreen
            activateButton.Text = StringTable.GetString661()
            Return
        End If

        licenseStatusLabel.Text = StringTable.GetString662()
        licenseStatusLabel.ForeColor = Color.DarkOrange
        activateButton.Text = StringTable.GetString597()
    End Sub

    ''' <summary>
    ''' An activated license only gets an information box. Otherwise, a successful activation
    ''' refreshes the license row and recounts the current document, because the over-limit
    ''' highlight in UpdateCharacterCount depends on the activation state.
    ''' </summary>
    Private Sub OnActivateClick(sender As Object, e As EventArgs)
        If LicenseStorage.IsActivated() Then
            MessageBox.Show(Me, StringTable.GetString663() + Environment.NewLine + StringTable.GetString664(), StringTable.GetString603(), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Using activationDialog = New ActivationForm()
            If activationDialog.ShowDialog(Me) = DialogResult.OK Then
                UpdateLicenseUi()
                If File.Exists(docxPathTextBox.Text.Trim()) Then
                    UpdateCharacterCount(docxPathTextBox.Text.Trim())
                End If

                AppendLog(StringTable.GetString665())
            End If
        End Using
    End Sub

    ' -------------------------------------------------------------------------
    ' Drag-accepting controls setup
    ' -------------------------------------------------------------------------

    Private Sub EnableDragAndDrop()
        ' Only the manuscript and cover boxes accept drops. Each has its own extension list,
        ' checked by the shared helpers below.
        docxPathTextBox.AllowDrop = True
        coverPathTextBox.AllowDrop = True
        AddHandler docxPathTextBox.DragEnter, AddressOf OnDocxDragEnter
        AddHandler docxPathTextBox.DragDrop, AddressOf OnDocxDragDrop
        AddHandler coverPathTextBox.DragEnter, AddressOf OnCoverDragEnter
        AddHandler coverPathTextBox.DragDrop, AddressOf OnCoverDragDrop
    End Sub

    ' -------------------------------------------------------------------------
    ' DOCX drop handler
    ' -------------------------------------------------------------------------


    Private Sub OnDocxDragEnter(sender As Object, e As DragEventArgs)
        ' Runs the same path search as the drop itself, so the cursor shows Copy exactly when a
        ' drop would be accepted.
        If HasDroppedFile(e.Data, New String() {StringTable.DocxExtension()}) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub


    Private Sub OnDocxDragDrop(sender As Object, e As DragEventArgs)
        Dim droppedDocxPath As String = GetDroppedFilePath(e.Data, New String() {StringTable.DocxExtension()})
        ' GetDroppedFilePath returns the StringTable.GetString444 sentinel when no dropped entry
        ' has an allowed extension. In that case the user is told and the field is left unchanged.
        If droppedDocxPath = StringTable.GetString444() Then
            MessageBox.Show(Me, StringTable.GetString666(), StringTable.GetString667(), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        SetDocxPath(droppedDocxPath)
        AppendLog(StringTable.GetString668() + droppedDocxPath)
    End Sub

    ' -------------------------------------------------------------------------
    ' Cover drop handler
    ' -------------------------------------------------------------------------

    Private Sub OnCoverDragEnter(sender As Object, e As DragEventArgs)
        ' The cover accepts three image extensions, so a drop qualifies when any dropped entry
        ' matches any of them.
        If HasDroppedFile(e.Data, New String() {StringTable.ImageExtension1(), StringTable.ImageExtension2(), StringTable.ImageExtension3()}) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub OnCoverDragDrop(sender As Object, e As DragEventArgs)
        Dim pathCover As String = GetDroppedFilePath(e.Data, New String() {StringTable.ImageExtension1(), StringTable.ImageExtension2(), StringTable.ImageExtension3()})
        If pathCover = StringTable.GetString444() Then
            MessageBox.Show(Me, StringTable.GetString669(), StringTable.GetString667(), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        SetCoverPath(pathCover)
        AppendLog(StringTable.GetString670() + pathCover)
    End Sub

    ' -------------------------------------------------------------------------
    ' Helpers
    ' -------------------------------------------------------------------------

    Private Shared Function HasDroppedFile(data As IDataObject, allowedExtensions As String()) As Boolean
        ' True whenever GetDroppedFilePath finds a qualifying path, meaning its result differs
        ' from the sentinel.
        Return GetDroppedFilePath(data, allowedExtensions) <> StringTable.GetString444()
    End Function

    ''' <summary>
    ''' Returns the first dropped path, in drop order, whose extension matches any allowed
    ''' extension, ignoring case. Blank entries are skipped. For example, dropping a text file and a
    ''' manuscript together returns the manuscript. Missing drop data, a non-file drop or no match
    ''' all return the StringTable.GetString444 sentinel.
    ''' </summary>
    Private Shared Function GetDroppedFilePath(data As IDataObject, allowedExtensions As String()) As String
        If data Is Nothing OrElse Not data.GetDataPresent(DataFormats.FileDrop) Then
            Return StringTable.GetString444()
        End If

        Dim paths = TryCast(data.GetData(DataFormats.FileDrop), String())
        If paths Is Nothing OrElse paths.Length = 0 Then
            Return StringTable.GetString444()
        End If

        For Each droppedPath In paths
            If String.IsNullOrWhiteSpace(droppedPath) Then
                Continue For
            End If

            Dim extension = Path.GetExtension(droppedPath)
            For Each allowedExtension In allowedExtensions
                If String.Equals(extension, allowedExtension, StringComparison.OrdinalIgnoreCase) Then
                    Return droppedPath
                End If
            Next
        Next

        Return StringTable.GetString444()
    End Function


    ''' <summary>
    ''' Silently ignores blank or nonexistent paths. Output path, title and author are only filled
    ''' when those boxes are empty, so choosing another manuscript never overwrites anything the
    ''' user typed.
    ''' </summary>
    Private Sub SetDocxPath(filePath As String)
        If String.IsNullOrWhiteSpace(filePath) OrElse Not File.Exists(filePath) Then
            Return
        End If

        docxPathTextBox.Text = filePath

        ' The output folder is the remembered LastOutputDirectory if it still exists, otherwise
        ' the manuscript's own folder. Path.GetDirectoryName can return Nothing for a root path.
        ' It is replaced with an empty string so Path.Combine still works and yields just the file
        ' name.
        If String.IsNullOrWhiteSpace(outputPathTextBox.Text) Then
            Dim lastOutputDirectory = userSettings.LastOutputDirectory
            If String.IsNullOrWhiteSpace(lastOutputDirectory) OrElse Not Directory.Exists(lastOutputDirectory) Then
                lastOutputDirectory = Path.GetDirectoryName(filePath)
            End If

            If lastOutputDirectory Is Nothing Then
                lastOutputDirectory = String.Empty
            End If

            outputPathTextBox.Text = Path.Combine(lastOutputDirectory, Path.GetFileNameWithoutExtension(filePath) + StringTable.GetString671())
        End If

        ' A metadata read failure is only logged, so the path stays set and the character count
        ' still runs. The title falls back to the file name without extension. The author is only
        ' taken from the document when the box is empty, and the constructor already filled it
        ' from LastAuthor.
        Try
            Dim metaData As CoreMetadata = DocxBookReader.ReadCoreMetadata(filePath)
            If String.IsNullOrWhiteSpace(titleTextBox.Text) Then
                titleTextBox.Text = If(String.IsNullOrWhiteSpace(metaData.Title), Path.GetFileNameWithoutExtension(filePath), metaData.Title)
            End If

            If String.IsNullOrWhiteSpace(authorTextBox.Text) AndAlso Not String.IsNullOrWhiteSpace(metaData.Creator) Then
                authorTextBox.Text = metaData.Creator
            End If
        Catch ex As Exception
            AppendLog(StringTable.GetString672() + ex.Message)
        End Try

        UpdateCharacterCount(filePath)
    End Sub

    ''' <summary>
    ''' Counting runs on a worker thread. The code after each Await resumes on the UI thread, so
    ''' touching labels there is allowed. Both the success and failure paths check the captured
    ''' request id first. For example, picking file A (id 1) and then file B (id 2) makes A's late
    ''' result return without touching the label.
    ''' </summary>
    Private Async Sub UpdateCharacterCount(docxPath As String)
        characterCountRequestId += 1
        Dim requestId As Integer = characterCountRequestId
        characterCountLabel.Text = StringTable.GetString911()

        Try
            Dim characterCount As Integer = Await Task.Run(Function() DocxCharCounter.CountCharacters(docxPath))
            If requestId <> characterCountRequestId Then Return
            characterCountLabel.Text = StringTable.GetString912() & characterCount.ToString(StringTable.CountFormat()) & StringTable.GetString913()

            ' The count is only highlighted when the license is not activated. 15000 is the same
            ' figure OnConvertClick prints when a conversion is blocked. Any other case resets the
            ' colour, which clears a highlight left by an earlier document.
            If Not LicenseStorage.IsActivated() AndAlso characterCount > 15000 Then
                characterCountLabel.ForeColor = Color.Firebrick
                characterCountLabel.Text &= StringTable.GetString914()
            Else
                characterCountLabel.ForeColor = SystemColors.ControlText
            End If
        Catch ex As Exception
            If requestId <> characterCountRequestId Then Return
            characterCountLabel.Text = StringTable.GetString915()
            characterCountLabel.ForeColor = Color.DimGray
            AppendLog(StringTable.GetString916() & ex.Message)
        End Try
    End Sub

    Private Sub SetCoverPath(coverPath As String)
        If String.IsNullOrWhiteSpace(coverPath) OrElse Not File.Exists(coverPath) Then
            Return
        End If

        coverPathTextBox.Text = coverPath
    End Sub


    ''' <summary>
    ''' CheckFileExists makes the dialog itself reject nonexistent names. SetDocxPath still checks
    ''' again because it is shared with the drop path.
    ''' </summary>
    Private Sub OnBrowseDocx(sender As Object, e As EventArgs)
        Using dialog = New OpenFileDialog()
            dialog.Title = StringTable.GetString673()
            dialog.Filter = StringTable.GetString674()
            dialog.CheckFileExists = True
            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If

            SetDocxPath(dialog.FileName)
        End Using
    End Sub

    ' Opens a file picker for the cover image and populates the cover path field.
    Private Sub OnBrowseCover(sender As Object, e As EventArgs)
        Using dialog = New OpenFileDialog()
            dialog.Title = StringTable.GetString675()
            dialog.Filter = StringTable.GetString676()
            dialog.CheckFileExists = True
            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If

            SetCoverPath(dialog.FileName)
        End Using
    End Sub

    ' Opens a save file dialog for the output file.
    ' Restores the last output directory from settings when the output field is empty.
    ' Persists the new output directory back to settings on success.
    Private Sub OnBrowseOutput(sender As Object, e As EventArgs)
        Using dialog = New SaveFileDialog()
            dialog.Title = StringTable.GetString677()
            dialog.Filter = StringTable.GetString678()
            dialog.DefaultExt = StringTable.GetString679()
            dialog.AddExtension = True
            ' Overwrite confirmation is off here because OnConvertClick asks before converting.
            ' Without this, replacing a file would prompt twice.
            dialog.OverwritePrompt = False
            ' Starts in the folder of the current output path and keeps its file name. A malformed
            ' path leaves the dialog at its own default. Only when the box is blank is the
            ' remembered directory used, and only if it still exists.
            If Not String.IsNullOrWhiteSpace(outputPathTextBox.Text) Then
                Try
                    dialog.InitialDirectory = Path.GetDirectoryName(Path.GetFullPath(outputPathTextBox.Text))
                    dialog.FileName = Path.GetFileName(outputPathTextBox.Text)
                Catch
                End Try
            ElseIf Not String.IsNullOrWhiteSpace(userSettings.LastOutputDirectory) AndAlso Directory.Exists(userSettings.LastOutputDirectory) Then
                dialog.InitialDirectory = userSettings.LastOutputDirectory
            End If

            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If

            outputPathTextBox.Text = dialog.FileName
            ' The chosen folder is saved immediately, so a crash before close still keeps it.
            ' Failures while saving are ignored because the path is already in the text box.
            Try
                userSettings.LastOutputDirectory = Path.GetDirectoryName(dialog.FileName)
                SettingsStore.Save(userSettings)
            Catch
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Looks up the viewer install location and logs whether it was found by comparing against the
    ''' StringTable.GetString444 sentinel. Exceptions blank the path box and are logged, so startup
    ''' never stops here.
    ''' </summary>
    Private Sub RefreshViewerStatus()
        Try
            Dim viewerPath = InstallLocator.FindInstallPath(StringTable.GetString444())
            viewerPathTextBox.Text = viewerPath
            If viewerPath <> StringTable.GetString444() Then
                AppendLog(StringTable.GetString680())
            Else
                AppendLog(StringTable.GetString681())
            End If
        Catch ex As Exception
            viewerPathTextBox.Text = String.Empty
            AppendLog(StringTable.GetString682() & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Logs separately whether the validator jar and the Java executable were found. Both are
    ''' required by OnEpubCheckClick, and each is compared against the same sentinel.
    ''' </summary>
    Private Sub RefreshValidatorStatus()
        Try
            Dim jarPath = EpubCheckRunner.FindValidatorJar(StringTable.GetString444())
            validatorJarTextBox.Text = jarPath
            If jarPath <> StringTable.GetString444() Then
                AppendLog(StringTable.GetString683())
            Else
                AppendLog(StringTable.GetString684())
            End If

            If EpubCheckRunner.FindJavaExecutable(StringTable.GetString444()) = StringTable.GetString444() Then
                AppendLog(StringTable.GetString685())
            End If
        Catch ex As Exception
            validatorJarTextBox.Text = String.Empty
            AppendLog(StringTable.GetString686() & ex.Message)
        End Try
    End Sub


    Private Sub OnHelpClick(sender As Object, e As EventArgs)
        Using dialog = New HelpForm()
            dialog.ShowDialog(Me)
        End Using
    End Sub


    ''' <summary>
    ''' Paths are only looked up again when the settings dialog returns OK. Cancelling leaves the
    ''' displayed paths as they were.
    ''' </summary>
    Private Sub OnSettingsClick(sender As Object, e As EventArgs)
        Using dialog = New SettingsForm()
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                RefreshPaths()
                AppendLog(StringTable.GetString687())
            End If
        End Using
    End Sub


    Private Sub RefreshPaths()
        viewerPathTextBox.Text = InstallLocator.FindInstallPath(StringTable.GetString444())
        validatorJarTextBox.Text = EpubCheckRunner.FindValidatorJar(StringTable.GetString444())
    End Sub

    ''' <summary>
    ''' Returns True only when the user answers Yes and then confirms the settings dialog with OK.
    ''' Callers must still query the paths again, because confirming the dialog does not guarantee
    ''' the missing item is now set.
    ''' </summary>
    Private Function ConfirmOpenSettings(message As String, title As String) As Boolean
        If MessageBox.Show(Me, message + Environment.NewLine + Environment.NewLine + StringTable.GetString688(), title, MessageBoxButtons.YesNo, MessageBoxIcon.Information) <> DialogResult.Yes Then
            Return False
        End If

        Using dialog = New SettingsForm()
            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return False
            End If
        End Using

        RefreshPaths()
        Return True
    End Function

    Private Sub OnOpenInViewerClick(sender As Object, e As EventArgs)
        If String.IsNullOrWhiteSpace(lastOutputPath) OrElse Not File.Exists(lastOutputPath) Then
            MessageBox.Show(Me, StringTable.GetString689(), StringTable.OpenInViewerTitle(), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Try
            Dim viewerPath = InstallLocator.FindInstallPath(StringTable.GetString444())
            If viewerPath = StringTable.GetString444() Then
                ' If the viewer is not found, the user may fix the setting on the spot. The lookup
                ' is repeated once, and a second miss ends with a warning instead of looping.
                If Not ConfirmOpenSettings(StringTable.GetString690(), StringTable.OpenInViewerTitle()) Then
                    Return
                End If

                viewerPath = InstallLocator.FindInstallPath(StringTable.GetString444())
                If viewerPath = StringTable.GetString444() Then
                    MessageBox.Show(Me, StringTable.GetString691(), StringTable.OpenInViewerTitle(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
            End If

            viewerPathTextBox.Text = viewerPath
            ' Any exception from the launch is logged and shown as a warning. It does not change
            ' lastOutputPath or the buttons.
            InstallLocator.LaunchWithFile(viewerPath, lastOutputPath)
            AppendLog(StringTable.GetString692() & lastOutputPath)
        Catch ex As Exception
            AppendLog(StringTable.GetString693() + ex.Message)
            MessageBox.Show(Me, ex.Message, StringTable.OpenInViewerErrorTitle(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Async Sub OnEpubCheckClick(sender As Object, e As EventArgs)
        If String.IsNullOrWhiteSpace(lastOutputPath) OrElse Not File.Exists(lastOutputPath) Then
            MessageBox.Show(Me, StringTable.GetString689(), StringTable.GetString448(), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim jarPath = EpubCheckRunner.FindValidatorJar(StringTable.GetString444())
        Dim javaPath = EpubCheckRunner.FindJavaExecutable(StringTable.GetString444())

        ' Picks one of three messages depending on whether the jar, Java or both are missing.
        ' After the settings detour, both must resolve or the check is abandoned.
        If jarPath = StringTable.GetString444() OrElse javaPath = StringTable.GetString444() Then
            Dim missingToolMessage As String
            If jarPath = StringTable.GetString444() AndAlso javaPath = StringTable.GetString444() Then
                missingToolMessage = StringTable.GetString917()
            ElseIf jarPath = StringTable.GetString444() Then
                missingToolMessage = StringTable.GetString918()
            Else
                missingToolMessage = StringTable.GetString919()
            End If

            If Not ConfirmOpenSettings(missingToolMessage, StringTable.GetString448()) Then
                Return
            End If

            jarPath = EpubCheckRunner.FindValidatorJar(StringTable.GetString444())
            javaPath = EpubCheckRunner.FindJavaExecutable(StringTable.GetString444())

            If jarPath = StringTable.GetString444() OrElse javaPath = StringTable.GetString444() Then
                MessageBox.Show(Me, StringTable.GetString920(), StringTable.GetString448(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        End If

        validatorJarTextBox.Text = jarPath
        ' The button is disabled while the validator runs, so a second click can't start an
        ' overlapping run.
        epubCheckButton.Enabled = False
        statusLabel.Text = StringTable.GetString921()
        AppendLog(StringTable.GetString922())

        Try
            Dim result As ValidationResult = Await EpubCheckRunner.ValidateEpubAsync(jarPath, lastOutputPath)
            AppendLog(StringTable.GetString923() & result.ErrorCount.ToString() & StringTable.GetString924() & result.WarningCount.ToString() & StringTable.GetString925() & result.ExitCode.ToString())
            ' A nonzero exit code counts as failure even with zero reported errors. Warnings alone
            ' give the middle status.
            If result.ErrorCount > 0 OrElse result.ExitCode <> 0 Then
                statusLabel.Text = StringTable.GetString926()
            ElseIf result.WarningCount > 0 Then
                statusLabel.Text = StringTable.GetString927()
            Else
                statusLabel.Text = StringTable.GetString928()
            End If

            Using resultDialog = New EpubCheckResultForm(result)
                resultDialog.ShowDialog(Me)
            End Using

        Catch ex As Exception
            statusLabel.Text = StringTable.GetString929()
            AppendLog(StringTable.GetString930() & ex.Message)
            MessageBox.Show(Me, ex.Message & Environment.NewLine & Environment.NewLine & StringTable.GetString931(), StringTable.GetString448(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' Re-enabled only if the output still exists, so a file deleted meanwhile leaves the
            ' button off.
            epubCheckButton.Enabled = Not String.IsNullOrWhiteSpace(lastOutputPath) AndAlso File.Exists(lastOutputPath)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the full path of an existing file at the target location, or an empty string. An
    ''' exact match is tried first. Otherwise the folder is scanned for a name equal to the target
    ''' while ignoring case. Enumeration errors are treated as no match. Path.GetFullPath can throw
    ''' on a malformed path, which OnConvertClick catches.
    ''' </summary>
    Private Shared Function FindExistingOutputFile(outputPath As String) As String
        If String.IsNullOrWhiteSpace(outputPath) Then
            Return String.Empty
        End If

        Dim fullPath = Path.GetFullPath(outputPath)
        If File.Exists(fullPath) Then
            Return fullPath
        End If

        Dim directoryName = Path.GetDirectoryName(fullPath)

        Dim fileName = Path.GetFileName(fullPath)
        If String.IsNullOrWhiteSpace(directoryName) OrElse String.IsNullOrWhiteSpace(fileName) Then
            Return String.Empty
        End If

        If Not Directory.Exists(directoryName) Then
            Return String.Empty
        End If

        Try
            For Each candidate In Directory.EnumerateFiles(directoryName)
                If String.Equals(Path.GetFileName(candidate), fileName, StringComparison.OrdinalIgnoreCase) Then
                    Return Path.GetFullPath(candidate)
                End If
            Next
        Catch
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Maps exception types to user-facing text. Most keep the original message below a blank line.
    ''' Types derived from IOException, such as FileNotFoundException, fall into the IOException
    ''' branch. Anything unmatched returns its raw message.
    ''' </summary>
    Private Shared Function GetFriendlyExceptionMessage(exception As Exception) As String
        If exception Is Nothing Then
            Return StringTable.GetString694()
        End If

        If TypeOf exception Is System.UnauthorizedAccessException Then
            Return StringTable.GetString695() + Environment.NewLine + Environment.NewLine + exception.Message
        End If

        If TypeOf exception Is OutOfMemoryException Then
            Return StringTable.GetString696()
        End If

        If TypeOf exception Is System.IO.InvalidDataException Then
            Return StringTable.GetString697() + Environment.NewLine + Environment.NewLine + exception.Message
        End If

        If TypeOf exception Is System.IO.IOException Then
            Return StringTable.GetString698() + Environment.NewLine + Environment.NewLine + exception.Message
        End If

        Return exception.Message
    End Function

    ''' <summary>
    ''' A newline is added only between entries, so the log never starts with a blank line. Each
    ''' entry is formatted with the current local time as argument 0 and the message as argument 1.
    ''' </summary>
    Private Sub AppendLog(message As String)
        If logTextBox.TextLength > 0 Then
            logTextBox.AppendText(Environment.NewLine)
        End If

        logTextBox.AppendText(String.Format(StringTable.GetString699(), DateTime.Now, message))
    End Sub

    Private Async Sub OnConvertClick(sender As Object, e As EventArgs)
        ' All inputs are copied into the options before any await. The worker thread then reads
        ' this snapshot and never touches controls. The license state is also captured once here.
        Dim options As New ConversionOptions With {
                .DocxPath = docxPathTextBox.Text.Trim(),
                .CoverPath = coverPathTextBox.Text.Trim(),
                .Title = titleTextBox.Text.Trim(),
                .Subtitle = subtitleTextBox.Text.Trim(),
                .Author = authorTextBox.Text.Trim(),
                .OutputPath = outputPathTextBox.Text.Trim(),
                .AutoShortAsciiTcy = autoTcyRadioButton.Checked,
                .ConvertNumbersToKanji = kanjiNumbersRadioButton.Checked,
                .CreateTocFromHeading1 = createTocCheckBox.Checked,
                .PreferWordToc = preferWordTocCheckBox.Checked,
                .SplitAtHeading1 = splitAtHeading1CheckBox.Checked,
                .CreateTitlePage = createTitlePageRadioButton.Checked,
                .UseWordFirstPageAsTitlePage = wordFirstPageTitleRadioButton.Checked,
                .IsProLicensed = LicenseStorage.IsActivated()
            }

        ' Preferences are saved before validation, so they persist even if this conversion is
        ' cancelled or fails.
        SaveUserSettings()

        ' The output path is made absolute before the existence check, so the check and the
        ' converter see the same file. A Yes answer sets AllowOverwrite. The default button is No,
        ' so pressing Enter cancels. A blank path skips the check and leaves AllowOverwrite at its
        ' default.
        If Not String.IsNullOrWhiteSpace(options.OutputPath) Then
            Try
                Dim fullOutput = Path.GetFullPath(options.OutputPath)
                options.OutputPath = fullOutput

                Dim existingFile = FindExistingOutputFile(fullOutput)

                If Not String.IsNullOrWhiteSpace(existingFile) Then
                    Dim answer = MessageBox.Show(Me, StringTable.GetString932() + Environment.NewLine + Environment.NewLine + existingFile + Environment.NewLine + Environment.NewLine + StringTable.GetString933() + Environment.NewLine + StringTable.GetString934(), StringTable.GetString935(), MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
                    If answer <> DialogResult.Yes Then
                        statusLabel.Text = StringTable.GetString936()
                        AppendLog(StringTable.GetString937() + existingFile)
                        Return
                    End If

                    options.AllowOverwrite = True
                    AppendLog(StringTable.GetString938() + existingFile)
                Else
                    options.AllowOverwrite = False
                End If
            Catch ex As Exception
                MessageBox.Show(Me, StringTable.GetString939() + Environment.NewLine + ex.Message, StringTable.GetString940(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End Try
        End If

        ' Every follow-up button is disabled and lastOutputPath cleared, so no handler can act on
        ' the previous output while this run is in progress.
        logTextBox.Clear()
        progressBar.Value = 0
        statusLabel.Text = StringTable.GetString941()
        convertButton.Enabled = False
        openFolderButton.Enabled = False
        inspectButton.Enabled = False
        openInViewerButton.Enabled = False
        epubCheckButton.Enabled = False
        lastOutputPath = String.Empty

        ' Progress(Of T) captures the UI synchronization context when it is created here. Reports
        ' sent from the worker therefore run this lambda on the UI thread. Percent is clamped, so
        ' 120 becomes 100 and -5 becomes 0.
        Dim progress = New Progress(Of ConversionProgress)(
            Sub(update)
                progressBar.Value = Math.Max(0, Math.Min(100, update.Percent))
                statusLabel.Text = update.Message
                AppendLog(update.Message)
            End Sub)

        Try
            Dim result = Await Task.Run(Function() EpubConverter.ConvertDocxToEpub(options, progress))
            ' --- Free-plan character limit gate ---
            If result.WasBlockedByFreeLimit Then
                statusLabel.Text = StringTable.GetString942()
                Dim limitMsg = result.BlockMessage & Environment.NewLine & Environment.NewLine & StringTable.GetString943()
                AppendLog(StringTable.GetString944() & result.SourceCharacterCount.ToString(StringTable.CountFormat()) & StringTable.GetString945() & (15000).ToString(StringTable.CountFormat()) & StringTable.GetString913())
                MessageBox.Show(Me, limitMsg, StringTable.GetString946(), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            lastOutputPath = result.OutputPath
            openFolderButton.Enabled = True
            inspectButton.Enabled = True
            openInViewerButton.Enabled = True
            epubCheckButton.Enabled = True
            AppendLog(StringTable.GetString912() & result.SourceCharacterCount.ToString(StringTable.CountFormat()) & StringTable.GetString913())
            AppendLog(String.Format(StringTable.GetString947(), result.SectionCount))
            AppendLog(String.Format(StringTable.GetString948(), result.TocEntryCount))
            If Not String.IsNullOrWhiteSpace(result.TocSource) Then
                AppendLog(StringTable.GetString949() + result.TocSource)
            End If

            For Each validationMessage In result.ValidationMessages
                AppendLog(StringTable.GetString950() + validationMessage)
            Next

            For Each warning In result.Warnings
                AppendLog(StringTable.GetString951() + warning)
            Next
            AppendLog(StringTable.GetString952() & result.OutputPath)
            statusLabel.Text = StringTable.GetString953()
            AppendLog(StringTable.GetString954())

            ' Inspection failure is handled separately from conversion failure, because the EPUB
            ' has already been written. The user is then shown the output path and an information
            ' box instead of an error.
            Dim report As EpubReport = Nothing
            Try
                report = Await Task.Run(Function() EpubInspector.Validate(lastOutputPath))
                ' Conversion warnings are added to the report as warnings and conversion
                ' validation messages as information. The status below is chosen after this merge.
                For Each conversionWarning In result.Warnings
                    report.AddWarning(StringTable.GetString955() + conversionWarning)
                Next

                For Each conversionMessage In result.ValidationMessages
                    report.AddInfo(StringTable.GetString956() + conversionMessage)
                Next

                AppendLog(StringTable.GetString957() & report.ErrorCount.ToString() & StringTable.GetString708() & report.WarningCount.ToString() & StringTable.GetString709() & report.InfoCount.ToString())
                If report.ErrorCount > 0 Then
                    statusLabel.Text = StringTable.GetString958()
                ElseIf report.WarningCount > 0 Then
                    statusLabel.Text = StringTable.GetString959()
                Else
                    statusLabel.Text = StringTable.GetString960()
                End If

                Using resultDialog = New ResultForm(result, report, InstallLocator.FindInstallPath(StringTable.GetString444()))
                    resultDialog.ShowDialog(Me)
                End Using
            Catch ex As Exception
                statusLabel.Text = StringTable.GetString961()
                AppendLog(StringTable.GetString962() & ex.Message)
                Dim detail = StringTable.GetString963() + Environment.NewLine + Environment.NewLine + result.OutputPath + Environment.NewLine + Environment.NewLine + StringTable.GetString964() + Environment.NewLine + StringTable.GetString965()
                MessageBox.Show(Me, detail, StringTable.GetString966(), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try

        Catch ex As Exception
            statusLabel.Text = StringTable.GetString967()
            Dim friendlyMessage = GetFriendlyExceptionMessage(ex)
            AppendLog(StringTable.GetString462() + friendlyMessage)
            MessageBox.Show(Me, friendlyMessage, StringTable.GetString968(), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            convertButton.Enabled = True

        End Try
    End Sub

    ''' <summary>
    ''' Runs the same inspector as the automatic check after conversion. The button is disabled
    ''' during the run and re-enabled in Finally whatever the outcome.
    ''' </summary>
    Private Async Sub OnInspectClick(sender As Object, e As EventArgs)
        If String.IsNullOrWhiteSpace(lastOutputPath) OrElse Not File.Exists(lastOutputPath) Then
            MessageBox.Show(Me, StringTable.GetString689(), StringTable.GetString650(), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        inspectButton.Enabled = False
        statusLabel.Text = StringTable.GetString969()
        AppendLog(StringTable.GetString970())

        Try
            Dim report = Await Task.Run(Function() EpubInspector.Validate(lastOutputPath))
            ' This summary also reports the ruby, tate-chu-yoko and meta-expression counts from
            ' the report, which the post-conversion summary leaves out.
            AppendLog(StringTable.GetString971() & report.ErrorCount.ToString() & StringTable.GetString708() & report.WarningCount.ToString() & StringTable.GetString972() & report.RubyCount.ToString() & StringTable.GetString973() & report.TcyCount.ToString() & StringTable.GetString974() & report.MetaExpressionCount.ToString())
            If report.ErrorCount > 0 Then
                statusLabel.Text = StringTable.GetString975()
            ElseIf report.WarningCount > 0 Then
                statusLabel.Text = StringTable.GetString976()
            Else
                statusLabel.Text = StringTable.GetString977()
            End If

            Using dialog = New ValidationReportForm(report)
                dialog.ShowDialog(Me)
            End Using
        Catch ex As Exception
            statusLabel.Text = StringTable.GetString978()
            AppendLog(StringTable.GetString979() & ex.Message)
            MessageBox.Show(Me, ex.Message, StringTable.GetString650(), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            inspectButton.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Returns without any message when there is no current output. The shell command is built from
    ''' the StringTable prefix and suffix around the path. Launch errors are shown as a warning.
    ''' </summary>
    Private Sub OnOpenFolderClick(sender As Object, e As EventArgs)
        If String.IsNullOrWhiteSpace(lastOutputPath) OrElse Not File.Exists(lastOutputPath) Then
            Return
        End If

        Try
            Process.Start(New ProcessStartInfo(StringTable.ShellFileName(), StringTable.ShellArgumentPrefix() & lastOutputPath & StringTable.ShellArgumentSuffix()) With {.UseShellExecute = True})
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, StringTable.OpenFolderErrorTitle(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

End Class
End Namespace
