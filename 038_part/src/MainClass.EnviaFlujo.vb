Imports SQLCloud
Partial Public Class MainClass
    ''' <summary>
    ''' Sends up to 100 unexported cash-flow rows to the remote flujo, tagged with the branch's
    ''' areadenegocio and the local id (flujoremoto), and marks them exported. A row already there
    ''' is only marked; a row whose insert fails stays unmarked for the next run.
    ''' </summary>
    Sub EnviaFlujo()
        Dim res As Object
        Console.WriteLine("Flujo de la sucursal ")
        sql.SQLExec("ALTER TABLE flujo ADD exportado INT NOT NULL DEFAULT((0))")
        Dim tb2 As Object = sql.SQLTable("SELECT TOP 100 * FROM flujo WHERE exportado = 0 ORDER BY fecha DESC", ConnectionString)
        Dim tb As Object = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If tb.Rows.Count = 0 Then
            Exit Sub
        End If
        For Each row2 As DataRow In tb2.Rows
            Application.DoEvents()
            Dim tbo As Object = sqlRemoto.SQLTable("SELECT flujo FROM flujo WHERE flujoremoto = " & row2("flujo") & " AND areadenegocio = '" & tb.Rows(0)("areadenegocio").ToString.Replace("'", "''") & "'", sqlRemoto.ConnectionString)
            If tbo.Rows.Count = 0 Then
                sqlRemoto.Reset()
                sqlRemoto.CreateInsert("flujo")
                For Each columna As String In {"guid", "abono", "cargo", "importe", "modulo", "concepto", "concepto2", "ing_eg", "fecha", "hora", "moneda", "tipo_cam", "estacion", "usuario", "usufecha", "usuhora", "venta", "corte", "cierretienda", "banco", "cheque", "observaciones"}
                    sqlRemoto.AddField(columna, row2(columna))
                Next
                sqlRemoto.AddField("AREADENEGOCIO", tb.Rows(0)("areadenegocio"))
                sqlRemoto.AddField("flujoremoto", row2("flujo"))
                res = sqlRemoto.Exec
                If res <> "Ok." Then
                    Console.WriteLine("Salvando flujo " & res)
                    Continue For
                End If
            End If
            sql.SQLExec("UPDATE flujo SET exportado = 1 WHERE flujo = " & row2("flujo"))
            Console.WriteLine("Flujo correctamente importado: " & row2("flujo"))
        Next
    End Sub
End Class
