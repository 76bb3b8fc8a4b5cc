Imports System.Threading
Imports System.Windows.Forms

Public Class Part020Tests
    ''' <summary>Runs a process while a watcher closes the message boxes it shows; answers their captions.</summary>
    Private Shared Function CerrandoMensajes(accion As Action) As List(Of String)
        ' Each caption is kept once, in the order first seen.
        Dim titulos As New List(Of String)
        Dim fin As New ManualResetEvent(False)
        Dim vigia As New Thread(Sub()
                                    ' Wakes every 200 ms until fin is set.
                                    Do Until fin.WaitOne(200)
                                        ' Works on a copy, so forms closing meanwhile do not
                                        ' change the collection being walked.
                                        For Each f In Application.OpenForms.Cast(Of Form).ToArray()
                                            SyncLock titulos
                                                If Not titulos.Contains(f.Text) Then titulos.Add(f.Text)
                                            End SyncLock
                                            ' Close is posted to the form's own thread with
                                            ' BeginInvoke rather than called from the watcher.
                                            f.BeginInvoke(New Action(AddressOf f.Close))
                                        Next
                                    Loop
                                End Sub)
        vigia.Start()
        Try
            accion()
        Finally
            fin.Set()
            vigia.Join()
        End Try
        Return titulos
    End Function

    <Fact>
    Public Sub TransferGoesThroughTheCloudIntoTheOtherDeviceAndItsEntryComesBack()
        ' The account array holds the rfc, user and password at 0, 1 and 2, as the cfd_datos rows
        ' use them.
        Dim cuenta = NuevaCuenta()
        Dim nube = Sesion(cuenta)
        Assert.Equal("Ok.", nube.SQLExec("INSERT INTO dispositivos (dispositivo, nombre) VALUES ('DISP-A', 'Almacen Central'), ('DISP-B', 'Sucursal Norte')"))
        Dim origen = NuevaBase(), destino = NuevaBase()
        For Each b In {New With {.cs = origen, .disp = "DISP-A", .alm = 1}, New With {.cs = destino, .disp = "DISP-B", .alm = 2}}
            ' The origin is DISP-A with warehouse 1 and the destination is DISP-B with warehouse
            ' 2.
            Inserta(b.cs, "cfd_datos", "usuarioAzure", cuenta(1), "passwordazure", cuenta(2), "rfcAzure", cuenta(0), "iddispositivo", b.disp, "almacen", b.alm)
        Next
        ' sincronizado 0 with traspasoNube 1 marks the exit for sending; its sucursal names the
        ' receiving device.
        Dim salida = Inserta(origen, "salidas", "GUIDSalida", "G-SALIDA-1", "estado", "CO", "sincronizado", 0, "traspasoNube", 1, "f_emision", New Date(2017, 3, 1),
                             "importe", 30D, "costo", 30D, "almacen", 1, "observ", "", "datos", "", "usuario", "SUP", "usufecha", New Date(2017, 3, 1),
                             "usuhora", "10:00:00", "sucursal", "DISP-B", "folio", 5, "estacion", "ESTACION01")
        Inserta(origen, "salpart", "salida", CInt(salida), "articulo", "A1", "cantidad", 3D, "precio", 10D, "costo", 10D, "observ", "Agua", "id_salida", 1,
                "prcantidad", 1D, "prdescrip", "", "claveadd", "")
        ' The destination already holds 2 of A1 at cost 4.
        Inserta(destino, "prods", "articulo", "A1", "descrip", "Agua", "invent", 1, "kit", 0, "existencia", 2D, "costo", 4D)
        Inserta(destino, "tipominv", "tipo_movim", "T+", "descrip", "TRASPASO", "afectacosto", 1)

        ' Out: the transfer and its lines go up, complete; the exit is marked.
        Assert.Equal("", Ejecuta("ENVIATRASPASOS", origen))
        ' Sending sets sincronizado to 1.
        Assert.Equal(1, CInt(Tabla(origen, "SELECT sincronizado FROM salidas").Rows(0)(0)))
        Dim t = nube.SQLSelectAsDataTable("SELECT * FROM traspasos")
        Assert.Equal({"DISP-A", "DISP-B", "G-SALIDA-1"}, {t.Rows(0)("sucursalOrigen"), t.Rows(0)("sucursal"), t.Rows(0)("GUIDsalida")})
        ' The cloud keeps the issue date as the number yyyymmdd, here 20170301.
        Assert.Equal({1L, 0L, 20170301L}, {CLng(t.Rows(0)("completo")), CLng(t.Rows(0)("descargado")), CLng(t.Rows(0)("f_emision"))})
        Assert.Equal(3D, CDec(nube.SQLSelectAsDataTable("SELECT cantidad FROM partidastraspasos WHERE idTraspaso = " & t.Rows(0)("id")).Rows(0)(0)))

        ' In: the other device books the entry in its warehouse with stock, average cost and kardex, and tells.
        Dim avisos = CerrandoMensajes(Sub() Assert.Equal("", Ejecuta("RECIBETRASPASOS", destino)))
        ' The only message shown is captioned "Traspaso!!!".
        Assert.Equal({"Traspaso!!!"}, avisos)
        Dim entrada = Tabla(destino, "SELECT * FROM entradas").Rows(0)
        ' Origin and destination match the first four letters of the two devices' names.
        Assert.Equal({"T+", "CO", "G-SALIDA-1", "Alma", "Sucu"}, {entrada("tipo_doc"), entrada("estado"), entrada("identificador"), entrada("origen"), entrada("destino")})
        Dim partida = Tabla(destino, "SELECT * FROM entpart").Rows(0)
        Assert.Equal({"A1", 3D, entrada("entrada")}, {partida("articulo"), CDec(partida("cantidad")), partida("entrada")})
        ' Cost becomes the weighted average 38 / 5 = 7.6, and costo_u the transfer price of 10.
        Dim prod = Tabla(destino, "SELECT existencia, costo, costo_u FROM prods").Rows(0)
        ' (2 x 4 + 3 x 10) / 5
        Assert.Equal({5D, 7.6D, 10D}, {CDec(prod(0)), CDec(prod(1)), CDec(prod(2))})
        ' Warehouse 2 holds only the 3 that arrived.
        Assert.Equal(3D, CDec(Tabla(destino, "SELECT existencia FROM existenciaalmacen WHERE almacen = 2 AND articulo = 'A1'").Rows(0)(0)))
        Assert.Equal({"A1", "T+"}, Tabla(destino, "SELECT articulo, tipo_movim FROM movsinv").Rows(0).ItemArray)
        t = nube.SQLSelectAsDataTable("SELECT descargado, entSucursal FROM traspasos")
        ' The cloud row is marked downloaded and holds the local entry number.
        Assert.Equal({1L, CLng(entrada("entrada"))}, {CLng(t.Rows(0)(0)), CLng(t.Rows(0)(1))})

        ' Back: the sender keeps the number of the entry, also of transfers past the twentieth booked.
        For n = 1 To 20
            ' Twenty more synced exits, each matched in the cloud by a downloaded row with
            ' entSucursal 101 to 120.
            Dim otra = Inserta(origen, "salidas", "estado", "CO", "sincronizado", 1, "traspasoNube", 1, "entsuc", 0)
            Assert.Equal("Ok.", nube.SQLExec("INSERT INTO traspasos (sucursalOrigen, salida, descargado, entSucursal) VALUES ('DISP-A', " & otra & ", 1, " & (100 + n) & ")"))
        Next
        Assert.Equal("", Ejecuta("ENVIATRASPASOS", origen))
        Assert.Equal(CInt(entrada("entrada")), CInt(Tabla(origen, "SELECT entsuc FROM salidas").Rows(0)(0)))
        ' 120 is the twentieth extra row, so rows beyond the twentieth come back as well.
        Assert.Equal(120, CInt(Tabla(origen, "SELECT MAX(entsuc) FROM salidas").Rows(0)(0)))
    End Sub

    ''' <summary>Device DISP-B (product A1) and, in the cloud, a complete transfer to it of 3 of each article given; answers its database.</summary>
    Private Shared Function Destino(nube As SQLCloud.SQLCloud, cuenta As String(), ParamArray articulos() As String) As String
        Assert.Equal("Ok.", nube.SQLExec("INSERT INTO dispositivos (dispositivo, nombre) VALUES ('DISP-A', 'Almacen Central'), ('DISP-B', 'Sucursal Norte')"))
        ' Its result is not asserted, unlike the other statements.
        nube.SQLExec("ALTER TABLE traspasos ADD COLUMN completo NUMERIC")
        ' Transfer 1 is complete and not yet downloaded.
        Assert.Equal("Ok.", nube.SQLExec("INSERT INTO traspasos (id, sucursalOrigen, sucursal, salida, folio, descargado, completo, GUIDsalida, f_emision) VALUES (1, 'DISP-A', 'DISP-B', 7, 1, 0, 1, 'G-7', 20170301)"))
        For Each a In articulos
            Assert.Equal("Ok.", nube.SQLExec("INSERT INTO partidastraspasos (idTraspaso, articulo, cantidad, precio) VALUES (1, '" & a & "', 3, 10)"))
        Next
        Dim cs = NuevaBase()
        Inserta(cs, "cfd_datos", "usuarioAzure", cuenta(1), "passwordazure", cuenta(2), "rfcAzure", cuenta(0), "iddispositivo", "DISP-B", "almacen", 1)
        ' Only A1 exists locally, with no stock and cost 10.
        Inserta(cs, "prods", "articulo", "A1", "descrip", "Agua", "invent", 1, "kit", 0, "existencia", 0D, "costo", 10D)
        Inserta(cs, "tipominv", "tipo_movim", "T+", "descrip", "TRASPASO", "afectacosto", 1)
        Return cs
    End Function

    <Fact>
    Public Sub ATransferTheCloudDidNotTakeAsBookedIsBookedOnceOnTheNextRun()
        Dim cuenta = NuevaCuenta()
        Dim nube = Sesion(cuenta)
        Dim cs = Destino(nube, cuenta, "A1")
        ' Every update to traspasos aborts, so the device cannot mark the transfer downloaded.
        Assert.Equal("Ok.", nube.SQLExec("CREATE TRIGGER sin_servicio BEFORE UPDATE ON traspasos BEGIN SELECT RAISE(ABORT, 'sin servicio'); END"))
        ' The first run books the entry but leaves the cloud row undownloaded; the second run,
        ' after the trigger is dropped, must not book it again.
        CerrandoMensajes(Sub() Ejecuta("RECIBETRASPASOS", cs))
        Assert.Equal("Ok.", nube.SQLExec("DROP TRIGGER sin_servicio"))
        CerrandoMensajes(Sub() Ejecuta("RECIBETRASPASOS", cs))
        Assert.Equal({"CO"}, Tabla(cs, "SELECT estado FROM entradas").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
        Assert.Equal(1, Tabla(cs, "SELECT * FROM entpart").Rows.Count)
        ' Stock is 3, not 6.
        Assert.Equal(3D, CDec(Tabla(cs, "SELECT existencia FROM prods").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub AnEntryWithAProductMissingHereStaysPending()
        Dim cuenta = NuevaCuenta()
        ' NOEXISTE is not in prods here.
        Dim cs = Destino(Sesion(cuenta), cuenta, "NOEXISTE", "A1")
        CerrandoMensajes(Sub() Ejecuta("RECIBETRASPASOS", cs))
        Assert.Equal("PE", Tabla(cs, "SELECT estado FROM entradas").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub AKitWithASubKitIsAssembledInTheWarehouseItLeaves()
        Dim cs = NuevaBase()
        ' K = 1 sub-kit S; S (made 2 at a time) = 4 sub-kits T + 6 Q; T = 1 R.
        For Each p In {"K", "S", "T", "Q", "R"}
            ' K, S and T are kits, and only K is assembled in line.
            Inserta(cs, "prods", "articulo", p, "descrip", p, "invent", 1, "kit", If("KST".Contains(p), 1, 0), "ensambladoenlinea", If(p = "K", 1, 0), "existencia", 0D, "costo", 1D)
        Next
        For Each c In {New With {.kit = "K", .min = 1D}, New With {.kit = "S", .min = 2D}, New With {.kit = "T", .min = 1D}}
            ' minimo is the batch a kit is made in: S two at a time, K and T one.
            Inserta(cs, "componen", "articulo", c.kit, "minimo", c.min)
        Next
        For Each c In {New With {.kit = "K", .parte = "S", .cant = 1D}, New With {.kit = "S", .parte = "T", .cant = 4D}, New With {.kit = "S", .parte = "Q", .cant = 6D}, New With {.kit = "T", .parte = "R", .cant = 1D}}
            Inserta(cs, "comppart", "articulo", c.kit, "componente", c.parte, "cantidad", c.cant)
        Next
        ' Part 020 is created and used late-bound.
        Dim proceso As Object = Activator.CreateInstance(Parte("020_part"))
        proceso.ConnectionString = cs
        ' The call answers True; one S uses 4 / 2 = 2 T and 6 / 2 = 3 Q, and the 2 T use 2 R.
        Assert.True(proceso.AfectaInventario("S", False, 10D, 0D, "K", 1D, 1, "VE", "VE", "1", Now, 0, 0, "", 1D, 2))
        ' Made and used in warehouse 2: 1 S and 2 T; taken from it: 3 Q and 2 R.
        Assert.Equal({"K 2 0", "Q 2 -3", "R 2 -2", "S 2 0", "T 2 0"}, Tabla(cs, "SELECT articulo, almacen, existencia FROM existenciaalmacen ORDER BY articulo").Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1) & " " & CInt(r(2))))
        ' Only the components taken (Q, R and T) are written as exit lines.
        Assert.Equal({"Q 3", "R 2", "T 2"}, Tabla(cs, "SELECT articulo, cantidad FROM salpart ORDER BY articulo").Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & CInt(r(1))))
    End Sub
End Class
