Imports AddinExpress.MSO
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The example host: does Excel's part for the add-in on the Excel stand-in, through the same entry
''' points that Office uses, and does what the user does on the command line.
''' </summary>
Public Class Host
    Implements IRibbonUI

    Public ReadOnly App As New Excel.Application With {.UserControl = True}
    Public ReadOnly Addin As WeldeRex.AddinModule

    ''' <summary>Starts Excel with this major version and loads the add-in.</summary>
    Public Sub New(Optional ByVal MajorVersion As Integer = 16)
        App.Version = MajorVersion & ".0"
        Addin = New WeldeRex.AddinModule
        Addin.OnConnection(App)
        Addin.GetCustomUI()
        Addin.RibbonLoad(Me)
        Addin.OnStartupComplete()
        ' The licence checker and the update client start in the background.
        Dim Until As Date = Now.AddSeconds(20)
        Do While (WeldeRex.gobjLICCheck Is Nothing Or WeldeRex.gobjAutoUpdate Is Nothing) And Now < Until
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Public Sub Invalidate() Implements IRibbonUI.Invalidate
    End Sub

    ''' <summary>One user action; see Program for the list. False where it can't be done.</summary>
    Public Function Act(ByVal Action As String) As Boolean
        Dim Verb As String = Split(Action, ":")(0)
        Dim Arg As String = Mid(Action, Len(Verb) + 2)
        Select Case Verb
            Case "save"
                Dim Wb As Excel.Workbook = If(Arg = "", App.ActiveWorkbook, App.Workbooks.Find(Function(w) w.FullName = Arg))
                If Wb Is Nothing Then Wb = App.Workbooks.Open(Arg)
                Wb.Saved = False
                Wb.Save()
            Case "saveas"
                App.SaveAsAnswer = Arg
                If App.ActiveWorkbook Is Nothing Then App.Workbooks.Add()
                App.ActiveWorkbook.SaveAsUI()
                App.SaveAsAnswer = Nothing
            Case "new"
                App.Workbooks.Add()
            Case "print"
                App.ActiveWorkbook.PrintOut()
            Case "activate"
                App.ActiveWorkbook.Activate()
            Case "backstage"
                If Arg = "show" Then Addin.BackstageShow() Else Addin.BackstageHide()
            Case "click"
                Return Addin.RibbonClick(Arg)
            Case "menu"
                Return Addin.CommandBarClick(Arg)
            Case Else
                Return False
        End Select
        Return True
    End Function

    Public Sub Shutdown()
        Addin.OnBeginShutdown()
    End Sub
End Class
