' Imports a range of days of records from a keyed table store into a SQL database, driven from a
' Windows form. The accept button starts a worker thread. The thread walks one day at a time from
' the first picker's date to the second and passes each day as text to importaAzure. importaAzure
' queries synoTo rows whose PartitionKey equals that text and hands each row's RowKey to
' descargaVentas for insertOrUpdate. importaVenta maps a single synoTo row onto SQL tables,
' creating any missing branch, sale header, product or sale line through the shared sql builder.
Imports SQLCloud
Imports System.Threading
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

Public Class MainClass
    ''' <summary>
    ''' Used twice: by Main to configure sql, and as the explicit connection for every SQLTable
    ''' lookup in importaVenta. Both uses read it at call time, so it must be set before Main runs.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' One builder is shared by every insert in the class. Each insert therefore runs Reset,
    ''' CreateInsert, the AddField calls, CreateQuery and then an exec call, in that order, so no
    ''' fields are left over from a previous statement.
    ''' </summary>
    Public sql As New SQLCloud.SQLServerTools
    ''' <summary>
    ''' Holds the worker started by the accept button, so the cancel button can stop it. It stays
    ''' Nothing until the first click.
    ''' </summary>
    Public tr As Thread
    Public Sub Main()
        ' The connection is set before the form exists, so sql is ready before any button can
        ' start an import.
        sql.SetConnection(ConnectionString)
        Try
            InitializeComponent()
            Show()
        Catch ex As Exception
            ' A failure while building or showing the form is only written to the console, and
            ' Main then returns normally.
            Console.WriteLine("Error al importar: " + ex.ToString())
        End Try
    End Sub
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Disabling the button keeps a second worker from starting while one is running.
        ' iniciaImportacion enables it again only when its loop reaches the end date.
        btnAceptar.Enabled = False
        ' The import runs off the form's thread, so the form keeps responding while days are
        ' processed.
        tr = New Thread(AddressOf iniciaImportacion)
        tr.Start()
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' If no import was ever started, tr is Nothing and the form just closes.
        If tr IsNot Nothing Then tr.Abort()
        Close()

    End Sub

    Sub iniciaImportacion()
        ' The form's controls are read and set on the form's own thread.
        Dim fecha As Date = Invoke(Function() DateTimePicker1.Value)
        Invoke(Sub() txtMensajes.Text = "Inicia proceso de importación...")
        ' The loop is left only through the Exit While below. Each pass imports one day and then
        ' moves fecha forward by exactly one day.
        While True
            ' The day is formatted as a four-digit year, two-digit month and two-digit day joined
            ' by hyphens. importaAzure matches PartitionKey against exactly this text.
            importaAzure(fecha.ToString("yyyy-MM-dd"))
            fecha = fecha.AddDays(1)
            ' The check comes after the first import, so the start day is imported even when it is
            ' later than the end date. Only the dates are compared, so the end day is imported
            ' whatever the time of day of either picker.
            If fecha.Date > CDate(Invoke(Function() DateTimePicker2.Value)).Date Then
                Invoke(Sub() txtMensajes.Text = "Proceso terminado...")
                Invoke(Sub() btnAceptar.Enabled = True)
                Exit While
            End If
        End While
    End Sub

    Sub importaAzure(fechaImportacion As String)
        ' The same tvg instance serves every query for the day, and its ContinuationTocken decides
        ' whether another query is made.
        Dim tvg As New synoTo
        Dim registros As Integer = 0
        Dim vg As List(Of synoTo)
        Do
            ' The filter compares PartitionKey for equality with the day text quoted in single
            ' quotes. Only rows stored with that exact text are returned.
            vg = tvg.obtenerSynoTo("PartitionKey eq '" + fechaImportacion + "'")
            For Each v As synoTo In vg
                Try
                    ' Each returned row produces one descargaVentas, built from the literal
                    ' "ventasDescarga" and the row's RowKey, which then writes itself through
                    ' insertOrUpdate.
                    Dim d As New descargaVentas("ventasDescarga", v.RowKey)
                    d.insertOrUpdate()
                    Console.WriteLine("Registro insertado: " & d.guid)
                Catch ex As Exception
                    Console.WriteLine("Error al importar: " + ex.ToString())
                    ' One failed record drops the rest of that day, but iniciaImportacion still
                    ' moves on to the next day.
                    Return
                End Try
            Next v
            ' The query is repeated until tvg reports no continuation token. The loop relies on
            ' obtenerSynoTo clearing that property once no rows remain.
            If tvg.ContinuationTocken Is Nothing Then Exit Do
        Loop
    End Sub
    ''' <summary>
    ''' Returns "Ok." when the line exists or was inserted. Otherwise it returns a message that
    ''' starts with an error text and stops at the first failed insert. Rows written before that
    ''' failure stay in place.
    ''' </summary>
    Function importaVenta(sw As synoTo) As String
        Dim venta As Integer
        Dim Partida As DataTable
        Dim dtprods As DataTable
        Dim result As String
        Dim cfg As New SQLCloud.GlobalFunctions


        ' A sale header matches only when both guid and sucremota are equal. The same guid
        ' arriving from another business area counts as a new sale. Doubling single quotes keeps
        ' each value inside its SQL literal, so ab'c is sent as ab''c.
        Dim tv As Object = sql.SQLTable("SELECT venta, guid, sucursal FROM ventas WHERE guid = '" + Replace(sw.guid, "'", "''") + "' AND sucremota = '" + Replace(sw.areadenegocio, "'", "''") + "'", ConnectionString)
        If tv.Rows.Count = 0 Then

            ' The branch lookup and the branch insert use the trimmed business-area code. The
            ' ventas columns sucursal and sucremota receive the code untrimmed.
            Dim ts As Object = sql.SQLTable("SELECT sucursal FROM sucursal WHERE sucursal = '" & Replace(sw.areadenegocio.Trim, "'", "''") & "'", ConnectionString)
            If ts.Rows.Count = 0 Then
                sql.Reset()
                sql.CreateInsert("sucursal")
                sql.AddField("sucursal", sw.areadenegocio.Trim)
                sql.AddField("descrip", sw.sucursal)
                sql.AddField("usuario", "MyBusiness")
                sql.AddField("usufecha", Now)
                sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
                sql.AddField("direccion", "")
                sql.AddField("ip", "")
                sql.AddField("basedatos", "")
                sql.AddField("usuariodb", "")
                sql.AddField("passworddb", "")
                sql.AddField("driver", "")
                sql.AddField("puerto", "")
                sql.AddField("precios", "")
                sql.AddField("ventas", 0)
                sql.AddField("proveedor", "")
                sql.AddField("email", "")
                sql.AddField("cliente", "")
                sql.AddField("pais", "")
                sql.AddField("calle", "")
                sql.AddField("numeroexterior", "")
                sql.AddField("numerointerior", "")
                sql.AddField("colonia", "")
                sql.AddField("localidad", "")
                sql.AddField("municipio", "")
                sql.AddField("cp", "")
                sql.AddField("serie", "")
                sql.AddField("almacen", 1)
                sql.AddField("estado", 1)
                sql.AddField("usaremisor", 0)
                sql.AddField("dispositivo", sw.dispositivo.Trim)
                sql.AddField("latitud", cfg.Val2(sw.latitud))
                sql.AddField("longitud", cfg.Val2(sw.longitud))
                ' SQLExec_id is used here, but only the "Ok." prefix of its result is checked. The
                ' returned id is not kept for the branch.
                result = sql.SQLExec_id(sql.CreateQuery)
                Console.WriteLine("Salvando sucursal: " + result)
                If result.Substring(0, 3) <> "Ok." Then
                    Return "Error salvar sucursal: " & result
                End If
            End If
            ' The builder may still hold the branch insert, so it is reset before the header is
            ' built.
            sql.Reset()
            sql.CreateInsert("ventas")
            sql.AddField("ocupado", 1)
            sql.AddField("tipo_doc", sw.tipo_doc)
            sql.AddField("serieDocumento", sw.areadenegocio + "-" + sw.estacion.Trim)
            sql.AddField("no_referen", sw.folio)
            ' Removing hyphens turns a yyyy-MM-dd value into yyyyMMdd. The same is done for f_venc
            ' and usufecha.
            sql.AddField("f_emision", sw.fecha.Replace("-", ""))
            sql.AddField("f_venc", sw.vencimiento.Replace("-", ""))
            sql.AddField("cliente", sw.cliente)
            sql.AddField("vend", sw.vendedor)
            sql.AddField("importe", cfg.Val2(sw.importe))
            sql.AddField("descuento", 0)
            sql.AddField("impuesto", cfg.Val2(sw.impuesto))
            sql.AddField("precio", 1)
            sql.AddField("costo", 0)
            sql.AddField("almacen", 1)
            sql.AddField("estado", "CO")
            sql.AddField("observ", "")
            sql.AddField("tipo_cam", cfg.Val2(sw.tipoDeCambio))
            sql.AddField("moneda", sw.moneda)
            sql.AddField("desc1", 0)
            sql.AddField("desc2", 0)
            sql.AddField("desc3", 0)
            sql.AddField("desc4", 0)
            sql.AddField("desc5", 0)
            sql.AddField("datos", "")
            sql.AddField("enfac", 0)
            sql.AddField("ventaref", 0)
            sql.AddField("cierre", 0)
            sql.AddField("cierretienda", 0)
            sql.AddField("desglose", 1)
            sql.AddField("cobranza", 1)
            sql.AddField("usuario", sw.usuario)
            sql.AddField("usufecha", sw.usufecha.Replace("-", ""))
            sql.AddField("usuhora", sw.usuhora)
            sql.AddField("auto", 0)
            sql.AddField("relacion", 0)
            sql.AddField("pedcli", 0)
            sql.AddField("pemb", 0)
            sql.AddField("datemb", 0)
            sql.AddField("aplicardes", 1)
            sql.AddField("tipoVenta", "")
            sql.AddField("exportado", 0)
            sql.AddField("sucursal", sw.areadenegocio)
            sql.AddField("ventasuc", sw.venta)
            sql.AddField("pago1", sw.Pago1)
            sql.AddField("pago2", sw.Pago2)
            sql.AddField("pago3", sw.Pago3)
            sql.AddField("pago4", 0)
            sql.AddField("concepto1", sw.formaPago1)
            sql.AddField("concepto2", sw.formaPago2)
            sql.AddField("concepto3", sw.formaPago3)
            sql.AddField("concepto4", "")
            sql.AddField("comision", 0)
            sql.AddField("ventaorigen", sw.venta)
            sql.AddField("diario", 0)
            sql.AddField("caja", sw.estacion)
            sql.AddField("OrigenDev", 0)
            sql.AddField("corte", sw.corte)
            sql.AddField("impreso", 0)
            sql.AddField("estacion", sw.estacion)
            sql.AddField("interes", 0)
            sql.AddField("redondeo", 0)
            sql.AddField("ticket", 1)
            sql.AddField("importar", 0)
            sql.AddField("sucremota", sw.areadenegocio)
            sql.AddField("ventaremota", 0)
            sql.AddField("comodin", "")
            sql.AddField("iespecial", 0)
            sql.AddField("nodesglosedetalle", 0)
            sql.AddField("transporte", "")
            sql.AddField("repartidor", "")
            sql.AddField("horasalida", "")
            sql.AddField("horaregreso", "")
            sql.AddField("comisiontel", 0)
            sql.AddField("verificado", 0)
            sql.AddField("donativo", 0)
            sql.AddField("pagado", 0)
            sql.AddField("comodin1", 0)
            sql.AddField("comodin2", 0)
            sql.AddField("comodin3", 0)
            sql.AddField("comodin4", 0)
            sql.AddField("pregunta1", "")
            sql.AddField("pregunta2", "")
            sql.AddField("pregunta3", "")
            sql.AddField("pregunta4", "")
            sql.AddField("pregunta5", "")
            sql.AddField("paraconcentrador", 0)
            sql.AddField("archivoFE", "")
            sql.AddField("tocken", "")
            sql.AddField("noAprobacion", "")
            sql.AddField("importeLetra", "")
            sql.AddField("foliocaducidad", "")
            sql.AddField("pedimentos", "")
            sql.AddField("UUID", "")
            sql.AddField("comprobanteXML", "")
            sql.AddField("usuarionombre", sw.usuarionombre)
            sql.AddField("guid", sw.guid)
            sql.AddField("latitud", cfg.Val2(sw.latitud))
            sql.AddField("longitud", cfg.Val2(sw.longitud))

            result = sql.SQLExec_id(sql.CreateQuery)
            Console.WriteLine("Salva venta:" & result)
            ' A successful SQLExec_id result starts with "Ok." followed by the new row's id. That
            ' id becomes the venta number that the sale line is attached to.
            If result.Substring(0, 3) <> "Ok." Then
                Return "Error: " & result
            End If
            ' For a result of "Ok.57", Substring(3) gives "57", which Val2 turns into venta 57.
            venta = cfg.Val2(result.Substring(3))
            ' Lets the form's message queue run between the header insert and the product and line
            ' steps.
            Application.DoEvents()
        Else
            ' An existing header is reused, so every line of the same sale attaches to one venta
            ' number.
            venta = tv.Rows(0)("venta")
        End If
        ' The product is created before the line that refers to it. Only sku, description and base
        ' price come from the row, and the classification columns are filled with "SYS".
        dtprods = sql.SQLTable("SELECT articulo FROM prods WHERE articulo = '" & Replace(sw.sku, "'", "''") & "'", ConnectionString)
        If dtprods.Rows.Count = 0 Then
            sql.Reset()
            sql.CreateInsert("prods")
            sql.AddField("articulo", sw.sku)
            sql.AddField("descrip", sw.descripcion)
            sql.AddField("precio1", cfg.Val2(sw.preciobase))
            sql.AddField("linea", "SYS")
            sql.AddField("marca", "SYS")
            sql.AddField("impuesto", "SYS")
            sql.AddField("paraventa", 1)
            sql.AddField("invent", 1)
            sql.AddField("ubicacion", "SYS")
            sql.AddField("fabricante", "SYS")
            result = sql.SQLExec(sql.CreateQuery)
            ' Unlike the header check, this result must equal "Ok." exactly, and the SQL text is
            ' returned unchanged as the error.
            If result <> "Ok." Then
                Return result
            End If
        End If


        ' A line is recognised by its puid together with the sale guid. Importing the same row
        ' again inserts nothing and still returns "Ok.".
        Partida = sql.SQLTable("SELECT puid FROM partvta WHERE puid = '" & Replace(sw.idpartida, "'", "''") & "' AND guid = '" & Replace(sw.guid, "'", "''") & "'", ConnectionString)

        If Partida.Rows.Count = 0 Then
            sql.Reset()
            sql.CreateInsert("partvta")
            sql.AddField("venta", venta)
            sql.AddField("tipo_doc", sw.tipo_doc)
            sql.AddField("serieDocumento", "")
            sql.AddField("articulo", sw.sku)
            sql.AddField("cantidad", cfg.Val2(sw.cantidad))
            sql.AddField("precio", cfg.Val2(sw.precio))
            sql.AddField("costo", cfg.Val2(sw.costoPromedio))
            sql.AddField("descuento", cfg.Val2(sw.descuento))
            sql.AddField("impuesto", cfg.Val2(sw.impuesto1))
            sql.AddField("observ", sw.descripcion)
            sql.AddField("partida", 0)
            sql.AddField("usuario", sw.usuario)
            sql.AddField("usufecha", sw.usufecha.Replace("-", ""))
            sql.AddField("usuhora", sw.usuhora)
            sql.AddField("almacen", 1)
            sql.AddField("lista", 1)
            sql.AddField("clave", sw.sku2)
            sql.AddField("prCantidad", sw.cantidad2)
            sql.AddField("prDescrip", sw.descripcion2)
            sql.AddField("caja", sw.estacion)
            sql.AddField("devolucion", 0)
            sql.AddField("devconf", 0)
            sql.AddField("id_entrada", 0)
            sql.AddField("invent", 1)
            sql.AddField("importe", sw.precio)
            sql.AddField("kit", 0)
            sql.AddField("costo_u", cfg.Val2(sw.costoUltimo))
            sql.AddField("iespecial", 0)
            sql.AddField("puntadas", 0)
            sql.AddField("colores", 0)
            sql.AddField("verificado", 0)
            sql.AddField("donativo", 0)
            sql.AddField("a01", 0)
            sql.AddField("peso", 0)
            sql.AddField("lote", "")
            sql.AddField("iepslitro", 0)
            sql.AddField("guid", sw.guid)
            sql.AddField("puid", sw.idpartida)
            ' The row's PartitionKey and RowKey are stored on the line, linking it back to the
            ' record it came from.
            sql.AddField("azurePartitionKey", sw.PartitionKey)
            sql.AddField("azureRowKey", sw.RowKey)

            result = sql.SQLExec(sql.CreateQuery)

            If result <> "Ok." Then
                ' The failure message carries the builder's sql.SQL text after the arrow,
                ' alongside the exec result.
                Return "Error al salvar la partida, por favor intentelo de nuevo, no se realizo ninguna operación: " + result + "-->" + sql.SQL
            End If
            txtMensajes.Text = "Importando partida: " & sw.RowKey + "-->" + sw.descripcion + "-->" + sw.idpartida
            Console.WriteLine("Importando partida: " & sw.sku + "-->" + sw.descripcion + "-->" + sw.idpartida)
        End If
        ' Reached both after a new line is inserted and when the line already existed.
        Return "Ok."
    End Function
End Class
