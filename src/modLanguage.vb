Public Module modLanguage

    Public Sub SwitchRibbonLanguage(ByVal Group As AddinExpress.MSO.ADXRibbonGroup, ByVal resources As System.ComponentModel.ComponentResourceManager)
        Throw New NotImplementedException("Options dialog issue")
    End Sub

End Module
