''' <summary>
''' Holds one roster entry or received mailslot message, and turns raw message bytes into its
''' fields. ParseMessage decodes with the default encoding and splits on zero characters into ID,
''' user, computer, slot and action. It then splits an action of the form "name|value" so the value
''' becomes either a text message or the logon time.
''' </summary>
Public Class clsLICMessages

    Public strMsgID As String
    Public strUserName As String
    Public strCompName As String
    Public strSlotID As String
    Public strMessage As String
    Public strAction As String
    Public dtLoggedOn As Date

    Private Const vbUnicode = 64

    Public Sub New()

        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

    End Sub

    ' #######################################################################################
    ' Name:     clsLICMessages.ParseMessage ()
    '
    ' Purpose:  This subroutine parses a received message into its fields
    '
    ' Input:    MsgBuffer               Received message bytes
    '
    ' Requires: MsgBuffer as byte array
    '
    ' Returns:  none
    ' #######################################################################################
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub ParseMessage(ByVal MsgBuffer As Byte())
        Dim c As String
        Dim items() As String

        Try
            ' Create message from Bytearray
            c = Text.Encoding.Default.GetString(MsgBuffer)
            ' Fewer than five fields make the indexing throw. The Catch logs it, and fields set
            ' before the failure keep their values.
            items = Split(c, Chr(0))

            ' Get UserName
            strMsgID = items(0)
            strUserName = UCase(items(1))
            If strUserName = "" Then strUserName = "???"
            strCompName = LCase(items(2))
            strSlotID = items(3)
            strAction = items(4)

            If InStr(strAction, "|") Then

                c = Mid(strAction, InStr(strAction, "|") + 1)
                strAction = Left(strAction, InStr(strAction, "|") - 1)

                If strAction = "msg" Then
                    strMessage = c
                Else
                    ' A value that is not a valid date for the current culture throws into the
                    ' same Catch.
                    dtLoggedOn = CType(c, Date)
                End If

            Else

                dtLoggedOn = Now

            End If

        Catch ex As System.Exception
            gobjLogger.Error("CLM/PM: " & ex.Message)
        End Try

    End Sub

End Class
