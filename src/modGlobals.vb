''' <summary>
''' The add-in's globals and the helpers that the module, the dialogs and the licence checker share.
''' </summary>
Public Module modGlobals

    Public gobjApplication As Object
    Public gobjExcel As Microsoft.Office.Interop.Excel.Application
    Public gobjAssy As System.Reflection.Assembly
    Public gstrProgID As String
    Public gstrOffBitness As String
    Public gstrBackupFolder As String
    Public gobjAutoUpdate As SmartTools.AutoUpdate.AutoUpdate.Controller.ServerClient
    Public gobjLogger As New SmartTools.Logging.Logger(IO.Path.Combine(AppDataPath(), "XlAutoBackup.log"), SmartTools.Logging.Logger.LoggingLevel.Info)
    Public MyRibbon As AddinExpress.MSO.IRibbonUI

    Public CurrLang As Integer
    Public LangCode As String = "de-DE"
    Public IsActive As Boolean
    Public DoSound As Boolean
    Public DoConfirm As Boolean
    Public ExclNormalDot As Boolean
    Public DelPrevBackups As Boolean
    Public DoDate As Boolean
    Public DateInFront As Boolean
    Public DoRunNum As Boolean
    Public RibbonUpdate As Boolean
    Public txtTitel As String

    ' Licence checker state
    Public NoTimerCheck As Boolean
    Public NoTimerSend As Boolean
    Public LICInfos As LICInfo
    Public GratisVers As Boolean
    Public LightVers As Boolean
    Public DemoVers As Boolean
    Public EnterpriseVers As Boolean
    Public DevVers As Boolean
    Public IndivVers As Boolean

    Public Structure LICInfo
        Public strSerNum As String
        ''' <summary>Number of licensed users; -1 when no licence is available.</summary>
        Public intLicType As Integer
        Public strCreationTime As String
        Public strMaintenanceEnd As String
    End Structure

    ''' <summary>The add-in's folder under the user's application data.</summary>
    Public Function AppDataPath() As String
        Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "SmartTools", "XlAutoBackup")
    End Function

    ''' <summary>Adds one trailing backslash; an empty path stays empty.</summary>
    Public Function AddSlash(ByVal strPath As String) As String
        If strPath = "" Or Right(strPath, 1) = "\" Then Return strPath
        Return strPath & "\"
    End Function

    ''' <summary>Removes one trailing backslash.</summary>
    Public Function SubSlash(ByVal strPath As String) As String
        If Right(strPath, 1) = "\" Then Return Left(strPath, Len(strPath) - 1)
        Return strPath
    End Function

    ''' <summary>Creates every folder of the path that does not exist yet.</summary>
    Public Sub CreatePathDirs(ByVal strPath As String)
        IO.Directory.CreateDirectory(strPath)
    End Sub

    ''' <summary>The host's name without "Microsoft ", e.g. "Excel"; empty while no host is connected.</summary>
    Public Function GetApplicationName() As String
        If gobjApplication Is Nothing Then Return ""
        Return Replace(gobjApplication.Name, "Microsoft ", "")
    End Function

    ''' <summary>The host's major version, e.g. 16.</summary>
    Public Function GetApplicationVersion() As Integer
        Return CInt(Val(gobjApplication.Version))
    End Function

    Public Function GetProgID() As String
        Return CType(Attribute.GetCustomAttribute(GetType(AddinModule), GetType(Runtime.InteropServices.ProgIdAttribute)), Runtime.InteropServices.ProgIdAttribute).Value
    End Function

    ''' <summary>Sets txtTitel, the title of the add-in's message boxes.</summary>
    Public Sub GetTitleText()
        txtTitel = "SmartTools " & GetApplicationName() & " AutoBackup"
    End Sub

    Public Function NetworkUserName() As String
        Return Environment.UserName
    End Function

    Public Function NetworkComputerName() As String
        Return Environment.MachineName
    End Function

    Public Sub DoEvents()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ' ---- File names: Windows paths with "\", and paths with "/" as this machine gives them ----

    ''' <summary>The file name of a full path.</summary>
    Public Function FilenameOnly(ByVal strPath As String) As String
        Return Mid(strPath, LastSlash(strPath) + 1)
    End Function

    ''' <summary>The folder part of a full path; empty for a bare name.</summary>
    Public Function PathOnly(ByVal strPath As String) As String
        Return Left(strPath, Math.Max(LastSlash(strPath) - 1, 0))
    End Function

    ''' <summary>The file name without its extension.</summary>
    Public Function NameOnly(ByVal strPath As String) As String
        Dim strName As String = FilenameOnly(strPath)
        If InStrRev(strName, ".") = 0 Then Return strName
        Return Left(strName, InStrRev(strName, ".") - 1)
    End Function

    ''' <summary>The extension without the dot.</summary>
    Public Function ExtOnly(ByVal strPath As String) As String
        Dim strName As String = FilenameOnly(strPath)
        If InStrRev(strName, ".") = 0 Then Return ""
        Return Mid(strName, InStrRev(strName, ".") + 1)
    End Function

    Private Function LastSlash(ByVal strPath As String) As Integer
        Return Math.Max(InStrRev(strPath, "\"), InStrRev(strPath, "/"))
    End Function

    ''' <summary>
    ''' The backup name with the next running number not yet in the folder, in the form that the
    ''' delete pattern "&lt;name&gt; -?????.xl*" finds: "Budget.xlsx" gives "Budget -00001.xlsx".
    ''' </summary>
    Public Function GetNextNumberName(ByVal strFilename As String, ByVal strFolder As String) As String
        Dim intNum As Integer = 0
        Dim strName As String
        Do
            intNum += 1
            strName = NameOnly(strFilename) & " -" & Format(intNum, "00000") & IIf(ExtOnly(strFilename) = "", "", "." & ExtOnly(strFilename))
        Loop While IO.File.Exists(AddSlash(strFolder) & strName)
        Return strName
    End Function

End Module
