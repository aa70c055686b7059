' Stand-in for the maker's update client (SmartTools.AutoUpdate). Its update server can't be had, so
' it keeps what it is given, creates its download folder, logs start and stop, and downloads nothing.
Imports SmartTools.Logging

Namespace SmartTools.AutoUpdate.AutoUpdate.Controller
    Public Class ServerClient
        Public Enum OfficeApplicationNames
            Excel
        End Enum

        Public ReadOnly Application As OfficeApplicationNames
        Public ReadOnly ProductName, AssemblyLocation, UpdateID, SettingsKey, DownloadFolder As String
        Public ReadOnly Version As Version
        Public ReadOnly MaintenanceEnd As Date
        Public ReadOnly Silent As Boolean
        Private ReadOnly Log As Logger

        Public Sub New(ByVal Application As OfficeApplicationNames, ByVal ProductName As String, ByVal AssemblyLocation As String,
                       ByVal UpdateID As String, ByVal Version As Version, ByVal SettingsKey As String, ByVal MaintenanceEnd As Date,
                       ByVal DownloadFolder As String, ByVal Silent As Boolean, ByVal Level As Logger.LoggingLevel)
            Me.Application = Application
            Me.ProductName = ProductName
            Me.AssemblyLocation = AssemblyLocation
            Me.UpdateID = UpdateID
            Me.Version = Version
            Me.SettingsKey = SettingsKey
            Me.MaintenanceEnd = MaintenanceEnd
            Me.DownloadFolder = DownloadFolder
            Me.Silent = Silent
            IO.Directory.CreateDirectory(DownloadFolder)
            Log = New Logger(IO.Path.Combine(DownloadFolder, "AutoUpdate.log"), Level)
        End Sub

        Public Sub StartAutomatic()
            Log.Info("StartAutomatic: " & ProductName & " " & Version.ToString & ", maintenance until " & MaintenanceEnd.ToString("yyyy-MM-dd") & "; no update server, nothing downloaded")
        End Sub

        Public Sub StopAutomatic()
            Log.Info("StopAutomatic: " & ProductName)
        End Sub
    End Class
End Namespace
