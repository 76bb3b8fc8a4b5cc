Imports System.Collections.Specialized
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Web
Imports System.Xml.Linq

Namespace SQLCloud

    ''' <summary>
    ''' The POS's own web server: serves the files under a root folder (the touch screen's pages and
    ''' images) and /SQLConnection.asmx, which runs the SQL that SQLWebTools posts on the SQL Server
    ''' of the connection string posted with it.
    ''' </summary>
    Public Class WebServer
        Private raiz As String
        ''' <summary>
        ''' One SQLServerTools per posted connection string, created on first use and kept for later
        ''' requests. The single listener thread handles one request at a time, so this dictionary
        ''' is never touched by two requests at once.
        ''' </summary>
        Private ReadOnly conexiones As New Dictionary(Of String, SQLServerTools)

        Public Sub startServer(port As Integer, rootFolder As String)
            raiz = rootFolder
            Dim listener As New HttpListener()
            ' The "*" host accepts requests on this port whatever host name the client used.
            listener.Prefixes.Add("http://*:" & port & "/")
            listener.Start()
            Dim hilo As New Thread(Sub()
                                       Do
                                           ' GetContext blocks until a request arrives, and the
                                           ' next one is not accepted until Atiende has closed
                                           ' this response.
                                           Atiende(listener.GetContext())
                                       Loop
                                   End Sub)
            ' A background thread does not keep the process alive when the application ends.
            hilo.IsBackground = True
            hilo.Start()
        End Sub

        Private Sub Atiende(contexto As HttpListenerContext)
            Dim respuesta = contexto.Response
            Try
                ' The path is unescaped and loses its leading slash so that Path.Combine puts it
                ' under raiz; for example, "/img/a%20b.png" becomes "img/a b.png".
                Dim ruta = Uri.UnescapeDataString(contexto.Request.Url.AbsolutePath).TrimStart("/"c)
                Dim cuerpo As Byte()
                If ruta.Equals("SQLConnection.asmx", StringComparison.OrdinalIgnoreCase) Then
                    Using lector As New StreamReader(contexto.Request.InputStream)
                        ' The body is form-encoded, as WebClient.UploadValues sends it from
                        ' SQLWebTools.Envia.
                        cuerpo = Text.Encoding.UTF8.GetBytes(EjecutaSQL(HttpUtility.ParseQueryString(lector.ReadToEnd())))
                    End Using
                ElseIf File.Exists(Path.Combine(raiz, ruta)) Then
                    cuerpo = File.ReadAllBytes(Path.Combine(raiz, ruta))
                    respuesta.ContentType = MimeMapping.GetMimeMapping(ruta)
                Else
                    respuesta.StatusCode = 404
                    cuerpo = {}
                End If
                respuesta.OutputStream.Write(cuerpo, 0, cuerpo.Length)
            Catch ex As Exception
                ' A failure is only logged; the Finally block still closes the response.
                Console.WriteLine("WebServer: " & ex.Message)
            Finally
                respuesta.Close()
            End Try
        End Sub

        Private Function EjecutaSQL(datos As NameValueCollection) As String
            Dim cs = datos("cs")
            If Not conexiones.ContainsKey(cs) Then
                conexiones(cs) = New SQLServerTools()
                conexiones(cs).SetConnection(cs)
            End If
            Dim sql = conexiones(cs)
            Dim texto = datos("sql")
            ' "campos" comes only with the builder's own query. The builder is rebuilt here from
            ' the XML, and its query replaces the posted SQL text.
            If datos("campos") IsNot Nothing Then
                sql.Reset()
                Dim campos = XElement.Parse(datos("campos"))
                ' A "where" attribute makes an update with that condition; without one, an insert
                ' is made.
                If campos.@where IsNot Nothing Then sql.CreateUpdate(campos.@tabla, campos.@where) Else sql.CreateInsert(campos.@tabla)
                For Each campo In campos.Elements()
                    ' Each value is converted back to the type named in tipo; for example, tipo
                    ' "System.Decimal" and text "12.5" give 12.5 under the invariant culture. An
                    ' empty tipo gives DBNull.
                    sql.AddField(campo.@nombre, If(campo.@tipo = "", DBNull.Value, Convert.ChangeType(campo.Value, Type.GetType(campo.@tipo), CultureInfo.InvariantCulture)))
                Next
                texto = sql.CreateQuery()
            End If
            Select Case datos("op")
                Case "tabla"
                    Dim escritor As New StringWriter()
                    Try
                        ' The schema is written with the rows so that DataTable.ReadXml in
                        ' SQLWebTools gets the column types back. An error is returned as plain
                        ' text, which SQLWebTools rejects because it does not start with "<".
                        sql.SQLTable(texto, cs).WriteXml(escritor, XmlWriteMode.WriteSchema)
                    Catch ex As Exception
                        Return ex.Message
                    End Try
                    Return escritor.ToString()
                Case "exec_id"
                    Return sql.SQLExec_id(texto)
                ' Any other op, including "exec", runs as a plain execution.
                Case Else
                    Return sql.SQLExec(texto)
            End Select
        End Function

        ''' <summary>The builder's table, condition and typed fields as XML, for the trip to the server.</summary>
        Friend Shared Function CamposXml(builder As SQLServerTools) As String
            Dim campos As New XElement("campos", New XAttribute("tabla", builder.Tabla))
            ' "where" is left out when Condicion is Nothing, which makes EjecutaSQL build an
            ' insert.
            If builder.Condicion IsNot Nothing Then campos.SetAttributeValue("where", builder.Condicion)
            For Each campo In builder.Campos
                Dim valor = campo.Value
                ' Dates use the round-trip "o" format, which does not depend on culture and
                ' survives ChangeType on the server.
                If TypeOf valor Is Date Then valor = CDate(valor).ToString("o")
                ' tipo is the full name of the value's runtime type, such as System.Int32; Nothing
                ' and DBNull get an empty tipo and empty text.
                campos.Add(New XElement("campo", New XAttribute("nombre", campo.Key),
                    New XAttribute("tipo", If(valor Is Nothing OrElse IsDBNull(valor), "", campo.Value.GetType().FullName)),
                    If(valor Is Nothing OrElse IsDBNull(valor), "", Convert.ToString(valor, CultureInfo.InvariantCulture))))
            Next
            Return campos.ToString()
        End Function
    End Class

End Namespace
