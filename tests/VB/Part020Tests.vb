Imports System.Threading
Imports System.Windows.Forms

Public Class Part020Tests
    ''' <summary>Runs a process while a watcher closes the message boxes it shows; answers their captions.</summary>
    Private Shared Function CerrandoMensajes(accion As Action) As List(Of String)
        Dim titulos As New List(Of String)
        Dim fin As New ManualResetEvent(False)
        Dim vigia As New Thread(Sub()
                                    Do Until fin.WaitOne(200)
                                        For Each f In Application.OpenForms.Cast(Of Form).ToArray()
                                            SyncLock titulos
                                                If Not titulos.Contains(f.Text) Then titulos.Add(f.Text)
                                            End SyncLock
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
        Dim cuenta = NuevaCuenta()
        Dim nube = Sesion(cuenta)
        Assert.Equal("Ok.", nube.SQLExec("INSERT INTO dispositivos (dispositivo, nombre) VALUES ('DISP-A', 'Almacen Central'), ('DISP-B', 'Sucursal Norte')"))
        Dim origen = NuevaBase(), destino = NuevaBase()
        For Each b In {New With {.cs = origen, .disp = "DISP-A"}, New With {.cs = destino, .disp = "DISP-B"}}
            Inserta(b.cs, "cfd_datos", "usuarioAzure", cuenta(1), "passwordazure", cuenta(2), "rfcAzure", cuenta(0), "iddispositivo", b.disp, "almacen", 1)
        Next
        Dim salida = Inserta(origen, "salidas", "GUIDSalida", "G-SALIDA-1", "estado", "CO", "sincronizado", 0, "traspasoNube", 1, "f_emision", New Date(2017, 3, 1),
                             "importe", 30D, "costo", 30D, "almacen", 1, "observ", "", "datos", "", "usuario", "SUP", "usufecha", New Date(2017, 3, 1),
                             "usuhora", "10:00:00", "sucursal", "DISP-B", "folio", 5, "estacion", "ESTACION01")
        Inserta(origen, "salpart", "salida", CInt(salida), "articulo", "A1", "cantidad", 3D, "precio", 10D, "costo", 10D, "observ", "Agua", "id_salida", 1,
                "prcantidad", 1D, "prdescrip", "", "claveadd", "")
        Inserta(destino, "prods", "articulo", "A1", "descrip", "Agua", "invent", 1, "kit", 0, "existencia", 2D, "costo", 4D)
        Inserta(destino, "tipominv", "tipo_movim", "T+", "descrip", "TRASPASO", "afectacosto", 1)

        ' Out: the transfer and its lines go up, complete; the exit is marked.
        Assert.Equal("", Ejecuta("ENVIATRASPASOS", origen))
        Assert.Equal(1, CInt(Tabla(origen, "SELECT sincronizado FROM salidas").Rows(0)(0)))
        Dim t = nube.SQLSelectAsDataTable("SELECT * FROM traspasos")
        Assert.Equal({"DISP-A", "DISP-B", "G-SALIDA-1"}, {t.Rows(0)("sucursalOrigen"), t.Rows(0)("sucursal"), t.Rows(0)("GUIDsalida")})
        Assert.Equal({1L, 0L, 20170301L}, {CLng(t.Rows(0)("completo")), CLng(t.Rows(0)("descargado")), CLng(t.Rows(0)("f_emision"))})
        Assert.Equal(3D, CDec(nube.SQLSelectAsDataTable("SELECT cantidad FROM partidastraspasos WHERE idTraspaso = " & t.Rows(0)("id")).Rows(0)(0)))

        ' In: the other device books the entry with stock, average cost and kardex, and tells.
        Dim avisos = CerrandoMensajes(Sub() Assert.Equal("", Ejecuta("RECIBETRASPASOS", destino)))
        Assert.Equal({"Traspaso!!!"}, avisos)
        Dim entrada = Tabla(destino, "SELECT * FROM entradas").Rows(0)
        Assert.Equal({"T+", "CO", "G-SALIDA-1", "Alma", "Sucu"}, {entrada("tipo_doc"), entrada("estado"), entrada("identificador"), entrada("origen"), entrada("destino")})
        Dim partida = Tabla(destino, "SELECT * FROM entpart").Rows(0)
        Assert.Equal({"A1", 3D, entrada("entrada")}, {partida("articulo"), CDec(partida("cantidad")), partida("entrada")})
        Dim prod = Tabla(destino, "SELECT existencia, costo, costo_u FROM prods").Rows(0)
        ' (2 x 4 + 3 x 10) / 5
        Assert.Equal({5D, 7.6D, 10D}, {CDec(prod(0)), CDec(prod(1)), CDec(prod(2))})
        Assert.Equal(3D, CDec(Tabla(destino, "SELECT existencia FROM existenciaalmacen WHERE almacen = 1 AND articulo = 'A1'").Rows(0)(0)))
        Assert.Equal({"A1", "T+"}, Tabla(destino, "SELECT articulo, tipo_movim FROM movsinv").Rows(0).ItemArray)
        t = nube.SQLSelectAsDataTable("SELECT descargado, entSucursal FROM traspasos")
        Assert.Equal({1L, CLng(entrada("entrada"))}, {CLng(t.Rows(0)(0)), CLng(t.Rows(0)(1))})

        ' Back: the sender keeps the number of the entry.
        Assert.Equal("", Ejecuta("ENVIATRASPASOS", origen))
        Assert.Equal(CInt(entrada("entrada")), CInt(Tabla(origen, "SELECT entsuc FROM salidas").Rows(0)(0)))
    End Sub
End Class
