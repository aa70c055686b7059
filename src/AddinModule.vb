' Hooks the add-in into Excel, keeps the backup options in module-level flags, and copies a
' workbook into a backup folder each time the user saves it. At startup the constructor and
' AddinStartupComplete read the language and options from the per-user settings store and set the
' ribbon state. They also start a background license check, and its completion handler starts the
' automatic update client. WorkbookBeforeSave may cancel Excel's own save and save the workbook
' itself, so the file on disk is current before it is copied. It then builds the backup name from
' the DoDate, DateInFront and DoRunNum flags and can delete earlier copies of the same workbook.
' IsMySaveAs and InBackStage are read by that handler to skip saves it started itself and some
' saves made from the backstage Save tab.
Imports System
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports AddinExpress.MSO
Imports System.Globalization
Imports System.Threading

Imports System.Reflection
Imports System.Runtime.InteropServices
Imports SmartTools.AutoUpdate
''' <summary>
''' Principal Add-in module. All the components and event handlers must be accessible from this class. 
''' This class is also the entry point of the Add-in. It is the first instantiated object, in a way
''' the Application object of the Add-in. 
''' </summary>
<Guid("0F8A486C-7BF2-4163-BC90-7F8DA946D63E"), ProgId("WeldeRex.AddinModule")> _
Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule
    ''' <summary>
    ''' True while the Save backstage tab is shown, for the check in WorkbookBeforeSave.
    ''' </summary>
    Dim InBackStage As Boolean = False
    ''' <summary>
    ''' Set only around saves this class starts itself, so a WorkbookBeforeSave raised while it is
    ''' True returns at its second guard and makes no backup of that save.
    ''' </summary>
    Dim IsMySaveAs As Boolean = False
    ' Required by the Add-in Express Add-in Module.
    Private components As IContainer

    ''' <summary>
    ''' Required method for Add-in Express Add-in Module
    ''' </summary>
    ''' <returns>Add-in Express container</returns>
    Public Overrides Function GetContainer() As IContainer
        ' Created lazily on the first call; later calls return the same container.
        If components Is Nothing Then
            components = New System.ComponentModel.Container()
        End If

        Return components
    End Function


    ''' <summary>
    ''' Required method for Add-in Express Add-in Module.
    ''' Do not make any call to InstallControls in this method as this will cause
    ''' the add-in to be re-created, and the method to be called again.
    ''' </summary>
    ''' <param name="t">Instance of the Add-in module</param>
    <System.Runtime.InteropServices.ComRegisterFunction> _
    Public Shared Sub AddinRegister(ByVal t As Type)
        ADXRegister(t)
    End Sub

    ''' <summary>
    ''' Required method for Add-in Express Add-in Module
    ''' </summary>
    ''' <param name="t">Instance of the Add-in module</param>
    <System.Runtime.InteropServices.ComUnregisterFunction> _
    Public Shared Sub AddinUnregister(ByVal t As Type)
        ADXUnregister(t)
    End Sub

    ''' <summary>
    ''' Required method for Add-in Express Add-in Module.
    ''' Note that each control and menu item is set to delete itself
    ''' when uninstalled.  For this reason, there's no need 
    ''' to override this method.
    ''' </summary>
    Public Overrides Sub UninstallControls()
        MyBase.UninstallControls()
    End Sub

    Public Sub New()
        MyBase.New()

        System.Windows.Forms.Application.EnableVisualStyles()
        ' CurrLang 0 selects the German strings used throughout this class, and any other value
        ' selects English. The culture is set before InitializeComponent so the resources it loads
        ' follow LangCode.
        CurrLang = CInt(GetSetting("SmartTools", "XlAutoBackup", "CurrLang", "0"))
        LangCode = GetSetting("SmartTools", "XlAutoBackup", "LangCode", "de-DE")
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(LangCode)
        My.Application.ChangeUICulture(LangCode)
        My.Application.ChangeCulture(LangCode)

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The Excel application
    ''' </summary>
    ''' <value>Excel application object</value>
    ''' <returns>Excel application object</returns>
    ''' <remarks>Application object from the Host application. 
    ''' Useful to avoid casting every time.</remarks>
    Public ReadOnly Property ExcelApp() As Excel._Application
        Get
            Return CType(Me.HostApplication, Excel._Application)
        End Get
    End Property

    Private Sub bgwInitLICChecker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwInitLICChecker.DoWork
        InitLICChecker()
    End Sub
    Private Sub bgwInitLICChecker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwInitLICChecker.RunWorkerCompleted
        ' Assigning Nothing to a DateTime gives DateTime.MinValue. The comparison with Nothing
        ' below therefore tests whether a creation time was parsed, and a failed parse leaves the
        ' value at MinValue without raising an error.
        Dim CreationTime As DateTime = Nothing
        Dim MaintenanceEnd As DateTime = Nothing
        If Not String.IsNullOrEmpty(LICInfos.strCreationTime) Then
            Try
                CreationTime = DateTime.Parse(LICInfos.strCreationTime)
            Catch ex As Exception
            End Try
        End If
        ' The maintenance end is derived in order of preference: GratisVers gives no end at all;
        ' otherwise a stored end date is used; failing that, the end is one year after the
        ' creation time; failing that, MinValue.
        If GratisVers Then
            MaintenanceEnd = DateTime.MaxValue
        Else
            If Not String.IsNullOrEmpty(LICInfos.strMaintenanceEnd) Then
                Try
                    MaintenanceEnd = DateTime.Parse(LICInfos.strMaintenanceEnd)
                Catch ex As Exception
                End Try
            Else
                If CreationTime <> Nothing Then
                    MaintenanceEnd = CreationTime.AddYears(1)
                Else
                    MaintenanceEnd = Nothing
                End If
            End If
        End If

        ' The update client is built here, after the license data has been read, because it needs
        ' MaintenanceEnd. AddinBeginShutdown stops it only if this handler has run.
        gobjAutoUpdate = New AutoUpdate.Controller.ServerClient(AutoUpdate.Controller.ServerClient.OfficeApplicationNames.Excel, "SmartTools AutoBackup", System.Reflection.Assembly.GetExecutingAssembly.Location, "xl-autobackup", Assembly.GetExecutingAssembly().GetName().Version, "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\SmartTools\XlAutoBackup", MaintenanceEnd, IO.Path.Combine(AppDataPath(), "AutoUpdate"), False, SmartTools.Logging.Logger.LoggingLevel.Info)
        gobjAutoUpdate.StartAutomatic()
    End Sub
    Private Sub AddinModule_AddinInitialize(sender As Object, e As System.EventArgs) Handles MyBase.AddinInitialize
        ' Errors are ignored so a failed host lookup does not stop initialization.
        ' AddinStartupComplete retries GetProgID if gstrProgID is still empty.
        On Error Resume Next

        gobjApplication = ExcelApp
        gobjExcel = ExcelApp
        gstrProgID = GetProgID()
        ' The suffix is "/32" for a 32-bit host and "/64" for anything else.
        gstrOffBitness = IIf(Me.HostBitness = ADXHostBitness.bit32, "/32", "/64")

        GetTitleText()
    End Sub
    Private Sub AddinModule_AddinStartupComplete(sender As Object, e As System.EventArgs) Handles MyBase.AddinStartupComplete
        On Error Resume Next
        Dim strSetting As String
        Dim strFilePath As String

        strSetting = GetSetting("SmartTools", "XlAutoBackup", "CurrLang", "0")
        CurrLang = Val(strSetting)

        Dim MajorVersion As Integer = HostMajorVersion
        ' The key is built from the host version. For HostMajorVersion 16 it reads
        ' "...\Office\16.0\<application name>\Resiliency\DoNotDisableAddinList", and the ProgID is
        ' written there as a DWORD value of 4.
        Dim DoNotDisableAddinListKey As String = "HKEY_CURRENT_USER\Software\Microsoft\Office\" & MajorVersion.ToString & ".0\" & GetApplicationName() & "\Resiliency\DoNotDisableAddinList"
        If String.IsNullOrEmpty(gstrProgID) Then
            gstrProgID = GetProgID()
        End If
        My.Computer.Registry.SetValue(DoNotDisableAddinListKey, gstrProgID, 4, Microsoft.Win32.RegistryValueKind.DWord)

        strFilePath = GetSetting("SmartTools", "XlAutoBackup", "BackupFolder")
        ' When no folder is stored, a default under My Documents is built and written back, so
        ' later starts read the same path.
        If strFilePath = "" Then
            strFilePath = AddSlash(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)) & _
                "SmartTools\" & GetApplicationName() & " AutoBackup"
            SaveSetting("SmartTools", "XlAutoBackup", "BackupFolder", AddSlash(strFilePath))
        End If

        ' CreatePathDirs receives the path without a trailing slash, while gstrBackupFolder keeps
        ' one so names can be appended directly.
        CreatePathDirs(SubSlash(strFilePath))
        gstrBackupFolder = AddSlash(strFilePath)

        strSetting = GetSetting("SmartTools", "XlAutoBackup", "IsActive", "1")
        IsActive = strSetting = "1"

        strSetting = GetSetting("SmartTools", "XlAutoBackup", "DoSound", "1")
        DoSound = strSetting = "1"

        strSetting = GetSetting("SmartTools", "XlAutoBackup", "DoConfirm", "0")
        DoConfirm = strSetting = "1"

        strSetting = GetSetting("SmartTools", "XlAutoBackup", "ExclNormalDot", "0")
        ExclNormalDot = strSetting = "1"

        strSetting = GetSetting("SmartTools", "XlAutoBackup", "DelPrevBackups", "0")
        DelPrevBackups = strSetting = "1"

        ' FilenameAdditions maps as follows: "2" puts the date before the name, "3" puts it after,
        ' and "4" adds a running number. Any other value leaves the name unchanged, because all
        ' three flags are then False.
        strSetting = GetSetting("SmartTools", "XlAutoBackup", "FilenameAdditions", "2")
        DoDate = strSetting = "2" Or strSetting = "3"
        DateInFront = strSetting = "2"
        DoRunNum = strSetting = "4"

        ' This runs after IsActive has been read, so the toggle glyph and caption show the stored
        ' state.
        UpdateRibbonUI()
        If GetApplicationVersion() > 12 Then
            adxPopupOBVATO.Visible = False
        End If

        ' This returns at once, and bgwInitLICChecker_RunWorkerCompleted runs when the check
        ' finishes.
        Me.bgwInitLICChecker.RunWorkerAsync()

        GetTitleText()
    End Sub
    Private Sub AddinModule_AddinBeginShutdown(sender As Object, e As System.EventArgs) Handles MyBase.AddinBeginShutdown
        On Error Resume Next
        ' The client is Nothing if the background license check had not completed before shutdown.
        If gobjAutoUpdate IsNot Nothing Then
            gobjAutoUpdate.StopAutomatic()
        End If
        ResetLICChecker()
        MyRibbon = Nothing
        gobjExcel = Nothing
        gobjApplication = Nothing
        gobjAssy = Nothing
    End Sub

    Private Sub AddinModule_OnRibbonBeforeLoad(sender As Object, e As ADXRibbonBeforeLoadEventArgs) Handles Me.OnRibbonBeforeLoad
        On Error Resume Next
        ' The prefix is replaced in both positions, before and after the colon, before the host
        ' receives the ribbon XML.
        e.Xml = Replace(e.Xml, "shared:", "OBVATO:")
        e.Xml = Replace(e.Xml, ":shared", ":OBVATO")
    End Sub

    Private Sub AddinModule_OnRibbonLoaded(sender As Object, ribbon As AddinExpress.MSO.IRibbonUI) Handles Me.OnRibbonLoaded
        ' Kept so the options handler can invalidate the ribbon after a language change.
        MyRibbon = ribbon
    End Sub
    Public Sub UpdateRibbonUI()
        On Error Resume Next
        Dim strSetting As String

        strSetting = GetSetting("SmartTools", "XlAutoBackup", "SmallIcons", "0")
        ' A SmallIcons value of "1" makes the three buttons Regular size; any other value makes
        ' them Large. Only "0" gives the two-line caption; other values give the one-line form
        ' separated by a comma.
        rbtnOpenFolder.Size = IIf(strSetting = "1", ADXRibbonXControlSize.Regular, ADXRibbonXControlSize.Large)
        rbtnOnOff.Size = IIf(strSetting = "1", ADXRibbonXControlSize.Regular, ADXRibbonXControlSize.Large)
        sbtnOptions.Size = IIf(strSetting = "1", ADXRibbonXControlSize.Regular, ADXRibbonXControlSize.Large)
        rbtnOnOff.Glyph = IIf(IsActive, My.Resources.Toggle_ON, My.Resources.Toggle_OFF)
        If strSetting = "0" Then
            rbtnOnOff.Caption = IIf(CurrLang = 0, _
                IIf(IsActive, "Status: Aktiv", "Status: Inaktiv") & vbNewLine & _
                IIf(IsActive, "Ausschalten", "Einschalten"), _
                IIf(IsActive, "Status: Activ", "Status: Inactive") & vbNewLine & _
                IIf(IsActive, "Switch OFF", "Switch ON"))
        Else
            rbtnOnOff.Caption = IIf(CurrLang = 0, _
                IIf(IsActive, "Status: Aktiv, ", "Status: Inaktiv, ") & _
                IIf(IsActive, "Ausschalten", "Einschalten"), _
                IIf(IsActive, "Status: Activ, ", "Status: Inactive, ") & _
                IIf(IsActive, "switch off", "switch on"))
        End If
    End Sub

    Private Sub rbtnOpenFolder_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles rbtnOpenFolder.OnClick
        Call mbtnOpenFolder_Click(mbtnOpenFolder)
    End Sub
    Private Sub rbtnOnOff_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles rbtnOnOff.OnClick
        ' Only the in-memory flag changes here; the IsActive setting is not written back.
        IsActive = Not IsActive
        UpdateRibbonUI()
    End Sub

    Private Sub rbtnHelp_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles rbtnHelp.OnClick
        ShowHelp()
    End Sub
    Private Sub rbtnInfo_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles rbtnInfo.OnClick
        Call ShowInfo("", "")
    End Sub
    Private Sub rbtnOptions_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles sbtnOptions.OnClick, rbtnOptions.OnClick
        On Error Resume Next
        Dim frmMain As frmAutoBackup
        Dim CurrTag As String
        Dim CurrLangLoc As String

        ' The culture is reapplied before the dialog opens, so the form loads its resources in the
        ' current LangCode.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(LangCode)
        My.Application.ChangeUICulture(LangCode)
        My.Application.ChangeCulture(LangCode)

        Call CheckLicenses()
        Call DoEvents()
        Cursor.Current = Cursors.WaitCursor
        Call DoEvents()

' Jump target for reopening the dialog. CurrLangLoc records the language in force before each
' opening so a change can be detected afterwards.
Dlg_REENTER:

        CurrLangLoc = LangCode
        frmMain = New frmAutoBackup()
        With frmMain
            .ShowDialog()
            Call DoEvents()
            CurrTag = .Tag
            .Dispose()
        End With
        frmMain = Nothing
        If RibbonUpdate Then
            UpdateRibbonUI()
            RibbonUpdate = False
        End If
        ' If the stored language differs from the one in force when the dialog opened, the culture
        ' is reapplied and the ribbon is invalidated. The module's resources are then applied
        ' again, so captions switch without restarting the host.
        If GetSetting("SmartTools", "XlAutoBackup", "LangCode", "de-DE") <> CurrLangLoc Then
            Thread.CurrentThread.CurrentUICulture = New CultureInfo(LangCode)
            My.Application.ChangeUICulture(LangCode)
            My.Application.ChangeCulture(LangCode)
            MyRibbon.Invalidate()
            adxOBVATORibbonGroup.Invalidate()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(Me.GetType)
            resources.ApplyResources(Me, "$this")
            SwitchRibbonLanguage(adxOBVATORibbonGroup, resources)
            Call UpdateRibbonUI()
        End If
        ' The dialog sets its Tag to "!" to ask to be shown again. The loop repeats after any
        ' language change above has been applied.
        If CurrTag = "!" Then
            GoTo Dlg_REENTER
        End If

        Call DoEvents()
        Cursor.Current = Cursors.Default
        Call DoEvents()
    End Sub

    Private Sub mbtnRunAddIn_Click(ByVal sender As Object) Handles mbtnRunAddIn.Click
        On Error Resume Next
        Dim frmMain As frmAutoBackup

        Call CheckLicenses()
        Call DoEvents()
        Cursor.Current = Cursors.WaitCursor
        Call DoEvents()

        frmMain = New frmAutoBackup()
        With frmMain
            .ShowDialog()
            .Close()
            .Dispose()
        End With
        frmMain = Nothing
        Cursor.Current = Cursors.Default
        Call DoEvents()
    End Sub


    Private Sub mbtnOpenFolder_Click(ByVal sender As Object) Handles mbtnOpenFolder.Click
        On Error Resume Next
        ' A True result from CheckLicenses stops the action.
        If CheckLicenses() Then Exit Sub
        ' The folder path is wrapped in quotes so paths with spaces reach Explorer as one
        ' argument.
        Shell("explorer.exe" & " " & Chr(34) & gstrBackupFolder & Chr(34), AppWinStyle.NormalFocus)
    End Sub

    Private Sub adxBackstageViewSave_OnShow(ByVal sender As Object, ByVal context As Object) Handles adxBackstageViewSave.OnShow
        InBackStage = True
    End Sub
    Private Sub adxBackstageViewSave_OnHide(ByVal sender As Object, ByVal context As Object) Handles adxBackstageViewSave.OnHide
        InBackStage = False
    End Sub

    ''' <summary>
    ''' Guards run in this order: Excel under user control, backups active and not a save started
    ''' here, the backstage condition, then the license check. Events are disabled only after all
    ''' four pass, so every later path must reach ExitEventHandler.
    ''' </summary>
    Private Sub adxExcelEvents_WorkbookBeforeSave(sender As Object, e As ADXHostBeforeSaveEventArgs) Handles adxExcelEvents.WorkbookBeforeSave
        Dim intRetVal As Integer
        Dim objApp As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim objWbk As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim CurrInfo As String
        Dim objRetVal As Object
        On Error Resume Next

        If Not gobjExcel.UserControl Then Exit Sub
        If Not IsActive Or IsMySaveAs Then Exit Sub
        ' Inside the backstage Save view the handler continues only when the workbook is already
        ' saved and Excel is showing its Save As interface; otherwise it leaves the save to Excel.
        If InBackStage And (Not e.HostObject.Saved Or Not e.SaveAsUI) Then Exit Sub
        If CheckLicenses() Then Exit Sub

        CurrInfo = "SaveAsUI: " & e.SaveAsUI & _
                    ", Saved: " & e.HostObject.Saved & _
                    ", File: " & e.HostObject.FullName
        gobjLogger.Info(CurrInfo)
        ' Events are turned off so the Save and SaveAs calls below do not raise this handler
        ' again. They are turned back on at ExitEventHandler.
        gobjExcel.EnableEvents = False
        ' Excel's own Save As is cancelled and the built-in dialog is shown instead. If the dialog
        ' reports no save, no backup is made.
        If e.SaveAsUI Then
            e.Cancel = True
            objRetVal = gobjExcel.Dialogs(Microsoft.Office.Interop.Excel.XlBuiltInDialog.xlDialogSaveAs).Show
            If Not objRetVal Then
                GoTo ExitEventHandler
            End If
        End If
        ' When the workbook has unsaved changes, Excel's save is cancelled and the handler saves
        ' it itself, so the file copied below holds the current content.
        If Not e.HostObject.Saved Then
            e.Cancel = True
            ' A name with neither ":\" nor "\\" has no drive or network path, for example "Book1".
            ' It has never been written to disk, so the Save As dialog is shown instead of a plain
            ' Save.
            If InStr(e.HostObject.FullName, ":\") = 0 And InStr(e.HostObject.FullName, "\\") = 0 Then
                gobjLogger.Info("Saving new, never saved file...")
                objRetVal = gobjExcel.Dialogs(Microsoft.Office.Interop.Excel.XlBuiltInDialog.xlDialogSaveAs).Show
                If Not objRetVal Then
                    GoTo ExitEventHandler
                End If
            Else
                gobjLogger.Info("Saving existing file...")
                IsMySaveAs = True
                e.HostObject.Save()
                IsMySaveAs = False
            End If
        End If

        Dim FullFilename As String = e.HostObject.FullName
        Dim FilenameOnly As String = WeldeRex.FilenameOnly(FullFilename)
        Dim DelWildCardFilename As String
        Dim BackupFileName As String
        Dim OldBackups As IO.FileInfo() = {}

        ' Excluded names are matched by a case-insensitive substring of the file name only.
        If ExclNormalDot Then
            gobjLogger.Info("Checking: " & FilenameOnly)
            If FilenameOnly.ToLower.Contains("personal.xl") Then
                gobjLogger.Info("Excluding " & FilenameOnly & "...")
                GoTo ExitEventHandler
            End If
        End If

        ' Older copies are looked up here and deleted only once the new copy has been written.
        If DelPrevBackups Then
            ' The patterns below mirror the backup names built further down. For "Budget.xlsx"
            ' with the date after the name, the pattern is "Budget - ????-??-??  ??-??-??.xl*";
            ' with running numbers it is "Budget -?????.xl*".
            gobjLogger.Info("DelPrevBackups: True...")
            Dim di As New IO.DirectoryInfo(gstrBackupFolder)
            DelWildCardFilename = ""
            If DoDate Then
                If DateInFront Then
                    DelWildCardFilename = "????-??-??  ??-??-?? - " & _
                                       System.IO.Path.GetFileNameWithoutExtension(FilenameOnly)
                Else
                    DelWildCardFilename = System.IO.Path.GetFileNameWithoutExtension(FilenameOnly) & _
                                       " - ????-??-??  ??-??-??"
                End If
            Else
                If DoRunNum Then
                    DelWildCardFilename = System.IO.Path.GetFileNameWithoutExtension(FilenameOnly) & " -?????"
                End If
            End If
            DelWildCardFilename = DelWildCardFilename & IIf(GetApplicationName() = "Word", ".doc*", ".xl*")

            gobjLogger.Info("Checking: " & DelWildCardFilename)
            OldBackups = di.GetFiles(DelWildCardFilename)
        End If

        ' The date is written as "yyyy-MM-dd  HH-mm-ss", with two spaces, matching the deletion
        ' patterns. For example, "Budget.xlsx" becomes "<date> - Budget.xlsx" with the date in
        ' front, or "Budget - <date>.xlsx" with the date after.
        If DoDate Then
            If DateInFront Then
                FilenameOnly = Format(Now, "yyyy-MM-dd  HH-mm-ss") & " - " & FilenameOnly
            Else
                FilenameOnly = WeldeRex.AddSlash(WeldeRex.PathOnly(FilenameOnly)) & _
                                WeldeRex.NameOnly(FilenameOnly) & " - " & _
                                Format(Now, "yyyy-MM-dd  HH-mm-ss") & "." & _
                                WeldeRex.ExtOnly(FilenameOnly)
            End If
        ElseIf DoRunNum Then
            ' The running-number name is taken from GetNextNumberName, which receives the backup
            ' folder.
            FilenameOnly = GetNextNumberName(FilenameOnly, gstrBackupFolder)
        End If
        BackupFileName = WeldeRex.AddSlash(gstrBackupFolder) & FilenameOnly

        If DoConfirm Then
            CurrInfo = IIf(CurrLang = 0, _
                "Backup von " & vbCrLf & vbCrLf & FullFilename & vbCrLf & vbCrLf & "anlegen unter" & vbCrLf & vbCrLf & BackupFileName, _
                "Create backup of " & vbCrLf & vbCrLf & FullFilename & vbCrLf & vbCrLf & "as" & vbCrLf & vbCrLf & BackupFileName)
            ' MsgBoxEx returns the button number: 1 Yes, 2 No, 3 Deactivate. A result above 256
            ' also turns confirmation off and saves that choice. For example, 258 disables future
            ' prompts and, after subtracting 256, skips this backup as a plain 2.
            intRetVal = MsgBoxEx(CurrInfo, _
                 IIf(CurrLang = 0, (New Object() {"Ja", "Nein", "Deaktivieren"}), (New Object() {"Yes", "No", "Deactivate"})), _
                    eIcons.vbQuestion, 0, 0, True, txtTitel, "", "", -1, -1, 0, Nothing, False, False, False)
            If intRetVal > 256 Then
                DoConfirm = False
                SaveSetting("SmartTools", "XlAutoBackup", "DoConfirm", "0")
                intRetVal -= 256
            End If
            If intRetVal = 2 Then GoTo ExitEventHandler
            If intRetVal = 3 Then
                IsActive = False
                UpdateRibbonUI()
                GoTo ExitEventHandler
            End If
        End If

        ' Cleared so the check after the copy sees only errors raised by the copy step, since On
        ' Error Resume Next is still active.
        Err.Clear()
        ' A web-hosted workbook cannot be copied with FileCopy. Instead it is opened read-only in
        ' a separate Excel instance and saved to the backup path without adding it to the
        ' recent-files list. That instance is then quit and its COM object released.
        If FullFilename.ToLower.StartsWith("http") And FullFilename.ToLower.Contains("docs.live.net") Then
            IsMySaveAs = True
            objApp = New Excel.Application
            objWbk = objApp.Workbooks.Open(FullFilename, , True)
            If Not objWbk Is Nothing Then
                objWbk.SaveAs(BackupFileName, AddToMru:=False)
                objWbk.Close(False)
            End If
            objApp.Quit()
            Marshal.ReleaseComObject(objApp)
            objApp = Nothing
            IsMySaveAs = False
        Else
            ' A file on a local drive or network share is copied directly; it already holds the
            ' content saved above.
            FileCopy(FullFilename, BackupFileName)
        End If
        ' On any error the user sees the message and hears a beep, and older backups are kept,
        ' because they are deleted only in the success branch.
        If Err.Number Then
            gobjLogger.Error("! Error creating backup: " & Err.Description & vbCrLf & "  " & FullFilename & vbCrLf & "  " & BackupFileName)
            CurrInfo = IIf(CurrLang = 0, "Fehler beim Anlegen des Backups: ", "Error creating backup: ") & _
                Err.Description & vbCrLf & vbCrLf & FullFilename & vbCrLf & BackupFileName
            Beep()
            MsgBox(CurrInfo, MsgBoxStyle.Critical, txtTitel)
        Else
            gobjLogger.Info("Copied: " & FullFilename & vbCrLf & _
                            "        " & BackupFileName)
            ' A copy made in the same second has the name of an older one, which it has replaced.
            For Each tmpF As IO.FileInfo In OldBackups
                If tmpF.Name <> FilenameOnly Then
                    gobjLogger.Info("Deleting: " & tmpF.FullName)
                    System.IO.File.Delete(tmpF.FullName)
                End If
            Next
            ' The sound plays in the background, so the handler does not wait for it.
            If DoSound Then
                My.Computer.Audio.Play(My.Resources.AutoBackup, AudioPlayMode.Background)
            End If
        End If
ExitEventHandler:
        ' Reached by every path that passed the guards, so events are always re-enabled after they
        ' were turned off above.
        gobjExcel.EnableEvents = True
        Call DoEvents()
        Err.Clear()
    End Sub
    Private Sub adxExcelEvents_WindowActivate(ByVal sender As Object, ByVal hostObj As Object, ByVal window As Object) Handles adxExcelEvents.WindowActivate
        ' NoTimerCheck is cleared whenever a window activates and set before a workbook prints;
        ' this class only writes it.
        NoTimerCheck = False
    End Sub
    Private Sub adxExcelEvents_WorkbookBeforePrint(ByVal sender As Object, ByVal e As AddinExpress.MSO.ADXHostBeforeActionEventArgs) Handles adxExcelEvents.WorkbookBeforePrint
        NoTimerCheck = True
    End Sub
End Class
