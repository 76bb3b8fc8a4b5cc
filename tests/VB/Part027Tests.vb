Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms
Imports Mono.Data.Sqlite
Imports TiempoAire

''' <summary>
''' 027 as the POS calls it: Servicios.LlamaAlServicio on the POS's own STA thread (es-MX), while the
''' test works its windows as a user would, against the recharge, bill-payment and update stand-ins.
''' Each test is a new station: its registration file lies under its own %APPDATA% (XDG_CONFIG_HOME).
''' </summary>
Public Class Part027Tests
    Implements IDisposable

    Private Shared ReadOnly Mexico As New CultureInfo("es-MX")
    Private Shared ReadOnly MesPrimero As New CultureInfo("en-US")
    Private ReadOnly atendidas As New HashSet(Of Form)
    Private ReadOnly cultura As CultureInfo = Thread.CurrentThread.CurrentCulture

    ''' <summary>The test is the user at the POS: what it hands the windows runs in their culture.</summary>
    Sub New()
        NuevaEstacion()
        Thread.CurrentThread.CurrentCulture = Mexico
    End Sub

    ''' <summary>Closes what a failed test left open.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Thread.CurrentThread.CurrentCulture = cultura
        For Each f In Dialogo.Abiertas()
            f.BeginInvoke(Sub() f.Close())
        Next
    End Sub

    <Fact>
    Public Sub AltaPdvWritesTheRegistrationFileAndAnotherStationRecoversIt()
        Dim datos = Registra()
        Assert.Matches("^MBPS[0-9]{7}[0-9A-F]{1,5}$", datos(0))
        Assert.Equal({"Abarrotes Lupita", "lupita@prueba.com.mx"}, {datos(2), datos(3)})
        Assert.Equal(CLng(datos(1)), Servicio("tiempoaire", "SELECT pin FROM pdv WHERE idpos = @p0", datos(0)))

        ' A second ALTAPDV asks before it overwrites; No keeps the registration.
        Dim otra As New Llamada("ALTAPDV")
        Assert.Contains("ya tiene registrado", Pregunta(False))
        Assert.Equal("Operación cancelada por el usuario", otra.Respuesta())
        Assert.Equal(datos, Registro())

        ' Another station of the same point of sale: a wrong PIN is refused, then its data come back.
        NuevaEstacion()
        Dim estacion As New Llamada("NUEVAESTACION")
        Dim f = Ventana("frmRecuperaIDPOS")
        Escribe(f, "txtIDPOS", datos(0), "txtPIN", CStr((CInt(datos(1)) Mod 999999) + 1), "txtCorreo", datos(3))
        Pulsa(f, "btnAceptar")
        Assert.Contains("no corresponden", Mensaje())
        Assert.Null(Registro())
        Escribe(f, "txtPIN", datos(1))
        Pulsa(f, "btnAceptar")
        Assert.Equal("Ok", estacion.Respuesta())
        Assert.Equal(datos, Registro())
    End Sub

    <Fact>
    Public Sub TopUpsSpendTheConfirmedDepositsAndAreListed()
        Dim datos = Registra()
        Assert.Equal("$0.00", New Llamada("CONSULTASALDO").Respuesta())

        Dim deposito As New Llamada("REPORTAPAGO")
        Dim f = Ventana("frmDepositos")
        Assert.Equal(datos(0), Lee(f, "txtIdPOS"))
        Escribe(f, "cbBancos", "BANCO UNO", "cbCuentas", "0123450000", "txtReferencia", "DEP-1", "txtMonto", "150")
        Pulsa(f, "cmdAceptar")
        Assert.Contains("Reporte exitoso", Mensaje())
        Assert.Equal("", deposito.Respuesta())
        ' The balance counts the deposit once the service has seen the money.
        Assert.Equal("$0.00", New Llamada("CONSULTASALDO").Respuesta())
        Servicio("tiempoaire", "UPDATE depositos SET confirmado = 1 WHERE idpos = @p0 AND cuenta = '0123450000'", datos(0))
        Assert.Equal("$150.00", New Llamada("CONSULTASALDO").Respuesta())

        Dim recarga As New Llamada("RECARGA")
        f = Ventana("frmRecargaTAE")
        Escribe(f, "cbCarrier", "CELULAR NORTE", "cbMontos", "100", "txtNumero", "551234567", "txtRepNumero", "551234567")
        Pulsa(f, "cmdAceptar")
        Assert.Equal("El número debe ser de 10 digitos", Mensaje())
        Escribe(f, "txtNumero", "5512345678", "txtRepNumero", "5512345670")
        Pulsa(f, "cmdAceptar")
        Assert.Equal("La confirmación del número es diferente al número ingresado", Mensaje())
        Escribe(f, "txtRepNumero", "5512345678")
        Pulsa(f, "cmdAceptar")
        Dim r = CType(New Xml.Serialization.XmlSerializer(GetType(respuesta)).Deserialize(New IO.StringReader(recarga.Respuesta())), respuesta)
        Assert.Equal({"0", "5512345678", "100", "CN100"}, {CStr(r.errorcode), r.numero, CStr(r.monto), r.sku})
        Dim hora = Servicio("tiempoaire", "SELECT hora FROM operaciones WHERE folio = @p0 AND idpos = @p1 AND numero = '5512345678' AND venta = 7", CLng(r.authcode), datos(0))
        Assert.InRange(Math.Abs((Now.TimeOfDay - TimeSpan.Parse(CStr(hora))).TotalMinutes), 0, 5)   ' on the 24-hour clock
        Assert.Equal("$50.00", New Llamada("CONSULTASALDO").Respuesta())

        Assert.Equal({"5512345678"}, Lista("CONSULTARECARGAS", "frmConsultaMovimientos", "$50.00", "numero"))
        Assert.Equal({"DEP-1"}, Lista("CONSULTAPAGOS", "frmConsultaDepositos", "$50.00", "referencia"))
    End Sub

    <Fact>
    Public Sub BillPaymentsSpendTheirOwnDepositsAndAreListed()
        ' Unregistered, the payment window offers registration; refusing both cancels.
        Dim sinAlta As New Llamada("PAGOSERVICIOS")
        Assert.Contains("aún no esta registrado", Pregunta(False))
        Assert.Contains("alta del punto de venta", Pregunta(False))
        Assert.Equal("Operación cancelada por el usuario", sinAlta.Respuesta())

        ' Registering from the payment window keeps the station's registration file.
        Dim conAlta As New Llamada("PAGOSERVICIOS")
        Pregunta(False)
        Pregunta(True)
        Alta()
        Pulsa(Ventana("frmPagodeServicios"), "cmdCancelar")
        Assert.Equal("Operación cancelada por el usuario", Mensaje())
        conAlta.Respuesta()
        Dim datos = Registro()
        Assert.NotNull(datos)

        Dim deposito As New Llamada("REPORTAPAGOSRV")
        Dim f = Ventana("frmDepositosServicios")
        Escribe(f, "cbBancos", "BANCO TRES", "txtReferencia", "SRV-1", "txtMonto", "300")
        Pulsa(f, "cmdAceptar")
        Assert.Contains("Reporte exitoso", Mensaje())
        deposito.Respuesta()
        Servicio("pagosservicios", "UPDATE depositos SET confirmado = 1 WHERE idpos = @p0", datos(0))
        Assert.Equal("$300.00", New Llamada("CONSULTASALDOSRV").Respuesta())
        ' The top-up balance is another one.
        Assert.Equal("$0.00", New Llamada("CONSULTASALDO").Respuesta())

        Dim pago As New Llamada("PAGOSERVICIOS")
        f = Ventana("frmPagodeServicios")
        Escribe(f, "cbProveed", "AGUA")
        Assert.Equal("SRV-AGUA", Lee(f, "txtSKU"))
        Escribe(f, "txtReferencia", "AG-778", "txtConfirmacion", "AG-770", "txtMonto", "120.50")
        Pulsa(f, "cmdAceptar")
        Assert.Equal("La confirmación es diferente a la referencia ingresada", Mensaje())
        Escribe(f, "txtConfirmacion", "AG-778")
        Pulsa(f, "cmdAceptar")
        Dim r = CType(New Xml.Serialization.XmlSerializer(GetType(respuesta)).Deserialize(New IO.StringReader(pago.Respuesta())), respuesta)
        Assert.Equal({"0", "AG-778", "SRV-AGUA"}, {CStr(r.errorcode), r.numero, r.sku})
        Assert.Equal("$179.50", New Llamada("CONSULTASALDOSRV").Respuesta())

        Assert.Equal({"AG-778"}, Lista("CONSULTAMOVSSRV", "frmConsultaMovimientosServicios", "$179.50", "numero"))
        Assert.Equal({"SRV-1"}, Lista("CONSULTAPAGOSSRV", "frmConsultaDepositosServicios", "$179.50", "referencia"))
    End Sub

    <Fact>
    Public Sub AccountsAboutVersionCheckAndTheRefusals()
        Dim cuentas As New Llamada("CUENTASPAGO")
        Assert.Contains("Banco: BANCO DOS" & vbCrLf & "Cuenta: 9876543210", Mensaje())
        Assert.Equal("Ok.", cuentas.Respuesta())

        Dim acerca As New Llamada("ACERCADE")
        Assert.Contains("Versión " & GetType(Servicios).Assembly.GetName().Version.ToString(), Mensaje("frmAcerca"))
        Assert.Equal("", acerca.Respuesta())

        Assert.Equal("No puede hacer uso de esta funcionalidad, su punto de venta debe estar registrado", New Llamada("CONSULTARECARGAS").Respuesta())

        ' A newer published version is offered before the operation; Cancel goes on without it.
        Dim id = Servicio("actualiza", "INSERT INTO versiones (version, cambios, liga) VALUES ('99.0', 'Pantalla nueva:Menos pasos;Correcciones', 'http://127.0.0.1:58000/TiempoAire.zip'); SELECT last_insert_rowid()")
        Try
            Dim llamada As New Llamada("OTRA")
            Dim caja = Ventana("MessageBoxForm")
            Dim texto = Dialogo.Aviso(caja)
            Assert.Contains("(V99.0)", texto)
            Assert.Contains("Pantalla nueva" & vbCrLf & "Menos pasos" & vbCrLf & "Correcciones", texto)
            caja.BeginInvoke(Sub()
                                 caja.Owner = Nothing   ' Mono would undo the link when the box is finalized, and fail there
                                 caja.DialogResult = DialogResult.Cancel
                             End Sub)
            Assert.Equal("Operación inválida", llamada.Respuesta())
        Finally
            Servicio("actualiza", "DELETE FROM versiones WHERE id = @p0", id)
        End Try
    End Sub

    <Fact>
    Public Sub ThePosDatabaseGetsTheAbonosTaeTable()
        Dim cs = NuevaBase()
        Assert.True(Funciones.ConexionExitosa(cs))
        For i = 1 To 2
            Assert.Equal("Operación inválida", New Llamada("OTRA", cs).Respuesta())
        Next
        Assert.Equal(0, Tabla(cs, "SELECT IDPOS, nombre, correo, banco, cuenta, importe, confirmado FROM abonostae").Rows.Count)
    End Sub

    <Fact>
    Public Sub RandomNumbersReachBothLimitsAndMissingTagsGiveNothing()
        Dim vistos = Enumerable.Range(1, 2000).Select(Function(i) Funciones.numeroAleatorio(1, 10)).Distinct().OrderBy(Function(n) n)
        Assert.Equal(Enumerable.Range(1, 10).Select(Function(n) CLng(n)), vistos)
        Assert.Equal("cinco", Funciones.MuestraDatoXML("<uno> dos <tres> cinco </tres> </uno>", "tres"))
        Assert.Equal("", Funciones.MuestraDatoXML("<uno> dos <tres> cinco </tres> </uno>", "cuatro"))
    End Sub

    ''' <summary>ALTAPDV through its window; answers the registration file's first lines.</summary>
    Private Function Registra() As String()
        Dim llamada As New Llamada("ALTAPDV")
        Alta()
        Assert.Equal("", llamada.Respuesta())
        Return Registro()
    End Function

    ''' <summary>Fills the registration window (a non-numeric amount, then an invalid e-mail first) until it registers.</summary>
    Private Sub Alta()
        Dim f = Ventana("frmAltaPDV")
        Escribe(f, "txtNombre", "Abarrotes Lupita", "txtDireccion", "Hidalgo 12", "txtCiudad", "Puebla", "cmbEstado", "Puebla",
                "txtTelefono", "2221234567", "txtCorreo", "lupita@prueba", "txtMontoN", "cien")
        Pulsa(f, "cmdAceptar")
        Assert.Contains("no pudo registrarse", Mensaje())
        Escribe(f, "txtMontoN", "")
        Pulsa(f, "cmdAceptar")
        Assert.Equal("El formato de correo no es valido", Mensaje())
        Escribe(f, "txtCorreo", "lupita@prueba.com.mx")
        Pulsa(f, "cmdAceptar")
        Assert.StartsWith("Alta realizada correctamente", Mensaje())
    End Sub

    ''' <summary>
    ''' A consultation window, in a month-first culture (its dates are the pickers' own in any culture):
    ''' its balance, then the listed column of today's rows; Cancelar closes it.
    ''' </summary>
    Private Function Lista(operacion As String, ventana_ As String, saldo As String, columna As String) As String()
        Thread.CurrentThread.CurrentCulture = MesPrimero
        Dim consulta As New Llamada(operacion, "", MesPrimero)
        Dim f = Ventana(ventana_)
        Assert.Equal(saldo, Lee(f, "txtSaldo"))
        Pulsa(f, "cmdAceptar")
        Dim valores As String() = Nothing
        For i = 1 To 300
            valores = CType(f.Invoke(Function() CType(Dialogo.Campo(f, "dgvRecargas"), DataGridView).Rows.Cast(Of DataGridViewRow)().
                                         Where(Function(x) Not x.IsNewRow).Select(Function(x) CStr(x.Cells(columna).Value)).ToArray()), String())
            If valores.Length > 0 Then Exit For
            Thread.Sleep(100)
        Next
        Pulsa(f, "cmdCancelar")
        Assert.Equal("Operación cancelada por el usuario", consulta.Respuesta())
        Thread.CurrentThread.CurrentCulture = Mexico
        Return valores
    End Function

    ''' <summary>One call of the POS on its own thread.</summary>
    Private Class Llamada
        Private ReadOnly hilo As Thread
        Private resultado As String

        Sub New(operacion As String, Optional cadena As String = "", Optional cultura As CultureInfo = Nothing)
            hilo = New Thread(Sub()
                                  Thread.CurrentThread.CurrentCulture = If(cultura, Mexico)
                                  resultado = New Servicios().LlamaAlServicio(operacion, "", 7, "CAJERO", cadena)
                              End Sub)
            hilo.SetApartmentState(ApartmentState.STA)
            hilo.IsBackground = True
            hilo.Start()
        End Sub

        Function Respuesta() As String
            Assert.True(hilo.Join(60000), "la llamada no termino")
            Return resultado
        End Function
    End Class

    Private Shared Sub NuevaEstacion()
        Dim carpeta = IO.Path.Combine(IO.Path.GetTempPath(), "estacion_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(carpeta)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", carpeta)
    End Sub

    ''' <summary>The station's registration file, its first four lines read as the library reads them; Nothing without one.</summary>
    Private Shared Function Registro() As String()
        Dim archivo = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MyBusinessPOS\tmabep.dll"
        If Not IO.File.Exists(archivo) Then Return Nothing
        Return IO.File.ReadAllLines(archivo).Take(4).Select(Function(l) Funciones.Desencripta(l, 777)).ToArray()
    End Function

    ''' <summary>Runs SQL on a service stand-in's data ($STUBS_DATA/cloud/NAME.db) and answers the first value.</summary>
    Private Shared Function Servicio(nombre As String, sql As String, ParamArray valores() As Object) As Object
        Dim datos = If(Environment.GetEnvironmentVariable("STUBS_DATA"), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", ".data"))
        Using cn As New SqliteConnection("Data Source=" & IO.Path.Combine(datos, "cloud", nombre & ".db") & ";Version=3;"),
              cmd As New SqliteCommand(sql, cn)
            For i = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, valores(i))
            Next
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>The newest window of that type not yet answered, once its Load has run (Mono's Form keeps that in shown_raised).</summary>
    Private Function Ventana(tipo As String) As Form
        Dim mostrada = GetType(Form).GetField("shown_raised", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For i = 1 To 600
            Dim f = Dialogo.Abiertas().LastOrDefault(Function(x) x.GetType().Name = tipo AndAlso Not atendidas.Contains(x) AndAlso CBool(mostrada.GetValue(x)))
            If f IsNot Nothing Then Return f
            Thread.Sleep(50)
        Next
        Throw New TimeoutException("No se abrió " & tipo & "; abiertas: " & String.Join(", ", Dialogo.Abiertas().Select(Function(x) x.GetType().Name)))
    End Function

    Private Shared Function Lee(f As Form, nombre As String) As String
        Return CStr(f.Invoke(Function() Dialogo.Campo(f, nombre).Text))
    End Function

    ''' <summary>Types into the named boxes (name, text, name, text...); a drop-down list picks the item of that text.</summary>
    Private Shared Sub Escribe(f As Form, ParamArray pares() As String)
        f.Invoke(Sub()
                     For i = 0 To pares.Length - 1 Step 2
                         Dim lista = TryCast(Dialogo.Campo(f, pares(i)), ComboBox)
                         If lista IsNot Nothing AndAlso lista.DropDownStyle = ComboBoxStyle.DropDownList Then
                             lista.SelectedIndex = lista.FindStringExact(pares(i + 1))
                         Else
                             Dialogo.Campo(f, pares(i)).Text = pares(i + 1)
                         End If
                     Next
                 End Sub)
    End Sub

    ''' <summary>
    ''' Clicks once the button is enabled again (a handler that showed a message enables it after the
    ''' message closes), without waiting: the handler may open a window of its own.
    ''' </summary>
    Private Shared Sub Pulsa(f As Form, boton As String)
        For i = 1 To 600
            If CBool(f.Invoke(Function() Dialogo.Campo(f, boton).Enabled)) Then Exit For
            Thread.Sleep(50)
        Next
        f.BeginInvoke(Sub() CType(Dialogo.Campo(f, boton), Button).PerformClick())
    End Sub

    ''' <summary>The text of the message on top (frmMensaje or a form built on it), answered with Aceptar.</summary>
    Private Function Mensaje(Optional tipo As String = "frmMensaje") As String
        Dim f = Ventana(tipo)
        atendidas.Add(f)
        Dim texto = Lee(f, "lblMensaje")
        Pulsa(f, "cmdAceptar")
        Return texto
    End Function

    ''' <summary>The text of the question on top, answered Sí or No.</summary>
    Private Function Pregunta(si As Boolean) As String
        Dim f = Ventana("frmPregunta")
        atendidas.Add(f)
        Dim texto = Lee(f, "lblMensaje")
        Pulsa(f, If(si, "cmdAceptar", "cmdNo"))
        Return texto
    End Function
End Class
