' Stand-in for the maker's data layer (Ixtelix.Data, Ixtelix.Obolus.Dal): a DataSet read from an XML file.

Namespace Ixtelix.Data
    Public MustInherit Class BaseManager(Of T As DataSet)
        Implements IDisposable

        Protected Property Data As T

        Public Sub Dispose() Implements IDisposable.Dispose
            If Me.Data IsNot Nothing Then Me.Data.Dispose()
            Me.Data = Nothing
        End Sub
    End Class
End Namespace

Namespace Ixtelix.Obolus.Dal
    Public Class OboDataSet
        Inherits DataSet

        Public Sub New()
            MyBase.New("OboDataSet")
            Me.AddTable("Client", "Id:Int32", "Name")
            Me.AddTable("BusinessYear", "Id:Int32", "ClientId:Int32", "Name")
            Me.AddTable("Bab", "Id:Int32", "BusinessYearId:Int32", "Key", "Name", "DesignId:Int32", "CalculatedPeriods:Int32")
            Me.AddTable("DesignView", "Id:Int32", "DesignId:Int32", "Name")
            Me.AddTable("DesignNode", "Id", "ViewId:Int32", "Orientation", "Position:Int32", "Name", "Type", "SubType")
            Me.AddTable("Amount", "BabId:Int32", "RowId", "ColumnId", "Month:Int32", "Value:Double")
        End Sub

        ' Columns as "Name" (text) or "Name:Int32" (a System type).
        Private Sub AddTable(name As String, ParamArray columns() As String)
            Dim table As DataTable = Me.Tables.Add(name)
            For Each column As String In columns
                Dim parts() As String = column.Split(":"c)
                table.Columns.Add(parts(0), If(parts.Length > 1, Type.GetType("System." & parts(1)), GetType(String)))
            Next
        End Sub
    End Class
End Namespace

Namespace Ixtelix.Obolus.Api.MessageTransmitter.Types
    Public Class MessageBasis
        Public Enum Status
            Ok = 0
            Failed = 1
        End Enum
    End Class
End Namespace
