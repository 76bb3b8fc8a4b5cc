' Pushes local product stock to a cloud table keyed by RFC, device and SKU. Main sets the local
' connection and runs subeExistencia. subeExistencia reads settings from cfd_datos and econfig,
' opens the cloud session, and inserts or updates a cloud row for each article queued in
' articulosServicio. Each article is removed locally only after its cloud write reports "Ok.".
' Failures go through logErrorFile to a daily text file and the console.
Imports System.IO

Public Class MainClass
    Public ConnectionString As String = ""
    Public sql As New SQLCloud.SQLServerTools
    ''' <summary>
    ''' Set to "Ok." only when the whole run finishes without an exception; otherwise it keeps its
    ''' earlier value.
    ''' </summary>
    Public ReturnValue As String = ""
    Public AppPath As String = ""

    Public Sub Main()
        Try
            sql.SetConnection(ConnectionString)
            subeExistencia()
            ReturnValue = "Ok."
        Catch ex As Exception
            logErrorFile("Error al subir existencia: " & ex.ToString)
        End Try
    End Sub

    Sub subeExistencia()
        Dim dtDatos = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        ' Without a cfd_datos row there are no cloud credentials, so nothing is sent; only the
        ' first row is ever read.
        If dtDatos.Rows.Count = 0 Then Exit Sub
        Dim dtProductos, dt, dfSucursales, dtExistencia As Object
        Dim errorDescripcion As String

        Dim cloud As Object = New SQLCloud.SQLCloud
        cloud.StartSQLCloud(dtDatos.Rows(0).Item("usuarioAzure"), dtDatos.Rows(0).Item("passwordazure"))
        If Not String.IsNullOrEmpty(cloud.errorMensaje) Then
            logErrorFile("Error en servicio: " & cloud.errorMensaje)
            Exit Sub
        End If

        dfSucursales = sql.SQLTable("SELECT sucursal FROM econfig", ConnectionString)
        Dim rfc As String = dtDatos.Rows(0).Item("rfcAzure").ToString.Trim.ToUpper

        cloud.SQLExec("CREATE TABLE IF NOT EXISTS existenciadispositivo (ID INTEGER PRIMARY KEY ASC, RFC TEXT, dispositivo TEXT, sucursal TEXT, sku TEXT, descripcion TEXT, existencia NUMERIC, ultimaactualizacion TEXT)")
        ' The unique key on rfc, dispositivo and sku matches the three-column lookup below that
        ' chooses between insert and update.
        cloud.SQLExec("CREATE UNIQUE INDEX existenciadispositivo_rfc_dispositivo_sku ON existenciadispositivo ([rfc]  ASC,[dispositivo]  ASC, [sku]  ASC)")

        dtProductos = sql.SQLTable("SELECT * FROM articulosServicio", ConnectionString)
        For Each dr As DataRow In dtProductos.Rows
            dt = sql.SQLTable("SELECT * FROM prods WHERE articulo = '" & SqlText(dr.Item("articulo")) & "'", ConnectionString)
            cloud.Reset()
            ' No matching row means a new insert; otherwise the same three-key condition becomes
            ' the update filter.
            dtExistencia = cloud.SQLSelectAsDataTable("SELECT * FROM existenciadispositivo WHERE rfc = '" & SqlText(rfc) & "' AND dispositivo = '" & SqlText(dtDatos.Rows(0).Item("iddispositivo")) & "' AND sku = '" & SqlText(dr.Item("articulo")) & "'")
            If dtExistencia.Rows.Count = 0 Then
                cloud.CreateInsert("existenciadispositivo")
            Else
                cloud.CreateUpdate("existenciadispositivo", "rfc = '" & SqlText(rfc) & "' AND dispositivo = '" & SqlText(dtDatos.Rows(0).Item("iddispositivo")) & "' AND sku = '" & SqlText(dr.Item("articulo")) & "'")
            End If
            cloud.AddField("rfc", rfc)
            cloud.AddField("dispositivo", dtDatos.Rows(0).Item("iddispositivo"))
            cloud.AddField("sucursal", dfSucursales.Rows(0)("sucursal"))
            cloud.AddField("sku", dr.Item("articulo"))
            cloud.AddField("descripcion", dt.Rows(0)("descrip"))
            cloud.AddField("existencia", dt.Rows(0)("existencia"))
            cloud.AddField("ultimaactualizacion", Now.ToString("yyyy-MM-dd HH:mm:ss"))
            ' Exec returns the text "Ok." on success and any other string is logged as the error,
            ' so a failed article stays in articulosServicio for the next run.
            errorDescripcion = cloud.Exec
            If errorDescripcion = "Ok." Then
                sql.SQLExec("DELETE FROM articulosServicio WHERE articulo = '" & SqlText(dr.Item("articulo")) & "'")
            Else
                logErrorFile("Error al actualizar existencia: " & errorDescripcion)
            End If
        Next
    End Sub

    Private Function SqlText(ByVal value As Object) As String
        ' Doubles single quotes so values fit inside quoted SQL literals, e.g. O'Neil becomes
        ' O''Neil.
        Return Convert.ToString(value).Replace("'", "''")
    End Function

    Sub logErrorFile(ByVal sData As String)
        sData += vbNewLine
        Dim logFile As String
        Dim tools As New SQLCloud.SQLCloudTools

        ' One file per day under AppPath\interface, named Log plus the date as yyyyMMdd.
        logFile = String.Format("{0}\Log{1:yyyyMMdd}.txt", AppPath + "\interface", Now)
        Try
            ' Write failures are swallowed so logging never throws; the message still reaches the
            ' console.
            IO.File.AppendAllText(logFile, Date.Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub

End Class
