''' <summary>
''' The Info and Help boxes of the options menu.
''' </summary>
Public Module modInfo

    ''' <summary>Shows version, licence state and backup folder; the two lines are added when not empty.</summary>
    Public Sub ShowInfo(ByVal strLine1 As String, ByVal strLine2 As String)
        ' The version is that of the assembly holding modInfo, shown with all four parts, for
        ' example 1.2.0.0.
        Dim strInfo As String = txtTitel & vbCrLf & "Version " & GetType(modInfo).Assembly.GetName().Version.ToString & vbCrLf & vbCrLf
        ' A missing serial number alone is enough to show "no licence", even when intLicType is
        ' not -1.
        If LICInfos.intLicType = -1 Or LICInfos.strSerNum = "" Then
            strInfo &= IIf(CurrLang = 0, "Keine Lizenz verfügbar", "No licence available") & vbCrLf
        Else
            strInfo &= IIf(CurrLang = 0, "Seriennummer: ", "Serial number: ") & LICInfos.strSerNum & vbCrLf
            ' The maintenance line is left out while its end date is empty.
            If LICInfos.strMaintenanceEnd <> "" Then strInfo &= IIf(CurrLang = 0, "Wartung bis: ", "Maintenance until: ") & LICInfos.strMaintenanceEnd & vbCrLf
        End If
        strInfo &= IIf(CurrLang = 0, "Backup-Ordner: ", "Backup folder: ") & gstrBackupFolder
        ' strLine1 follows a blank line and strLine2 a single line break. If strLine1 is empty,
        ' strLine2 follows the folder line directly, separated by one line break.
        If strLine1 <> "" Then strInfo &= vbCrLf & vbCrLf & strLine1
        If strLine2 <> "" Then strInfo &= vbCrLf & strLine2
        MsgBox(strInfo, MsgBoxStyle.Information, txtTitel)
    End Sub

    ''' <summary>What the add-in does on save and what each command and option does.</summary>
    Public Sub ShowHelp()
        ' CurrLang 0 selects the German text and any other value the English one; both name the
        ' same commands and options.
        MsgBox(IIf(CurrLang = 0,
            "Bei jedem Speichern einer Arbeitsmappe legt AutoBackup eine Kopie der gespeicherten Datei im Backup-Ordner an." & vbCrLf & vbCrLf &
            "Backup-Ordner öffnen: zeigt den Backup-Ordner im Explorer." & vbCrLf &
            "Status / Ein- und Ausschalten: schaltet die Backups ein oder aus." & vbCrLf &
            "Optionen: Backup-Ordner, Datum vor oder nach dem Dateinamen oder laufende Nummer, ältere Backups der Mappe löschen, " &
            "PERSONAL.XLSB auslassen, vor jedem Backup fragen, Ton abspielen, kleine Symbole und Sprache." & vbCrLf &
            "Info: Version, Lizenz und Backup-Ordner.",
            "Each time a workbook is saved, AutoBackup puts a copy of the saved file into the backup folder." & vbCrLf & vbCrLf &
            "Open backup folder: shows the backup folder in Explorer." & vbCrLf &
            "Status / Switch on and off: turns the backups on or off." & vbCrLf &
            "Options: backup folder, date in front of or after the file name or a running number, delete the workbook's older backups, " &
            "leave PERSONAL.XLSB out, ask before each backup, play a sound, small icons and language." & vbCrLf &
            "Info: version, licence and backup folder."), MsgBoxStyle.Information, txtTitel)
    End Sub

End Module
