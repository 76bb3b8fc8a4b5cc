' Copies completed, unexported, unclosed sales from the local database to the remote database,
' along with their line items and any products the remote side lacks. Each local sale is upserted
' remotely by its local number and guid, and then its lines are upserted by guid and puid. All
' remote writes for one sale run inside a named transaction. That transaction commits only after
' the local row is flagged as exported, so a sale that fails is picked up again on a later run.
' The shared builder object sqlRemoto accumulates one statement at a time, so Reset, CreateInsert
' or CreateUpdate, AddField and Exec must run in that order for each write.
Imports SQLCloud
Imports System.Data.SqlClient
Imports System.IO.File
Imports System.Data.OleDb
Imports System.Windows.Forms

Partial Public Class MainClass

    ''' <summary>
    ''' Processes one batch of pending sales per call, and prints progress and failures to the
    ''' console. The locals are declared Object and used late-bound, so members such as Rows and
    ''' Substring resolve at run time.
    ''' </summary>
    Public Sub RecibeVentaDeSucursal()
        Dim tablaremota, tablavtapart, Importa, tablapart As Object
        Dim productoremoto As Object
        Dim respuesta As Object
        Dim Vendedor As Object


        Dim ventaid As String = ""
        Dim razon As String = ""
        Dim Hayerror As Boolean = False

        Console.WriteLine("Ventas de la sucursal ")
        ' At most 300 rows are taken per call, newest first, and only rows with exportado = 0,
        ' estado 'CO' and cierre = 0 qualify. Older pending sales wait for later calls, once the
        ' newer ones are flagged.
        Importa = sql.SQLTable("SELECT TOP 300 * FROM ventas WHERE exportado = 0 And estado = 'CO' AND cierre = 0 ORDER BY f_emision DESC", ConnectionString)
        ' Runs on every call and its result is ignored, so a run where the dispositivo column
        ' already exists still continues.
        sqlRemoto.SQLExec("ALTER TABLE ventas ADD dispositivo NVARCHAR(50)")
        Dim cfd As Object = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)

        Dim config As Object = sql.SQLTable("SELECT * FROM econfig", ConnectionString)
        ' Without a cfd_datos row the method stops before any remote transaction, because every
        ' sale needs that row's iddispositivo and areadenegocio.
        If cfd.Rows.Count = 0 Then Exit Sub


        Console.WriteLine("ISOLATION LEVEL: " & sqlRemoto.SQLExec("SET TRANSACTION ISOLATION LEVEL SERIALIZABLE;"))
        Console.WriteLine("ISOLATION LEVEL: " & sqlRemoto.SQLExec("SET TRANSACTION ISOLATION LEVEL SERIALIZABLE;"))
        ' Each sale gets its own transaction and error flag, so a failure rolls back only that
        ' sale and the loop moves on to the next one.
        For Each Drv As DataRow In Importa.Rows
            sqlRemoto.SQLExec("BEGIN TRANSACTION trans1")
            Hayerror = False
            'Buscamos el folio de la sucursal
            tablaremota = sqlRemoto.SQLTable("SELECT venta FROM ventas WHERE ventasuc = " & Drv("venta") & " AND guid = '" & Drv("guid").ToString.Replace("'", "''") & "'", sqlRemoto.ConnectionString())
            ' Clears whatever fields and statement the previous sale or line left in the shared
            ' builder.
            sqlRemoto.Reset()
            ' No match on the pair (local sale number, guid) means the sale is new remotely. A
            ' match means the existing remote row is updated in place, using the same pair as its
            ' filter.
            If tablaremota.Rows.Count = 0 Then
                sqlRemoto.CreateInsert("ventas")
            Else
                sqlRemoto.CreateUpdate("ventas", "ventasuc = " & Drv("venta") & " AND guid = '" & Drv("guid").ToString.Replace("'", "''") & "'")
            End If
            ' Most columns are copied as they are. Nullable ones get fixed defaults below, and the
            ' text ones are concatenated with "" so DBNull becomes an empty string.
            sqlRemoto.AddField("OCUPADO", Drv("Ocupado"))
            sqlRemoto.AddField("TIPO_DOC", Drv("Tipo_doc"))
            sqlRemoto.AddField("NO_REFEREN", Drv("no_referen"))
            sqlRemoto.AddField("F_EMISION", Drv("f_emision"))
            sqlRemoto.AddField("F_VENC", Drv("f_venc"))
            sqlRemoto.AddField("CLIENTE", Drv("cliente"))
            sqlRemoto.AddField("VEND", Drv("vend"))
            sqlRemoto.AddField("IMPORTE", Drv("Importe"))
            sqlRemoto.AddField("DESCUENTO", Drv("Descuento"))
            sqlRemoto.AddField("IMPUESTO", Drv("Impuesto"))
            sqlRemoto.AddField("PRECIO", Drv("Precio"))
            sqlRemoto.AddField("COSTO", Drv("Costo"))
            sqlRemoto.AddField("ALMACEN", Drv("Almacen"))
            sqlRemoto.AddField("ESTADO", Drv("Estado"))
            sqlRemoto.AddField("OBSERV", "" & Drv("Observ"))
            sqlRemoto.AddField("TIPO_CAM", Drv("tipo_cam"))
            sqlRemoto.AddField("MONEDA", Drv("Moneda"))
            sqlRemoto.AddField("DESC1", Drv("Desc1"))
            sqlRemoto.AddField("DESC2", Drv("Desc2"))
            sqlRemoto.AddField("DESC3", Drv("Desc3"))
            sqlRemoto.AddField("DESC4", Drv("Desc4"))
            sqlRemoto.AddField("DESC5", Drv("Desc5"))
            sqlRemoto.AddField("DATOS", Drv("Datos"))
            sqlRemoto.AddField("ENFAC", Drv("Enfac"))
            If IsDBNull(Drv("Ventaref")) Then
                sqlRemoto.AddField("VENTAREF", 0)
            Else
                sqlRemoto.AddField("VENTAREF", Drv("Ventaref"))
            End If
            sqlRemoto.AddField("CIERRE", Drv("Cierre"))
            If IsDBNull(Drv("Desglose")) Then
                sqlRemoto.AddField("DESGLOSE", 1)
            Else
                sqlRemoto.AddField("DESGLOSE", Drv("Desglose"))
            End If
            If IsDBNull(Drv("Cobranza")) Then
                sqlRemoto.AddField("COBRANZA", 0)
            Else
                sqlRemoto.AddField("COBRANZA", Drv("Cobranza"))
            End If
            sqlRemoto.AddField("USUARIO", Drv("Usuario"))
            sqlRemoto.AddField("USUFECHA", Drv("Usufecha"))
            sqlRemoto.AddField("USUHORA", Drv("Usuhora"))
            If IsDBNull(Drv("Auto")) Then
                sqlRemoto.AddField("AUTO", 1)
            Else
                sqlRemoto.AddField("AUTO", Drv("Auto"))
            End If
            sqlRemoto.AddField("Relacion", Drv("Relacion"))
            If IsDBNull(Drv("Pedcli")) Then
                sqlRemoto.AddField("PEDCLI", "")
            Else
                sqlRemoto.AddField("PEDCLI", Drv("Pedcli"))
            End If
            sqlRemoto.AddField("PEMB", "" & Drv("Pemb"))
            sqlRemoto.AddField("DATEMB", "" & Drv("Datemb"))
            sqlRemoto.AddField("AplicarDes", Drv("AplicarDes"))
            sqlRemoto.AddField("TipoVenta", Drv("TipoVenta"))
            ' The remote copy always starts unexported, whatever the local flag holds.
            sqlRemoto.AddField("Exportado", 0)

            ' The branch code comes from the first econfig row and is written both here and as
            ' sucremota.
            sqlRemoto.AddField("SUCURSAL", config.Rows(0)("Sucursal"))
            ' The local sale number is stored as VentaSuc, which is the lookup key used above, and
            ' again as ventaremota.
            sqlRemoto.AddField("VentaSuc", Drv("Venta"))
            If Not IsDBNull(Drv("Pago1")) Then sqlRemoto.AddField("Pago1", Drv("Pago1")) Else sqlRemoto.AddField("Pago1", 0)
            If Not IsDBNull(Drv("Pago2")) Then sqlRemoto.AddField("Pago2", Drv("Pago2")) Else sqlRemoto.AddField("Pago2", 0)
            If Not IsDBNull(Drv("Concepto1")) Then sqlRemoto.AddField("Concepto1", Drv("Concepto1")) Else sqlRemoto.AddField("Concepto1", "")
            If Not IsDBNull(Drv("Concepto2")) Then sqlRemoto.AddField("Concepto2", Drv("Concepto2")) Else sqlRemoto.AddField("Concepto2", "")
            If Not IsDBNull(Drv("Pago3")) Then sqlRemoto.AddField("Pago3", Drv("Pago3")) Else sqlRemoto.AddField("Pago3", 0)
            sqlRemoto.AddField("Concepto3", "" & Drv("Concepto3"))
            sqlRemoto.AddField("Comision", gf.Val2(Drv("Comision")))
            If IsDBNull(Drv("VentaOrigen")) Then
                sqlRemoto.AddField("VentaOrigen", 0)
            Else
                sqlRemoto.AddField("VentaOrigen", Drv("VentaOrigen"))
            End If
            sqlRemoto.AddField("Diario", "" & Drv("Diario"))
            sqlRemoto.AddField("Caja", Drv("Caja"))
            If IsDBNull(Drv("VentaOrigen")) Then
                sqlRemoto.AddField("OrigenDev", 0)
            Else
                sqlRemoto.AddField("OrigenDev", Drv("Origendev"))
            End If
            sqlRemoto.AddField("Corte", Drv("Corte"))
            sqlRemoto.AddField("Impreso", "" & Drv("Impreso"))
            sqlRemoto.AddField("BANCO", "" & Drv("Banco"))
            sqlRemoto.AddField("NumeroCheque", "" & Drv("Numerocheque"))
            sqlRemoto.AddField("estacion", Drv("Estacion"))
            sqlRemoto.AddField("interes", gf.Val2(Drv("Interes")))
            sqlRemoto.AddField("redondeo", gf.Val2(Drv("Redondeo")))
            sqlRemoto.AddField("Ticket", Drv("Ticket"))
            sqlRemoto.AddField("sucremota", config.Rows(0)("sucursal"))
            sqlRemoto.AddField("ventaremota", Drv("venta"))
            ' Branch code and trimmed series are joined, for example branch "03" and series " A "
            ' give "03 : A".
            sqlRemoto.AddField("serieDocumento", config.Rows(0)("sucursal") & " : " & Drv("serieDocumento").ToString.Trim)
            sqlRemoto.AddField("guid", Drv("guid"))
            sqlRemoto.AddField("dispositivo", cfd.Rows(0)("iddispositivo"))


            sqlRemoto.AddField("areadenegocio", cfd.Rows(0)("areadenegocio"))


            ' Stores the user's display name when the local usuarios table knows the user code,
            ' and falls back to the raw code otherwise.
            Vendedor = sql.SQLTable("SELECT nombre FROM usuarios WHERE usuario = '" & Drv("Usuario").ToString.Replace("'", "''") & "'", ConnectionString)
            If Vendedor.Rows.Count > 0 Then
                sqlRemoto.AddField("usuarionombre", Vendedor.Rows(0)("nombre"))
            Else
                sqlRemoto.AddField("usuarionombre", Drv("Usuario"))
            End If

            ' Builds the SQL text from the fields added since Reset, and that text is then
            ' executed below.
            sqlRemoto.CreateQuery()
            ' Starts at "0" for each sale. If the insert fails, the lines below are still written
            ' with sale 0, but the whole transaction is then rolled back.
            ventaid = 0
            If tablaremota.Rows.Count = 0 Then
                respuesta = sqlRemoto.Execute_id(sqlRemoto.SQL())
                ' A successful insert returns text of the form "Ok." followed by the new remote
                ' key, so "Ok.1542" gives ventaid "1542". Any other reply is logged and marks the
                ' sale as failed.
                If respuesta.Substring(0, 3) = "Ok." Then
                    ventaid = respuesta.Substring(3)
                Else
                    Console.WriteLine("Salvando venta " & respuesta)
                    Hayerror = True
                End If
            Else
                respuesta = sqlRemoto.Exec()
                If respuesta <> "Ok." Then
                    Console.WriteLine("Salvando venta " & respuesta)
                    Hayerror = True
                End If
                ' When the remote sale already exists, its line items are keyed with its remote
                ' id.
                ventaid = tablaremota.Rows(0)("venta")
            End If

            'Importando partidas
            tablavtapart = sql.SQLTable("SELECT * FROM partvta WHERE venta = " & Drv("venta"), ConnectionString)
            Console.WriteLine("Importando partidas: " & tablavtapart.Rows.Count)
            ' Lets the Windows Forms message loop run during the long import, so the UI stays
            ' responsive.
            Application.DoEvents()
            For Each drw As DataRow In tablavtapart.Rows
                ' Each article on the line must exist remotely, and a missing one is created as a
                ' placeholder product with default classification values.
                productoremoto = sqlRemoto.SQLTable("SELECT articulo FROM prods WHERE articulo = '" & drw("articulo").ToString.Replace("'", "''") & "'", sqlRemoto.ConnectionString())
                Application.DoEvents()
                If productoremoto.Rows.Count = 0 Then
                    sqlRemoto.Reset()
                    sqlRemoto.CreateInsert("prods")
                    sqlRemoto.AddField("articulo", drw("articulo"))
                    sqlRemoto.AddField("descrip", drw("observ"))
                    sqlRemoto.AddField("precio1", drw("precio"))
                    ' Taxed lines get the IVA tax code and untaxed lines get SYS. For example, a
                    ' line with impuesto 16 is created as IVA and one with 0 as SYS.
                    If drw("impuesto") > 0 Then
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
                    ' The "hh" format is a 12-hour clock, so 15:05:07 is stored as "03:05:07".
                    sqlRemoto.AddField("usuhora", Now.ToString("hh:mm:ss"))
                    razon = sqlRemoto.Exec()
                    ' A failed product insert marks the sale as failed, but the remaining lines
                    ' are still attempted inside the same transaction.
                    If razon <> "Ok." Then
                        Console.WriteLine("Salvando producto " & razon)
                        Hayerror = True
                    End If
                End If
                ' Needed because the product insert above may have left its fields in the builder.
                sqlRemoto.Reset()
                ' Lines are matched by guid and puid after both are trimmed and upper-cased. The
                ' same normalized values are written below, so later runs find the rows this run
                ' created.
                tablapart = sqlRemoto.SQLTable("SELECT articulo FROM partvta WHERE guid = '" & Drv("guid").ToString.Trim.ToUpper().Replace("'", "''") & "' AND puid = '" & drw("puid").ToString.Trim.ToUpper().Replace("'", "''") & "'", sqlRemoto.ConnectionString())
                If tablapart.Rows.Count = 0 Then
                    sqlRemoto.CreateInsert("partvta")
                Else
                    sqlRemoto.CreateUpdate("partvta", "guid = '" & Drv("guid").ToString.Trim.ToUpper().Replace("'", "''") & "' AND puid = '" & drw("puid").ToString.Trim.ToUpper().Replace("'", "''") & "'")
                End If
                ' The line points at the remote sale key, which is either the new insert id or the
                ' existing remote venta, converted to a number.
                sqlRemoto.AddField("VENTA", gf.Val2(ventaid))
                sqlRemoto.AddField("TIPO_DOC", drw("tipo_doc").ToString)
                ' The reference number is taken from the parent sale rather than from the line.
                sqlRemoto.AddField("NO_REFEREN", Drv("no_referen"))
                sqlRemoto.AddField("ARTICULO", drw("articulo"))
                sqlRemoto.AddField("CANTIDAD", drw("cantidad"))
                sqlRemoto.AddField("PRECIO", drw("precio"))
                sqlRemoto.AddField("COSTO", drw("costo"))
                sqlRemoto.AddField("DESCUENTO", drw("descuento"))
                sqlRemoto.AddField("IMPUESTO", drw("impuesto"))
                sqlRemoto.AddField("OBSERV", drw("observ"))
                sqlRemoto.AddField("PARTIDA", drw("partida"))
                sqlRemoto.AddField("Usuario", drw("usuario"))
                sqlRemoto.AddField("UsuFecha", drw("usufecha"))
                sqlRemoto.AddField("UsuHora", drw("usuhora"))
                sqlRemoto.AddField("ALMACEN", drw("Almacen"))
                sqlRemoto.AddField("LISTA", drw("lista"))
                sqlRemoto.AddField("Clave", drw("clave"))
                sqlRemoto.AddField("PRCANTIDAD", drw("prcantidad"))
                sqlRemoto.AddField("PRDESCRIP", "" & drw("prdescrip"))
                sqlRemoto.AddField("estado", drw("estado"))
                sqlRemoto.AddField("PrecioBase", drw("PrecioBase"))
                If IsDBNull(drw("Autorizado")) Then
                    ' A line with no authorization timestamp is stamped with the current time.
                    sqlRemoto.AddField("Autorizado", Now)
                Else
                    sqlRemoto.AddField("Autorizado", drw("Autorizado"))
                End If
                sqlRemoto.AddField("Caja", drw("caja"))
                sqlRemoto.AddField("Devolucion", drw("Devolucion"))
                sqlRemoto.AddField("DevConf", drw("DevConf"))
                sqlRemoto.AddField("ID_entrada", drw("Id_entrada"))
                sqlRemoto.AddField("Invent", drw("invent"))
                If IsDBNull(drw("Importe")) Then
                    ' A null amount is stored as 0.
                    sqlRemoto.AddField("importe", 0)
                Else
                    sqlRemoto.AddField("importe", drw("Importe"))
                End If
                sqlRemoto.AddField("guid", Drv("guid").ToString.Trim.ToUpper())
                sqlRemoto.AddField("puid", drw("puid").ToString.Trim.ToUpper())
                razon = sqlRemoto.Exec()
                If razon <> "Ok." Then
                    ' Logs the failing SQL text together with the reply to help trace which line
                    ' was rejected.
                    Console.WriteLine("Salvando partidas " & razon & "-->" & sqlRemoto.SQL)
                    Hayerror = True
                End If
            Next

            ' The sale is marked exported locally only when every remote write for it succeeded.
            ' The remote commit runs only after that local flag is written, which keeps the sale
            ' out of the next run's selection; if the flag cannot be written, the remote writes
            ' are rolled back.
            If Not Hayerror Then
                razon = sql.SQLExec("UPDATE ventas SET exportado = 1 WHERE venta = " & Drv("venta"))
                If razon = "Ok." Then
                    sqlRemoto.SQLExec("COMMIT TRANSACTION trans1")
                    Console.WriteLine("Venta correctamente importada: " & Drv("venta"))
                Else
                    ' The remote writes succeeded, but the local flag could not be set, so they
                    ' are undone and the sale is retried on a later run.
                    sqlRemoto.SQLExec("ROLLBACK TRANSACTION trans1")
                End If
            Else
                ' Any failed sale, product or line write discards everything written remotely for
                ' this sale, and the local row stays unexported.
                sqlRemoto.SQLExec("ROLLBACK TRANSACTION trans1")
            End If

        Next
    End Sub


End Class
