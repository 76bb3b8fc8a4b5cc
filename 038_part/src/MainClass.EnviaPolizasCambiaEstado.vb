' Copies local accounting entries and sale-state changes to a remote database in batches of up to
' 100 rows per call, and appends messages to a daily log file. Both routines first add a tracking
' flag column to the local table. They take the business area from the first cfd_datos row and
' stop if that table is empty. Each local row is checked against the remote table, and its local
' flag is set to 1 only when no remote write is needed or the write returns "Ok.". Failed rows
' therefore come back on the next call.
Imports System.IO
Imports System.Windows.Forms
Imports SQLCloud
Partial Public Class MainClass
    Sub EnviaPolizas()
        Dim tb, tb1, tb2 As Object
        Dim sError As String = ""
        Dim error001 As Boolean = False
        Console.WriteLine("Polizas de la sucursal ")
        ' The flag column defaults to 0, so rows that already exist count as unexported; the
        ' return value of this ALTER is ignored, so the call can stay in every pass.
        sql.SQLExec("ALTER TABLE detallepolizas ADD exportado INT NOT NULL DEFAULT((0))")
        ' Takes the newest 100 unexported entries by business date; older entries are reached on
        ' later calls once these are marked.
        tb2 = sql.SQLTable("SELECT TOP 100 * FROM detallepolizas WHERE exportado = 0 ORDER BY fechadenegocio DESC", ConnectionString)
        tb = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        tb1 = sql.SQLTable("SELECT * FROM econfig", ConnectionString)
        Dim tbo As Object
        Dim row2 As DataRow
        Dim res As Object
        ' Without a cfd_datos row there is no business area to tag remote rows with, so nothing is
        ' sent.
        If tb.Rows.Count = 0 Then
            Exit Sub
        End If
        For Each row2 In tb2.Rows
            Application.DoEvents()
            ' A row counts as already sent when its local id is stored remotely as idremoto under
            ' this branch's area; doubling quotes keeps the area a valid SQL literal.
            tbo = sqlRemoto.SQLTable("SELECT id FROM detallepolizas WHERE idremoto = " & row2("id") & " AND areadenegocio = '" & tb.Rows(0)("areadenegocio").ToString.Replace("'", "''") & "'", sqlRemoto.ConnectionString)
            If tbo.Rows.Count = 0 Then
                sqlRemoto.Reset()
                sqlRemoto.CreateInsert("detallepolizas")
                sqlRemoto.AddField("fechadenegocio", row2("fechadenegocio"))
                sqlRemoto.AddField("cuenta", row2("cuenta"))
                sqlRemoto.AddField("descripcion", row2("descripcion"))
                sqlRemoto.AddField("cargo", row2("cargo"))
                sqlRemoto.AddField("abono", row2("abono"))
                sqlRemoto.AddField("usuario", row2("usuario"))
                sqlRemoto.AddField("usufecha", row2("usufecha"))
                sqlRemoto.AddField("usuhora", row2("usuhora"))
                sqlRemoto.AddField("AREADENEGOCIO", tb.Rows(0)("areadenegocio"))
                ' Storing the local id as idremoto is what lets the check above recognise this row
                ' on a later run.
                sqlRemoto.AddField("idremoto", row2("id"))
                sqlRemoto.CreateQuery()
                res = sqlRemoto.Exec
                ' Exec signals success with the exact text "Ok."; any other text is logged and the
                ' row is left for a retry.
                If res <> "Ok." Then
                    Console.WriteLine("Salvando Polizas " & res)
                    Continue For
                End If
            End If
            ' Runs whether the row was inserted or was already remote; a marked row is never
            ' selected again. A row whose insert failed stays unmarked for the next run.
            sError = sql.SQLExec("UPDATE detallepolizas SET exportado = 1 WHERE id = " & row2("id"))
            Console.WriteLine("Polizas correctamente importadas: " & row2("id"))
        Next
    End Sub

    Sub CambiaEstado()
        Dim tb, tb1 As Object
        Dim sError As String = ""
        Dim error001 As Boolean = False
        Console.WriteLine("Cambia estado de la venta ")
        sql.SQLExec("ALTER TABLE ventas ADD camestado INT NOT NULL DEFAULT((0))")
        ' Only sales issued up to yesterday qualify; the cutoff is formatted yyyyMMdd so it
        ' compares against f_emision as a date string.
        Dim tbo As Object = sql.SQLTable("SELECT TOP 100 * FROM ventas WHERE camestado = 0 AND f_emision <= '" & Date.Now.AddDays(-1).ToString("yyyyMMdd") & "' ORDER BY f_emision DESC", ConnectionString)
        tb = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        tb1 = sql.SQLTable("SELECT * FROM econfig", ConnectionString)
        If tb.Rows.Count = 0 Then
            Exit Sub
        End If
        For Each row As DataRow In tbo.Rows
            Application.DoEvents()
            ' Rows come back only when the remote sale exists and its estado differs, so sales
            ' that already match or are missing remotely skip the update but are still marked
            ' below.
            Dim tbo2 As Object = sqlRemoto.SQLTable("SELECT estado FROM ventas WHERE ventaremota = " & row("venta") & " AND areadenegocio = '" & tb.Rows(0)("areadenegocio").ToString.Replace("'", "''") & "' AND GUID = '" & row("GUID").ToString.Replace("'", "''") & "' AND estado <> '" & row("estado").ToString.Replace("'", "''") & "'", sqlRemoto.ConnectionString)
            If tbo2.Rows.Count > 0 Then
                Console.WriteLine("Actualizando " & row("venta"))
                sqlRemoto.Reset()
                ' Matches the same sale as the check above, GUID included.
                sqlRemoto.CreateUpdate("ventas", "ventaremota = " & row("venta") & " AND areadenegocio = '" & tb.Rows(0)("areadenegocio").ToString.Replace("'", "''") & "' AND GUID = '" & row("GUID").ToString.Replace("'", "''") & "'")
                sqlRemoto.AddField("estado", row("estado"))
                sqlRemoto.CreateQuery()
                Dim res As Object = sqlRemoto.Exec
                If res <> "Ok." Then
                    Console.WriteLine("Error al actualizar estado " & res)
                    Continue For
                End If
            End If
            ' Reached after a successful update or when none was needed; a sale whose update
            ' failed keeps camestado 0.
            sError = sql.SQLExec("UPDATE ventas SET camestado = 1 WHERE venta = " & row("venta"))
            Console.WriteLine("Venta actualizada: " & row("venta"))
        Next
    End Sub

    Public Sub logErrorFile(ByVal sData As String)
        sData += vbCrLf
        ' One file per day in AppPath, named Log followed by today's date as yyyyMMdd.
        Dim fnm As Object = String.Format("{0}\Log{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            ' Write errors are swallowed, so logging never interrupts the caller; the message
            ' still reaches the console below.
            IO.File.AppendAllText(fnm, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub

End Class
