Imports System.Net
Imports System.Net.Sockets
Imports System.Xml.Linq
Imports Mono.Data.Sqlite

''' <summary>033: the COM library filesOnTheWeb as its caller uses it (setUrl, then its methods), against the cloud stand-in.</summary>
Public Class Part033Tests
    Const Servicios = "http://127.0.0.1:58000"
    Const Ip = "127.0.0.1"
    ''' <summary>
    ''' A fresh folder for each test instance, named from a new GUID, so source files and downloads
    ''' of different tests never meet; it is also the local folder setUrl receives, which is where
    ''' download writes.
    ''' </summary>
    Private ReadOnly local As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "p033_" & Guid.NewGuid().ToString("N"))).FullName

    ''' <summary>
    ''' Builds the component the way its caller does: setUrl runs before any other method and binds
    ''' the service URL and the local folder.
    ''' </summary>
    Private Function Archivos(Optional url As String = Servicios) As filesOnTheWeb.filesOnTheWeb
        Dim f As New filesOnTheWeb.filesOnTheWeb
        f.setUrl(url, local)
        Return f
    End Function

    ''' <summary>
    ''' Twelve upper-case hex characters of a new GUID, so each run uses names, codes and serials
    ''' the server has not seen, as the empty-lookup assertions require.
    ''' </summary>
    Private Shared Function Unico() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 12).ToUpper()
    End Function

    <Fact>
    Public Sub AFileIsUploadedCopiedMovedMeasuredDownloadedAndDeleted()
        Dim c = NuevaCuenta()
        Dim f = Archivos()
        Dim nombre = Unico() & ".txt"
        IO.File.WriteAllText(IO.Path.Combine(local, "origen.txt"), "hola nube")
        ' Remote paths use backslash folders; the test never creates docs, copias or movidos
        ' beforehand.
        Assert.Equal("Ok.", f.uploadFile(c(1), c(2), IO.Path.Combine(local, "origen.txt"), "docs\" & nombre))
        ' "hola nube" is 9 characters, all single-byte, so the server-side length is 9.
        Assert.Equal(9L, f.fileLength(c(1), c(2), "docs\" & nombre))
        Assert.Equal("Ok.", f.copyFile(c(1), c(2), "docs\" & nombre, "copias\" & nombre))
        Assert.Equal("Ok.", f.moveFile(c(1), c(2), "copias\" & nombre, "movidos\" & nombre))
        ' After the move the source is gone, and fileLength answers -1 instead of raising.
        Assert.Equal(-1L, f.fileLength(c(1), c(2), "copias\" & nombre))
        Assert.Equal("Ok.", f.download(c(1), c(2), "movidos\" & nombre))
        ' download writes into the local folder under the bare file name; the remote folder part
        ' is dropped.
        Assert.Equal("hola nube", IO.File.ReadAllText(IO.Path.Combine(local, nombre)))
        Assert.Equal("Ok.", f.deleteFile(c(1), c(2), "movidos\" & nombre))
        Assert.Equal(-1L, f.fileLength(c(1), c(2), "movidos\" & nombre))
    End Sub

    <Fact>
    Public Sub AFailingCallAnswersItsErrorText()
        Dim c = NuevaCuenta()
        Dim f = Archivos()
        ' A wrong password comes back as the returned text "Error: ..." rather than as an
        ' exception.
        Assert.Equal("Error: usuario o contraseña incorrectos", f.copyFile(c(1), "otra", "docs\a.txt"))
        Assert.StartsWith("Error: ", f.download(c(1), c(2), "noexiste.txt"))
        ' The file is on the server, but the local folder is a file: nothing can be written there.
        Dim nombre = Unico() & ".txt"
        IO.File.WriteAllText(IO.Path.Combine(local, "origen.txt"), "hola nube")
        Assert.Equal("Ok.", f.uploadFile(c(1), c(2), IO.Path.Combine(local, "origen.txt"), "docs\" & nombre))
        Dim sinCarpeta As New filesOnTheWeb.filesOnTheWeb
        ' The local folder given here is an existing file, so nothing can be written there and
        ' download answers something other than "Ok.".
        sinCarpeta.setUrl(Servicios, IO.Path.Combine(local, "origen.txt"))
        Assert.NotEqual("Ok.", sinCarpeta.download(c(1), c(2), "docs\" & nombre))
        ' An authentication failure also gives -1, so -1 alone does not tell a missing file from a
        ' refused call.
        Assert.Equal(-1L, f.fileLength(c(1), "otra", "docs\a.txt"))
        ' No service: the client's exception text.
        Dim cliente As New filesOnTheWeb.filesWebService.fileOnTheWeb With {.Url = "http://127.0.0.1:9/fileOnTheWeb.asmx"}
        ' The expected text comes from the generated client's own WebException on the same
        ' unanswered port, so the comparison does not depend on the system's wording.
        Dim esperado = Assert.ThrowsAny(Of WebException)(Function() cliente.deleteFile(c(1), c(2), "a.txt")).Message
        ' The wrapper catches the exception and answers its Message, both for file calls and for
        ' the product-code lookup.
        Assert.Equal(esperado, Archivos("http://127.0.0.1:9").deleteFile(c(1), c(2), "a.txt"))
        Assert.Equal(esperado, Archivos("http://127.0.0.1:9").solicitaCodigo("7501", Ip, 1000))
    End Sub

    <Fact>
    Public Sub ProductCodesTaxpayersAndBusinessLinesAreSavedAndLookedUp()
        Dim f = Archivos()
        Dim codigo = "750" & Unico()
        ' An unknown code answers the empty string, not an error.
        Assert.Equal("", f.solicitaCodigo(codigo, Ip, 1000))
        ' salvaCodigo answers the same text a later lookup returns: a three-character prefix, then
        ' XML whose attributes hold the saved fields.
        Dim guardado As String = f.salvaCodigo(codigo, "Agua natural 1 l", "16", Ip, 1000)
        Assert.Equal(guardado, f.solicitaCodigo(codigo, Ip, 1000))
        ' Substring(3) drops that prefix, so XElement.Parse sees only the XML.
        Assert.Equal("Agua natural 1 l", XElement.Parse(guardado.Substring(3)).@descripcion)

        Dim rfc = "XAX" & Unico()
        Assert.Equal("", f.solicitaRFC(rfc, Ip, 1000))
        ' The answer of salvaRFC is not checked; the lookup below proves the save.
        f.salvaRFC(rfc, "Abarrotes Lupita", "Juárez 10", "Centro", "Puebla", "Puebla", "72000", Ip, 1000)
        Dim contribuyente = XElement.Parse(f.solicitaRFC(rfc, Ip, 1000).Substring(3))
        Assert.Equal({"Abarrotes Lupita", "72000"}, {contribuyente.@nombre, contribuyente.@cp})

        Dim giro = "Farmacia " & Unico()
        ' Saving an administrative code under a new business line adds that line to llamaGiros,
        ' where each entry is followed by ", ".
        f.salvaCodigoAdmon("750" & Unico(), "Aspirina", "35.50", "", "", "16", "1", giro, Ip, 1000)
        Assert.Contains(giro & ", ", f.llamaGiros(Ip, 1000))
    End Sub

    <Fact>
    Public Sub ACardSaleIsRecordedOnTheServer()
        Dim respuesta As String = Archivos().enviaVentaAlServidor(7, 1, 125.5, 31, 32, 1, 445566, "APROBADA", 998877, "C", "VISA", "BANCO", 12, "TIENDA", "TICKET", 501, "SUP", Ip, 1000)
        Assert.StartsWith("Ok.", respuesta)
        Dim datos = If(Environment.GetEnvironmentVariable("STUBS_DATA"), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", ".data"))
        Using cn As New SqliteConnection("Data Source=" & IO.Path.Combine(datos, "cloud", "cloud.db") & ";Version=3;"),
              cmd As New SqliteCommand("SELECT total || ' ' || marcaTarjeta || ' ' || numeroDeAutorizacion FROM ventastarjeta WHERE id = " & CLng(respuesta.Substring(3)), cn)
            cn.Open()
            ' Total, card brand and authorization number as SQLite concatenates them; 125.5 keeps
            ' no trailing zero.
            Assert.Equal("125.5 VISA 445566", cmd.ExecuteScalar())
        End Using
    End Sub

    <Fact>
    Public Sub SendEmailHandsTheMailToTheSmtpServer()
        ' A bare SMTP server on this machine, on the port SendEmail uses (25).
        Dim escucha As New TcpListener(IPAddress.Loopback, 25)
        escucha.Start()
        Dim recibido As New Text.StringBuilder
        ' A one-connection SMTP dialogue on a background task: each command line is recorded, DATA
        ' switches to reading the message up to the lone "." line, and the loop ends on QUIT or a
        ' closed stream.
        Dim servidor = Task.Run(
            Sub()
                Using cliente = escucha.AcceptTcpClient(), r As New IO.StreamReader(cliente.GetStream()), w As New IO.StreamWriter(cliente.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
                    w.WriteLine("220 prueba")
                    Dim linea = r.ReadLine()
                    Do Until linea Is Nothing OrElse linea = "QUIT"
                        recibido.AppendLine(linea)
                        If linea = "DATA" Then
                            w.WriteLine("354 adelante")
                            Do Until linea = "."
                                linea = r.ReadLine()
                                recibido.AppendLine(linea)
                            Loop
                        End If
                        ' EHLO gets a multi-line reply offering AUTH PLAIN so the client logs in,
                        ' AUTH gets 235, and every other command, including the end of the
                        ' message, gets 250.
                        w.WriteLine(If(linea.StartsWith("EHLO"), "250-prueba" & vbCrLf & "250 AUTH PLAIN", If(linea.StartsWith("AUTH"), "235 ok", "250 ok")))
                        linea = r.ReadLine()
                    Loop
                    w.WriteLine("221 adios")
                End Using
            End Sub)
        Dim adjunto = IO.Path.Combine(local, "ticket.txt")
        IO.File.WriteAllText(adjunto, "total 125.50")
        Try
            Assert.Equal("Ok.", Archivos().SendEmail("127.0.0.1", "caja", "secreta", "caja@tienda.example", "Caja 1", "cliente@correo.example", "Cliente", "Su ticket", "<b>Gracias</b>", adjunto))
            ' Finishing within five seconds shows the client reached QUIT and the dialogue closed.
            Assert.True(servidor.Wait(5000))
        Finally
            ' Stopping in Finally frees port 25 even when SendEmail fails, so a later test can
            ' bind it.
            escucha.Stop()
        End Try
        ' AUTH PLAIN carries Base64 of NUL, user, NUL, password; the expected line is built the
        ' same way from the credentials passed.
        Assert.Contains("AUTH PLAIN " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes(vbNullChar & "caja" & vbNullChar & "secreta")), recibido.ToString())
        Assert.Contains("RCPT TO:<cliente@correo.example>", recibido.ToString())
        Assert.Contains("Subject: Su ticket", recibido.ToString())
        ' The attachment's file name travels in the message.
        Assert.Contains("ticket.txt", recibido.ToString())
    End Sub

    <Fact>
    Public Sub PingAndIsConnectedOnLoopback()
        Dim f = Archivos()
        Assert.True(f.Ping(Ip))
        Assert.True(f.IsConnected())
    End Sub

    <Fact>
    Public Sub EjecutarAnswersWhatTheProgramPrints()
        Dim f = Archivos()
        ' Ejecutar puts "Ok." before the program's output exactly as printed, trailing line feed
        ' included.
        Assert.Equal("Ok.hola" & vbLf, f.Ejecutar("echo", "hola"))
        ' A program that cannot start gives text beginning "Error." with a period, unlike the
        ' "Error: " of the web calls.
        Assert.StartsWith("Error.", f.Ejecutar("noexiste_" & Unico(), ""))
    End Sub

    <Fact>
    Public Sub PosStringsMessagesAndMailGoThroughThePosService()
        Dim c = NuevaCuenta()
        Dim f = Archivos()
        Dim contenedor = "c" & Unico()
        ' POS strings are stored by container and name; the container is new for each run.
        Assert.Equal("Ok.", f.insertaPOSString(contenedor, "ticket.xml", "<ticket/>"))
        Assert.Equal("<ticket/>", f.obtienePOSString(contenedor, "ticket.xml"))

        ' insertaMensajes answers "Ok." plus the new message's guid; the message goes from CAJA1
        ' to CAJA2.
        Dim guid = f.insertaMensajes(c(0), "CAJA1", "CAJA2", "<pedido/>").Substring(3)
        Assert.Contains(guid, f.obtieneMensajes(c(0), "CAJA2"))
        Assert.Equal("<pedido/>", f.obtieneMensaje(c(0), guid))
        Assert.Equal("Ok.", f.entendidoMensaje(c(0), guid))
        ' After the acknowledgement the message no longer appears in CAJA2's list.
        Assert.DoesNotContain(guid, f.obtieneMensajes(c(0), "CAJA2"))
        Assert.StartsWith("Error", f.obtieneMensaje(c(0), "noexiste"))
        Assert.StartsWith("Ok.", f.enviaMensajeCorreo(c(0), "Tienda", "cliente@correo.example", "Cliente", "Su factura", "<p>Gracias</p>"))
    End Sub

    <Fact>
    Public Sub DevicesUsersAndSalesOfTheAccount()
        ' The account is made with group "101", which validaUsuario puts after its "Ok.".
        Dim c = NuevaCuenta(grupos:="101")
        Dim f = Archivos()
        Dim dispositivo = f.insertaDispositivo(c(0), "CONC", "Caja 1", "POS", "1").Substring(3)
        ' Fields are colon-separated: account, new device id, then the name before the two fields
        ' passed ahead of it, then the rest in order.
        Assert.StartsWith(c(0) & ":" & dispositivo & ":Caja 1:CONC:POS:1:", f.obtenerDispositivo(c(0), dispositivo))
        Assert.Equal("Ok.101", f.validaUsuario(c(0), c(1), c(2)))
        ' A wrong password answers plain text, without an "Error" prefix.
        Assert.Equal("Contraseña incorrecta", f.validaUsuario(c(0), c(1), "otra"))

        Assert.Equal("Ok.", Sesion(c).SQLExec("INSERT INTO ventasacumuladas (guid, total, fechaEmision) VALUES ('V1', 10, '2024-01-01'), ('V2', 20, '2024-01-02'), ('V3', 30, '2024-01-03')"))
        ' The filter keeps V1 (10) and V2 (20); they come newest emission first, so V2 precedes
        ' V1.
        Dim ventas = XElement.Parse(f.obtieneVentas(c(0), "total < 25", 10)).Elements().Select(Function(v) v.@guid)
        Assert.Equal({"V2", "V1"}, ventas)
        ' An empty filter with 1 as last argument returns a single row, so that argument caps the
        ' rows.
        Assert.Single(XElement.Parse(f.obtieneVentas(c(0), "", 1)).Elements())
    End Sub

    <Fact>
    Public Sub RegistroEnLineaRecordsTheSerialOnce()
        Dim f = Archivos()
        Dim serie = "S-" & Unico()
        Dim registro = f.registroEnLinea("", serie, "CODIGO1", "a@correo.example")
        Assert.StartsWith("Ok.", registro)
        ' A serial already registered answers its first registration again, whatever code and
        ' e-mail come with it.
        Assert.Equal(registro, f.registroEnLinea("", serie, "CODIGO2", "b@correo.example"))
        ' A new serial gets a different answer.
        Assert.NotEqual(registro, f.registroEnLinea("", "S-" & Unico(), "CODIGO1", "a@correo.example"))
    End Sub

    <Fact>
    Public Sub Md5HashAndGuid()
        Dim f = Archivos()
        ' The expected value is the lower-case hex MD5 of "abc": 16 bytes written as 32
        ' characters.
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", f.getMd5Hash("abc"))
        ' Each call gives a new GUID, and each answer parses as one.
        Assert.NotEqual(Guid.Parse(f.generaGUID()), Guid.Parse(f.generaGUID()))
    End Sub

    <Fact>
    Public Sub VerificaLicenciaRefusesWithoutTheKey()
        Dim f = Archivos()
        ' An unknown passphrase gives the empty string.
        Assert.Equal("", f.verificaLicencia("OTRO", "SERIE-1"))
        ' Even with the passphrase the code checks: the signing key is not in the code.
        Assert.Equal("", f.verificaLicencia("JUANPEREZ", "SERIE-1"))
    End Sub
End Class
