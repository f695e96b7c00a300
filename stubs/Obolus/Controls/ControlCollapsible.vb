' Stand-in for the Obolus collapsible panel and its sections; WinForms.
Imports System.Collections.ObjectModel

Namespace Ixtelix.Obolus.Controls

    ''' <summary>A title (empty: no header) and the controls of one section of ControlCollapsible.</summary>
    Public Class CollapsingControlsSection
        Friend ReadOnly Title As String
        Friend ReadOnly Controls As Collection(Of Control)

        Public Sub New(title As String, controls As Collection(Of Control))
            Me.Title = title
            Me.Controls = controls
        End Sub
    End Class

    ''' <summary>Sections stacked top to bottom, each under a header button that folds and unfolds it.</summary>
    Public Class ControlCollapsible
        Inherits ControlOleColors

        Private sectionCount As Integer

        Public Sub AddSection(section As CollapsingControlsSection)
            Me.sectionCount += 1
            If Not String.IsNullOrEmpty(section.Title) Then
                Dim header As New Button With {.Name = "btnSection" & Me.sectionCount, .Text = section.Title, .Dock = DockStyle.Top, .Height = 24, .TextAlign = ContentAlignment.MiddleLeft}
                Dim expanded = True
                AddHandler header.Click, Sub()
                                             expanded = Not expanded
                                             For Each ctrl In section.Controls
                                                 ctrl.Visible = expanded
                                             Next
                                         End Sub
                Me.AddAtBottom(header)
            End If
            For Each ctrl In section.Controls
                ctrl.Dock = DockStyle.Top
                Me.AddAtBottom(ctrl)
            Next
        End Sub

        Private Sub AddAtBottom(ctrl As Control)
            Me.Controls.Add(ctrl)
            Me.Controls.SetChildIndex(ctrl, 0)
        End Sub
    End Class

End Namespace
