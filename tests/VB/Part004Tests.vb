''' <summary>
''' Runs SUBEKARDEX on a new local database and reads its work back from a new cloud account. The
''' first test follows one inventory move: locally it gains a guid and the status "Ok.", and its
''' cloud row carries the device, branch and article, plus the user's name and the move type's
''' description taken from the local tables. It also carries the stock sent by the SUBEEXISTENCIA
''' run that follows. The second test shows that moves of an article missing from prods are still
''' sent, with an empty description.
''' </summary>
Public Class Part004Tests
    <Fact>
    Public Sub InventoryMovesGetGuidsAreUpsertedAndTheStockFollows()
        ' 004 logs in with its own fixed user (024, which it runs next, with the one in cfd_datos).
        Dim cuenta = NuevaCuenta("YOUR_SQLCLOUD_ACCOUNT", "YOUR_SQLCLOUD_KEY")
        Dim cs = NuevaBase()
        Inserta(cs, "cfd_datos", "rfcAzure", cuenta(0).ToLower(), "iddispositivo", "DISP-4", "areadenegocio", "A1",
                "usuarioAzure", cuenta(1), "passwordazure", cuenta(2))
        Inserta(cs, "econfig", "sucursal", "CENTRO")
        Inserta(cs, "prods", "articulo", "A1", "descrip", "Agua", "existencia", 7D)
        Inserta(cs, "usuarios", "usuario", "SUP", "nombre", "Supervisor")
        Inserta(cs, "tipominv", "tipo_movim", "EN", "descrip", "ENTRADA")
        Inserta(cs, "articulosServicio", "articulo", "A1")
        ' Inserta answers the move's consec, and the cloud row must carry the same number.
        Dim consec = Inserta(cs, "movsinv", "operacion", "EN", "movimiento", 3, "ent_sal", "E", "tipo_movim", "EN", "no_referen", 3, "articulo", "A1",
                             "f_movim", New Date(2017, 1, 31), "hora", "09:00:00", "cantidad", 7D, "costo", 4D, "existencia", 7D, "almacen", 1, "usuario", "SUP")

        Assert.Equal("Ok.", Ejecuta("SUBEKARDEX", cs))

        ' The process writes the guid and statusazure back to the local move.
        Dim local = Tabla(cs, "SELECT guid, statusazure FROM movsinv").Rows(0)
        Assert.Equal("Ok.", local("statusazure"))
        Dim nube = Sesion(cuenta)
        Dim t = nube.SQLSelectAsDataTable("SELECT * FROM movsinvconcentrado")
        Assert.Equal(1, t.Rows.Count)
        ' The guid is compared in upper case, and the date comes back as the text 2017-01-31.
        Assert.Equal({cuenta(0), local("guid").ToString().ToUpper(), "DISP-4", "CENTRO", "A1", "Agua", "2017-01-31", "Supervisor", "ENTRADA"},
                     {t.Rows(0)("rfc"), t.Rows(0)("guid"), t.Rows(0)("dispositivo"), t.Rows(0)("sucursal"), t.Rows(0)("articulo"), t.Rows(0)("descripcion"),
                      t.Rows(0)("f_movim"), t.Rows(0)("usuarionombre"), t.Rows(0)("tipodescripcion")})
        Assert.Equal(CInt(consec), CInt(t.Rows(0)("consec")))
        ' SUBEEXISTENCIA ran after it.
        Assert.Equal(7D, CDec(nube.SQLSelectAsDataTable("SELECT existencia FROM existenciadispositivo WHERE sku = 'A1'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub MovesOfAnyDayAreSentAndAnArticleGoneFromProdsStopsNone()
        Dim cuenta = NuevaCuenta("YOUR_SQLCLOUD_ACCOUNT", "YOUR_SQLCLOUD_KEY")
        Dim cs = NuevaBase()
        ' The rfc is stored as NuevaCuenta gave it, and there is no device or area.
        Inserta(cs, "cfd_datos", "rfcAzure", cuenta(0), "usuarioAzure", cuenta(1), "passwordazure", cuenta(2))
        Inserta(cs, "econfig", "sucursal", "CENTRO")
        Inserta(cs, "prods", "articulo", "A1", "descrip", "Agua")
        ' Today's moves; the later one (sent first) is of an article no longer in prods.
        For Each articulo In {"A1", "BORRADO"}
            ' Both moves are dated now and have no guid or status yet.
            Inserta(cs, "movsinv", "tipo_movim", "EN", "articulo", articulo, "f_movim", Now, "cantidad", 1D, "usuario", "SUP")
        Next

        Assert.Equal("Ok.", Ejecuta("SUBEKARDEX", cs))

        ' Both are marked "Ok.", BORRADO's move included.
        Assert.Equal(2, Tabla(cs, "SELECT * FROM movsinv WHERE statusazure = 'Ok.'").Rows.Count)
        Dim t = Sesion(cuenta).SQLSelectAsDataTable("SELECT articulo, descripcion FROM movsinvconcentrado ORDER BY articulo")
        ' Ordered by article, BORRADO's description is empty because prods has no row for it.
        Assert.Equal({"A1", "Agua", "BORRADO", ""}, {t.Rows(0)(0), t.Rows(0)(1), t.Rows(1)(0), t.Rows(1)(1)})
    End Sub
End Class
