' Stand-in for the Obolus API's collections (Ixtelix.Obolus.Api): 0-based lists with look-up by Id.

Namespace Ixtelix.Obolus.Api
    Public MustInherit Class ApiCollection(Of T)
        Implements IEnumerable(Of T)

        Protected ReadOnly Items As List(Of T)

        Protected Sub New(items As IEnumerable(Of T))
            Me.Items = items.ToList()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Me.Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As T
            Get
                Return Me.Items(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return Me.Items.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function
    End Class

    Public Class Clients
        Inherits ApiCollection(Of Client)

        Public Sub New(items As IEnumerable(Of Client))
            MyBase.New(items)
        End Sub

        Public Function ItemById(id As Integer) As Client
            Return Me.Items.FirstOrDefault(Function(x) x.Id = id)
        End Function
    End Class

    Public Class BusinessYears
        Inherits ApiCollection(Of BusinessYear)

        Public Sub New(items As IEnumerable(Of BusinessYear))
            MyBase.New(items)
        End Sub

        Public Function ItemById(id As Integer) As BusinessYear
            Return Me.Items.FirstOrDefault(Function(x) x.Id = id)
        End Function
    End Class

    Public Class Babs
        Inherits ApiCollection(Of Bab)

        Public Sub New(items As IEnumerable(Of Bab))
            MyBase.New(items)
        End Sub

        Public Function ItemById(id As Integer) As Bab
            Return Me.Items.FirstOrDefault(Function(x) x.Id = id)
        End Function

        Public Function ItemByKey(key As String) As Bab
            Return Me.Items.FirstOrDefault(Function(x) x.Key = key)
        End Function
    End Class

    Public Class DesignViews
        Inherits ApiCollection(Of DesignView)

        Public Sub New(items As IEnumerable(Of DesignView))
            MyBase.New(items)
        End Sub

        Public Function ItemById(id As Integer) As DesignView
            Return Me.Items.FirstOrDefault(Function(x) x.Id = id)
        End Function
    End Class

    Public Class DesignNodes
        Inherits ApiCollection(Of DesignNode)

        Public Sub New(items As IEnumerable(Of DesignNode))
            MyBase.New(items)
        End Sub

        Public Function ItemById(id As String) As DesignNode
            Return Me.Items.FirstOrDefault(Function(x) x.Id = id)
        End Function

        Public Function FilterByType(orientation As Orientation, type As DesignNodeTypes) As DesignNodes
            Return New DesignNodes(Me.Items.Where(Function(x) x.Orientation = orientation AndAlso x.Type = type))
        End Function
    End Class
End Namespace
