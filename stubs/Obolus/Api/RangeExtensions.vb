' Stand-in for the Obolus API's Excel formatting (Ixtelix.Obolus.Api.RangeExtensions) over the Excel stand-in.
Imports System.Runtime.CompilerServices
Imports Excel = Microsoft.Office.Interop.Excel

Namespace Ixtelix.Obolus.Api
    Public Module RangeExtensions
        ' Formats one report row: amounts (from the third column) as numbers, a heading row bold.
        <Extension>
        Public Sub SetFormat(range As Excel.Range, view As DesignView, rowKey As String)
            For column As Integer = 3 To range.Columns.Count
                range.Cells(1, column).NumberFormat = "#,##0.00"
            Next
            Dim node As DesignNode = view.Rows.ItemById(rowKey)
            If node IsNot Nothing AndAlso node.Type <> DesignNodeTypes.Object Then range.Font.Bold = True
        End Sub
    End Module
End Namespace
