''' <summary>The options dialog. OK stores the settings and sets the globals; Tag "!" means the language changed.</summary>
Public Class frmAutoBackup

    ''' <summary>The settings of the boxes "chk" &amp; name, with their defaults.</summary>
    Private ReadOnly strChecks() As String = {"IsActive=1", "DoSound=1", "DoConfirm=0", "ExclNormalDot=0", "DelPrevBackups=0", "SmallIcons=0"}

    ''' <summary>
    ''' Every caption is German when CurrLang is 0 and English for any other value, the same rule
    ''' that btnOK_Click uses to derive LangCode.
    ''' </summary>
    Private Sub frmAutoBackup_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.Text = IIf(CurrLang = 0, "AutoBackup - Optionen", "AutoBackup - Options")
        lblFolder.Text = IIf(CurrLang = 0, "Backup-Ordner:", "Backup folder:")
        chkIsActive.Text = IIf(CurrLang = 0, "AutoBackup aktiv", "AutoBackup active")
        chkDoSound.Text = IIf(CurrLang = 0, "Ton nach dem Backup", "Sound after backup")
        chkDoConfirm.Text = IIf(CurrLang = 0, "Jedes Backup bestätigen", "Confirm each backup")
        chkExclNormalDot.Text = IIf(CurrLang = 0, "PERSONAL.XLSB auslassen", "Leave out PERSONAL.XLSB")
        chkDelPrevBackups.Text = IIf(CurrLang = 0, "Ältere Backups löschen", "Delete older backups")
        chkSmallIcons.Text = IIf(CurrLang = 0, "Kleine Symbole", "Small icons")
        grpFilename.Text = IIf(CurrLang = 0, "Zusatz zum Dateinamen", "File name addition")
        optNone.Text = IIf(CurrLang = 0, "Keiner", "None")
        optDateFront.Text = IIf(CurrLang = 0, "Datum vorne", "Date in front")
        optDateAfter.Text = IIf(CurrLang = 0, "Datum hinten", "Date after")
        optRunNum.Text = IIf(CurrLang = 0, "Laufende Nummer", "Running number")
        lblLang.Text = IIf(CurrLang = 0, "Sprache:", "Language:")
        btnCancel.Text = IIf(CurrLang = 0, "Abbrechen", "Cancel")

        ' GetSetting without a default gives an empty string while no folder has been stored, so
        ' the box starts empty and OK refuses to close until a folder is entered.
        txtFolder.Text = GetSetting("SmartTools", "XlAutoBackup", "BackupFolder")
        For Each strX As String In strChecks
            ' Each strChecks entry splits at "=" into the box's name suffix and its default. For
            ' example, "DoConfirm=0" ticks chkDoConfirm only when the stored value is "1", and a
            ' value never stored reads as "0", so the box stays unticked.
            CType(Controls("chk" & Split(strX, "=")(0)), CheckBox).Checked = GetSetting("SmartTools", "XlAutoBackup", Split(strX, "=")(0), Split(strX, "=")(1)) = "1"
        Next
        Dim strAdd As String = GetSetting("SmartTools", "XlAutoBackup", "FilenameAdditions", "2")
        ' Each radio button's Tag holds the code stored as FilenameAdditions, so with the default
        ' "2" only the button tagged "2" is ticked; if no Tag matches the stored code, no button
        ' is ticked.
        For Each optX As RadioButton In grpFilename.Controls
            optX.Checked = optX.Tag = strAdd
        Next
        ' The combo's index is the language number itself, so its item order must match CurrLang:
        ' 0 is German.
        cboLang.SelectedIndex = CurrLang
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
        Dim dlgFolder As New FolderBrowserDialog With {.SelectedPath = txtFolder.Text}
        If dlgFolder.ShowDialog() = DialogResult.OK Then txtFolder.Text = AddSlash(dlgFolder.SelectedPath)
    End Sub

    ''' <summary>Stores every setting and sets the globals as AddinStartupComplete derives them.</summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' "1" is stored when no radio button is ticked, and btnOK_Click maps it to no date and no
        ' running number.
        Dim strAdd As String = "1"
        ' Nothing is stored and the dialog stays open, so the user can correct the folder.
        If txtFolder.Text = "" Then
            MsgBox(IIf(CurrLang = 0, "Bitte einen Backup-Ordner angeben.", "Please enter a backup folder."), MsgBoxStyle.Exclamation, txtTitel)
            Exit Sub
        End If
        ' The ribbon shows the state and the icon size.
        RibbonUpdate = IsActive <> chkIsActive.Checked Or GetSetting("SmartTools", "XlAutoBackup", "SmallIcons", "0") <> IIf(chkSmallIcons.Checked, "1", "0")
        ' This loop runs only after RibbonUpdate has been worked out, because that comparison
        ' reads the stored SmallIcons value, which this loop overwrites.
        For Each strX As String In strChecks
            SaveSetting("SmartTools", "XlAutoBackup", Split(strX, "=")(0), IIf(CType(Controls("chk" & Split(strX, "=")(0)), CheckBox).Checked, "1", "0"))
        Next
        For Each optX As RadioButton In grpFilename.Controls
            If optX.Checked Then strAdd = optX.Tag
        Next
        SaveSetting("SmartTools", "XlAutoBackup", "FilenameAdditions", strAdd)
        ' The folder is kept and stored with one trailing backslash, but it is created without it.
        gstrBackupFolder = AddSlash(txtFolder.Text)
        CreatePathDirs(SubSlash(gstrBackupFolder))
        SaveSetting("SmartTools", "XlAutoBackup", "BackupFolder", gstrBackupFolder)

        IsActive = chkIsActive.Checked
        DoSound = chkDoSound.Checked
        DoConfirm = chkDoConfirm.Checked
        ExclNormalDot = chkExclNormalDot.Checked
        DelPrevBackups = chkDelPrevBackups.Checked
        ' "2" gives the date in front, "3" the date after, "4" the running number, and any other
        ' code none of these, so DoDate and DoRunNum are never both set.
        DoDate = strAdd = "2" Or strAdd = "3"
        DateInFront = strAdd = "2"
        DoRunNum = strAdd = "4"

        ' This must come before CurrLang is overwritten, since the comparison needs the old
        ' language.
        If CurrLang <> cboLang.SelectedIndex Then Me.Tag = "!"
        CurrLang = cboLang.SelectedIndex
        LangCode = IIf(CurrLang = 0, "de-DE", "en-US")
        SaveSetting("SmartTools", "XlAutoBackup", "CurrLang", CurrLang)
        SaveSetting("SmartTools", "XlAutoBackup", "LangCode", LangCode)
        Me.Close()
    End Sub

End Class
