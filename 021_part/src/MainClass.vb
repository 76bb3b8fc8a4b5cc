' Copies unexported local inventory movement rows (movsinv) to a remote database, tags each with a
' branch key read from cfd_datos, and marks each copied row as exported locally. salvaKardex first
' adds columns and an index to both the local and remote movsinv tables and backfills missing
' GUIDs locally. It then upserts up to 4000 pending rows remotely, matching on branch plus GUID.
' Failures go through logErrorFile to a daily text file under AppPath\interface and to the
' console. ConnectionString and AppPath must be set before use, and nothing here connects
' sqlRemoto, so it must already point at the remote database.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports SQLCloud
Imports System.Security.Cryptography
Imports System.Math
Imports IO = System.IO

Public Class MainClass
    ''' <summary>
    ''' Local database connection string; with the empty default, the first query has nothing to
    ''' connect to.
    ''' </summary>
    Public ConnectionString As String = ""
    Public pos
    ''' <summary>
    ''' Root folder for the log files; logs are written to its interface subfolder.
    ''' </summary>
    Public AppPath As String
    Public ReturnValue As String = ""
    Public sql As New SQLCloud.SQLServerTools
    Public sqlRemoto As New SQLCloud.SQLServerTools

    Public Sub Main()
    End Sub


    Public Sub salvaKardex()
        Dim gn As New GlobalFunctions
        Dim sucursal As String
        Dim rsConfig
        Dim tablamov

        Dim trfc = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)

        ' Without a cfd_datos row there is no branch key, so nothing is exported.
        If trfc.Rows.Count = 0 Then Exit Sub

        ' The branch key is part of the remote match key, so it is trimmed and uppercased to
        ' compare consistently.
        sucursal = trfc.Rows(0)("rfcAzure").ToString.Trim.ToUpper

        sucursal = sucursal.Trim.ToUpper

        sql.SetConnection(ConnectionString)
        ' The return values of these schema statements are discarded, so they run on every call
        ' whether or not the columns and index already exist.
        sql.SQLExec("ALTER TABLE movsinv ADD GUID nvarchar(36) NULL DEFAULT(newid())")
        sql.SQLExec("ALTER TABLE movsinv ADD sucursal NVARCHAR(50)")
        sql.SQLExec("ALTER TABLE movsinv ADD dispositivo NVARCHAR(50)")

        sql.SQLExec("CREATE INDEX movsinv_rfc_guid ON movsinv (sucursal, guid)")
        ' Rows created before the GUID column existed get one here, so every row has a key for the
        ' remote lookup.
        sql.SQLExec("UPDATE movsinv SET guid = newid() WHERE guid IS NULL")

        sqlRemoto.SQLExec("ALTER TABLE movsinv ADD sucursal NVARCHAR(50)")
        sqlRemoto.SQLExec("ALTER TABLE movsinv ADD dispositivo NVARCHAR(50)")

        sqlRemoto.SQLExec("CREATE INDEX movsinv_rfc_guid ON movsinv (sucursal, guid)")

        rsConfig = sql.SQLTable("SELECT sucursal FROM econfig", ConnectionString)

        ' Each call exports at most 4000 rows. Because successful rows are flagged as exported,
        ' repeated calls work through the backlog.
        tablamov = sql.SQLTable("SELECT TOP 4000 * FROM movsinv  WHERE exportado IS NULL", ConnectionString)

        For Each ven As DataRow In tablamov.Rows
            System.Windows.Forms.Application.DoEvents()
            Dim guid As String = ""
            ' Uppercased so it matches the uppercased value used in the remote lookup and stored
            ' remotely.
            guid = ven.Item("guid").ToString.Trim.ToUpper

            'query para verificar si existe el registo
            Dim existeregistro = sqlRemoto.SQLTable("SELECT guid FROM movsinv WHERE sucursal = '" & sucursal.Replace("'", "''") & "' AND guid = '" & guid.Trim.ToUpper.Replace("'", "''") & "'", sqlRemoto.ConnectionString())
            ' Clears the fields of the previous row's statement before the next one is built.
            sqlRemoto.Reset()

            ' Upsert: a row with the same branch and GUID is updated, otherwise a new one is
            ' inserted. The same GUID under two branches gives two separate remote rows.
            If existeregistro.Rows.Count > 0 Then
                sqlRemoto.CreateUpdate("movsinv", "sucursal = '" & sucursal.Replace("'", "''") & "' AND guid = '" & guid.Replace("'", "''") & "'")
            Else
                sqlRemoto.CreateInsert("movsinv")
            End If
            sqlRemoto.AddField("sucursal", sucursal)
            sqlRemoto.AddField("guid", guid)
            ' The device id comes from the first config row, so it is the same for every exported
            ' row.
            sqlRemoto.AddField("dispositivo", trfc.Rows(0)("iddispositivo"))
            sqlRemoto.AddField("operacion", ven.Item("operacion"))
            sqlRemoto.AddField("movimiento", ven.Item("movimiento"))
            sqlRemoto.AddField("ent_sal", ven.Item("ent_sal"))
            sqlRemoto.AddField("tipo_movim", ven.Item("tipo_movim"))
            sqlRemoto.AddField("no_referen", ven.Item("no_referen"))
            sqlRemoto.AddField("articulo", ven.Item("articulo"))
            ' The date is sent as yyyy-MM-dd text, dropping any time part. The time travels
            ' separately in hora.
            sqlRemoto.AddField("f_movim", Convert.ToDateTime(ven.Item("f_movim")).ToString("yyyy-MM-dd"))
            sqlRemoto.AddField("hora", ven.Item("hora"))
            sqlRemoto.AddField("cantidad", ven.Item("cantidad"))
            sqlRemoto.AddField("costo", ven.Item("costo"))
            sqlRemoto.AddField("costopromedio", ven.Item("costopromedio"))
            sqlRemoto.AddField("existencia", ven.Item("existencia"))
            sqlRemoto.AddField("valor", CDbl(gn.Val2(ven.Item("valor"))))
            sqlRemoto.AddField("almacen", ven.Item("almacen"))
            sqlRemoto.AddField("exist_alm", ven.Item("exist_alm"))
            sqlRemoto.AddField("precio_vta", ven.Item("precio_vta"))
            sqlRemoto.AddField("por_costea", ven.Item("por_costea"))
            sqlRemoto.AddField("partida", CDbl(gn.Val2(ven.Item("partida"))))
            sqlRemoto.AddField("cerrado", ven.Item("cerrado"))
            sqlRemoto.AddField("usuario", ven.Item("usuario"))
            ' A null user date is replaced with today's date.
            If Not (IsDBNull(ven.Item("usufecha"))) Then
                sqlRemoto.AddField("usufecha", Convert.ToDateTime(ven.Item("usufecha")).ToString("yyyy-MM-dd"))
            Else
                sqlRemoto.AddField("usufecha", Now.ToString("yyyy-MM-dd"))
            End If
            sqlRemoto.AddField("claveadd", ven.Item("claveadd"))
            sqlRemoto.AddField("prcantidad", ven.Item("prcantidad"))
            ' Null id_salida, id_entrada and reordena default to 0, and a null afectacosto
            ' defaults to 1.
            If Not (IsDBNull(ven.Item("id_salida"))) Then
                sqlRemoto.AddField("id_salida", ven.Item("id_salida"))
            Else
                sqlRemoto.AddField("id_salida", 0)
            End If

            If Not (IsDBNull(ven.Item("id_entrada"))) Then
                sqlRemoto.AddField("id_entrada", ven.Item("id_entrada"))
            Else
                sqlRemoto.AddField("id_entrada", 0)
            End If

            If Not (IsDBNull(ven.Item("reordena"))) Then
                sqlRemoto.AddField("reordena", ven.Item("reordena"))
            Else
                sqlRemoto.AddField("reordena", 0)
            End If

            sqlRemoto.AddField("inicial", CDbl(gn.Val2(ven.Item("inicial"))))
            sqlRemoto.AddField("exportado", CDbl(gn.Val2(ven.Item("exportado"))))
            sqlRemoto.AddField("verificado", CDbl(gn.Val2(ven.Item("verificado"))))
            sqlRemoto.AddField("inventariofisico", CDbl(gn.Val2(ven.Item("inventariofisico"))))
            sqlRemoto.AddField("donativo", ven.Item("donativo"))
            sqlRemoto.AddField("precio_vta_original", CDbl(gn.Val2(ven.Item("precio_vta_original"))))
            If Not (IsDBNull(ven.Item("afectacosto"))) Then
                sqlRemoto.AddField("afectacosto", ven.Item("afectacosto"))
            Else
                sqlRemoto.AddField("afectacosto", 1)
            End If

            ' In VB, concatenating with "" turns a DBNull puid into an empty string.
            sqlRemoto.AddField("puid", "" & ven.Item("puid"))
            Dim resp = sqlRemoto.Exec()

            ' Any reply other than "Ok." stops the whole batch. The failing row stays unexported,
            ' so it is retried on the next call.
            If resp <> "Ok." Then
                logErrorFile("Error al salvar registro tabla movsinv: " & resp)
                Exit Sub
            End If

            sql.SetConnection(ConnectionString)
            ' The local row is flagged only after the remote write succeeded. Its consec and the
            ' update result are printed.
            Console.WriteLine(ven.Item("consec") & " " & sql.SQLExec("UPDATE movsinv SET exportado = 1 WHERE consec = " & ven.Item("consec").ToString))
            'Grabar el visto bueno en el punto de venta
        Next
    End Sub

    ''' <summary>
    ''' Appends a timestamped line to the current day's log file and echoes it to the console.
    ''' </summary>
    Public Sub logErrorFile(sData As String)
        sData &= vbCrLf
        Dim logFN

        Dim st As New SQLCloud.SQLCloudTools

        ' Produces AppPath\interface\LogyyyyMMdd.txt, so each day gets its own file.
        logFN = String.Format("{0}\Log{1:yyyyMMdd}.txt", AppPath & "\interface", Now)
        ' Write errors, such as a missing interface folder, are swallowed so logging never throws.
        ' The console output below still happens.
        Try
            IO.File.AppendAllText(logFN, Now.ToString & " --- " & sData)

        Catch ex As Exception
        End Try

        Console.Write(sData)
    End Sub

End Class
