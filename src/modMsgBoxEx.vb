Public Module modMsgBoxEx

    Public Enum eIcons
        vbQuestion
    End Enum

    Public Function MsgBoxEx(ByVal Prompt As String, ByVal Buttons As Object(), ByVal Icon As eIcons, ByVal a As Object, ByVal b As Object, ByVal ShowCheckBox As Boolean, ByVal Title As String,
                             ByVal c As String, ByVal d As String, ByVal Left As Integer, ByVal Top As Integer, ByVal e As Integer, ByVal f As Object, ByVal g As Boolean, ByVal h As Boolean, ByVal i As Boolean) As Integer
        Throw New NotImplementedException("Back up on save issue: the confirmation box")
    End Function

End Module
