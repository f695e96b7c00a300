' Job 5: the BAB list and the difference columns of the panel, and their rules.
Imports Ixtelix.Obolus.Controls

Public Class BabListTests
    Inherits HostTest

    <Fact>
    Public Sub CheckedBabsInListOrderAndValidDifferencesReachThePanel()
        Dim pane = Start().Customization.ActionsPane
        Dim panel = Find(Of CostReport_I.ControlParameters)(pane)
        Dim babs = Find(Of DataGridView)(pane, "dgvBabs"), diffs = Find(Of DataGridView)(pane, "dgvDiffs")
        babs.Rows(0).Cells("colCheck").Value = True
        babs.Rows(0).Cells("colTo").Value = 2
        babs.Rows(3).Cells("colCheck").Value = True
        ' Each pass selects the row the moved entry has just reached, so three moves carry row 3
        ' to the top, ahead of row 0 in the expected order.
        For Each row In {3, 2, 1}
            babs.CurrentCell = babs(1, row)
            babs.ContextMenuStrip.Items("tsmMoveUp").PerformClick()
        Next
        ' Cells go checked, caption, position, difference type text, from column, to column;
        ' DiffValueText shows up as DiffType 0 and DiffPercText as 1 in the expected strings.
        diffs.Rows.Add(True, "Abw", 3, panel.ctrlBabsTabs.DiffValueText, 1, 2)
        diffs.Rows.Add(True, "Proz", 4, panel.ctrlBabsTabs.DiffPercText, 2, 1)

        Assert.Equal({"Plan (2026)|PLAN2026|63", "Ist (2025)|IST2025|3"},
                     panel.SelectedBabs.Select(Function(b) $"{b.Description}|{b.BabKey}|{CInt(b.Periods)}"))
        Assert.Equal({"Abw|3|0|1|2", "Proz|4|1|2|1"},
                     panel.SelectedDiffs.Select(Function(d) $"{d.Caption}|{d.Position}|{d.DiffType}|{d.ColumnFrom}|{d.ColumnTo}"))
        Assert.Equal("", panel.ErrorText)
    End Sub

    ''' <summary>
    ''' Row 0 breaks one rule per case; row 1, caption B at position 5 from 1 to 2, supplies the
    ''' caption and position the first and third cases collide with.
    ''' </summary>
    <Theory>
    <InlineData("B", 3, 1, 2, "Die Bezeichnung muss eindeutig sein.")>
    <InlineData("A", Nothing, 1, 2, "Bitte eine Position wählen.")>
    <InlineData("A", 5, 1, 2, "Diese Position ist schon von einer anderen Differenz belegt.")>
    <InlineData("A", 3, Nothing, 2, "Bitte eine Von-Spalte wählen.")>
    <InlineData("A", 3, 1, Nothing, "Bitte eine Bis-Spalte wählen.")>
    <InlineData("A", 3, 3, 2, "Die Von-Spalte darf nicht die eigene Position der Differenz sein.")>
    <InlineData("A", 3, 1, 3, "Die Bis-Spalte darf nicht die eigene Position der Differenz sein.")>
    <InlineData("A", 3, 2, 2, "Von- und Bis-Spalte müssen verschieden sein.")>
    Public Sub EachBrokenDifferenceRuleGivesItsMessage(caption As String, position As Object, columnFrom As Object, columnTo As Object, message As String)
        Dim pane = Start().Customization.ActionsPane
        Dim panel = Find(Of CostReport_I.ControlParameters)(pane), diffs = Find(Of DataGridView)(pane, "dgvDiffs")
        Find(Of DataGridView)(pane, "dgvBabs").Rows(0).Cells("colCheck").Value = True
        diffs.Rows.Add(True, caption, position, panel.ctrlBabsTabs.DiffValueText, columnFrom, columnTo)
        ' It is added after row 0, yet row 0 gets the message, so a clash with a later row counts
        ' as well.
        diffs.Rows.Add(True, "B", 5, panel.ctrlBabsTabs.DiffValueText, 1, 2)
        Assert.Equal(message, panel.ErrorText)
        Assert.Equal(message, diffs.Rows(0).ErrorText)
        ' A row with an error is left out of SelectedDiffs.
        Assert.DoesNotContain(panel.SelectedDiffs, Function(d) d.Caption = "A")
    End Sub

    <Fact>
    Public Sub CheckLimitHoldsAndNoCheckedBabGivesTheZeroNodesText()
        Dim pane = Start().Customization.ActionsPane
        Dim panel = Find(Of CostReport_I.ControlParameters)(pane), babs = Find(Of DataGridView)(pane, "dgvBabs")
        ' Read before any row is ticked, so the panel's error for an empty selection is in place
        ' from the start.
        Assert.Equal("Bitte in der BAB-Liste mindestens einen BAB anhaken.", panel.ErrorText)
        panel.ctrlBabsTabs.MaxCheckedItems = 2
        ' The third check goes past MaxCheckedItems of 2, so only rows 0 and 1, IST2025 and
        ' PLAN2025, end up selected.
        For row = 0 To 2
            babs.Rows(row).Cells("colCheck").Value = True
        Next
        Assert.Equal({"IST2025", "PLAN2025"}, panel.SelectedBabs.Select(Function(b) b.BabKey))
    End Sub

    <Fact>
    Public Sub UnreadableSavedListShowsItsMessageAndLeavesTheList()
        Dim pane = Start().Customization.ActionsPane
        Dim panel = Find(Of CostReport_I.ControlParameters)(pane)
        Find(Of DataGridView)(pane, "dgvBabs").Rows(1).Cells("colCheck").Value = True
        Dim saved = panel.ctrlBabsTabs.DocProperty
        ' An unreadable value must raise exactly one message and change neither the stored list
        ' nor the selection.
        panel.ctrlBabsTabs.DocProperty = "this is no BAB list"
        Assert.Equal({"Die gespeicherte BAB-Liste konnte nicht gelesen werden."}, Messages)
        Assert.Equal(saved, panel.ctrlBabsTabs.DocProperty)
        Assert.Equal({"PLAN2025"}, panel.SelectedBabs.Select(Function(b) b.BabKey))
    End Sub
End Class
