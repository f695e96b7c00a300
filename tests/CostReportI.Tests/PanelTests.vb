' Job 4: choosing client, business year, BAB and view fills the lists below; the rules it rests on.
Imports Ixtelix.Obolus.Controls

Public Class PanelTests
    Inherits HostTest

    ''' <summary>
    ''' Joins the items of the named drop-down inside a list control with commas, so an empty
    ''' drop-down gives "" and a whole list can be checked in one assertion.
    ''' </summary>
    Private Shared Function Shown(list As Control, Optional combo As String = "cboItems") As String
        Return String.Join(",", Find(Of ComboBox)(list, combo).Items.Cast(Of Object))
    End Function

    <Fact>
    Public Sub ChoosingClientYearAndBabFillsTheListsBelow()
        Dim pane = Start().Customization.ActionsPane
        Dim clients = Find(Of ControlClients)(pane), years = Find(Of ControlBusinessYears)(pane)
        Dim babs = Find(Of ControlBabs)(pane), views = Find(Of ControlDesignViews)(pane)
        Dim nodes = Find(Of ControlDesNodesFromTo)(pane)
        Dim update = Find(Of ControlUpdate)(Find(Of ControlCollapsible)(pane))

        ' The test expects a client without business years to leave years, views and the
        ' cost-centre end empty, and to keep update disabled.
        Choose(clients, "Leer AG")
        Assert.Equal("", Shown(years))
        Assert.Equal("", Shown(views))
        Assert.Equal("", Shown(nodes, "cboTo"))
        Assert.False(update.Enabled)

        Choose(clients, "Muster GmbH")
        Assert.Equal("2025,2026", Shown(years))
        Assert.Equal("Ist,Plan", Shown(babs))
        Assert.Equal("Standard", Shown(views))
        Assert.Equal("*,Verwaltung,Vertrieb,Handel", Shown(nodes, "cboFrom"))
        Assert.True(update.Enabled)

        ' A new year reloads the BAB list, which gains Forecast. Forecast disables update and
        ' shows the period error label. Choosing Plan again removes the label, so Find returns
        ' Nothing, and enables update again.
        Choose(years, "2026")
        Assert.Equal("Ist,Plan,Forecast", Shown(babs))
        Choose(babs, "Forecast")
        Assert.False(update.Enabled)
        Assert.Equal("Dieser BAB hat keine gerechneten Perioden.", Find(Of Label)(update, "lblErrorPeriods").Text)
        Choose(babs, "Plan")
        Assert.True(update.Enabled)
        Assert.Null(Find(Of Label)(update, "lblErrorPeriods"))
        ' The answerer in HostTest records every message box, so an empty list means that no step
        ' showed one.
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub CostCentreRangeWithEmptyEndsRunsToFirstAndLast()
        Dim pane = Start().Customization.ActionsPane
        Dim panel = Find(Of CostReport_I.ControlParameters)(pane), nodes = Find(Of ControlDesNodesFromTo)(pane)
        Dim ids = Function() String.Join(",", panel.SelectedDesNds.Select(Function(n) n.Id))
        Assert.Equal("100,200,300", ids())
        Choose(nodes, "Vertrieb", "cboTo")
        Assert.Equal("100,200", ids())
        Choose(nodes, "Vertrieb", "cboFrom")
        Choose(nodes, "*", "cboTo")
        Assert.Equal("200,300", ids())
    End Sub

    <Fact>
    Public Sub CheckingABabInTheListKeepsTheChosenBabWithoutRaisingItsEvent()
        Dim pane = Start().Customization.ActionsPane
        Dim babs = Find(Of ControlBabs)(pane)
        Choose(babs, "Plan")
        Dim raised = 0
        AddHandler babs.SelectedBABChanged, Sub() raised += 1
        ' Ticking the check cell straight in the grid must not move SelectedBAB or raise
        ' SelectedBABChanged, and RaiseSelectedBabChangedEvent must be true again afterwards.
        Find(Of DataGridView)(pane, "dgvBabs").Rows(0).Cells(0).Value = True
        Assert.Equal("Plan", babs.SelectedBAB.Name)
        Assert.Equal(0, raised)
        Assert.True(babs.RaiseSelectedBabChangedEvent)
    End Sub
End Class
