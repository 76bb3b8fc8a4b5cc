' Checks recent unexported sales by comparing each sale's stored total with a total recomputed
' from its line items. Main sets the connection on the shared SQLServerTools instance, then
' verificaVentas loads up to 100 sales with exportado = 0, newest first, and hands each row to
' verificaPartida. A mismatch is logged to erroresPartidas, while a match sets exportado = 1. Any
' exception ends the run and is written to the console.
Imports SQLCloud
Imports System.Windows.Forms

Public Class MainClass
Public ConnectionString As String = ""
Public sql As New SQLServerTools
Public Sub Main()
Try
    
    ' ConnectionString must be set before Main runs, because it is also passed to every SQLTable
    ' call.
    sql.SetConnection(ConnectionString)
    verificaVentas()

Catch ex As Exception
Console.WriteLine(ex.ToString())
End Try
End Sub

Public Sub verificaVentas() 
Dim ventas = sql.SQLTable("SELECT TOP 100 * FROM ventas WHERE exportado = 0 ORDER BY f_emision DESC", ConnectionString)
For Each venta As DataRow In ventas.Rows
' Lets the Windows Forms message loop process events between rows.
Application.DoEvents()
verificaPartida(venta)
Next
End Sub
Public Sub verificaPartida(venta As DataRow) 
Dim sqlstring As String = ""

sqlstring = sqlstring + "SELECT SUM( CASE WHEN ventas.tipo_doc = 'DV' OR ventas.tipo_doc = 'DEV' THEN (CASE WHEN partvta.invent <> 0 THEN partvta.cantidad ELSE 0 END ) ELSE (partvta.cantidad - partvta.a01) END ) AS cantvend, "
sqlstring = sqlstring + "SUM((partvta.precio *(partvta.cantidad - partvta.a01)* (1 - (partvta.descuento / 100)) * ventas.tipo_cam)) As 'Importe', "
sqlstring = sqlstring + "SUM((partvta.precio *(partvta.cantidad - partvta.a01)* (1 - (partvta.descuento / 100)) * ventas.tipo_cam) * (partvta.impuesto / 100) ) As 'Impuesto' "
sqlstring = sqlstring + "FROM (partvta LEFT JOIN ventas ON ventas.venta = partvta.venta)  "
sqlstring = sqlstring + "WHERE ventas.venta = " & venta("venta")

Dim partvta = sql.SQLTable(sqlstring, ConnectionString)
' Line amounts exclude a01 units, apply the percentage discount and tipo_cam. Example: precio 10,
' cantidad 3, a01 1, descuento 10, tipo_cam 1 gives Importe 18. A sale with no lines sums to NULL
' and its lines total 0.
Dim importepartidas As Decimal = 0
If Not IsDBNull(partvta.Rows(0)("Importe")) Then importepartidas = CDec(partvta.Rows(0)("Importe") + partvta.Rows(0)("Impuesto"))
Dim importeventa As Decimal = CDec(venta("Importe") + venta("Impuesto"))
' The comparison is exact, so any difference, even from rounding, logs an error and leaves
' exportado at 0, and the sale is checked again on the next run.
If importepartidas <> importeventa Then
Console.WriteLine("Error en guid: " & venta("guid"))
sql.Reset()
sql.CreateInsert("erroresPartidas")
sql.AddField("guid", venta("guid"))
sql.AddField("areadenegocio", venta("areadenegocio"))
sql.AddField("partidastotal",  importepartidas)
sql.AddField("ventatotal", importeventa)
sql.AddField("Observaciones", "")
sql.Exec()
Else
Console.WriteLine("Venta Ok.: " & venta("guid"))
sql.SQLExec("UPDATE ventas SET exportado = 1 WHERE venta = " & venta("venta"))
End If
End Sub
End Class
