Imports System.Runtime.InteropServices

''' <summary>
''' Keeps a per-process roster, Messages, of the user/computer pairs seen on a shared mailslot under
''' this licence serial number, and decides from its size whether more users are active than the
''' licence allows. Each instance owns a local read slot and a broadcast write handle. The timer
''' handler drains the read slot, updates the roster and LED flags, then broadcasts this instance's
''' own logon. Finalize broadcasts a logoff so peers drop this user.
''' </summary>
Public Class clsLICCheck
    ' class which uses mailslot to handle licences

    ' Windows API functions and variables declarations
    Private Declare Function CreateMailslot Lib "kernel32" Alias "CreateMailslotA" (ByVal lpName As String, ByVal nMaxMessageSize As Integer, ByVal lReadTimeout As Integer, ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES) As Integer
    ''' <summary>
    ''' Returns zero on failure. On success it reports the size of the next waiting message and the
    ''' count of waiting messages, which tmrCheck_Elapsed uses to size each read and to bound its
    ''' loop.
    ''' </summary>
    Private Declare Function GetMailslotInfo Lib "kernel32" (ByVal hMailslot As Integer, ByRef lpMaxMessageSize As Integer, ByRef lpNextSize As Integer, ByRef lpMessageCount As Integer, ByRef lpReadTimeout As Integer) As Integer
    ''' <summary>
    ''' Used with OPEN_EXISTING on a \\*\mailslot name to get a write handle that broadcasts each
    ''' message to the mailslots of that name across the primary domain, this machine's own
    ''' included.
    ''' </summary>
    Private Declare Function CreateFile Lib "kernel32" Alias "CreateFileA" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As Integer, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
    Private Declare Function WriteFile Lib "kernel32" (ByVal hFile As Integer, ByVal lpBuffer As Byte(), ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, ByVal lpOverlapped As Integer) As Integer
    Private Declare Function ReadFile Lib "kernel32" (ByVal hFile As Integer, ByVal lpBuffer As Byte(), ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, ByVal lpOverlapped As Integer) As Integer
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer

    ''' <summary>
    ''' Filled in New just before CreateMailslot: nLength comes from Marshal.SizeOf, there is no
    ''' security descriptor, and the handle is inheritable.
    ''' </summary>
    Private SA As SECURITY_ATTRIBUTES
    Public Structure SECURITY_ATTRIBUTES
        Dim nLength As Integer
        Dim lpSecurityDescriptor As IntPtr
        Dim bInheritHandle As Boolean
    End Structure

    ''' <summary>
    ''' Declared Short, but it widens to Integer -1 when compared with the Integer handles, matching
    ''' the Win32 invalid-handle return.
    ''' </summary>
    Public Const INVALID_HANDLE_VALUE As Short = -1
    ''' <summary>
    ''' Sentinel for a handle not yet opened, kept distinct from INVALID_HANDLE_VALUE so New can
    ''' tell an untried handle from a failed one.
    ''' </summary>
    Private Const UNUSED_HANDLE_VALUE As Short = -2
    Private Const GENERIC_WRITE As Integer = &H40000000
    Private Const GENERIC_READ As Integer = &H80000000
    Private Const FILE_SHARE_READ As Integer = &H1
    Private Const OPEN_EXISTING As Short = 3
    Private Const FILE_ATTRIBUTE_NORMAL As Integer = &H80

    ''' <summary>
    ''' Roster of known users, 1-based as a VB Collection. New seeds it with this process's own
    ''' entry, which has no key; entries added later are keyed by the sender's message ID, so Count
    ''' always includes this user.
    ''' </summary>
    Public Messages As New Collection

    ''' <summary>
    ''' LED flags read through the properties below. Green means the licence count is fine. Yellow
    ''' is set when the receive slot failed, on Terminal Server, or when checking is stopped. Blue
    ''' is set when the send handle or GetMailslotInfo failed or sending is off. Red means too few
    ''' licences, and Lila marks a Terminal Server session.
    ''' </summary>
    Private m_LEDGreen As Boolean = True
    Private m_LEDYellow As Boolean = False
    Private m_LEDBlue As Boolean = False
    Private m_LEDRed As Boolean = False
    Private m_LEDLila As Boolean = False

    ''' <summary>
    ''' Handles start at UNUSED_HANDLE_VALUE and become a real handle or INVALID_HANDLE_VALUE in
    ''' New. Finalize sets them to INVALID_HANDLE_VALUE after closing.
    ''' </summary>
    Public hSlotCheck As Integer = UNUSED_HANDLE_VALUE
    Public hSlotSend As Integer = UNUSED_HANDLE_VALUE
    ''' <summary>
    ''' Set only when the receive slot is created in New, and sent in every logon broadcast so peers
    ''' store this user's logon time.
    ''' </summary>
    Private LogOnDateTime As Date

    Private strUserName As String
    Private strCompName As String

    ''' <summary>
    ''' Recomputed on every tick that is not fully stopped, so a value written through the
    ''' TooFewLICs setter lasts only until then.
    ''' </summary>
    Private m_TooFewLICs As Boolean = False
    Private m_UsedLICs As Integer

    Private m_LICCheckerStopped As Boolean = False

    ''' <summary>
    ''' AutoReset is False, so each Elapsed fires once and the handler restarts the timer in its
    ''' Finally. Ticks thus never overlap, and each starts about 5 seconds after the previous one
    ''' ends.
    ''' </summary>
    Public WithEvents tmrCheck As System.Timers.Timer

    ' Own Application Name
    Private currentApplicationName As String = GetApplicationName()

#Region "Properties"

    Public ReadOnly Property LEDGreen() As Boolean
        Get
            LEDGreen = m_LEDGreen
        End Get
    End Property

    Public ReadOnly Property LEDYellow() As Boolean
        Get
            LEDYellow = m_LEDYellow
        End Get
    End Property

    Public ReadOnly Property LEDBlue() As Boolean
        Get
            LEDBlue = m_LEDBlue
        End Get
    End Property

    Public ReadOnly Property LEDRed() As Boolean
        Get
            LEDRed = m_LEDRed
        End Get
    End Property

    Public ReadOnly Property LEDLila() As Boolean
        Get
            LEDLila = m_LEDLila
        End Get
    End Property

    Public Property TooFewLICs() As Boolean
        Get
            Return m_TooFewLICs
        End Get
        Set(ByVal Value As Boolean)
            m_TooFewLICs = Value
        End Set
    End Property

    ''' <summary>
    ''' Roster size as of the last tick, counting this user's own entry.
    ''' </summary>
    Public ReadOnly Property UsedLICs() As Integer
        Get
            Return m_UsedLICs
        End Get
    End Property

    ' #######################################################################################
    ' Propertname: LICCheckerStopped
    '
    ' Usage:       As Boolean -  True, to stop a timer
    '                            False, to restart a timer
    ' #######################################################################################
    Public Property LICCheckerStopped() As Boolean
        Get
            Return m_LICCheckerStopped
        End Get
        Set(ByVal Value As Boolean)

            m_LICCheckerStopped = Value

            ' Stopping shows both Blue and Yellow, the same pair a tick sets when checking and
            ' sending are both off. Restarting clears them, and the next tick sets the LEDs anew.
            If m_LICCheckerStopped Then
                tmrCheck.Stop()
                tmrCheck.Enabled = False
                m_LEDBlue = True
                m_LEDYellow = True
            Else
                tmrCheck.Enabled = True
                tmrCheck.Start()
                m_LEDBlue = False
                m_LEDYellow = False
            End If

            gobjLogger.Info("LCS: " & m_LICCheckerStopped.ToString)

        End Set
    End Property

#End Region

    ''' <summary>
    ''' Builds the roster with this process's own logon entry, then, outside Terminal Server
    ''' sessions, opens the local read slot and the domain broadcast write handle. The timer is
    ''' created disabled, so nothing is polled until LICCheckerStopped is set False. Failures in the
    ''' body only change LED flags or are logged, not thrown.
    ''' </summary>
    Public Sub New()

        Dim objMSG As clsLICMessages

        Try

            ' Turns off the WinForms cross-thread check process-wide. The Elapsed handler runs on
            ' a thread-pool thread and calls frmLICCheck.UpdateDialog from there.
            System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

            ' A Terminal Server session gets no mailslots, only the Lila flag; on such sessions
            ' the tick neither reads nor writes.
            If SystemInformation.TerminalServerSession Then
                gobjLogger.Info("TerminalServerSession...")
                m_LEDLila = True
            End If

            tmrCheck = New System.Timers.Timer

            With tmrCheck
                .AutoReset = False
                .Interval = 5000
                .Enabled = False
            End With

            ' Get UserName
            strUserName = UCase(NetworkUserName())
            strCompName = LCase(NetworkComputerName())

            ' The user and computer names of this self entry match the ones this process
            ' broadcasts. When its own logon comes back through the broadcast, the tick finds this
            ' entry and adds nothing. Its slot ID is not the serial, but only incoming messages
            ' are filtered by serial.
            objMSG = New clsLICMessages
            With objMSG
                .strMsgID = "99999"
                .dtLoggedOn = Now
                .strSlotID = "999999"
                .strUserName = strUserName
                .strCompName = strCompName
                .strAction = "logon"
            End With
            Messages.Add(objMSG)

            ' #####################################################################################################
            ' Terminal Server ?
            If Not SystemInformation.TerminalServerSession Then

                ' Check for mailslot handle
                If hSlotCheck = UNUSED_HANDLE_VALUE Then

                    ' The slot is created with no message size limit (0) and a zero read timeout,
                    ' so a read returns at once. The tick reads only after GetMailslotInfo reports
                    ' waiting messages.
                    LogOnDateTime = Now

                    ' Make Security
                    SA.nLength = Marshal.SizeOf(SA)
                    SA.lpSecurityDescriptor = 0
                    SA.bInheritHandle = True

                    ' Create mailslot
                    hSlotCheck = CreateMailslot("\\.\mailslot\XlAutoBackup_61", 0, 0, SA)

                End If
                ' A failed receive slot turns Green off and Yellow on; the send handle is still
                ' attempted below.
                If hSlotCheck = INVALID_HANDLE_VALUE Then

                    m_LEDGreen = False
                    m_LEDYellow = True

                End If

                ' Check for mailslot handle
                If hSlotSend = UNUSED_HANDLE_VALUE Then

                    ' OPEN_EXISTING on the "*" name opens a broadcast handle. A failure turns
                    ' Green off and Blue on.
                    hSlotSend = CreateFile("\\*\mailslot\XlAutoBackup_61", GENERIC_WRITE, FILE_SHARE_READ, 0, OPEN_EXISTING, FILE_ATTRIBUTE_NORMAL, 0)
                    If hSlotSend = INVALID_HANDLE_VALUE Then

                        m_LEDGreen = False
                        m_LEDBlue = True

                    End If

                End If

            End If
            gobjLogger.Info("CLC/New: Done...")

        Catch ex As Exception

            gobjLogger.Error("CLC/New: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Runs when the garbage collector finalizes the instance. It sets both global timer-off flags
    ''' so a tick in progress leaves its loops, and disposes the timer. It then broadcasts a logoff
    ''' so peers remove this user from their rosters, and closes both handles. Exceptions are
    ''' swallowed so the base finalizer still runs.
    ''' </summary>
    Protected Overrides Sub Finalize()

        Dim intCheck As Integer
        Dim inpBuff As String
        Dim Buffer() As Byte
        Dim written As Integer

        Try

            NoTimerCheck = True
            NoTimerSend = True

            ' Destroy timer
            If Not (tmrCheck Is Nothing) Then

                With tmrCheck
                    .Stop()
                    .Enabled = False
                    .Dispose()
                End With
                tmrCheck = Nothing

            End If

            ' Same zero-separated five-field layout that ParseMessage expects: timestamp (used by
            ' receivers as message ID), user, computer, serial and action. "logoff" has no "|"
            ' part, so receivers set its logon time to their own Now.
            inpBuff = Format(Now, "yyyyMMddHHmmss") & Chr(0) _
                    & strUserName & Chr(0) _
                    & strCompName & Chr(0) _
                    & LICInfos.strSerNum & Chr(0) _
                    & "logoff" & Chr(0)

            ReDim Buffer(Len(inpBuff) - 1)
            Buffer = System.Text.Encoding.Default.GetBytes(inpBuff)

            ' Writes UBound(Buffer) bytes, one fewer than the array length, so the final zero
            ' separator is not sent. For example, a 40-byte buffer writes 39 bytes, and Split on
            ' the receiver still yields the five fields.
            intCheck = WriteFile(hSlotSend, Buffer, UBound(Buffer), written, 0)

            CloseHandle(hSlotSend)
            hSlotSend = INVALID_HANDLE_VALUE

            CloseHandle(hSlotCheck)
            hSlotCheck = INVALID_HANDLE_VALUE

            DoEvents()

        Catch ex As Exception

        Finally
            MyBase.Finalize()
        End Try

    End Sub

#Region "Event handler"

    ''' <summary>
    ''' One polling cycle. When checking is on, it drains the local mailslot, filters messages by
    ''' licence serial and updates the roster. It then recomputes TooFewLICs and the LEDs from the
    ''' roster size and, when sending is on, broadcasts this user's logon so peers keep counting it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub tmrCheck_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrCheck.Elapsed

        Dim ThisMsgID As String = ""

        Dim inpBuff As String
        Dim Buffer() As Byte
        Dim i As Integer
        Dim written As Integer
        Dim saved_i As Integer
        Dim intCheck As Integer
        Dim ReadBuffer() As Byte
        Dim read As Integer
        Dim found As Boolean
        Dim MessageReceived As Boolean

        Dim objMSG As clsLICMessages
        Dim objData As clsLICMessages

        ' Set True to log each step with the thread ID.
        Dim dbgCheck As Boolean = False

        Try

            If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] tmrCheck starts...")
            ' Becomes True only when an entry is added or removed, which is what triggers
            ' UpdateDialog at the end.
            MessageReceived = False

            ' LizenzCheck: alles still
            If NoTimerCheck And NoTimerSend Then

                ' Both global flags are on, so nothing is read or sent; the roster, TooFewLICs and
                ' UsedLICs keep their last values.
                m_LEDGreen = False
                m_LEDYellow = True
                m_LEDBlue = True

            Else

                ' #####################################################################################################
                ' Check eingeschaltet
                If Not NoTimerCheck Then

                    ' #####################################################################################################
                    ' Terminal Server ?
                    If Not SystemInformation.TerminalServerSession Then

                        Dim Waitings As Integer = 0
                        Dim ReceiveMsgSize As Integer

                        If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Calling GetMailslotInfo...")
                        ' A failing GetMailslotInfo, for example on a slot that was never created,
                        ' sets Blue and leaves the tick. Exit Sub still runs the Finally, so the
                        ' timer restarts. On success ReceiveMsgSize is the next message's size and
                        ' Waitings the number waiting.
                        If GetMailslotInfo(hSlotCheck, 0, ReceiveMsgSize, Waitings, 0) = 0 Then

                            m_LEDBlue = True
                            Exit Sub
                        End If
                        m_LEDBlue = False
                        If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] GetMailslotInfo done...")

                        If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Waitings: " & Waitings.ToString)

                        ' Empfangenes Element speichern
                        Do While Waitings > 0

                            ' The global flag is rechecked per message so Finalize can stop the
                            ' drain midway.
                            If NoTimerCheck Then
                                Exit Do
                            End If

                            Waitings = Waitings - 1

                            ' Sized from the next-message size read before the loop; for example,
                            ' ReceiveMsgSize 42 gives indices 0 to 41.
                            ReDim ReadBuffer(ReceiveMsgSize - 1)

                            If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Calling ReadFile...")
                            intCheck = ReadFile(hSlotCheck, ReadBuffer, ReceiveMsgSize, read, 0)
                            If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] ReadFile done...")

                            ' A message whose first byte is zero is dropped without parsing.
                            If ReadBuffer(0) <> 0 Then

                                ' Message parsen ...
                                objData = New clsLICMessages

                                objData.ParseMessage(ReadBuffer)
                                If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] ParseMessage done...")

                                If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Message: [" & objData.strMsgID & "] " & objData.strMessage)
                                ' Messages whose slot field differs from this installation's
                                ' serial are skipped, so only instances under the same serial
                                ' count against each other.
                                If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] ParseMessage done...")

                                ' Anmeldung: Ist Key gueltig ?
                                If objData.strSlotID <> LICInfos.strSerNum Then

                                    If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] SkipMsg...")

                                Else

                                    ' ###################################################################################
                                    ' Andere Meldung, senden
                                    ' Prozess / Meldung <-> Meldung anmelden
                                    found = False

                                    ' Check if already registred...
                                    saved_i = 1
                                    ' saved_i tracks the 1-based Collection index of objMSG, so
                                    ' the matched entry can be removed by position.
                                    If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] For Each msg...")
                                    For Each objMSG In Messages

                                        If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Process msg...")
                                        If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Message: [" & objMSG.strMsgID & "] " & objMSG.strMessage)

                                        ' Exit, if timer had playing
                                        If NoTimerCheck Then
                                            Exit For
                                        End If

                                        ' User: Meldung von, anmelden oder abmelden ?
                                        If objMSG.strUserName = objData.strUserName _
                                            And objMSG.strCompName = objData.strCompName Then

                                            ' Identity is the pair of upper-cased user name and
                                            ' lower-cased computer name; the message ID plays no
                                            ' part.
                                            found = True

                                            ' A repeated logon from a known pair changes nothing.
                                            ' Any other action, such as logoff or msg, removes
                                            ' that pair's entry. Exit For follows the Remove at
                                            ' once, so enumeration never continues over the
                                            ' changed collection.
                                            If objData.strAction = "logon" Then

                                                ' Ist schon angemeldet, nix machen
                                                Exit For

                                            Else

                                                ' ###################################################################
                                                Messages.Remove(saved_i)

                                                ' Update dialog...
                                                MessageReceived = True

                                                Exit For

                                            End If

                                        End If

                                        saved_i = saved_i + 1

                                    Next

                                    If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Message processed...")

                                    ' ###################################################################
                                    ' neuer benutzer: nur anmeldeDaten speichern
                                    If Not (found) Then
                                        ' An unknown pair is added only on logon; any other action
                                        ' from it is ignored. The key is the sender's
                                        ' second-resolution timestamp, so two new senders with the
                                        ' same ID make Add throw, and the outer Catch ends the
                                        ' tick.
                                        If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Not found...")
                                        ' nur anmelungen aufzeichnen
                                        If objData.strAction = "logon" Then
                                            If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Messages add...")
                                            ' Remember user
                                            Messages.Add(Item:=objData, Key:=objData.strMsgID)

                                            ' Update dialog...
                                            MessageReceived = True

                                        End If

                                    End If

                                End If

                            End If

                            objData = Nothing

                        Loop

                    Else

                        ' Terminal Server laeuft
                        m_LEDYellow = True
                    End If

                End If

                ' Check Überschreitung Anzahl Benutzer
                If LICInfos.intLicType = -1 Then

                    ' Keine Lizenz verfuegbar
                    m_TooFewLICs = True

                ElseIf LightVers Or GratisVers Then

                    ' LIGHT/GRATIS - Version
                    m_TooFewLICs = Messages.Count > 1

                ElseIf DemoVers Then

                    ' DEMO - Version
                    m_TooFewLICs = Messages.Count > 3

                ElseIf EnterpriseVers Or DevVers Or IndivVers Then

                    ' Enterprise / Dev / Indiv - Version
                    m_TooFewLICs = False

                Else

                    ' Standard - Version
                    m_TooFewLICs = Messages.Count > LICInfos.intLicType

                End If

                ' TooFewLICs was chosen by edition just above. intLicType -1 means no licence,
                ' Light/Gratis allow only this user, Demo allows three, and Enterprise/Dev/Indiv
                ' are never over. Otherwise intLicType is the limit: with limit 3, this user plus
                ' three others gives Count 4 > 3, so Green goes off and Red on.
                m_LEDGreen = Not m_TooFewLICs
                m_LEDRed = m_TooFewLICs
                m_UsedLICs = Messages.Count

                ' #####################################################################################################
                ' Interner Timer an und ??
                If Not NoTimerSend Then

                    If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] No Timer Send = False...")

                    ' Sent every tick, so peers that dropped this user re-add it on the next
                    ' logon. The logon time travels after "|" in General Date format, and
                    ' ParseMessage converts it back to a Date.
                    inpBuff = Format(Now, "yyyyMMddHHmmss") & Chr(0) _
                            & strUserName & Chr(0) _
                            & strCompName & Chr(0) _
                            & LICInfos.strSerNum & Chr(0) _
                            & "logon|" & Format(LogOnDateTime, "General Date") & Chr(0)

                    If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Message: " & inpBuff)

                    ' #####################################################################################################
                    ' Terminal Server ?
                    If SystemInformation.TerminalServerSession Then

                        ' On Terminal Server nothing is sent; Err.Clear only resets the VB error
                        ' state.
                        If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] TerminalServerSession = True...")

                        Err.Clear()

                    Else

                        Err.Clear()
                        If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] ReDim Buffer...")

                        ' Encoded with Encoding.Default, the same encoding ParseMessage decodes
                        ' with.
                        ReDim Buffer(Len(inpBuff) - 1)
                        Buffer = System.Text.Encoding.Default.GetBytes(inpBuff)

                        If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Calling WriteFile...")
                        ' As in Finalize, UBound(Buffer) bytes are written, leaving out the last
                        ' zero.
                        intCheck = WriteFile(hSlotSend, Buffer, UBound(Buffer), written, 0)
                        If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] WriteFile done...")

                        If Err.Number <> 0 Then
                            gobjLogger.Error("! tmrCheck: " & Err.Description)
                        End If

                    End If

                Else

                    ' Both Timers OFF
                    m_LEDBlue = True
                End If

            End If

            If dbgCheck Then gobjLogger.Info("[" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] tmrCheck ends...")

            ' The dialog is refreshed only if the roster changed and the form exists.
            If MessageReceived Then
                If Not frmLICCheck Is Nothing Then
                    frmLICCheck.UpdateDialog()
                End If
            End If

        Catch ex As Exception
            ' Any exception, including a duplicate-key Add, ends the tick here; the Finally
            ' restarts the timer either way.
            gobjLogger.Error("! tmrCheck: ", ex)
        Finally

            ' Restart Timer
            tmrCheck.Start()

        End Try

    End Sub

#End Region

End Class
