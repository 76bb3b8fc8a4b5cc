Imports System.Windows.Forms

''' <summary>036: the head-office branch monitor (fingerprint users, cloud reports), on a head office and branches the tests fill.</summary>
Public Class Part036Tests
    Inherits PruebaDeOficina

    ''' <summary>
    ''' The base class receives the head office's password and provides oficina, nube and forma for
    ''' these tests.
    ''' </summary>
    Public Sub New()
        MyBase.New("<password>")
    End Sub

    <Fact>
    Public Sub ActualizarComparesEachBranchWithTheCloudAndColoursItsRow()
        Dim hoy = Today.ToString("yyyy-MM-dd")
        ' Each branch gets one local ticket of 1000; the cloud totals for today below are 901 and
        ' 900.
        Ticket(NuevaSucursal(oficina, "NORTE", "DISP-N"), 1000D, 0D)
        Ticket(NuevaSucursal(oficina, "SUR", "DISP-S"), 1000D, 0D)
        ' A branch with an empty device id is listed but cannot be compared with the cloud.
        NuevaSucursal(oficina, "SINNUBE", "")
        Assert.Equal("Ok.", nube.SQLExec("INSERT INTO dispositivos (dispositivo, nombre, ultimaconexion) VALUES ('DISP-N', 'Norte', '2024-05-02 10:00:00'), ('DISP-S', 'Sur', '2024-05-03 11:00:00')"))
        Assert.Equal("Ok.", nube.SQLExec("INSERT INTO ventasacumuladas (dispositivo, fechaEmision, total) VALUES ('DISP-N', '" & hoy & "', 901), ('DISP-S', '" & hoy & "', 900)"))
        forma = Abre("036_part", oficina)
        Dim ajenas = CeldasAjenas(Control(forma, "dgv"))
        ' Atendiendo collects the message boxes shown while the click runs; Espera waits for the
        ' form's worker tr, so one "Proceso terminado..." at the end is the only message.
        Assert.Equal({"Proceso terminado..."}, Atendiendo(Sub()
                                                            CType(Control(forma, "btnActualizar"), Button).PerformClick()
                                                            Espera(CObj(forma).tr)
                                                        End Sub))
        Dim dgv As DataGridView = Control(forma, "dgv")
        ' No cell was written from a thread other than the form's.
        Assert.Equal(0, ajenas())
        Assert.Equal({"NORTE", "Ok.", "LightGreen"}, Filas(forma)(0))
        ' "1-1" pairs the local and cloud ticket counts; fecha is the device's last connection as
        ' the cloud holds it.
        Assert.Equal({"1-1", "2024-05-02 10:00:00"}, {dgv.Rows(0).Cells("numeroTickets").Value, dgv.Rows(0).Cells("fecha").Value})
        Assert.Equal({"SUR", "Diferencia en ventas alta", "Yellow"}, Filas(forma)(1))
        ' 100 of difference over the local 1000 gives 0.1 and a yellow row; NORTE's 99 over 1000
        ' stays green.
        Assert.Equal(0.1D, dgv.Rows(1).Cells("Diferencia").Value)
        ' The branch without a device stays Pending with no colour.
        Assert.Equal({"SINNUBE", "Pendiente", ""}, Filas(forma)(2))
        Assert.Equal("Esta sucursal no esta configurada para el uso de la nube", dgv.Rows(2).Cells("Observaciones").Value)
    End Sub

    <Fact>
    Public Sub ProcesosCopiesTheBranchFingerprintUsersIntoTheHeadOffice()
        ' Three branches with the same users and fingerprints; ALDIA then gets version2 = 3, so
        ' Procesos leaves it out.
        Dim pendiente = NuevaSucursal(oficina, "PEND", "DISP-P")
        Dim otra = NuevaSucursal(oficina, "OTRA", "DISP-O")
        Dim aldia = NuevaSucursal(oficina, "ALDIA", "DISP-A")
        For Each b In {pendiente, otra, aldia}
            Inserta(b, "usuarios", "usuario", "U1", "nombre", "Uno")
            Inserta(b, "usuarios", "usuario", "U2", "nombre", "Dos")
            ' HUERFANO has a fingerprint but no user row, and is not copied.
            For Each h In {New With {.u = "U1", .dedo = 1}, New With {.u = "U1", .dedo = 2}, New With {.u = "U2", .dedo = 3}, New With {.u = "HUERFANO", .dedo = 4}}
                Inserta(b, "usuarioshuella", "usuario", h.u, "dedo", h.dedo, "huella", New Byte() {1, 2, 3})
            Next
        Next
        Dim sql As New SQLServerTools
        sql.SetConnection(oficina)
        Assert.Equal("Ok.", sql.SQLExec("UPDATE sucursal SET version2 = 3 WHERE sucursal = 'ALDIA'"))
        forma = Abre("036_part", oficina)
        ' Two runs show a second pass adds no duplicate user.
        For vez = 1 To 2
            CType(Control(forma, "btnProcesos"), Button).PerformClick()
            ' Only branches still pending are listed, right after the click and before tr1
            ' finishes.
            Assert.Equal({"PEND", "OTRA"}, Filas(forma).Select(Function(f) f(0)))
            Espera(CObj(forma).tr1)
            Assert.Equal({"LightGreen", "LightGreen"}, Filas(forma).Select(Function(f) f(2)))
            ' Branch, user and finger make a user's key: each branch's users once, a second run adds nobody.
            Assert.Equal({"OTRA|U1|1|Sucursal OTRA|Uno", "OTRA|U1|2|Sucursal OTRA|Uno", "OTRA|U2|3|Sucursal OTRA|Dos",
                          "PEND|U1|1|Sucursal PEND|Uno", "PEND|U1|2|Sucursal PEND|Uno", "PEND|U2|3|Sucursal PEND|Dos"},
                         Tabla(oficina, "SELECT * FROM usuariosglobales ORDER BY areadenegocio, huella").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
        Next
        ' The processed branches end with version2 = 1.
        Assert.Equal({1, 1}, Tabla(oficina, "SELECT version2 FROM sucursal WHERE sucursal <> 'ALDIA'").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))))
    End Sub

    <Fact>
    Public Sub ProcesosAlsoListsABranchWhoseVersion2IsStillNull()
        ' A branch whose version2 is null counts as pending too.
        Assert.Equal({"NUEVA", 1}, ProcesosConVersionNula("036_part", "version2"))
    End Sub

    <Fact>
    Public Sub VentasShowsTheSalesOfTheSelectedBranchOrAllAndSavesTheLayout()
        Dim hoy = Today.ToString("yyyy-MM-dd")
        NuevaSucursal(oficina, "NORTE", "DISP-N")
        NuevaSucursal(oficina, "SUR", "DISP-S")
        Dim sql As New SQLServerTools
        sql.SetConnection(oficina)
        Assert.Equal("Ok.", sql.SQLExec("UPDATE sucursal SET dispositivo = 'DISP-N' WHERE sucursal = 'NORTE'"))
        ' The cloud holds one sale per branch with a different SKU in its line, plus a
        ' flujoconcentrado table made here for the flow report.
        For Each orden In {"INSERT INTO ventasacumuladas (rfc, guid, dispositivo, fechaEmision, total) VALUES ('R', 'G1', 'DISP-N', '" & hoy & "', 116), ('R', 'G2', 'DISP-S', '" & hoy & "', 58)",
                           "INSERT INTO partidasacumuladas (rfc, guid, sku) VALUES ('R', 'G1', 'SKU-NORTE'), ('R', 'G2', 'SKU-SUR')",
                           "CREATE TABLE flujoconcentrado (areadenegocio TEXT, flujo NUMERIC, fecha TEXT, hora TEXT, moneda TEXT, importe NUMERIC, estacion TEXT, concepto2 TEXT, usuario TEXT)",
                           "INSERT INTO flujoconcentrado (areadenegocio, flujo, fecha, importe, usuario) VALUES ('A1', 77, '" & hoy & "', 150, 'DEPOSITANTE')"}
            Assert.Equal("Ok.", nube.SQLExec(orden))
        Next
        forma = Abre("036_part", oficina)
        Dim dgv As DataGridView = Control(forma, "dgv")
        ' NORTE's row is selected alone, so answering Yes limits the report to it.
        dgv.ClearSelection()
        dgv.Rows(0).Selected = True
        ' Clicks btnVentas and answers the dialog with the named button; the list holds the
        ' dialog's text first, then the shown report's text.
        Dim ventas = Function(respuesta As String) Atendiendo(Sub() CType(Control(forma, "btnVentas"), Button).PerformClick(),
                                                             Sub(v) v.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = respuesta)?.PerformClick())
        Dim vistas = ventas("Yes")
        Assert.Equal("Solo la sucursal seleccionada", vistas(0))
        Assert.Contains("SKU-NORTE", vistas(1))
        Assert.DoesNotContain("SKU-SUR", vistas(1))
        ' The report's layout is saved to the cloud's reportes table, its code starting with the
        ' data columns.
        Assert.StartsWith("Datos: rfc, guid, dispositivo", nube.SQLSelectAsDataTable("SELECT codigo FROM reportes WHERE reporte = 'VENTASDETALLADO'").Rows(0)(0))
        vistas = ventas("No")
        Assert.Contains("SKU-NORTE", vistas(1))
        Assert.Contains("SKU-SUR", vistas(1))
        ' A second run still leaves one VENTASDETALLADO row: the saved layout is replaced, not
        ' added.
        Assert.Equal(1, nube.SQLSelectAsDataTable("SELECT reporte FROM reportes WHERE reporte = 'VENTASDETALLADO'").Rows.Count)
        ' The other reports are shown, not designed, and saved the same way.
        Assert.Contains("DEPOSITANTE", String.Join(vbLf, Atendiendo(Sub() CType(Control(forma, "btnFlujo"), Button).PerformClick())))
        ' The flow report is saved under its own name.
        Assert.StartsWith("Datos: Agencia_ID", nube.SQLSelectAsDataTable("SELECT codigo FROM reportes WHERE reporte = 'PDV Deposito'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub KardexAndStatusCreateTheReportsTableOfANewAccount()
        ' A new account's cloud has no reportes table; Kardex and Status must create it.
        ReportesDeCuentaNueva("036_part")
    End Sub
End Class
