' Checks each store listed in the ips table by comparing the day's completed sales total read from
' the store's own SQL Server with the total the SQLCloud store holds for that store's device, and
' logs any difference. Main signs in to the cloud and then calls comparaVentas. comparaVentas
' reads the store list through sql using ConnectionString and calls analizaTienda once per row.
' analizaTienda sends every mismatch or connection failure to logErrorFile, which writes it to a
' daily file and to the console.
Imports SQLCloud
Public Class MainClass
    Public sql As New SQLServerTools
    Public ConnectionString As String = ""
    Public AppPath As String = ""

    Public Sub Main()
        Try
            Dim fecha As String
            fecha = "2016-10-04"
            ' Sign-in comes before comparaVentas because analizaTienda queries sqlite for every
            ' store.
            sqlite.StartSQLCloud("usuario@correo.example", "SQLCLOUD_PASSWORD_PLACEHOLDER")
            comparaVentas(fecha)
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub
    Sub comparaVentas(ByVal fecha As String)
        Dim TDataS As DataTable = sql.SQLTable("SELECT * FROM ips", ConnectionString)
        For Each TRowS As DataRow In TDataS.Rows
            ' A null column makes CStr throw, which ends the loop and leaves the remaining stores
            ' unchecked.
            analizaTienda(CStr(TRowS("ip")), CStr(TRowS("unidaddenegocio")), fecha, CStr(TRowS("dispositivo")))
        Next
    End Sub
    Sub analizaTienda(ByVal ip As String, ByVal unidaddenegocio As String, ByVal fecha As String, ByVal dispositivo As String)
        Dim connectionString As String = ""
        ' Only the password differs between the two connection strings.
        If unidaddenegocio = "GLBT3008" Then
            connectionString = "Data Source=TCP:" + ip + "\SQLEXPRESS,1400; Initial Catalog = C:\MyBusinessDatabase\MyBusinessPOS2012.mdf; Persist Security Info=True; User ID=sa; Password=PASSWORD_PLACEHOLDER_1; Connection Timeout=10"
        Else
            connectionString = "Data Source=TCP:" + ip + "\SQLEXPRESS,1400; Initial Catalog = C:\MyBusinessDatabase\MyBusinessPOS2012.mdf; Persist Security Info=True; User ID=sa; Password=PASSWORD_PLACEHOLDER_2; Connection Timeout=10"
        End If
        Dim sqlTienda As New SQLServerTools
        sqlTienda.SetConnection(connectionString)
        Try
            ' Sums amount plus tax for completed ticket sales only; the store date drops its
            ' dashes (yyyy-MM-dd becomes yyyyMMdd), while the cloud query below keeps them.
            Dim DT As DataTable = sqlTienda.SQLTable("SELECT SUM(importe + impuesto) As total FROM ventas WHERE f_emision = '" + fecha.Replace("-", "") + "' AND estado = 'CO' AND ticket = 1", connectionString)

            Dim DT2 As DataTable = sqlite.SQLSelectAsDataTable("SELECT SUM(total) As total FROM ventas WHERE f_emision = '" + fecha + "' AND dispositivo = '" + dispositivo + "'")
            Dim total As Decimal = 0
            Dim cuenta As Decimal = 0

            ' A SUM over no rows returns DBNull, which Convert rejects, so the value stays 0; a
            ' day with no sales on either side therefore counts as matching.
            Try
                total = Convert.ToDecimal(DT.Rows(0)(0))
            Catch ex As Exception
            End Try
            Try
                cuenta = Convert.ToDecimal(DT2.Rows(0)(0))
            Catch ex As Exception
            End Try

            If total <> cuenta Then
                logErrorFile("Se detecto diferencia en: " + unidaddenegocio + " total en tienda: " + total.ToString("c2") + " en la nube: " + cuenta.ToString("c2"))
            End If
        Catch ex As Exception
            logErrorFile("No se pudo conectar a: " + unidaddenegocio)
        End Try
    End Sub
    Public sqlite As New SQLCloud.SQLCloud
    Sub logErrorFile(ByVal sData As String)
        sData += vbCrLf
        ' A new log file starts each day, named Log plus the current date as yyyyMMdd.
        Dim sPath = String.Format("{0}\Log{1:yyyyMMdd}.txt", "C:\ResultadoSucursales", Now)
        Dim st As New SQLCloudTools
        Try
            ' Write errors are ignored, but the message still reaches the console.
            System.IO.File.AppendAllText(sPath, Now.ToString + " --- " + sData)
        Catch ex As Exception
        End Try
        Console.Write(sData)
    End Sub
End Class
