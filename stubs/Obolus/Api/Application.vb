' Stand-in for the Obolus API's application object (Ixtelix.Obolus.Api.Application) over OboDataSet.
Imports Ixtelix.Data
Imports Ixtelix.Obolus.Dal
Imports Ixtelix.Obolus.Api.MessageTransmitter.Types

Namespace Ixtelix.Obolus.Api
    Public Class Application
        Inherits BaseManager(Of OboDataSet)

        Private _clients As Clients

        Public Property LoginTimeout As Integer
        Public Property ClientNumber As Integer
        Public Property BusinessYearNr As Integer

        ' database names the XML file; empty: the file named by the environment variable OBOLUS_DATA.
        Public Function Login(user As String, host As String, database As String) As MessageBasis.Status
            Dim path As String = If(String.IsNullOrEmpty(database), Environment.GetEnvironmentVariable("OBOLUS_DATA"), database)
            If String.IsNullOrEmpty(path) Then Return MessageBasis.Status.Failed
            Dim data As New OboDataSet()
            Try
                data.ReadXml(path)
            Catch ex As Exception
                Return MessageBasis.Status.Failed
            End Try
            Me.Data = data
            Me._clients = New Clients(data.Tables("Client").Select().Select(Function(r) New Client(r, data)))
            Return MessageBasis.Status.Ok
        End Function

        Public ReadOnly Property Clients As Clients
            Get
                If Me.Data Is Nothing Then Return New Clients(Enumerable.Empty(Of Client)())
                Return Me._clients
            End Get
        End Property

        Public ReadOnly Property SelectedClient As Client
            Get
                Return Me.Clients.ItemById(Me.ClientNumber)
            End Get
        End Property

        Public ReadOnly Property SelectedBusinessYear As BusinessYear
            Get
                Return Me.SelectedClient?.BusinessYears.ItemById(Me.BusinessYearNr)
            End Get
        End Property

        Public ReadOnly Property Babs As Babs
            Get
                Return If(Me.SelectedBusinessYear?.Babs, New Babs(Enumerable.Empty(Of Bab)()))
            End Get
        End Property
    End Class
End Namespace
