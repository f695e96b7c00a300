' Stand-in for the VSTO runtime (Microsoft.Office.Tools, Microsoft.Office.Tools.Excel,
' Microsoft.VisualStudio.Tools.Applications.Runtime) over the Excel stand-in; no COM.
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports XL = Microsoft.Office.Interop.Excel

Namespace Microsoft.VisualStudio.Tools.Applications.Runtime

    ' What the host calls, in this order, then OnShutdown on close.
    Public Interface IEntryPoint
        Sub Initialize()
        Sub InitializeDataBindings()
        Sub FinishInitialization()
        Sub OnShutdown()
    End Interface

    ' The document's cached data; there is none here.
    Public Interface IDataHost
        ReadOnly Property IsCacheInitialized As Boolean
        Sub FillCachedData(hostItem As Object)
        Sub StartCaching(hostItem As Object, memberName As String)
        Sub StopCaching(hostItem As Object, memberName As String)
        Function IsCached(hostItem As Object, memberName As String) As Boolean
        Function NeedsFill(hostItem As Object, memberName As String) As Boolean
    End Interface

    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class StartupObjectAttribute
        Inherits Attribute

        Public Sub New(index As Integer)
            Me.Index = index
        End Sub

        Public ReadOnly Property Index As Integer
    End Class

End Namespace

Namespace Microsoft.Office.Tools

    Public Class ActionsPane
        Inherits UserControl

        Public Sub BeginInit()
            Me.SuspendLayout()
        End Sub

        Public Sub EndInit()
            Me.ResumeLayout()
        End Sub
    End Class

End Namespace

Namespace Microsoft.Office.Tools.Excel

    Public Class Factory
        Public Sub New(application As XL.Application)
            Me.Application = application
        End Sub

        Public ReadOnly Property Application As XL.Application

        ' A new pane, docked into the application's task pane when there is one.
        Public Function CreateActionsPane(container As Object, component As Object, primaryCookie As String, identifier As String, hostItem As Object) As ActionsPane
            Dim pane As New ActionsPane() With {.Name = identifier, .Dock = DockStyle.Fill}
            If Me.Application.TaskPane IsNot Nothing Then Me.Application.TaskPane.Controls.Add(pane)
            Return pane
        End Function
    End Class

    ' The customization's base: its document is the Excel.Workbook the service provider gives.
    Public Class WorkbookBase
        Implements IEntryPoint

        Private WithEvents document As XL.Workbook

        ''' <summary>
        ''' Only Startup is offered here; VSTO's workbook also has a Shutdown event.
        ''' </summary>
        Public Event Startup As EventHandler
        Public Event ActivateEvent()
        Public Event BeforeClose(ByRef Cancel As Boolean)
        Public Event BeforeSave(SaveAsUI As Boolean, ByRef Cancel As Boolean)

        Public Sub New(factory As Factory, serviceProvider As IServiceProvider, primaryCookie As String, identifier As String)
            Me.document = CType(serviceProvider.GetService(GetType(XL.Workbook)), XL.Workbook)
        End Sub

        Public ReadOnly Property Application As XL.Application
            Get
                Return document.Application
            End Get
        End Property

        Public ReadOnly Property Worksheets As XL.Sheets
            Get
                Return document.Worksheets
            End Get
        End Property

        Public ReadOnly Property CustomDocumentProperties As Microsoft.Office.Core.DocumentProperties
            Get
                Return document.CustomDocumentProperties
            End Get
        End Property

        Protected ReadOnly Property DataHost As IDataHost
            Get
                ' Always Nothing here, where VSTO supplies a data host for the document.
                Return Nothing
            End Get
        End Property

        Protected Overridable Sub Initialize() Implements IEntryPoint.Initialize
        End Sub

        Protected Overridable Sub InitializeDataBindings() Implements IEntryPoint.InitializeDataBindings
        End Sub

        Protected Overridable Sub FinishInitialization() Implements IEntryPoint.FinishInitialization
            Me.OnStartup()
        End Sub

        Protected Overridable Sub OnShutdown() Implements IEntryPoint.OnShutdown
        End Sub

        Protected Overridable Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Protected Sub BeginInit()
        End Sub

        Protected Sub EndInit()
        End Sub

        ' The application for "Application".
        Protected Function GetHostItem(Of T)(primaryType As Type, primaryCookie As String) As T
            If primaryCookie = "Application" Then Return CType(CObj(Me.Application), T)
            Return Nothing
        End Function

        Private Sub document_ActivateEvent() Handles document.ActivateEvent
            RaiseEvent ActivateEvent()
        End Sub

        Private Sub document_BeforeClose(ByRef Cancel As Boolean) Handles document.BeforeClose
            RaiseEvent BeforeClose(Cancel)
        End Sub

        Private Sub document_BeforeSave(SaveAsUI As Boolean, ByRef Cancel As Boolean) Handles document.BeforeSave
            RaiseEvent BeforeSave(SaveAsUI, Cancel)
        End Sub
    End Class

End Namespace
