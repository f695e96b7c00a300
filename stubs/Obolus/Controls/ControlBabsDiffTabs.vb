' Stand-in for the maker's ControlBabsDiffTabs (Ixtelix.Obolus.Controls): the BAB list and the difference columns on two tabs.
Imports Api = Ixtelix.Obolus.Api

Namespace Ixtelix.Obolus.Controls

    Public Class ControlBabsDiffTabs
        Inherits UserControl

        Public Event BabsSelectionChanged()

        Private ReadOnly tabList As New TabPage, tabDiff As New TabPage
        Private ReadOnly lblTitle As New Label With {.Dock = DockStyle.Left, .AutoSize = True}
        Private ReadOnly lblPeriods As New Label With {.Dock = DockStyle.Right, .AutoSize = True}
        Private ReadOnly lblTop As New Label With {.Dock = DockStyle.Top, .AutoSize = True}
        Private ReadOnly lblBottom As New Label With {.Dock = DockStyle.Bottom, .AutoSize = True}
        Private WithEvents dgvBabs As DataGridView = NewGrid("dgvBabs")
        Private WithEvents dgvDiffs As DataGridView = NewGrid("dgvDiffs")
        Private WithEvents tsmMoveUp As New ToolStripMenuItem With {.Name = "tsmMoveUp"}
        Private WithEvents tsmMoveDown As New ToolStripMenuItem With {.Name = "tsmMoveDown"}
        Private ReadOnly colKind As DataGridViewComboBoxColumn = NewCombo("colKind", 0)
        Private ReadOnly _diffs As New DiffDefinitions
        Private _bab As Api.Bab
        Private _client As Api.Client
        Private _pending As List(Of String())
        Private _pendingText As String
        Private _loading As Boolean
        Private _lastChecked As String

        Public Sub New()
            Dim head As New Panel With {.Dock = DockStyle.Top, .Height = 18}
            head.Controls.AddRange(New Control() {lblPeriods, lblTitle})
            dgvBabs.AllowUserToAddRows = False
            dgvBabs.Columns.AddRange(New DataGridViewCheckBoxColumn With {.Name = "colCheck", .Width = 24},
                New DataGridViewTextBoxColumn With {.Name = "colDescr", .ReadOnly = True, .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill},
                NewCombo("colFrom", 12), NewCombo("colTo", 12))
            dgvBabs.ContextMenuStrip = New ContextMenuStrip
            dgvBabs.ContextMenuStrip.Items.AddRange(New ToolStripItem() {tsmMoveUp, tsmMoveDown})
            tabList.Controls.AddRange(New Control() {dgvBabs, lblBottom, head, lblTop})
            dgvDiffs.Columns.AddRange(New DataGridViewCheckBoxColumn With {.Name = "colActive", .Width = 24},
                New DataGridViewTextBoxColumn With {.Name = "colCaption"}, NewCombo("colPosition", 10), colKind,
                NewCombo("colColumnFrom", 10), NewCombo("colColumnTo", 10))
            tabDiff.Controls.Add(dgvDiffs)
            ApplyTexts()
            Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
            tabs.TabPages.AddRange({tabList, tabDiff})
            Me.Controls.Add(tabs)
            Me.Size = New Size(300, 260)
        End Sub

        Private Shared Function NewGrid(name As String) As DataGridView
            Return New DataGridView With {.Name = name, .Dock = DockStyle.Fill}
        End Function

        Private Shared Function NewCombo(name As String, count As Integer) As DataGridViewComboBoxColumn
            Dim col As New DataGridViewComboBoxColumn With {.Name = name, .Width = 45}
            For i = 1 To count
                col.Items.Add(i)
            Next
            Return col
        End Function

        Public Property TabBabsListName As String
        Public Property TabBabsDiffName As String
        Public Property Title As String
        Public Property PeriodsTitle As String
        Public Property colCheckboxToolTip As String
        Public Property colDescrTitle As String
        Public Property colDescrToolTip As String
        Public Property PeriodsFromLabel As String
        Public Property PeriodsToLabel As String
        Public Property tsmMoveUpText As String
        Public Property tsmMoveDownText As String
        ' The caption of a new difference and the title of the kind column.
        Public Property DiffColDefaultValue As String = "Diff"
        Public Property DiffColumnCaptionTitle As String
        Public Property DiffColumnPosTitle As String
        Public Property DiffColumnFromTitle As String
        Public Property DiffColumnToTitle As String
        Public Property DiffColumnActiveToolTipText As String
        Public Property DiffColumnCaptionToolTipText As String
        Public Property DiffColumnPosToolTipText As String
        Public Property DiffColumnDiffToolTipText As String
        Public Property DiffColumnFromToolTipText As String
        Public Property DiffColumnToToolTipText As String
        Public Property DiffValueText As String = "Value"
        Public Property DiffPercText As String = "%"

        ' Runs on load and when the list is filled.
        Private Sub ApplyTexts()
            tabList.Text = Me.TabBabsListName
            tabDiff.Text = Me.TabBabsDiffName
            lblTitle.Text = Me.Title
            lblPeriods.Text = Me.PeriodsTitle
            lblTop.Text = Opt("ControlBabsListTopLabelText")
            lblBottom.Text = Opt("ControlBabsListBottomLabelText")
            tsmMoveUp.Text = Me.tsmMoveUpText
            tsmMoveDown.Text = Me.tsmMoveDownText
            SetColumns(dgvBabs, {Nothing, colDescrTitle, PeriodsFromLabel, PeriodsToLabel}, {colCheckboxToolTip, colDescrToolTip, PeriodsTitle, PeriodsTitle})
            SetColumns(dgvDiffs, {Nothing, DiffColumnCaptionTitle, DiffColumnPosTitle, DiffColDefaultValue, DiffColumnFromTitle, DiffColumnToTitle},
                {DiffColumnActiveToolTipText, DiffColumnCaptionToolTipText, DiffColumnPosToolTipText, DiffColumnDiffToolTipText, DiffColumnFromToolTipText, DiffColumnToToolTipText})
            colKind.Items.Clear()
            colKind.Items.AddRange(Me.DiffValueText, Me.DiffPercText)
        End Sub

        Private Shared Sub SetColumns(grid As DataGridView, titles As String(), toolTips As String())
            For i = 0 To titles.Length - 1
                grid.Columns(i).HeaderText = titles(i)
                grid.Columns(i).ToolTipText = toolTips(i)
            Next
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            ApplyTexts()
        End Sub

        Private Function Opt(key As String) As String
            Dim value As String = Nothing
            Me.Resource.TryGetValue(key, value)
            Return value
        End Function

        Private Function Res(key As String) As String
            Return If(Opt(key), key)
        End Function

        Public Property oboApp As Api.Application
        Public Property MaxCheckedItems As Integer = 8
        Public ReadOnly Property Resource As New Dictionary(Of String, String)

        Public ReadOnly Property DiffCollection As DiffDefinitions
            Get
                SyncDiffs()
                Return _diffs
            End Get
        End Property

        ' Setting it fills the list with the current client's BABs unless they are shown already.
        Public Property Bab As Api.Bab
            Get
                Return _bab
            End Get
            Set(value As Api.Bab)
                _bab = value
                FillBabs()
            End Set
        End Property

        Public Sub OnBabsSelectionChanged()
            RaiseEvent BabsSelectionChanged()
        End Sub

        Public Sub ClearControls()
            _loading = True
            dgvBabs.Rows.Clear()
            dgvDiffs.Rows.Clear()
            _loading = False
            _client = Nothing
            CheckedChanged()
        End Sub

        Private Sub FillBabs()
            ApplyTexts()
            Dim client = If(Me.oboApp Is Nothing, Nothing, Me.oboApp.SelectedClient)
            If client Is Nothing OrElse (_client IsNot Nothing AndAlso _client.Id = client.Id AndAlso dgvBabs.Rows.Count > 0) Then Return
            _client = client
            _loading = True
            dgvBabs.Rows.Clear()
            For Each yr In client.BusinessYears
                For Each b In yr.Babs
                    Dim first = 0, last = 0
                    For m = 1 To 12
                        If (CInt(b.CalculatedPeriods) And (1 << (m - 1))) <> 0 Then
                            If first = 0 Then first = m
                            last = m
                        End If
                    Next
                    dgvBabs.Rows(dgvBabs.Rows.Add(False, b.Name & " (" & yr.Name & ")", Cell(first), Cell(last))).Tag = b
                Next
            Next
            _loading = False
            If _pending IsNot Nothing AndAlso dgvBabs.Rows.Count > 0 Then
                ApplyBabs(_pending)
                _pending = Nothing
                _pendingText = Nothing
            End If
            CheckedChanged()
        End Sub

        Private Shared Function Cell(n As Integer) As Object
            If n > 0 Then Return n
            Return Nothing
        End Function

        Private Shared Function Num(value As Object) As Integer
            Return If(IsNumeric(value), CInt(value), 0)
        End Function

        ' Whether the checked BABs differ from the last call (Mono commits unchanged values again).
        Private Function CheckedChanged() As Boolean
            Dim keys = String.Join(vbTab, CheckedRows().Select(Function(r) CType(r.Tag, Api.Bab).Key))
            CheckedChanged = keys <> _lastChecked
            _lastChecked = keys
        End Function

        Private Function CheckedRows() As List(Of DataGridViewRow)
            Return dgvBabs.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Equals(r.Cells(0).Value, True)).ToList()
        End Function

        Public ReadOnly Property SelectedBabs As BabViewModels
            Get
                Dim list As New BabViewModels
                For Each r In CheckedRows()
                    Dim a = Num(r.Cells(2).Value), b = Num(r.Cells(3).Value), p = 0
                    If a > 0 AndAlso b > 0 Then
                        For m = Math.Min(a, b) To Math.Max(a, b)
                            p = p Or (1 << (m - 1))
                        Next
                    End If
                    list.Add(New BabViewModel With {.BabKey = CType(r.Tag, Api.Bab).Key, .Description = CStr(r.Cells(1).Value), .Periods = CType(p, Api.Periods)})
                Next
                Return list
            End Get
        End Property

        Public ReadOnly Property SelectedDiffs As DiffDefinitions
            Get
                SyncDiffs()
                Return New DiffDefinitions(_diffs.Where(Function(d) d.Active AndAlso _diffs.Validate(d) Is Nothing).OrderBy(Function(d) d.Position))
            End Get
        End Property

        Public ReadOnly Property ErrorText As String
            Get
                If CheckedRows().Count = 0 Then Return Res("ControlBabsListErrorTextZeroNodes")
                SyncDiffs()
                For Each d In _diffs.Where(Function(x) x.Active)
                    Dim msg = _diffs.Validate(d)
                    If msg IsNot Nothing Then Return msg
                Next
                Return ""
            End Get
        End Property

        ' The grid's rows into DiffCollection; each row shows the rule it breaks.
        Private Sub SyncDiffs()
            _diffs.Clear()
            For Each r As DataGridViewRow In dgvDiffs.Rows
                If r.IsNewRow Then Continue For
                If r.Tag Is Nothing Then
                    ' A new row: defaults into its empty cells.
                    r.Tag = True
                    _loading = True
                    Dim defaults = {True, Me.DiffColDefaultValue, Nothing, Me.DiffValueText}
                    For c = 0 To 3
                        If r.Cells(c).Value Is Nothing Then r.Cells(c).Value = defaults(c)
                    Next
                    _loading = False
                End If
                _diffs.Add(New DiffDefinition With {.Active = Equals(r.Cells(0).Value, True), .Caption = Convert.ToString(r.Cells(1).Value),
                    .Position = Num(r.Cells(2).Value), .DiffType = If(Equals(r.Cells(3).Value, Me.DiffPercText), 1, 0),
                    .ColumnFrom = Num(r.Cells(4).Value), .ColumnTo = Num(r.Cells(5).Value)})
            Next
            For i = 0 To _diffs.Count - 1
                dgvDiffs.Rows(i).ErrorText = If(_diffs.Validate(_diffs(i)), "")
            Next
        End Sub

        ' "BabList", then a line a BAB: key, checked (0/1), month from, month to (0 none), tab-separated.
        Public Property DocProperty As String
            Get
                If dgvBabs.Rows.Count = 0 Then Return If(_pendingText, "")
                Dim lines As New List(Of String) From {"BabList"}
                For Each r As DataGridViewRow In dgvBabs.Rows
                    lines.Add(String.Join(vbTab, CType(r.Tag, Api.Bab).Key, If(Equals(r.Cells(0).Value, True), 1, 0), Num(r.Cells(2).Value), Num(r.Cells(3).Value)))
                Next
                Return String.Join(vbLf, lines)
            End Get
            Set(value As String)
                If String.IsNullOrWhiteSpace(value) Then Return
                Dim entries = ReadDoc(value, "BabList", -1, 1, 12, 12)
                If entries Is Nothing Then Return
                If dgvBabs.Rows.Count = 0 Then
                    _pending = entries
                    _pendingText = value
                Else
                    ApplyBabs(entries)
                End If
            End Set
        End Property

        ' "DiffList", then a line a difference: active (0/1), caption, position, kind, from, to (0 none), tab-separated.
        Public Property DiffDocProperty As String
            Get
                SyncDiffs()
                Dim lines As New List(Of String) From {"DiffList"}
                For Each d In _diffs
                    lines.Add(String.Join(vbTab, If(d.Active, 1, 0), d.Caption, d.Position, d.DiffType, d.ColumnFrom, d.ColumnTo))
                Next
                Return String.Join(vbLf, lines)
            End Get
            Set(value As String)
                If String.IsNullOrWhiteSpace(value) Then Return
                Dim entries = ReadDoc(value, "DiffList", 1, -1, 10, 1, 10, 10)
                If entries Is Nothing Then Return
                dgvDiffs.Rows.Clear()
                For Each f In entries
                    dgvDiffs.Rows.Add(f(0) = "1", f(1), Cell(CInt(f(2))), If(f(3) = "1", Me.DiffPercText, Me.DiffValueText), Cell(CInt(f(4))), Cell(CInt(f(5))))
                Next
            End Set
        End Property

        ' The fields of the lines after the header, field i a number 0..max(i) or (max(i) < 0) any text; Nothing when unreadable.
        Private Function ReadDoc(text As String, header As String, ParamArray max() As Integer) As List(Of String())
            Dim lines = text.Replace(vbCr, "").Split(ChrW(10)).Where(Function(l) l <> "").ToList()
            Dim fields = lines.Skip(1).Select(Function(l) l.Split(ChrW(9))).ToList()
            If lines(0) = header AndAlso fields.All(Function(f) f.Length = max.Length AndAlso f.Where(Function(s, i) Not InRange(s, max(i))).Count = 0) Then Return fields
            MessageBox.Show(Res("ErrorDeserializationBabs"), Res("ErrorReadingDocumentProperty"))
            Return Nothing
        End Function

        Private Shared Function InRange(s As String, max As Integer) As Boolean
            Dim n As Integer
            Return max < 0 OrElse (Integer.TryParse(s, n) AndAlso n >= 0 AndAlso n <= max)
        End Function

        ' Rows in the entries' order (the others after them), with their checks and months.
        Private Sub ApplyBabs(entries As List(Of String()))
            Dim rows = dgvBabs.Rows.Cast(Of DataGridViewRow)().Select(Function(r) RowValues(r)).ToList()
            Dim ordered As New List(Of Object())
            For Each f In entries
                Dim v = rows.FirstOrDefault(Function(x) CType(x(0), Api.Bab).Key = f(0))
                If v Is Nothing Then Continue For
                rows.Remove(v)
                v(1) = (f(1) = "1")
                If CInt(f(2)) > 0 Then v(3) = CInt(f(2))
                If CInt(f(3)) > 0 Then v(4) = CInt(f(3))
                ordered.Add(v)
            Next
            ordered.AddRange(rows)
            For i = 0 To ordered.Count - 1
                SetRow(dgvBabs.Rows(i), ordered(i))
            Next
        End Sub

        Private Shared Function RowValues(r As DataGridViewRow) As Object()
            Return {r.Tag, r.Cells(0).Value, r.Cells(1).Value, r.Cells(2).Value, r.Cells(3).Value}
        End Function

        Private Sub SetRow(r As DataGridViewRow, values As Object())
            _loading = True
            r.Tag = values(0)
            For c = 0 To 3
                r.Cells(c).Value = values(c + 1)
            Next
            _loading = False
            CheckedChanged()
        End Sub

        ' Check boxes and drop-downs take effect at once.
        Private Sub Grid_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgvBabs.CurrentCellDirtyStateChanged, dgvDiffs.CurrentCellDirtyStateChanged
            Dim grid = CType(sender, DataGridView)
            If grid.IsCurrentCellDirty AndAlso Not TypeOf grid.CurrentCell Is DataGridViewTextBoxCell Then grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End Sub

        ' Mono toggles a check box without marking the cell dirty.
        Private Sub Grid_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvBabs.CellContentClick, dgvDiffs.CellContentClick
            Dim cell = CType(sender, DataGridView).CurrentCell
            If TypeOf cell Is DataGridViewCheckBoxCell AndAlso Not Equals(cell.EditedFormattedValue, cell.Value) Then CType(sender, DataGridView).CommitEdit(DataGridViewDataErrorContexts.Commit)
        End Sub

        Private Sub Grid_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvBabs.DataError, dgvDiffs.DataError
        End Sub

        Private Sub dgvBabs_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvBabs.CellValueChanged
            If _loading OrElse e.ColumnIndex <> 0 OrElse e.RowIndex < 0 Then Return
            Dim cell = dgvBabs(0, e.RowIndex)
            If Equals(cell.Value, True) AndAlso CheckedRows().Count > Me.MaxCheckedItems Then
                _loading = True
                cell.Value = False
                If cell.IsInEditMode Then CType(cell, IDataGridViewEditingCell).EditingCellFormattedValue = False
                _loading = False
            ElseIf CheckedChanged() Then
                Me.OnBabsSelectionChanged()
            End If
        End Sub

        Private Sub dgvBabs_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvBabs.CellMouseDown
            If e.Button = MouseButtons.Right AndAlso e.RowIndex >= 0 Then dgvBabs.CurrentCell = dgvBabs(1, e.RowIndex)
        End Sub

        ' Moves the current row up or down by swapping its values with the neighbour's.
        Private Sub tsmMove_Click(sender As Object, e As EventArgs) Handles tsmMoveUp.Click, tsmMoveDown.Click
            If dgvBabs.CurrentRow Is Nothing Then Return
            Dim i = dgvBabs.CurrentRow.Index, j = i + If(sender Is tsmMoveUp, -1, 1)
            If j < 0 OrElse j >= dgvBabs.Rows.Count Then Return
            dgvBabs.EndEdit()
            Dim a = RowValues(dgvBabs.Rows(i))
            SetRow(dgvBabs.Rows(i), RowValues(dgvBabs.Rows(j)))
            SetRow(dgvBabs.Rows(j), a)
            dgvBabs.CurrentCell = dgvBabs(dgvBabs.CurrentCell.ColumnIndex, j)
        End Sub

        Private Sub dgvDiffs_Changed(sender As Object, e As EventArgs) Handles dgvDiffs.CellValueChanged, dgvDiffs.RowsAdded, dgvDiffs.RowsRemoved
            If Not _loading Then SyncDiffs()
        End Sub

    End Class

End Namespace
