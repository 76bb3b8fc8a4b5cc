Imports System.Reflection

Public Class Part012Tests
    Public Sub New()
        ' Settings are loaded for each test instance before any cloud table is read.
        Ajustes.Lee()
    End Sub

    Private Shared Function Control(forma As Object, nombre As String) As Object
        ' The form's controls are read as non-public instance properties through reflection.
        Return forma.GetType().GetProperty(nombre, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(forma)
    End Function

    <Fact>
    Public Sub DayRangeIsRecordedInDescargaVentasAndImportaVentaWritesTheSaleOnce()
        Dim origen = NuevaBase(), dia = DiaNuevo()
        Dim guid = VentaDePrueba.Venta(origen, dia)
        ' SALVAVENTASTABLE answers an empty string when it succeeds.
        Assert.Equal("", Ejecuta("SALVAVENTASTABLE", origen))

        Dim forma As Object = Activator.CreateInstance(Parte("012_part"))
        Dim cs = NuevaBase()
        forma.ConnectionString = cs
        forma.Main()
        ' The range ends on the sale's day at an hour earlier than the start's, and the import thread
        ' must touch the form on the form's thread (here checked, as a debugger would).
        Control(forma, "DateTimePicker1").Value = dia.AddDays(-1).AddHours(10)
        Control(forma, "DateTimePicker2").Value = dia.AddHours(9)
        ' This flag is static, so it is reset in Finally to keep it from affecting later tests.
        Windows.Forms.Control.CheckForIllegalCrossThreadCalls = True
        Try
            ' The click handler is private, so it is invoked by reflection. It starts the import
            ' thread that is then watched through tr.
            forma.GetType().GetMethod("btnAceptar_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(forma, {Nothing, EventArgs.Empty})
            Dim hasta = Now.AddSeconds(60)
            ' Messages are pumped while the thread lives, for at most 60 s, so any work it hands
            ' to the form's thread can run. The assertions below fail if it has not finished.
            Do While forma.tr.IsAlive AndAlso Now < hasta
                Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
        Finally
            Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
        End Try
        Assert.Equal("Proceso terminado...", Control(forma, "txtMensajes").Text)
        Assert.True(Control(forma, "btnAceptar").Enabled)

        ' Exactly one synoTo row exists for the sale's day. Its RowKey is the guid used to filter
        ' the descargaVentas rows.
        Dim linea = Assert.Single(New synoTo().obtenerSynoTo("PartitionKey eq '" & dia.ToString("yyyy-MM-dd") & "'"))
        Dim descarga = New descargaVentas().obtenerdescargaVentas("PartitionKey eq 'ventasDescarga' and guid eq '" & linea.RowKey & "'")
        Assert.Single(descarga)

        ' Importing the same row twice must answer "Ok." both times, yet leave one branch, one
        ' sale, one product and one line.
        For i = 1 To 2
            Assert.Equal("Ok.", forma.importaVenta(linea))
        Next
        Assert.Equal("A1", Assert.Single(Tabla(cs, "SELECT sucursal FROM sucursal").Rows)(0))
        Dim venta = Assert.Single(Tabla(cs, "SELECT * FROM ventas").Rows)
        Assert.Equal(guid, venta("guid"))
        Assert.Equal(100D, CDec(venta("importe")))
        Assert.Equal("P1", Assert.Single(Tabla(cs, "SELECT articulo FROM prods").Rows)(0))
        Dim partida = Assert.Single(Tabla(cs, "SELECT * FROM partvta").Rows)
        ' The line's puid is the sale guid with a P- prefix, and its venta matches the new sale's
        ' key.
        Assert.Equal("P-" & guid, partida("puid"))
        Assert.Equal(CInt(venta("venta")), CInt(partida("venta")))
        Assert.Equal(2D, CDec(partida("cantidad")))
        forma.Close()
    End Sub
End Class
