Imports App.Strings

Namespace EpubValidation
''' <summary>
''' Help window that shows fixed explanatory text in a read-only box, with buttons to close it or to
''' open a manual file from the application folder.
''' </summary>
Friend NotInheritable Class HelpForm
    ''' <summary>
    ''' Window properties are set before BuildLayout, so the controls created there pick up the
    ''' 10-point form font; the heading takes its family from Font. With Dpi scaling, the fixed
    ''' pixel sizes are scaled to the display.
    ''' </summary>
    Public Sub New()
        AppInfo.SetIcon(Me)
        Text = StringTable.GetString514() & AppInfo.DisplayName
        StartPosition = FormStartPosition.CenterParent
        MinimumSize = New System.Drawing.Size(680, 560)
        Size = New System.Drawing.Size(780, 650)
        Font = New System.Drawing.Font(StringTable.FontName(), 10.0F)
        AutoScaleMode = AutoScaleMode.Dpi
        BuildLayout()
    End Sub

    ''' <summary>
    ''' Lays out a single-column table of three rows. The heading and button rows size to their
    ''' content and the middle row takes all remaining height, so resizing the window only resizes
    ''' the text box.
    ''' </summary>
    Private Sub BuildLayout()
        Dim layout As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 3,
            .Padding = New System.Windows.Forms.Padding(20)
        }
        layout.RowStyles.Add(New System.Windows.Forms.RowStyle(SizeType.AutoSize))
        layout.RowStyles.Add(New System.Windows.Forms.RowStyle(SizeType.Percent, 100.0F))
        layout.RowStyles.Add(New System.Windows.Forms.RowStyle(SizeType.AutoSize))
        Controls.Add(layout)

        Dim label As System.Windows.Forms.Label = New System.Windows.Forms.Label() With {
            .Text = StringTable.GetString515(),
            .AutoSize = True,
            .Font = New System.Drawing.Font(Font.FontFamily, 16.0F, System.Drawing.FontStyle.Bold),
            .Margin = New System.Windows.Forms.Padding(0, 0, 0, 12)
        }
        layout.Controls.Add(label, 0, 0)

        helpTextBox.Dock = DockStyle.Fill
        helpTextBox.ReadOnly = True
        helpTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        helpTextBox.BackColor = System.Drawing.SystemColors.Window
        ' With URL detection off, address-like text stays plain and cannot be clicked.
        helpTextBox.DetectUrls = False
        helpTextBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        helpTextBox.Text = BuildHelpText()
        ' The selection is reset after filling the text so the box opens at the top with nothing
        ' selected.
        helpTextBox.SelectionStart = 0
        helpTextBox.SelectionLength = 0
        layout.Controls.Add(helpTextBox, 0, 1)

        ' Right-to-left flow places the first added control at the right edge: Close ends up
        ' rightmost and the manual button appears to its left.
        Dim buttonPanel As System.Windows.Forms.FlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .AutoSize = True,
            .FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft,
            .WrapContents = False,
            .Margin = New System.Windows.Forms.Padding(0, 14, 0, 0)
        }

        Dim closeButton As System.Windows.Forms.Button = New System.Windows.Forms.Button() With {
            .Text = StringTable.CloseText(),
            .AutoSize = False,
            .Width = 100,
            .Height = 38,
            .Padding = New System.Windows.Forms.Padding(0)
        }
        AddHandler closeButton.Click,
        Sub(sender As System.Object, e As System.EventArgs)
            Close()
        End Sub

        buttonPanel.Controls.Add(closeButton)

        Dim manualButton As System.Windows.Forms.Button = New System.Windows.Forms.Button() With {
            .Text = StringTable.GetString516(),
            .AutoSize = False,
            .Width = 128,
            .Height = 38,
            .Padding = New System.Windows.Forms.Padding(0),
            .Margin = New System.Windows.Forms.Padding(8, 0, 0, 0)
        }
        AddHandler manualButton.Click, AddressOf ManualButton_Click
        buttonPanel.Controls.Add(manualButton)

        layout.Controls.Add(buttonPanel, 0, 2)
        ' Pressing Escape clicks the Close button, which closes the window.
        CancelButton = closeButton
    End Sub

    ''' <summary>
    ''' Joins the fixed lines with the platform newline. GetString444 recurs between groups of lines
    ''' to divide the text into sections.
    ''' </summary>
    Private Shared Function BuildHelpText() As String
        Return String.Join(System.Environment.NewLine, {
            StringTable.GetString517(),
            StringTable.GetString444(),
            StringTable.GetString518(),
            StringTable.GetString519(),
            StringTable.GetString520(),
            StringTable.GetString444(),
            StringTable.GetString521(),
            StringTable.GetString522(),
            StringTable.GetString523(),
            StringTable.GetString444(),
            StringTable.GetString524(),
            StringTable.GetString525(),
            StringTable.GetString444(),
            StringTable.GetString526(),
            StringTable.GetString527(),
            StringTable.GetString528(),
            StringTable.GetString444(),
            StringTable.GetString529(),
            StringTable.GetString530(),
            StringTable.GetString444(),
            StringTable.GetString531(),
            StringTable.GetString532(),
            StringTable.GetString533(),
            StringTable.GetString444(),
            StringTable.GetString534(),
            StringTable.GetString535(),
            StringTable.GetString536(),
            StringTable.GetString537(),
            StringTable.GetString538(),
            StringTable.GetString444(),
            StringTable.GetString539(),
            StringTable.GetString540(),
            StringTable.GetString444(),
            StringTable.GetString541()
        })
    End Function

    ''' <summary>
    ''' Tries two file names under the application's base directory in order and opens the first
    ''' that exists with its associated program. The not-found message appears only when neither
    ''' file exists.
    ''' </summary>
    Private Sub ManualButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim candidates As String() = New String() {
            IO.Path.Combine(AppContext.BaseDirectory, StringTable.GetString542()),
            IO.Path.Combine(AppContext.BaseDirectory, StringTable.GetString543())
        }

        For Each candidate As String In candidates
            If IO.File.Exists(candidate) Then
                Try
                    ' UseShellExecute lets a document open through its file association; on .NET
                    ' it defaults to False, which would try to run the file as a program.
                    Process.Start(New ProcessStartInfo(candidate) With {
                        .UseShellExecute = True
                    })
                Catch ex As System.Exception
                    MessageBox.Show(Me, StringTable.GetString544() & System.Environment.NewLine & ex.Message,
                                    StringTable.GetString545(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try

                ' Returns after the first existing file even if launching it failed, so the second
                ' file is not tried and the not-found message is not shown.
                Exit Sub
            End If
        Next

        MessageBox.Show(Me, StringTable.GetString546() & System.Environment.NewLine & StringTable.GetString547(),
                        StringTable.GetString545(), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
End Class
End Namespace
