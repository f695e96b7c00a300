' Stand-in for the maker's DiffDefinition(s) (Ixtelix.Obolus.Controls): the difference columns of ControlBabsDiffTabs and their rules.
Namespace Ixtelix.Obolus.Controls

    Public Class DiffDefinition
        Public Property Active As Boolean
        Public Property Caption As String
        Public Property Position As Integer
        ' 0 value, 1 percent
        Public Property DiffType As Integer
        Public Property ColumnFrom As Integer
        Public Property ColumnTo As Integer
    End Class

    Public Class DiffDefinitions
        Inherits List(Of DiffDefinition)

        Public ReadOnly Property Resource As New Dictionary(Of String, String)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable(Of DiffDefinition))
            MyBase.New(items)
        End Sub

        ' The message of the first rule the difference breaks; Nothing when it keeps them all.
        Public Function Validate(diff As DiffDefinition) As String
            Dim others = Me.Where(Function(o) o IsNot diff)
            Dim key As String = Nothing
            If others.Any(Function(o) o.Caption = diff.Caption) Then
                key = "ValidatingUniqueCaption"
            ElseIf diff.Position < 1 Then
                key = "ValidatingPleaseSelectAPosition"
            ElseIf others.Any(Function(o) o.Position = diff.Position) Then
                key = "ValidatingPositionCurrentObject"
            ElseIf diff.ColumnFrom < 1 Then
                key = "ValidatingSelectAColumnFrom"
            ElseIf diff.ColumnTo < 1 Then
                key = "ValidatingSelectAColumnTo"
            ElseIf diff.ColumnFrom = diff.Position Then
                key = "ValidatingColumnSameColumnFrom"
            ElseIf diff.ColumnTo = diff.Position Then
                key = "ValidatingColumnSameColumnTo"
            ElseIf diff.ColumnFrom = diff.ColumnTo Then
                key = "ValidatingColumnFromCurrentDiff"
            Else
                Return Nothing
            End If
            Dim msg As String = Nothing
            Return If(Me.Resource.TryGetValue(key, msg), msg, key)
        End Function
    End Class

End Namespace
