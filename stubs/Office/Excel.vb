' Stand-in for Excel's object model (Microsoft.Office.Interop.Excel) over ClosedXML; no COM.
Imports ClosedXML.Excel
Imports Core = Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlFindLookIn
        xlValues = -4163
    End Enum

    Public Enum XlLookAt
        xlWhole = 1
        xlPart = 2
    End Enum

    Public Enum XlSearchOrder
        xlByRows = 1
    End Enum

    Public Enum XlSearchDirection
        xlNext = 1
    End Enum

    Public Enum XlBordersIndex
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
    End Enum

    Public Enum XlLineStyle
        xlContinuous = 1
        xlLineStyleNone = -4142
    End Enum

    Public Enum XlHAlign
        xlHAlignGeneral = 1
        xlHAlignLeft = -4131
        xlHAlignCenter = -4108
        xlHAlignRight = -4152
    End Enum

    Public Enum XlPageOrientation
        xlPortrait = 1
        xlLandscape = 2
    End Enum

    Public Enum XlSheetVisibility
        xlSheetVisible = -1
        xlSheetHidden = 0
        xlSheetVeryHidden = 2
    End Enum

    Public Class Application
        Public Sub New()
            Me.Workbooks = New Workbooks(Me)
            Me.CommandBars = New Core.CommandBars(Me)
        End Sub

        ' The host's task-pane container.
        Public Property TaskPane As Control
        Public ReadOnly Property Workbooks As Workbooks
        Public ReadOnly Property CommandBars As Core.CommandBars
        Public Property ActiveWorkbook As Workbook
        Public Property ScreenUpdating As Boolean = True
        Public Property DisplayAlerts As Boolean = True
        Public Property DisplayFormulaBar As Boolean = True

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return Me.ActiveWorkbook?.Window
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return Me.ActiveWorkbook.ActiveSheet.Columns()
            End Get
        End Property

        Public WriteOnly Property DisplayDocumentActionTaskPane As Boolean
            Set(value As Boolean)
                If Me.TaskPane IsNot Nothing Then Me.TaskPane.Visible = value
            End Set
        End Property

        Public Function CentimetersToPoints(Centimeters As Double) As Double
            Return Centimeters * 72 / 2.54
        End Function
    End Class

    Public Class Workbooks
        Implements IEnumerable

        Private ReadOnly app As Application
        Private ReadOnly list As New List(Of Workbook)
        Private added As Integer

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        ''' <summary>
        ''' Only a 1-based position works here, whereas Excel's Workbooks.Item also takes a
        ''' workbook's name.
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Integer) As Workbook
            Get
                Return list(Index - 1)
            End Get
        End Property

        Public Function Open(Filename As String) As Workbook
            Dim full = IO.Path.GetFullPath(Filename)
            Return Me.Activate(New Workbook(app, New XLWorkbook(full), full, IO.Path.GetFileName(full)))
        End Function

        ' A new workbook "BookN" with one sheet "Sheet1".
        Public Function Add() As Workbook
            added += 1
            Dim book As New XLWorkbook()
            book.Properties.Created = Now
            book.AddWorksheet("Sheet1")
            Return Me.Activate(New Workbook(app, book, "", "Book" & added))
        End Function

        Private Function Activate(wb As Workbook) As Workbook
            list.Add(wb)
            app.ActiveWorkbook = wb
            Return wb
        End Function

        Friend Sub Remove(wb As Workbook)
            list.Remove(wb)
            If app.ActiveWorkbook Is wb Then app.ActiveWorkbook = list.LastOrDefault()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly wrappers As New Dictionary(Of IXLWorksheet, Worksheet)
        Private _fullName As String

        Public Event ActivateEvent()
        Public Event BeforeSave(SaveAsUI As Boolean, ByRef Cancel As Boolean)
        Public Event BeforeClose(ByRef Cancel As Boolean)

        Friend Sub New(app As Application, book As XLWorkbook, fullName As String, name As String)
            Me.Application = app
            Me.Book = book
            _fullName = fullName
            Me.Name = name
            Me.Worksheets = New Sheets(Me)
            Me.Sheets = Me.Worksheets
            Me.Window = New Window(Me)
            Me.CustomDocumentProperties = New Core.DocumentProperties(book.CustomProperties)
        End Sub

        Public ReadOnly Property Application As Application
        Public ReadOnly Property Book As XLWorkbook
        Public ReadOnly Property Name As String
        Public ReadOnly Property Worksheets As Sheets
        Public ReadOnly Property Sheets As Sheets
        Public ReadOnly Property CustomDocumentProperties As Core.DocumentProperties
        Friend ReadOnly Property Window As Window

        ' "" until saved.
        Public ReadOnly Property Path As String
            Get
                Return If(_fullName = "", "", IO.Path.GetDirectoryName(_fullName))
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return If(_fullName = "", Me.Name, _fullName)
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return Me.Wrap(If(Me.Book.Worksheets.FirstOrDefault(Function(w) w.TabActive), Me.Book.Worksheet(1)))
            End Get
        End Property

        ''' <summary>
        ''' Only "Creation Date" is known here, and any other name gives Nothing, whereas Excel's
        ''' BuiltinDocumentProperties holds all the built-in properties.
        ''' </summary>
        Public ReadOnly Property BuiltinDocumentProperties(Name As String) As Core.DocumentProperty
            Get
                Return If(Name = "Creation Date", New Core.DocumentProperty(Name, Me.Book.Properties.Created), Nothing)
            End Get
        End Property

        Friend Function Wrap(sheet As IXLWorksheet) As Worksheet
            If Not wrappers.ContainsKey(sheet) Then wrappers(sheet) = New Worksheet(Me, sheet)
            Return wrappers(sheet)
        End Function

        Public Sub Activate()
            Me.Application.ActiveWorkbook = Me
            RaiseEvent ActivateEvent()
        End Sub

        Public Sub Save()
            Dim cancel = False
            RaiseEvent BeforeSave(False, cancel)
            If Not cancel Then Me.Book.SaveAs(Me.FullName)
        End Sub

        Public Sub SaveAs(Filename As String)
            _fullName = IO.Path.GetFullPath(Filename)
            _Name = IO.Path.GetFileName(_fullName)
            Me.Save()
        End Sub

        ''' <summary>
        ''' Here the workbook closes without asking about unsaved changes and never writes the file,
        ''' whatever DisplayAlerts holds, whereas Excel asks to save changes. The result is True
        ''' when BeforeClose left Cancel False, whereas Excel's Close returns no value.
        ''' </summary>
        Public Function Close() As Boolean
            Dim cancel = False
            RaiseEvent BeforeClose(cancel)
            If Not cancel Then Me.Application.Workbooks.Remove(Me)
            Return Not cancel
        End Function
    End Class

    Public Class Sheets
        Implements IEnumerable

        Private ReadOnly wb As Workbook

        Friend Sub New(wb As Workbook)
            Me.wb = wb
        End Sub

        ' 1-based position or name; a missing name throws.
        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                Return wb.Wrap(If(TypeOf Index Is String, wb.Book.Worksheet(CStr(Index)), wb.Book.Worksheet(CInt(Index))))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return wb.Book.Worksheets.Count
            End Get
        End Property

        ' A new sheet before the active one, made active.
        Public Function Add() As Worksheet
            Dim n = Me.Count + 1
            While wb.Book.Worksheets.Contains("Sheet" & n)
                n += 1
            End While
            Dim sheet = wb.Wrap(wb.Book.Worksheets.Add("Sheet" & n, wb.ActiveSheet.Sheet.Position))
            sheet.Activate()
            Return sheet
        End Function

        ' Over a copy: the code deletes while it walks.
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return wb.Book.Worksheets.Select(Function(w) wb.Wrap(w)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend Sub New(parent As Workbook, sheet As IXLWorksheet)
            Me.Parent = parent
            Me.Sheet = sheet
            Me.PageSetup = New PageSetup(Me)
        End Sub

        Public ReadOnly Property Parent As Workbook
        Public ReadOnly Property Sheet As IXLWorksheet
        Public ReadOnly Property PageSetup As PageSetup

        ' ClosedXML refuses what Excel does: over 31 characters, any of []:*?/\, a name in use.
        Public Property Name As String
            Get
                Return Me.Sheet.Name
            End Get
            Set(value As String)
                Me.Sheet.Name = value
            End Set
        End Property

        ''' <summary>
        ''' Read-only here, whereas Excel lets code set a sheet's Visible as well.
        ''' </summary>
        Public ReadOnly Property Visible As XlSheetVisibility
            Get
                Dim v = Me.Sheet.Visibility
                Return If(v = XLWorksheetVisibility.Visible, XlSheetVisibility.xlSheetVisible, If(v = XLWorksheetVisibility.Hidden, XlSheetVisibility.xlSheetHidden, XlSheetVisibility.xlSheetVeryHidden))
            End Get
        End Property

        Public Sub Activate()
            Me.Sheet.SetTabActive()
        End Sub

        ''' <summary>
        ''' No confirmation appears here, whereas Excel asks before deleting a sheet while
        ''' DisplayAlerts is True.
        ''' </summary>
        Public Sub Delete()
            Me.Sheet.Delete()
        End Sub

        ''' <summary>
        ''' The column must convert with CInt here, whereas Excel's Cells also accepts a column
        ''' letter such as "B".
        ''' </summary>
        Public Function Cells(Optional RowIndex As Object = Nothing, Optional ColumnIndex As Object = Nothing) As Range
            If RowIndex Is Nothing Then Return Me.Lines(Nothing, RangeMode.Cells)
            Return New Range(Me.Sheet.Cell(CInt(RowIndex), CInt(ColumnIndex)).AsRange())
        End Function

        ' An address ("A2:A100") or the rectangle spanning two ranges.
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Return Excel.Range.Area(Me.Sheet, Cell1, Cell2, 0, 0)
        End Function

        ' All columns, column n, or "A:Z".
        Public Function Columns(Optional Index As Object = Nothing) As Range
            Return Me.Lines(Index, RangeMode.Columns)
        End Function

        ' All rows, or row n.
        Public Function Rows(Optional Index As Object = Nothing) As Range
            Return Me.Lines(Index, RangeMode.Rows)
        End Function

        Private Function Lines(index As Object, mode As RangeMode) As Range
            Dim r = Me.Sheet.Range(1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber)
            If TypeOf index Is String Then
                Dim s = CStr(index)
                r = Me.Sheet.Range(If(s.Contains(":"), s, s & ":" & s))
            ElseIf index IsNot Nothing AndAlso mode = RangeMode.Rows Then
                r = Me.Sheet.Range(CInt(index), 1, CInt(index), XLHelper.MaxColumnNumber)
            ElseIf index IsNot Nothing Then
                r = Me.Sheet.Range(1, CInt(index), XLHelper.MaxRowNumber, CInt(index))
            End If
            Return New Range(r, mode)
        End Function
    End Class

    ' The workbook's window: acts on its active sheet.
    Public Class Window
        Private ReadOnly wb As Workbook

        Friend Sub New(wb As Workbook)
            Me.wb = wb
        End Sub

        Private ReadOnly Property Sheet As IXLWorksheet
            Get
                Return wb.ActiveSheet.Sheet
            End Get
        End Property

        Public WriteOnly Property DisplayGridlines As Boolean
            Set(value As Boolean)
                Me.Sheet.ShowGridLines = value
            End Set
        End Property

        Public WriteOnly Property DisplayHeadings As Boolean
            Set(value As Boolean)
                Me.Sheet.ShowRowColHeaders = value
            End Set
        End Property

        Public WriteOnly Property DisplayZeros As Boolean
            Set(value As Boolean)
                Me.Sheet.ShowZeros = value
            End Set
        End Property

        ' True freezes the rows above and the columns left of the active cell (set by Range.Select).
        Public WriteOnly Property FreezePanes As Boolean
            Set(value As Boolean)
                Dim cell = If(Me.Sheet.ActiveCell, Me.Sheet.Cell(1, 1))
                Me.Sheet.SheetView.Freeze(If(value, cell.Address.RowNumber - 1, 0), If(value, cell.Address.ColumnNumber - 1, 0))
            End Set
        End Property
    End Class

    ' Margins in points (ClosedXML's in inches).
    Public Class PageSetup
        Private ReadOnly Ps As IXLPageSetup

        Friend Sub New(sheet As Worksheet)
            Me.Ps = sheet.Sheet.PageSetup
            Me.Application = sheet.Parent.Application
        End Sub

        Public ReadOnly Property Application As Application

        Public WriteOnly Property Orientation As XlPageOrientation
            Set(value As XlPageOrientation)
                Ps.PageOrientation = If(value = XlPageOrientation.xlLandscape, ClosedXML.Excel.XLPageOrientation.Landscape, ClosedXML.Excel.XLPageOrientation.Portrait)
            End Set
        End Property

        Public WriteOnly Property BottomMargin As Double
            Set(value As Double)
                Ps.Margins.Bottom = value / 72
            End Set
        End Property

        Public WriteOnly Property LeftMargin As Double
            Set(value As Double)
                Ps.Margins.Left = value / 72
            End Set
        End Property

        Public WriteOnly Property RightMargin As Double
            Set(value As Double)
                Ps.Margins.Right = value / 72
            End Set
        End Property

        Public WriteOnly Property TopMargin As Double
            Set(value As Double)
                Ps.Margins.Top = value / 72
            End Set
        End Property

        Public WriteOnly Property HeaderMargin As Double
            Set(value As Double)
                Ps.Margins.Header = value / 72
            End Set
        End Property

        Public WriteOnly Property FooterMargin As Double
            Set(value As Double)
                Ps.Margins.Footer = value / 72
            End Set
        End Property

        Public WriteOnly Property LeftFooter As String
            Set(value As String)
                Ps.Footer.Left.Clear(XLHFOccurrence.AllPages)
                Ps.Footer.Left.AddText(value, XLHFOccurrence.AllPages)
            End Set
        End Property

        Public WriteOnly Property RightFooter As String
            Set(value As String)
                Ps.Footer.Right.Clear(XLHFOccurrence.AllPages)
                Ps.Footer.Right.AddText(value, XLHFOccurrence.AllPages)
            End Set
        End Property

        ' An address; "" clears it.
        Public WriteOnly Property PrintArea As String
            Set(value As String)
                Ps.PrintAreas.Clear()
                If value <> "" Then Ps.PrintAreas.Add(value)
            End Set
        End Property

        ' A percentage, or False: fit to FitToPagesWide x FitToPagesTall.
        Public WriteOnly Property Zoom As Object
            Set(value As Object)
                ' Here any Boolean, True as well, sets a fit of one page wide by one page tall and
                ' overwrites what FitToPagesWide and FitToPagesTall held, so Zoom must be set
                ' before them. In Excel, Zoom = False keeps those counts.
                If TypeOf value Is Boolean Then Ps.FitToPages(1, 1) Else Ps.AdjustTo(CInt(value))
            End Set
        End Property

        ''' <summary>
        ''' Takes only a count here, whereas Excel also accepts False so that only the pages-tall
        ''' count limits the scaling.
        ''' </summary>
        Public WriteOnly Property FitToPagesWide As Integer
            Set(value As Integer)
                Ps.PagesWide = value
            End Set
        End Property

        Public WriteOnly Property FitToPagesTall As Integer
            Set(value As Integer)
                Ps.PagesTall = value
            End Set
        End Property
    End Class

End Namespace
