''' <summary>
''' Sends inventory movement rows from the local movsinv table, in batches, to insertOrUpdate on
''' movsinvGlobo, and marks each sent row so later runs skip it. ConnectionString must be set before
''' Main runs. Main calls enviaKardexTabla and discards any exception in an empty Catch, so any
''' failure ends the run with no message. The routine reads settings from cfd_datos and makes sure
''' the marker column and index exist. It then takes up to 100 unsent rows and adds the user name
''' and movement type description to each. Finally it stamps each row 'Ok.' in statusazure2.
''' </summary>
Public Class MainClass
    Public ConnectionString As String = ""
    Public sql As New SQLCloud.SQLServerTools

    Public Sub Main()
        Try

            enviaKardexTabla()
        Catch ex As Exception

        End Try

    End Sub


    Sub enviaKardexTabla()
        Dim GlobalFunctionsLibrary As New SQLCloud.GlobalFunctions

        sql.SetConnection(ConnectionString)

        Dim dataconfiguration = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        ' The rfcAzure, areadenegocio and iddispositivo values stamped onto every row come from
        ' this table, and only Rows(0) is read, so with no rows the run stops here.
        If dataconfiguration.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim dataConfigGenerales = sql.SQLTable("SELECT * FROM econfig", ConnectionString)

        ' Rows with NULL in statusazure2 count as unsent. The index below supports the IS NULL
        ' filter in the batch query.
        sql.SQLExec("ALTER TABLE movsinv ADD statusazure2 nvarchar(3) NULL")
        sql.SQLExec("CREATE NONCLUSTERED INDEX movisnv_statusazure2 ON movsinv (statusazure2)")

        ' One batch per run: at most 100 rows, highest consec first, only from a fixed start date
        ' onward and only rows that have a GUID.
        Dim datakardex = sql.SQLTable("SELECT TOP 100 * FROM movsinv WHERE statusazure2 IS NULL AND f_movim >= '20170501' AND GUID IS NOT NULL ORDER BY consec DESC", ConnectionString)


        For Each row As DataRow In datakardex.Rows
            ' Single quotes are doubled before the value is put into the literal, so a value such
            ' as O'Neil becomes O''Neil. If no user matches, usuarionombre is left empty.
            Dim dataUsuario = sql.SQLTable("SELECT nombre FROM usuarios WHERE usuario = '" & Replace("" & row.Item("usuario"), "'", "''") & "'", ConnectionString)

            Dim fecha As Date = row.Item("f_movim")
            Dim renglon As New movsinvGlobo(fecha.ToString("yyyy-MM-dd"), row.Item("guid").ToString())
            renglon.rfc = dataconfiguration.Rows(0).Item("rfcAzure").ToString.Trim.ToUpper
            renglon.guid = row.Item("guid")
            renglon.sucursal = row.Item("sucursal")
            renglon.consec = row.Item("consec")
            renglon.operacion = row.Item("operacion")
            renglon.movimiento = row.Item("movimiento")
            renglon.ent_sal = row.Item("ent_sal")
            renglon.tipo_movim = row.Item("tipo_movim")
            renglon.no_referen = row.Item("no_referen")
            renglon.articulo = row.Item("articulo")
            renglon.descripcion = row.Item("descripcion")
            renglon.f_movim = fecha.ToString("yyyy-MM-dd")
            renglon.hora = row.Item("hora")
            renglon.cantidad = row.Item("cantidad")
            renglon.costo = row.Item("costo")
            ' The cost, stock, value, price and prcantidad columns pass through Val2 and
            ' FormatoDecimal. The other columns are assigned as read.
            renglon.costoPromedio = GlobalFunctionsLibrary.FormatoDecimal(GlobalFunctionsLibrary.Val2(row.Item("costoPromedio")))
            renglon.existencia = GlobalFunctionsLibrary.FormatoDecimal(GlobalFunctionsLibrary.Val2(row.Item("existencia")))
            renglon.valor = GlobalFunctionsLibrary.FormatoDecimal(GlobalFunctionsLibrary.Val2(row.Item("valor")))
            renglon.almacen = row.Item("almacen")
            renglon.exist_alm = row.Item("exist_alm")
            renglon.precio_vta = GlobalFunctionsLibrary.FormatoDecimal(GlobalFunctionsLibrary.Val2(row.Item("precio_vta")))
            renglon.por_costea = row.Item("por_costea")
            renglon.partida = row.Item("partida")
            renglon.cerrado = row.Item("cerrado")
            renglon.usuario = row.Item("usuario")
            renglon.usufecha = row.Item("usufecha")
            renglon.usuHora = "" & row.Item("usuHora")
            renglon.claveadd = "" & row.Item("claveadd")
            renglon.prcantidad = "" & GlobalFunctionsLibrary.FormatoDecimal(GlobalFunctionsLibrary.Val2(row.Item("prcantidad")))
            renglon.id_salida = row.Item("id_salida")
            renglon.id_entrada = row.Item("id_entrada")
            renglon.reordena = "" & row.Item("reordena")
            renglon.inicial = "" & row.Item("inicial")
            renglon.areadenegocio = "" & dataconfiguration.Rows(0).Item("areadenegocio")
            If dataUsuario.Rows.Count = 0 Then
                renglon.usuarionombre = ""
            Else
                renglon.usuarionombre = "" & dataUsuario.Rows(0).Item("nombre")
            End If
            Dim dataEtakardex = sql.SQLTable("SELECT * FROM tipominv WHERE TIPO_MOVIM = '" & Replace("" & row.Item("tipo_movim"), "'", "''") & "'", ConnectionString)
            If dataEtakardex.Rows.Count > 0 Then
                renglon.tipodescripcion = "" & dataEtakardex.Rows(0).Item("descrip")
            Else
                ' If tipominv has no matching code, the code TK still gets the description VENTA.
                ' Any other unknown code gets an empty description.
                If row.Item("tipo_movim") = "TK" Then
                    renglon.tipodescripcion = "VENTA"
                Else
                    renglon.tipodescripcion = ""
                End If

            End If
            renglon.dispositivo = "" & dataconfiguration.Rows(0).Item("iddispositivo")
            renglon.insertOrUpdate()
            ' The row is flagged only after insertOrUpdate returns. If that call throws, the run
            ' ends and this row stays NULL, so it is picked up again on the next run. consec is
            ' joined into the UPDATE without quotes. The console line shows what sql.Execute
            ' returned.
            Console.WriteLine("Importando Movsinv: " & sql.Execute("UPDATE movsinv SET statusazure2 = 'Ok.' WHERE consec = " & row.Item("consec") & ";") & ": " & row.Item("consec"))
        Next

    End Sub

End Class
