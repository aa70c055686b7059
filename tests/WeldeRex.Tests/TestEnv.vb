Imports ExcelHost

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: a HOME of their own (Mono's registry with the settings, the backup folder
''' and the logs lie under it), a new host with the add-in loaded, and answers to the modal dialogs.
''' </summary>
Public Module TestEnv

    Public ReadOnly Home As String = CleanHome()

    ''' <summary>The HOME that tests.runsettings gives, emptied of what earlier runs left.</summary>
    Private Function CleanHome() As String
        Dim Dir As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        If Not Dir.EndsWith("welderex-tests") Then Throw New InvalidOperationException("Run the tests with tests.runsettings, not in " & Dir)
        If IO.Directory.Exists(Dir) Then IO.Directory.Delete(Dir, True)
        IO.Directory.CreateDirectory(Dir)
        Return Dir
    End Function

    ''' <summary>Loads the add-in into a new Excel of this version, after the given settings.</summary>
    Public Function NewHost(Optional ByVal MajorVersion As Integer = 16, Optional ByVal Settings As String = "") As Host
        If Home <> "" AndAlso GetAllSettings("SmartTools", "XlAutoBackup") IsNot Nothing Then
            DeleteSetting("SmartTools", "XlAutoBackup")
        End If
        For Each Pair As String In Split(Settings, ";").Where(Function(p) p <> "")
            SaveSetting("SmartTools", "XlAutoBackup", Split(Pair, "=")(0), Split(Pair, "=")(1))
        Next
        WeldeRex.gobjAutoUpdate = Nothing
        Return New Host(MajorVersion)
    End Function

    ''' <summary>A licensed state for five users, set by the test's own call.</summary>
    Public Sub SetLicensed()
        WeldeRex.LICInfos = New WeldeRex.LICInfo With {.strSerNum = "TEST-SERIAL", .intLicType = 5}
        WeldeRex.gobjLICCheck.TooFewLICs = False
    End Sub

    ''' <summary>
    ''' Runs the action and hands each modal form that shows meanwhile to the next answer (one that
    ''' is not given closes the form). Returns the titles of the forms in the order they showed.
    ''' </summary>
    Public Function WithDialogs(ByVal Action As Action, ParamArray Answers As Action(Of Form)()) As List(Of String)
        Dim Titles As New List(Of String)
        Dim Shown As New List(Of Form)
        Dim Ticker As New Timer With {.Interval = 100}
        AddHandler Ticker.Tick,
            Sub()
                Shown.RemoveAll(Function(f) Not f.Visible)
                For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
                    If F.Visible AndAlso Not Shown.Contains(F) Then
                        Shown.Add(F)
                        Titles.Add(F.Text)
                        If Titles.Count <= Answers.Length Then Answers(Titles.Count - 1)(F) Else F.Close()
                        Exit For
                    End If
                Next
            End Sub
        Ticker.Start()
        Try
            Action()
        Finally
            Ticker.Dispose()
        End Try
        Return Titles
    End Function

    Public Function RibbonButton(ByVal Host As Host, ByVal Id As String) As AddinExpress.MSO.ADXRibbonButton
        Return Host.Addin.GetContainer().Components.OfType(Of AddinExpress.MSO.ADXRibbonButton).Single(Function(b) b.Id = Id)
    End Function

    ''' <summary>All controls of a form, nested ones included.</summary>
    Public Function AllControls(ByVal Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

End Module
