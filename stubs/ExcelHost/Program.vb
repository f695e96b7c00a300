' Stand-in for Excel itself: ExcelHost.exe [document.xlsx] opens the document (default CostReportI.xlsx in the
' working folder) and starts the customization in it.
Module Program
    <STAThread>
    Sub Main(args As String())
        Application.EnableVisualStyles()
        Application.Run(New HostWindow(IO.Path.GetFullPath(If(args.Length > 0, args(0), "CostReportI.xlsx"))))
    End Sub
End Module
