''' <summary>
''' Checks ENVIAMOVS, which sends inventory moves from movsinv to the movsinvGlobo cloud table,
''' keyed by the move's day and guid. It fills the cloud row's text from tipominv, usuarios and
''' cfd_datos, and stamps statusazure2 on the moves it sent.
''' </summary>
Public Class Part014Tests
    Public Sub New()
        Ajustes.Lee()
    End Sub

    <Fact>
    Public Sub UnsentMovesGoToMovsinvGloboAndAreFlagged()
        Dim cs = NuevaBase(), dia = DiaNuevo(), guid = System.Guid.NewGuid().ToString()
        Inserta(cs, "cfd_datos", "rfcAzure", "xaxx010101000", "iddispositivo", "D1", "areadenegocio", "A1")
        Inserta(cs, "tipominv", "tipo_movim", "EC", "descrip", "ENTRADA POR COMPRA")
        Inserta(cs, "usuarios", "usuario", "SUP", "nombre", "Ana Supervisora")
        ' A move as RECIBETRASPASOS (020) books it: no sucursal, descripcion or partida.
        Inserta(cs, "movsinv", "guid", guid, "f_movim", dia, "tipo_movim", "EC", "articulo", "P1", "cantidad", 3D,
                "costo", 5D, "hora", "09:00", "operacion", "EN", "movimiento", 1, "ent_sal", "E", "no_referen", 4,
                "almacen", 1, "exist_alm", 3D, "por_costea", 0D, "cerrado", 0, "usuario", "SUP", "usufecha", dia,
                "id_salida", 0, "id_entrada", 9, "usuarionombre", "Supervisor")
        ' This move, inserted with only day, article and quantity, must stay unflagged. ENVIAMOVS
        ' answers an empty string on success.
        Inserta(cs, "movsinv", "f_movim", dia, "articulo", "P2", "cantidad", 1D)
        Assert.Equal("", Ejecuta("ENVIAMOVS", cs))
        Assert.Equal("Ok.", Tabla(cs, "SELECT statusazure2 FROM movsinv WHERE articulo = 'P1'").Rows(0)(0))
        Assert.True(IsDBNull(Tabla(cs, "SELECT statusazure2 FROM movsinv WHERE articulo = 'P2'").Rows(0)(0)))
        ' The cloud row is looked up by the day as yyyy-MM-dd and by the move's guid.
        Dim renglon As New movsinvGlobo(dia.ToString("yyyy-MM-dd"), guid)
        renglon.obtenermovsinvGlobo()
        Assert.Equal("Ok.", renglon.Mensaje)
        Assert.Equal("P1", renglon.articulo)
        Assert.Equal("ENTRADA POR COMPRA", renglon.tipodescripcion)
        ' The RFC, stored in lowercase, is read back in uppercase.
        Assert.Equal("XAXX010101000", renglon.rfc)
        Assert.Equal("D1", renglon.dispositivo)
        ' The name comes from usuarios.nombre, not from the move's own usuarionombre.
        Assert.Equal("Ana Supervisora", renglon.usuarionombre)
    End Sub
End Class
