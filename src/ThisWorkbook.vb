' Connects this workbook's actions pane to an Api.Application login and to a parameter control
' that drives report loading. Startup logs in. On success it adds the logo and the parameter
' controls, and on any other status it shows a login button whose click reruns the whole startup.
' The parameter control's update event opens a new workbook and hands it, with this workbook's
' Resources sheet, to LoadReportData, whose loading events switch the control's UpdatingData flag.
' Saving stores the parameters, and closing stores the last settings and disposes the application
' object. Texts come from LoadResource, which picks a language column on the Resources sheet.
Imports Ixtelix.Obolus
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public NotInheritable Class ThisWorkbook

    ''' <summary>Close Actions-Pane-Logo</summary>
    Private isKilled As Boolean = False

    ''' <summary>
    ''' Exists only after a successful login, so BeforeSave and BeforeClose check it for Nothing
    ''' before use.
    ''' </summary>
    Private WithEvents ctrlParameters As ControlParameters

    ''' <summary>
    ''' A new instance is assigned on every update click, and WithEvents moves the LoadingData and
    ''' LoadedData handlers to it.
    ''' </summary>
    Private WithEvents lrd As LoadReportData

    ''' <summary>Button Login</summary>
    Private WithEvents cmdLogin As New Button

    ''' <summary>
    ''' The same object is handed to ctrlParameters, and both references are cleared in BeforeClose.
    ''' </summary>
    Private oboApp As Api.Application

    ''' <summary>
    ''' Read by InitLoginButton to decide whether the login button is shown or removed.
    ''' </summary>
    Private loginStatus As Api.MessageTransmitter.Types.MessageBasis.Status

    Private ctrlLogo As Controls.ControlLogo

    Private Sub ThisWorkbook_Startup(sender As Object, e As EventArgs) Handles Me.Startup
        Try
            ' A retry after a refused login lets the previous application object go first.
            If oboApp IsNot Nothing Then oboApp.Dispose()
            ' Any earlier object has just been disposed, so each run of startup works on a fresh
            ' connection.
            oboApp = New Api.Application()
            oboApp.LoginTimeout = 30
            ' Only a status of Ok leads to the pane controls being built; any other result leaves
            ' just the login button.
            loginStatus = oboApp.Login(String.Empty, String.Empty, String.Empty)

            ' Called before the controls are added, so a button left by an earlier failed attempt
            ' is removed once the login succeeds.
            Call InitLoginButton()
            If loginStatus = Api.MessageTransmitter.Types.MessageBasis.Status.Ok Then
                '(Adding Controls in ActionsPane)
                ctrlLogo = New Controls.ControlLogo()
                Me.ActionsPane.Controls.Add(ctrlLogo)

                ctrlParameters = New ControlParameters(Me)
                ctrlParameters.DocumentProperties = CType(Me.CustomDocumentProperties, Microsoft.Office.Core.DocumentProperties)
                ctrlParameters.oboApp = oboApp
                Me.ActionsPane.Controls.Add(ctrlParameters)
                ctrlParameters.Dock = DockStyle.Fill
                Me.ActionsPane.Focus()
            End If
        Catch ex As Exception
            ' A failure in the login or while building controls replaces everything in the pane
            ' with the error control.
            ClearActionPaneAndShowError(ex)
        End Try
    End Sub
    ''' <summary>Helper Method</summary>
    Private Sub InitLoginButton()
        If loginStatus = Api.MessageTransmitter.Types.MessageBasis.Status.Ok Then
            ' The Contains checks make repeated calls harmless: the button is never added twice or
            ' removed when absent.
            If Me.ActionsPane.Controls.Contains(Me.cmdLogin) Then
                Me.ActionsPane.Controls.Remove(Me.cmdLogin)
            End If
        Else
            If Not Me.ActionsPane.Controls.Contains(Me.cmdLogin) Then
                Me.cmdLogin.Text = LoadResource("cmdLoginText")
                Me.cmdLogin.Width = 232
                Me.cmdLogin.Height = 28
                ' Docking to the top stretches the button across the pane, so the fixed width has
                ' no visible effect and only the height of 28 remains.
                Me.cmdLogin.Dock = DockStyle.Top
                Me.cmdLogin.UseVisualStyleBackColor = True
                Me.ActionsPane.Controls.Add(Me.cmdLogin)
            End If
        End If
    End Sub
    ''' <summary>AddIn Activate (TaskPane öffnen)</summary>
    Private Sub ThisWorkbook_ActivateEvent() Handles Me.ActivateEvent
        If isKilled = False Then
            ' Runs on every activation, so the task pane is reopened and reset to 450 wide each
            ' time the workbook is activated.
            Me.Application.DisplayDocumentActionTaskPane = True
            ' ActionsPane breite
            Me.Application.CommandBars("Task Pane").Width = 450
        End If
    End Sub
    ''' <summary>Bei fehler Controls entfernen und fehler melden</summary>
    Friend Sub ClearActionPaneAndShowError(ex As System.Exception)
        'show error message here
        ' With no active window the exception is not shown.
        If Me.Application.ActiveWindow IsNot Nothing Then
            Dim errorMessage = New Controls.ControlError()
            errorMessage.Exception = ex
            ' Clearing removes the logo, parameter and login controls alike, leaving only the
            ' error control.
            Me.ActionsPane.Controls.Clear()
            Me.ActionsPane.Controls.Add(errorMessage)
            Me.Application.ScreenUpdating = True
        End If
    End Sub
    ''' <summary>Schliessen ActionPane</summary>
    Private Sub ThisWorkbook_BeforeClose(ByRef Cancel As Boolean) Handles Me.BeforeClose
        ' The settings are stored before the application object is disposed and both references
        ' are cleared, so ctrlParameters is not left holding a disposed object.
        If ctrlParameters IsNot Nothing Then
            ctrlParameters.SaveLastSettings()
        End If
        If oboApp IsNot Nothing Then
            oboApp.Dispose()
        End If
        oboApp = Nothing
        If ctrlParameters IsNot Nothing Then
            ctrlParameters.oboApp = Nothing
        End If
    End Sub
    ''' <summary>ClickEvent Speichern</summary>
    Private Sub ThisWorkbook_BeforeSave(ByVal SaveAsUI As Boolean, ByRef Cancel As Boolean) Handles Me.BeforeSave
        If ctrlParameters IsNot Nothing Then
            ctrlParameters.SaveParameters()
        End If
    End Sub
    ''' <summary>ClickEvent Update</summary>
    Private Sub ctrlParameters_UpdateFired() Handles ctrlParameters.cmdUpdateClicked
        Dim errorText = ctrlParameters.ErrorText
        ' Any non-blank error text stops the update before a new workbook is created.
        If Not String.IsNullOrWhiteSpace(errorText) Then
            MessageBox.Show(errorText, LoadResource("ErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        lrd = New LoadReportData()

        ' Each update opens a separate workbook; data goes to its first sheet, while texts are
        ' read from this workbook's Resources sheet.
        Dim bookData = Me.Application.Workbooks.Add()
        lrd.Workbook = bookData
        lrd.WsResource = DirectCast(Worksheets("Resources"), Excel.Worksheet)
        lrd.Ws = DirectCast(bookData.Worksheets(1), Excel.Worksheet)
        ' Workbooks.Add activates the new book, so the gridlines are hidden in the report window,
        ' not here.
        Me.Application.ActiveWindow.DisplayGridlines = False

        lrd.LoadData(ctrlParameters.oboApp,
                    ctrlParameters.SelectedClient,
                     ctrlParameters.SelectedBusinessYear,
                     ctrlParameters.SelectedBAB,
                     ctrlParameters.SelectedDesignView,
                     ctrlParameters.SelectedDesNds,
                     ctrlParameters.SelectedBabs,
                     ctrlParameters.SelectedDiffs,
                     ctrlParameters.IsCheckboxChecked)

        ctrlParameters.ctrlBabsTabs.OnBabsSelectionChanged()
    End Sub

    Private Sub lrd_LoadedData(sender As Object, e As EventArgs) Handles lrd.LoadedData
        ctrlParameters.UpdatingData = False
    End Sub

    Private Sub lrd_LoadingData(sender As Object, e As EventArgs) Handles lrd.LoadingData
        ' UpdatingData is True from LoadingData until LoadedData sets it back to False.
        ctrlParameters.UpdatingData = True
    End Sub
    ''' <summary>Login OBOLUS Bearbeiter Fach, Host, Datenbank</summary>
    Private Sub cmdLogin_Click(sender As Object, e As EventArgs) Handles cmdLogin.Click
        ThisWorkbook_Startup(sender, e)
    End Sub

    Private Function LoadResource(resourceKey As String) As String
        Dim wsResource As Excel.Worksheet = DirectCast(Me.Worksheets("Resources"), Excel.Worksheet)
        If wsResource Is Nothing Then Return ""

        ' Only A2:A100 is searched, case-insensitively, for the cell that holds the whole key.
        Dim foundRange As Excel.Range = wsResource.Range("A2:A100").Find(resourceKey, , Excel.XlFindLookIn.xlValues, Excel.XlLookAt.xlWhole, Excel.XlSearchOrder.xlByRows, Excel.XlSearchDirection.xlNext, False)
        ' Returned when the key is absent from A2:A100; for example, a missing key "ErrorTitle"
        ' gives "ERR_ErrorTitle".
        Dim resourceText = "ERR_" & resourceKey

        If foundRange Is Nothing Then
            Return resourceText
        End If

        If foundRange.Count > 1 Then
            MessageBox.Show(String.Format(LoadResource("ErrorResourceKeyNotUnique"), resourceKey, foundRange.Count.ToString()), LoadResource("ErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End If

        ' user language
        Dim language = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\IXTELIX\Obolus\Projekt", "Sprache", "D"))
        ' A missing or blank registry value falls back to "D". Any code other than E, D or F also
        ' keeps column 3.
        If String.IsNullOrWhiteSpace(language) Then language = "D"
        Dim column = 3
        Select Case language
            Case "E"
                column = 2
            Case "D"
                column = 3
            Case "F"
                column = 4
        End Select
        Dim resourceValue = DirectCast(wsResource.Cells(foundRange.Row, column), Excel.Range).Value
        ' Empty cells fall back towards English. With "F", an empty column 4 leads to column 3,
        ' and if that is empty as well, to column 2. With "D", an empty column 3 goes straight to
        ' column 2.
        If resourceValue Is Nothing OrElse resourceValue.ToString.Length < 1 Then
            If column = 4 Then
                column = 3
                resourceValue = DirectCast(wsResource.Cells(foundRange.Row, column), Excel.Range).Value
            End If
            If resourceValue Is Nothing OrElse Len(resourceValue.ToString) < 1 And column = 3 Then
                column = 2
                resourceValue = DirectCast(wsResource.Cells(foundRange.Row, column), Excel.Range).Value
            End If
        End If
        ' When every column tried is empty, the "ERR_" text is returned.
        If resourceValue IsNot Nothing Then resourceText = resourceValue.ToString()
        ' Releases the sheet and found-range COM references before returning.
        If Runtime.InteropServices.Marshal.IsComObject(wsResource) Then Runtime.InteropServices.Marshal.ReleaseComObject(wsResource)
        If Runtime.InteropServices.Marshal.IsComObject(foundRange) Then Runtime.InteropServices.Marshal.ReleaseComObject(foundRange)
        Return resourceText
    End Function

End Class
