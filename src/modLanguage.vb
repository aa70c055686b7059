Public Module modLanguage

    ''' <summary>
    ''' Applies the resources of the current UI culture to every control under the parent, menus
    ''' included. The resource names are the controls' Ids.
    ''' </summary>
    Public Sub SwitchRibbonLanguage(ByVal objParent As AddinExpress.MSO.ADXRibbonControl, ByVal resources As System.ComponentModel.ComponentResourceManager)
        For Each objCtrl As AddinExpress.MSO.ADXRibbonControl In objParent.Controls
            resources.ApplyResources(objCtrl, objCtrl.Id)
            SwitchRibbonLanguage(objCtrl, resources)
        Next
    End Sub

End Module
