''' <summary>
''' Tests the options dialog end to end through a host. Each test builds a new host from given
''' settings and marks it licensed. It opens the dialog from a ribbon button or the old menu and
''' answers it inside WithDialogs, which also returns the titles of the forms shown. It then checks
''' the stored registry settings, module flags, ribbon captions, or a backup's file name.
''' </summary>
Public Class OptionsTests

    ''' <summary>
    ''' The result is Object, so Text, Checked and PerformClick are late-bound calls; Single throws
    ''' unless exactly one nested control has the name.
    ''' </summary>
    Private Function Ctl(ByVal Dlg As Form, ByVal Name As String) As Object
        Return AllControls(Dlg).Single(Function(c) c.Name = Name)
    End Function

    <Fact>
    Public Sub OkStoresTheSettingsAndTheNextSaveFollowsThem()
        ' IsActive starts off and DoConfirm on, so toggling every box below turns them to
        ' IsActive=1 and DoConfirm=0, as expected further down.
        Dim Host = NewHost(Settings:="IsActive=0;DoConfirm=1")
        SetLicensed()
        Dim Folder As String = IO.Path.Combine(Home, "New Backups")
        WithDialogs(Sub() Host.Act("click:sbtnOptions"),
            Sub(f)
                Ctl(f, "txtFolder").Text = Folder
                For Each strName As String In {"chkIsActive", "chkDoSound", "chkDoConfirm", "chkExclNormalDot", "chkDelPrevBackups", "chkSmallIcons"}
                    Ctl(f, strName).Checked = Not Ctl(f, strName).Checked
                Next
                Ctl(f, "optDateAfter").Checked = True
                Ctl(f, "btnOK").PerformClick()
            End Sub)
        ' Each pair is rebuilt from its key and the stored value, so a failure names the key; the
        ' folder is expected back with a trailing backslash.
        For Each strPair As String In Split("IsActive=1;DoSound=0;DoConfirm=0;ExclNormalDot=1;DelPrevBackups=1;SmallIcons=1;FilenameAdditions=3;CurrLang=0;LangCode=de-DE;BackupFolder=" & Folder & "\", ";")
            Assert.Equal(strPair, Split(strPair, "=")(0) & "=" & GetSetting("SmartTools", "XlAutoBackup", Split(strPair, "=")(0)))
        Next
        Assert.Equal({True, False, False, True, True, True, False, False}, {IsActive, DoSound, DoConfirm, ExclNormalDot, DelPrevBackups, DoDate, DateInFront, DoRunNum})
        Assert.Equal("Status: Aktiv, Ausschalten", RibbonButton(Host, "rbtnOnOff").Caption)
        Dim Book As String = IO.Path.Combine(Home, "Budget.xlsx")
        IO.File.WriteAllText(Book, "data")
        ' Saving makes a backup in the new folder, and with the date after the name it becomes
        ' e.g. "Budget - 2000-01-31  12-00-00.xlsx".
        Host.Act("save:" & Book)
        Assert.Matches("^Budget - \d{4}-\d\d-\d\d  \d\d-\d\d-\d\d\.xlsx$", IO.Path.GetFileName(IO.Directory.GetFiles(Folder).Single()))
        Host.Shutdown()
    End Sub

    <Fact>
    Public Sub CancelFromTheOldMenuStoresNothing()
        ' Major version 12 hosts reach the dialog through the menu entry.
        Dim Host = NewHost(12)
        SetLicensed()
        Dim Titles = WithDialogs(Sub() Host.Act("menu:Optionen..."),
            Sub(f)
                Ctl(f, "chkIsActive").Checked = False
                Ctl(f, "cboLang").SelectedIndex = 1
                Ctl(f, "btnCancel").PerformClick()
            End Sub)
        Assert.Equal({"AutoBackup - Optionen"}, Titles)
        ' NewHost deleted the section, so an empty value shows Cancel wrote nothing.
        Assert.Equal("", GetSetting("SmartTools", "XlAutoBackup", "IsActive"))
        Assert.True(IsActive)
        Assert.Equal(0, CurrLang)
        Host.Shutdown()
    End Sub

    <Fact>
    Public Sub LanguageChangeReopensTheDialogAndRelocalisesTheRibbon()
        Dim Host = NewHost()
        SetLicensed()
        Dim Dlg As Form = Nothing
        Dim Titles = WithDialogs(Sub() Host.Act("click:rbtnOptions"),
            Sub(f)
                Dlg = f
                Ctl(f, "cboLang").SelectedIndex = 1
                Ctl(f, "btnOK").PerformClick()
            End Sub)
        ' The second title is the dialog reopened in English; it has no answer, so WithDialogs
        ' closes it.
        Assert.Equal({"AutoBackup - Optionen", "AutoBackup - Options"}, Titles)
        Assert.Equal("!", Dlg.Tag)
        Assert.Equal("Open backup folder", RibbonButton(Host, "rbtnOpenFolder").Caption)
        Assert.Equal("Options...", RibbonButton(Host, "rbtnOptions").Caption)
        Assert.Equal("Status: Activ" & vbCrLf & "Switch OFF", RibbonButton(Host, "rbtnOnOff").Caption)
        Host.Shutdown()
    End Sub

    <Fact>
    Public Sub EmptyFolderIsRefused()
        Dim Host = NewHost()
        SetLicensed()
        Dim StaysOpen As Boolean
        Dim Titles = WithDialogs(Sub() Host.Act("click:sbtnOptions"),
            Sub(f)
                Ctl(f, "txtFolder").Text = ""
                ' Posted, as the ticker must be free to close the message box.
                f.BeginInvoke(Sub()
                                  Try
                                      Ctl(f, "btnOK").PerformClick()
                                      ' PerformClick returns only after the ticker has closed the
                                      ' message box, so Visible here shows OK left the dialog
                                      ' open.
                                      StaysOpen = f.Visible
                                  Finally
                                      ' Closing in Finally lets the action return even if the
                                      ' click throws.
                                      f.Close()
                                  End Try
                              End Sub)
            End Sub)
        Assert.Equal({"AutoBackup - Optionen", txtTitel}, Titles)
        Assert.True(StaysOpen)
        Host.Shutdown()
    End Sub

End Class
