''' <summary>
''' A message box with buttons of one's own and a "don't ask again" check box.
''' </summary>
Public Module modMsgBoxEx

    ''' <summary>The box's icon; only the one the add-in uses.</summary>
    Public Enum eIcons
        vbQuestion = 32
    End Enum

    ''' <summary>
    ''' Shows the box centred on the screen (Left, Top -1). The parameters that the add-in passes as
    ''' empty, 0, Nothing or False keep their default and do nothing here.
    ''' </summary>
    ''' <returns>The number of the button pressed (1 for the first, 0 when closed), plus 256 when the check box is ticked</returns>
    Public Function MsgBoxEx(ByVal Prompt As String, ByVal Buttons As Object(), ByVal Icon As eIcons, ByVal DefaultButton As Integer, ByVal CancelButton As Integer, ByVal ShowCheckBox As Boolean, ByVal Title As String,
                             ByVal CheckBoxText As String, ByVal HelpFile As String, ByVal Left As Integer, ByVal Top As Integer, ByVal Timeout As Integer, ByVal Owner As Object, ByVal CheckBoxValue As Boolean, ByVal TopMost As Boolean, ByVal RightToLeft As Boolean) As Integer
        Dim frmBox As New Form With {.Text = Title, .Tag = 0, .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False, .MinimizeBox = False, .ShowInTaskbar = False,
            .StartPosition = FormStartPosition.CenterScreen, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Padding = New Padding(10)}
        Dim tlpBox As New TableLayoutPanel With {.AutoSize = True, .ColumnCount = 2}
        Dim flpButtons As New FlowLayoutPanel With {.AutoSize = True, .Anchor = AnchorStyles.Right}
        Dim chkNoAsk As New CheckBox With {.Text = IIf(CurrLang = 0, "Nicht mehr fragen", "Don't ask again"), .AutoSize = True, .Visible = ShowCheckBox, .Anchor = AnchorStyles.Left}
        Dim intResult As Integer

        For intI As Integer = 0 To UBound(Buttons)
            Dim btnX As New Button With {.Text = Buttons(intI), .Tag = intI + 1, .AutoSize = True, .DialogResult = DialogResult.OK}
            AddHandler btnX.Click, Sub(sender, e) frmBox.Tag = sender.Tag
            flpButtons.Controls.Add(btnX)
        Next
        tlpBox.Controls.Add(New PictureBox With {.Image = SystemIcons.Question.ToBitmap, .SizeMode = PictureBoxSizeMode.AutoSize}, 0, 0)
        tlpBox.Controls.Add(New Label With {.Text = Prompt, .AutoSize = True, .MaximumSize = New Size(600, 0), .Margin = New Padding(10, 3, 3, 15)}, 1, 0)
        tlpBox.Controls.Add(chkNoAsk, 0, 1)
        tlpBox.SetColumnSpan(chkNoAsk, 2)
        tlpBox.Controls.Add(flpButtons, 0, 2)
        tlpBox.SetColumnSpan(flpButtons, 2)
        frmBox.Controls.Add(tlpBox)

        frmBox.ShowDialog()
        intResult = frmBox.Tag + IIf(chkNoAsk.Checked, 256, 0)
        frmBox.Dispose()
        Return intResult
    End Function

End Module
