' Stand-in for Excel (Microsoft.Office.Interop.Excel), the host program: a plain application object
' whose workbooks are real files. Only what the add-in calls, and what the example host does as
' the user (open, change, save, Save As, print, activate), is here.
Namespace Microsoft.Office.Interop.Excel
    Public Enum XlBuiltInDialog
        xlDialogSaveAs = 5
    End Enum

    Public Class _Application
        Public Event WorkbookBeforeSave(ByVal Wb As Workbook, ByVal SaveAsUI As Boolean, ByRef Cancel As Boolean)
        Public Event WorkbookBeforePrint(ByVal Wb As Workbook, ByRef Cancel As Boolean)
        Public Event WindowActivate(ByVal Wb As Workbook, ByVal Wn As Window)

        Public ReadOnly Property Name As String = "Microsoft Excel"
        Public Property Version As String = "16.0"
        ''' <summary>False for an instance started through automation; the host sets it for the user's.</summary>
        Public Property UserControl As Boolean
        Public Property EnableEvents As Boolean = True
        Public ReadOnly Property Workbooks As New Workbooks(Me)
        Public Property ActiveWorkbook As Workbook
        ''' <summary>What the user does in the Save As dialog: Nothing keeps the proposed name, "" cancels.</summary>
        Public Property SaveAsAnswer As String

        Public Function Dialogs(ByVal Index As XlBuiltInDialog) As Dialog
            Return New Dialog(Me)
        End Function

        Public Sub Quit()
            Workbooks.Clear()
        End Sub

        Friend Function RaiseBeforeSave(ByVal Wb As Workbook, ByVal SaveAsUI As Boolean) As Boolean
            Dim Cancel As Boolean
            If EnableEvents Then RaiseEvent WorkbookBeforeSave(Wb, SaveAsUI, Cancel)
            Return Cancel
        End Function

        Friend Function RaiseBeforePrint(ByVal Wb As Workbook) As Boolean
            Dim Cancel As Boolean
            If EnableEvents Then RaiseEvent WorkbookBeforePrint(Wb, Cancel)
            Return Cancel
        End Function

        Friend Sub RaiseWindowActivate(ByVal Wb As Workbook)
            ActiveWorkbook = Wb
            If EnableEvents Then RaiseEvent WindowActivate(Wb, New Window With {.Caption = Wb.Name})
        End Sub
    End Class

    Public Class Application
        Inherits _Application
    End Class

    Public Class Window
        Public Property Caption As String
    End Class

    Public Class Workbooks
        Inherits List(Of Workbook)
        Private ReadOnly App As _Application
        Private Counter As Integer

        Friend Sub New(ByVal App As _Application)
            Me.App = App
        End Sub

        Public Function Open(ByVal Filename As String, Optional ByVal UpdateLinks As Object = Nothing, Optional ByVal [ReadOnly] As Boolean = False) As Workbook
            If Not IO.File.Exists(Filename) Then Throw New IO.FileNotFoundException("Excel cannot find the file.", Filename)
            Return Added(New Workbook(App, Filename) With {.Content = IO.File.ReadAllBytes(Filename), .Saved = True})
        End Function

        ''' <summary>A new workbook that was never saved: its full name has no folder.</summary>
        Public Overloads Function Add() As Workbook
            Counter += 1
            Return Added(New Workbook(App, "Mappe" & Counter) With {.Saved = True})
        End Function

        Private Function Added(ByVal Wb As Workbook) As Workbook
            MyBase.Add(Wb)
            App.ActiveWorkbook = Wb
            Return Wb
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly App As _Application
        Public Property FullName As String
        Public Property Saved As Boolean
        ''' <summary>The file's bytes, written back on save.</summary>
        Public Property Content As Byte() = {}

        Friend Sub New(ByVal App As _Application, ByVal FullName As String)
            Me.App = App
            Me.FullName = FullName
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return IO.Path.GetFileName(FullName)
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                Return IO.Path.GetDirectoryName(FullName)
            End Get
        End Property

        ''' <summary>Save, as the user's Ctrl+S: a never-saved workbook goes to the Save As dialog.</summary>
        Public Sub Save()
            Dim NeverSaved As Boolean = Path = ""
            If App.RaiseBeforeSave(Me, NeverSaved) Then Exit Sub
            If NeverSaved Then
                App.Dialogs(XlBuiltInDialog.xlDialogSaveAs).Show()
            Else
                SaveAs(FullName)
            End If
        End Sub

        ''' <summary>Save As, as the user's F12: Excel asks the add-ins, then shows its dialog.</summary>
        Public Sub SaveAsUI()
            If Not App.RaiseBeforeSave(Me, True) Then App.Dialogs(XlBuiltInDialog.xlDialogSaveAs).Show()
        End Sub

        Public Sub SaveAs(ByVal Filename As String, Optional ByVal AddToMru As Boolean = True)
            IO.File.WriteAllBytes(Filename, Content)
            FullName = Filename
            Saved = True
        End Sub

        Public Sub Activate()
            App.RaiseWindowActivate(Me)
        End Sub

        ''' <summary>Asks the add-ins before printing; no printer is driven.</summary>
        Public Sub PrintOut()
            App.RaiseBeforePrint(Me)
        End Sub

        Public Sub Close(Optional ByVal SaveChanges As Boolean = True)
            If SaveChanges AndAlso Not Saved Then Save()
            App.Workbooks.Remove(Me)
        End Sub
    End Class

    ''' <summary>The Save As dialog: saves the active workbook under the user's answer.</summary>
    Public Class Dialog
        Private ReadOnly App As _Application

        Friend Sub New(ByVal App As _Application)
            Me.App = App
        End Sub

        Public Function Show() As Object
            Dim Wb As Workbook = App.ActiveWorkbook
            If Wb Is Nothing OrElse App.SaveAsAnswer = "" AndAlso App.SaveAsAnswer IsNot Nothing Then Return False
            Wb.SaveAs(If(App.SaveAsAnswer, Wb.FullName))
            Return True
        End Function
    End Class
End Namespace
