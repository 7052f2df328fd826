Imports System.Drawing
Imports System.Windows.Forms
Imports App.Strings

Namespace EpubValidation
''' <summary>
''' Builds a fixed-size, centered about dialog showing the app name, version, license status,
''' credits and a reference heading, with every text taken from the string table plus AppInfo and
''' LicenseStorage values. The constructor sets the window style and font first, then BuildUi stacks
''' the labels into a single-column table in the order they are added, one per row, with the close
''' button last. The dialog keeps no state after it is built, and closing it only returns
''' DialogResult.OK.
''' </summary>
Friend NotInheritable Class AboutForm

    Public Sub New()
        AppInfo.SetIcon(Me)

        Text = StringTable.GetString0()
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(520, 310)
        Font = New Font(StringTable.GetString1(), 10.0F)
        AutoScaleMode = AutoScaleMode.Dpi

        BuildUi()
    End Sub

    Private Sub BuildUi()
        Dim root = New TableLayoutPanel With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 6,
            .Padding = New Padding(24)
        }
        Controls.Add(root)

        Dim nameLabel = New Label With {
            .Text = StringTable.GetString2(),
            .AutoSize = True,
            .Font = New Font(Font.FontFamily, 18.0F, FontStyle.Bold),
            .Margin = New Padding(0, 0, 0, 8)
        }
        root.Controls.Add(nameLabel)

        Dim versionLabel = New Label With {
            .Text = StringTable.GetString3() & AppInfo.VersionText,
            .AutoSize = True,
            .Margin = New Padding(0, 0, 0, 14)
        }
        root.Controls.Add(versionLabel)

        Dim licenseLabel = New Label With {
            .Text = StringTable.GetString4() & LicenseStorage.GetStatusText(),
            .AutoSize = True,
            .Margin = New Padding(0, 0, 0, 14)
        }
        root.Controls.Add(licenseLabel)

        ' A maximum width of 450 with height 0 makes the credits wrap at 450 pixels while growing
        ' as tall as the text needs.
        Dim creditsLabel = New Label With {
            .Text = StringTable.GetString5() & Environment.NewLine & StringTable.GetString6(),
            .AutoSize = True,
            .MaximumSize = New Size(450, 0),
            .Margin = New Padding(0, 0, 0, 12)
        }
        root.Controls.Add(creditsLabel)

        Dim helpHintLabel = New Label With {
            .Text = StringTable.GetString7(),
            .AutoSize = True
        }
        root.Controls.Add(helpHintLabel)

        ' Right-to-left flow pushes the single close button to the right edge of the bottom row.
        Dim buttonPanel = New FlowLayoutPanel With {
            .Dock = DockStyle.Bottom,
            .AutoSize = True,
            .FlowDirection = FlowDirection.RightToLeft,
            .Margin = New Padding(0, 18, 0, 0)
        }
        Dim closeButton = New Button With {
            .Text = StringTable.GetString8(),
            .Width = 96,
            .Height = 36,
            .DialogResult = DialogResult.OK
        }
        buttonPanel.Controls.Add(closeButton)
        root.Controls.Add(buttonPanel)

        ' The same button is both accept and cancel, so Enter, Escape and a click all close the
        ' dialog with DialogResult.OK.
        AcceptButton = closeButton
        CancelButton = closeButton
    End Sub

End Class
End Namespace
