' Copies completed, unclosed sales that have not yet been exported from the local database to a
' remote one, together with their line items. Once the remote copy can be found, it marks each
' local sale as exported. It reads up to 100 sales, newest first, along with the first rows of
' cfd_datos and econfig, whose device, business area and branch values are stamped on every remote
' header. For each sale, it inserts the header and its lines inside one named remote transaction,
' but only when no remote row already has the same local sale number and guid. The shared
' sqlRemoto builder is driven in a fixed order for each row: Reset, then CreateInsert, then
' AddField calls, then CreateQuery with Execute_id for the header or Exec for a line. A second
' remote lookup, which also matches the business area, decides whether the local exported flag is
' set, so a sale that was already present remotely still gets marked.
Partial Public Class MainClass
    Public Sub RecibeVentaDeSucursalOld()
        Dim sRes, sVenta As String, lRecovery As Boolean
        Dim oRsVenta As Object
        Dim oRsPartidas As Object
        Dim oRsTemp As Object
        Dim rsTemp As Object
        Dim rsUsuario As Object, rsCfd As Object, rsConfig As Object

        sVenta = ""
        sRes = ""
        lRecovery = False
        Console.WriteLine("Ventas de la sucursal ")

        oRsVenta = sql.SQLTable("SELECT TOP 100 * FROM ventas WHERE exportado = 0 And estado = 'CO' AND cierre = 0 ORDER BY f_emision DESC", ConnectionString)

        sqlRemoto.SQLExec("ALTER TABLE ventas ADD dispositivo NVARCHAR(50)")

        '*** Para cada venta, datos generales
        '
        rsCfd = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        rsConfig = sql.SQLTable("SELECT * FROM econfig", ConnectionString)

        ' Without a cfd_datos row there is no device or business area to stamp, so no sale is sent
        ' in this call.
        If rsCfd.Rows.Count = 0 Then
            Exit Sub
        End If

        For Each rsVenta As DataRow In oRsVenta.Rows

            '*** Crear el registro para la venta
            '
            rsTemp = sqlRemoto.SQLTable("SELECT venta FROM ventas WHERE ventasuc = " & rsVenta.Item("venta") & " AND guid = '" & Replace("" & rsVenta.Item("guid"), "'", "''") & "'", sqlRemoto.ConnectionString())
            If rsTemp.Rows.Count = 0 Then
                ' The header and its line items are written in one remote transaction.
                sqlRemoto.SQLExec("BEGIN TRANSACTION trans1")
                ' Cleared for each sale, so that a failed line from an earlier sale does not cause
                ' this one to be rolled back.
                lRecovery = False
                ' Starts a fresh insert for the header; the same builder is reset again before
                ' each line insert.
                sqlRemoto.Reset()
                sqlRemoto.CreateInsert("ventas")
                sqlRemoto.AddField("OCUPADO", rsVenta.Item("Ocupado"))
                sqlRemoto.AddField("TIPO_DOC", rsVenta.Item("Tipo_doc"))
                sqlRemoto.AddField("NO_REFEREN", rsVenta.Item("no_referen"))
                sqlRemoto.AddField("F_EMISION", rsVenta.Item("f_emision"))
                sqlRemoto.AddField("F_VENC", rsVenta.Item("f_venc"))
                sqlRemoto.AddField("CLIENTE", rsVenta.Item("cliente"))
                sqlRemoto.AddField("VEND", rsVenta.Item("vend"))
                sqlRemoto.AddField("IMPORTE", rsVenta.Item("Importe"))
                sqlRemoto.AddField("DESCUENTO", rsVenta.Item("Descuento"))
                sqlRemoto.AddField("IMPUESTO", rsVenta.Item("Impuesto"))
                sqlRemoto.AddField("PRECIO", rsVenta.Item("Precio"))
                sqlRemoto.AddField("COSTO", rsVenta.Item("Costo"))
                sqlRemoto.AddField("ALMACEN", rsVenta.Item("Almacen"))
                sqlRemoto.AddField("ESTADO", rsVenta.Item("Estado"))
                sqlRemoto.AddField("OBSERV", "" & rsVenta.Item("Observ"))
                sqlRemoto.AddField("TIPO_CAM", rsVenta.Item("tipo_cam"))
                sqlRemoto.AddField("MONEDA", rsVenta.Item("Moneda"))
                sqlRemoto.AddField("DESC1", rsVenta.Item("Desc1"))
                sqlRemoto.AddField("DESC2", rsVenta.Item("Desc2"))
                sqlRemoto.AddField("DESC3", rsVenta.Item("Desc3"))
                sqlRemoto.AddField("DESC4", rsVenta.Item("Desc4"))
                sqlRemoto.AddField("DESC5", rsVenta.Item("Desc5"))
                sqlRemoto.AddField("DATOS", rsVenta.Item("Datos"))
                sqlRemoto.AddField("ENFAC", rsVenta.Item("Enfac"))

                ' Nullable header columns get defaults: VENTAREF, COBRANZA, VentaOrigen and
                ' OrigenDev become 0, DESGLOSE and AUTO become 1, and PEDCLI becomes empty.
                ' Elsewhere, concatenating "" with a field such as Observ or Pemb turns DBNull
                ' into an empty string.
                If IsDBNull(rsVenta.Item("Ventaref")) Then
                    sqlRemoto.AddField("VENTAREF", 0)
                Else
                    sqlRemoto.AddField("VENTAREF", rsVenta.Item("Ventaref"))
                End If
                sqlRemoto.AddField("CIERRE", rsVenta.Item("Cierre"))
                If IsDBNull(rsVenta.Item("Desglose")) Then
                    sqlRemoto.AddField("DESGLOSE", 1)
                Else
                    sqlRemoto.AddField("DESGLOSE", rsVenta.Item("Desglose"))
                End If
                If IsDBNull(rsVenta.Item("Cobranza")) Then
                    sqlRemoto.AddField("COBRANZA", 0)
                Else
                    sqlRemoto.AddField("COBRANZA", rsVenta.Item("Cobranza"))
                End If
                sqlRemoto.AddField("USUARIO", rsVenta.Item("Usuario"))
                sqlRemoto.AddField("USUFECHA", rsVenta.Item("Usufecha"))
                sqlRemoto.AddField("USUHORA", rsVenta.Item("Usuhora"))
                If IsDBNull(rsVenta.Item("Auto")) Then
                    sqlRemoto.AddField("AUTO", 1)
                Else
                    sqlRemoto.AddField("AUTO", rsVenta.Item("Auto"))
                End If
                sqlRemoto.AddField("Relacion", rsVenta.Item("Relacion"))
                If IsDBNull(rsVenta.Item("Pedcli")) Then
                    sqlRemoto.AddField("PEDCLI", "")
                Else
                    sqlRemoto.AddField("PEDCLI", rsVenta.Item("Pedcli"))
                End If

                sqlRemoto.AddField("PEMB", "" & rsVenta.Item("Pemb"))
                sqlRemoto.AddField("DATEMB", "" & rsVenta.Item("Datemb"))
                sqlRemoto.AddField("AplicarDes", rsVenta.Item("AplicarDes"))
                sqlRemoto.AddField("TipoVenta", rsVenta.Item("TipoVenta"))
                ' The remote copy starts as not exported, independent of the local flag.
                sqlRemoto.AddField("Exportado", 0)
                ' Stores the first econfig branch trimmed, while sucremota below gets the same
                ' value untrimmed.
                sqlRemoto.AddField("SUCURSAL", rsConfig.Rows(0)("Sucursal").ToString().Trim)
                sqlRemoto.AddField("VentaSuc", rsVenta.Item("Venta"))
                sqlRemoto.AddField("Pago1", rsVenta.Item("Pago1"))
                sqlRemoto.AddField("Pago2", rsVenta.Item("Pago2"))
                sqlRemoto.AddField("Concepto1", rsVenta.Item("Concepto1"))
                sqlRemoto.AddField("Concepto2", rsVenta.Item("Concepto2"))
                sqlRemoto.AddField("Pago3", rsVenta.Item("Pago3"))
                sqlRemoto.AddField("Concepto3", rsVenta.Item("Concepto3"))
                sqlRemoto.AddField("Comision", rsVenta.Item("Comision"))
                If IsDBNull(rsVenta.Item("VentaOrigen")) Then
                    sqlRemoto.AddField("VentaOrigen", 0)
                Else
                    sqlRemoto.AddField("VentaOrigen", rsVenta.Item("VentaOrigen"))
                End If
                sqlRemoto.AddField("Diario", "" & rsVenta.Item("Diario"))
                sqlRemoto.AddField("Caja", rsVenta.Item("Caja"))
                If IsDBNull(rsVenta.Item("Origendev")) Then
                    sqlRemoto.AddField("OrigenDev", 0)
                Else
                    sqlRemoto.AddField("OrigenDev", rsVenta.Item("Origendev"))
                End If
                sqlRemoto.AddField("Corte", rsVenta.Item("Corte"))
                sqlRemoto.AddField("Impreso", "" & rsVenta.Item("Impreso"))
                sqlRemoto.AddField("BANCO", "" & rsVenta.Item("Banco"))
                sqlRemoto.AddField("NumeroCheque", "" & rsVenta.Item("Numerocheque"))
                sqlRemoto.AddField("estacion", rsVenta.Item("Estacion"))
                sqlRemoto.AddField("interes", rsVenta.Item("Interes"))
                sqlRemoto.AddField("redondeo", rsVenta.Item("Redondeo"))
                ' The next fields carry the branch origin: sucremota and ventaremota repeat the
                ' branch and the local sale number. serieDocumento joins the trimmed branch and
                ' series with " : ", so branch "05" and series "A" give "05 : A".
                sqlRemoto.AddField("Ticket", rsVenta.Item("Ticket"))

                ' ** lleva el dato de la sucursal remota
                '
                sqlRemoto.AddField("sucremota", rsConfig.Rows(0)("sucursal"))
                ' ** FIN ***

                ' ** lleva el dato de la venta remota
                '
                sqlRemoto.AddField("ventaremota", rsVenta.Item("venta"))
                ' ** FIN ***

                sqlRemoto.AddField("serieDocumento", rsConfig.Rows(0)("sucursal").ToString().Trim & " : " & rsVenta.Item("serieDocumento").ToString().Trim)

                ' Together with VentaSuc, the guid is the key that both remote lookups use to find
                ' this sale.
                sqlRemoto.AddField("guid", rsVenta.Item("guid"))  ' ----> AGREGAR GUID REMOTO ********

                sqlRemoto.AddField("dispositivo", rsCfd.Rows(0)("iddispositivo"))
                sqlRemoto.AddField("areadenegocio", rsCfd.Rows(0)("areadenegocio"))

                ' Looks up the display name in local usuarios. When no user matches, the user code
                ' itself is stored as usuarionombre.
                rsUsuario = sql.SQLTable("SELECT nombre FROM usuarios WHERE usuario = '" & Replace("" & rsVenta.Item("Usuario"), "'", "''") & "'", ConnectionString)
                If rsUsuario.Rows.Count > 0 Then
                    sqlRemoto.AddField("usuarionombre", rsUsuario.Rows(0)("nombre"))
                Else
                    sqlRemoto.AddField("usuarionombre", rsVenta.Item("Usuario"))
                End If

                sqlRemoto.CreateQuery()
                oRsTemp = sqlRemoto.Execute_id(sqlRemoto.SQL())

                ' Execute_id answers "Ok." followed by the new server id, e.g. "Ok.1234" gives
                ' "1234". On any other answer the sale is left unexported, without lines, for a
                ' later run.
                sVenta = 0
                If oRsTemp.Substring(0, 3) = "Ok." Then
                    ' Keeps the remote id as text; each line stores it through gf.Val2 as VENTA,
                    ' which ties the lines to the new remote header rather than to the local sale
                    ' number.
                    sVenta = oRsTemp.Substring(3)
                Else
                    Console.WriteLine("Salvando venta " & oRsTemp)
                    sqlRemoto.SQLExec("ROLLBACK TRANSACTION trans1")
                    Continue For
                End If

                '*** Cargando partidas
                oRsPartidas = sql.SQLTable("SELECT * FROM partvta WHERE venta = " & rsVenta.Item("venta"), ConnectionString)
                Console.WriteLine("Importando partidas: " & oRsPartidas.Rows.Count)
                For Each rsPart As DataRow In oRsPartidas.Rows
                    ' Lets Windows Forms process pending messages between line inserts of a large
                    ' sale.
                    System.Windows.Forms.Application.DoEvents()

                    ' ** Para cuando se re_ejecuta la venta
                    '
                    sqlRemoto.Reset()
                    sqlRemoto.CreateInsert("partvta")
                    sqlRemoto.AddField("VENTA", gf.Val2(sVenta))
                    sqlRemoto.AddField("TIPO_DOC", rsPart.Item("tipo_doc").ToString())
                    ' NO_REFEREN is taken from the header row, so every line shares the sale's
                    ' reference.
                    sqlRemoto.AddField("NO_REFEREN", rsVenta.Item("no_referen"))
                    sqlRemoto.AddField("ARTICULO", rsPart.Item("articulo"))
                    sqlRemoto.AddField("CANTIDAD", rsPart.Item("cantidad"))
                    sqlRemoto.AddField("PRECIO", rsPart.Item("precio"))
                    sqlRemoto.AddField("COSTO", rsPart.Item("costo"))
                    sqlRemoto.AddField("DESCUENTO", rsPart.Item("descuento"))
                    sqlRemoto.AddField("IMPUESTO", rsPart.Item("impuesto"))
                    sqlRemoto.AddField("OBSERV", rsPart.Item("observ"))
                    sqlRemoto.AddField("PARTIDA", rsPart.Item("partida"))
                    sqlRemoto.AddField("Usuario", rsPart.Item("usuario"))
                    sqlRemoto.AddField("UsuFecha", rsPart.Item("usufecha"))
                    sqlRemoto.AddField("UsuHora", rsPart.Item("usuhora"))
                    sqlRemoto.AddField("ALMACEN", rsPart.Item("Almacen"))
                    sqlRemoto.AddField("LISTA", rsPart.Item("lista"))
                    sqlRemoto.AddField("Clave", rsPart.Item("clave"))
                    sqlRemoto.AddField("PRCANTIDAD", rsPart.Item("prcantidad"))
                    sqlRemoto.AddField("PRDESCRIP", "" & rsPart.Item("prdescrip"))
                    sqlRemoto.AddField("estado", rsPart.Item("estado"))
                    sqlRemoto.AddField("PrecioBase", rsPart.Item("PrecioBase"))
                    ' A missing authorization time is filled with the current time, and a missing
                    ' importe below becomes 0.
                    If IsDBNull(rsPart.Item("Autorizado")) Then
                        sqlRemoto.AddField("Autorizado", Now())
                    Else
                        sqlRemoto.AddField("Autorizado", rsPart.Item("Autorizado"))
                    End If
                    sqlRemoto.AddField("Caja", rsPart.Item("caja"))
                    sqlRemoto.AddField("Devolucion", rsPart.Item("Devolucion"))
                    sqlRemoto.AddField("DevConf", rsPart.Item("DevConf"))
                    sqlRemoto.AddField("ID_entrada", rsPart.Item("Id_entrada"))
                    sqlRemoto.AddField("Invent", rsPart.Item("invent"))
                    If IsDBNull(rsPart.Item("Importe")) Then
                        sqlRemoto.AddField("importe", 0)
                    Else
                        sqlRemoto.AddField("importe", rsPart.Item("Importe"))
                    End If

                    ' Each line carries the header's guid plus its own puid.
                    sqlRemoto.AddField("guid", rsVenta.Item("guid"))
                    sqlRemoto.AddField("puid", rsPart.Item("puid"))

                    ' Success is exactly the text "Ok."; any other answer is treated as a failure.
                    sRes = sqlRemoto.Exec()
                    ' A failed line is logged and the remaining lines still run; the whole sale
                    ' is then undone remotely, so it stays unexported and is sent whole later.
                    If sRes <> "Ok." Then
                        Console.WriteLine("Salvando partidas " & sRes & "-->" & sqlRemoto.SQL())
                        lRecovery = True
                    End If
                Next
                ' Rolling back and continuing skips the export check, so the sale is sent again
                ' with all its lines on a later call.
                If lRecovery Then
                    sqlRemoto.SQLExec("ROLLBACK TRANSACTION trans1")
                    Continue For
                End If
                ' Reached only when every line returned "Ok.", so the header is never committed
                ' with a partial set of lines.
                sqlRemoto.SQLExec("COMMIT TRANSACTION trans1")
            End If

            rsTemp = sqlRemoto.SQLTable("SELECT venta FROM ventas WHERE ventasuc = " & rsVenta.Item("venta") & " AND guid = '" & Replace("" & rsVenta.Item("guid"), "'", "''") & "' AND areadenegocio = '" & Replace("" & rsCfd.Rows(0)("areadenegocio"), "'", "''") & "'", sqlRemoto.ConnectionString())
            If rsTemp.Rows.Count > 0 Then
                ' The message is printed after the update whatever sRes holds.
                sRes = sql.SQLExec("UPDATE ventas SET exportado = 1 WHERE venta = " & rsVenta.Item("venta"))
                Console.WriteLine("Venta correctamente importada: " & rsVenta.Item("venta"))
            End If

        Next

        ' Nothing is returned; the results show only in console messages and in the local
        ' exportado flags.
        Exit Sub

    End Sub


End Class
