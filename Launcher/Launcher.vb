' The start: plays the POS host's part. Runs the process named on the command line with the
' settings of Launcher.exe.config and prints its answer; waits while a form it opened is open.
' Usage: MONO_IOMAP=all mono bin/Launcher.exe NAME [parameters]
Module Launcher
    Sub Main(args As String())
        If args.Length = 0 Then
            Console.WriteLine("Uso: Launcher.exe PROCESO [parametros]")
            Environment.Exit(1)
        End If
        Dim settings = ConfigurationManager.AppSettings
        Dim appPath = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, settings("AppPath").Replace("\", "/")))
        Console.WriteLine(New SQLCloud.SQLCloudTools().RunFromDatabase(args(0), settings("ConnectionString"),
            String.Join(" ", args.Skip(1)), settings("Uid"), settings("Estacion"), appPath))
        Do While Application.OpenForms.Count > 0
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub
End Module
