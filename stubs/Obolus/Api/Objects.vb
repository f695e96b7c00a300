' Stand-in for the Obolus API's objects (Ixtelix.Obolus.Api): clients, business years, BABs and designs over OboDataSet rows.
Imports Ixtelix.Obolus.Dal

Namespace Ixtelix.Obolus.Api
    <Flags>
    Public Enum Periods
        None = 0
        Month01 = 1
        Month02 = 2
        Month03 = 4
        Month04 = 8
        Month05 = 16
        Month06 = 32
        Month07 = 64
        Month08 = 128
        Month09 = 256
        Month10 = 512
        Month11 = 1024
        Month12 = 2048
    End Enum

    Public Enum Orientation
        Horizontal
        Vertical
    End Enum

    Public Enum DesignNodeTypes
        [Object]
        Heading
        Label
    End Enum

    Public Enum DesignNodeSubTypes
        None
        CostType
        CostCenter
        ProfitCenter
        CostUnit
    End Enum

    Public Class Client
        Public ReadOnly Property Id As Integer
        Public ReadOnly Property Name As String
        Public ReadOnly Property BusinessYears As BusinessYears

        Friend Sub New(row As DataRow, data As OboDataSet)
            Me.Id = row("Id")
            Me.Name = row("Name")
            Me.BusinessYears = New BusinessYears(data.Tables("BusinessYear").Select("ClientId = " & Me.Id).Select(Function(r) New BusinessYear(r, data)))
        End Sub
    End Class

    Public Class BusinessYear
        Public ReadOnly Property Id As Integer
        Public ReadOnly Property Name As String
        Public ReadOnly Property Babs As Babs

        Friend Sub New(row As DataRow, data As OboDataSet)
            Me.Id = row("Id")
            Me.Name = row("Name")
            Me.Babs = New Babs(data.Tables("Bab").Select("BusinessYearId = " & Me.Id).Select(Function(r) New Bab(r, Me, data)))
        End Sub
    End Class

    Public Class Bab
        Private ReadOnly _amounts As DataRow()

        Public ReadOnly Property Id As Integer
        Public ReadOnly Property Key As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property BusinessYear As BusinessYear
        Public ReadOnly Property Design As Design
        Public ReadOnly Property CalculatedPeriods As Periods

        Friend Sub New(row As DataRow, year As BusinessYear, data As OboDataSet)
            Me.Id = row("Id")
            Me.Key = row("Key")
            Me.Name = row("Name")
            Me.BusinessYear = year
            Me.CalculatedPeriods = CType(row("CalculatedPeriods"), Periods)
            Me.Design = New Design(row("DesignId"), data)
            Me._amounts = data.Tables("Amount").Select("BabId = " & Me.Id)
        End Sub

        ' One row a design row: withLabels gives Id, Name, amount, else the amount alone; a row that is not
        ' of type Object has no amount. The amount sums this BAB's amounts for the row, the column and the months.
        Public Function GetBABInvariantByColumn(periods As Periods, column As DesignNode, rows As DesignNodes, withLabels As Boolean, inThousands As Boolean) As Object(,)
            Dim last As Integer = If(withLabels, 2, 0)
            Dim result(rows.Count - 1, last) As Object
            For i As Integer = 0 To rows.Count - 1
                Dim node As DesignNode = rows(i)
                If withLabels Then
                    result(i, 0) = node.Id
                    result(i, 1) = node.Name
                End If
                If node.Type = DesignNodeTypes.Object Then
                    Dim sum As Double = Me._amounts.Where(Function(a) a("RowId") = node.Id AndAlso a("ColumnId") = column.Id AndAlso
                        periods.HasFlag(CType(1 << (a("Month") - 1), Periods))).Sum(Function(a) CDbl(a("Value")))
                    result(i, last) = If(inThousands, sum / 1000, sum)
                End If
            Next
            Return result
        End Function
    End Class

    Public Class Design
        Public ReadOnly Property Id As Integer
        Public ReadOnly Property Views As DesignViews

        Friend Sub New(id As Integer, data As OboDataSet)
            Me.Id = id
            Me.Views = New DesignViews(data.Tables("DesignView").Select("DesignId = " & id).Select(Function(r) New DesignView(r, data)))
        End Sub
    End Class

    Public Class DesignView
        Public ReadOnly Property Id As Integer
        Public ReadOnly Property Name As String
        Public ReadOnly Property Rows As DesignNodes
        Public ReadOnly Property Columns As DesignNodes

        Friend Sub New(row As DataRow, data As OboDataSet)
            Me.Id = row("Id")
            Me.Name = row("Name")
            Dim nodes As New DesignNodes(data.Tables("DesignNode").Select("ViewId = " & Me.Id, "Position").Select(Function(r) New DesignNode(r)))
            Me.Rows = New DesignNodes(nodes.Where(Function(n) n.Orientation = Orientation.Vertical))
            Me.Columns = New DesignNodes(nodes.Where(Function(n) n.Orientation = Orientation.Horizontal))
        End Sub
    End Class

    Public Class DesignNode
        Public ReadOnly Property Id As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property Orientation As Orientation
        Public ReadOnly Property Type As DesignNodeTypes
        Public ReadOnly Property SubType As DesignNodeSubTypes

        Friend Sub New(row As DataRow)
            Me.Id = row("Id")
            Me.Name = row("Name")
            Me.Orientation = [Enum].Parse(GetType(Orientation), row("Orientation"))
            Me.Type = [Enum].Parse(GetType(DesignNodeTypes), row("Type"))
            Me.SubType = [Enum].Parse(GetType(DesignNodeSubTypes), row("SubType"))
        End Sub
    End Class
End Namespace
