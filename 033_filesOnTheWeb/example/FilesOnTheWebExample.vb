' Example for 033: does the COM caller's part (on Windows, CreateObject("filesOnTheWeb.filesOnTheWeb")):
' creates filesOnTheWeb, points it at the services with setUrl and calls a few of its methods.
' Usage: mono bin/FilesOnTheWebExample.exe [url]   (default: the cloud stand-in, http://127.0.0.1:58000)
Module FilesOnTheWebExample
    Sub Main(args As String())
        Dim url = If(args.Length > 0, args(0), "http://127.0.0.1:58000")
        Dim servidor = New Uri(url).Host
        Dim archivos As Object = New filesOnTheWeb.filesOnTheWeb()
        archivos.setUrl(url, IO.Path.GetTempPath())
        Console.WriteLine(archivos.salvaCodigoAdmon("7501000000017", "Agua natural 1 l", "12.50", "", "", "16", "1", "Abarrotes", servidor, 1000))
        Console.WriteLine(archivos.solicitaCodigo("7501000000017", servidor, 1000))
        Console.WriteLine(archivos.llamaGiros(servidor, 1000))
        Console.WriteLine(archivos.getMd5Hash("7501000000017"))
    End Sub
End Module
