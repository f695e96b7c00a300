' Stand-in for the Obolus logo control: a blank placeholder of fixed height; WinForms.
Namespace Ixtelix.Obolus.Controls

    Public Class ControlLogo
        Inherits UserControl

        Public Sub New()
            Me.Height = 60
        End Sub
    End Class

End Namespace
