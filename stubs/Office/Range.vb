' Stand-in for Excel's Range, Font and Border (Microsoft.Office.Interop.Excel) over ClosedXML; no COM.
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Friend Enum RangeMode
        Cells
        Rows
        Columns
    End Enum

    ' A live ClosedXML range: inserted and deleted rows and columns move and resize it.
    Public Class Range
        Private ReadOnly mode As RangeMode
        Private ReadOnly Ws As IXLWorksheet

        Friend Sub New(source As IXLRange, Optional mode As RangeMode = RangeMode.Cells)
            Me.Source = source
            Me.mode = mode
            Me.Ws = source.Worksheet
        End Sub

        Public ReadOnly Property Source As IXLRange

        Public ReadOnly Property Row As Integer
            Get
                Return Me.Source.RangeAddress.FirstAddress.RowNumber
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return Me.Source.RangeAddress.FirstAddress.ColumnNumber
            End Get
        End Property

        ' The cells; on Rows or Columns, the rows or the columns.
        Public ReadOnly Property Count As Integer
            Get
                Return If(mode = RangeMode.Columns, 1, Me.Source.RowCount()) * If(mode = RangeMode.Rows, 1, Me.Source.ColumnCount())
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me.Source, RangeMode.Rows)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me.Source, RangeMode.Columns)
            End Get
        End Property

        ' Without arguments the range itself, else as Item.
        Public Function Cells(Optional RowIndex As Object = Nothing, Optional ColumnIndex As Object = Nothing) As Range
            If RowIndex Is Nothing Then Return New Range(Me.Source)
            ' With only RowIndex given, ColumnIndex converts to 0 and the cell one column left of
            ' the range is returned, whereas Excel counts a single index through the range's
            ' cells.
            Return Me.Item(CInt(RowIndex), CInt(ColumnIndex))
        End Function

        ' The cell relative to the first cell.
        Public ReadOnly Property Item(RowIndex As Integer, ColumnIndex As Integer) As Range
            Get
                Return New Range(Ws.Cell(Me.Row + RowIndex - 1, Me.Column + ColumnIndex - 1).AsRange())
            End Get
        End Property

        ' Relative to the first cell: the corners' rows and columns are offsets.
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Return Area(Ws, Cell1, Cell2, Me.Row - 1, Me.Column - 1)
        End Function

        Friend Shared Function Area(ws As IXLWorksheet, cell1 As Object, cell2 As Object, rowOffset As Integer, columnOffset As Integer) As Range
            Dim a = Address(ws, cell1), b = Address(ws, If(cell2, cell1))
            Return New Range(ws.Range(Math.Min(a.FirstAddress.RowNumber, b.FirstAddress.RowNumber) + rowOffset,
                                      Math.Min(a.FirstAddress.ColumnNumber, b.FirstAddress.ColumnNumber) + columnOffset,
                                      Math.Max(a.LastAddress.RowNumber, b.LastAddress.RowNumber) + rowOffset,
                                      Math.Max(a.LastAddress.ColumnNumber, b.LastAddress.ColumnNumber) + columnOffset))
        End Function

        Private Shared Function Address(ws As IXLWorksheet, cell As Object) As IXLRangeAddress
            Return If(TypeOf cell Is Range, DirectCast(cell, Range).Source, ws.Range(CStr(cell))).RangeAddress
        End Function

        ' Read: the first cell, a number as Double, text as String, empty as Nothing.
        ' Write: one value into every cell, or a 2-D array cell by cell; Nothing or "" clears.
        Public Property Value(Optional RangeValueDataType As Object = Nothing) As Object
            Get
                ' Only the first cell is read even for a larger range, where Excel returns a 2-D
                ' array of all its cells.
                Dim v = Me.Source.FirstCell().Value
                If v.IsNumber Then Return v.GetNumber()
                If v.IsBoolean Then Return v.GetBoolean()
                If v.IsDateTime Then Return v.GetDateTime()
                Dim text = v.ToString()
                Return If(text = "", Nothing, text)
            End Get
            Set(value As Object)
                Dim values = TryCast(value, Array)
                If values Is Nothing OrElse values.Rank <> 2 Then
                    For Each cell In Me.Source.Cells()
                        Put(cell, value)
                    Next
                    Return
                End If
                ' Cells beyond the array's size keep their contents here, whereas Excel fills them
                ' with #N/A.
                For i = 0 To Math.Min(values.GetLength(0), Me.Source.RowCount()) - 1
                    For j = 0 To Math.Min(values.GetLength(1), Me.Source.ColumnCount()) - 1
                        Put(Me.Source.Cell(i + 1, j + 1), values.GetValue(i + values.GetLowerBound(0), j + values.GetLowerBound(1)))
                    Next
                Next
            End Set
        End Property

        Private Shared Sub Put(cell As IXLCell, value As Object)
            If value Is Nothing OrElse value.Equals("") Then
                cell.Clear(XLClearOptions.Contents)
            Else
                cell.Value = XLCellValue.FromObject(value)
            End If
        End Sub

        Public WriteOnly Property FormulaR1C1 As String
            Set(value As String)
                Me.Source.FormulaR1C1 = value
            End Set
        End Property

        Public WriteOnly Property NumberFormat As String
            Set(value As String)
                Me.Source.Style.NumberFormat.Format = value
            End Set
        End Property

        Public WriteOnly Property HorizontalAlignment As XlHAlign
            Set(value As XlHAlign)
                ' Justify, fill and Excel's other alignments all fall back to General here.
                Me.Source.Style.Alignment.Horizontal = If(value = XlHAlign.xlHAlignLeft, XLAlignmentHorizontalValues.Left,
                    If(value = XlHAlign.xlHAlignCenter, XLAlignmentHorizontalValues.Center,
                    If(value = XlHAlign.xlHAlignRight, XLAlignmentHorizontalValues.Right, XLAlignmentHorizontalValues.General)))
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me.Source)
            End Get
        End Property

        Public ReadOnly Property Borders(Index As XlBordersIndex) As Border
            Get
                Return New Border(Me.Source, Index)
            End Get
        End Property

        Public Property ColumnWidth As Double
            Get
                Return Ws.Column(Me.Column).Width
            End Get
            Set(value As Double)
                Ws.Columns(Me.Column, Me.Source.RangeAddress.LastAddress.ColumnNumber).Width = value
            End Set
        End Property

        Public WriteOnly Property RowHeight As Double
            Set(value As Double)
                Ws.Rows(Me.Row, Me.Source.RangeAddress.LastAddress.RowNumber).Height = value
            End Set
        End Property

        Public Sub Merge()
            Me.Source.Merge()
        End Sub

        Public Sub Clear()
            Me.Source.Clear()
        End Sub

        ' Entire rows or columns are removed; other cells shift up.
        Public Sub Delete()
            Dim a = Me.Source.RangeAddress
            If Me.Source.IsEntireRow() Then
                Ws.Rows(a.FirstAddress.RowNumber, a.LastAddress.RowNumber).Delete()
            ElseIf Me.Source.IsEntireColumn() Then
                Ws.Columns(a.FirstAddress.ColumnNumber, a.LastAddress.ColumnNumber).Delete()
            Else
                ' Excel chooses the shift direction from the range's shape when none is given;
                ' this stub never shifts cells left.
                Me.Source.Delete(XLShiftDeletedCells.ShiftCellsUp)
            End If
        End Sub

        ' Entire columns or rows are inserted before; other cells shift down.
        Public Sub Insert()
            If Me.Source.IsEntireColumn() Then
                Ws.Column(Me.Column).InsertColumnsBefore(Me.Source.ColumnCount())
            ElseIf Me.Source.IsEntireRow() Then
                Ws.Row(Me.Row).InsertRowsAbove(Me.Source.RowCount())
            Else
                Me.Source.InsertRowsAbove(Me.Source.RowCount())
            End If
        End Sub

        ' The sheet's selection; its first cell becomes the active cell.
        Public Sub [Select]()
            Ws.SelectedRanges.RemoveAll()
            Me.Source.Select()
            Ws.ActiveCell = Me.Source.FirstCell()
        End Sub

        Public Sub AutoFit()
            Dim last = Math.Min(Me.Source.RangeAddress.LastAddress.ColumnNumber, If(Ws.LastColumnUsed()?.ColumnNumber(), 0))
            If last >= Me.Column Then Ws.Columns(Me.Column, last).AdjustToContents()
        End Sub

        ' The first cell by rows (after After, wrapping) whose value is What or holds it, with or without case; or Nothing.
        Public Function Find(What As Object, Optional After As Range = Nothing, Optional LookIn As XlFindLookIn = XlFindLookIn.xlValues,
                             Optional LookAt As XlLookAt = XlLookAt.xlPart, Optional SearchOrder As XlSearchOrder = XlSearchOrder.xlByRows,
                             Optional SearchDirection As XlSearchDirection = XlSearchDirection.xlNext, Optional MatchCase As Boolean = False) As Range
            ' LookIn, SearchOrder and SearchDirection are ignored, and with no After the range's
            ' first cell can be the first hit, whereas Excel starts after the top-left cell and
            ' searches it last.
            Dim comparison = If(MatchCase, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            ' A cell's place in the search by rows.
            Dim place = Function(row As Integer, column As Integer) CLng(row) * 16385 + column
            Dim hits = Me.Source.CellsUsed().Where(
                Function(cell)
                    Dim s = cell.GetFormattedString()
                    Return If(LookAt = XlLookAt.xlWhole, String.Equals(s, CStr(What), comparison), s.IndexOf(CStr(What), comparison) >= 0)
                End Function).OrderBy(Function(cell) place(cell.Address.RowNumber, cell.Address.ColumnNumber)).ToList()
            If hits.Count = 0 Then Return Nothing
            Dim start = If(After Is Nothing, 0, place(After.Row, After.Column))
            Return New Range(If(hits.FirstOrDefault(Function(cell) place(cell.Address.RowNumber, cell.Address.ColumnNumber) > start), hits(0)).AsRange())
        End Function
    End Class

    Public Class Font
        Private ReadOnly source As IXLRange

        Friend Sub New(source As IXLRange)
            Me.source = source
        End Sub

        Public WriteOnly Property Bold As Boolean
            Set(value As Boolean)
                source.Style.Font.Bold = value
            End Set
        End Property

        Public WriteOnly Property Size As Double
            Set(value As Double)
                source.Style.Font.FontSize = value
            End Set
        End Property
    End Class

    ' One outer edge of a range; xlContinuous is a thin line.
    Public Class Border
        Private ReadOnly source As IXLRange
        Private ReadOnly index As XlBordersIndex

        Friend Sub New(source As IXLRange, index As XlBordersIndex)
            Me.source = source
            Me.index = index
        End Sub

        Public WriteOnly Property LineStyle As XlLineStyle
            Set(value As XlLineStyle)
                ' Any line style but xlContinuous removes the edge here, and every index other
                ' than the three named edges, inside and diagonal ones included, sets the right
                ' edge, unlike Excel.
                Dim style = If(value = XlLineStyle.xlContinuous, XLBorderStyleValues.Thin, XLBorderStyleValues.None)
                Select Case index
                    Case XlBordersIndex.xlEdgeLeft : source.FirstColumn().Style.Border.LeftBorder = style
                    Case XlBordersIndex.xlEdgeTop : source.FirstRow().Style.Border.TopBorder = style
                    Case XlBordersIndex.xlEdgeBottom : source.LastRow().Style.Border.BottomBorder = style
                    Case Else : source.LastColumn().Style.Border.RightBorder = style
                End Select
            End Set
        End Property
    End Class

End Namespace
