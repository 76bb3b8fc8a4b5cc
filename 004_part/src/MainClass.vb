'# need to add column on old systems: guid nvarchar(36) default(NEWID())
'# index for articulo in movsinvconcentrado
'# index for areadenegocio, consec in movsinvconcentrado
Public Class MainClass
    ''' <summary>
    ''' Connection string for the local SQL Server database. Every local query in salvaKardex uses
    ''' it, and it is passed unchanged to both RunFromDatabase calls.
    ''' </summary>
    Public ConnectionString As String = ""
    Public pos As Object
    Public AppPath As String
    ''' <summary>
    ''' Set to "Ok." only when salvaKardex returns without throwing. Each later step that throws
    ''' overwrites it with its exception text, so it ends up holding the last failure seen.
    ''' </summary>
    Public ReturnValue As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    ''' <summary>
    ''' Runs three steps in a fixed order, each in its own Try, so a failure is logged and the next
    ''' step still runs. For example, if salvaKardex throws and ENVIAMOVS succeeds, ReturnValue
    ''' still holds the salvaKardex error.
    ''' </summary>
    Sub Main()
        Try
            salvaKardex()
            ' salvaKardex can leave early without throwing (no cfd_datos row, or a service start
            ' error), so "Ok." is also set in those cases.
            ReturnValue = "Ok."
        Catch ex As Exception
            Me.logErrorFile("Error en salvaVentaEnAzure: " & ex.ToString)
            Console.WriteLine(ex.ToString)
            ReturnValue = ex.ToString
        End Try
        Try
            Dim oT As New SQLCloud.SQLCloudTools
            ' Runs the routine named "SUBEEXISTENCIA" with the same connection, user, station and
            ' application path, passing an empty third argument.
            oT.RunFromDatabase("SUBEEXISTENCIA", ConnectionString, "", Uid, Estacion, AppPath)
        Catch ex As Exception
            Me.logErrorFile("Error en salvaVentaEnAzure: " & ex.ToString)
            Console.WriteLine(ex.ToString)
            ReturnValue = ex.ToString
        End Try
        Try
            Dim oT As New SQLCloud.SQLCloudTools
            oT.RunFromDatabase("ENVIAMOVS", ConnectionString, "", Uid, Estacion, AppPath)
        Catch ex As Exception
            Me.logErrorFile("Error en salvaVentaEnAzure: " & ex.ToString)
            Console.WriteLine(ex.ToString)
            ReturnValue = ex.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Copies local movsinv rows into the remote movsinvconcentrado table in two passes. Each pass
    ''' handles at most 100 rows per call, newest consec first. A row is marked statusazure = 'Ok.'
    ''' only after its remote write succeeds, so failed rows are picked up again on a later call.
    ''' </summary>
    Public Sub salvaKardex()
        Dim rs, rPrd As DataTable
        Dim rSuc, rUsuario, rTipoMov As Object
        Dim oT As New SQLCloud.SQLServerTools
        Dim rfcAzure As String
        Dim oGF As New SQLCloud.GlobalFunctions

        ' The first cfd_datos row supplies rfcAzure, iddispositivo and areadenegocio for every
        ' copied row. With no row, nothing is created or sent.
        Dim rDatos As Object = oT.SQLTable("SELECT * FROM cfd_datos", Me.ConnectionString)
        If rDatos.Rows.Count = 0 Then
            Exit Sub
        End If
        Dim oSQLC As Object
        oSQLC = New SQLCloud.SQLCloud
        oSQLC.StartSQLCloud("YOUR_SQLCLOUD_ACCOUNT", "YOUR_SQLCLOUD_KEY")
        ' A non-empty errorMensaje after StartSQLCloud is treated as a failed start, and the whole
        ' copy is skipped.
        If Not String.IsNullOrEmpty(oSQLC.errorMensaje) Then
            Me.logErrorFile("Error en servicio: " & oSQLC.errorMensaje)
            Exit Sub
        End If
        ' The remote schema is declared on every run. The vbTab pieces only add whitespace inside
        ' the statement.
        Dim sSQL As String = ""
        sSQL += "CREATE TABLE IF NOT EXISTS movsinvconcentrado (" &
"ID INTEGER PRIMARY KEY ASC, " &
"RFC TEXT, " &
"DISPOSITIVO TEXT, " &
"SUCURSAL TEXT, " &
"CONSEC NUMERIC, " &
"OPERACION TEXT, " &
"MOVIMIENTO NUMERIC, " &
"ENT_SAL TEXT," & vbTab &
"TIPO_MOVIM TEXT, " &
"NO_REFEREN NUMERIC, " &
"ARTICULO TEXT, " &
"DESCRIPCION TEXT, " &
"F_MOVIM TEXT, " &
"hora TEXT, " &
"CANTIDAD NUMERIC, " &
"COSTO NUMERIC, " &
"COSTOPROMEDIO NUMERIC, "
        sSQL += "EXISTENCIA NUMERIC, " &
"VALOR NUMERIC," & vbTab &
"ALMACEN NUMERIC, " &
"EXIST_ALM NUMERIC," & vbTab &
"PRECIO_VTA NUMERIC," & vbTab &
"POR_COSTEA NUMERIC, " &
"PARTIDA NUMERIC, " &
"Cerrado NUMERIC, " &
"USUARIO TEXT," & vbTab &
"UsuFecha TEXT, " &
"UsuHora TEXT, " &
"CLAVEADD TEXT, " &
"PRCANTIDAD NUMERIC,"

        sSQL += "ID_SALIDA NUMERIC, " &
"ID_ENTRADA NUMERIC," & vbTab &
"REORDENA NUMERIC, " &
"inicial NUMERIC, " &
"exportado NUMERIC, " &
"verificado NUMERIC, " &
"inventariofisico NUMERIC," & vbTab &
"donativo NUMERIC, " &
"precio_vta_original NUMERIC, " &
"afectacosto NUMERIC," & vbTab &
"PUID TEXT,"
        sSQL += "GUID TEXT, " &
"statusazure NUMERIC, " &
"areadenegocio TEXT)"
        ' The return values of these schema statements are not inspected. The run goes on whether
        ' or not the table, indexes or columns already exist.
        oSQLC.SQLExec(sSQL)
        ' The unique (rfc, guid) key matches the lookup used later to choose between update and
        ' insert, so each local movement maps to one remote row per RFC.
        oSQLC.SQLExec("CREATE UNIQUE INDEX movsinvconcentrado_rfc_guid ON movsinvconcentrado ([rfc]  ASC,[guid]  ASC)")
        oSQLC.SQLExec("CREATE INDEX [movsinvconcentrado_articulo] ON [movsinvconcentrado]([ARTICULO]  ASC)")
        oSQLC.SQLExec("CREATE INDEX [movsinvconcentrado_areadenegocio_consec] ON [movsinvconcentrado]([areadenegocio] ASC, consec ASC)")
        oSQLC.SQLExec("ALTER TABLE movsinvconcentrado ADD COLUMN usuarionombre TEXT")
        oSQLC.SQLExec("ALTER TABLE movsinvconcentrado ADD COLUMN tipodescripcion TEXT")

        oT.SetConnection(Me.ConnectionString)
        ' Adds the tracking columns and indexes to local movsinv. In SQL Server, adding a nullable
        ' column with a default leaves existing rows NULL, and that is why the first pass below
        ' assigns GUIDs explicitly.
        oT.SQLExec("ALTER TABLE movsinv ADD GUID nvarchar(36) NULL DEFAULT(newid())")
        oT.SQLExec("ALTER TABLE movsinv ADD statusazure nvarchar(3) NULL")
        oT.SQLExec("ALTER TABLE movsinv ADD statusazure2 nvarchar(3) NULL")
        oT.SQLExec("CREATE NONCLUSTERED INDEX movisnv_statusazure2 ON movsinv (statusazure2)")
        oT.SQLExec("CREATE NONCLUSTERED INDEX movisnv_statusazure ON movsinv (statusazure)")
        oT.SQLExec("CREATE NONCLUSTERED INDEX movisnv_guid ON movsinv (guid)")
        oT.SQLExec("ALTER TABLE movsinv ADD PUID nchar(36) NULL")
        oT.SQLExec("CREATE NONCLUSTERED INDEX IX_movsinv_puid ON movsinv (PUID)")
        rfcAzure = rDatos.Rows(0)("rfcAzure")
        ' The RFC is trimmed and upper-cased once. The same value is used in the lookup, in the
        ' update filter and in the rfc field, so the three stay consistent.
        rfcAzure = rfcAzure.Trim.ToUpper
        rSuc = oT.SQLTable("SELECT sucursal FROM econfig", Me.ConnectionString)
        ' First pass: up to 100 newest rows with neither a status nor a GUID each get a new GUID,
        ' matched by consec. Rows given a GUID here can be sent in the second pass of the same
        ' call.
        rs = oT.SQLTable("SELECT TOP 100 * FROM movsinv WHERE statusazure IS NULL AND GUID IS NULL ORDER BY consec DESC", Me.ConnectionString)
        For Each rDR As DataRow In rs.Rows
            oT.SQLExec("UPDATE movsinv SET guid = '" & System.Guid.NewGuid().ToString.Trim & "' WHERE consec = " & rDR("consec"))
        Next

        ' Second pass: up to 100 newest rows that have a GUID but have not been sent yet.
        rs = oT.SQLTable("SELECT TOP 100 * FROM movsinv WHERE statusazure IS NULL AND GUID IS NOT NULL ORDER BY consec DESC", Me.ConnectionString)
        For Each rDR As DataRow In rs.Rows
            Dim guid As String = ""
            Dim dispositivo As Object
            Dim rList As Object
            ' The GUID is normalized to trimmed upper case before the lookup. If a remote row with
            ' this rfc and guid exists, it is updated; otherwise a new one is inserted.
            guid = rDR("guid").ToString.Trim.ToUpper
            dispositivo = rDatos.Rows(0)("rfcazure").ToString.Trim
            rList = oSQLC.SQLSelectAsDataTable("SELECT guid FROM movsinvconcentrado WHERE rfc = '" & rfcAzure & "' AND guid = '" & guid.Trim.ToUpper & "'")
            rPrd = oT.SQLTable("SELECT * FROM prods WHERE articulo = '" & rDR("articulo").ToString.Replace("'", "''") & "'", Me.ConnectionString)
            ' For every row the call order is Reset, then CreateUpdate or CreateInsert, then the
            ' AddField calls, and finally Exec near the end of the loop.
            oSQLC.Reset()
            If rList.Rows.Count > 0 Then
                oSQLC.CreateUpdate("movsinvconcentrado", "rfc = '" & rfcAzure & "' AND guid = '" & guid & "'")
            Else
                oSQLC.CreateInsert("movsinvconcentrado")
            End If
            oSQLC.AddField("rfc", rfcAzure)
            oSQLC.AddField("guid", guid)
            ' The dispositivo column takes iddispositivo from cfd_datos, and sucursal comes from
            ' the first econfig row.
            oSQLC.AddField("dispositivo", rDatos.Rows(0)("iddispositivo"))
            oSQLC.AddField("sucursal", rSuc.Rows(0)("sucursal"))
            oSQLC.AddField("consec", rDR("consec"))
            oSQLC.AddField("operacion", rDR("operacion"))
            oSQLC.AddField("movimiento", rDR("movimiento"))
            oSQLC.AddField("ent_sal", rDR("ent_sal"))
            oSQLC.AddField("tipo_movim", rDR("tipo_movim"))
            oSQLC.AddField("no_referen", rDR("no_referen"))
            oSQLC.AddField("articulo", rDR("articulo"))
            ' An article missing from prods is sent with an empty description.
            If rPrd.Rows.Count > 0 Then
                oSQLC.AddField("descripcion", rPrd.Rows(0)("descrip"))
            Else
                oSQLC.AddField("descripcion", "")
            End If
            ' Dates are sent as yyyy-MM-dd text, which matches the TEXT column type of the remote
            ' table.
            oSQLC.AddField("f_movim", Convert.ToDateTime(rDR("f_movim")).ToString("yyyy-MM-dd"))
            oSQLC.AddField("hora", rDR("hora"))
            oSQLC.AddField("cantidad", rDR("cantidad"))
            oSQLC.AddField("costo", rDR("costo"))
            oSQLC.AddField("costopromedio", rDR("costopromedio"))
            oSQLC.AddField("existencia", rDR("existencia"))
            ' valor, partida and the flag columns below are passed through oGF.Val2, while
            ' neighbouring numeric columns are sent as read.
            oSQLC.AddField("valor", oGF.Val2(rDR("valor")))
            oSQLC.AddField("almacen", rDR("almacen"))
            oSQLC.AddField("exist_alm", rDR("exist_alm"))
            oSQLC.AddField("precio_vta", rDR("precio_vta"))
            oSQLC.AddField("por_costea", rDR("por_costea"))
            oSQLC.AddField("partida", oGF.Val2(rDR("partida")))
            oSQLC.AddField("cerrado", rDR("cerrado"))
            oSQLC.AddField("usuario", rDR("usuario"))
            ' A null usufecha is replaced by today's date. Null id_salida and id_entrada become 0,
            ' and a null afectacosto becomes 1.
            If Not IsDBNull(rDR("usufecha")) Then
                oSQLC.AddField("usufecha", Convert.ToDateTime(rDR("usufecha")).ToString("yyyy-MM-dd"))
            Else
                oSQLC.AddField("usufecha", Now.ToString("yyyy-MM-dd"))
            End If
            oSQLC.AddField("claveadd", rDR("claveadd"))
            oSQLC.AddField("prcantidad", rDR("prcantidad"))
            If Not IsDBNull(rDR("id_salida")) Then
                oSQLC.AddField("id_salida", rDR("id_salida"))
            Else
                oSQLC.AddField("id_salida", 0)
            End If
            If Not IsDBNull(rDR("id_entrada")) Then
                oSQLC.AddField("id_entrada", rDR("id_entrada"))
            Else
                oSQLC.AddField("id_entrada", 0)
            End If
            oSQLC.AddField("reordena", rDR("reordena"))
            oSQLC.AddField("inicial", oGF.Val2(rDR("inicial")))
            oSQLC.AddField("exportado", oGF.Val2(rDR("exportado")))
            oSQLC.AddField("verificado", oGF.Val2(rDR("verificado")))
            oSQLC.AddField("inventariofisico", oGF.Val2(rDR("inventariofisico")))
            oSQLC.AddField("donativo", rDR("donativo"))
            oSQLC.AddField("precio_vta_original", oGF.Val2(rDR("precio_vta_original")))
            oSQLC.AddField("areadenegocio", rDatos.Rows(0)("areadenegocio"))
            If Not IsDBNull(rDR("afectacosto")) Then
                oSQLC.AddField("afectacosto", rDR("afectacosto"))
            Else
                oSQLC.AddField("afectacosto", 1)
            End If

            ' Concatenating with "" turns a DBNull puid into an empty string in Visual Basic.
            oSQLC.AddField("puid", "" & rDR("puid"))
            oSQLC.AddField("guid", rDR("guid"))
            ' The user's display name is looked up locally. An unknown user is sent with an empty
            ' name.
            rUsuario = oT.SQLTable("SELECT nombre FROM usuarios WHERE usuario = '" & rDR("usuario").ToString.Replace("'", "''") & "'", ConnectionString)
            If rUsuario.Rows.Count > 0 Then
                oSQLC.AddField("usuarionombre", rUsuario.Rows(0)("nombre"))
            Else
                oSQLC.AddField("usuarionombre", "")
            End If
            rTipoMov = oT.SQLTable("SELECT * FROM tipominv WHERE TIPO_MOVIM = '" & rDR("tipo_movim").ToString.Replace("'", "''") & "'", ConnectionString)
            ' When tipominv has no match, type "TK" is labelled "VENTA" and any other type gets an
            ' empty description.
            If rTipoMov.Rows.Count > 0 Then
                oSQLC.AddField("tipodescripcion", rTipoMov.Rows(0)("descrip"))
            Else
                If rDR("tipo_movim") = "TK" Then
                    oSQLC.AddField("tipodescripcion", "VENTA")
                Else
                    oSQLC.AddField("tipodescripcion", "")
                End If
            End If
            Dim rRes As Object
            ' Any result other than "Ok." is logged, and the row is skipped without marking, so
            ' its statusazure stays NULL and it is retried on a later call.
            rRes = oSQLC.Exec
            If rRes <> "Ok." Then
                Me.logErrorFile("Error al salvar registro tabla movsinv: " & rRes)
                Continue For
            End If
            oT.SetConnection(Me.ConnectionString)
            ' Marking by consec takes the row out of both passes on later calls.
            Console.WriteLine(oT.SQLExec("UPDATE movsinv SET statusazure = '" & "Ok." & "' WHERE consec = " & rDR("consec").ToString))
        Next
    End Sub

    ''' <summary>
    ''' Appends a timestamped line to a daily file named LogyyyyMMdd.txt under AppPath\interface.
    ''' Any error while writing the file is swallowed, and the message is still echoed to the
    ''' console.
    ''' </summary>
    Public Sub logErrorFile(ByVal sData As String)
        sData &= vbNewLine
        Dim sArchivo As Object
        Dim oT As New SQLCloud.SQLCloudTools
        sArchivo = String.Format("{0}\Log{1:yyyyMMdd}.txt", Me.AppPath & "\interface", Now)
        Try
            IO.File.AppendAllText(sArchivo, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub

End Class
