' Copies rows of the local flujo table to a remote flujoconcentrado table through an SQLCloud
' service, and marks each local row once the remote write reports "Ok.". Main points the shared
' SQLServerTools helper at ConnectionString, runs salvaFlujo and reports the outcome in
' ReturnValue. salvaFlujo first gives unsent rows a GUID, then reads back the rows that have one
' and inserts or updates each remotely, keyed by rfc and guid. logErrorFile records failures in a
' daily text file under AppPath, which must be set along with ConnectionString before Main runs.
Imports System
Imports System.IO
Imports SQLCloud
Imports System.Data
Imports System.Data.OleDb

Public Class MainClass
    Public ConnectionString As String = ""
    public pos
    Public AppPath As String

    ''' <summary>
    ''' Set to "Ok." whenever salvaFlujo returns without throwing, which includes its early exits
    ''' for an empty cfd_datos table or a service login error; otherwise it holds the full exception
    ''' text.
    ''' </summary>
    Public ReturnValue As String = ""
    ''' <summary>
    ''' Shared by Main and salvaFlujo, so SetConnection in Main must run before any local query.
    ''' </summary>
    Public sql As SQLServerTools = New SQLServerTools()
    Sub Main()
        Try
            sql.SetConnection(ConnectionString)
            
            salvaFlujo()

            ReturnValue = "Ok."
        Catch ex As Exception
            logErrorFile("Error en salvaVentaEnAzure: " & ex.ToString())
            System.Console.WriteLine(ex.ToString())
            ReturnValue = ex.ToString()
        End Try
    End Sub


    Sub salvaFlujo()
        Dim sucursal As Object
        Dim flujos As DataTable
        Dim flujoData As DataRow
        Dim flujoGuid As String
        Dim rfc As String
        Dim rfcazure As Object
        Dim flujoSync As DataRow
        Dim statusazure As Object
        Dim gf As New SQLCloud.GlobalFunctions

        ' These statements are issued on every call, even once the columns and indexes exist, so
        ' the later steps are reached only if SQLExec returns in that case rather than throwing.
        sql.SQLExec("ALTER TABLE flujo ADD statusazure NVARCHAR(4)")
        sql.SQLExec("CREATE INDEX flujo_statusazure ON flujo (statusazure)")
        sql.SQLExec("ALTER TABLE flujo ADD statusazure2 NVARCHAR(4)")
        sql.SQLExec("CREATE INDEX flujo_statusazure2 ON flujo (statusazure2)")
        sql.SQLExec("CREATE INDEX flujo_guid ON flujo (guid)")

        ' Only the first row of cfd_datos is used, for rfcAzure, iddispositivo and areadenegocio;
        ' with no rows nothing is sent.
        Dim dtDatos As Object = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If dtDatos.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim service As Object = New SQLCloud.SQLCloud
        ' A non-empty errorMensaje after login is logged and ends the sync before any remote
        ' write.
        service.StartSQLCloud("RFC_PLACEHOLDER", "PASSWORD_PLACEHOLDER")
        If Not String.IsNullOrEmpty(service.errorMensaje) Then
            logErrorFile("Error en servicio: " & service.errorMensaje)
            Exit Sub
        End If

        Dim flujoTableExistsSQL As String = ""
        flujoTableExistsSQL = flujoTableExistsSQL & "CREATE TABLE IF NOT EXISTS flujoconcentrado (ID INTEGER PRIMARY KEY ASC, RFC TEXT, DISPOSITIVO TEXT, SUCURSAL TEXT, flujo NUMERIC, abono TEXT, concepto TEXT, ing_eg TEXT, importe TEXT, fecha TEXT, hora TEXT, moneda TEXT, estacion TEXT, usuario TEXT, usufecha TEXT, modulo TEXT, "
        flujoTableExistsSQL = flujoTableExistsSQL & "venta NUMERIC, corte NUMERIC, cierretienda NUMERIC, tipo_cam NUMERIC, cargo NUMERIC," & vbTab & "concepto2 TEXT, banco TEXT, cheque TEXT, verificado TEXT, id_cobdet NUMERIC, observaciones TEXT, NumeroCorte NUMERIC, fechaCorte TEXT,"
        flujoTableExistsSQL = flujoTableExistsSQL & "GUID TEXT, statusazure NUMERIC)"
        service.SQLExec(flujoTableExistsSQL)
        service.SQLExec("CREATE UNIQUE INDEX [flujoconcentrado_areadenegocio_guid] ON [flujoconcentrado]([areadenegocio]  ASC,[GUID]  ASC)")
        service.SQLExec("CREATE UNIQUE INDEX [flujoconcentrado_rfc_guid] ON [flujoconcentrado]([rfc]  ASC,[GUID]  ASC)")

        service.SQLExec("ALTER TABLE flujoconcentrado ADD COLUMN nombreusuario TEXT")
        service.SQLExec("ALTER TABLE flujoconcentrado ADD COLUMN areadenegocio TEXT")

        ' Trimmed and upper-cased so the existence lookup and the stored rfc use the same form.
        rfc = dtDatos.Rows(0)("rfcAzure")
        rfc = rfc.Trim().ToUpper()

        ' Read once; its first row supplies sucursal for every record sent.
        sucursal = sql.SQLTable("SELECT sucursal FROM econfig", ConnectionString)

        ' First pass: up to 100 of the newest unsent rows without a GUID get a fresh upper-case
        ' GUID, matched by the flujo column; further rows wait for later runs.
        flujos = sql.SQLTable("SELECT TOP 100 * FROM flujo WHERE statusazure IS NULL AND GUID IS NULL ORDER BY fecha DESC", ConnectionString)

        For Each flujoData In flujos.Rows
            flujoGuid = System.Guid.NewGuid.ToString().Trim().ToUpper()
            sql.SQLExec("UPDATE flujo SET guid = '" & flujoGuid & "' WHERE flujo = " & flujoData("flujo"))
        Next

        ' Second pass picks up rows with a GUID but no status. Because the GUID stays in the local
        ' row, a retry after a failed write reuses it and the lookup below finds any earlier
        ' remote copy.
        flujos = sql.SQLTable("SELECT TOP 100 * FROM flujo WHERE statusazure IS NULL AND GUID IS NOT NULL ORDER BY fecha DESC", ConnectionString)

        For Each flujoSync In flujos.Rows

            statusazure = ""
            flujoGuid = flujoSync("guid").ToString().Trim().ToUpper()
            rfcazure = dtDatos.Rows(0)("rfcazure").ToString().Trim().ToUpper()

            ' Buscara si existe el registro, quiere decir que solo actualizara
            Dim azureExiste = service.SQLSelectAsDataTable("SELECT guid FROM flujoconcentrado WHERE rfc = '" & rfc & "' AND guid = '" & flujoGuid & "'")
            service.Reset()

            ' An existing remote row with this rfc and guid is updated in place; otherwise a new
            ' one is inserted.
            If azureExiste.Rows.Count > 0 Then
                service.CreateUpdate("flujoconcentrado", "rfc = '" & rfc & "' AND guid = '" & flujoGuid & "'")
            Else
                service.CreateInsert("flujoconcentrado")
            End If

            service.AddField("rfc", rfc)
            service.AddField("guid", flujoGuid)

            service.AddField("dispositivo", dtDatos.Rows(0)("iddispositivo"))
            service.AddField("sucursal", sucursal.Rows(0)("sucursal"))

            service.AddField("flujo", flujoSync("flujo"))
            service.AddField("abono", flujoSync("abono"))
            service.AddField("concepto", flujoSync("concepto"))
            service.AddField("ing_eg", flujoSync("ing_eg"))
            service.AddField("importe", flujoSync("importe"))
            ' Dates are sent as yyyy-MM-dd text. Convert.ToDateTime throws on DBNull, which ends
            ' the whole run through Main's handler.
            service.AddField("fecha", Convert.ToDateTime(flujoSync("fecha")).ToString("yyyy-MM-dd"))
            service.AddField("hora", flujoSync("hora"))
            service.AddField("moneda", flujoSync("moneda"))
            service.AddField("estacion", flujoSync("estacion"))
            ' Single quotes in the user name are doubled for the literal; an unknown user yields
            ' an empty nombreusuario.
            Dim usuario As Object = sql.SQLTable("SELECT nombre FROM usuarios WHERE usuario = '" & Replace("" & flujoSync("usuario"), "'", "''") & "'", ConnectionString)
            service.AddField("usuario", flujoSync("usuario"))
            If usuario.Rows.Count > 0 Then
                service.AddField("nombreusuario", usuario.Rows(0)("nombre"))
            Else
                service.AddField("nombreusuario", "")
            End If
            service.AddField("usufecha", Convert.ToDateTime(flujoSync("usufecha")).ToString("yyyy-MM-dd"))
            service.AddField("modulo", flujoSync("modulo"))
            service.AddField("venta", flujoSync("venta"))
            service.AddField("corte", flujoSync("corte"))
            service.AddField("cierretienda", flujoSync("cierretienda"))
            service.AddField("tipo_cam", flujoSync("tipo_cam"))
            service.AddField("cargo", flujoSync("cargo"))
            service.AddField("concepto2", flujoSync("concepto2"))
            ' Concatenating with an empty string turns DBNull into empty text.
            service.AddField("banco", "" & flujoSync("banco"))
            service.AddField("cheque", "" & flujoSync("cheque"))
            service.AddField("verificado", gf.Val2(flujoSync("verificado")))
            service.AddField("id_cobdet", gf.Val2(flujoSync("id_cobdet")))

            service.AddField("observaciones", "" & flujoSync("observaciones"))
            service.AddField("NumeroCorte", gf.Val2(flujoSync("NumeroCorte")))
            service.AddField("areadenegocio", dtDatos.Rows(0)("areadenegocio").ToString().Trim().ToUpper())
            ' A missing fechaCorte falls back to the usufecha date.
            if IsDBNull(flujoSync("fechaCorte")) Then
                service.AddField("fechaCorte", Convert.ToDateTime(flujoSync("usufecha")).ToString("yyyy-MM-dd"))
            Else
                service.AddField("fechaCorte", Convert.ToDateTime(flujoSync("fechaCorte")).ToString("yyyy-MM-dd"))
            End If
            service.AddField("guid", flujoGuid)
            service.AddField("statusazure", "" & flujoSync("statusazure"))

            statusazure = service.Exec()

            ' Any result other than "Ok." is logged with the generated statement and leaves the
            ' local row unmarked, so the next run retries it.
            If statusazure <> "Ok." Then
                logErrorFile("Error al salvar registro tabla flujo: " & statusazure & service.SQL)
            Else
                ' Setting statusazure drops the row out of both selection queries.
                Console.WriteLine(sql.SQLExec("UPDATE flujo SET statusazure = 'Ok.' WHERE flujo = " & flujoSync("flujo").ToString()))
            End If
        Next

    End Sub


    ''' <summary>
    ''' Writes to AppPath\interface\LogyyyyMMdd.txt, giving one file per day, with each entry
    ''' prefixed by the current time and ended with CRLF. A failed write is ignored so logging never
    ''' throws, and the message still goes to the console.
    ''' </summary>
    Sub logErrorFile(ByVal sData As String)
        sData &= vbCr & vbLf
        Dim gf As New SQLCloud.SQLCloudTools
        Dim sTxt
        sTxt = AppPath & "\interface"
        sTxt = String.Format("{0}\Log{1:yyyyMMdd}.txt", sTxt, Now)

        Try
            File.AppendAllText(sTxt, Now.ToString & " --- " & sData)
        Catch ex As Exception

        End Try

        Console.Write(sData)
    End Sub

End Class
