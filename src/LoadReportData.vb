' Builds an Excel report in the given workbook from Obolus business data, with one worksheet for
' each design node. LoadData stores the client, year, BAB, design view, nodes, selected BABs and
' selected diffs in fields, then calls LoadSheet, which runs everything else from those fields.
' For each node, LoadSheet writes the header and the BAB amounts from row 9. It then inserts the
' diff columns with their formulas, optionally drops empty rows, and formats the sheet, sets up
' printing and draws an info box. All texts come from LoadResource, which looks keys up in the
' resource worksheet in the user's language. Workbook must be set before LoadData, or the call
' does nothing, and WsResource must be set, or every text is empty.
Imports Microsoft.Office.Interop
Imports Ixtelix.Obolus.Api
Imports Ixtelix.Obolus.Controls
Imports Wb = Microsoft.Office.Interop.Excel.Workbook
Imports Ws = Microsoft.Office.Interop.Excel.Worksheet
Imports Rng = Microsoft.Office.Interop.Excel.Range

Partial Friend Class LoadReportData
#Region " Properties "
    ''' <summary>
    ''' Target of the report; LoadData does nothing while this is Nothing, and every sheet operation
    ''' in LoadSheet goes through it.
    ''' </summary>
    Friend Property Workbook As Wb
        Get
            Return _workbook
        End Get
        Set(value As Wb)
            _workbook = value
        End Set
    End Property
    ''' <summary>
    ''' Text table read by LoadResource: keys in A2:A100, then English in column B, German in C and
    ''' French in D.
    ''' </summary>
    Friend Property WsResource() As Ws
        Get
            Return _wsResource
        End Get
        Set(value As Ws)
            _wsResource = value
        End Set
    End Property
    Public Property Ws() As Ws
        Get
            Return _ws
        End Get
        Set(value As Ws)
            _ws = value
        End Set
    End Property
#End Region
#Region " Eigener Zugriff "
    ''' <summary>
    ''' Used by LoadNumbers to switch the current business year while it searches for each BAB.
    ''' </summary>
    Private ReadOnly Property oboApp() As Ixtelix.Obolus.Api.Application
        Get
            Return _oboApp
        End Get
    End Property
#End Region
#Region " Events "
    ''' <summary>
    ''' LoadingData is raised before the fields are set and LoadedData after LoadSheet returns;
    ''' LoadSheet handles its own exceptions, so LoadedData follows a failed load too.
    ''' </summary>
    Friend Event LoadingData As EventHandler
    Friend Event LoadedData As EventHandler
#End Region
#Region "_LoadData"
    Friend Sub LoadData(app As Ixtelix.Obolus.Api.Application, client As Client, businessYear As BusinessYear, bab As Bab, designView As DesignView, desNds As DesignNodes, selectedBabs As BabViewModels,
                        selectedDiffs As Ixtelix.Obolus.Controls.DiffDefinitions, updateCheckBoxChecked As Boolean)
        If Workbook IsNot Nothing Then
            'Report des Aktiven Klienten laden
            RaiseEvent LoadingData(Me, EventArgs.Empty)
            ' The arguments live only in these fields from here on; LoadSheet and every helper
            ' read them from there instead of taking parameters.
            _oboApp = app
            _client = client
            _businessYear = businessYear
            _bab = bab
            _designView = designView
            _desNds = desNds
            _selectedBabs = selectedBabs
            _selectedDiffs = selectedDiffs
            _updateCheckBoxChecked = updateCheckBoxChecked
            LoadSheet()
            RaiseEvent LoadedData(Me, EventArgs.Empty)
        End If
    End Sub
#End Region

#Region "LoadSheet"
    Private Sub LoadSheet()
        Try
            ' All of these must be set; otherwise a message is shown and the workbook is left
            ' unchanged.
            If _client IsNot Nothing And _businessYear IsNot Nothing And _bab IsNot Nothing And _designView IsNot Nothing And _desNds IsNot Nothing And _selectedBabs IsNot Nothing And
               _selectedDiffs IsNot Nothing Then
                Workbook.Application.ScreenUpdating = False
                ' Last data row: data starts in row 9, so 20 design rows fill rows 9 to 28 and
                ' lRow is 28. The diff formulas and the percent format run down to it.
                Dim lRow As Integer = _designView.Rows.Count + 8
                ' Removes old report sheets except "Resources", with alerts off so Excel asks for
                ' no confirmation, and stops as soon as two sheets remain.
                If Workbook.Worksheets.Count > 2 Then
                    Workbook.Application.DisplayAlerts = False
                    For Each cWorksheet As Ws In Workbook.Worksheets
                        If cWorksheet.Name <> "Resources" Then
                            cWorksheet.Delete()
                        End If
                        If Workbook.Worksheets.Count <= 2 Then
                            Exit For
                        End If
                    Next
                    Workbook.Application.DisplayAlerts = True
                End If

                Dim tmpWs As Ws
                For i As Integer = 0 To _desNds.Count - 1 Step 1
                    Dim wsName As String = _desNds.Item(i).Id & "-" & _desNds.Item(i).Name
                    ' The first node reuses the first worksheet and each later node gets a new
                    ' one; the sheet is named "Id-Name".
                    If i = 0 Then
                        tmpWs = CType(Workbook.Worksheets(1), Ws)
                    Else
                        tmpWs = CType(Workbook.Worksheets.Add, Ws)
                    End If
                    tmpWs.Name = wsName
                    ' Clearing A:Z removes the previous report's values and formats from a reused
                    ' sheet.
                    tmpWs.Columns("A:Z").Clear()
                    ' The header and numbers are written first; LoadDiff then inserts its columns,
                    ' which moves the labels and amounts to the right together, so each caption
                    ' stays above its amounts.
                    LoadHeader(1, 1, tmpWs)
                    LoadNumbers(9, 1, tmpWs, _desNds.Item(i))
                    LoadDiff(7, 1, tmpWs, lRow)
                    ' Two label columns plus one per BAB and one per diff; 3 BABs and 2
                    ' diffs give 7.
                    Dim totColumns = 2 + _selectedBabs.Count + _selectedDiffs.Count
                    ' Runs after LoadDiff because the row test also counts the results of the diff
                    ' formulas.
                    If _updateCheckBoxChecked Then
                        DeleteEmptyRows(totColumns, tmpWs)
                    End If
                    tmpWs.Columns.AutoFit()
                    ' After AutoFit, columns 2 to totColumns get a minimum width of 15; column A
                    ' keeps its fitted width.
                    For c = 0 To totColumns
                        If c > 1 Then
                            If tmpWs.Columns(c).ColumnWidth < 15 Then
                                tmpWs.Columns(c).ColumnWidth = 15
                            End If
                        End If
                    Next
                    With tmpWs
                        .Range(.Cells(8, 1), .Cells(8, totColumns)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                        .Range(.Cells(7, 1), .Cells(8, totColumns)).Font.Bold = True
                        Dim rng As Excel.Range = .Range(.Cells(9, 1), .Cells(9 + _designView.Rows.Count - 1, totColumns))
                        If rng IsNot Nothing Then
                            SetFormat(rng, tmpWs)
                        End If
                        ' Ratio diffs (type 1) show as percentages, so 0.1 appears as 10%.
                        For Each cDiff As Ixtelix.Obolus.Controls.DiffDefinition In _selectedDiffs
                            Select Case cDiff.DiffType
                                Case 1
                                    .Range(.Cells(9, cDiff.Position + 2), .Cells(lRow, cDiff.Position + 2)).NumberFormat = "0%"
                            End Select
                        Next
                        With .PageSetup
                            .Orientation = Microsoft.Office.Interop.Excel.XlPageOrientation.xlLandscape
                            .BottomMargin = Workbook.Application.CentimetersToPoints(1)
                            .LeftMargin = Workbook.Application.CentimetersToPoints(1)
                            .RightMargin = Workbook.Application.CentimetersToPoints(1)
                            .TopMargin = Workbook.Application.CentimetersToPoints(1)
                            .HeaderMargin = Workbook.Application.CentimetersToPoints(0.5)
                            .FooterMargin = Workbook.Application.CentimetersToPoints(0.5)
                            Dim creationsdatum As String
                            ' An unsaved workbook (empty Path) shows its built-in creation date
                            ' when one exists; otherwise the current time is used.
                            If String.IsNullOrWhiteSpace(Workbook.Path) Then
                                If Workbook.BuiltinDocumentProperties("Creation Date") IsNot Nothing Then
                                    creationsdatum = CType(Workbook.BuiltinDocumentProperties("Creation Date").value, String)
                                Else
                                    creationsdatum = CType(Now, String)
                                End If
                            Else
                                creationsdatum = CType(Now, String)
                            End If
                            .LeftFooter = LoadResource("ReportName") + " & " + creationsdatum
                            .RightFooter = LoadResource("PageFromOf")
                            ' An empty print area prints the used range; with Zoom off, the page
                            ' scales to one page wide, with up to 100 pages tall.
                            .PrintArea = ""
                            .Zoom = False
                            .FitToPagesWide = 1
                            .FitToPagesTall = 100
                        End With
                    End With
                    DrawTextBox(totColumns, i, tmpWs)
                Next
                ' Gridlines, headings and zero display belong to the active window, so each sheet
                ' not marked xlSheetHidden is activated before they are switched off.
                For Each cSheet As Ws In Workbook.Sheets
                    If cSheet.Visible <> Excel.XlSheetVisibility.xlSheetHidden Then
                        cSheet.Activate()
                        cSheet.PageSetup.Application.ActiveWindow.DisplayGridlines = False
                        cSheet.PageSetup.Application.ActiveWindow.DisplayHeadings = False
                        cSheet.PageSetup.Application.ActiveWindow.DisplayZeros = False
                    End If
                Next
                Workbook.Application.DisplayFormulaBar = False
            Else
                MsgBox(LoadResource("ActionPane_NotEnoughDataForReport"), MsgBoxStyle.OkOnly)
            End If
        Catch ex As Exception
            ' The full exception text is shown and nothing is rethrown, so LoadData goes on to
            ' raise LoadedData.
            MessageBox.Show(ex.ToString, LoadResource("ErrorLoadingData"), MessageBoxButtons.OK)
        Finally
            ' Runs on success and on failure, so Excel is never left with screen updating or
            ' alerts off.
            Workbook.Application.ScreenUpdating = True
            Workbook.Application.DisplayAlerts = True
        End Try
    End Sub
#End Region

#Region "LoadHeader"
    ''' <summary>
    ''' Fills rows cRow to cRow+7 of a node sheet: the title in a merged 2×2 block, the captions of
    ''' the two label columns in row cRow+6, then, from the third column on, each selected BAB's
    ''' name in row cRow+6 and its period range in row cRow+7.
    ''' </summary>
    Private Sub LoadHeader(cRow As Integer, cCol As Integer, sheet As Ws)
        If Workbook IsNot Nothing Then
            Dim cColumn As Integer
            ' Selecting the first data row and freezing panes in the active window keeps the
            ' header rows fixed while scrolling.
            sheet.Rows(cRow + 8).Select()
            Workbook.Application.ActiveWindow.FreezePanes = True
            With sheet
                With .Range(.Cells(cRow, cCol), .Cells(cRow + 1, cCol + 1))
                    .Cells.Merge()
                    .Font.Size = 14
                    .Value = LoadResource("ReportName")
                    .Font.Bold = True
                End With
                CType(.Cells(cRow + 6, cCol), Rng).Value = _designView.Columns(0).Name
                CType(.Cells(cRow + 6, cCol + 1), Rng).Value = _designView.Columns(1).Name
                cColumn = 2
                For Each vBab As BabViewModel In _selectedBabs
                    ' IndexOf is zero-based and Mid one-based, so the length IndexOf-1 also drops
                    ' the character before "(": "Plan A (x)" has "(" at 7 and gives "Plan A". If
                    ' "(" is missing or at index 0, Mid gets a negative length and throws.
                    Dim babAnzeigename As String = Mid(vBab.Description, 1, vBab.Description.IndexOf("(") - 1)
                    Dim vPeriods As String = ""
                    Dim periodsText = CType(vBab.Periods, Periods).ToString.Replace(" ", "")
                    ' A range of periods becomes "first - last": the first part loses leading
                    ' zeros and gets ": " before its digits, and the last part keeps only its
                    ' digits. For example, "P01,P02,P12" gives "P: 1 - 12".
                    If periodsText.Contains(",") Then
                        For Each c As Char In periodsText
                            If c = ","c Then Exit For
                            If c <> "0"c OrElse IsNumeric(Right(vPeriods, 1)) Then
                                If IsNumeric(c) AndAlso Not IsNumeric(Right(vPeriods, 1)) Then
                                    vPeriods = vPeriods + ": "
                                End If
                                vPeriods = vPeriods & c
                            End If
                        Next
                        ' The remaining text starts at the last comma itself; the loop below keeps
                        ' only digits, so the comma and letters drop out.
                        periodsText = Mid(periodsText, periodsText.LastIndexOf(",") + 1)
                        vPeriods = vPeriods + " - "
                        For Each c As Char In periodsText
                            If c <> "0"c OrElse IsNumeric(Right(vPeriods, 1)) Then
                                If IsNumeric(c) Then vPeriods = vPeriods & c
                            End If
                        Next
                    Else
                        ' A single period gets a space before its trailing digits: for "P12", i=1
                        ' finds "12" numeric, i=2 finds "P12" not numeric, and the space is
                        ' inserted at index 1, giving "P 12".
                        For i As Integer = 1 To periodsText.Length
                            If Not IsNumeric(Right(periodsText, i + 1)) Then
                                periodsText = periodsText.Insert(periodsText.Length - i, " ")
                                Exit For
                            End If
                        Next
                        vPeriods = periodsText
                    End If
                    CType(.Cells(cRow + 6, cCol + cColumn), Rng).Value = babAnzeigename
                    CType(.Cells(cRow + 7, cCol + cColumn), Rng).Value = vPeriods
                    CType(.Cells(cRow + 6, cCol + cColumn), Rng).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
                    CType(.Cells(cRow + 7, cCol + cColumn), Rng).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
                    cColumn = cColumn + 1
                Next

            End With
        End If
    End Sub
#End Region
#Region "LoadDiff"
    ''' <summary>
    ''' Adds the selected diffs as columns, with a caption in row cRow and a formula from row cRow+2
    ''' down to totRows.
    ''' </summary>
    Private Sub LoadDiff(cRow As Integer, cCol As Integer, sheet As Ws, totRows As Integer)
        For Each cDiff As Ixtelix.Obolus.Controls.DiffDefinition In _selectedDiffs
            ' Each insert moves the columns from Position+2 onward to the right, so a Position is
            ' counted in the layout left by the earlier inserts; Position 3 lands in column E.
            sheet.Columns(cDiff.Position + 2).Insert()
            CType(sheet.Cells(cRow, cDiff.Position + 2), Microsoft.Office.Interop.Excel.Range).Value = cDiff.Caption
            CType(sheet.Cells(cRow, cDiff.Position + 2), Microsoft.Office.Interop.Excel.Range).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
        Next
        ' Formulas are written only after every insert, so no later insert shifts the columns they
        ' refer to.
        For Each cDiff As Ixtelix.Obolus.Controls.DiffDefinition In _selectedDiffs
            Dim cCol1 As Integer = cDiff.ColumnFrom + 2
            Dim cCol2 As Integer = cDiff.ColumnTo + 2
            If cDiff.DiffType = 0 Then
                ' A type 0 diff is a difference: ColumnFrom 1 and ColumnTo 2 give "=RC3-RC4",
                ' column C minus column D in the same row.
                Dim formel = "=RC" + cCol1.ToString + "-RC" + cCol2.ToString
                sheet.Range(sheet.Cells(cRow + 2, cDiff.Position + 2), sheet.Cells(totRows, cDiff.Position + 2)).FormulaR1C1 = formel
            Else
                ' Any other type is a ratio minus one, shown as an empty string when the divisor
                ' is zero: 110 against 100 gives 0.1.
                Dim formel = "=IF(RC" + cCol2.ToString + "=0,""""," + "(RC" + cCol1.ToString + "/RC" + cCol2.ToString + "-1))"
                sheet.Range(sheet.Cells(cRow + 2, cDiff.Position + 2), sheet.Cells(totRows, cDiff.Position + 2)).FormulaR1C1 = formel
            End If
        Next


    End Sub
#End Region
#Region "LoadNumbers"
    ''' <summary>
    ''' Writes each selected BAB's amounts for one design node from row cRow, placing the BABs side
    ''' by side.
    ''' </summary>
    Private Sub LoadNumbers(cRow As Integer, cCol As Integer, sheet As Ws, desNode As DesignNode)
        Dim firstBABIteration As Boolean = True, xCol As Integer
        Dim bYear As Ixtelix.Obolus.Api.BusinessYear = oboApp.SelectedBusinessYear
        Try
            For Each vBab As BabViewModel In _selectedBabs
                If firstBABIteration Then
                    xCol = cCol + 2
                Else
                    xCol = cCol
                End If
                Dim bab As Ixtelix.Obolus.Api.Bab = Nothing
                ' Tries each of the client's business years as the current year until ItemByKey
                ' returns the BAB, so the year where it was found stays current for the data call.
                ' If no year holds the key, bab stays Nothing and the call below throws into
                ' LoadSheet's handler.
                For Each by As BusinessYear In oboApp.SelectedClient.BusinessYears
                    oboApp.BusinessYearNr = by.Id
                    bab = oboApp.Babs.ItemByKey(vBab.BabKey)
                    If bab IsNot Nothing Then Exit For
                Next
                ' The first BAB writes three columns (both label columns and its amounts, A to
                ' C). Every later BAB writes one column. The returned array must match that
                ' width and the design view's row count.
                sheet.Range(sheet.Cells(cRow, cCol), sheet.Cells(cRow + _designView.Rows.Count - 1, xCol)).Value = bab.GetBABInvariantByColumn(vBab.Periods, desNode, _designView.Rows, firstBABIteration, False)
                If firstBABIteration Then
                    ' A right border on the second label column, from the caption row to the last
                    ' data row, separates the labels from the amounts.
                    sheet.Range(sheet.Cells(cRow - 2, cCol + 1), sheet.Cells(cRow + _designView.Rows.Count - 1, cCol + 1)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight).LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                    ' The first BAB filled columns A to C, so the next BAB starts in D.
                    cCol += 3
                Else
                    cCol += 1
                End If
                firstBABIteration = False
            Next
        Finally
            ' Restores the year that was current before the search changed BusinessYearNr, also
            ' when the search or the data call throws.
            oboApp.BusinessYearNr = bYear.Id
        End Try
    End Sub
#End Region
#Region "DeleteEmptyRows"
    ''' <summary>
    ''' Removes data rows whose amount and diff cells are all blank or zero, using a temporary
    ''' formula column right of the report.
    ''' </summary>
    Private Sub DeleteEmptyRows(totColumns As Integer, tmpWs As Ws)
        Dim totCountColumns As Integer = totColumns - 2
        Dim rngTMP = tmpWs.Range(tmpWs.Cells(9, totColumns + 1), tmpWs.Cells(9 + _designView.Rows.Count - 1, totColumns + 1))
        ' The helper column right of the report counts blank and zero cells across the amount
        ' and diff columns. Example: 3 BABs and 2 diffs give totColumns 7, a helper in H,
        ' and RC[-5]:RC[-1] covering C to G. An empty string from the ratio formula counts as
        ' blank.
        rngTMP.FormulaR1C1 = "=COUNTBLANK(RC[-" & totCountColumns & "]:RC[-1]) + COUNTIF(RC[-" & totCountColumns & "]:RC[-1],""=0"")"
        ' A matching row is deleted without advancing c, because the next row moves up into place
        ' and the range shrinks. A kept row has its helper cell cleared, so no helper values
        ' remain. When the range has a single row left and it matches, only the helper cell is
        ' deleted and the method returns, leaving that row.
        Dim c As Integer = 1
        While c <= rngTMP.Rows.Count
            If rngTMP.Cells(c, 1).Value >= totCountColumns Then
                If rngTMP.Rows.Count > 1 Then
                    tmpWs.Rows(c + 8).Delete
                Else
                    rngTMP.Delete
                    rngTMP = Nothing
                    Exit Sub
                End If
            Else
                rngTMP.Cells(c, 1).Clear
                c += 1
            End If
        End While
    End Sub
#End Region
#Region "DrawTextBox"
    Private Sub DrawTextBox(totColumns As Integer, nodeIndex As Integer, sheet As Ws)
        ' Rows 3 to 5 above the column headers: client, business year, BAB, view and the sheet's
        ' cost centre, one a line, in one merged and bordered box.
        With sheet.Range(sheet.Cells(3, 1), sheet.Cells(5, totColumns))
            ' Three rows of 26 points give the merged cell the height for five lines.
            .RowHeight = 26
            .Merge()
            .Value = String.Join(vbLf, _client.Name, _businessYear.Name, _bab.Name, _designView.Name, _desNds.Item(nodeIndex).Name)
            For Each edge As Excel.XlBordersIndex In {Excel.XlBordersIndex.xlEdgeLeft, Excel.XlBordersIndex.xlEdgeTop, Excel.XlBordersIndex.xlEdgeRight, Excel.XlBordersIndex.xlEdgeBottom}
                .Borders(edge).LineStyle = Excel.XlLineStyle.xlContinuous
            Next
        End With
    End Sub
#End Region
#Region "SetFormat"
    ''' <summary>
    ''' Applies the design view's formatting to each data row through the range's SetFormat, keyed
    ''' by the text in the row's first cell.
    ''' </summary>
    Private Sub SetFormat(rng As Excel.Range, tmpWs As Ws)
        Dim labelCell As Excel.Range
        For i As Integer = 1 To rng.Rows.Count Step 1
            Dim tmpCells As Excel.Range = rng.Range(tmpWs.Cells(i, 1), tmpWs.Cells(i, rng.Columns.Count))
            labelCell = rng.Item(i, 1)
            ' An empty label is replaced by "1" so that a key string exists, and it is emptied
            ' again afterwards.
            If labelCell.Value() Is Nothing Then labelCell.Value() = "1"
            tmpCells.SetFormat(_designView, labelCell.Value().ToString)
            If labelCell.Value() = "1" Then
                labelCell.Value() = ""
            End If
            ' Each row's COM wrappers are released inside the loop so they don't pile up on long
            ' reports.
            If System.Runtime.InteropServices.Marshal.IsComObject(tmpCells) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(tmpCells)
            If System.Runtime.InteropServices.Marshal.IsComObject(labelCell) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(labelCell)
        Next i
    End Sub
#End Region
#Region "Load Resource"
    Friend Function LoadResource(ByVal resourceKey As String) As String
        If WsResource Is Nothing Then
            Return ""
        End If
        Dim keyVal As String
        Dim foundRange As Excel.Range
        Dim foundCell As Excel.Range
        ' xlWhole matches the cell from A2 to A100 that holds the whole key.
        foundRange = WsResource.Range("A2:A100").Find _
        (resourceKey, , Excel.XlFindLookIn.xlValues, Excel.XlLookAt.xlWhole,
         Excel.XlSearchOrder.xlByRows, Excel.XlSearchDirection.xlNext, False)
        ' A key that is not found comes back as "ERR_" plus the key, which makes missing texts
        ' visible in the report.
        keyVal = "ERR_" & resourceKey
        If foundRange Is Nothing Then
            Return keyVal
        End If

        If foundRange.Count > 1 Then
            MessageBox.Show(String.Format(LoadResource("ErrorResourceKeyNotUnique"), resourceKey, foundRange.Count.ToString), LoadResource("ErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End If

        'Sprache aus Registry abfragen
        Dim language As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\IXTELIX\Obolus\Projekt", "Sprache", "D")
        ' GetValue returns Nothing when the key or value is absent; that case and an empty value
        ' both fall back to "D".
        If String.IsNullOrWhiteSpace(language) Then language = "D"
        Dim colNr As Integer = 3

        ' E reads column B, D reads C and F reads D; any other code keeps C.
        Select Case language
            Case "E"
                colNr = 2
            Case "D"
                colNr = 3
            Case "F"
                colNr = 4
        End Select

        foundCell = CType(WsResource.Cells(foundRange.Row, colNr), Excel.Range)
        Dim kValue As Object = foundCell.Value

        ' An empty French text falls back to German, and an empty German text falls back to
        ' English. An empty cell reads as Nothing, so if all three are empty, the "ERR_" text is
        ' returned.
        If kValue Is Nothing OrElse kValue.ToString.Length < 1 Then
            If colNr = 4 Then
                colNr = 3
                foundCell = CType(WsResource.Cells(foundRange.Row, colNr), Excel.Range)
                kValue = foundCell.Value
            End If
            If kValue Is Nothing OrElse (Len(kValue.ToString) < 1 And colNr = 3) Then
                colNr = 2
                foundCell = CType(WsResource.Cells(foundRange.Row, colNr), Excel.Range)
                kValue = foundCell.Value
            End If
        End If

        If kValue IsNot Nothing Then
            keyVal = kValue.ToString
        End If

        Return keyVal
    End Function
#End Region
    ''' <summary>
    ''' Two-letter names cover columns 1 to 702: 28 gives floor(27/26)=1, which is "A", and 27 mod
    ''' 26=1, which is "B", so the result is "AB".
    ''' </summary>
    Public Shared Function ColumnNumberToLetter(ColumnNumber As Integer) As String
        ' Takes the number of the column and returns the letter name
        If ColumnNumber > 26 Then
            ColumnNumberToLetter = Chr(Math.Floor((ColumnNumber - 1) / 26) + 64) & Chr((ColumnNumber - 1) Mod 26 + 65)
        Else
            ColumnNumberToLetter = Chr(ColumnNumber + 64)
        End If
    End Function

#Region " Private members "
    Private _oboApp As Ixtelix.Obolus.Api.Application
    Private _workbook As Wb
    Private _wsResource As Ws
    Private _ws As Ws
    Private _client As Ixtelix.Obolus.Api.Client
    Private _businessYear As Ixtelix.Obolus.Api.BusinessYear
    Private _bab As Ixtelix.Obolus.Api.Bab
    Private _designView As Ixtelix.Obolus.Api.DesignView
    ''' <summary>
    ''' One report sheet is built for each node, in index order, and DrawTextBox reads a node's name
    ''' by that same index.
    ''' </summary>
    Private _desNds As Ixtelix.Obolus.Api.DesignNodes
    Private _selectedBabs As BabViewModels
    Private _selectedDiffs As Ixtelix.Obolus.Controls.DiffDefinitions
    ''' <summary>
    ''' When true, LoadSheet runs DeleteEmptyRows on each sheet.
    ''' </summary>
    Private _updateCheckBoxChecked As Boolean
#End Region
End Class
