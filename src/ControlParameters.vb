' Hosts a panel of selector controls and keeps their selections consistent. The selectors cover
' client, business year, Bab, design view, from/to design nodes, the Bab list and difference tabs,
' and an update button. Each selection-changed handler writes the choice into the shared
' Api.Application and refills the controls further down the chain. Selections are kept in two
' places: SaveParameters writes ids into column F, rows 3 to 10, of the workbook's "Resources"
' sheet, and SaveLastSettings writes them to user settings. LoadLastSettings runs whenever a
' non-Nothing application is assigned and reads them back, with the sheet winning over the
' settings. Every caption comes from LoadResource, which reads the same sheet, so Workbook must be
' set before any text is loaded; a click on either update control is forwarded as
' cmdUpdateClicked.
Imports System.IO
Imports Ixtelix.Obolus.Dal
Imports Ixtelix.Obolus.Api
Imports Api = Ixtelix.Obolus.Api
Imports Ixtelix.Data
Imports Ixtelix.Obolus.Controls
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports System.Reflection.Assembly
Imports Microsoft.Office.Tools.Ribbon
Imports Microsoft.Office.Tools
Imports Microsoft.Office.Tools.Excel
Imports Excel = Microsoft.Office.Interop.Excel
Imports Ixtelix.Obolus.Api.Query
Imports Ixtelix.Obolus.Api.Converter
Imports System.Data.OleDb
Imports Ixtelix.Obolus.Api.Process
Imports Ixtelix.Obolus.Controls.DataGridCell
Imports System.Collections.ObjectModel

''' <summary>
''' The Bab state is split between the child controls and objBab; the tab handler reads objBab only
''' after ctrlBabs_SelectedBABChanged has set it.
''' </summary>
Friend Class ControlParameters

#Region "Variables"

    ' *************************************************************************
    ' * Variablen
    ' *************************************************************************
#Region "registered events"

    ''' <summary>
    ''' Raised by both update-control handlers at the end of the class; it carries no arguments, so
    ''' listeners read the Selected* properties themselves.
    ''' </summary>
    Friend Event cmdUpdateClicked()
#End Region
#Region "Controls"
    Private WithEvents ctrlClients As ControlClients
    Private WithEvents ctrlBys As ControlBusinessYears
    Private WithEvents ctrlBabs As ControlBabs

    Private WithEvents ctrlViews As ControlDesignViews

    ''' <summary>
    ''' ComboBox Name: ddlDesNdsFromTo
    ''' Erläuterung
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents ctrlDesNdsFromTo As ControlDesNodesFromTo
    ''' <summary>
    ''' Friend, unlike the other child controls, so code outside this class can reach it directly as
    ''' well as through SelectedBabs, SelectedDiffs and ErrorText.
    ''' </summary>
    Friend WithEvents ctrlBabsTabs As ControlBabsDiffTabs

    ''' <summary>
    ''' The Bab last accepted by ctrlBabs_SelectedBABChanged; ctrlBabsTabs_EventBabsSelectionChanged
    ''' acts only while it is set, and ClearControls and a client change reset it to Nothing.
    ''' </summary>
    Private objBab As Bab
    Private WithEvents ctrlUpdate As ControlUpdate

#End Region
    Private _workbook As ThisWorkbook
    Private _docProperties As Microsoft.Office.Core.DocumentProperties
    ''' <summary>
    ''' One-shot flag: LoadLastSettings sets it when a saved to-node was read, it stops the next
    ''' ctrlViews_SelectedViewChanged from clearing SelDesNdTo, and that handler resets it straight
    ''' away.
    ''' </summary>
    Private _nodeSelected As Boolean
    ''' <summary>
    ''' Shared application object; the handlers write ClientNumber and BusinessYearNr into it and
    ''' then read the Bab list back from it.
    ''' </summary>
    Private _oboApp As Api.Application

    Private Const docSelectedClient As String = "SelectedClient"
    Private Const docSelectedBusinessYear As String = "SelectedBusinessYear"
    Private Const docSelectedBAB As String = "SelectedBAB"
    Private Const docSelectedDesignView As String = "SelectedDesignView"
    Private Const docSelectedDesFrom As String = "SelectedDesFrom"
    Private Const docSelectedDesTo As String = "SelectedDesTo"
    Private Const docSelectedDiffs As String = "SelectedDiffs"
    Private Const docSelectedBabsList As String = "SelectedBabsList"

#End Region

#Region "Constructors"
    ''' <summary>
    ''' The workbook must be stored before the first LoadResource call, because LoadResource finds
    ''' its texts on that workbook's "Resources" sheet. Any exception is shown in a message box and
    ''' swallowed, so a failure leaves a partly built panel instead of failing construction.
    ''' </summary>
    Friend Sub New(ByVal wb As ThisWorkbook)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Try
#Region "Controls"

            ' create instances of controls
            Me.ctrlClients = New ControlClients
            Me.ctrlBys = New ControlBusinessYears
            Me.ctrlBabs = New ControlBabs
            Me.ctrlViews = New ControlDesignViews
            Me.ctrlDesNdsFromTo = New ControlDesNodesFromTo
            Me.ctrlBabsTabs = New ControlBabsDiffTabs

            Me.ctrlUpdate = New ControlUpdate

#End Region
#Region "Collapsing Control Panels (Toolbox)"

            ' Toolbox 1
            Me.Workbook = wb

            ' Toolbox 1 gathers the five selectors that feed each other through the change
            ' handlers below.
            Dim ctrls As New Collections.ObjectModel.Collection(Of Control)
            ctrls.Add(Me.ctrlClients)
            ctrls.Add(Me.ctrlBys)
            ctrls.Add(Me.ctrlBabs)
            ctrls.Add(Me.ctrlViews)
            ctrls.Add(Me.ctrlDesNdsFromTo)

            Dim ctrlsToolboxTab2 As New Collections.ObjectModel.Collection(Of Control)
            ctrlsToolboxTab2.Add(Me.ctrlBabsTabs)

            Dim ctrlsNoTitleToolboxTab2 As New Collections.ObjectModel.Collection(Of Control)
            ctrlsNoTitleToolboxTab2.Add(Me.ctrlUpdate)

            ' The update control gets its own section with an empty title, which is added last
            ' after the two titled toolboxes.
            Dim newSectionNoTitle As New CollapsingControlsSection("", ctrlsNoTitleToolboxTab2)

            Dim newSection As New CollapsingControlsSection(LoadResource("ControlsToolbox1_Title"), ctrls)
            Me.ControlCollapsible1.AddSection(newSection)

            Dim newSection2 As New CollapsingControlsSection(LoadResource("ControlsToolbox2_Title"), ctrlsToolboxTab2)
            Me.ControlCollapsible1.AddSection(newSection2)
            Me.ControlCollapsible1.AddSection(newSectionNoTitle)

#End Region
#Region "set my label on top"

            Label1.Text = "Cost Report I"
            Label1.Font = New System.Drawing.Font(Label1.Font.FontFamily, 14)
            Label1.AutoSize = False
            Label1.TextAlign = ContentAlignment.MiddleCenter

            ' AutoSize was switched off above, so the height has to be enlarged by hand to fit the
            ' 14-point font.
            Label1.Height += 10
#End Region

            ' multilingual features
            InitializeTranslations()
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK)
        End Try
    End Sub
#End Region

#Region "Properties"
    ' *************************************************************************
    ' * Properties
    ' *************************************************************************
    Friend Property Workbook() As ThisWorkbook
        Get
            Return Me._workbook
        End Get
        Set(ByVal value As ThisWorkbook)
            Me._workbook = value
        End Set
    End Property
    ''' <summary>
    ''' Backing store for the document-property helpers; IsDocPropertyExist treats Nothing here as
    ''' "no property exists".
    ''' </summary>
    Friend Property DocumentProperties() As DocumentProperties
        Get
            Return _docProperties
        End Get
        Set(ByVal DocProperties As DocumentProperties)
            _docProperties = DocProperties
        End Set
    End Property
    Friend ReadOnly Property ErrorText() As String
        Get
            Return ctrlBabsTabs.ErrorText
        End Get
    End Property
    ''' <summary>
    ''' Assigning a non-Nothing application hands it to the from/to node control and then reloads
    ''' all saved selections, so each assignment rebuilds the whole selection chain; assigning
    ''' Nothing only forwards it to the node control.
    ''' </summary>
    Friend Property oboApp() As Api.Application
        Get
            Return _oboApp
        End Get
        Set(ByVal value As Api.Application)
            _oboApp = value
            ctrlDesNdsFromTo.OboApp = _oboApp
            If Not _oboApp Is Nothing Then  'wird beim closing auf Nothing gesetzt-> kein loadingSetting, aber SaveSetting
                Me.LoadLastSettings()
            End If

        End Set
    End Property
    Friend ReadOnly Property SelectedClient() As Api.Client
        Get
            Return ctrlClients.SelectedClient
        End Get

    End Property
    Friend ReadOnly Property SelectedBusinessYear() As Api.BusinessYear
        Get
            Return ctrlBys.SelectedBusinessYear
        End Get
    End Property
    Friend ReadOnly Property SelectedBAB() As Api.Bab
        Get
            Return ctrlBabs.SelectedBAB
        End Get

    End Property
    Friend ReadOnly Property SelectedDesignView() As Api.DesignView
        Get
            Return ctrlViews.SelectedView
        End Get

    End Property
    Friend ReadOnly Property SelectedBabs() As BabViewModels
        Get
            Return ctrlBabsTabs.SelectedBabs
        End Get
    End Property
    Friend ReadOnly Property SelectedDesNds() As Api.DesignNodes
        Get
            Return ctrlDesNdsFromTo.SelectedDesNds
        End Get
    End Property
    Friend ReadOnly Property SelectedDiffs() As Ixtelix.Obolus.Controls.DiffDefinitions
        Get
            Return ctrlBabsTabs.SelectedDiffs
        End Get
    End Property
    ''' <summary>
    ''' Passes straight through to the update control, which holds the flag.
    ''' </summary>
    Friend Property UpdatingData() As Boolean
        Get

            Return ctrlUpdate.UpdatingData

        End Get
        Set(ByVal value As Boolean)
            ctrlUpdate.UpdatingData = value

        End Set
    End Property
    ''' <summary>
    ''' The checkbox is found by its translated caption, so this key must match the one passed to
    ''' AddCheckbox in InitializeTranslations, where the box is created checked.
    ''' </summary>
    Friend ReadOnly Property IsCheckboxChecked() As Boolean
        Get
            Return ctrlUpdate.IsCheckboxChecked(LoadResource("ControlUpdateHideEmptyString"))
        End Get
    End Property

#End Region
#Region "subs"
    ' *************************************************************************
    ' * Subs
    ' *************************************************************************
#Region "Factory functions, translations"
    ''' <summary>
    ''' Runs once from the constructor after the child controls exist; every text comes through
    ''' LoadResource, so a key missing from the sheet shows up as "ERR_" followed by the key.
    ''' </summary>
    Private Sub InitializeTranslations()
#Region "AddControls to CollapsingPanel"


        ' Toolbox 1
        ctrlClients.Title = LoadResource("ControlClientsTitle")
        ctrlBabs.Title = LoadResource("ControlBabsTitle")
        ctrlBys.Title = LoadResource("ControlBysTitle")
        ctrlViews.Title = LoadResource("ControlViewsTitle")

        ctrlDesNdsFromTo.Title = LoadResource("ControlFromToTitle")
        ctrlDesNdsFromTo.lblFromText = LoadResource("ControlFromTolblFrom")
        ctrlDesNdsFromTo.lblToText = LoadResource("ControlFromTolblTo")

        ' Toolbox 2
        ctrlBabsTabs.TabBabsDiffName = LoadResource("ControlBabsDiffTabsTabBabsDiffDefVal")
        ctrlBabsTabs.TabBabsListName = LoadResource("ControlBabsDiffTabsTabBabsListDefVal")
        ctrlBabsTabs.Title = LoadResource("ControlBabsListTitleDefaultValue") '"Babs"
        ctrlBabsTabs.PeriodsTitle = LoadResource("ControlBabsListPeriodsTitleDefaultValue") '"Periode"

        ctrlBabsTabs.colDescrTitle = LoadResource("ControlBabsListcolDescrTitleDefVal")
        ctrlBabsTabs.colCheckboxToolTip = LoadResource("ControlBabsListcolCheckboxToolTipDefVal")
        ctrlBabsTabs.colDescrToolTip = LoadResource("ControlBabsListcolDescrToolTipDefVal")
        ctrlBabsTabs.PeriodsFromLabel = LoadResource("ControlBabsTabsFromLabel")
        ctrlBabsTabs.PeriodsToLabel = LoadResource("ControlBabsTabsToLabel")
        ctrlBabsTabs.tsmMoveUpText = LoadResource("tsmMoveUpText")
        ctrlBabsTabs.tsmMoveDownText = LoadResource("tsmMoveDownText")

        ctrlBabsTabs.DiffColDefaultValue = LoadResource("ControlBabsTabsDiffColDiffTitle") '"Diff"
        ctrlBabsTabs.DiffColumnCaptionTitle = LoadResource("ControlBabsTabsDiffColCaptionTitle")  '"Bezeichnung"
        ctrlBabsTabs.DiffColumnPosTitle = LoadResource("ControlBabsTabsDiffColPosTitle")  '"Reihung"
        ctrlBabsTabs.DiffColumnFromTitle = LoadResource("ControlBabsTabsDiffColFromTitle")  '"Von Sp."
        ctrlBabsTabs.DiffColumnToTitle = LoadResource("ControlBabsTabsDiffColToTitle")  '"bis Sp."
        ctrlBabsTabs.DiffColumnActiveToolTipText = LoadResource("ControlBabsTabsDiffColActiveToolTip")  '"aktiv setzen/inaktiv setzen"
        ctrlBabsTabs.DiffColumnCaptionToolTipText = LoadResource("ControlBabsTabsDiffColCaptionToolTip")  '"Eindeutigen Namen vergeben"
        ctrlBabsTabs.DiffColumnPosToolTipText = LoadResource("ControlBabsTabsDiffColPosToolTip")  '"Position der Differenztabelle festlegen"
        ctrlBabsTabs.DiffColumnDiffToolTipText = LoadResource("ControlBabsTabsDiffColDiffToolTip")  '"Differenz: von Spalte bis Spalte"
        ctrlBabsTabs.DiffColumnFromToolTipText = LoadResource("ControlBabsTabsDiffColFromToolTip")  '"Spalteninhalt von Spalte 'Von Sp.'"
        ctrlBabsTabs.DiffColumnToToolTipText = LoadResource("ControlBabsTabsDiffColToToolTip")  '"Spalteninhalt bis Spalte 'bis Sp.'"

        ' The validation messages are stored under the same names as their resource keys, so the
        ' diff collection finds each one under that name.
        ctrlBabsTabs.DiffCollection.Resource.Add("ValidatingColumnFromCurrentDiff", LoadResource("ValidatingColumnFromCurrentDiff"))
        ctrlBabsTabs.DiffCollection.Resource.Add("ValidatingColumnSameColumnFrom", LoadResource("ValidatingColumnSameColumnFrom"))
        ctrlBabsTabs.DiffCollection.Resource.Add("ValidatingColumnSameColumnTo", LoadResource("ValidatingColumnSameColumnTo"))
        ctrlBabsTabs.DiffCollection.Resource.Add("ValidatingPleaseSelectAPosition", LoadResource("ValidatingPleaseSelectAPosition"))
        ctrlBabsTabs.DiffCollection.Resource.Add("ValidatingPositionCurrentObject", LoadResource("ValidatingPositionCurrentObject"))
        ctrlBabsTabs.DiffCollection.Resource.Add("ValidatingSelectAColumnFrom", LoadResource("ValidatingSelectAColumnFrom"))
        ctrlBabsTabs.DiffCollection.Resource.Add("ValidatingSelectAColumnTo", LoadResource("ValidatingSelectAColumnTo"))
        ctrlBabsTabs.DiffCollection.Resource.Add("ValidatingUniqueCaption", LoadResource("ValidatingUniqueCaption"))

        ctrlBabsTabs.DiffValueText = LoadResource("ControlBabsTabsDiffValue")
        ctrlBabsTabs.DiffPercText = LoadResource("ControlBabsTabsDiffPerc")

        ctrlBabsTabs.Resource.Add("ControlBabsListErrorTextZeroNodes", LoadResource("ControlBabsListErrorTextZeroNodes"))
        ctrlBabsTabs.Resource.Add("ErrorReadingDocumentProperty", LoadResource("ErrorReadingDocumentProperty"))
        ctrlBabsTabs.Resource.Add("ErrorDeserializationBabs", LoadResource("ErrorDeserializationBabs"))

        ctrlBabsTabs.Resource.Add("ControlBabsListTopLabelText", LoadResource("ControlBabsListTopLabelText"))
        ctrlBabsTabs.Resource.Add("ControlBabsListBottomLabelText", LoadResource("ControlBabsListBottomLabelText"))

        ' Update Button
        ctrlUpdate.Title = LoadResource("ControlUpdateTitle")
        ' The caption doubles as the checkbox's identifier, which IsCheckboxChecked relies on.
        ctrlUpdate.AddCheckbox(LoadResource("ControlUpdateHideEmptyString"), True)

#End Region
    End Sub
#End Region
    ''' <summary>
    ''' Restores the selection chain from the top down: client, business year, Bab, design view,
    ''' from and to nodes, then the two tab layouts. For each step a non-blank worksheet cell read
    ''' by ReadWriteDocProperty wins. Otherwise the user setting is used when positive, else the
    ''' first item of the list, else "0". Example: cell F3 blank, ClientId setting 0 and first
    ''' client id 12, so ClientNumber becomes "12". Each step needs the list filled by the step
    ''' before it.
    ''' </summary>
    Private Sub LoadLastSettings()
        Try
            ' The client list is filled before any id is read, so the restored id can be looked up
            ' in it.
            Me.ctrlClients.Clients = Me.oboApp.Clients
            Dim strLoadValue As String = ""

            If My.Settings.ClientId > 0 Then
                strLoadValue = ReadWriteDocProperty(3, True, My.Settings.ClientId)   'via DokOpt
            Else
                If Me.oboApp.Clients.Count > 0 Then
                    strLoadValue = ReadWriteDocProperty(3, True, Me.oboApp.Clients(0).Id) ' die erste der Datenbank
                Else
                    strLoadValue = "0"
                End If
            End If
            ' ClientNumber is set first and the lookup uses it, so the selected client always
            ' follows the application's value.
            Me.oboApp.ClientNumber = strLoadValue

            Dim clientLastSetting As Client = Me.ctrlClients.Clients.ItemById(Me.oboApp.ClientNumber)

            If Not clientLastSetting Is Nothing Then

                Me.ctrlClients.SelectedClient = clientLastSetting

                Me.ctrlBys.BusinessYears = clientLastSetting.BusinessYears
                If My.Settings.BusinessYearId > 0 Then
                    strLoadValue = ReadWriteDocProperty(4, True, My.Settings.BusinessYearId)   'via DokOpt
                Else
                    If Me.ctrlClients.SelectedClient.BusinessYears.Count > 0 Then
                        strLoadValue = ReadWriteDocProperty(4, True, Me.ctrlClients.SelectedClient.BusinessYears(0).Id) ' die erste der Datenbank
                    Else
                        strLoadValue = "0"
                    End If
                End If
                Me.oboApp.BusinessYearNr = strLoadValue
                ' The business year is restored only when the client was found; otherwise the year
                ' control keeps whatever it held.
                Me.ctrlBys.SelectedBusinessYear = Me.ctrlBys.BusinessYears.ItemById(Me.oboApp.BusinessYearNr)
            End If
            Me.ctrlBabs.Babs = Me.oboApp.Babs
            If My.Settings.BabId > 0 Then
                strLoadValue = ReadWriteDocProperty(5, True, My.Settings.BabId)   'via DokOpt
            Else
                If Me.ctrlBabs.Babs.Count > 0 Then
                    strLoadValue = ReadWriteDocProperty(5, True, Me.ctrlBabs.Babs(0).Id) ' die erste der Datenbank
                Else
                    strLoadValue = "0"
                End If
            End If

            ' Bab and view ids are looked up as integers, hence CInt, while node ids below are
            ' looked up as strings.
            Me.ctrlBabs.SelectedBAB = Me.ctrlBabs.Babs.ItemById(CInt(strLoadValue))
            If Not Me.ctrlBabs.SelectedBAB Is Nothing Then
                Me.ctrlViews.DesignViews = Me.ctrlBabs.SelectedBAB.Design.Views
                ' ansonsten geht es mit dem Load der Ansichten weiter...
                If My.Settings.ViewId > 0 Then
                    strLoadValue = ReadWriteDocProperty(6, True, My.Settings.ViewId)   'via DokOpt
                Else
                    If Me.ctrlViews.DesignViews.Count > 0 Then
                        strLoadValue = ReadWriteDocProperty(6, True, Me.ctrlViews.DesignViews(0).Id) ' die erste der Datenbank
                    Else
                        strLoadValue = "0"
                    End If
                End If
                Me.ctrlViews.SelectedView = Me.ctrlViews.DesignViews.ItemById(CInt(strLoadValue))
                ' Called directly so the node control is filled from the restored view before the
                ' from/to nodes are looked up in its DesNds; with _nodeSelected still False here,
                ' it also clears SelDesNdTo.
                Me.ctrlViews_SelectedViewChanged()

            End If

            If Not String.IsNullOrWhiteSpace(My.Settings.SelDesNdFromId) Then
                strLoadValue = ReadWriteDocProperty(7, True, My.Settings.SelDesNdFromId)
            Else
                ' Without a saved from-node the first node is taken; an empty node list gives none.
                strLoadValue = ReadWriteDocProperty(7, True, If(Me.ctrlDesNdsFromTo.DesNds.Count > 0, Me.ctrlDesNdsFromTo.DesNds.Item(0).Id, ""))
            End If

            Me.ctrlDesNdsFromTo.SelDesNdFrom = Me.ctrlDesNdsFromTo.DesNds.ItemById(strLoadValue)

            If Not String.IsNullOrWhiteSpace(My.Settings.SelDesNdToId) Then
                strLoadValue = ReadWriteDocProperty(8, True, My.Settings.SelDesNdToId)
            Else
                ' With no saved to-node the default is Nothing, so a blank cell F8 returns Nothing
                ' and _nodeSelected stays False; a non-blank cell or a saved setting marks a node
                ' as chosen.
                strLoadValue = ReadWriteDocProperty(8, True, Nothing)
            End If
            If Not strLoadValue Is Nothing Then
                _nodeSelected = True
            End If
            Me.ctrlDesNdsFromTo.SelDesNdTo = Me.ctrlDesNdsFromTo.DesNds.ItemById(strLoadValue)

            ' The Bab list layout falls back to the stored user setting when cell F9 is blank.
            strLoadValue = ReadWriteDocProperty(9, True, My.Settings.DocProperty)
            If strLoadValue <> "" Then
                ' Stored layouts of five characters or fewer are ignored, and the tab control
                ' keeps its current layout.
                If Len(strLoadValue) > 5 Then

                    ctrlBabsTabs.DocProperty = strLoadValue
                End If
            End If

            strLoadValue = ReadWriteDocProperty(10, True, My.Settings.DiffDocProperty)
            If strLoadValue <> "" Then
                If Len(strLoadValue) > 5 Then
                    ctrlBabsTabs.DiffDocProperty = strLoadValue
                End If
            End If
            ' Limits the checked items in the Bab list to 8 before the final refresh.
            ctrlBabsTabs.MaxCheckedItems = 8
            ' Runs the Bab handler last so the tabs get the restored Bab and the view handler runs
            ' a second time; because _nodeSelected was set above, that pass keeps the restored
            ' to-node and then clears the flag.
            ctrlBabs_SelectedBABChanged()
        Catch ex As ArgumentOutOfRangeException
            ' Same group orientation loaded, delete file -> settings empty -> error
        Catch ex As Exception
            ' Any other exception goes to the caller, the oboApp setter.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Rows 3 to 10 of column F hold client, business year, Bab, view, from-node, to-node, Bab list
    ''' layout and difference layout. A read returns the cell for the given row and blanks it, so a
    ''' second read with no write in between returns defaultValue. A write ignores row and puts
    ''' every passed object or string that is not Nothing or blank into its fixed cell. On any error
    ''' a message box is shown and the function returns Nothing.
    ''' </summary>
    Public Function ReadWriteDocProperty(ByVal row As Int32, ByVal isRead As Boolean, Optional ByVal defaultValue As String = "", Optional ByVal objClient As Api.Client = Nothing, Optional ByVal objBusinessYear As Api.BusinessYear = Nothing, Optional ByVal objBab As Api.Bab = Nothing, Optional ByVal objDesignView As Api.DesignView = Nothing, Optional ByVal objDesignNodeFrom As Api.DesignNode = Nothing, Optional ByVal objDesignNodeTo As Api.DesignNode = Nothing, Optional ByVal BabListDocProperty As String = "", Optional ByVal BabDiffDocProperty As String = "") As String
        Dim strReadCellValue As String = ""  ' Feld in Spalte Location Ermittlung
        On Error GoTo ErrHand

        Dim wsResources As Excel.Worksheet = Workbook.Worksheets("Resources")

        If wsResources Is Nothing Then
            Return ""
        End If

        If isRead Then
            With wsResources
                strReadCellValue = .Range("F" & row).Value
                ' Clearing is part of reading, so the value survives only until the next
                ' SaveParameters call writes it back.
                .Range("F" & row).Value = ""
            End With

            ' A blank or whitespace cell falls back to defaultValue, which may itself be Nothing.
            If String.IsNullOrWhiteSpace(strReadCellValue) Then strReadCellValue = defaultValue
        Else
            With wsResources
                If Not objClient Is Nothing Then
                    .Range("F3").Value = objClient.Id
                End If
                If Not objBusinessYear Is Nothing Then
                    .Range("F4").Value = objBusinessYear.Id
                End If
                If Not objBab Is Nothing Then
                    .Range("F5").Value = objBab.Id
                End If
                If Not objDesignView Is Nothing Then
                    .Range("F6").Value = objDesignView.Id
                End If
                If Not objDesignNodeFrom Is Nothing Then
                    .Range("F7").Value = objDesignNodeFrom.Id
                End If
                If Not objDesignNodeTo Is Nothing Then
                    .Range("F8").Value = objDesignNodeTo.Id
                End If
                If Not String.IsNullOrWhiteSpace(BabListDocProperty) Then
                    .Range("F9").Value = BabListDocProperty
                End If
                If Not String.IsNullOrWhiteSpace(BabDiffDocProperty) Then
                    .Range("F10").Value = BabDiffDocProperty
                End If

            End With
        End If
        ' On the write path strReadCellValue is still "", so writes return an empty string.
        Return strReadCellValue

ExitHere:
        On Error Resume Next
        On Error GoTo 0
        Exit Function

ErrHand:
        ' Every error number takes the same branch: report the error, then leave through ExitHere
        ' without setting a return value.
        Select Case Err.Number

            Case Else
                MsgBox("Error-Nr:" & vbTab & vbTab & Err.Number & vbCrLf & "Description:" & vbCrLf & _
                        Err.Description & vbCrLf & vbCrLf & "Procedure:" & vbTab & "ReadReadWriteDocProperty (Function)" & _
                        vbCrLf & "of:" & vbTab & vbTab & "ResourcesFunctions (Module)", vbExclamation, "Error - ReadWriteDocProperty")
                Resume ExitHere
        End Select
    End Function


    ''' <summary>
    ''' Returns defaultValue when no property of that name exists; otherwise the property's Value is
    ''' returned as T.
    ''' </summary>
    Private Function ReadDocumentProperty(Of T)(ByVal propertyName As String, ByVal defaultValue As T) As T
        If IsDocPropertyExist(propertyName) = False Then
            ReadDocumentProperty = defaultValue
            Exit Function
        Else
            ReadDocumentProperty = DocumentProperties(propertyName).Value
        End If
    End Function

    ''' <summary>
    ''' Maps T to an Office property type: String, Int32, DateTime and Boolean to their matching
    ''' kinds, and Int64 to Float. Any other T shows an error and writes nothing, and a Nothing
    ''' value writes nothing silently. An existing property only has its Value replaced.
    ''' </summary>
    Private Sub AddCustomDocProperty(Of T)(ByVal propName As String, ByVal value As T)
        Dim msoPropertyType As MsoDocProperties = Nothing

        If Not value Is Nothing Then
            Select Case GetType(T)
                Case GetType(String)
                    msoPropertyType = MsoDocProperties.msoPropertyTypeString

                Case GetType(Int32)
                    msoPropertyType = MsoDocProperties.msoPropertyTypeNumber

                Case GetType(DateTime)
                    msoPropertyType = MsoDocProperties.msoPropertyTypeDate

                Case GetType(Boolean)
                    msoPropertyType = MsoDocProperties.msoPropertyTypeBoolean

                Case GetType(Int64)
                    msoPropertyType = MsoDocProperties.msoPropertyTypeFloat

                Case Else
                    MessageBox.Show(String.Format(LoadResource("ErrorCustomDocProperty"), msoPropertyType.ToString), LoadResource("ErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
            End Select

            If IsDocPropertyExist(propName) = False Then
                Me.DocumentProperties.Add(propName, False, msoPropertyType, value)
            Else
                Me.DocumentProperties(propName).Value = value
            End If
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Scans all properties one by one comparing names; returns False when no property collection
    ''' has been assigned.
    ''' </summary>
    Private Function IsDocPropertyExist(ByVal propertyName As String) As Boolean
        If Me.DocumentProperties Is Nothing Then Return False

        For Each prop As DocumentProperty In Me.DocumentProperties
            If prop.Name = propertyName Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Clears the dependent controls when there is no client or the client has no business years.
    ''' Otherwise it moves the application to the first business year, rereads the Bab list from the
    ''' application and, if a Bab is still selected, refreshes the views and hands on to the Bab
    ''' handler.
    ''' </summary>
    Private Sub ctrlClients_SelectedClientChanged() Handles ctrlClients.SelectedClientChanged
        Try
            If Me.oboApp Is Nothing Then Exit Sub
            If Me.ctrlClients.SelectedClient Is Nothing Then
                Me.ClearControls()
                Exit Sub
            End If

            ' ClientNumber must be set before BusinessYearNr and Babs are read from the
            ' application.
            Me.oboApp.ClientNumber = Me.ctrlClients.SelectedClient.Id

            If Me.ctrlClients.SelectedClient.BusinessYears.Count < 1 Then
                Me.ctrlBys.BusinessYears = Nothing

                Me.ClearControls()
                Exit Sub
            End If

            Me.ctrlBys.BusinessYears = Me.ctrlClients.SelectedClient.BusinessYears
            ' Only the application moves to the first year here; the year control's own selection
            ' is not set.
            Me.oboApp.BusinessYearNr = Me.ctrlBys.BusinessYears(0).Id

            Me.ctrlBabs.Babs = Me.oboApp.Babs


            If Me.ctrlBabs.SelectedBAB Is Nothing Then
                Me.ClearControls()
                Exit Sub
            End If

            Me.ctrlViews.DesignViews = Me.ctrlBabs.SelectedBAB.Design.Views

            ' Cleared before the Bab handler runs, which sets it again from the Bab control's
            ' selection.
            objBab = Nothing
            Me.ctrlBabs_SelectedBABChanged()

        Catch ex As Exception
            MessageBox.Show(ex.ToString, LoadResource("ErrorSelectedClient"), MessageBoxButtons.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Does the same as the client handler one level lower, and also hands the application to the
    ''' tab control before the Bab handler needs it.
    ''' </summary>
    Private Sub ctrlBys_SelectedBusinessYearChanged() Handles ctrlBys.SelectedBusinessYearChanged
        Try
            If Me.oboApp Is Nothing OrElse Me.ctrlBys.SelectedBusinessYear Is Nothing Then
                Me.ClearControls()
                Exit Sub
            End If

            Me.oboApp.BusinessYearNr = Me.ctrlBys.SelectedBusinessYear.Id

            Me.ctrlBabs.Babs = Me.oboApp.Babs


            If Me.ctrlBabs.SelectedBAB Is Nothing Then
                Me.ClearControls()
                Exit Sub
            End If

            Me.ctrlViews.DesignViews = Me.ctrlBabs.SelectedBAB.Design.Views
            Me.ctrlBabsTabs.oboApp = Me.oboApp
            Me.ctrlBabs_SelectedBABChanged()

        Catch ex As Exception
            MessageBox.Show(ex.ToString, LoadResource("ErrorSelectedBusinessYear"), MessageBoxButtons.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Needs both an application and a selected Bab. A Bab without design views disables the update
    ''' control. A Bab whose CalculatedPeriods is None also disables it and adds a bottom label,
    ''' which is removed again once a Bab with periods is chosen. The view handler runs last so the
    ''' node list matches the current view.
    ''' </summary>
    Private Sub ctrlBabs_SelectedBABChanged() Handles ctrlBabs.SelectedBABChanged
        Try
            If Me.oboApp Is Nothing OrElse Me.ctrlBabs.SelectedBAB Is Nothing Then
                Exit Sub
            End If

            objBab = Me.ctrlBabs.SelectedBAB

            If Not objBab Is Nothing Then
                If objBab.Design.Views.Count > 0 Then
                    If Me.ctrlBabsTabs.oboApp Is Nothing Then
                        Me.ctrlBabsTabs.oboApp = Me.oboApp
                    End If
                    ' The tab control gets the Bab before the selection handler runs; that handler
                    ' reads objBab and resets the Bab control's list and selection.
                    Me.ctrlBabsTabs.Bab = objBab
                    Me.ctrlBabsTabs_EventBabsSelectionChanged()
                    Me.ctrlViews.Enabled = True

                    If objBab.CalculatedPeriods = Ixtelix.Obolus.Api.Periods.None Then
                        Me.ctrlUpdate.Enabled = False
                        Me.ctrlUpdate.AddLabelOnBottom("lblErrorPeriods", LoadResource("LabelNoCalculatedPeriods"))
                    Else
                        Me.ctrlUpdate.Enabled = True
                        'lblErrorPeriods entfernen
                        Me.ctrlUpdate.RemoveLabelOnBottom()
                    End If
                Else
                    Me.ctrlUpdate.Enabled = False
                End If
            Else
                Me.ctrlViews.Enabled = False
                Me.ctrlUpdate.Enabled = False
            End If

            Me.ctrlViews_SelectedViewChanged()

        Catch ex As Exception
            MessageBox.Show(ex.ToString, LoadResource("ErrorSelectedBab"), MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Empties the views, nodes and tabs and clears objBab, which also makes
    ''' ctrlBabsTabs_EventBabsSelectionChanged do nothing until a Bab is selected again; the client,
    ''' year and Bab controls are left untouched.
    ''' </summary>
    Private Sub ClearControls()
        Me.ctrlViews.DesignViews = Nothing
        Me.ctrlDesNdsFromTo.DesNds = Nothing
        Me.ctrlUpdate.Enabled = False

        Me.ctrlBabsTabs.ClearControls()
        objBab = Nothing

    End Sub

    ''' <summary>
    ''' Writes each non-Nothing selection to its column F cell. A Nothing selection leaves its cell
    ''' as it was, which after LoadLastSettings is blank. The skipped arguments place each object in
    ''' its own optional parameter.
    ''' </summary>
    Friend Sub SaveParameters()

        If Not Me.ctrlClients.SelectedClient Is Nothing Then
            ReadWriteDocProperty(3, False, , Me.ctrlClients.SelectedClient)
        End If

        If Not Me.ctrlBys.SelectedBusinessYear Is Nothing Then
            ReadWriteDocProperty(4, False, , , Me.ctrlBys.SelectedBusinessYear)
        End If
        If Not Me.ctrlBabs.SelectedBAB Is Nothing Then
            ReadWriteDocProperty(5, False, , , , Me.ctrlBabs.SelectedBAB)
        End If
        If Not Me.ctrlViews.SelectedView Is Nothing Then
            ReadWriteDocProperty(6, False, , , , , Me.ctrlViews.SelectedView)
        End If
        If Not Me.ctrlDesNdsFromTo.SelDesNdFrom Is Nothing Then
            ReadWriteDocProperty(7, False, , , , , , Me.ctrlDesNdsFromTo.SelDesNdFrom)
        End If
        If Not Me.ctrlDesNdsFromTo.SelDesNdTo Is Nothing Then
            ReadWriteDocProperty(8, False, , , , , , , Me.ctrlDesNdsFromTo.SelDesNdTo)
        End If
        If String.IsNullOrWhiteSpace(Me.ctrlBabsTabs.DocProperty) = False Then
            ReadWriteDocProperty(9, False, , , , , , , , Me.ctrlBabsTabs.DocProperty)
        End If
        If String.IsNullOrWhiteSpace(Me.ctrlBabsTabs.DiffDocProperty) = False Then
            ReadWriteDocProperty(10, False, , , , , , , , , Me.ctrlBabsTabs.DiffDocProperty)
        End If

    End Sub

    ''' <summary>
    ''' saving the current selections to the user settings for the next session
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SaveLastSettings()
        ' A Nothing selection keeps the previously saved setting, so clearing a control does not
        ' erase what the next session restores.
        If Not Me.ctrlClients.SelectedClient Is Nothing Then
            My.Settings.ClientId = Me.ctrlClients.SelectedClient.Id
        End If
        If Not Me.ctrlBys.SelectedBusinessYear Is Nothing Then My.Settings.BusinessYearId = Me.ctrlBys.SelectedBusinessYear.Id
        If Not Me.ctrlBabs.SelectedBAB Is Nothing Then My.Settings.BabId = Me.ctrlBabs.SelectedBAB.Id
        If Not Me.ctrlViews.SelectedView Is Nothing Then My.Settings.ViewId = Me.ctrlViews.SelectedView.Id
        If Not Me.ctrlDesNdsFromTo.SelDesNdFrom Is Nothing Then My.Settings.SelDesNdFromId = Me.ctrlDesNdsFromTo.SelDesNdFrom.Id
        If Not Me.ctrlDesNdsFromTo.SelDesNdTo Is Nothing Then My.Settings.SelDesNdToId = Me.ctrlDesNdsFromTo.SelDesNdTo.Id
        If String.IsNullOrWhiteSpace(Me.ctrlBabsTabs.DocProperty) = False Then
            My.Settings.DocProperty = Me.ctrlBabsTabs.DocProperty
        End If
        If String.IsNullOrWhiteSpace(Me.ctrlBabsTabs.DiffDocProperty) = False Then
            My.Settings.DiffDocProperty = Me.ctrlBabsTabs.DiffDocProperty
        End If


        ' Writes the changed values to the user's settings store.
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Finds resourceKey in A2:A100 of the "Resources" sheet and returns the text from the column
    ''' for the language code read from the current user's registry. Code "E" maps to column B, "D"
    ''' to C and "F" to D. A missing or blank code means "D", and any other code also uses column C.
    ''' A key not found gives "ERR_" plus the key; a match of more than one cell shows a message and
    ''' returns "".
    ''' </summary>
    Friend Function LoadResource(ByVal resourceKey As String) As String
        LoadResource = ""

        Dim wsResources As Excel.Worksheet = Workbook.Worksheets("Resources")

        If wsResources Is Nothing Then
            Exit Function
        End If

        Dim FoundRange As Excel.Range

        ' The search covers only A2:A100, ignores case and matches the whole cell.
        FoundRange = wsResources.Range("A2:A100").Find( _
                     What:=resourceKey, _
                     LookIn:=XlFindLookIn.xlValues, _
                     LookAt:=XlLookAt.xlWhole, _
                     SearchOrder:=XlSearchOrder.xlByRows, _
                     SearchDirection:=XlSearchDirection.xlNext, _
                     MatchCase:=False _
                     )

        Dim strValue As String = "ERR_" & resourceKey
        If FoundRange Is Nothing Then
            LoadResource = strValue
            Exit Function

        End If
        ' The error text is itself fetched through LoadResource, so a missing
        ' "ErrorResourceKeyNotUnique" entry shows as its "ERR_" placeholder.
        If FoundRange.Count > 1 Then

            MessageBox.Show(String.Format(LoadResource("ErrorResourceKeyNotUnique"), resourceKey, FoundRange.Count.ToString), LoadResource("ErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End If
        Dim language As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\IXTELIX\Obolus\Projekt", "Sprache", "D")
        If String.IsNullOrWhiteSpace(language) Then
            language = "D"
        End If

        ' Column 3 stays in force for any language code not listed below.
        Dim col As Integer = 3
        Select Case language
            Case "E"
                col = 2
            Case "D"
                col = 3
            Case "F"
                col = 4
        End Select

        Dim fieldValue = wsResources.Cells(FoundRange.Row, col).Value
        If fieldValue Is Nothing OrElse fieldValue.ToString.Length < 1 Then
            If col = 4 Then
                col = 3
                fieldValue = wsResources.Cells(FoundRange.Row, col).Value
            End If
            ' And binds tighter than OrElse, so a Nothing value always moves to column B, while an
            ' empty string does so only when the current column is C. Example: code "F" with
            ' columns D and C both empty, so the text comes from column B.
            If fieldValue Is Nothing OrElse Len(fieldValue.ToString) < 1 And col = 3 Then
                col = 2
                fieldValue = wsResources.Cells(FoundRange.Row, col).Value
            End If
        End If
        ' If even the last cell read is Nothing, the "ERR_" placeholder is returned although the
        ' key was found.
        If Not fieldValue Is Nothing Then
            strValue = fieldValue.ToString
        End If

        ' Releases the COM wrappers for the sheet and the found range before returning.
        If System.Runtime.InteropServices.Marshal.IsComObject(wsResources) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(wsResources)
        If System.Runtime.InteropServices.Marshal.IsComObject(FoundRange) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(FoundRange)

        Return strValue

    End Function

    ''' <summary>
    ''' Forwards the update control's click to listeners of cmdUpdateClicked.
    ''' </summary>
    Friend Sub ctrlUpdate_Click() Handles ctrlUpdate.UpdateFired
        RaiseEvent cmdUpdateClicked()
    End Sub

#Region "NoImplementation"
    ''' <summary>
    ''' Called both by the tab control's event and directly from ctrlBabs_SelectedBABChanged. It
    ''' reloads the Bab list from the application and reselects objBab while the Bab control's
    ''' RaiseSelectedBabChangedEvent is False. It then sets that flag to True whatever it was
    ''' before.
    ''' </summary>
    Private Sub ctrlBabsTabs_EventBabsSelectionChanged() Handles ctrlBabsTabs.BabsSelectionChanged
        If Not Me.oboApp Is Nothing AndAlso Not objBab Is Nothing Then

            Me.ctrlBabs.Babs = Me.oboApp.Babs
            Me.ctrlBabs.RaiseSelectedBabChangedEvent = False
            Me.ctrlBabs.SelectedBAB = objBab
            ' hier klingelt das update!
            Me.ctrlViews.DesignViews = objBab.Design.Views
            Me.ctrlBabs.RaiseSelectedBabChangedEvent = True
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds the node choices from the selected view's horizontal object columns, filtered to
    ''' the CostCenter and ProfitCenter subtypes with "*" as the empty value; nothing changes when
    ''' no view is selected.
    ''' </summary>
    Private Sub ctrlViews_SelectedViewChanged() Handles ctrlViews.SelectedViewChanged
        If Me.ctrlViews.SelectedView Is Nothing Then Exit Sub

        Me.ctrlDesNdsFromTo.Filter = "SubType = ""CostCenter"" or SubType = ""ProfitCenter"""
        Me.ctrlDesNdsFromTo.EmptyValue = "*"
        Me.ctrlDesNdsFromTo.DesNds = Me.ctrlViews.SelectedView.Columns.FilterByType(Api.Orientation.Horizontal, Api.DesignNodeTypes.Object)
        If Not _nodeSelected Then
            Me.ctrlDesNdsFromTo.SelDesNdTo = Nothing
        End If
        ' Resetting here makes a restored to-node survive only one pass of this handler.
        _nodeSelected = False
    End Sub

    ''' <summary>
    ''' cmd... click event
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ControlUpdate1_Click() Handles ControlUpdate1.UpdateFired
        ' then throw up the "top event" to the top
        ' (here, throw "cmdUpdateClicked")
        RaiseEvent cmdUpdateClicked()
    End Sub

#End Region

End Class
