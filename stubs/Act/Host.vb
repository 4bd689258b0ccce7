' Stand-in for the host program's start: Act.exe DATABASE [LANGUAGE]. It writes the install key as
' the host's installer would, opens the database, loads the plug-ins and logs on. Not the real host.
Namespace UI
    Public Module Host
        Public Sub Main(ByVal args() As String)
            Dim database As String = If(args.Length > 0, args(0), IO.Path.Combine(Application.StartupPath, "sample.db"))
            Application.Run(Start(database, If(args.Length > 1, args(1), "US")))
        End Sub

        ''' <summary>
        ''' Language is DE, NL, FR or US. The plug-ins are loaded from the PlugIns folder beside the
        ''' program.
        ''' </summary>
        Public Function Start(ByVal database As String, ByVal language As String) As ActApplication
            Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Act\Install")
            key.SetValue("Language", language)
            key.SetValue("InstallPath", Application.StartupPath)
            key.Close()
            Dim app As New ActApplication
            app.Open(database)
            app.LoadPlugIns(IO.Path.Combine(Application.StartupPath, "PlugIns"))
            app.LogOn()
            Return app
        End Function
    End Module
End Namespace
