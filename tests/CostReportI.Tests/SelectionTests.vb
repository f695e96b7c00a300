' Jobs 7-9: Save keeps the selections in Resources!F3:F10, Close in My.Settings; the texts follow the
' user's language. Then the branches of ReadWriteDocProperty.
Imports Ixtelix.Obolus.Controls

Public Class SelectionTests
    Inherits HostTest

    ''' <summary>2026, Plan, cost centres Vertrieb to Handel, Ist (2025) checked and one difference.</summary>
    Private Shared Sub ChooseSelections(pane As Control)
        Choose(Find(Of ControlBusinessYears)(pane), "2026")
        Choose(Find(Of ControlBabs)(pane), "Plan")
        Dim nodes = Find(Of ControlDesNodesFromTo)(pane)
        Choose(nodes, "Vertrieb", "cboFrom")
        Choose(nodes, "Handel", "cboTo")
        Find(Of DataGridView)(pane, "dgvBabs").Rows(0).Cells("colCheck").Value = True
        Find(Of DataGridView)(pane, "dgvDiffs").Rows.Add(True, "Abw", 2, "Wert", 1, 3)
    End Sub

    ''' <summary>
    ''' Builds one "|"-joined string of what the panel holds: client, year, BAB key, view,
    ''' cost-centre ids, checked BAB keys and difference captions, so a whole restore is compared at
    ''' once.
    ''' </summary>
    Private Shared Function Restored(pane As Control) As String
        Dim panel = Find(Of CostReport_I.ControlParameters)(pane)
        Return String.Join("|", panel.SelectedClient.Name, panel.SelectedBusinessYear.Name, panel.SelectedBAB.Key, panel.SelectedDesignView.Name,
                           String.Join(",", panel.SelectedDesNds.Select(Function(n) n.Id)), String.Join(",", panel.SelectedBabs.Select(Function(b) b.BabKey)),
                           String.Join(",", panel.SelectedDiffs.Select(Function(d) d.Caption)))
    End Function

    <Fact>
    Public Sub SaveWritesTheSelectionsAndTheSavedDocumentRestoresThem()
        Dim host = Start()
        ChooseSelections(host.Customization.ActionsPane)
        ' SaveAll must write 1, 2026, 4, 1, 200 and 300 to F3:F8, the checked BAB keys to F9 and
        ' the differences to F10.
        host.SaveAll()
        Dim resources = host.Document.Worksheets("Resources")
        Assert.Equal("1|2026|4|1|200|300", String.Join("|", Enumerable.Range(3, 6).Select(Function(r) resources.Range("F" & r).Value)))
        Assert.Contains("IST2025", CStr(resources.Range("F9").Value))
        Assert.Contains("Abw", CStr(resources.Range("F10").Value))

        ' Reopening the saved file must bring back every choice. Reading the cells empties F3:F10
        ' again, as the null checks show.
        Dim again = Start(documentPath:=host.Document.FullName)
        Assert.Equal("Muster GmbH|2026|PLAN2026|Standard|200,300|IST2025|Abw", Restored(again.Customization.ActionsPane))
        Dim cells = again.Document.Worksheets("Resources").Range("F3:F10")
        Assert.All(Enumerable.Range(1, 8), Sub(r) Assert.Null(cells.Cells(r, 1).Value))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub CloseStoresTheSelectionsInTheSettingsAndANewDocumentStartsFromThem()
        Dim host = Start()
        ChooseSelections(host.Customization.ActionsPane)
        Dim panel = Find(Of CostReport_I.ControlParameters)(host.Customization.ActionsPane)
        Dim api = panel.oboApp
        host.Close()
        Assert.Null(panel.oboApp)
        Assert.Equal(0, api.Clients.Count)
        CostReport_I.My.MySettings.Default.Reload()
        Assert.Equal(4, CostReport_I.My.MySettings.Default.BabId)
        ' A fresh document has no saved cells, so the same choices must come from the settings.
        Assert.Equal("Muster GmbH|2026|PLAN2026|Standard|200,300|IST2025|Abw", Restored(Start().Customization.ActionsPane))
    End Sub

    <Theory>
    <InlineData("E", "Client|Business year|Cost centres")>
    <InlineData("D", "Mandant|Business year|Kostenstellen")>
    <InlineData("F", "Client (fr)|Business year|Kostenstellen")>
    Public Sub TextsFollowTheLanguageWithItsFallBacks(language As String, titles As String)
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey(LanguageKey).SetValue("Sprache", language)
        Dim pane = Start(prepare:=
            Sub(book)
                Dim sheet = book.Worksheet("Resources")
                Dim row = Function(key As String) sheet.Column(1).CellsUsed().First(Function(c) c.GetString() = key).WorksheetRow()
                row("ControlClientsTitle").Cell(4).Value = "Client (fr)"
                row("ControlBysTitle").Cell(3).Clear()
                row("ControlViewsTitle").Cell(1).Clear()
            End Sub).Customization.ActionsPane
        Dim title = Function(list As Control) Find(Of Label)(list, "lblTitle").Text
        ' The expected titles show the fall-backs. Under F, a missing text falls back to the D
        ' text ("Kostenstellen"). Under D, a cleared D text falls back to the E text ("Business
        ' year").
        Assert.Equal(titles, String.Join("|", title(Find(Of ControlClients)(pane)), title(Find(Of ControlBusinessYears)(pane)), title(Find(Of ControlDesNodesFromTo)(pane))))
        ' A key that cannot be found yields "ERR_" followed by the key.
        Assert.Equal("ERR_ControlViewsTitle", title(Find(Of ControlDesignViews)(pane)))
    End Sub

    <Fact>
    Public Sub ReadWriteDocPropertyReadsTheCellOrTheDefaultAndWritesOneCellAnArgument()
        Dim host = Start()
        Dim panel = Find(Of CostReport_I.ControlParameters)(host.Customization.ActionsPane)
        Dim resources = host.Document.Worksheets("Resources")
        resources.Range("F6").Value = "7"
        Assert.Equal("7", panel.ReadWriteDocProperty(6, True, "12"))
        Assert.Null(resources.Range("F6").Value)
        Assert.Equal("12", panel.ReadWriteDocProperty(6, True, "12"))

        resources.Range("F4").Value = "kept"
        ' With False, each argument that is passed writes its cell: the client to F3, the BAB to
        ' F5 and the differences to F10. Omitted arguments leave their cells alone, as the kept F4
        ' shows.
        panel.ReadWriteDocProperty(4, False, , panel.SelectedClient, , panel.SelectedBAB, BabDiffDocProperty:="diffs")
        Assert.Equal("1|kept|1|||||diffs", String.Join("|", Enumerable.Range(3, 8).Select(Function(r) resources.Range("F" & r).Value)))
    End Sub
End Class

