''' <summary>Back up on save: the host saves a workbook file under HOME, the add-in copies it to the backup folder.</summary>
Public Class BackupTests

    ''' <summary>
    ''' The default backup folder, which loading the add-in creates; StartHost empties it, so
    ''' Backups() lists only what a test planted or its saves produced.
    ''' </summary>
    Private ReadOnly Folder As String = Home & "/SmartTools/Excel AutoBackup"
    ''' <summary>The check box and buttons of the last box answered through Press.</summary>
    Private strSeen As String

    ''' <summary>A host with these settings, licensed unless said otherwise, its backup folder holding only the older copies given.</summary>
    Private Function StartHost(ByVal Settings As String, Optional ByVal Licensed As Boolean = True, Optional ByVal Olds As String() = Nothing) As ExcelHost.Host
        ' The host is started before the folder is emptied, since loading is what creates Folder;
        ' licensing follows so a save is not stopped by the licence dialog.
        Dim Host = NewHost(Settings:=Settings)
        If Licensed Then SetLicensed()
        For Each strFile As String In IO.Directory.GetFiles(Folder) : IO.File.Delete(strFile) : Next
        ' Olds defaults to Nothing, which If turns into an empty list. Planted copies hold the
        ' text "old", so they never match a saved workbook's bytes.
        For Each strOld As String In If(Olds, {}) : IO.File.WriteAllText(Folder & "/" & strOld, "old") : Next
        Return Host
    End Function

    ''' <summary>Writes the workbook file Home/docs/NAME and saves it as the user does; returns its path.</summary>
    Private Function Save(ByVal Host As ExcelHost.Host, ByVal strName As String) As String
        ' Each save rewrites the workbook with "Bytes of " and its name, so a copy's bytes can be
        ' compared with its source, as the first test does.
        Dim strFile As String = Home & "/docs/" & strName
        IO.Directory.CreateDirectory(Home & "/docs")
        IO.File.WriteAllText(strFile, "Bytes of " & strName)
        ' "save:" with the path plays the user's save of that file; the tests look at the backup
        ' folder right after this returns.
        Host.Act("save:" & strFile)
        Return strFile
    End Function

    ''' <summary>The file names in the backup folder, sorted.</summary>
    Private Function Backups() As String()
        ' Sorted, so the array comparisons in the tests do not depend on the order in which the
        ' file system lists names.
        Return IO.Directory.GetFiles(Folder).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f).ToArray
    End Function

    ''' <summary>An answer to the confirmation box: notes what it shows, ticks its check box if asked, presses the button.</summary>
    Private Function Press(ByVal strCaption As String, Optional ByVal blnTick As Boolean = False) As Action(Of Form)
        Return Sub(Box)
                   ' CheckBox is a ButtonBase too, so the check box's caption is listed with the
                   ' buttons, as in "Nicht mehr fragen|Ja|Nein|Deaktivieren" in the confirmation
                   ' test.
                   strSeen = Join(AllControls(Box).OfType(Of ButtonBase).Where(Function(c) c.Visible).Select(Function(c) c.Text).ToArray, "|")
                   ' Single throws unless the box has exactly one check box; it is set either way,
                   ' so a False blnTick unticks it.
                   AllControls(Box).OfType(Of CheckBox).Single.Checked = blnTick
                   ' Single by caption makes the answer fail at once when no button carries that
                   ' text.
                   AllControls(Box).OfType(Of Button).Single(Function(b) b.Text = strCaption).PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub SavingAWorkbookLeavesACopyOfItsBytesWithTheDateInFront()
        ' Empty settings give the default naming, the time stamp in front of the name, the same as
        ' FilenameAdditions=2 in the deletion test.
        Dim Host = StartHost("")
        Dim strFile As String = ""
        Assert.Empty(WithDialogs(Sub() strFile = Save(Host, "Budget.xlsx")))
        Dim strCopy As String = Assert.Single(IO.Directory.GetFiles(Folder))
        ' The stamp is yyyy-MM-dd, two spaces, HH-mm-ss with hyphens, then " - " and the
        ' workbook's own name.
        Assert.Matches("/\d{4}-\d\d-\d\d  \d\d-\d\d-\d\d - Budget\.xlsx$", strCopy)
        Assert.Equal(IO.File.ReadAllBytes(strFile), IO.File.ReadAllBytes(strCopy))
        ' The add-in must leave Excel's events switched on again after copying.
        Assert.True(Host.App.EnableEvents)
        Host.Shutdown()
    End Sub

    <Fact>
    Public Sub FilenameAdditionsNameTheCopy()
        ' Mode 3 puts the stamp after the name, before the extension.
        Dim Host = StartHost("FilenameAdditions=3")
        Save(Host, "Budget.xlsx")
        Assert.Matches("^Budget - \d{4}-\d\d-\d\d  \d\d-\d\d-\d\d\.xlsx$", Assert.Single(Backups()))
        Host.Shutdown()
        Host = StartHost("FilenameAdditions=4")
        Save(Host, "Budget.xlsx")
        ' Mode 4 numbers copies with five digits: two saves of one workbook give 00001 and then
        ' 00002.
        Save(Host, "Budget.xlsx")
        Assert.Equal({"Budget -00001.xlsx", "Budget -00002.xlsx"}, Backups())
        Host.Shutdown()
        Host = StartHost("FilenameAdditions=1")
        ' Mode 1 keeps the workbook's own name.
        Save(Host, "Budget.xlsx")
        Assert.Equal({"Budget.xlsx"}, Backups())
        Host.Shutdown()
    End Sub

    <Fact>
    Public Sub DelPrevBackupsDeletesOnlyTheOlderCopiesOfThatWorkbookOnceItsCopyIsMade()
        ' Modes 2 to 4 pick index 0 to 2 of the pattern list, each pattern in that mode's naming,
        ' with # standing for the workbook name.
        For intMode As Integer = 2 To 4
            Dim strOld As String = {"2020-01-01  00-00-00 - #.xlsx", "# - 2020-01-01  00-00-00.xlsx", "# -00007.xlsx"}(intMode - 2)
            ' An older copy of Budget and one of Other are planted; Other's must survive the saves
            ' of Budget.
            Dim Host = StartHost("DelPrevBackups=1;FilenameAdditions=" & intMode, Olds:={strOld.Replace("#", "Budget"), strOld.Replace("#", "Other")})
            Save(Host, "Budget.xlsx")
            Save(Host, "Budget.xlsx")
            Host.Shutdown()
            ' After two saves exactly two files remain: Other's planted copy and a single copy of
            ' Budget, not the planted one.
            Assert.Equal(2, Backups().Length)
            Assert.Contains(strOld.Replace("#", "Other"), Backups())
            Assert.DoesNotContain(strOld.Replace("#", "Budget"), Backups())
        Next
        ' With confirmation on, answering Nein makes no copy, so the older Budget copy must stay:
        ' deletion follows only a copy that was made.
        Dim Host2 = StartHost("DelPrevBackups=1;DoConfirm=1", Olds:={"2020-01-01  00-00-00 - Budget.xlsx"})
        WithDialogs(Sub() Save(Host2, "Budget.xlsx"), Press("Nein"))
        Host2.Shutdown()
        Assert.Equal({"2020-01-01  00-00-00 - Budget.xlsx"}, Backups())
    End Sub

    <Fact>
    Public Sub ExclNormalDotLeavesPersonalOut()
        ' Mode 1 keeps plain names, so the expected list is just the workbook that is not
        ' PERSONAL.XLSB.
        Dim Host = StartHost("ExclNormalDot=1;FilenameAdditions=1")
        Save(Host, "PERSONAL.XLSB")
        Save(Host, "Budget.xlsx")
        Assert.Equal({"Budget.xlsx"}, Backups())
        Host.Shutdown()
    End Sub

    <Fact>
    Public Sub NoCopyWhenInactiveNotUserControlledCancelledInTheBackstageOrUnlicensed()
        Dim Host = StartHost("IsActive=0")
        Save(Host, "Budget.xlsx")
        Host.Shutdown()
        Assert.Empty(Backups())
        Host = StartHost("")
        ' A host not under the user's control, as automation starts it, gets no copy.
        Host.App.UserControl = False
        Save(Host, "Budget.xlsx")
        Host.App.UserControl = True
        ' The save after a Save As and the backstage being shown must also make no copy.
        Host.Act("saveas:")
        Host.Act("backstage:show")
        Save(Host, "Budget.xlsx")
        Host.Shutdown()
        Assert.Empty(Backups())
        ' The licence dialog that shows is closed.
        Host = StartHost("", Licensed:=False)
        WithDialogs(Sub() Save(Host, "Budget.xlsx"))
        Assert.Empty(Backups())
        ' Events are switched back on even when the licence check stops the copy.
        Assert.True(Host.App.EnableEvents)
        Host.Shutdown()
    End Sub

    <Fact>
    Public Sub ConfirmationAnswersDecideTheCopy()
        ' Mode 1 lets the one copy made by Ja be matched by its plain name.
        Dim Host = StartHost("DoConfirm=1;FilenameAdditions=1")
        Assert.Equal({"SmartTools Excel AutoBackup"}, WithDialogs(Sub() Save(Host, "Budget.xlsx"), Press("Nein")))
        Assert.Equal("Nicht mehr fragen|Ja|Nein|Deaktivieren", strSeen)
        Assert.Empty(Backups())
        ' Deaktivieren also makes no copy and switches the add-in off, which the ribbon's on/off
        ' click then undoes.
        Assert.Single(WithDialogs(Sub() Save(Host, "Budget.xlsx"), Press("Deaktivieren")))
        Assert.Empty(Backups())
        Assert.False(WeldeRex.IsActive)
        Host.Act("click:rbtnOnOff")
        ' Ja with "Nicht mehr fragen" ticked makes the copy and stores DoConfirm as "0", so the
        ' last save shows no box.
        Assert.Single(WithDialogs(Sub() Save(Host, "Budget.xlsx"), Press("Ja", True)))
        Assert.Equal({"Budget.xlsx"}, Backups())
        Assert.Equal("0", GetSetting("SmartTools", "XlAutoBackup", "DoConfirm"))
        Assert.Empty(WithDialogs(Sub() Save(Host, "Budget.xlsx")))
        Assert.True(Host.App.EnableEvents)
        Host.Shutdown()
    End Sub

    <Fact>
    Public Sub AFailedCopyLogsAndShowsTheError()
        IO.File.WriteAllText(Home & "/NoFolder", "")
        ' BackupFolder lies beneath a plain file, so that folder cannot be created and the copy
        ' fails.
        Dim Host = NewHost(Settings:="BackupFolder=" & Home & "/NoFolder/Backup")
        SetLicensed()
        ' The failure surfaces as one box under the add-in's title, with events still restored
        ' afterwards.
        Assert.Equal({"SmartTools Excel AutoBackup"}, WithDialogs(Sub() Save(Host, "Budget.xlsx")))
        Assert.Contains("! Error creating backup", IO.File.ReadAllText(IO.Path.Combine(WeldeRex.AppDataPath(), "XlAutoBackup.log")))
        Assert.True(Host.App.EnableEvents)
        Host.Shutdown()
    End Sub
End Class
