Imports System.Security.Cryptography

''' <summary>
''' The three GUIDs passed to ComClass are the same values as the ClassId, InterfaceId and EventsId
''' constants below. COM uses them to identify the class, its interface and its events, so both
''' places must be changed together.
''' </summary>
<ComClass("e38ed338-b935-442e-be21-58b77806b175", "830f3f8a-12bb-41d9-8705-5aa863602de9", "28fe52ef-f379-44a6-b7ba-557bc2b1993f")>
Public Class filesOnTheWeb

    Public Const ClassId As String = "e38ed338-b935-442e-be21-58b77806b175"
    Public Const InterfaceId As String = "830f3f8a-12bb-41d9-8705-5aa863602de9"
    Public Const EventsId As String = "28fe52ef-f379-44a6-b7ba-557bc2b1993f"

    ''' <summary>
    ''' Base address of the web application, saved by setUrl. download builds HTTP paths from it.
    ''' </summary>
    Private Url As String
    ''' <summary>
    ''' Local folder saved by setUrl. download writes its files here, and guardaEnBaseDeDatos reads
    ''' connection.seg from here.
    ''' </summary>
    Private localPath As String
    ''' <summary>
    ''' Web service proxy shared by most methods below. Its Url is assigned only in setUrl, so
    ''' setUrl should run before any call that goes through s.
    ''' </summary>
    Dim s As New filesWebService.fileOnTheWeb

    ''' <summary>
    ''' Stores both settings and points the proxy at the endpoint under the base address. For
    ''' example, a base address X gives the proxy the address X/fileOnTheWeb.asmx. Url is kept
    ''' without that suffix because download appends a different path to it.
    ''' </summary>
    Public Sub setUrl(Url As String, localPath As String)
        Me.Url = Url
        s.Url = Me.Url + "/fileOnTheWeb.asmx"
        Me.localPath = localPath
    End Sub


    ''' <summary>
    ''' Passes the call straight to the service and returns the service's reply. Any exception is
    ''' turned into its message text, so callers must inspect the returned string rather than catch
    ''' errors. Most wrappers below follow the same convention.
    ''' </summary>
    Public Function copyFile(usuario As String, password As String, fileSource As String, Optional fileDestiny As String = "") As String
        Try
            Return s.copyFile(usuario, password, fileSource, fileDestiny)
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Function moveFile(usuario As String, password As String, fileSource As String, Optional fileDestiny As String = "") As String
        Try
            Return s.moveFile(usuario, password, fileSource, fileDestiny)
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Function deleteFile(usuario As String, password As String, fileSource As String) As String
        Try
            Return s.deleteFile(usuario, password, fileSource)
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Works in two steps. It asks the service to copy fileSource with an empty destination, then
    ''' fetches the file over HTTP. For a fileSource of docs\a.txt, the file is fetched from Url
    ''' &amp; "/filesWebService/a.txt" and saved to localPath &amp; "\a.txt". Only the file name
    ''' part of fileSource is used in both places.
    ''' </summary>
    Public Function download(usuario As String, password As String, fileSource As String, Optional userNameOnConnection As String = "", Optional passWordOnConnection As String = "", Optional gui As Boolean = False, Optional connectionTimeOut As Long = 2000, Optional overWrite As Boolean = True) As String
        Dim resultado As String
        Try
            resultado = s.copyFile(usuario, password, fileSource, "")
        Catch ex As Exception
            Return ex.Message
        End Try

        ' Only the first three characters of the service reply are compared. Any reply not
        ' starting with "Ok." is returned unchanged, and nothing is downloaded.
        If resultado.Substring(0, 3) = "Ok." Then
            Try
                resultado = downloadFile(Url & "/filesWebService/" & System.IO.Path.GetFileName(fileSource), localPath & "\" & System.IO.Path.GetFileName(fileSource), userNameOnConnection, passWordOnConnection, gui, connectionTimeOut, overWrite)
                Return resultado
            Catch ex As Exception
                Return ex.Message
            End Try
        Else
            Return resultado
        End If

    End Function

    ''' <summary>
    ''' Wraps My.Computer.Network.DownloadFile. connectionTimeOut is in milliseconds, gui shows the
    ''' framework's progress dialog, and overWrite replaces an existing destination file. The method
    ''' returns "Ok." on success or the exception message.
    ''' </summary>
    Public Function downloadFile(fileSource As String, destinationFile As String, Optional userName As String = "", Optional passWord As String = "", Optional gui As Boolean = False, Optional connectionTimeOut As Long = 2000, Optional overWrite As Boolean = True) As String
        Try
            My.Computer.Network.DownloadFile(fileSource, destinationFile, userName, passWord, gui, connectionTimeOut, overWrite)
            Return "Ok."
        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' url is a host name or address, and timeOut is in milliseconds. There is no Try block here,
    ''' so an exception from the ping reaches the caller. In the service wrappers below, that
    ''' exception is caught by their own handler and returned as its message.
    ''' </summary>
    Public Function Ping(url As String, Optional timeOut As Long = 1000) As Boolean
        If My.Computer.Network.Ping(url, timeOut) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reports only whether any network connection is available. It does not test whether a
    ''' particular server can be reached.
    ''' </summary>
    Public Function IsConnected() As Boolean
        Return My.Computer.Network.IsAvailable
    End Function

    ''' <summary>
    ''' Builds and sends one message through the SMTP server Server on the client's default port.
    ''' The body is always marked as HTML. It returns "Ok." or the exception message.
    ''' </summary>
    Public Function SendEmail(Server As String, userName As String, password As String, fromAddress As String, fromAddressName As String, toAddress As String, toAddressName As String, Subject As String, Body As String, Optional Attach As String = "", Optional alternate As String = "") As String

        Try
            Dim mail As New System.Net.Mail.MailMessage(New System.Net.Mail.MailAddress(fromAddress, fromAddressName), New System.Net.Mail.MailAddress(toAddress, toAddressName))

            mail.Subject = Subject
            mail.IsBodyHtml = True
            mail.Body = Body

            ' An extra text/html view is added only when alternate is not blank after trimming.
            ' The same whitespace test applies to Attach and userName below.
            If alternate.Trim.Length > 0 Then
                Dim htmlView As New System.Net.Mail.AlternateView(alternate, "text/html")
                mail.AlternateViews.Add(htmlView)
            End If

            If Attach.Trim.Length > 0 Then
                ' Attach is a file path. The attachment is read from that file.
                Dim mailAttach As New System.Net.Mail.Attachment(Attach)
                mail.Attachments.Add(mailAttach)
            End If

            With New System.Net.Mail.SmtpClient(Server)
                .UseDefaultCredentials = False
                ' A non-blank userName sends explicit credentials. A blank one switches to the
                ' default credentials of the running process, and password is then ignored.
                If userName.Trim.Length > 0 Then
                    Dim basicAuthenticationInfo As New System.Net.NetworkCredential(userName, password)
                    .Credentials = basicAuthenticationInfo
                Else
                    .UseDefaultCredentials = True
                End If
                .Send(mail)
            End With

            Return "Ok."
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Function uploadFile(usuario As String, password As String, fileSource As String, fileDestiny As String) As String
        Try
            ' The whole source file is read into memory and sent as one byte array. Very large
            ' files therefore need matching memory on this side.
            s.updloadFile(usuario, password, IO.File.ReadAllBytes(fileSource), fileDestiny)
            Return "Ok."
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns -1 on any exception, which keeps failures apart from a real length returned by the
    ''' service.
    ''' </summary>
    Public Function fileLength(usuario As String, password As String, fileSource As String) As Long
        Try
            Return s.fileLength(usuario, password, fileSource)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Queries WMI class Win32_Processor. Any failure, including a processor without a ProcessorId
    ''' value, returns "VM" instead of an identifier.
    ''' </summary>
    Function cpuId() As String
        Try
            Dim mos As New System.Management.ManagementClass("Win32_Processor")
            Dim moc As System.Management.ManagementObjectCollection = mos.GetInstances
            Dim info As String = String.Empty
            For Each mo As System.Management.ManagementObject In moc
                ' Only the first processor's ProcessorId is kept. Later instances are skipped even
                ' on machines with several processors.
                If info = String.Empty Then
                    info = mo.Properties("ProcessorId").Value.ToString
                End If
            Next
            Return info
        Catch ex As Exception
            Return "VM"
        End Try

    End Function

    ''' <summary>
    ''' Returns the MAC address of the first IP-enabled adapter found through WMI, with colons
    ''' removed. For example, 00:1A:2B:3C:4D:5E becomes 001A2B3C4D5E. There is no Try block, so WMI
    ''' errors reach the caller, and an empty string means no adapter qualified.
    ''' </summary>
    Function GetMACAddress() As String
        Dim mos As System.Management.ManagementClass = New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration")
        Dim moc As System.Management.ManagementObjectCollection = mos.GetInstances
        Dim info As String = String.Empty
        For Each mo As System.Management.ManagementObject In moc
            If info.Equals(String.Empty) Then
                If CBool(mo("IPEnabled")) Then
                    info = mo("MacAddress").ToString()
                End If
                ' Disposal happens only for adapters examined before a match is found. Once info
                ' is set, later objects are skipped entirely.
                mo.Dispose()
            End If
            ' Runs on every pass of the loop. Removing colons more than once has no further
            ' effect.
            info = info.Replace(":", String.Empty)
        Next
        Return info
    End Function

    ''' <summary>
    ''' Unlike cpuId, the loop overwrites on every pass, so the serial number of the last baseboard
    ''' returned is kept. No baseboard gives an empty string, and any exception gives "VM".
    ''' </summary>
    Public Function GetMotherBoardID() As String
        Try
            Dim strMotherBoardID As String = String.Empty
            Dim oSelectQuery As New System.Management.SelectQuery("Win32_BaseBoard")
            Dim oSearcher As New System.Management.ManagementObjectSearcher(oSelectQuery)
            Dim oReturnCollection As System.Management.ManagementObjectCollection = oSearcher.Get()

            For Each oItem As System.Management.ManagementObject In oReturnCollection
                strMotherBoardID = oItem("SerialNumber").ToString()
            Next
            Return strMotherBoardID


        Catch ex As Exception
            Return "VM"
        End Try

    End Function

    ''' <summary>
    ''' Encoding.Default depends on the machine's code page under .NET Framework. Input with
    ''' non-ASCII characters can therefore hash differently on machines with different settings.
    ''' </summary>
    Function getMd5Hash(input As String) As String

        Dim md5Hasher As MD5 = MD5.Create()

        Dim data As Byte() = md5Hasher.ComputeHash(System.Text.Encoding.[Default].GetBytes(input))

        Dim sBuilder As New System.Text.StringBuilder()

        ' Each of the 16 hash bytes becomes two lowercase hex digits, so a byte value of 10
        ' becomes 0a and the result is always 32 characters long.
        For i As Integer = 0 To data.Length - 1
            sBuilder.Append(data(i).ToString("x2"))
        Next i

        Return sBuilder.ToString()

    End Function

    ''' <summary>
    ''' Pattern shared by the service wrappers below. The host given in ip is pinged first, and on
    ''' failure the fixed no-connection text is returned without contacting the service. Otherwise
    ''' the service reply is returned with "Ok." in front. The pinged host is whatever the caller
    ''' passes, not necessarily the service's address.
    ''' </summary>
    Public Function Publicidad(mensaje As String, Uid As String, estacion As String, ip As String, timeOut As Long)
        Try
            If Not Ping(ip, timeOut) Then
                Return "Sin conexión a internet"
            End If
            Return "Ok." & s.publicidad(mensaje, Uid, estacion)
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' A reply that is empty or only whitespace returns an empty string with no prefix. Otherwise
    ''' the service is queried again, and that second reply is returned after "Ok.".
    ''' </summary>
    Public Function solicitaCodigo(codigo As String, ip As String, timeOut As Long)
        Try
            If Not Ping(ip, timeOut) Then
                Return "Sin conexión a internet"
            End If

            Dim respuesta As String = s.solicitaCodigo(codigo, "SERVICE_KEY_PLACEHOLDER")
            If respuesta.Trim.Length > 0 Then
                Return "Ok." & s.solicitaCodigo(codigo, "SERVICE_KEY_PLACEHOLDER")
            Else
                Return ""
            End If

        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Same ping-then-call pattern. The service reply is prefixed with "Ok." and the arguments are
    ''' passed through unchanged.
    ''' </summary>
    Public Function salvaCodigo(codigo As String, descripcion As String, impuesto As String, ip As String, timeOut As Long)
        Try
            If Not Ping(ip, timeOut) Then
                Return "Sin conexión a internet"
            End If
            Return "Ok." & s.salvaCodigo(codigo, descripcion, impuesto, "SERVICE_KEY_PLACEHOLDER")
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Same as salvaCodigo, with the extra administrative fields passed through in the same order.
    ''' </summary>
    Public Function salvaCodigoAdmon(codigo As String, descripcion As String, precio As String, imagen As String, info As String, impuesto As String, validado As String, giro As String, ip As String, timeOut As Long)
        Try
            If Not Ping(ip, timeOut) Then
                Return "Sin conexión a internet"
            End If
            Return "Ok." & s.salvaCodigoAdmon(codigo, descripcion, precio, imagen, info, impuesto, validado, giro, "SERVICE_KEY_PLACEHOLDER")
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Mirrors solicitaCodigo: a blank first reply gives an empty string, and otherwise a second
    ''' reply is returned with "Ok." in front.
    ''' </summary>
    Public Function solicitaRFC(rfc As String, ip As String, timeOut As Long)
        Try
            If Not Ping(ip, timeOut) Then
                Return "Sin conexión a internet"
            End If
            Dim respuesta As String = s.solicitaRFC(rfc, "SERVICE_KEY_PLACEHOLDER")
            If respuesta.Trim.Length > 0 Then
                Return "Ok." & s.solicitaRFC(rfc, "SERVICE_KEY_PLACEHOLDER")
            Else
                Return ""
            End If

        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Same ping-then-call pattern, passing the address fields through in the order the service
    ''' expects.
    ''' </summary>
    Public Function salvaRFC(rfc As String, nombre As String, calle As String, colonia As String, poblacion As String, estado As String, cp As String, ip As String, timeOut As Long)
        Try
            If Not Ping(ip, timeOut) Then
                Return "Sin conexión a internet"
            End If
            Return "Ok." & s.salvaRFC(rfc, nombre, calle, colonia, poblacion, estado, cp, "SERVICE_KEY_PLACEHOLDER")
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Function salvaRFCAdmon(rfc As String, nombre As String, calle As String, colonia As String, poblacion As String, estado As String, cp As String, validado As String, ip As String, timeOut As Long)
        Try
            If Not Ping(ip, timeOut) Then
                Return "Sin conexión a internet"
            End If
            Return "Ok." & s.salvaRFCAdmon(rfc, nombre, calle, colonia, poblacion, estado, cp, validado, "SERVICE_KEY_PLACEHOLDER")
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes every row of dataTable into table prodsDelSitio on a SQL Server whose settings come
    ''' from connection.seg in localPath. It returns "Ok." or an exception message.
    ''' </summary>
    Public Function guardaEnBaseDeDatos(dataTable As DataTable)

        Dim servidorSQL As String = ""
        Dim servidorPort As String = ""
        Dim servidorDB As String = ""
        Dim servidorUser As String = ""
        Dim servidorPass As String = ""
        Dim connectionType As String = ""


        ' The file must hold six lines in this order: server, port, database, user, password and
        ' connection type. This read is outside any Try block, so a missing file raises an
        ' exception to the caller.
        Dim sr As New System.IO.StreamReader(localPath & "\connection.seg")
        servidorSQL = sr.ReadLine()
        servidorPort = sr.ReadLine
        servidorDB = sr.ReadLine
        servidorUser = sr.ReadLine
        servidorPass = sr.ReadLine
        connectionType = sr.ReadLine
        sr.Close()

        Dim objDataSource As New System.Web.UI.WebControls.SqlDataSource
        ' Type "1" uses Windows integrated security and only the server and database. Any other
        ' value logs in with user and password over TCP. For example, server db01 and port 1433
        ' give Data Source=TCP:db01,1433.
        If connectionType = "1" Then
            Try
                objDataSource.ConnectionString = "Data Source=" & servidorSQL & ";Initial Catalog=" & servidorDB & ";Integrated Security=true;"
            Catch ex As Exception
                Return ex.Message
            End Try


        Else
            Try
                objDataSource.ConnectionString = "Password=" & servidorPass & ";Persist Security Info=True;User ID=" & servidorUser & ";Initial Catalog=" & servidorDB & ";Data Source=TCP:" & servidorSQL & "," & servidorPort & ";"
            Catch ex As Exception
                Return ex.Message
            End Try
        End If

        Try
            Dim oQuery As String

            ' Columns are matched by position, not by name. Columns 0 and 1 become quoted text
            ' with single quotes doubled, and columns 2 and 3 become decimals formatted #0.00. For
            ' example, the row A1, Pan O'Neil, 12.5, 0.16 gives VALUES ('A1', 'Pan O''Neil',
            ' 12.50, 0.16).
            For Each fila As DataRow In dataTable.Rows
                oQuery = ""
                oQuery = "INSERT INTO prodsDelSitio (articulo, descripcion, precio, impuesto) VALUES ("
                For i As Integer = 0 To dataTable.Columns.Count - 1
                    Dim column As System.Data.DataColumn
                    column = dataTable.Columns(i)

                    Select Case i
                        Case 0, 1
                            oQuery = oQuery & "'" & fila(column).ToString.Trim.Replace("'", "''") & "', "
                        Case 2 'precio
                            oQuery = oQuery & Convert.ToDecimal(fila(column)).ToString("#0.00") & ", "
                        Case 3 'iva
                            ' The insert runs only when column 3 is reached. A table with fewer
                            ' than four columns inserts nothing, and columns after index 3 are
                            ' ignored. Each row is inserted separately, so rows written before a
                            ' failure stay in the database.
                            oQuery = oQuery & Convert.ToDecimal(fila(column)).ToString("#0.00") & ")"
                            objDataSource.InsertCommand = oQuery
                            objDataSource.Insert()
                    End Select

                Next
            Next

            Return "Ok."
        Catch ex As Exception
            Return ex.Message
        End Try


    End Function

    ''' <summary>
    ''' Flattens the first table of the service's DataSet into one string, with every cell of every
    ''' row trimmed and followed by ", ". Two one-column rows A and B give "A, B, ", including the
    ''' trailing separator. Unlike the other wrappers, there is no "Ok." prefix.
    ''' </summary>
    Public Function llamaGiros(ip As String, timeOut As Long)
        Try
            If Not Ping(ip, timeOut) Then
                Return "Sin conexión a internet"
            End If

            Dim ds As New DataSet()
            ds = s.llamaGiros("SERVICE_KEY_PLACEHOLDER")

            Dim dt As DataTable = ds.Tables(0)

            If dt.Rows.Count > 0 Then


                Dim giros As String = ""

                For Each fila As DataRow In dt.Rows

                    For i As Integer = 0 To dt.Columns.Count - 1
                        Dim column As System.Data.DataColumn
                        column = dt.Columns(i)
                        giros = giros & fila(column).ToString.Trim & ", "
                    Next
                Next

                Return giros
            Else
                ' An empty first table gives this fixed text rather than an empty string.
                Return "No existen giros"
            End If
        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Passes every sale field through unchanged after the ping check. The service reply is
    ''' returned without an "Ok." prefix.
    ''' </summary>
    Public Function enviaVentaAlServidor(ByVal idCliente As Integer, Cuenta As Integer, Total As Double, idTransaccion As Integer, idTransaccionPuntoClave As Integer, tipoOperacion As Integer, numeroDeAutorizacion As Integer, mensaje As String, afiliacion As Integer, debitoCredito As String, marcaTarjeta As String, emisoraDeTarjeta As String, idTerminal As Integer, empresa As String, tipoDocumento As String, numeroDocumento As Integer, usuario As String, ip As String, timeOut As Long)
        Try
            If Not Ping(ip, timeOut) Then
                Return "Sin conexión a internet"
            End If

            Return s.enviaVentaAlServidor(idCliente, Cuenta, Total, idTransaccion, idTransaccionPuntoClave, tipoOperacion, numeroDeAutorizacion, mensaje, afiliacion, debitoCredito, marcaTarjeta, emisoraDeTarjeta, idTerminal, empresa, tipoDocumento, numeroDocumento, usuario, "SERVICE_KEY_PLACEHOLDER")
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Starts strExe hidden with strArgumentos. Only standard output is redirected, which requires
    ''' UseShellExecute to be False. It returns "Ok." followed by all output, or "Error." followed
    ''' by the exception message.
    ''' </summary>
    Public Function Ejecutar(ByVal strExe As String, ByVal strArgumentos As String) As String
        Dim psiStartInfo As New System.Diagnostics.ProcessStartInfo(strExe, strArgumentos)
        With psiStartInfo
            .UseShellExecute = False
            .ErrorDialog = False
            .CreateNoWindow = True
            .RedirectStandardOutput = True
        End With
        Try
            Dim Proceso As System.Diagnostics.Process = System.Diagnostics.Process.Start(psiStartInfo)
            Dim StreamOut As System.IO.StreamReader = Proceso.StandardOutput
            ' ReadToEnd blocks until the process closes its output stream. The method therefore
            ' waits for the program to finish writing, but it never checks the exit code.
            Dim strResultado As String = StreamOut.ReadToEnd
            StreamOut.Close()
            Return "Ok." & strResultado
        Catch ex As Exception
            Return "Error." & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string unless Trick equals the fixed value checked below. Otherwise it
    ''' signs the UTF-8 bytes of codigo with RSA and SHA-1 and returns "Ok." followed by the Base64
    ''' signature. Any failure, including malformed key XML, gives an empty string.
    ''' </summary>
    Public Function verificaLicencia(Trick As String, codigo As String) As String
        Try
            Dim publicKeyValue As String = "RSA_KEY_XML_PLACEHOLDER"

            Dim RSAKey As New System.Security.Cryptography.RSACryptoServiceProvider

            If Trick <> "JUANPEREZ" Then
                Return ""
            End If

            ' SignData needs the XML to contain private key parameters. A key with only public
            ' parameters makes the signing step throw, which ends in the empty-string result.
            RSAKey.FromXmlString(publicKeyValue)

            Dim sign As Object = RSAKey.SignData(System.Text.Encoding.UTF8.GetBytes(codigo), "SHA1")
            Return "Ok." & ToBase64(sign)

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Throws for Nothing instead of returning an empty string, so callers must pass real signature
    ''' bytes.
    ''' </summary>
    Public Function ToBase64(data As Byte()) As String
        If data Is Nothing Then
            Throw New ArgumentNullException("data")
        End If

        Return Convert.ToBase64String(data)
    End Function

    ''' <summary>
    ''' A new registration proxy is created on each call, and its reply is returned as is.
    ''' </summary>
    Public Function registroEnLinea(Trick As String, sSerie As String, codigo As String, email As String) As String
        Dim w As New Registros2012.Registros2012
        Return w.Registro2012(Trick, sSerie, codigo, email)
    End Function

    ''' <summary>
    ''' The parameter named s hides the shared field s inside this method. The call goes through a
    ''' separately created pos proxy instead.
    ''' </summary>
    Public Function enviaMensajeCorreo(rfc As String, nombreEmisor As String, correo As String, receptorNombre As String, asunto As String, s As String) As String
        Dim a As New net.solberix.poscloud.pos
        Return a.mensajeCorreo(rfc, nombreEmisor, correo, receptorNombre, asunto, s)
    End Function

    ''' <summary>
    ''' Returns a new random GUID in its hyphenated 36-character form.
    ''' </summary>
    Function generaGUID() As String
        Return Guid.NewGuid.ToString()
    End Function


    ''' <summary>
    ''' This method and each one after it create a new pos proxy per call and forward their
    ''' arguments unchanged. Methods declared without a return type return Object.
    ''' </summary>
    Function insertaPOSString(container As String, file As String, Data As String)
        Dim serv As New net.solberix.poscloud.pos
        Return serv.insertarPOSString(container, file, Data)
    End Function

    Function obtienePOSString(container As String, file As String)
        Dim serv As New net.solberix.poscloud.pos
        Return serv.obtienePOSString(container, file)
    End Function

    ''' <summary>
    ''' The reply from consultaUsuario is returned as received, with no "Ok." prefix and no error
    ''' handling, so exceptions reach the caller.
    ''' </summary>
    Function validaUsuario(rfc As String, Usuario As String, Password As String)
        Dim serv As New net.solberix.poscloud.pos
        Return serv.consultaUsuario(rfc, Usuario, Password)
    End Function

    Function insertaMensajes(rfc As String, emisor As String, receptor As String, xmlMensaje As String) As String
        Dim serv As New net.solberix.poscloud.pos
        Return serv.insertaMensajes(rfc, emisor, receptor, xmlMensaje)
    End Function

    Function obtieneMensajes(rfc As String, receptor As String) As String
        Dim serv As New net.solberix.poscloud.pos
        Return serv.obtieneMensajes(rfc, receptor)
    End Function

    Function obtieneMensaje(rfc As String, guidMensaje As String) As String
        Dim serv As New net.solberix.poscloud.pos
        Return serv.obtieneMensaje(rfc, guidMensaje)
    End Function

    Function entendidoMensaje(rfc As String, guidMensaje As String) As String
        Dim serv As New net.solberix.poscloud.pos
        Return serv.entendidoMensaje(rfc, guidMensaje)
    End Function


    Function insertaDispositivo(rfc As String, Concentrador As String, Nombre As String, Tipo As String, almacen As String) As String
        Dim serv As New net.solberix.poscloud.pos
        Return serv.insertaDispositivos(rfc, Concentrador, Nombre, Tipo, almacen)
    End Function

    ''' <summary>
    ''' limit is passed to the service unchanged. Its meaning depends on the service.
    ''' </summary>
    Function obtieneVentas(rfc As String, filtro As String, limit As Integer) As String
        Dim serv As New net.solberix.poscloud.pos
        Return serv.obtieneVentas(rfc, filtro, limit)
    End Function

    Function obtenerDispositivo(rfc As String, guidDispositivo As String) As String
        Dim serv As New net.solberix.poscloud.pos
        Return serv.obtenerDispositivo(rfc, guidDispositivo)
    End Function

End Class
