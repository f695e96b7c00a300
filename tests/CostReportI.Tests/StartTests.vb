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

    <Fact>
    Public Sub RefusedLoginShowsOnlyLoginButtonUntilDataIsThere()
        Dim missing = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        Dim host = Start(data:=missing)
        Dim pane = host.Customization.ActionsPane
        Dim login = Assert.IsType(Of Button)(Assert.Single(pane.Controls.Cast(Of Control)))
        Assert.Equal("Anmelden", login.Text)
        IO.File.Copy(Sample, missing)
        login.PerformClick()
        Assert.DoesNotContain(login, pane.Controls.Cast(Of Control))
        Assert.NotNull(Find(Of ControlLogo)(pane))
        Assert.Equal("Muster GmbH", Find(Of ControlClients)(pane).SelectedClient.Name)
    End Sub

    <Fact>
    Public Sub FailingStartShowsErrorControlWithTheExceptionAndKeepsTheSheet()
        ' The text "no BAB" in F5 cannot be converted, so the start must fail with an
        ' InvalidCastException. The exception is shown in a ControlError as the only control, and
        ' the user's data in Sheet1 stays.
        Dim host = Start(prepare:=Sub(book)
                                      book.Worksheet("Resources").Cell("F5").Value = "no BAB"
                                      book.Worksheet("Sheet1").Cell("A1").Value = "Meine Daten"
                                  End Sub)
        Dim shown = Assert.IsType(Of ControlError)(Assert.Single(host.Customization.ActionsPane.Controls.Cast(Of Control)))
        Assert.IsType(Of InvalidCastException)(shown.Exception)
        Assert.Equal("Meine Daten", host.Document.Worksheets("Sheet1").Range("A1").Value)
    End Sub
End Class
