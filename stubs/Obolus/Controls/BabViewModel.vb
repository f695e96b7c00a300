' Stand-in for the maker's BabViewModel(s) (Ixtelix.Obolus.Controls): the BABs checked in ControlBabsDiffTabs.
Namespace Ixtelix.Obolus.Controls

    Public Class BabViewModel
        Public Property BabKey As String
        Public Property Description As String
        Public Property Periods As Ixtelix.Obolus.Api.Periods
    End Class

    Public Class BabViewModels
        Inherits List(Of BabViewModel)
    End Class

End Namespace
