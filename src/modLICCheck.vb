''' <summary>
''' Creates, starts and stops the licence checker, and checks the licence before an action.
''' </summary>
Public Module modLICCheck

    Public gobjLICCheck As clsLICCheck

    ''' <summary>
    ''' Establishes the licence state and starts the checker. No licence store can be had on this
    ''' machine, so no licence is found: the state is "no licence" (intLicType -1, no serial number).
    ''' </summary>
    Public Sub InitLICChecker()
        LICInfos = New LICInfo With {.strSerNum = "", .intLicType = -1}
        GratisVers = False
        LightVers = False
        DemoVers = False
        EnterpriseVers = False
        DevVers = False
        IndivVers = False
        gobjLogger.Info("LIC: no licence available")

        gobjLICCheck = New clsLICCheck
        NoTimerCheck = False
        NoTimerSend = False
        gobjLICCheck.LICCheckerStopped = False
    End Sub

    ''' <summary>Stops the checker's timers and releases it.</summary>
    Public Sub ResetLICChecker()
        If gobjLICCheck Is Nothing Then Exit Sub
        NoTimerCheck = True
        NoTimerSend = True
        gobjLICCheck.LICCheckerStopped = True
        gobjLICCheck = Nothing
    End Sub

    ''' <summary>
    ''' True ends the calling action: while no checker runs, no licence is known or too few licences
    ''' are left. The licence dialog then shows the user why.
    ''' </summary>
    Public Function CheckLicenses() As Boolean
        If gobjLICCheck IsNot Nothing AndAlso LICInfos.intLicType <> -1 AndAlso Not gobjLICCheck.TooFewLICs Then Return False
        gobjLogger.Info("LIC: action refused")
        frmLICCheck.UpdateDialog()
        frmLICCheck.ShowDialog()
        Return True
    End Function

End Module
