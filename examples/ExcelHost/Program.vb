''' <summary>
''' Starts the stand-in Excel with the add-in, does the actions named on the command line in order,
''' prints the ribbon and the command bar menus as they then stand, and shuts Excel down.
''' Usage: ExcelHost [--excel12] [action ...]
'''   save:FILE     open FILE (if not open), change it and save it; "save" saves the active workbook
'''   saveas:FILE   Save As of the active workbook (a new one if none is open), FILE given in the
'''                 dialog; "saveas:" cancels the dialog
'''   new           a new workbook that was never saved
'''   print         print the active workbook
'''   activate      activate the active workbook's window
'''   backstage:show  open the File tab's Save page; "backstage:hide" closes it
'''   click:ID      click the ribbon control with this Id
'''   menu:CAPTION  click the command bar button with this caption
''' </summary>
Module Program
    <STAThread>
    Function Main(ByVal args As String()) As Integer
        Dim Host As New Host(If(args.Contains("--excel12"), 12, 16))
        Console.WriteLine("Excel " & Host.App.Version & ": " & WeldeRex.txtTitel & " loaded")
        For Each Action As String In args.Where(Function(a) a <> "--excel12")
            Console.WriteLine("> " & Action)
            If Not Host.Act(Action) Then
                Console.Error.WriteLine("Can't do: " & Action)
                Return 2
            End If
        Next
        Console.WriteLine(Host.Addin.GetCustomUI())
        Console.WriteLine(Host.Addin.GetCommandBars())
        Host.Shutdown()
        Return 0
    End Function
End Module
