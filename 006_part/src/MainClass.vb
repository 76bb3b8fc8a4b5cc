' Uploads pending point-of-sale sales from the SQL Server tables to cloud storage. Main first
' hands the job "SALVAVENTASTABLE" to SQLCloudTools.RunFromDatabase and records its reply in
' mensajesError. It then runs salvaVentaEnSQLite, which copies each pending sale into
' ventasacumuladas and its new lines into partidasacumuladas through SQLCloud, then flags the sale
' with statusazure. salvaVentaEnAzure is a separate route that builds one XML document per sale
' and hands it to the late-bound pos object. The public fields must be set before any call, and
' ReturnValue carries the outcome of Main back to the caller.
Imports SQLCloud
Imports System.IO

Public Class MainClass
    ''' <summary>
    ''' Used for SetConnection and also passed to every SQLTable call and to RunFromDatabase, so it
    ''' must hold a working connection before Main runs.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Late-bound; only salvaVentaEnAzure uses it, calling insertaPOSString, so it must be assigned
    ''' an object with that method before that call.
    ''' </summary>
    Public pos As Object
    ''' <summary>
    ''' Root folder for the daily log files, which go in its "interface" subfolder; it is also
    ''' passed to RunFromDatabase.
    ''' </summary>
    Public AppPath As String
    ''' <summary>
    ''' Set to "Ok." when salvaVentaEnSQLite returns, including its quiet early exits, or to the
    ''' exception text caught by the outer Try.
    ''' </summary>
    Public ReturnValue As String = ""
    ''' <summary>
    ''' Uid and Estacion are only forwarded unchanged to RunFromDatabase.
    ''' </summary>
    Public Uid As String = ""
    Public Estacion As String = ""


    ''' <summary>
    ''' The innermost Catch absorbs any failure of the table upload or of the mensajesError insert,
    ''' so that step never prevents the SQLite copy that follows.
    ''' </summary>
    Sub Main()
        Dim cloudtools As New SQLCloudTools
        Try
            Try
                Try

                    Dim sql As New SQLServerTools
                    sql.SetConnection(ConnectionString)
                    sql.Reset()
                    sql.CreateInsert("mensajesError")
                    ' The reply from RunFromDatabase is stored as the message text. Each run
                    ' therefore leaves a mensajesError row whenever the insert itself succeeds.
                    sql.AddField("mensaje", "Enviando a Azure Table: " & cloudtools.RunFromDatabase("SALVAVENTASTABLE", ConnectionString, "", Uid, Estacion, AppPath))
                    sql.Exec()
                Catch ex As Exception
                End Try
            Catch ex As Exception
                logErrorFile("Error al subir ventas al azure table: " & ex.ToString)
            End Try
            ' Runs whatever the outcome of the table upload; only an exception raised here reaches
            ' the outer Catch and changes ReturnValue.
            salvaVentaEnSQLite()
            ReturnValue = "Ok."
        Catch ex As Exception
            logErrorFile("Error en salvaVentaEnAzure: 1 " & ex.ToString())
            Console.WriteLine(ex.ToString)
            ReturnValue = ex.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Reads the first cfd_datos row for credentials and identity, opens SQLCloud, then handles up
    ''' to 50 pending sales. Each sale's header is upserted before its lines are inserted, and the
    ''' sale is flagged as sent last, so an interrupted sale stays pending and is retried on a later
    ''' run.
    ''' </summary>
    Sub salvaVentaEnSQLite()
        Dim sql As New SQLServerTools
        Dim gf As New GlobalFunctions
        Dim rfc As String

        sql.SetConnection(ConnectionString)
        Dim dtFromConfig As Object = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        ' With no configuration row there is nothing to send; the method returns quietly and Main
        ' still reports "Ok.".
        If dtFromConfig.Rows.Count = 0 Then Exit Sub
        Dim cloud As Object = New SQLCloud.SQLCloud
        cloud.StartSQLCloud(dtFromConfig.Rows(0)("usuarioAzure"), dtFromConfig.Rows(0)("passwordazure"))
        ' A non-empty errorMensaje after StartSQLCloud means the session did not open, so the
        ' method stops before it reads or writes any sale.
        If String.IsNullOrEmpty(cloud.errorMensaje) = False Then
            logErrorFile("Error en servicio: " & cloud.errorMensaje)
            Exit Sub
        End If
        ' Both ALTERs are guarded by an INFORMATION_SCHEMA check, so repeated runs add nothing.
        ' The line loop later reads tipodescuento and clavedescuento from partvta, and these
        ' ensure the columns exist.
        Console.WriteLine("Desc: " & sql.SQLExec("If NOT exists (select * from INFORMATION_SCHEMA.COLUMNS where TABLE_NAME='partvta' and COLUMN_NAME='tipodescuento') ALTER TABLE partvta ADD tipodescuento nvarchar(100)"))
        Console.WriteLine("Desc: " & sql.SQLExec("If NOT exists (select * from INFORMATION_SCHEMA.COLUMNS where TABLE_NAME='partvta' and COLUMN_NAME='clavedescuento') ALTER TABLE partvta ADD clavedescuento nvarchar(100)"))

        'Creamos indice en SQlite para ventasacumuladas
        cloud.SQLExec("CREATE INDEX ventasacumuladas_sucursal ON ventasacumuladas (sucursal)")

        ' The RFC is trimmed and upper-cased because it forms part of the key in both remote
        ' tables. For example, " abc123 " becomes "ABC123", so lookups match however the value was
        ' typed in the configuration.
        rfc = dtFromConfig.Rows(0)("rfcAzure")
        rfc = rfc.Trim.ToUpper

        ' Only the first econfig row is read, inside the loop. If econfig is empty, Rows(0) throws
        ' and the exception reaches Main's outer Catch.
        Dim dtSucursal As Object = sql.SQLTable("SELECT sucursal FROM econfig", ConnectionString)
        ' Picks sales not yet flagged, with a GUID, of type REM or DEV, not in state 'PE' and on
        ' or after the fixed cutoff, newest first. Flagged sales drop out of this filter, so later
        ' runs move on to older ones.
        Dim dtVentas As Object = sql.SQLTable("SELECT TOP 50 * FROM ventas WHERE statusazure IS NULL AND GUID IS NOT NULL AND (tipo_doc = 'REM' OR tipo_doc = 'DEV') AND estado <> 'PE' AND f_emision >= '20161201' ORDER BY f_emision DESC", ConnectionString)

        For Each dr As DataRow In dtVentas.Rows

            Dim guid As String = ""
            Dim fechaDoc As Date
            Dim fechaVencimiento As Date
            Dim isql As Object
            ' GUID together with RFC is the key in ventasacumuladas, and it is upper-cased so that
            ' repeat runs find the same row.
            guid = dr("guid").ToString.Trim.ToUpper
            ' Keeps the Windows Forms message queue serviced during a long batch.
            System.Windows.Forms.Application.DoEvents()
            ' The existence check decides between update and insert. A sale that was written
            ' earlier but not flagged is updated rather than duplicated.
            Dim rst As Object = cloud.SQLSelectAsDataTable("SELECT guid FROM ventasacumuladas WHERE rfc = '" & sqlText(rfc) & "' AND guid = '" & sqlText(guid.Trim.ToUpper) & "'")
            cloud.Reset()
            If rst.Rows.Count > 0 Then
                cloud.CreateUpdate("ventasacumuladas", "rfc = '" & sqlText(rfc) & "' AND guid = '" & sqlText(guid) & "'")
            Else
                cloud.CreateInsert("ventasacumuladas")
            End If
            cloud.AddField("azureguid", "")
            cloud.AddField("rfc", rfc)
            cloud.AddField("guid", guid)
            cloud.AddField("dispositivo", dtFromConfig.Rows(0)("iddispositivo"))
            cloud.AddField("nombreDispositivo", "")
            cloud.AddField("venta", dr("venta"))
            cloud.AddField("cliente", dr("cliente"))
            cloud.AddField("email", "")
            cloud.AddField("vendedor", dr("vend"))
            fechaDoc = dr("f_emision")
            cloud.AddField("fechaEmision", fechaDoc.ToString("yyyy-MM-dd"))
            cloud.AddField("horaEmision", dr("usuhora"))
            ' A null due date falls back to the time of the run, so vencimiento becomes the run
            ' date.
            If IsDBNull(dr("f_venc")) Then
                fechaVencimiento = Now
            Else
                fechaVencimiento = dr("f_venc")
            End If
            cloud.AddField("vencimiento", fechaVencimiento.ToString("yyyy-MM-dd"))
            cloud.AddField("tipodecambio", dr("tipo_cam"))
            cloud.AddField("serieDocumento", dr("serieDocumento"))
            cloud.AddField("folio", dr("no_referen"))
            cloud.AddField("estacion", dr("estacion"))
            cloud.AddField("usuario", dr("usuario"))
            cloud.AddField("usufecha", dr("usufecha"))
            cloud.AddField("usuhora", dr("usuhora"))
            ' Returns are stored with negated amounts so that sums over ventasacumuladas net out.
            ' For example, importe 100 and impuesto 16 give total -116, importe -100 and impuesto
            ' -16.
            If dr("tipo_doc") = "DEV" Or dr("tipo_doc") = "DV" Then
                cloud.AddField("total", (dr("importe") + dr("impuesto")) * -1)
                cloud.AddField("importe", dr("importe") * -1)
                cloud.AddField("impuesto", dr("impuesto") * -1)
            Else
                cloud.AddField("total", dr("importe") + dr("impuesto"))
                cloud.AddField("importe", dr("importe"))
                cloud.AddField("impuesto", dr("impuesto"))
            End If
            ' formadepago always takes concepto1, even when pago1 is zero. The "" & prefix turns a
            ' DBNull into an empty string.
            cloud.AddField("formadepago", "" & dr("concepto1"))
            ' Each of the three payment slots is filled only when gf.Val2 of its amount is above
            ' zero. Otherwise it gets an empty form and 0.
            If gf.Val2(dr("pago1")) > 0 Then
                cloud.AddField("formaPago1", "" & dr("concepto1"))
                cloud.AddField("pago1", dr("pago1"))
            Else
                cloud.AddField("formaPago1", "")
                cloud.AddField("pago1", 0)
            End If
            If gf.Val2(dr("pago2")) > 0 Then
                cloud.AddField("formaPago2", "" & dr("concepto2"))
                cloud.AddField("pago2", dr("pago2"))
            Else
                cloud.AddField("formaPago2", "")
                cloud.AddField("pago2", 0)
            End If
            If gf.Val2(dr("pago3")) > 0 Then
                cloud.AddField("formaPago3", "" & dr("concepto3"))
                cloud.AddField("pago3", dr("pago3"))
            Else
                cloud.AddField("formaPago3", "")
                cloud.AddField("pago3", 0)
            End If

            ' The branch comes from the econfig table and is the same for every sale in the batch,
            ' not taken from the sale row.
            If Not IsDBNull(dtSucursal.Rows(0)("sucursal")) Then
                cloud.AddField("sucursal", dtSucursal.Rows(0)("sucursal"))
            Else
                cloud.AddField("sucursal", "")
            End If

            cloud.AddField("latitud", "" & dtFromConfig.Rows(0)("latitud"))
            cloud.AddField("longitud", "" & dtFromConfig.Rows(0)("longitud"))
            cloud.AddField("estado", dr("estado"))
            cloud.AddField("tipo_doc", dr("tipo_doc"))
            cloud.AddField("areadenegocio", "" & dtFromConfig.Rows(0)("areadenegocio"))
            cloud.AddField("corte", dr("corte"))
            cloud.AddField("moneda", dr("moneda"))
            ' Looks up the user's display name. An unknown user gives an empty usuarionombre.
            isql = sql.SQLTable("SELECT nombre FROM usuarios WHERE usuario = '" & sqlText(dr("usuario")) & "'", ConnectionString)
            If isql.Rows.Count > 0 Then
                cloud.AddField("usuarionombre", isql.Rows(0)("nombre"))
            Else
                cloud.AddField("usuarionombre", "")
            End If

            ' When the header fails, the error is logged and the sale's lines and flag are
            ' skipped, so statusazure stays null and the sale is retried.
            Dim res As Object = cloud.Exec()
            If res <> "Ok." Then
                logErrorFile("Error al salvar registro tabla ventasacumuladas: " & res)
                Continue For
            End If

            ' The left join keeps lines whose article is missing from prods; they are sent with
            ' empty product fields.
            Dim dt As Object = sql.SQLTable("SELECT partvta.*, prods.costo as costopromedio, prods.costo_u as costoUltimo, prods.impuesto as cimpuesto, prods.unidad as unidad, prods.descrip FROM partvta LEFT JOIN prods ON partvta.articulo = prods.articulo WHERE partvta.venta = " & dr("venta"), ConnectionString)
            For Each dp As DataRow In dt.Rows
                System.Windows.Forms.Application.DoEvents()

                ' A second lookup in prods by article, used only for iepslitro. The impuestos
                ' lookup below uses the joined cimpuesto code.
                Dim td As DataTable = sql.SQLTable("SELECT impuesto, iepslitro FROM prods WHERE articulo = '" & sqlText(dp("articulo")) & "'", ConnectionString)
                ' An article missing from prods, or a tax code missing from impuestos, gives an
                ' empty tax name and iepslitro 0.
                Dim impuestos As DataTable = sql.SQLTable("SELECT * FROM impuestos WHERE impuesto = '" & sqlText(dp("cimpuesto")) & "'", ConnectionString)
                Dim impuesto As Decimal

                cloud.Reset()
                'Creamos el guardado  de partidasacumuladas
                Dim dtpartidas As DataTable = cloud.SQLSelectAsDataTable("SELECT idpartida FROM partidasacumuladas WHERE rfc = '" & sqlText(rfc) & "' AND guid = '" & sqlText(guid) & "' AND idpartida = '" & sqlText(dp("PUID").ToString.Trim.ToUpper) & "'")
                ' Only missing lines are inserted; existing ones are skipped and never updated.
                ' After a partial failure, a rerun therefore adds only the lines still absent.
                If dtpartidas.Rows.Count = 0 Then
                    cloud.CreateInsert("partidasacumuladas")
                    cloud.AddField("rfc", rfc)
                    cloud.AddField("guid", guid)
                    cloud.AddField("id", dp("id_salida"))
                    cloud.AddField("idpartida", dp("puid").ToString.Trim.ToUpper)
                Else
                    Continue For
                End If
                cloud.AddField("sku", dp("articulo"))
                ' Prefers the line's own observ text. Otherwise it uses the product description,
                ' which is null when the LEFT JOIN found no product.
                If String.IsNullOrEmpty("" & dp("observ")) Then
                    cloud.AddField("descripcion", dp("descrip"))
                Else
                    cloud.AddField("descripcion", dp("observ"))
                End If
                cloud.AddField("precio", dp("precio"))
                Dim dp_Cantidad As Decimal
                ' Converted to Decimal and rounded to six places, so 1.23456789 is sent as
                ' 1.234568; a DBNull here would throw on conversion.
                dp_Cantidad = dp("cantidad")
                cloud.AddField("cantidad", Math.Round(dp_Cantidad, 6))
                cloud.AddField("fecha", fechaDoc.ToString("yyyy-MM-dd"))
                cloud.AddField("hora", dp("usuhora"))
                cloud.AddField("unidad", "" & dp("unidad"))
                cloud.AddField("descuento", dp("descuento"))
                cloud.AddField("costoUltimo", dp("costoUltimo"))
                cloud.AddField("costoPromedio", dp("costoPromedio"))
                cloud.AddField("sku2", "" & dp("clave"))
                cloud.AddField("descripcion2", "" & dp("prdescrip"))
                Dim dp_Cantidad2 As Decimal
                ' cantidad2 is rounded the same way as cantidad.
                dp_Cantidad2 = dp("prcantidad")
                cloud.AddField("cantidad2", Math.Round(dp_Cantidad2, 6))
                cloud.AddField("cuentaPredial", "")
                cloud.AddField("impuesto", dp("impuesto"))
                cloud.AddField("preciobase", dp("preciobase"))
                If impuestos.Rows.Count > 0 Then
                    cloud.AddField("nombreImpuesto", impuestos.Rows(0)("descrip"))
                Else
                    cloud.AddField("nombreImpuesto", "")
                End If

                If td.Rows.Count > 0 AndAlso Not IsDBNull(td.Rows(0)("iepslitro")) Then
                    cloud.AddField("iepslitro", td.Rows(0)("iepslitro"))
                Else
                    cloud.AddField("iepslitro", 0)
                End If
                impuesto = 0
                ' Line tax is the amount after the percentage discount, times the tax percentage.
                ' For example, precio 50, cantidad 2, descuento 10 and impuesto 16 give 100 × 0.9
                ' × 0.16 = 14.4.
                impuesto = (dp("precio") * dp("cantidad")) * (1 - (dp("descuento") / 100)) * (dp("impuesto") / 100)
                cloud.AddField("tipodescuento", dp("tipodescuento").ToString)
                cloud.AddField("clavedescuento", dp("clavedescuento").ToString)
                cloud.AddField("iva", impuesto)
                cloud.AddField("enazure", 0)
                res = cloud.Exec()
                ' A line failure logs the statement in cloud.SQL and ends the whole method. The
                ' current sale and the rest of the batch stay unflagged, and the next run resumes
                ' because lines already stored are skipped.
                If res <> "Ok." Then
                    logErrorFile("Error al salvar partida: " & res & " " & cloud.SQL)
                    Exit Sub
                End If
                System.Windows.Forms.Application.DoEvents()

            Next
            Console.WriteLine("Venta salvada:  " & dr("f_emision") & " " & dr("venta").ToString)
            sql.SetConnection(ConnectionString)
            ' Reached only once every line of the sale was inserted or already present. The 'Ok.'
            ' flag removes the sale from the selection query.
            sql.SQLExec("UPDATE ventas SET statusazure = 'Ok.' WHERE venta = " & dr("venta").ToString)

        Next
    End Sub


    ''' <summary>
    ''' Builds one XML document per sale and uploads it through pos.insertaPOSString. Sales are
    ''' never marked here, so each call resends whatever the query returns.
    ''' </summary>
    Sub salvaVentaEnAzure()
        Dim sql As New SQLServerTools
        Dim gf As New GlobalFunctions
        ' Unlike the SQLite route, this selects up to 100 sales in state 'CO', with no date cutoff
        ' and no ordering.
        Dim dtVentas As Object = sql.SQLTable("SELECT TOP 100 * FROM ventas WHERE statusazure IS NULL AND GUID IS NOT NULL AND (tipo_doc = 'REM' OR tipo_doc = 'DEV') AND estado = 'CO'", ConnectionString)
        Dim rfc As Object
        Dim dtFromConfig As Object = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)


        If dtFromConfig.Rows.Count = 0 Then Exit Sub
        For Each dr As DataRow In dtVentas.Rows
            Dim sData As String = ""

            ' The RFC is only trimmed here, with its case kept; it is lower-cased later when the
            ' container and file names are built.
            rfc = dtFromConfig.Rows(0)("rfcazure").ToString.Trim
            ' The XML is built by concatenation with single-quoted attributes, so text values go
            ' through xmlCodes. Numbers and dates are inserted as they are formatted.
            sData = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & "?>" & vbCrLf
            sData = sData & "<venta" & vbCrLf
            sData = sData & " RFC='" & xmlCodes(rfc) & "'" & vbCrLf
            sData = sData & " GUID='" & dr("GUID").ToString.Trim.ToUpper & "'" & vbCrLf
            sData = sData & " dispositivo='" & xmlCodes("" & dtFromConfig.Rows(0)("iddispositivo")) & "'" & vbCrLf
            sData = sData & " sucursal='" & xmlCodes("" & dr("sucursal")) & "'" & vbCrLf
            sData = sData & " venta='" & dr("venta") & "'" & vbCrLf
            sData = sData & " cliente='" & xmlCodes("" & dr("cliente")) & "'" & vbCrLf
            sData = sData & " email=''" & vbCrLf
            sData = sData & " vendedor='" & xmlCodes("" & dr("vend")) & "'" & vbCrLf


            Dim fechaDoc As Date
            Dim fechaVencimiento As Date
            Dim dominios As String = ""
            ' An empty dominios value still produces the attribute, with an empty value.
            dominios = "" & dtFromConfig.Rows(0)("dominios")
            If Not String.IsNullOrEmpty(dominios) Then
                sData = sData & " dominios='" & xmlCodes(dominios) & "'" & vbCrLf
            Else
                sData = sData & " dominios=''" & vbCrLf
            End If
            fechaDoc = dr("f_Emision")
            If IsDBNull(dr("f_venc")) Then
                fechaVencimiento = Now
            Else
                fechaVencimiento = dr("f_venc")
            End If
            sData = sData & " fechaEmision='" & fechaDoc.ToString("yyyy-MM-dd") & "'" & vbCrLf
            sData = sData & " vencimiento='" & fechaVencimiento.ToString("yyyy-MM-dd") & "'" & vbCrLf
            sData = sData & " horaEmision='" & dr("usuhora") & "'" & vbCrLf
            ' Currency and exchange rate are fixed values here rather than read from the sale.
            sData = sData & " moneda='MXN'" & vbCrLf
            sData = sData & " tipodecambio='1'" & vbCrLf
            sData = sData & " serieDocumento='" & xmlCodes("" & dr("serieDocumento")) & "'" & vbCrLf
            sData = sData & " folio='" & dr("no_referen") & "'" & vbCrLf
            sData = sData & " estacion='" & xmlCodes("" & dr("estacion")) & "'" & vbCrLf
            sData = sData & " usuario='" & xmlCodes("" & dr("usuario")) & "'" & vbCrLf
            sData = sData & " usufecha='" & dr("usufecha") & "'" & vbCrLf
            sData = sData & " usuhora='" & dr("usuhora") & "'" & vbCrLf
            sData = sData & " impuesto='" & dr("impuesto") & "'" & vbCrLf
            ' VB evaluates + before &, so the sum is formed first; 100 and 16 give total='116'.
            ' Returns are not negated on this route.
            sData = sData & " total='" & dr("importe") + dr("impuesto") & "'" & vbCrLf
            sData = sData & " tipodoc='" & dr("tipo_doc") & "'" & vbCrLf

            ' Replaces the payment code with its concxc description when one exists; otherwise the
            ' raw code is sent.
            Dim dtconcxc As Object = sql.SQLTable("SELECT * FROM concxc WHERE CLAVE_CON = '" & sqlText(dr("concepto1")) & "'", ConnectionString)
            If dtconcxc.Rows.Count > 0 Then
                sData = sData & " formadepago='" & xmlCodes("" & dtconcxc.Rows(0)("descrip")) & "'" & vbCrLf
            Else
                sData = sData & " formadepago='" & xmlCodes("" & dr("concepto1")) & "'" & vbCrLf
            End If

            ' The account number attribute is emitted only when numerocheque has a value.
            If Not String.IsNullOrEmpty("" & dr("numerocheque")) Then
                sData = sData & " numeroDeCuenta='" & xmlCodes("" & dr("numerocheque")) & "'" & vbCrLf
            End If
            sData = sData & " latitud='" & dtFromConfig.Rows(0)("latitud") & "'" & vbCrLf
            sData = sData & " longitud='" & dtFromConfig.Rows(0)("longitud") & "'" & vbCrLf
            sData = sData & ">" & vbCrLf
            sData = sData & "<partidas>" & vbCrLf

            'Agregamos las partidas
            Dim dt As Object = sql.SQLTable("SELECT partvta.*, prods.costo as costopromedio, prods.costo_u as costoUltimo, prods.impuesto as cimpuesto, prods.unidad as unidad FROM partvta INNER JOIN prods ON partvta.articulo = prods.articulo WHERE partvta.venta = " & dr("venta"), ConnectionString)

            ' Because the line query uses an INNER JOIN, lines whose article is missing from prods
            ' are left out of the XML.
            Dim impuesto As Decimal
            Dim acumulaImporteImpuesto As Decimal = 0
            For Each dp As DataRow In dt.Rows
                sData = sData & "<partida " & vbCrLf
                sData = sData & " id='" & dp("id_salida") & "'" & vbCrLf
                sData = sData & " sku='" & xmlCodes(dp("articulo").ToString.Trim.ToUpper) & "'" & vbCrLf
                sData = sData & " idpartida='" & dp("puid").ToString.Trim.ToUpper & "'" & vbCrLf
                ' The description comes only from observ, so a line with no observation gets an
                ' empty descripcion.
                sData = sData & " descripcion='" & xmlCodes(dp("observ").ToString.Trim) & "'" & vbCrLf
                sData = sData & " precio='" & gf.FormatoDecimal(dp("precio")) & "'" & vbCrLf
                sData = sData & " cantidad='" & gf.FormatoDecimal(dp("cantidad")) & "'" & vbCrLf
                Dim fecha As Date
                ' The line date is the line's own usufecha, not the sale's emission date.
                fecha = dp("usufecha")
                sData = sData & " fecha='" & fecha.ToString("yyyy-MM-dd") & "'" & vbCrLf
                sData = sData & " hora='" & dp("usuhora") & "'" & vbCrLf
                ' An empty unit is sent as "NA".
                If String.IsNullOrEmpty("" & dp("unidad")) Then
                    sData = sData & " unidad='NA'" & vbCrLf
                Else
                    sData = sData & " unidad='" & xmlCodes(dp("unidad")) & "'" & vbCrLf
                End If
                sData = sData & " descuento='" & gf.FormatoDecimal(dp("descuento")) & "'" & vbCrLf
                sData = sData & " costoPromedio='" & gf.FormatoDecimal(dp("costopromedio")) & "'" & vbCrLf
                sData = sData & " costoUltimo='" & gf.FormatoDecimal(dp("costoUltimo")) & "'" & vbCrLf
                sData = sData & " sku2='" & xmlCodes(dp("clave").ToString.Trim.ToUpper) & "'" & vbCrLf
                sData = sData & " descripcion2='" & xmlCodes(dp("prdescrip").ToString.Trim.ToUpper) & "'" & vbCrLf
                sData = sData & " cantidad2='" & gf.FormatoDecimal(dp("prcantidad")) & "'" & vbCrLf
                sData = sData & " cuentaPredial=''" & vbCrLf
                sData = sData & " almacen='" & dp("almacen") & "'" & vbCrLf
                ' Same calculation as the iva field of the SQLite route, with the factors in a
                ' different order: 100 × 0.16 × 0.9 = 14.4.
                impuesto = (dp("precio") * dp("cantidad")) * (dp("impuesto") / 100) * (1 - (dp("descuento") / 100))

                acumulaImporteImpuesto = acumulaImporteImpuesto + impuesto
                sData = sData & " importeImpuesto='" & gf.FormatoDecimal(impuesto) & "'" & vbCrLf
                sData = sData & ">" & vbCrLf
                ' Each partida carries exactly one impuesto element, always of type traslado and
                ' scope federal, named after the product's tax code.
                sData = sData & "<impuestos>"
                sData = sData & " <impuesto "
                sData = sData & " nombreImpuesto='" & xmlCodes(dp("cimpuesto")) & "'" & vbCrLf
                sData = sData & " porcentajeImpuesto='" & xmlCodes(dp("impuesto")) & "'" & vbCrLf
                sData = sData & " tipoImpuesto='traslado'" & vbCrLf
                sData = sData & " ambito='federal'" & vbCrLf
                sData = sData & " importeImpuesto='" & gf.FormatoDecimal(impuesto) & "'" & vbCrLf
                sData = sData & " >"
                sData = sData & " </impuesto>"
                sData = sData & "</impuestos>"
                sData = sData & "</partida>" & vbCrLf

            Next

            sData = sData & "</partidas>" & vbCrLf
            sData = sData & "</venta>" & vbCrLf
            Dim res As Object
            ' The container is "ventas-" plus the lower-cased RFC. The file name lower-cases the
            ' RFC and GUID and replaces "&" with "0-0", so RFC "A&B" with GUID "X1" gives
            ' "a0-0b-x1.xml".
            res = pos.insertaPOSString("ventas-" & rfc.ToString.Trim.ToLower, rfc.ToLower.Trim.Replace("&", "0-0") & "-" & dr("GUID").ToString.Trim.ToLower & ".xml", sData)

            Console.WriteLine(rfc.ToLower.Trim.Replace("&", "0-0") & "-" & dr("GUID").ToString.Trim.ToLower & ".xml")
            Console.WriteLine(res)
            ' A failed upload is only logged and printed; nothing is flagged in either case.
            If res <> "Ok." Then
                logErrorFile("Error al subir venta -->" & dr("GUID").ToString.Trim.ToLower & res)
                Console.WriteLine("Error al subir venta -->" & dr("GUID").ToString.Trim.ToLower & res)
            End If
        Next


    End Sub

    ''' <summary>
    ''' "&amp;" is replaced first so that the entities added by the later replacements are not
    ''' escaped again. For example, "A&amp;B&lt;'" becomes "A&amp;amp;B&amp;lt;&amp;apos;".
    ''' </summary>
    Function xmlCodes(ByVal s As String) As String
        s = s.Replace("&", "&amp;")
        s = s.Replace("<", "&lt;")
        s = s.Replace(">", "&gt;")
        s = s.Replace("'", "&apos;")
        s = s.Replace("""", "&quot;")
        Return s
    End Function

    Private Function sqlText(ByVal value As Object) As String
        ' The "" & prefix turns Nothing or DBNull into an empty string. Doubling the quotes keeps
        ' a value inside a single-quoted SQL literal, so O'Neil becomes O''Neil.
        Return ("" & value).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Writes to one file per day named Log plus the yyyyMMdd date, inside AppPath\interface. A
    ''' failed write, such as a missing folder, is ignored, and the message is still printed to the
    ''' console.
    ''' </summary>
    Public Sub logErrorFile(ByVal sData As String)
        sData = sData & vbCrLf
        Dim sLogFile As Object
        Dim cloudTools As New SQLCloudTools

        sLogFile = String.Format("{0}\Log{1:yyyyMMdd}.txt", AppPath & "\interface", Now())
        Try
            File.AppendAllText(sLogFile, Now().ToString & " --- " & sData)
        Catch

        End Try
        Console.Write(sData)
    End Sub

End Class
