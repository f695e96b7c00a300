' Test helpers: start the host on a fresh document the way the program does, find controls in its
' task pane, and answer (close) the message boxes that the code shows.
Imports ClosedXML.Excel
Imports ExcelHost

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public MustInherit Class HostTest
    Implements IDisposable

    Protected Shared ReadOnly Sample As String = IO.Path.GetFullPath("Sample.xml")
    Protected Const LanguageKey As String = "Software\IXTELIX\Obolus\Projekt"
    ''' <summary>The texts of the message boxes shown so far, each closed at once.</summary>
    Protected ReadOnly Messages As New List(Of String)
    Private ReadOnly hosts As New List(Of HostWindow)
    Private ReadOnly answerer As New Timer With {.Interval = 50}

    Protected Sub New()
        CostReport_I.My.MySettings.Default.Reset()
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey(LanguageKey).DeleteValue("Sprache", False)
        AddHandler Me.answerer.Tick,
            Sub()
                For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                    Me.Messages.Add(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                    box.Close()
                Next
            End Sub
        Me.answerer.Start()
    End Sub

    ''' <summary>Starts the host with OBOLUS_DATA = data (Nothing: unset) on a new document in a new folder,
    ''' or on documentPath; prepare edits the new document before the start.</summary>
    Protected Function Start(Optional data As String = "sample", Optional prepare As Action(Of IXLWorkbook) = Nothing,
                             Optional documentPath As String = Nothing) As HostWindow
        Environment.SetEnvironmentVariable("OBOLUS_DATA", If(data = "sample", Sample, data))
        If documentPath Is Nothing Then
            Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
            IO.Directory.CreateDirectory(folder)
            documentPath = IO.Path.Combine(folder, "CostReportI.xlsx")
            If prepare IsNot Nothing Then
                HostWindow.MakeDocument(documentPath)
                Using book As New XLWorkbook(documentPath)
                    prepare(book)
                    book.Save()
                End Using
            End If
        End If
        Environment.CurrentDirectory = IO.Path.GetDirectoryName(documentPath)
        Dim host As New HostWindow(documentPath)
        Me.hosts.Add(host)
        host.Show()
        Application.DoEvents()
        Return host
    End Function

    Protected Shared Function Find(Of T As Control)(root As Control, Optional name As String = Nothing) As T
        For Each child As Control In root.Controls
            If TypeOf child Is T AndAlso (name Is Nothing OrElse child.Name = name) Then Return child
            Dim found = Find(Of T)(child, name)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>Picks an entry of a drop-down as a user would.</summary>
    Protected Shared Sub Choose(list As Control, text As String, Optional combo As String = "cboItems")
        Find(Of ComboBox)(list, combo).SelectedItem = text
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.answerer.Dispose()
        For Each host In Me.hosts
            host.Dispose()
        Next
    End Sub
End Class
