Public Module modInfo

    Public Sub ShowInfo(ByVal strLine1 As String, ByVal strLine2 As String)
        Throw New NotImplementedException("Open backup folder, Info and Help issue")
    End Sub

    Public Sub ShowHelp()
        Throw New NotImplementedException("Open backup folder, Info and Help issue")
    End Sub

End Module
