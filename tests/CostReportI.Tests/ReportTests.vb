' Jobs 6 and 10: Update writes the cost report workbook; LoadReportData.ColumnNumberToLetter.
Imports Ixtelix.Obolus.Controls
Imports Excel = Microsoft.Office.Interop.Excel

Public Class ReportTests
    Inherits HostTest

    ''' <summary>Ist and Plan 2025 with their months, a value and a percent difference, then Update.</summary>
    Private Function MakeReport(hideEmptyRows As Boolean, Optional istLastMonth As Integer = 3) As Excel.Workbook
        ' Row 0 of dgvBabs is Ist and row 1 is Plan. The colTo value of row 0 sets Ist's last
        ' month, which the header shows as "Month: 1 - 3" by default. After the click the test
        ' expects no message and exactly one new workbook, the second one open.
        Dim host = Start()
        Dim pane = host.Customization.ActionsPane
        Dim panel = Find(Of CostReport_I.ControlParameters)(pane)
        Dim babs = Find(Of DataGridView)(pane, "dgvBabs"), diffs = Find(Of DataGridView)(pane, "dgvDiffs")
        babs.Rows(0).Cells("colCheck").Value = True
        babs.Rows(0).Cells("colTo").Value = istLastMonth
        babs.Rows(1).Cells("colCheck").Value = True
        diffs.Rows.Add(True, "Abw", 3, panel.ctrlBabsTabs.DiffValueText, 1, 2)
        diffs.Rows.Add(True, "Proz", 4, panel.ctrlBabsTabs.DiffPercText, 1, 2)
        Dim update = Find(Of ControlUpdate)(Find(Of ControlCollapsible)(pane))
        Find(Of CheckBox)(update).Checked = hideEmptyRows
        Find(Of Button)(update, "btnUpdate").PerformClick()
        Assert.Empty(Messages)
        Assert.Equal(2, host.ExcelApp.Workbooks.Count)
        Return host.ExcelApp.Workbooks(2)
    End Function

    Private Shared Function Values(sheet As Excel.Worksheet, row As Integer, lastColumn As Integer) As String
        ' Reads cells 1 to lastColumn of one row and joins them with "|"; empty cells join as "",
        ' so gaps show as "||".
        Return String.Join("|", Enumerable.Range(1, lastColumn).Select(Function(c) sheet.Cells(row, c).Value))
    End Function

    <Fact>
    Public Sub UpdateWritesOneSheetACostCentreWithAmountsDifferencesAndFormats()
        Dim book = MakeReport(hideEmptyRows:=True)
        ' Each cost centre gets its own sheet named id-name. The names are sorted before the
        ' check, so sheet order does not matter.
        Assert.Equal({"100-Verwaltung", "200-Vertrieb", "300-Handel"}, book.Worksheets.Cast(Of Excel.Worksheet).Select(Function(s) s.Name).OrderBy(Function(n) n))
        Dim sheet = book.Worksheets("100-Verwaltung")
        Assert.Equal("Kostenbericht I", sheet.Range("A1").Value)
        ' A3 holds client, year, first BAB, view and cost centre, each on its own line, inside the
        ' merged block A3:F5.
        Assert.Equal("Muster GmbH" & vbLf & "2025" & vbLf & "Ist" & vbLf & "Standard" & vbLf & "Verwaltung", sheet.Range("A3").Value)
        Assert.True(sheet.Sheet.Range("A3:F5").IsMerged())
        Assert.Equal("Konto|Bezeichnung|Ist|Plan|Abw|Proz", Values(sheet, 7, 6))
        Assert.Equal("||Month: 1 - 3|Month: 1 - 12||", Values(sheet, 8, 6))
        ' The heading and the rows without amounts are gone; 4100 has no plan, so no percent.
        Assert.Equal("4000|Material|6000|6000|0|0", Values(sheet, 9, 6))
        ' Abw is the first BAB minus the second: 1000 - 0 = 1000. Row 9 has 6000 - 6000 = 0 and a
        ' percent of 0.
        Assert.Equal("4100|Personal|1000|0|1000|", Values(sheet, 10, 6))
        ' An empty A11 shows that only the two account rows with amounts are left once empty rows
        ' are hidden.
        Assert.Null(sheet.Range("A11").Value)
        Dim cell = sheet.Sheet.Cell("C9")
        ' Amounts use "#,##0.00", percents "0%", and the column header is bold. The right footer
        ' uses Excel's page and page-count codes.
        Assert.Equal("#,##0.00", cell.Style.NumberFormat.Format)
        Assert.Equal("0%", sheet.Sheet.Cell("F9").Style.NumberFormat.Format)
        Assert.True(sheet.Sheet.Cell("C7").Style.Font.Bold)
        Dim footer = sheet.Sheet.PageSetup.Footer
        Assert.StartsWith("Kostenbericht I", footer.Left.GetText(ClosedXML.Excel.XLHFOccurrence.OddPages))
        Assert.Equal("Seite &P von &N", footer.Right.GetText(ClosedXML.Excel.XLHFOccurrence.OddPages))
        Dim handel = book.Worksheets("300-Handel")
        Assert.Equal("4200|Miete|250|1200|-950", Values(handel, 9, 5))
        ' The percent is Ist / Plan - 1. For 250 against 1200 that is about -0.7917, compared to
        ' 12 places. Abw is 250 - 1200 = -950.
        Assert.Equal(250 / 1200 - 1, handel.Range("F9").Value, 12)
    End Sub

    <Fact>
    Public Sub UpdateWithTheBoxUncheckedKeepsEmptyRowsAndNamesASingleMonth()
        Dim sheet = MakeReport(hideEmptyRows:=False, istLastMonth:=1).Worksheets("100-Verwaltung")
        Assert.Equal("Month 01", sheet.Range("C8").Value)
        Assert.Equal("4000|Material|1000|6000|-5000", Values(sheet, 10, 5))
        Assert.Equal("40|Kosten|||0|", Values(sheet, 9, 6))
        Assert.True(sheet.Sheet.Cell("A9").Style.Font.Bold)
        Assert.Equal("4300|Reisen|0|0|0|", Values(sheet, 13, 6))
    End Sub

    <Fact>
    Public Sub UpdateWithNoBabCheckedShowsTheMessageAndAddsNoWorkbook()
        Dim host = Start()
        Dim update = Find(Of ControlUpdate)(Find(Of ControlCollapsible)(host.Customization.ActionsPane))
        Find(Of Button)(update, "btnUpdate").PerformClick()
        Assert.Equal({"Bitte in der BAB-Liste mindestens einen BAB anhaken."}, Messages)
        Assert.Equal(1, host.ExcelApp.Workbooks.Count)
    End Sub

    <Fact>
    Public Sub ColumnNumberToLetterNamesColumnsUpToZZ()
        ' Numbers 1 to 26 map to single letters and 27 starts AA. 702 = 26 + 26 × 26 is ZZ, the
        ' last two-letter column.
        Assert.Equal({"A", "Z", "AA", "AB", "ZZ"}, {1, 26, 27, 28, 702}.Select(AddressOf CostReport_I.LoadReportData.ColumnNumberToLetter))
    End Sub
End Class
