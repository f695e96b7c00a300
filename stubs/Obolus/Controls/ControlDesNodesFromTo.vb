' Stand-in for the Obolus control that picks a from/to range of design nodes; WinForms.
Namespace Ixtelix.Obolus.Controls

    Public Class ControlDesNodesFromTo
        Inherits UserControl

        Private ReadOnly lblTitle As New Label With {.Name = "lblTitle", .Dock = DockStyle.Top, .Height = 18}
        Private ReadOnly lblFrom As New Label With {.Name = "lblFrom", .Dock = DockStyle.Top, .Height = 16}
        Private ReadOnly cboFrom As New ComboBox With {.Name = "cboFrom", .Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
        Private ReadOnly lblTo As New Label With {.Name = "lblTo", .Dock = DockStyle.Top, .Height = 16}
        Private ReadOnly cboTo As New ComboBox With {.Name = "cboTo", .Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
        Private _nodes As New List(Of Api.DesignNode)
        Private _desNds As New Api.DesignNodes(Me._nodes)

        Public Sub New()
            Me.Padding = New Padding(3)
            Me.Height = 100
            Me.Controls.AddRange({Me.cboTo, Me.lblTo, Me.cboFrom, Me.lblFrom, Me.lblTitle})
        End Sub

        Public Property Title As String
            Get
                Return Me.lblTitle.Text
            End Get
            Set(value As String)
                Me.lblTitle.Text = value
            End Set
        End Property

        Public Property lblFromText As String
            Get
                Return Me.lblFrom.Text
            End Get
            Set(value As String)
                Me.lblFrom.Text = value
            End Set
        End Property

        Public Property lblToText As String
            Get
                Return Me.lblTo.Text
            End Get
            Set(value As String)
                Me.lblTo.Text = value
            End Set
        End Property

        Public Property OboApp As Api.Application

        ''' <summary>A DataView row filter over Id, Name, Type and SubType; double quotes are read as single ones.</summary>
        Public Property Filter As String

        Public Property EmptyValue As String = ""

        ''' <summary>The nodes that pass Filter; both drop-downs list them after EmptyValue.</summary>
        Public Property DesNds As Api.DesignNodes
            Get
                Return Me._desNds
            End Get
            Set(value As Api.DesignNodes)
                ' A refilled list keeps the From and To nodes that it still holds.
                Dim keep = {Me.SelDesNdFrom, Me.SelDesNdTo}
                Me._nodes = New List(Of Api.DesignNode)
                Me.cboFrom.Items.Clear()
                Me.cboTo.Items.Clear()
                If value IsNot Nothing Then
                    Dim all = value.ToList()
                    Dim table As New DataTable()
                    For Each column In {"Id", "Name", "Type", "SubType"}
                        table.Columns.Add(column)
                    Next
                    table.Columns.Add("Index", GetType(Integer))
                    For i = 0 To all.Count - 1
                        table.Rows.Add(all(i).Id, all(i).Name, all(i).Type.ToString(), all(i).SubType.ToString(), i)
                    Next
                    Dim view As New DataView(table) With {.RowFilter = If(Me.Filter, "").Replace("""", "'")}
                    For Each row As DataRowView In view
                        Me._nodes.Add(all(CInt(row("Index"))))
                    Next
                    For Each cbo In {Me.cboFrom, Me.cboTo}
                        cbo.Items.Add(Me.EmptyValue)
                        cbo.Items.AddRange(Me._nodes.Select(Function(n) n.Name).ToArray())
                        cbo.SelectedIndex = 0
                    Next
                End If
                Me._desNds = New Api.DesignNodes(Me._nodes)
                Me.SelDesNdFrom = keep(0)
                Me.SelDesNdTo = keep(1)
            End Set
        End Property

        Public Property SelDesNdFrom As Api.DesignNode
            Get
                Return Me.NodeOf(Me.cboFrom)
            End Get
            Set(value As Api.DesignNode)
                Me.SelectNode(Me.cboFrom, value)
            End Set
        End Property

        Public Property SelDesNdTo As Api.DesignNode
            Get
                Return Me.NodeOf(Me.cboTo)
            End Get
            Set(value As Api.DesignNode)
                Me.SelectNode(Me.cboTo, value)
            End Set
        End Property

        ''' <summary>The nodes from the From node to the To node; an empty From is the first node, an empty To the last.</summary>
        Public ReadOnly Property SelectedDesNds As Api.DesignNodes
            Get
                Dim first = Math.Max(Me.cboFrom.SelectedIndex - 1, 0)
                Dim last = If(Me.cboTo.SelectedIndex > 0, Me.cboTo.SelectedIndex - 1, Me._nodes.Count - 1)
                Return New Api.DesignNodes(Me._nodes.Skip(first).Take(last - first + 1).ToList())
            End Get
        End Property

        Private Function NodeOf(cbo As ComboBox) As Api.DesignNode
            Return If(cbo.SelectedIndex > 0, Me._nodes(cbo.SelectedIndex - 1), Nothing)
        End Function

        Private Sub SelectNode(cbo As ComboBox, node As Api.DesignNode)
            If cbo.Items.Count = 0 Then Return
            cbo.SelectedIndex = If(node Is Nothing, -1, Me._nodes.FindIndex(Function(n) n.Id = node.Id)) + 1
        End Sub
    End Class

End Namespace
