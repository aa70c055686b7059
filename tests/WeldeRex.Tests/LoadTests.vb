Imports AddinExpress.MSO

Public Class LoadTests

    <Fact>
    Public Sub LoadCreatesTheBackupFolderListsTheAddinAndStartsItsHelpers()
        Dim Host = NewHost()
        Dim Folder As String = IO.Path.Combine(Home, "SmartTools", "Excel AutoBackup")
        Assert.True(IO.Directory.Exists(Folder))
        ' The setting stores the folder with backslashes and a trailing backslash.
        Assert.Equal(Home & "\SmartTools\Excel AutoBackup\", GetSetting("SmartTools", "XlAutoBackup", "BackupFolder"))
        ' The key's 16.0 is the host application's Version.
        Assert.Equal(4, My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\16.0\Excel\Resiliency\DoNotDisableAddinList", "WeldeRex.AddinModule", 0))
        Assert.NotNull(WeldeRex.gobjLICCheck)
        ' Loading starts the licence checker and its timer; Shutdown must clear it again.
        Assert.True(WeldeRex.gobjLICCheck.tmrCheck.Enabled)
        Assert.False(Host.Addin.CommandBarClick("Optionen..."))
        Host.Shutdown()
        Assert.Null(WeldeRex.gobjLICCheck)
        ' The update client logs to AutoUpdate.log in its download folder, here AutoUpdate under
        ' AppDataPath, so start and stop both appear after Shutdown.
        Dim UpdateLog As String = IO.File.ReadAllText(IO.Path.Combine(WeldeRex.AppDataPath(), "AutoUpdate", "AutoUpdate.log"))
        Assert.Contains("StartAutomatic", UpdateLog)
        Assert.Contains("StopAutomatic", UpdateLog)
    End Sub

    <Fact>
    Public Sub RegisterListsTheAddinForExcelAndUnregisterRemovesIt()
        Const Key As String = "HKEY_CURRENT_USER\Software\Microsoft\Office\Excel\Addins\WeldeRex.AddinModule"
        ' Registering writes LoadBehavior 3 under Excel's add-in key; after unregistering,
        ' GetValue finds no value and returns the Nothing default.
        WeldeRex.AddinModule.AddinRegister(GetType(WeldeRex.AddinModule))
        Assert.Equal(3, My.Computer.Registry.GetValue(Key, "LoadBehavior", 0))
        WeldeRex.AddinModule.AddinUnregister(GetType(WeldeRex.AddinModule))
        Assert.Null(My.Computer.Registry.GetValue(Key, "LoadBehavior", Nothing))
    End Sub

    <Fact>
    Public Sub Excel12ShowsTheOldMenu()
        ' Version 12 gets the command-bar menu, whose items include "Backup-Ordner öffnen".
        Dim Host = NewHost(12)
        Assert.Contains("Backup-Ordner öffnen", Host.Addin.GetCommandBars())
        Host.Shutdown()
    End Sub

    <Fact>
    Public Sub RibbonSharesTabAndGroupUnderTheOBVATOPrefix()
        Dim Host = NewHost()
        Dim Xml As String = Host.Addin.GetCustomUI()
        ' Tab and group are named through the OBVATO prefix bound to "SmartToolsAddIns", hence
        ' idQ, and the XML holds no "shared" at all.
        Assert.Contains("xmlns:OBVATO=""SmartToolsAddIns""", Xml)
        Assert.Contains("<tab idQ=""OBVATO:SmartTools""", Xml)
        Assert.Contains("<group idQ=""OBVATO:adxRibbonGroupAutoBackup""", Xml)
        Assert.DoesNotContain("shared", Xml)
        Host.Shutdown()
    End Sub

    <Fact>
    Public Sub OnOffSwitchesStateCaptionAndImage()
        Dim Host = NewHost()
        Dim OnOff As ADXRibbonButton = RibbonButton(Host, "rbtnOnOff")
        Dim OnImage As System.Drawing.Image = OnOff.Glyph
        ' Large buttons split status and action over two lines with vbCrLf.
        Assert.Equal("Status: Aktiv" & vbCrLf & "Ausschalten", OnOff.Caption)
        Host.Act("click:rbtnOnOff")
        Assert.False(WeldeRex.IsActive)
        Assert.Equal("Status: Inaktiv" & vbCrLf & "Einschalten", OnOff.Caption)
        ' The click swaps in a different glyph object as well as the caption.
        Assert.NotSame(OnImage, OnOff.Glyph)
        Host.Shutdown()
        ' SmallIcons=1 joins status and action with a comma on one line and makes the button
        ' Regular size.
        Host = NewHost(Settings:="SmallIcons=1")
        Assert.Equal("Status: Aktiv, Ausschalten", RibbonButton(Host, "rbtnOnOff").Caption)
        Assert.Equal(ADXRibbonXControlSize.Regular, RibbonButton(Host, "rbtnOnOff").Size)
        Host.Shutdown()
    End Sub

End Class
