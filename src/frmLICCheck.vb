Public Class frmLICCheck
    Inherits System.Windows.Forms.Form

    Public Sub UpdateDialog()
        Throw New NotImplementedException("Licence checker issue: the licence dialog")
    End Sub
End Class
