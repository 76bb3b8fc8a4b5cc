' Copies completed branch sales that have not been exported yet into the head office database,
' running each sale in its own remote transaction. Main has to run first, because it points the
' branch helper sql and the head office helper sqlRemoto at their databases. RecibeVentaDeSucursal
' then reads up to 100 pending branch sales. For each one it adds the customer at the head office
' if missing, inserts the sale header unless that sale is already there, and inserts each line
' under the new head office sale id, adding missing products on the way. A per-sale flag, restot,
' collects any failed insert and decides between flagging the branch row and committing, or
' rolling back. Every insert shares the one sqlRemoto builder, so each starts with Reset.
Imports SQLCloud

Public Class MainClass
    ''' <summary>
    ''' The branch connection string. It starts empty, and Main and every branch query read it, so
    ''' it has to be assigned before Main runs.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' sql talks to the branch and sqlRemoto to the head office. gf is only used to turn the new
    ''' head office sale id from text into a number for the line inserts.
    ''' </summary>
    Public sql As New SQLServerTools, sqlRemoto As New SQLServerTools, gf As New SQLCloud.GlobalFunctions
    ''' <summary>
    ''' Only binds the two connections; RecibeVentaDeSucursal relies on this having been called
    ''' first.
    ''' </summary>
    Sub Main()
        'Declaro conexiones a base de datos
        sql.SetConnection(ConnectionString)
        ' The head office's connection string, with its login, is the host's setting ConnectionStringMatriz.
        sqlRemoto.SetConnection(ConfigurationManager.AppSettings("ConnectionStringMatriz"))

    End Sub

    ''' <summary>
    ''' Runs one export pass over a batch of pending branch sales, so it is meant to be called
    ''' repeatedly to drain a backlog.
    ''' </summary>
    Sub RecibeVentaDeSucursal()
        Dim t As Object
        Dim res As String = "", ventaMatriz As String = ""
        Dim reg2 As Object
        Dim restot As Boolean = False
        Console.WriteLine("Ventas de la sucursal ")
        ' Pending means not exported, estado 'CO' and cierre 0. TOP 100 caps the batch, and
        ' because each sent sale is flagged exportado = 1, the next call picks up the following
        ' ones. With no ORDER BY, which 100 rows come back is not fixed.
        t = sql.SQLTable("SELECT TOP 100 * FROM ventas WHERE exportado = 0 AND estado = 'CO' AND cierre = 0", ConnectionString)

        For Each DR As DataRow In t.Rows
            ' Each sale's remote inserts run after this BEGIN. The COMMIT or ROLLBACK at the end of
            ' the sale uses the same name, trans1.
            sqlRemoto.SQLExec("BEGIN TRANSACTION trans1")
            ' Cleared for every sale, so a failure in one sale does not stop the next sale from
            ' being sent.
            restot = False
            '########################################################
            ' 0. Checa si existe el cliente, si no, lo sincroniza
            '########################################################

            reg2 = sql.SQLTable("SELECT * FROM clients WHERE cliente = '" & DR("cliente").ToString.Replace("'", "''") & "'", ConnectionString)

            ' If the branch has no row for the customer, nothing is synced and the sale is still
            ' sent.
            If reg2.Rows.Count > 0 Then
                'Checa si el cliente esta en matriz
                Dim regClient As Object = sqlRemoto.SQLTable("SELECT cliente FROM clients WHERE cliente = '" & DR("cliente").ToString.Replace("'", "''") & "'",
                                                                sqlRemoto.ConnectionString)
                ' El cliente no esta en matriz, hay que sincronizarlo

                If regClient.Rows.Count = 0 Then
                    'Sincroniza al cliente
                    'DESC2, DESC3, DESC4, DESC5, RFC, TIPO, CONTACTO, COBRADOR
                    '    VEND, PRECIO, CP, PROSPECT, REVISION, OBSERV, ZONA, CORREO
                    'url, USUARIO, USUHORA, USUFECHA, PROVEEDOR, CURB, CORTE, COBRO
                    'CONCEPTO, INGRESO, bloqueado, claveweb, emailcobranza, embarcar,
                    'foto, puntos, recomendado
                    sqlRemoto.Reset()
                    sqlRemoto.CreateInsert("clients")
                    sqlRemoto.AddField("cliente", reg2.Rows(0)("cliente"))
                    sqlRemoto.AddField("NOMBRE", reg2.Rows(0)("nombre"))
                    sqlRemoto.AddField("CALLE", reg2.Rows(0)("calle"))
                    sqlRemoto.AddField("COLONIA", reg2.Rows(0)("colonia"))
                    sqlRemoto.AddField("POBLA", reg2.Rows(0)("pobla"))
                    sqlRemoto.AddField("ESTADO", reg2.Rows(0)("estado"))
                    sqlRemoto.AddField("PAIS", reg2.Rows(0)("pais"))
                    sqlRemoto.AddField("TELEFONO", reg2.Rows(0)("telefono"))
                    sqlRemoto.AddField("DIAS", reg2.Rows(0)("dias"))
                    sqlRemoto.AddField("CREDITO", reg2.Rows(0)("credito"))
                    sqlRemoto.AddField("DESC1", reg2.Rows(0)("desc1"))
                    sqlRemoto.AddField("DESC2", reg2.Rows(0)("desc2"))
                    sqlRemoto.AddField("DESC3", reg2.Rows(0)("desc3"))
                    sqlRemoto.AddField("DESC4", reg2.Rows(0)("desc4"))
                    sqlRemoto.AddField("DESC5", reg2.Rows(0)("desc5"))
                    sqlRemoto.AddField("RFC", reg2.Rows(0)("rfc"))
                    sqlRemoto.AddField("TIPO", reg2.Rows(0)("tipo"))
                    sqlRemoto.AddField("CONTACTO", reg2.Rows(0)("contacto"))
                    sqlRemoto.AddField("COBRADOR", reg2.Rows(0)("cobrador"))
                    sqlRemoto.AddField("VEND", reg2.Rows(0)("vend"))
                    sqlRemoto.AddField("PRECIO", reg2.Rows(0)("precio"))
                    sqlRemoto.AddField("CP", reg2.Rows(0)("cp"))
                    sqlRemoto.AddField("PROSPECT", reg2.Rows(0)("prospect"))
                    sqlRemoto.AddField("REVISION", reg2.Rows(0)("revision"))
                    sqlRemoto.AddField("OBSERV", reg2.Rows(0)("observ"))
                    sqlRemoto.AddField("ZONA", reg2.Rows(0)("zona"))
                    sqlRemoto.AddField("CORREO", reg2.Rows(0)("correo"))
                    sqlRemoto.AddField("URL", reg2.Rows(0)("url"))
                    ' The audit columns record this export run, not the branch values. With the
                    ' "hh" format the time is in 12-hour form, so 15:20:05 is stored as
                    ' "03:20:05".
                    sqlRemoto.AddField("USUARIO", "MONITOR")
                    sqlRemoto.AddField("USUHORA", Now.ToString("hh:mm:ss"))
                    sqlRemoto.AddField("USUFECHA", Now)
                    sqlRemoto.AddField("PROVEEDOR", reg2.Rows(0)("proveedor"))
                    sqlRemoto.AddField("CURB", reg2.Rows(0)("curb"))
                    sqlRemoto.AddField("CORTE", reg2.Rows(0)("corte"))
                    sqlRemoto.AddField("COBRO", reg2.Rows(0)("cobro"))
                    sqlRemoto.AddField("CONCEPTO", reg2.Rows(0)("concepto"))
                    ' Concatenating with "" turns a DBNull into an empty string, so a null or
                    ' empty ingreso both fall back to the current time.
                    If String.IsNullOrEmpty("" & reg2.Rows(0)("ingreso")) Then
                        sqlRemoto.AddField("INGRESO", Now)
                    Else
                        sqlRemoto.AddField("INGRESO", reg2.Rows(0)("ingreso"))
                    End If
                    sqlRemoto.AddField("bloqueado", reg2.Rows(0)("bloqueado"))
                    sqlRemoto.AddField("claveweb", reg2.Rows(0)("claveweb"))
                    sqlRemoto.AddField("emailcobranza", reg2.Rows(0)("emailcobranza"))
                    sqlRemoto.AddField("embarcar", reg2.Rows(0)("embarcar"))
                    sqlRemoto.AddField("foto", reg2.Rows(0)("foto"))
                    sqlRemoto.AddField("puntos", reg2.Rows(0)("puntos"))
                    sqlRemoto.AddField("recomendado", reg2.Rows(0)("recomendado"))
                    ' Exec answers "Ok." on success; any other text is printed and marks the whole
                    ' sale for rollback.
                    res = sqlRemoto.Exec
                    If res <> "Ok." Then
                        Console.WriteLine(res)
                        restot = True
                    End If
                End If
            End If

            '############
            '1. Checa
            '############
            '##################################################################
            ' Checa si la venta ya esta en la matriz, de lo contrario insertala
            ' de nuevo
            '##################################################################
            Dim rv As Object = sqlRemoto.SQLTable("SELECT venta FROM ventas WHERE ventasuc = " & DR("venta") & " AND guid = '" & DR("guid").ToString.Replace("'", "''") & "'",
                                                     sqlRemoto.ConnectionString)
            ' The header is matched on the branch sale number stored in ventasuc plus the sale's
            ' guid. If a match exists, both header and lines are skipped and the sale goes
            ' straight to flagging and commit. A sale already at the head office is therefore
            ' never sent twice.
            If rv.Rows.Count = 0 Then
                sqlRemoto.Reset()
                sqlRemoto.CreateInsert("ventas")
                sqlRemoto.AddField("OCUPADO", DR("Ocupado"))
                sqlRemoto.AddField("TIPO_DOC", DR("Tipo_doc"))
                sqlRemoto.AddField("NO_REFEREN", DR("no_referen"))
                sqlRemoto.AddField("F_EMISION", DR("f_emision"))
                sqlRemoto.AddField("F_VENC", DR("f_venc"))
                sqlRemoto.AddField("CLIENTE", DR("cliente"))
                sqlRemoto.AddField("VEND", DR("vend"))
                sqlRemoto.AddField("IMPORTE", DR("Importe"))
                sqlRemoto.AddField("DESCUENTO", DR("Descuento"))
                sqlRemoto.AddField("IMPUESTO", DR("Impuesto"))
                sqlRemoto.AddField("PRECIO", DR("Precio"))
                sqlRemoto.AddField("COSTO", DR("Costo"))
                sqlRemoto.AddField("ALMACEN", DR("Almacen"))
                sqlRemoto.AddField("ESTADO", DR("Estado"))
                sqlRemoto.AddField("OBSERV", "" & DR("Observ"))
                sqlRemoto.AddField("TIPO_CAM", DR("tipo_cam"))
                sqlRemoto.AddField("MONEDA", DR("Moneda"))
                sqlRemoto.AddField("DESC1", DR("Desc1"))
                sqlRemoto.AddField("DESC2", DR("Desc2"))
                sqlRemoto.AddField("DESC3", DR("Desc3"))
                sqlRemoto.AddField("DESC4", DR("Desc4"))
                sqlRemoto.AddField("DESC5", DR("Desc5"))
                sqlRemoto.AddField("DATOS", DR("Datos"))
                sqlRemoto.AddField("ENFAC", DR("Enfac"))
                sqlRemoto.AddField("VENTAREF", DR("Ventaref"))
                sqlRemoto.AddField("CIERRE", DR("Cierre"))
                sqlRemoto.AddField("DESGLOSE", DR("Desglose"))
                sqlRemoto.AddField("COBRANZA", DR("Cobranza"))
                sqlRemoto.AddField("USUARIO", DR("Usuario"))
                sqlRemoto.AddField("USUFECHA", DR("Usufecha"))
                sqlRemoto.AddField("USUHORA", DR("Usuhora"))
                sqlRemoto.AddField("AUTO", DR("Auto"))
                sqlRemoto.AddField("Relacion", DR("Relacion"))
                sqlRemoto.AddField("PEDCLI", DR("Pedcli"))
                sqlRemoto.AddField("PEMB", DR("Pemb"))
                sqlRemoto.AddField("DATEMB", DR("Datemb"))
                sqlRemoto.AddField("AplicarDes", DR("AplicarDes"))
                sqlRemoto.AddField("TipoVenta", DR("TipoVenta"))
                ' Always stored as not exported at the head office, whatever the branch row holds.
                sqlRemoto.AddField("Exportado", 0)
                sqlRemoto.AddField("SUCURSAL", DR("Sucursal"))
                ' This is the branch sale number that the duplicate check above reads back through
                ' ventasuc.
                sqlRemoto.AddField("VentaSuc", DR("Venta"))
                sqlRemoto.AddField("Pago1", DR("Pago1"))
                sqlRemoto.AddField("Pago2", DR("Pago2"))
                sqlRemoto.AddField("Concepto1", DR("Concepto1"))
                sqlRemoto.AddField("Concepto2", DR("Concepto2"))
                sqlRemoto.AddField("Pago3", DR("Pago3"))
                sqlRemoto.AddField("Concepto3", DR("Concepto3"))
                sqlRemoto.AddField("Comision", DR("Comision"))
                sqlRemoto.AddField("VentaOrigen", DR("VentaOrigen"))
                sqlRemoto.AddField("Diario", DR("Diario"))
                sqlRemoto.AddField("Caja", DR("Caja"))
                sqlRemoto.AddField("OrigenDev", DR("Origendev"))
                sqlRemoto.AddField("Corte", DR("Corte"))
                sqlRemoto.AddField("Impreso", DR("Impreso"))
                sqlRemoto.AddField("BANCO", DR("Banco"))
                sqlRemoto.AddField("NumeroCheque", DR("Numerocheque"))
                sqlRemoto.AddField("estacion", DR("Estacion"))
                sqlRemoto.AddField("interes", DR("Interes"))
                sqlRemoto.AddField("redondeo", DR("Redondeo"))
                sqlRemoto.AddField("Ticket", DR("Ticket"))
                ' sucremota and ventaremota carry the same branch and sale number as SUCURSAL and
                ' VentaSuc.
                sqlRemoto.AddField("sucremota", DR("sucursal"))
                sqlRemoto.AddField("ventaremota", DR("venta"))
                ' Prefixes the series with the branch so series from different branches stay
                ' distinct; branch 3 with series "A  " gives "3 : A".
                sqlRemoto.AddField("serieDocumento", DR("sucursal") & " : " & DR("serieDocumento").ToString.Trim)

                ' This header is sent through Execute_id with the text in sqlRemoto.SQL, not
                ' through Exec, because the new id is needed for the lines.
                sqlRemoto.CreateQuery()

                'Ejecuta el insert de la venta en cuestion
                Dim resId As Object = sqlRemoto.Execute_id(sqlRemoto.SQL)
                ' A success result is "Ok." followed by the new id. For example, "Ok.4521" gives
                ' ventaMatriz = "4521".
                If resId.Substring(0, 3) = "Ok." Then
                    ventaMatriz = resId.Substring(3)
                Else
                    Console.WriteLine(resId)
                    restot = True
                End If
                '------------------------------------------------------------------------------------
                ' Recupera las partidas de la sucursal, validar que se encuentra el articulo 
                '-------------------------------------------------------------------------------------
                Dim tp As Object = sql.SQLTable("SELECT * FROM partvta WHERE venta = " & DR("Venta"), ConnectionString)
                For Each PV As DataRow In tp.Rows
                    ' After a failed insert (the header's above all, whose id the lines take) the sale
                    ' is rolled back, so its remaining lines are not sent.
                    If restot Then Exit For
                    'Checar si el articulo esta en el catalogo de productos en la matriz
                    Dim regp As Object = sqlRemoto.SQLTable("SELECT articulo FROM prods WHERE articulo = '" & PV("articulo").ToString.Replace("'", "''") & "'",
                                                               sqlRemoto.ConnectionString)
                    ' A product missing at the head office is created with only basic data. Its
                    ' description comes from the line's observ, its first price from the line
                    ' price, and line and brand are set to "SYS".
                    If regp.Rows.Count = 0 Then
                        sqlRemoto.Reset()
                        sqlRemoto.CreateInsert("prods")
                        'articulo descrip  kilos litros cajas cuarenta hotel observ
                        '         linea marca     modelo  garantia paraventa color  mercado
                        '         impuesto tasaieps impinc tipoimp ultcosto sinc fechapur
                        '         kilosprom clavesat edomer invent counter technou
                        '         impcantidad imppendi pidenumserie usuario usufecha usuhora
                        '         ALMACEN ultventa lista clave prcantidad prdescrip puid, estado,
                        '         PrecioBase ,Autorizado,Caja,Devolucion,DevConf,ID_entrada,Invent,importe,guid

                        sqlRemoto.AddField("articulo", PV("articulo"))
                        sqlRemoto.AddField("descrip", PV("observ"))
                        sqlRemoto.AddField("precio1", PV("precio"))

                        ' A line with any positive tax gets the tax code "IVA". A zero or negative
                        ' tax gets "SYS", so a line with impuesto 16 maps to "IVA" and one with 0
                        ' maps to "SYS".
                        If PV("impuesto") > 0 Then
                            sqlRemoto.AddField("impuesto", "IVA")
                        Else
                            sqlRemoto.AddField("impuesto", "SYS")
                        End If

                        sqlRemoto.AddField("linea", "SYS")
                        sqlRemoto.AddField("marca", "SYS")
                        sqlRemoto.AddField("invent", 1)
                        sqlRemoto.AddField("paraventa", 1)
                        sqlRemoto.AddField("usuario", "Monitor")
                        sqlRemoto.AddField("usufecha", Now)
                        sqlRemoto.AddField("usuhora", Now.ToString("hh:mm:ss"))
                        res = sqlRemoto.Exec
                        If res <> "Ok." Then
                            Console.WriteLine(res)
                            restot = True
                        End If

                    End If
                    ' The line insert still runs in the same pass even when the product insert
                    ' just failed. The rollback at the end of the sale then discards it.
                    sqlRemoto.Reset()
                    sqlRemoto.CreateInsert("partvta")

                    'Insert Into partvta (tipo_doc,no_referen,articulo,cantidad,precio,Costo,
                    '                     Descuento,IMPUESTO,OBSERV,VENTA,PARTIDA,Usuario,
                    '                     UsuFecha,UsuHora,ALMACEN,LISTA,Clave,PRCANTIDAD,
                    '                     PRDESCRIP,estado,Autorizado,Caja,Devolucion,DevConf,ID_entrada,invent,importe,guid) 
                    sqlRemoto.AddField("VENTA", gf.Val2(ventaMatriz))
                    sqlRemoto.AddField("TIPO_DOC", PV("tipo_doc"))
                    sqlRemoto.AddField("NO_REFEREN", PV("no_referen"))
                    sqlRemoto.AddField("ARTICULO", PV("articulo"))
                    sqlRemoto.AddField("CANTIDAD", PV("cantidad"))
                    sqlRemoto.AddField("PRECIO", PV("precio"))
                    sqlRemoto.AddField("COSTO", PV("costo"))
                    sqlRemoto.AddField("DESCUENTO", PV("descuento"))
                    sqlRemoto.AddField("IMPUESTO", PV("impuesto"))
                    sqlRemoto.AddField("OBSERV", PV("observ"))
                    sqlRemoto.AddField("PARTIDA", PV("partida"))
                    sqlRemoto.AddField("Usuario", PV("usuario"))
                    sqlRemoto.AddField("UsuFecha", PV("usufecha"))
                    sqlRemoto.AddField("UsuHora", PV("usuhora"))
                    sqlRemoto.AddField("ALMACEN", PV("Almacen"))
                    sqlRemoto.AddField("LISTA", PV("lista"))
                    sqlRemoto.AddField("Clave", PV("clave"))
                    sqlRemoto.AddField("PRCANTIDAD", PV("prcantidad"))
                    sqlRemoto.AddField("PRDESCRIP", PV("prdescrip"))
                    sqlRemoto.AddField("estado", PV("estado"))
                    sqlRemoto.AddField("PrecioBase", PV("PrecioBase"))
                    sqlRemoto.AddField("Autorizado", PV("Autorizado"))
                    sqlRemoto.AddField("Caja", PV("caja"))
                    sqlRemoto.AddField("Devolucion", PV("Devolucion"))
                    sqlRemoto.AddField("DevConf", PV("DevConf"))
                    sqlRemoto.AddField("ID_entrada", PV("Id_entrada"))
                    sqlRemoto.AddField("Invent", PV("invent"))
                    sqlRemoto.AddField("importe", PV("Importe"))
                    sqlRemoto.AddField("guid", PV("guid"))
                    sqlRemoto.AddField("puid", PV("puid"))

                    res = sqlRemoto.Exec
                    If res <> "Ok." Then
                        Console.WriteLine(res)
                        restot = True
                    End If
                Next
            End If

            If Not restot Then
                ' The branch flag is only written when every remote insert for this sale returned
                ' "Ok.".
                res = sql.SQLExec("UPDATE ventas SET exportado = 1 WHERE venta = " & DR("venta"))
                ' The remote commit happens only after the branch row is flagged, so a sale is not
                ' committed at the head office while the branch still lists it as pending. If the
                ' flag fails, the sale is rolled back and sent again on the next run.
                If res = "Ok." Then
                    sqlRemoto.SQLExec("COMMIT TRANSACTION trans1")
                    ' Reported only after the commit has been issued.
                    Console.WriteLine("Venta correctamente importada: " & DR("venta"))
                Else
                    Console.WriteLine(res)
                    sqlRemoto.SQLExec("ROLLBACK TRANSACTION trans1")
                End If
            Else
                ' After a rollback the branch row keeps exportado = 0, so the sale is picked up
                ' again on the next call.
                sqlRemoto.SQLExec("ROLLBACK TRANSACTION trans1")
            End If
        Next

    End Sub


End Class
