' Stand-in for the Obolus Update control (button, check boxes, a label at the bottom); WinForms.
Namespace Ixtelix.Obolus.Controls

    Public Class ControlUpdate
        Inherits ControlOleColors

        Public Event UpdateFired()

        Private WithEvents btnUpdate As New Button With {.Name = "btnUpdate", .Dock = DockStyle.Top, .Height = 28}
        Private lblBottom As Label
        Private _updatingData As Boolean

        Public Sub New()
            Me.Padding = New Padding(3)
            Me.AddAtBottom(Me.btnUpdate)
        End Sub

        Public Property Title As String
            Get
                Return Me.btnUpdate.Text
            End Get
            Set(value As String)
                Me.btnUpdate.Text = value
            End Set
        End Property

        ''' <summary>The button is disabled while True.</summary>
        Public Property UpdatingData As Boolean
            Get
                Return Me._updatingData
            End Get
            Set(value As Boolean)
                Me._updatingData = value
                Me.btnUpdate.Enabled = Not value
            End Set
        End Property

        Public Sub AddCheckbox(text As String, checked As Boolean)
            Me.AddAtBottom(New CheckBox With {.Name = "chk" & text, .Text = text, .Checked = checked, .Dock = DockStyle.Top, .Height = 24})
        End Sub

        ''' <summary>Whether the check box with this text is checked; False for an unknown text.</summary>
        Public Function IsCheckboxChecked(text As String) As Boolean
            Return Me.Controls.OfType(Of CheckBox)().Any(Function(c) c.Text = text AndAlso c.Checked)
        End Function

        Public Sub AddLabelOnBottom(name As String, text As String)
            Me.RemoveLabelOnBottom()
            Me.lblBottom = New Label With {.Name = name, .Text = text, .Dock = DockStyle.Top, .Height = 40}
            Me.AddAtBottom(Me.lblBottom)
        End Sub

        Public Sub RemoveLabelOnBottom()
            If Me.lblBottom Is Nothing Then Return
            Me.Controls.Remove(Me.lblBottom)
            Me.lblBottom.Dispose()
            Me.lblBottom = Nothing
            Me.FitHeight()
        End Sub

        Private Sub AddAtBottom(ctrl As Control)
            Me.Controls.Add(ctrl)
            Me.Controls.SetChildIndex(ctrl, 0)
            Me.FitHeight()
        End Sub

        Private Sub FitHeight()
            Me.Height = Me.Padding.Vertical + Me.Controls.Cast(Of Control)().Sum(Function(c) c.Height)
        End Sub

        Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
            RaiseEvent UpdateFired()
        End Sub
    End Class

End Namespace
