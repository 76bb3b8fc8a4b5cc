Imports Mono.Data.Sqlite

Public Class Part029Tests
    ''' <summary>Puts an upgrade package (a SQLite file with table act) into the account's upgrades.</summary>
    Private Shared Sub Publica(nube As SQLCloud.SQLCloud, rowKey As String, ParamArray filas()() As String)
        ' The package is built in a temporary SQLite file, read back as bytes and deleted before
        ' it is uploaded.
        Dim archivo = IO.Path.GetTempFileName()
        Using cn As New SqliteConnection("Data Source=" & archivo & ";Version=3;")
            cn.Open()
            ' Only type, code, name and description vary per row; frm, catalogo and referen are
            ' inserted empty.
            Using cmd As New SqliteCommand("CREATE TABLE act (id INTEGER PRIMARY KEY, type TEXT, code TEXT, name TEXT, description TEXT, frm TEXT, catalogo TEXT, referen TEXT)", cn)
                cmd.ExecuteNonQuery()
            End Using
            ' Each row is given as {type, code, name, description}, in that order.
            For Each f In filas
                Using cmd As New SqliteCommand("INSERT INTO act (type, code, name, description, frm, catalogo, referen) VALUES (@t, @c, @n, @d, '', '', '')", cn)
                    cmd.Parameters.AddWithValue("@t", f(0))
                    cmd.Parameters.AddWithValue("@c", f(1))
                    cmd.Parameters.AddWithValue("@n", f(2))
                    cmd.Parameters.AddWithValue("@d", f(3))
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Dim paquete = IO.File.ReadAllBytes(archivo)
        IO.File.Delete(archivo)
        ' BitConverter writes the bytes as dash-separated pairs, so removing the dashes turns
        ' bytes 0x53, 0x51 into the SQL hex literal X'5351'. The rowkey names the file (rowkey
        ' plus .db) and is what azuretables keeps as the watermark once the package is applied.
        Assert.Equal("Ok.", nube.SQLExec("INSERT INTO upgrades (rowkey, archivo, paquete) VALUES ('" & rowKey & "', '" & rowKey & ".db', X'" & BitConverter.ToString(paquete).Replace("-", "") & "')"))
    End Sub

    ''' <summary>A new account, written into the POS database's cfd_datos; answers its cloud session.</summary>
    Private Shared Function Cuenta(cs As String) As SQLCloud.SQLCloud
        Dim c = NuevaCuenta()
        ' Only the three Azure columns are written, and the RFC is stored as issued.
        Inserta(cs, "cfd_datos", "usuarioAzure", c(1), "passwordazure", c(2), "rfcAzure", c(0))
        Return Sesion(c)
    End Function

    <Fact>
    Public Sub NewUpgradesAreAppliedOnceAndTheWatermarkAdvances()
        ' Each test gets its own database and a new empty folder that serves as the application
        ' path {app}.
        Dim cs = NuevaBase(), app = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Dim nube = Cuenta(cs)
        ' One package carries all four row types: a SQL statement, a form, a .NET program, and a
        ' file whose code is its Base64 content and whose description is its target path.
        Publica(nube, "2017-05-01",
                {"SQLServer", "INSERT INTO econfig (sucursal) VALUES ('NORTE')", "", ""},
                {"forma", "codigo de la forma", "FORMA1", "Forma de prueba"},
                {"Programa .NET", "proceso1.dll", "PROCESO1", "Proceso de prueba"},
                {"file", Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("hola")), "", "{app}\nota.txt"})

        Assert.Equal("", Ejecuta("DESCARGAUPGRADES", cs, "", app))

        Assert.Equal("2017-05-01", Tabla(cs, "SELECT upgrades FROM azuretables").Rows(0)(0))
        Assert.Equal("NORTE", Tabla(cs, "SELECT sucursal FROM econfig").Rows(0)(0))
        Dim forma = Tabla(cs, "SELECT * FROM formasdelta").Rows(0)
        ' Forms and programs land in formasdelta and formatosdelta under user SUP, with the name
        ' column as their key.
        Assert.Equal({"FORMA1", "codigo de la forma", "Forma de prueba", "SUP"}, {forma("forma"), forma("codigo"), forma("descrip"), forma("usuario")})
        Dim proceso = Tabla(cs, "SELECT * FROM formatosdelta WHERE formato = 'PROCESO1'").Rows(0)
        Assert.Equal({"proceso1.dll", "Programa .NET", "SUP"}, {proceso("codigo"), proceso("tipo"), proceso("usuario")})
        Assert.Equal("hola", IO.File.ReadAllText(IO.Path.Combine(app, "nota.txt")))

        ' The next run applies only what is newer than the watermark.
        Publica(nube, "2017-06-01", {"SQLServer", "INSERT INTO econfig (sucursal) VALUES ('SUR')", "", ""})
        Assert.Equal("", Ejecuta("DESCARGAUPGRADES", cs, "", app))
        Assert.Equal("2017-06-01", Tabla(cs, "SELECT upgrades FROM azuretables").Rows(0)(0))
        ' Had 2017-05-01 been applied again, econfig would hold NORTE twice. Exactly NORTE and SUR
        ' shows that only the newer package ran.
        Assert.Equal({"NORTE", "SUR"}, Tabla(cs, "SELECT sucursal FROM econfig ORDER BY sucursal").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
    End Sub

    <Fact>
    Public Sub AFailedUpgradeStopsTheRunAndIsTriedAgain()
        Dim cs = NuevaBase(), app = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Dim nube = Cuenta(cs)
        Publica(nube, "2017-05-01", {"SQLServer", "INSERT INTO econfig (sucursal) VALUES ('NORTE')", "", ""})
        Publica(nube, "2017-06-01", {"SQLServer", "INSERT INTO econfig (sucursal) VALUES ('SUR')", "", ""})
        ' Its file goes into a folder that is not there yet.
        Publica(nube, "2017-07-01", {"file", Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("hola")), "", "{app}\docs\nota.txt"})

        ' The file package fails because docs is missing. The run still answers empty, and the
        ' watermark stops at the last package that succeeded, 2017-06-01.
        Assert.Equal("", Ejecuta("DESCARGAUPGRADES", cs, "", app))
        Assert.Equal({"2017-06-01"}, Tabla(cs, "SELECT upgrades FROM azuretables").Rows.Cast(Of DataRow).Select(Function(r) r(0)))

        ' With the folder in place the retry applies 2017-07-01. The SQL packages are not run
        ' again, since econfig still holds one NORTE and one SUR.
        IO.Directory.CreateDirectory(IO.Path.Combine(app, "docs"))
        Assert.Equal("", Ejecuta("DESCARGAUPGRADES", cs, "", app))
        Assert.Equal({"2017-07-01"}, Tabla(cs, "SELECT upgrades FROM azuretables").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
        Assert.Equal("hola", IO.File.ReadAllText(IO.Path.Combine(app, "docs", "nota.txt")))
        Assert.Equal({"NORTE", "SUR"}, Tabla(cs, "SELECT sucursal FROM econfig ORDER BY sucursal").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
    End Sub
End Class
