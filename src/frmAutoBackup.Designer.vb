<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAutoBackup
    Inherits System.Windows.Forms.Form

    Friend lblFolder, lblLang As Label
    Friend txtFolder As TextBox
    Friend WithEvents btnBrowse, btnOK As Button
    Friend btnCancel As Button
    Friend chkIsActive, chkDoSound, chkDoConfirm, chkExclNormalDot, chkDelPrevBackups, chkSmallIcons As CheckBox
    Friend grpFilename As GroupBox
    Friend optNone, optDateFront, optDateAfter, optRunNum As RadioButton
    Friend cboLang As ComboBox

    Private Sub InitializeComponent()
        Me.lblFolder = New Label With {.Location = New Point(12, 12), .AutoSize = True}
        Me.txtFolder = New TextBox With {.Name = "txtFolder", .Location = New Point(12, 30), .Size = New Size(330, 20)}
        Me.btnBrowse = New Button With {.Location = New Point(348, 28), .Size = New Size(32, 23), .Text = "..."}
        Me.chkIsActive = New CheckBox With {.Name = "chkIsActive", .Location = New Point(12, 64), .AutoSize = True}
        Me.chkDoSound = New CheckBox With {.Name = "chkDoSound", .Location = New Point(12, 88), .AutoSize = True}
        Me.chkDoConfirm = New CheckBox With {.Name = "chkDoConfirm", .Location = New Point(12, 112), .AutoSize = True}
        Me.chkExclNormalDot = New CheckBox With {.Name = "chkExclNormalDot", .Location = New Point(12, 136), .AutoSize = True}
        Me.chkDelPrevBackups = New CheckBox With {.Name = "chkDelPrevBackups", .Location = New Point(12, 160), .AutoSize = True}
        Me.chkSmallIcons = New CheckBox With {.Name = "chkSmallIcons", .Location = New Point(12, 184), .AutoSize = True}
        Me.grpFilename = New GroupBox With {.Location = New Point(210, 60), .Size = New Size(170, 124)}
        Me.optNone = New RadioButton With {.Location = New Point(10, 20), .AutoSize = True, .Tag = "1"}
        Me.optDateFront = New RadioButton With {.Location = New Point(10, 44), .AutoSize = True, .Tag = "2"}
        Me.optDateAfter = New RadioButton With {.Name = "optDateAfter", .Location = New Point(10, 68), .AutoSize = True, .Tag = "3"}
        Me.optRunNum = New RadioButton With {.Location = New Point(10, 92), .AutoSize = True, .Tag = "4"}
        Me.grpFilename.Controls.AddRange(New Control() {optNone, optDateFront, optDateAfter, optRunNum})
        Me.lblLang = New Label With {.Location = New Point(12, 218), .AutoSize = True}
        Me.cboLang = New ComboBox With {.Name = "cboLang", .Location = New Point(100, 214), .Size = New Size(110, 21), .DropDownStyle = ComboBoxStyle.DropDownList}
        Me.cboLang.Items.AddRange(New Object() {"Deutsch", "English"})
        Me.btnOK = New Button With {.Name = "btnOK", .Location = New Point(224, 250), .Size = New Size(75, 23), .Text = "OK"}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Location = New Point(305, 250), .Size = New Size(75, 23), .DialogResult = DialogResult.Cancel}
        Me.Controls.AddRange(New Control() {lblFolder, txtFolder, btnBrowse, chkIsActive, chkDoSound, chkDoConfirm, chkExclNormalDot, chkDelPrevBackups, chkSmallIcons, grpFilename, lblLang, cboLang, btnOK, btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(392, 285)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
    End Sub
End Class
