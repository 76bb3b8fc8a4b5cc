' Copies local inventory movement rows (movsinv) to a remote database, keyed by the branch RFC
' read from cfd_datos plus a per-row GUID. Both schemas first get the branch and device columns
' and a (sucursal, guid) index. Next, GUIDs are filled in for up to 400 local rows, and up to 400
' unexported rows are sent one at a time. A local row is flagged exportado = 1 only after its
' remote write returns "Ok.", so a failure ends the call and leaves the remaining rows for a later
' one.
Imports System.Windows.Forms
Partial Public Class MainClass
    Public Sub salvaKardex()
        Dim sqlt As New SQLCloud.SQLServerTools
        Dim mes As Object
        Dim g As New SQLCloud.GlobalFunctions

        Dim dt As Object = sqlt.SQLTable("SELECT * FROM cfd_datos", Me.ConnectionString)
        ' Without a cfd_datos row there is no RFC, device id or business area to tag exported rows
        ' with, so the method returns without touching either database.
        If dt.Rows.Count() = 0 Then
            Exit Sub
        End If

        Dim RFCP As String = dt.Rows(0)("rfcAzure").ToString().Trim().ToUpper

        RFCP = RFCP.Trim.ToUpper

        sqlt.SetConnection(Me.ConnectionString)
        ' These schema statements are reissued on every call and their results are not inspected,
        ' so they do not stop the export when the column or index already exists.
        sqlt.SQLExec("ALTER TABLE movsinv ADD GUID nvarchar(36) NULL DEFAULT(newid())")
        sqlt.SQLExec("ALTER TABLE movsinv ADD sucursal NVARCHAR(50)")
        sqlt.SQLExec("ALTER TABLE movsinv ADD dispositivo NVARCHAR(50)")
        sqlt.SQLExec("CREATE INDEX movsinv_rfc_guid ON movsinv (sucursal, guid)")

        ' The remote table gets the same branch and device columns and the (sucursal, guid) index
        ' that the existence lookup in the loop filters on.
        sqlRemoto.SQLExec("ALTER TABLE movsinv ADD sucursal NVARCHAR(50)")
        sqlRemoto.SQLExec("ALTER TABLE movsinv ADD dispositivo NVARCHAR(50)")
        sqlRemoto.SQLExec("CREATE INDEX movsinv_rfc_guid ON movsinv (sucursal, guid)")

        ' GUIDs are assigned before the export query runs, so exported rows carry a stable key
        ' across retries. Only 400 are filled per call; rows still without one wait for a later call.
        Dim mesSinGuid As Object = sqlt.SQLTable("SELECT TOP 400 * FROM movsinv  WHERE GUID IS NULL", Me.ConnectionString)
        For Each mesR As DataRow In mesSinGuid.Rows
            ' Each row gets its own freshly generated GUID, matched by consec, the local row
            ' number.
            sqlt.SQLExec("UPDATE movsinv" &
                         " SET guid = '" & Guid.NewGuid.ToString() &
                        "' WHERE consec = " & mesR("consec"))
        Next

        Dim sucursalconfig As Object = sqlt.SQLTable("SELECT sucursal FROM econfig", Me.ConnectionString)

        ' Only rows that already carry a GUID qualify, so rows that received one in the step above
        ' can be exported in the same call.
        mes = sqlt.SQLTable("SELECT TOP 400 * FROM movsinv  WHERE exportado IS NULL AND GUID IS NOT NULL", Me.ConnectionString)
        For Each mesR As DataRow In mes.Rows()
            ' Each remote round trip can take time, and this keeps the window responsive
            ' meanwhile.
            Application.DoEvents()
            Dim guid As String = ""

            guid = mesR("guid").ToString.Trim.ToUpper

            Dim exErr As Object
            ' Looking up the branch RFC and GUID decides between update and insert, so a row sent
            ' again overwrites its remote copy instead of duplicating it.
            Dim guidR As Object = sqlRemoto.SQLTable("SELECT guid FROM movsinv" &
                                                     " WHERE sucursal = '" & RFCP.Replace("'", "''") & "'" &
                                                     " AND guid = '" & guid.Trim.ToUpper.Replace("'", "''") & "'",
                                                     sqlRemoto.ConnectionString)
            ' Clears the previous row's pending statement and fields before this row's statement
            ' is built.
            sqlRemoto.Reset()
            If guidR.Rows.Count > 0 Then
                sqlRemoto.CreateUpdate("movsinv", "sucursal = '" & RFCP.Replace("'", "''") & "' AND guid = '" & guid.Replace("'", "''") & "'")
            Else
                sqlRemoto.CreateInsert("movsinv")
            End If
            sqlRemoto.AddField("sucursal", RFCP)
            sqlRemoto.AddField("guid", guid)
            sqlRemoto.AddField("dispositivo", dt.Rows(0)("iddispositivo"))

            sqlRemoto.AddField("operacion", mesR("operacion"))
            sqlRemoto.AddField("movimiento", mesR("movimiento"))
            sqlRemoto.AddField("ent_sal", mesR("ent_sal"))
            sqlRemoto.AddField("tipo_movim", mesR("tipo_movim"))
            sqlRemoto.AddField("no_referen", mesR("no_referen"))
            sqlRemoto.AddField("articulo", mesR("articulo"))
            ' Dates are sent as yyyy-MM-dd text, which drops any time of day.
            sqlRemoto.AddField("f_movim", Convert.ToDateTime(mesR("f_movim")).ToString("yyyy-MM-dd"))

            sqlRemoto.AddField("hora", mesR("hora"))
            sqlRemoto.AddField("cantidad", mesR("cantidad"))
            sqlRemoto.AddField("costo", mesR("costo"))
            sqlRemoto.AddField("costopromedio", mesR("costopromedio"))
            sqlRemoto.AddField("existencia", mesR("existencia"))
            sqlRemoto.AddField("valor", Convert.ToDouble(g.Val2(mesR("valor"))))
            sqlRemoto.AddField("almacen", mesR("almacen"))
            sqlRemoto.AddField("exist_alm", mesR("exist_alm"))
            sqlRemoto.AddField("precio_vta", mesR("precio_vta"))
            sqlRemoto.AddField("por_costea", mesR("por_costea"))
            sqlRemoto.AddField("partida", Convert.ToDouble(g.Val2(mesR("partida"))))
            sqlRemoto.AddField("cerrado", mesR("cerrado"))
            sqlRemoto.AddField("usuario", mesR("usuario"))
            ' A missing usufecha is replaced by the date of the export.
            If Not IsDBNull(mesR("usufecha")) Then
                sqlRemoto.AddField("usufecha", Convert.ToDateTime(mesR("usufecha")).ToString("yyyy-MM-dd"))
            Else
                sqlRemoto.AddField("usufecha", Now.ToString("yyyy-MM-dd"))
            End If
            sqlRemoto.AddField("claveadd", mesR("claveadd"))
            sqlRemoto.AddField("prcantidad", mesR("prcantidad"))
            ' Missing entry, exit and reorder ids are sent as 0, and a missing afectacosto is sent
            ' as 1.
            If Not IsDBNull(mesR("id_salida")) Then
                sqlRemoto.AddField("id_salida", mesR("id_salida"))
            Else
                sqlRemoto.AddField("id_salida", 0)
            End If
            If Not IsDBNull(mesR("id_entrada")) Then
                sqlRemoto.AddField("id_entrada", mesR("id_entrada"))
            Else
                sqlRemoto.AddField("id_entrada", 0)
            End If
            If Not IsDBNull(mesR("reordena")) Then
                sqlRemoto.AddField("reordena", mesR("reordena"))
            Else
                sqlRemoto.AddField("reordena", 0)
            End If
            sqlRemoto.AddField("inicial", Convert.ToDouble(g.Val2(mesR("inicial"))))
            sqlRemoto.AddField("exportado", Convert.ToDouble(g.Val2(mesR("exportado"))))
            sqlRemoto.AddField("verificado", Convert.ToDouble(g.Val2(mesR("verificado"))))
            sqlRemoto.AddField("inventariofisico", Convert.ToDouble(g.Val2(mesR("inventariofisico"))))
            sqlRemoto.AddField("donativo", mesR("donativo"))
            sqlRemoto.AddField("precio_vta_original", Convert.ToDouble(g.Val2(mesR("precio_vta_original"))))
            If Not IsDBNull(mesR("afectacosto")) Then
                sqlRemoto.AddField("afectacosto", mesR("afectacosto"))
            Else
                sqlRemoto.AddField("afectacosto", 1)
            End If
            ' Concatenating with "" turns a DBNull puid into an empty string.
            sqlRemoto.AddField("puid", "" & mesR("puid"))
            sqlRemoto.AddField("areadenegocio", dt.Rows(0)("areadenegocio"))

            ' The local consec is stored remotely as consecremoto, linking the remote copy back to
            ' its source row.
            sqlRemoto.AddField("consecremoto", mesR("consec"))

            ' The remote copy stores the user's display name from the local usuarios table and
            ' falls back to the login itself when no match exists.
            Dim dtUsr As Object = sqlt.SQLTable("SELECT nombre FROM usuarios WHERE usuario = '" & mesR("Usuario").ToString.Replace("'", "''") & "'", Me.ConnectionString)
            If dtUsr.Rows.Count > 0 Then
                sqlRemoto.AddField("usuarionombre", dtUsr.Rows(0)("nombre"))
            Else
                sqlRemoto.AddField("usuarionombre", mesR("Usuario"))
            End If

            exErr = sqlRemoto.Exec
            ' On any result other than "Ok.", the current row stays unflagged and later rows are
            ' not attempted, so the next call resumes from that row.
            If exErr <> "Ok." Then
                logErrorFile("Error al salvar registro tabla movsinv: " & exErr)
                Exit Sub
            End If
            ' The local flag is written only after the remote write succeeded, so a row is never
            ' marked exported without a remote copy.
            sqlt.SetConnection(Me.ConnectionString)
            Console.WriteLine(mesR("consec") & " " & sqlt.SQLExec("UPDATE movsinv SET exportado = 1 WHERE consec = " & mesR("consec").ToString))
        Next

    End Sub

End Class
