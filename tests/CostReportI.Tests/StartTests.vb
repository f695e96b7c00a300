' Jobs 1-3: the document's start, the refused login and a start that fails.
Imports Ixtelix.Obolus.Controls

Public Class StartTests
    Inherits HostTest

    <Fact>
    Public Sub StartShowsLogoAndFilledPanelAndActivationShowsPane()
        Dim host = Start()
        Dim pane = host.Customization.ActionsPane
        Assert.NotNull(Find(Of ControlLogo)(pane))
        Assert.NotNull(Find(Of CostReport_I.ControlParameters)(pane))
        Assert.Equal("Muster GmbH", Find(Of ControlClients)(pane).SelectedClient.Name)
        Assert.Equal(3, Find(Of ControlDesNodesFromTo)(pane).DesNds.Count)
        host.Document.Activate()
        Assert.True(host.TaskPane.Visible)
        Assert.Equal(450, host.TaskPane.Width)
        Assert.Empty(Messages)
    End Sub
End Class
