''' <summary>
''' The licence dialog, used through its default instance: the licence state, the users and the
''' status lights that gobjLICCheck keeps. UpdateDialog refreshes it.
''' </summary>
Public Class frmLICCheck
    Inherits System.Windows.Forms.Form

    Private lblLIC As New Label With {.Location = New Point(12, 12), .Size = New Size(420, 20)}
    Private lvwUsers As New ListView With {.Location = New Point(12, 36), .Size = New Size(420, 150), .View = View.Details, .FullRowSelect = True}
    Private btnClose As New Button With {.Location = New Point(357, 196), .DialogResult = DialogResult.OK}

    Public Sub New()
        Dim intI As Integer
        Dim strLEDs() As String = {"LEDGreen", "LEDYellow", "LEDBlue", "LEDRed", "LEDLila"}

        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(444, 231)
        ' The five status lights come first, so Controls(0) to Controls(4) are they.
        For intI = 0 To 4
            Controls.Add(New Panel With {.Name = strLEDs(intI), .Location = New Point(12 + intI * 22, 200), .Size = New Size(16, 16), .BorderStyle = BorderStyle.FixedSingle})
        Next
        Controls.AddRange(New Control() {lblLIC, lvwUsers, btnClose})
        AcceptButton = btnClose
        CancelButton = btnClose
    End Sub

    ''' <summary>
    ''' Shows the serial number and licensed count (or that no licence is available), the used
    ''' licences, the users in the checker's Messages and its status lights (grey while off or while
    ''' no checker runs).
    ''' </summary>
    Public Sub UpdateDialog()
        Dim objLIC As clsLICCheck = gobjLICCheck
        Dim objMSG As clsLICMessages
        Dim colLEDs() As Color = {Color.LimeGreen, Color.Gold, Color.RoyalBlue, Color.Red, Color.MediumOrchid}
        Dim intI As Integer

        Text = txtTitel & IIf(CurrLang = 0, " - Lizenzen", " - Licences")
        btnClose.Text = IIf(CurrLang = 0, "Schließen", "Close")
        lblLIC.Text = IIf(LICInfos.intLicType = -1, IIf(CurrLang = 0, "Keine Lizenz verfügbar", "No licence available"), _
            IIf(CurrLang = 0, "Seriennummer: ", "Serial number: ") & LICInfos.strSerNum & IIf(CurrLang = 0, ", Lizenzen: ", ", licences: ") & LICInfos.intLicType) & _
            IIf(CurrLang = 0, ", benutzt: ", ", used: ") & If(objLIC Is Nothing, 0, objLIC.UsedLICs)
        lvwUsers.Clear()
        For Each strCol As String In Split(IIf(CurrLang = 0, "Benutzer|Computer|Angemeldet seit", "User|Computer|Logged on since"), "|")
            lvwUsers.Columns.Add(strCol, 138)
        Next
        If objLIC IsNot Nothing Then
            For Each objMSG In objLIC.Messages
                lvwUsers.Items.Add(New ListViewItem(New String() {objMSG.strUserName, objMSG.strCompName, Format(objMSG.dtLoggedOn, "General Date")}))
            Next
        End If
        For intI = 0 To 4
            Controls(intI).BackColor = IIf(objLIC IsNot Nothing AndAlso CallByName(objLIC, Controls(intI).Name, CallType.Get), colLEDs(intI), Color.Silver)
        Next
    End Sub

End Class
