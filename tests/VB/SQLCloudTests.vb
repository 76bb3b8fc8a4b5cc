''' <summary>
''' These tests check the SQL Server builder and executor against a new database, and the
''' web-service variant through the local WebServer. They also cover the decimal parser in
''' GlobalFunctions and how RunFromDatabase answers an unknown part. Executors answer "Ok.", "Ok."
''' followed by an id, or the error text, instead of throwing. The only exception expected is from
''' SQLTable.
''' </summary>
Public Class SQLServerToolsTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test here gets its own database.
    ''' </summary>
    Private ReadOnly cs As String = NuevaBase()

    <Fact>
    Public Sub BuilderInsertsAndUpdatesWithParameters()
        Dim sql As New SQLServerTools
        sql.SetConnection(cs)
        sql.Reset()
        sql.CreateInsert("erroresPartidas")
        ' The embedded quote and the DBNull value must both reach the table unchanged.
        sql.AddField("guid", "a'b")
        sql.AddField("areadenegocio", DBNull.Value)
        sql.AddField("partidastotal", 12.5D)
        Assert.Equal("Ok.", sql.Exec())
        sql.Reset()
        ' The WHERE text is passed raw, so its quote is doubled by hand.
        sql.CreateUpdate("erroresPartidas", "guid = 'a''b'")
        sql.AddField("ventatotal", 20D)
        sql.AddField("Observaciones", "revisada")
        Dim texto = sql.CreateQuery()
        ' The value is missing from the query text, so it travels as a parameter.
        Assert.DoesNotContain("revisada", texto)
        Assert.Equal("Ok.", sql.SQLExec(texto))
        Dim fila = Tabla(cs, "SELECT * FROM erroresPartidas").Rows(0)
        Assert.True(IsDBNull(fila("areadenegocio")))
        Assert.Equal(12.5D, CDec(fila("partidastotal")))
        Assert.Equal(20D, CDec(fila("ventatotal")))
        Assert.Equal("revisada", fila("Observaciones"))
    End Sub

    <Fact>
    Public Sub DatesRoundTripAndIdsComeBack()
        Dim fecha As New Date(2017, 1, 31, 13, 45, 10)
        Dim id1 = Inserta(cs, "ventas", "f_emision", fecha, "exportado", 0)
        Dim id2 = Inserta(cs, "ventas", "f_emision", fecha, "exportado", 0)
        ' The ids are consecutive, so if the first insert answers 5, the second must answer 6.
        Assert.Equal(CLng(id1) + 1, CLng(id2))
        ' The date must come back exactly, down to the second.
        Assert.Equal(fecha, CDate(Tabla(cs, "SELECT f_emision FROM ventas WHERE venta = " & id1).Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub ErrorsAnswerTheirTextAndTransactionsHold()
        Dim sql As New SQLServerTools
        ' The builder must accept a connection string that carries a Provider prefix.
        sql.SetConnection("Provider=SQLNCLI;" & cs)
        Assert.Equal("Ok.", sql.SQLExec("ALTER TABLE ventas ADD prueba INT"))
        ' The column already exists, so the second ALTER must answer non-empty error text.
        Dim segundo = sql.SQLExec("ALTER TABLE ventas ADD prueba INT")
        Assert.NotEqual("Ok.", segundo)
        Assert.False(String.IsNullOrEmpty(segundo))
        ' The transaction spans separate SQLExec calls, so after the rollback the insert is gone.
        Assert.Equal("Ok.", sql.SQLExec("BEGIN TRANSACTION t1"))
        Assert.Equal("Ok.", sql.SQLExec("INSERT INTO ventas (exportado) VALUES (7)"))
        Assert.Equal("Ok.", sql.SQLExec("ROLLBACK TRANSACTION t1"))
        Assert.Equal(0, Tabla(sql.ConnectionString, "SELECT * FROM ventas WHERE exportado = 7").Rows.Count)
    End Sub
End Class

Public Class SQLWebToolsTests
    <Fact>
    Public Sub InsertThroughTheWebServerLandsInThePosDatabase()
        Dim cs = NuevaBase()
        ' The connection string given to New wins over the one passed to SQLTable.
        Dim sql As New SQLWebTools(ServidorWeb(), cs)
        sql.Reset()
        sql.CreateInsert("ventas")
        sql.AddField("f_emision", New Date(2026, 12, 1, 10, 30, 0))
        sql.AddField("importe", 12.5D)
        sql.AddField("observ", "mesa 'a'")
        sql.AddField("cliente", DBNull.Value)
        Dim res = sql.SQLExec_id(sql.CreateQuery())
        Assert.StartsWith("Ok.", res)
        Dim fila = sql.SQLTable("SELECT * FROM ventas WHERE venta = " & res.Substring(3), "Data Source=nowhere").Rows(0)
        Assert.Equal(New Date(2026, 12, 1, 10, 30, 0), CDate(fila("f_emision")))
        Assert.Equal(12.5D, CDec(fila("importe")))
        Assert.Equal("mesa 'a'", fila("observ"))
        Assert.True(IsDBNull(fila("cliente")))
        ' The row is deleted through the web server, and a direct read then finds the table empty,
        ' so both paths reach the same database.
        Assert.Equal("Ok.", sql.SQLExec("DELETE FROM ventas WHERE venta = " & res.Substring(3)))
        Assert.Equal(0, Tabla(cs, "SELECT * FROM ventas").Rows.Count)
        ' Unlike the executors, SQLTable throws on a failing query.
        Assert.Throws(Of Exception)(Function() sql.SQLTable("SELECT * FROM noexiste", cs))
    End Sub
End Class

Public Class GlobalFunctionsTests
    <Fact>
    Public Sub Val2ReadsWhatTheFormsWrite()
        Dim gf As New GlobalFunctions
        ' Val2 reads the comma as a thousands separator and the period as the decimal point.
        Assert.Equal(1234.5D, gf.Val2("1,234.50"))
        ' Empty, non-numeric and DBNull inputs all give 0 rather than an error.
        Assert.Equal(0D, gf.Val2(""))
        Assert.Equal(0D, gf.Val2("abc"))
        Assert.Equal(0D, gf.Val2(DBNull.Value))
        ' Val2 must read back whatever FormatoDecimal writes.
        Assert.Equal(1234.5D, gf.Val2(gf.FormatoDecimal(1234.5D)))
    End Sub
End Class

Public Class RunFromDatabaseTests
    <Fact>
    Public Sub UnregisteredNameAnswersError()
        ' An unknown part name gives an answer starting with "Error" rather than an exception.
        Assert.StartsWith("Error", Ejecuta("NOEXISTE", NuevaBase()))
    End Sub
End Class
