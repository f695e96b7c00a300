' Stand-in for Office's object model (Microsoft.Office.Core): document properties over ClosedXML, command bars; no COM.
Imports ClosedXML.Excel
Imports Excel = Microsoft.Office.Interop.Excel

Namespace Microsoft.Office.Core

    Public Enum MsoDocProperties
        msoPropertyTypeNumber = 1
        msoPropertyTypeBoolean = 2
        msoPropertyTypeDate = 3
        msoPropertyTypeString = 4
        msoPropertyTypeFloat = 5
    End Enum

    ' The workbook's custom properties (ClosedXML's).
    Public Class DocumentProperties
        Implements IEnumerable

        Private ReadOnly props As IXLCustomProperties

        Friend Sub New(props As IXLCustomProperties)
            Me.props = props
        End Sub

        Default Public ReadOnly Property Item(Index As String) As DocumentProperty
            Get
                Return New DocumentProperty(props.CustomProperty(Index))
            End Get
        End Property

        ''' <summary>
        ''' LinkToContent is ignored and both number types become Double here; Office honours the
        ''' link and keeps msoPropertyTypeNumber an integer.
        ''' </summary>
        Public Function Add(Name As String, LinkToContent As Boolean, Optional Type As MsoDocProperties = MsoDocProperties.msoPropertyTypeString,
                            Optional Value As Object = Nothing) As DocumentProperty
            Dim v As Object
            Select Case Type
                Case MsoDocProperties.msoPropertyTypeNumber, MsoDocProperties.msoPropertyTypeFloat : v = CDbl(Value)
                Case MsoDocProperties.msoPropertyTypeBoolean : v = CBool(Value)
                Case MsoDocProperties.msoPropertyTypeDate : v = CDate(Value)
                Case Else : v = CStr(Value)
            End Select
            props.Add(Name, v)
            Return Me.Item(Name)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return props.Select(Function(p) New DocumentProperty(p)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class DocumentProperty
        Private ReadOnly prop As IXLCustomProperty
        Private _value As Object

        Friend Sub New(prop As IXLCustomProperty)
            Me.prop = prop
            Me.Name = prop.Name
        End Sub

        Friend Sub New(name As String, value As Object)
            Me.Name = name
            _value = value
        End Sub

        Public ReadOnly Property Name As String

        Public Property Value As Object
            Get
                Return If(prop Is Nothing, _value, prop.Value)
            End Get
            Set(value As Object)
                If prop Is Nothing Then _value = value Else prop.Value = value
            End Set
        End Property
    End Class

    Public Class CommandBars
        Private ReadOnly app As Excel.Application

        Friend Sub New(app As Excel.Application)
            Me.app = app
        End Sub

        Default Public ReadOnly Property Item(Index As String) As CommandBar
            Get
                Return New CommandBar(app, Index)
            End Get
        End Property
    End Class

    ' "Task Pane" is the host's task pane.
    Public Class CommandBar
        Private ReadOnly app As Excel.Application
        Private ReadOnly name As String

        Friend Sub New(app As Excel.Application, name As String)
            Me.app = app
            Me.name = name
        End Sub

        ''' <summary>
        ''' Only the bar named "Task Pane" takes the width here; Office sets the width of whichever
        ''' bar was named.
        ''' </summary>
        Public WriteOnly Property Width As Integer
            Set(value As Integer)
                If name = "Task Pane" AndAlso app.TaskPane IsNot Nothing Then app.TaskPane.Width = value
            End Set
        End Property
    End Class

End Namespace
