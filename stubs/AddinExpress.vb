' Stand-in for Add-in Express (AddinExpress.MSO), the framework between Office and the add-in module.
' It holds the types and members that the module uses, and does the framework's work for them:
' components add themselves to their container; the host's connect, startup-complete and
' begin-shutdown calls raise the module's events; the ribbon XML is built from the tab, group and
' control tree and passed through OnRibbonBeforeLoad; the host's ribbon, backstage and command bar
' callbacks raise the controls' events; ADXExcelAppEvents forwards the Excel stand-in's events while
' connected; ADXRegister/ADXUnregister write and delete the add-in's Office registration.
Imports System.Runtime.InteropServices
Imports System.Xml.Linq
Imports Microsoft.Win32
Imports Excel = Microsoft.Office.Interop.Excel

Namespace AddinExpress.MSO
    Public Enum ADXOfficeHostApp
        ohaExcel = 2
    End Enum

    Public Enum ADXHostBitness
        bit32
        bit64
    End Enum

    Public Enum ADXRibbons
        msrExcelWorkbook = 1
    End Enum

    Public Enum ADXRibbonXControlSize
        Regular
        Large
    End Enum

    Public Enum ADXMsoButtonStyle
        msoButtonIconAndCaption = 3
    End Enum

    Public Interface IRibbonUI
        ''' <summary>
        ''' Only Invalidate is declared in this stub, whereas Office's IRibbonUI also has
        ''' InvalidateControl and ActivateTab.
        ''' </summary>
        Sub Invalidate()
    End Interface

    Public Interface IRibbonControl
        ReadOnly Property Id As String
    End Interface

    Public Class ADXRibbonBeforeLoadEventArgs
        Inherits EventArgs
        Public Property Xml As String
    End Class

    Public Class ADXHostBeforeActionEventArgs
        Inherits EventArgs
        Public Property HostObject As Object
        Public Property Cancel As Boolean
    End Class

    Public Class ADXHostBeforeSaveEventArgs
        Inherits ADXHostBeforeActionEventArgs
        Public Property SaveAsUI As Boolean
    End Class

    Public MustInherit Class ADXAddinModule
        Inherits Component

        Public Event AddinInitialize As EventHandler
        Public Event AddinStartupComplete As EventHandler
        Public Event AddinBeginShutdown As EventHandler
        Public Event OnRibbonBeforeLoad(ByVal sender As Object, ByVal e As ADXRibbonBeforeLoadEventArgs)
        Public Event OnRibbonLoaded(ByVal sender As Object, ByVal ribbon As IRibbonUI)

        Public Property [Namespace] As String
        Public Property SupportedApps As ADXOfficeHostApp
        Public ReadOnly Property HostApplication As Object
        Public ReadOnly Property HostMajorVersion As Integer
        Public ReadOnly Property HostBitness As ADXHostBitness = If(Environment.Is64BitProcess, ADXHostBitness.bit64, ADXHostBitness.bit32)

        Public MustOverride Function GetContainer() As IContainer

        ''' <summary>
        ''' This is empty in this stub. In Add-in Express it removes the command bar controls that
        ''' the add-in created in the host.
        ''' </summary>
        Public Overridable Sub UninstallControls()
        End Sub

        Private Function Parts(Of T)() As IEnumerable(Of T)
            Return GetContainer().Components.OfType(Of T)()
        End Function

        ' ---- What the host (Office) calls ----

        Public Sub OnConnection(ByVal Application As Object)
            _HostApplication = Application
            _HostMajorVersion = CInt(Val(Application.Version))
            For Each Events As ADXExcelAppEvents In Parts(Of ADXExcelAppEvents)()
                Events.Connect(CType(Application, Excel._Application))
            Next
            RaiseEvent AddinInitialize(Me, EventArgs.Empty)
        End Sub

        Public Sub OnStartupComplete()
            RaiseEvent AddinStartupComplete(Me, EventArgs.Empty)
        End Sub

        Public Sub OnBeginShutdown()
            RaiseEvent AddinBeginShutdown(Me, EventArgs.Empty)
            For Each Events As ADXExcelAppEvents In Parts(Of ADXExcelAppEvents)()
                Events.Disconnect()
            Next
        End Sub

        ''' <summary>The ribbon XML of the controls as they now stand, after OnRibbonBeforeLoad.</summary>
        Public Function GetCustomUI() As String
            Dim ns As XNamespace = "http://schemas.microsoft.com/office/2009/07/customui"
            Dim Tabs As New XElement(ns + "tabs", From Tab In Parts(Of ADXRibbonTab)() Select Tab.ToXml(ns, False))
            Dim Backstage As New XElement(ns + "backstage", From View In Parts(Of ADXBackstageView)()
                                                             From Item As ADXRibbonControl In View.Controls Select Item.ToXml(ns, False))
            Dim Root As New XElement(ns + "customUI", New XAttribute(XNamespace.Xmlns + "shared", [Namespace]),
                                     New XElement(ns + "ribbon", Tabs), Backstage)
            Dim e As New ADXRibbonBeforeLoadEventArgs With {.Xml = Root.ToString}
            RaiseEvent OnRibbonBeforeLoad(Me, e)
            Return e.Xml
        End Function

        Public Sub RibbonLoad(ByVal Ribbon As IRibbonUI)
            RaiseEvent OnRibbonLoaded(Me, Ribbon)
        End Sub

        ''' <summary>A click on the ribbon control with this Id; False where there is none.</summary>
        Public Function RibbonClick(ByVal Id As String) As Boolean
            Dim Control As ADXRibbonControl = Parts(Of ADXRibbonControl)().FirstOrDefault(Function(c) c.Id = Id)
            If Control Is Nothing Then Return False
            Control.RaiseOnClick()
            Return True
        End Function

        Public Sub BackstageShow()
            For Each View As ADXBackstageView In Parts(Of ADXBackstageView)()
                View.RaiseShow()
            Next
        End Sub

        Public Sub BackstageHide()
            For Each View As ADXBackstageView In Parts(Of ADXBackstageView)()
                View.RaiseHide()
            Next
        End Sub

        ''' <summary>The command bar menus as they now stand: the visible popups and buttons.</summary>
        Public Function GetCommandBars() As String
            Return New XElement("commandBars", From Menu In Parts(Of ADXMainMenu)() Select Menu.ToXml()).ToString
        End Function

        ''' <summary>A click on the visible command bar button with this caption; False where there is none.</summary>
        Public Function CommandBarClick(ByVal Caption As String) As Boolean
            For Each Menu As ADXMainMenu In Parts(Of ADXMainMenu)()
                Dim Button As ADXCommandBarButton = Menu.VisibleButtons().FirstOrDefault(Function(b) b.Caption = Caption)
                If Button IsNot Nothing Then
                    Button.RaiseClick()
                    Return True
                End If
            Next
            Return False
        End Function

        ' ---- Registration, as regasm calls the module's register functions ----

        Private Shared Function AddinKey(ByVal t As Type) As String
            Dim ProgId As ProgIdAttribute = CType(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute)), ProgIdAttribute)
            Return "Software\Microsoft\Office\Excel\Addins\" & ProgId.Value
        End Function

        Public Shared Sub ADXRegister(ByVal t As Type)
            Using Key As RegistryKey = Registry.CurrentUser.CreateSubKey(AddinKey(t))
                Key.SetValue("FriendlyName", t.FullName)
                Key.SetValue("LoadBehavior", 3, RegistryValueKind.DWord)
            End Using
        End Sub

        Public Shared Sub ADXUnregister(ByVal t As Type)
            Registry.CurrentUser.DeleteSubKeyTree(AddinKey(t), False)
        End Sub
    End Class

    ''' <summary>A part of the module that adds itself to the container it is created with.</summary>
    Public MustInherit Class ADXComponent
        Inherits Component

        Public Sub New(ByVal Container As IContainer)
            Container.Add(Me)
        End Sub

        Public Property Caption As String
        Public Property ImageTransparentColor As Color
        Public ReadOnly Property Controls As New List(Of ADXComponent)
    End Class

    ' ---- Ribbon ----

    Public MustInherit Class ADXRibbonControl
        Inherits ADXComponent
        Implements IRibbonControl

        Public Event OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean)

        Protected Sub New(ByVal Container As IContainer, ByVal Tag As String)
            MyBase.New(Container)
            Me.Tag = Tag
        End Sub

        Private ReadOnly Tag As String
        Public Property Id As String Implements IRibbonControl.Id
        Public Property IdMso As String
        Public Property Ribbons As ADXRibbons
        Public Property [Shared] As Boolean
        Public Property Glyph As Image
        Public Property Size As ADXRibbonXControlSize

        ''' <summary>
        ''' This is empty in this stub, so nothing is refreshed. In Add-in Express, invalidating a
        ''' control makes Office query its properties and callbacks again.
        ''' </summary>
        Public Sub Invalidate()
        End Sub

        Friend Sub RaiseOnClick()
            RaiseEvent OnClick(Me, Me, False)
        End Sub

        Friend Function ToXml(ByVal ns As XNamespace, ByVal InGroup As Boolean) As XElement
            Dim Element As New XElement(ns + Tag)
            If IdMso <> "" Then Element.Add(New XAttribute("idMso", IdMso))
            If Id <> "" Then Element.Add(New XAttribute(If([Shared], "idQ", "id"), If([Shared], "shared:", "") & Id))
            If Caption <> "" Then Element.Add(New XAttribute("label", Caption))
            If InGroup Then
                Element.Add(New XAttribute("size", If(Size = ADXRibbonXControlSize.Large, "large", "normal")))
            End If
            If Glyph IsNot Nothing Then Element.Add(New XAttribute("getImage", "GetImage"))
            Element.Add(From Child As ADXRibbonControl In Controls Select Child.ToXml(ns, TypeOf Me Is ADXRibbonGroup))
            Return Element
        End Function
    End Class

    Public Class ADXRibbonTab
        Inherits ADXRibbonControl
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container, "tab")
        End Sub
    End Class

    Public Class ADXRibbonGroup
        Inherits ADXRibbonControl
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container, "group")
        End Sub
    End Class

    Public Class ADXRibbonButton
        Inherits ADXRibbonControl
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container, "button")
        End Sub
    End Class

    Public Class ADXRibbonSplitButton
        Inherits ADXRibbonControl
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container, "splitButton")
        End Sub
    End Class

    Public Class ADXRibbonMenu
        Inherits ADXRibbonControl
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container, "menu")
        End Sub
    End Class

    Public Class ADXRibbonMenuSeparator
        Inherits ADXRibbonControl
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container, "menuSeparator")
        End Sub
    End Class

    Public Class ADXBackstageTab
        Inherits ADXRibbonControl
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container, "tab")
        End Sub
    End Class

    Public Class ADXBackstageView
        Inherits ADXRibbonControl

        Public Event OnShow(ByVal sender As Object, ByVal context As Object)
        Public Event OnHide(ByVal sender As Object, ByVal context As Object)

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container, "backstage")
        End Sub

        Friend Sub RaiseShow()
            RaiseEvent OnShow(Me, Nothing)
        End Sub

        Friend Sub RaiseHide()
            RaiseEvent OnHide(Me, Nothing)
        End Sub
    End Class

    ' ---- Command bars (Office 2003 style menus) ----

    Public MustInherit Class ADXCommandBarControl
        Inherits ADXComponent

        Protected Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Public Property ControlTag As String
        Public Property Temporary As Boolean
        Public Property UpdateCounter As Integer
        Public Property Visible As Boolean = True

        Friend Function VisibleButtons() As IEnumerable(Of ADXCommandBarButton)
            If Not Visible Then Return {}
            If TypeOf Me Is ADXCommandBarButton Then Return {CType(Me, ADXCommandBarButton)}
            Return Controls.Cast(Of ADXCommandBarControl).SelectMany(Function(c) c.VisibleButtons())
        End Function

        Friend Function ToXml() As XElement
            Return New XElement(Me.GetType.Name, New XAttribute("caption", If(Caption, "")), New XAttribute("visible", Visible),
                                From Child As ADXCommandBarControl In Controls Where Visible Select Element = Child.ToXml())
        End Function
    End Class

    Public Class ADXMainMenu
        Inherits ADXCommandBarControl

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Public Property CommandBarTag As String
        Public Property SupportedApp As ADXOfficeHostApp
        Public Property SupportedApps As ADXOfficeHostApp
    End Class

    Public Class ADXCommandBarPopup
        Inherits ADXCommandBarControl

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Public Property BeforeID As Integer
    End Class

    Public Class ADXCommandBarButton
        Inherits ADXCommandBarControl

        Public Event Click(ByVal sender As Object)

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Public Property FaceID As Integer
        Public Property Style As ADXMsoButtonStyle

        Friend Sub RaiseClick()
            RaiseEvent Click(Me)
        End Sub
    End Class

    ' ---- Excel application events ----

    ''' <summary>Forwards the Excel stand-in's application events while the module is connected.</summary>
    Public Class ADXExcelAppEvents
        Inherits Component

        Public Event WorkbookBeforeSave(ByVal sender As Object, ByVal e As ADXHostBeforeSaveEventArgs)
        Public Event WorkbookBeforePrint(ByVal sender As Object, ByVal e As ADXHostBeforeActionEventArgs)
        Public Event WindowActivate(ByVal sender As Object, ByVal hostObj As Object, ByVal window As Object)

        Private WithEvents App As Excel._Application

        Public Sub New(ByVal Container As IContainer)
            Container.Add(Me)
        End Sub

        Friend Sub Connect(ByVal Application As Excel._Application)
            App = Application
        End Sub

        Friend Sub Disconnect()
            App = Nothing
        End Sub

        Private Sub App_WorkbookBeforeSave(ByVal Wb As Excel.Workbook, ByVal SaveAsUI As Boolean, ByRef Cancel As Boolean) Handles App.WorkbookBeforeSave
            Dim e As New ADXHostBeforeSaveEventArgs With {.HostObject = Wb, .SaveAsUI = SaveAsUI, .Cancel = Cancel}
            RaiseEvent WorkbookBeforeSave(Me, e)
            Cancel = e.Cancel
        End Sub

        Private Sub App_WorkbookBeforePrint(ByVal Wb As Excel.Workbook, ByRef Cancel As Boolean) Handles App.WorkbookBeforePrint
            Dim e As New ADXHostBeforeActionEventArgs With {.HostObject = Wb, .Cancel = Cancel}
            RaiseEvent WorkbookBeforePrint(Me, e)
            Cancel = e.Cancel
        End Sub

        Private Sub App_WindowActivate(ByVal Wb As Excel.Workbook, ByVal Wn As Excel.Window) Handles App.WindowActivate
            RaiseEvent WindowActivate(Me, Wb, Wn)
        End Sub
    End Class
End Namespace
