' Stand-in for the Obolus drop-down controls (clients, business years, BABs, design views); WinForms.
Namespace Ixtelix.Obolus.Controls

    ''' <summary>A title and a drop-down of the items' names; the base of the four list controls.</summary>
    Public MustInherit Class ControlItems(Of TList As {Class, IEnumerable(Of TItem)}, TItem As Class)
        Inherits UserControl

        Private ReadOnly lblTitle As New Label With {.Name = "lblTitle", .Dock = DockStyle.Top, .Height = 18}
        Private WithEvents cboItems As New ComboBox With {.Name = "cboItems", .Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
        Private ReadOnly idOf As Func(Of TItem, Integer)
        Private ReadOnly textOf As Func(Of TItem, String)
        Private _list As TList
        Private _items As New List(Of TItem)
        Private _filling As Boolean

        Protected Sub New(idOf As Func(Of TItem, Integer), textOf As Func(Of TItem, String))
            Me.idOf = idOf
            Me.textOf = textOf
            Me.Padding = New Padding(3)
            Me.Height = 48
            Me.Controls.Add(Me.cboItems)
            Me.Controls.Add(Me.lblTitle)
        End Sub

        Public Property Title As String
            Get
                Return Me.lblTitle.Text
            End Get
            Set(value As String)
                Me.lblTitle.Text = value
            End Set
        End Property

        ''' <summary>Fills the drop-down and selects the first item without raising the event.</summary>
        Protected Property ItemList As TList
            Get
                Return Me._list
            End Get
            Set(value As TList)
                Me._list = value
                Me._items = If(value Is Nothing, New List(Of TItem), value.ToList())
                Me._filling = True
                Me.cboItems.Items.Clear()
                For Each item In Me._items
                    Me.cboItems.Items.Add(Me.textOf(item))
                Next
                Me.cboItems.SelectedIndex = If(Me._items.Count > 0, 0, -1)
                Me._filling = False
            End Set
        End Property

        Protected Property SelectedItem As TItem
            Get
                Return If(Me.cboItems.SelectedIndex < 0, Nothing, Me._items(Me.cboItems.SelectedIndex))
            End Get
            Set(value As TItem)
                Me.cboItems.SelectedIndex = If(value Is Nothing, -1, Me._items.FindIndex(Function(i) Me.idOf(i) = Me.idOf(value)))
            End Set
        End Property

        Protected MustOverride Sub OnSelectedItemChanged()

        Private Sub cboItems_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboItems.SelectedIndexChanged
            If Not Me._filling Then Me.OnSelectedItemChanged()
        End Sub
    End Class

    Public Class ControlClients
        Inherits ControlItems(Of Api.Clients, Api.Client)

        Public Event SelectedClientChanged()

        Public Sub New()
            MyBase.New(Function(c) c.Id, Function(c) c.Name)
        End Sub

        Public Property Clients As Api.Clients
            Get
                Return Me.ItemList
            End Get
            Set(value As Api.Clients)
                Me.ItemList = value
            End Set
        End Property

        Public Property SelectedClient As Api.Client
            Get
                Return Me.SelectedItem
            End Get
            Set(value As Api.Client)
                Me.SelectedItem = value
            End Set
        End Property

        Protected Overrides Sub OnSelectedItemChanged()
            RaiseEvent SelectedClientChanged()
        End Sub
    End Class

    Public Class ControlBusinessYears
        Inherits ControlItems(Of Api.BusinessYears, Api.BusinessYear)

        Public Event SelectedBusinessYearChanged()

        Public Sub New()
            MyBase.New(Function(y) y.Id, Function(y) y.Name)
        End Sub

        Public Property BusinessYears As Api.BusinessYears
            Get
                Return Me.ItemList
            End Get
            Set(value As Api.BusinessYears)
                Me.ItemList = value
            End Set
        End Property

        Public Property SelectedBusinessYear As Api.BusinessYear
            Get
                Return Me.SelectedItem
            End Get
            Set(value As Api.BusinessYear)
                Me.SelectedItem = value
            End Set
        End Property

        Protected Overrides Sub OnSelectedItemChanged()
            RaiseEvent SelectedBusinessYearChanged()
        End Sub
    End Class

    Public Class ControlBabs
        Inherits ControlItems(Of Api.Babs, Api.Bab)

        Public Event SelectedBABChanged()

        Public Property RaiseSelectedBabChangedEvent As Boolean = True

        Public Sub New()
            MyBase.New(Function(b) b.Id, Function(b) b.Name)
        End Sub

        Public Property Babs As Api.Babs
            Get
                Return Me.ItemList
            End Get
            Set(value As Api.Babs)
                Me.ItemList = value
            End Set
        End Property

        Public Property SelectedBAB As Api.Bab
            Get
                Return Me.SelectedItem
            End Get
            Set(value As Api.Bab)
                Me.SelectedItem = value
            End Set
        End Property

        Protected Overrides Sub OnSelectedItemChanged()
            If Me.RaiseSelectedBabChangedEvent Then RaiseEvent SelectedBABChanged()
        End Sub
    End Class

    Public Class ControlDesignViews
        Inherits ControlItems(Of Api.DesignViews, Api.DesignView)

        Public Event SelectedViewChanged()

        Public Sub New()
            MyBase.New(Function(v) v.Id, Function(v) v.Name)
        End Sub

        Public Property DesignViews As Api.DesignViews
            Get
                Return Me.ItemList
            End Get
            Set(value As Api.DesignViews)
                Me.ItemList = value
            End Set
        End Property

        Public Property SelectedView As Api.DesignView
            Get
                Return Me.SelectedItem
            End Get
            Set(value As Api.DesignView)
                Me.SelectedItem = value
            End Set
        End Property

        Protected Overrides Sub OnSelectedItemChanged()
            RaiseEvent SelectedViewChanged()
        End Sub
    End Class

End Namespace
