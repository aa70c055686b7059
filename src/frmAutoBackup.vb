Public Class frmAutoBackup
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Throw New NotImplementedException("Options dialog issue")
    End Sub
End Class
