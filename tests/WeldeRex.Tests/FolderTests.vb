''' <summary>
''' Checks that the ribbon's open-folder button hands the backup folder to explorer.exe only once
''' licensed: unlicensed, the click shows one dialog, and licensed, it shows none and a shell script
''' found first on PATH records the argument it got, which must equal gstrBackupFolder.
''' </summary>
Public Class FolderTests

    <Fact>
    Public Sub OpenFolderRunsExplorerWithTheBackupFolderOnlyWhenLicensed()
        ' An explorer.exe ahead of the stand-in on PATH notes the folder it is given.
        Dim Bin As String = IO.Path.Combine(Home, "bin")
        Dim Opened As String = IO.Path.Combine(Bin, "opened")
        IO.Directory.CreateDirectory(Bin)
        ' printf '%s' writes the argument with no trailing newline, so the recorded text can be
        ' compared exactly.
        IO.File.WriteAllText(IO.Path.Combine(Bin, "explorer.exe"), "#!/bin/sh" & vbLf & "printf '%s' ""$1"" > " & Opened & vbLf)
        Process.Start("chmod", "+x " & Bin & "/explorer.exe").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", Bin & ":" & Environment.GetEnvironmentVariable("PATH"))
        Dim Host = NewHost()

        Assert.Single(WithDialogs(Sub() Host.Act("click:rbtnOpenFolder")))
        SetLicensed()
        Assert.Empty(WithDialogs(Sub() Host.Act("click:rbtnOpenFolder")))
        ' Explorer is started without being waited for, so the test polls for the recorded file
        ' for up to ten seconds.
        Dim Until As Date = Now.AddSeconds(10)
        Do Until IO.File.Exists(Opened) Or Now > Until
            Threading.Thread.Sleep(50)
        Loop
        ' The shell creates the file at the redirection before printf writes into it, so a short
        ' wait follows its appearance.
        Threading.Thread.Sleep(100)
        Assert.Equal(WeldeRex.gstrBackupFolder, IO.File.ReadAllText(Opened))
        Host.Shutdown()
    End Sub

End Class
