' The host's part, and no more: opens a case with the host stand-in (the sample case beside the program, or the case
' file named on the command line), creates the tube layout control, hands it the application and shows it.

Module Program
    <STAThread>
    Sub Main(args As String())
        Dim caseFile As String = If(args.Length > 0, args(0), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SampleCase.xml"))
        Dim app As New HostApp.HostApplication(caseFile)

        Dim layout As New ATVTubeLayout.TubeLayout()
        layout.ObjectName = app.ObjectName
        layout.DrawingName = "TEAMS_Tube Layout"
        layout.Editable_Renamed = True
        app.ATVService.ActiveControl = layout
        layout.SetApp(app)

        Dim window As New Window With {.Title = "Tube Layout", .Content = layout, .Width = 1000, .Height = 750}
        AddHandler window.Closed,
            Sub()
                layout.Dispose()
                layout.UnloadControl()
            End Sub
        Call New Application().Run(window)
    End Sub
End Module
