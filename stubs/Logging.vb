' Stand-in for the maker's logger (SmartTools.Logging): appends time-stamped lines to a log file,
' leaving out those above the level it was given.
Namespace SmartTools.Logging
    Public Class Logger
        Public Enum LoggingLevel
            [Error] = 1
            Info = 2
        End Enum

        Private ReadOnly LogFile As String
        Private ReadOnly Level As LoggingLevel

        Public Sub New(ByVal LogFile As String, ByVal Level As LoggingLevel)
            Me.LogFile = LogFile
            Me.Level = Level
        End Sub

        Public Sub Info(ByVal Text As String)
            Write(LoggingLevel.Info, Text)
        End Sub

        Public Sub [Error](ByVal Text As String, Optional ByVal ex As Exception = Nothing)
            Write(LoggingLevel.Error, Text & If(ex Is Nothing, "", ex.ToString))
        End Sub

        Private Sub Write(ByVal LineLevel As LoggingLevel, ByVal Text As String)
            If LineLevel > Level Then Exit Sub
            SyncLock Me
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(LogFile))
                IO.File.AppendAllText(LogFile, Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & LineLevel.ToString & " " & Text & vbCrLf)
            End SyncLock
        End Sub
    End Class
End Namespace
