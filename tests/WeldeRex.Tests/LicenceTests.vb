''' <summary>Job 7: the licence check, the licence dialog and the checker's messages.</summary>
Public Class LicenceTests

    <Fact>
    Public Sub WithoutLicenceSaveShowsTheLicenceDialogAndMakesNoCopy()
        Dim Host = NewHost()
        Dim Book As String = IO.Path.Combine(Home, "Unlicensed.xlsx")
        Dim strTexts As String = ""
        ' Collects every control's text, joined by "|", then closes the licence dialog so the save
        ' can go on.
        Dim Read As Action(Of Form) = Sub(F)
                                          strTexts = String.Join("|", AllControls(F).Select(Function(c) c.Text))
                                          F.Close()
                                      End Sub
        IO.File.WriteAllText(Book, "data")
        ' Without SetLicensed, the save shows only the licence dialog, titled with " - Lizenzen".
        Assert.Equal({"SmartTools Excel AutoBackup - Lizenzen"}, WithDialogs(Sub() Host.Act("save:" & Book), Read))
        Assert.Contains("Keine Lizenz verfügbar", strTexts)
        ' No copy of the workbook may appear in the default backup folder.
        Assert.Empty(IO.Directory.GetFiles(IO.Path.Combine(Home, "SmartTools", "Excel AutoBackup"), "*Unlicensed*"))
        ' The checker is kept before Shutdown, which clears gobjLICCheck, so its timer can still
        ' be checked as stopped.
        Dim Checker = WeldeRex.gobjLICCheck
        Host.Shutdown()
        Assert.False(Checker.tmrCheck.Enabled)
    End Sub

    <Fact>
    Public Sub CheckLicensesLetsOnlyALicensedStateWithEnoughLicencesPass()
        ' Check joins CheckLicenses's result with the number of dialogs it showed, as
        ' "result/count".
        Dim Check As Func(Of String) = Function()
                                           Dim blnRefused As Boolean
                                           Dim Titles = WithDialogs(Sub() blnRefused = WeldeRex.CheckLicenses())
                                           Return blnRefused & "/" & Titles.Count
                                       End Function
        Dim Host = NewHost()
        SetLicensed()
        ' Licensed with enough licences: False and no dialog.
        Assert.Equal("False/0", Check())
        ' TooFewLICs alone turns the result True with one dialog.
        WeldeRex.gobjLICCheck.TooFewLICs = True
        Assert.Equal("True/1", Check())
        Host.Shutdown()
        ' Still licensed, but no checker runs.
        Assert.Equal("True/1", Check())
    End Sub

    <Fact>
    Public Sub UpdateDialogShowsLicenceUsersAndLightsInEnglish()
        ' CurrLang=1 gives the English texts checked below.
        Dim Host = NewHost(Settings:="CurrLang=1")
        SetLicensed()
        WeldeRex.gobjLICCheck.LICCheckerStopped = True ' lights blue and yellow
        WeldeRex.gobjLICCheck.Messages.Add(New WeldeRex.clsLICMessages With {.strUserName = "ANNA", .strCompName = "pc7"})
        Dim Dialog As New WeldeRex.frmLICCheck
        ' UpdateDialog is called directly, without the form ever being shown.
        Dialog.UpdateDialog()
        Dim Items = AllControls(Dialog).OfType(Of ListView).Single.Items.Cast(Of ListViewItem)
        ' The first row is this user, upper-case user name and lower-case machine name, followed
        ' by each added message, here ANNA on pc7.
        Assert.Equal({UCase(Environment.UserName) & "|" & LCase(Environment.MachineName), "ANNA|pc7"}, Items.Select(Function(i) i.SubItems(0).Text & "|" & i.SubItems(1).Text))
        Assert.StartsWith("Serial number: TEST-SERIAL, licences: 5, used: ", AllControls(Dialog).OfType(Of Label).Single.Text)
        Dim LED = Function(strName As String) AllControls(Dialog).Single(Function(c) c.Name = strName).BackColor.Name
        ' With the checker stopped, the blue light is RoyalBlue and the red one stays Silver.
        Assert.Equal({"RoyalBlue", "Silver"}, {LED("LEDBlue"), LED("LEDRed")})
        Host.Shutdown()
    End Sub

    <Fact>
    Public Sub ParseMessageSplitsLogonAndMsgIntoFields()
        Dim Since As New Date(2024, 3, 1, 8, 30, 0)
        Dim Parse = Function(strFields As String)
                        Dim objMSG As New WeldeRex.clsLICMessages
                        ' Fields are separated by NUL: each ~ becomes Chr(0) before the text is
                        ' encoded with the default encoding.
                        objMSG.ParseMessage(Text.Encoding.Default.GetBytes(Replace(strFields, "~", Chr(0))))
                        Return objMSG
                    End Function
        ' After "|", a logon carries its logon time in General Date format, read back into
        ' dtLoggedOn.
        Dim Logon = Parse("20240301083000~anna~PC7~SER-1~logon|" & Format(Since, "General Date"))
        ' The user name is upper-cased and the computer name lower-cased: anna becomes ANNA and
        ' PC7 becomes pc7.
        Assert.Equal({"20240301083000", "ANNA", "pc7", "SER-1", "logon"}, {Logon.strMsgID, Logon.strUserName, Logon.strCompName, Logon.strSlotID, Logon.strAction})
        Assert.Equal(Since, Logon.dtLoggedOn)
        Dim Msg = Parse("20240301083001~~PC7~SER-1~msg|Hallo")
        ' An empty user field gives "???", and for msg the text after "|" becomes strMessage.
        Assert.Equal({"???", "msg", "Hallo"}, {Msg.strUserName, Msg.strAction, Msg.strMessage})
    End Sub

End Class
