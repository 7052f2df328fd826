Imports App.Strings

Namespace EpubValidation
''' <summary>
''' Modal dialog that hands the typed code to LicenseStorage.TryActivate. It closes with
''' DialogResult.OK only when activation succeeds.
''' </summary>
Friend NotInheritable Class ActivationForm

    Public Sub New()
        AppInfo.SetIcon(Me)
        Text = StringTable.GetString597()
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(560, 245)
        Font = New Font(StringTable.a(), 10.0F)
        BuildLayout()
    End Sub

    Private Sub BuildLayout()
        ' Rows are filled in the order controls are added: title, description, code box, hint,
        ' validation message and buttons.
        Dim mainLayout As New TableLayoutPanel With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 6,
            .Padding = New Padding(18)
        }
        Controls.Add(mainLayout)

        Dim titleLabel As New Label With {
            .Text = StringTable.GetString598(),
            .AutoSize = True,
            .Font = New Font(Me.Font, FontStyle.Bold),
            .Margin = New Padding(0, 0, 0, 8)
        }
        mainLayout.Controls.Add(titleLabel)

        ' The 510-pixel maximum width fits inside the 560-pixel client area minus 18 pixels of
        ' padding on each side (524), so long text wraps instead of being clipped.
        Dim descriptionLabel As New Label With {
            .Text = StringTable.GetString599(),
            .AutoSize = True,
            .MaximumSize = New Size(510, 0),
            .Margin = New Padding(0, 0, 0, 10)
        }
        mainLayout.Controls.Add(descriptionLabel)

        _codeTextBox.Dock = DockStyle.Top
        ' Uppercasing as the user types only affects what is displayed. TryActivate normalizes
        ' case itself, so pasted lowercase codes behave the same.
        _codeTextBox.CharacterCasing = CharacterCasing.Upper
        _codeTextBox.Margin = New Padding(0, 0, 0, 8)
        mainLayout.Controls.Add(_codeTextBox)

        Dim hintLabel As New Label With {
            .Text = StringTable.GetString600(),
            .AutoSize = True,
            .MaximumSize = New Size(510, 0),
            .ForeColor = Color.DimGray,
            .Margin = New Padding(0, 0, 0, 8)
        }
        mainLayout.Controls.Add(hintLabel)

        ' The label starts empty and only ever shows the message from a failed TryActivate.
        _validationLabel.AutoSize = True
        _validationLabel.ForeColor = Color.Firebrick
        _validationLabel.Margin = New Padding(0, 0, 0, 8)
        mainLayout.Controls.Add(_validationLabel)

        Dim buttons As New FlowLayoutPanel With {
            .AutoSize = True,
            .FlowDirection = FlowDirection.LeftToRight,
            .WrapContents = False,
            .Dock = DockStyle.Top
        }
        Dim okButton As New Button With {
            .Text = StringTable.GetString601(),
            .AutoSize = True,
            .Padding = New Padding(14, 5, 14, 5)
        }
        Dim cancelActionButton As New Button With {
            .Text = StringTable.GetString602(),
            .AutoSize = True,
            .Padding = New Padding(10, 5, 10, 5)
        }
        AddHandler okButton.Click, AddressOf OnOkClick
        ' Setting DialogResult on a modal form closes it, so no explicit Close is needed here.
        AddHandler cancelActionButton.Click, Sub()
                                                 DialogResult = DialogResult.Cancel
                                             End Sub
        buttons.Controls.Add(okButton)
        buttons.Controls.Add(cancelActionButton)
        mainLayout.Controls.Add(buttons)

        ' Enter triggers OnOkClick, and Escape triggers the cancel button.
        AcceptButton = okButton
        CancelButton = cancelActionButton
    End Sub

    ''' <summary>
    ''' TryActivate returns both success and failure text through the same ByRef message. On success
    ''' that text is shown in a message box; on failure it goes into the red label and the code is
    ''' selected for retyping.
    ''' </summary>
    Private Sub OnOkClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim errorMessage As String = String.Empty

        If LicenseStorage.TryActivate(_codeTextBox.Text, errorMessage) Then
            MessageBox.Show(Me, errorMessage, StringTable.GetString603(), MessageBoxButtons.OK, MessageBoxIcon.Information)
            DialogResult = DialogResult.OK
            Close()
            Return
        End If

        _validationLabel.Text = errorMessage
        _codeTextBox.SelectAll()
        _codeTextBox.Focus()
    End Sub
End Class
End Namespace
