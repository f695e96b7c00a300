' Stand-in for Excel's window: opens or makes the document, starts the customization the way Office does
' (constructor, Initialize, InitializeDataBindings, FinishInitialization), shows its task pane on the right,
' and offers Save and Close.
Imports ClosedXML.Excel
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports Excel = Microsoft.Office.Interop.Excel

Public Class HostWindow
    Inherits Form
    Implements IServiceProvider

    Public ReadOnly ExcelApp As New Excel.Application()
    Public ReadOnly Document As Excel.Workbook
    Public ReadOnly Customization As CostReport_I.ThisWorkbook
    Public ReadOnly TaskPane As New Panel With {.Dock = DockStyle.Right, .Width = 300, .Visible = False}
    Private documentClosed As Boolean

    Public Sub New(documentPath As String)
        Me.Text = IO.Path.GetFileName(documentPath) & " - Excel"
        Me.Size = New Size(1100, 750)
        Dim menu As New MenuStrip()
        menu.Items.Add("Save", Nothing, Sub() SaveAll())
        menu.Items.Add("Close", Nothing, Sub() Me.Close())
        Me.Controls.Add(Me.TaskPane)
        Me.Controls.Add(menu)
        Me.ExcelApp.TaskPane = Me.TaskPane
        If Not IO.File.Exists(documentPath) Then MakeDocument(documentPath)
        Me.Document = Me.ExcelApp.Workbooks.Open(documentPath)
        Me.Customization = New CostReport_I.ThisWorkbook(New Microsoft.Office.Tools.Excel.Factory(Me.ExcelApp), Me)
        Dim entryPoint As IEntryPoint = Me.Customization
        entryPoint.Initialize()
        entryPoint.InitializeDataBindings()
        entryPoint.FinishInitialization()
    End Sub

    ''' <summary>A new document: a first, active sheet and the sheet "Resources" from Resources.tsv.</summary>
    Public Shared Sub MakeDocument(documentPath As String)
        Dim tsv = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources.tsv")
        Using book As New XLWorkbook()
            book.AddWorksheet("Sheet1").SetTabActive()
            Dim resources = book.AddWorksheet("Resources")
            Dim lines = IO.File.ReadAllLines(tsv)
            For r = 0 To lines.Length - 1
                Dim fields = lines(r).Split(ControlChars.Tab)
                For c = 0 To fields.Length - 1
                    resources.Cell(r + 1, c + 1).Value = fields(c)
                Next
            Next
            book.SaveAs(documentPath)
        End Using
    End Sub

    Private Function ProvideService(serviceType As Type) As Object Implements IServiceProvider.GetService
        If serviceType Is GetType(Excel.Workbook) Then Return Me.Document
        If serviceType Is GetType(Excel.Application) Then Return Me.ExcelApp
        Return Nothing
    End Function

    ''' <summary>Every open workbook: the document to its path, a workbook that Update added as BookN.xlsx here.</summary>
    Public Sub SaveAll()
        For Each book As Excel.Workbook In Me.ExcelApp.Workbooks.Cast(Of Excel.Workbook).ToList()
            If book.Path = "" Then
                book.SaveAs(IO.Path.GetFullPath(book.Name & ".xlsx"))
            Else
                book.Save()
            End If
        Next
    End Sub

    ''' <summary>Showing and activating the window activate the document.</summary>
    Protected Overrides Sub OnActivated(e As EventArgs)
        MyBase.OnActivated(e)
        If Not Me.documentClosed Then Me.Document.Activate()
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        Me.Document.Activate()
    End Sub

    ''' <summary>Close: the document's BeforeClose, then the customization's shutdown.</summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If Not Me.documentClosed Then
            e.Cancel = Not Me.Document.Close()
            If e.Cancel Then Return
            Me.documentClosed = True
            DirectCast(Me.Customization, IEntryPoint).OnShutdown()
        End If
        MyBase.OnFormClosing(e)
    End Sub
End Class
