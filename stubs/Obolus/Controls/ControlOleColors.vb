' Stand-in for the Obolus controls' OLE colour properties (base of ControlUpdate and ControlCollapsible); WinForms.
Namespace Ixtelix.Obolus.Controls

    ''' <summary>A user control whose BackgroundColor/ForegroundColor are OLE colours onto BackColor/ForeColor.</summary>
    Public Class ControlOleColors
        Inherits UserControl

        Public Property BackgroundColor As Long
            Get
                Return ColorTranslator.ToOle(Me.BackColor)
            End Get
            Set(value As Long)
                Me.BackColor = ColorTranslator.FromOle(CInt(value))
            End Set
        End Property

        Public Property ForegroundColor As Long
            Get
                Return ColorTranslator.ToOle(Me.ForeColor)
            End Get
            Set(value As Long)
                Me.ForeColor = ColorTranslator.FromOle(CInt(value))
            End Set
        End Property
    End Class

End Namespace
