' Stand-in for the Obolus error control: shows an exception's type and message; WinForms.
Namespace Ixtelix.Obolus.Controls

    Public Class ControlError
        Inherits UserControl

        Private ReadOnly txtError As New TextBox With {.Name = "txtError", .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}
        Private _exception As System.Exception

        Public Sub New()
            Me.Dock = DockStyle.Fill
            Me.Controls.Add(Me.txtError)
        End Sub

        Public Property Exception As System.Exception
            Get
                Return Me._exception
            End Get
            Set(value As System.Exception)
                Me._exception = value
                Me.txtError.Text = If(value Is Nothing, "", value.GetType().FullName & ": " & value.Message)
            End Set
        End Property
    End Class

End Namespace
