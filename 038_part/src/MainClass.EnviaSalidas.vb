' Copies completed outbound documents (salidas) and their line items (salpart) from the local
' database to the remote one, then flags them as exported locally. Each run takes at most 50
' unexported rows with estado 'CO', newest f_emision first. A document is inserted only when the
' remote side has no row with the same salidaremota and business area. The header insert returns
' the new remote id that every line item references, and the header and items share one remote
' transaction. The local exportado flag is set only after a commit, or when the remote copy
' already exists.
Imports SQLCloud

Partial Public Class MainClass
    Sub EnviaSalidas()
        Dim r As String = ""
        Dim resultado As String = ""
        Dim error_servidor As Boolean = False
        Console.WriteLine("Salidas de la sucursal ")
        ' Adds the exportado column that the query below filters on and the final update sets; the
        ' statement is issued on every call.
        sql.SQLExec("ALTER TABLE salidas ADD exportado INT NOT NULL DEFAULT((0))")
        Dim dt As Object = sql.SQLTable("SELECT TOP 50 * FROM salidas WHERE exportado = 0 And estado = 'CO' ORDER BY f_emision DESC", ConnectionString)
        Dim cfd As Object = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        Dim econfig As Object = sql.SQLTable("SELECT * FROM econfig", ConnectionString)
        ' Every remote row is tagged with the business area from the first cfd_datos row, so with
        ' no such row nothing is sent.
        If cfd.Rows.Count = 0 Then Exit Sub
        For Each drt As DataRow In dt.Rows
            ' Lets pending window messages run between documents while a long export is in
            ' progress.
            Application.DoEvents()
            ' The local salida number plus the business area identify a document remotely. On a
            ' match the insert is skipped and the document is only flagged as exported below. This
            ' covers a document sent on an earlier run whose local flag was never set.
            Dim dtSalida As Object = sqlRemoto.SQLTable("SELECT salida FROM salidas WHERE salidaremota = " & drt("salida") & " AND areadenegocio = '" & Replace("" & cfd.Rows(0)("areadenegocio"), "'", "''") & "'", sqlRemoto.ConnectionString)
            If dtSalida.Rows.Count = 0 Then
                ' The document and its line items are written in one remote transaction.
                sqlRemoto.SQLExec("BEGIN TRANSACTION trans1")
                ' The flag is shared across loop iterations, so it is cleared for each document
                ' before its items are sent.
                error_servidor = False
                sqlRemoto.Reset()
                sqlRemoto.CreateInsert("salidas")
                sqlRemoto.AddField("OCUPADO", 0) 'Lo tomo para mi.
                sqlRemoto.AddField("TIPO_DOC", drt.Item("Tipo_doc"))
                sqlRemoto.AddField("F_EMISION", drt.Item("f_emision"))
                sqlRemoto.AddField("IMPORTE", drt.Item("Importe"))
                sqlRemoto.AddField("COSTO", drt.Item("Costo"))
                sqlRemoto.AddField("ALMACEN", drt.Item("Almacen"))
                sqlRemoto.AddField("ESTADO", drt.Item("Estado"))
                sqlRemoto.AddField("OBSERV", "" & drt("Observ"))
                sqlRemoto.AddField("DATOS", drt.Item("datos"))
                sqlRemoto.AddField("USUARIO", drt.Item("Usuario"))
                sqlRemoto.AddField("USUFECHA", drt.Item("Usufecha"))
                sqlRemoto.AddField("USUHORA", drt.Item("Usuhora"))
                ' Nullable source columns get defaults here: empty text for codes, 0 for the
                ' numeric flag, and the current time for fecharetorno.
                If IsDBNull(drt.Item("traspaso")) Then
                    sqlRemoto.AddField("TRASPASO", "")
                Else
                    sqlRemoto.AddField("TRASPASO", drt.Item("traspaso"))
                End If
                sqlRemoto.AddField("ALMT", drt.Item("almt"))
                sqlRemoto.AddField("ESTRASPASO", drt.Item("estraspaso"))
                If IsDBNull(drt.Item("sucursal")) Then
                    sqlRemoto.AddField("SUCURSAL", "")
                Else
                    sqlRemoto.AddField("SUCURSAL", drt.Item("sucursal"))
                End If
                If IsDBNull(drt.Item("esparasucursal")) Then
                    sqlRemoto.AddField("ESPARASUCURSAL", 0)
                Else
                    sqlRemoto.AddField("ESPARASUCURSAL", drt.Item("esparasucursal"))
                End If
                If IsDBNull(drt.Item("entsuc")) Then
                    sqlRemoto.AddField("ENTSUC", "")
                Else
                    sqlRemoto.AddField("ENTSUC", drt.Item("entsuc"))
                End If
                If IsDBNull(drt.Item("folio")) Then
                    sqlRemoto.AddField("FOLIO", "")
                Else
                    sqlRemoto.AddField("FOLIO", drt.Item("folio"))
                End If
                sqlRemoto.AddField("ESTACION", drt.Item("estacion"))
                If IsDBNull(drt.Item("fecharetorno")) Then
                    sqlRemoto.AddField("FECHARETORNO", Now)
                Else
                    sqlRemoto.AddField("FECHARETORNO", drt.Item("fecharetorno"))
                End If
                If IsDBNull(drt.Item("origen")) Then
                    sqlRemoto.AddField("ORIGEN", "")
                Else
                    sqlRemoto.AddField("ORIGEN", drt.Item("origen"))
                End If
                If IsDBNull(drt.Item("destino")) Then
                    sqlRemoto.AddField("DESTINO", "")
                Else
                    sqlRemoto.AddField("DESTINO", drt.Item("destino"))
                End If
                sqlRemoto.AddField("AREADENEGOCIO", cfd.Rows(0)("areadenegocio"))
                sqlRemoto.AddField("SALIDAREMOTA", drt.Item("salida"))
                ' Stores the user's display name from the local usuarios table, and falls back to
                ' the user code when no row matches.
                Dim regs As Object = sql.SQLTable("SELECT nombre FROM usuarios WHERE usuario = '" & Replace("" & drt.Item("Usuario"), "'", "''") & "'", ConnectionString)
                If regs.Rows.Count > 0 Then
                    sqlRemoto.AddField("usuarionombre", regs.Rows(0)("nombre"))
                Else
                    sqlRemoto.AddField("usuarionombre", drt.Item("Usuario"))
                End If

                sqlRemoto.CreateQuery()
                Dim dtb As Object = sqlRemoto.Execute_id(sqlRemoto.SQL)
                ' Execute_id reports success as "Ok." followed by the new remote id, so for
                ' "Ok.4812" r becomes "4812". Any other reply undoes the transaction and skips the
                ' local flag update.
                If dtb.Substring(0, 3) = "Ok." Then
                    r = dtb.Substring(3)
                Else
                    Console.WriteLine("Salvando salida " & dtb)
                    sqlRemoto.SQLExec("ROLLBACK TRANSACTION trans1")
                    Continue For
                End If
                Dim det As Object = sql.SQLTable("SELECT * FROM salpart WHERE salida = " & drt("salida"), ConnectionString)
                Console.WriteLine("Importando partidas: " & det.Rows.Count)
                For Each dtp As DataRow In det.Rows
                    Application.DoEvents()
                    sqlRemoto.Reset()
                    sqlRemoto.CreateInsert("salpart")
                    ' Line items point at the remote header id held in r, not at the local salida
                    ' number.
                    sqlRemoto.AddField("SALIDA", Convert.ToDouble(gf.Val2(r)))
                    sqlRemoto.AddField("TIPO_DOC", dtp.Item("tipo_doc").ToString)
                    sqlRemoto.AddField("ARTICULO", dtp.Item("articulo"))
                    sqlRemoto.AddField("CANTIDAD", dtp.Item("cantidad"))
                    sqlRemoto.AddField("PRECIO", dtp.Item("precio"))
                    sqlRemoto.AddField("OBSERV", dtp.Item("observ"))
                    sqlRemoto.AddField("PARTIDA", dtp.Item("partida"))
                    sqlRemoto.AddField("Usuario", dtp.Item("usuario"))
                    sqlRemoto.AddField("UsuFecha", dtp.Item("usufecha"))
                    sqlRemoto.AddField("UsuHora", dtp.Item("usuhora"))
                    sqlRemoto.AddField("PRCANTIDAD", dtp.Item("prcantidad"))
                    sqlRemoto.AddField("PRDESCRIP", "" & dtp.Item("prdescrip"))
                    sqlRemoto.AddField("CLAVEADD", dtp.Item("claveadd"))
                    If IsDBNull(dtp.Item("ENSAMBLE")) Then
                        sqlRemoto.AddField("ENSAMBLE", 0)
                    Else
                        sqlRemoto.AddField("ENSAMBLE", dtp.Item("ensamble"))
                    End If
                    ' A failed item does not stop the loop; the remaining items are still
                    ' attempted before the rollback below.
                    resultado = sqlRemoto.Exec()
                    If resultado <> "Ok." Then
                        Console.WriteLine("Salvando partidas " & resultado & "-->" & sqlRemoto.SQL)
                        error_servidor = True
                    End If
                Next
                ' A failed line item undoes the whole document remotely; like a failed header, it
                ' leaves the document unexported, to be sent whole on a later run.
                If error_servidor Then
                    sqlRemoto.SQLExec("ROLLBACK TRANSACTION trans1")
                    Continue For
                End If
                sqlRemoto.SQLExec("COMMIT TRANSACTION trans1")
            End If
            ' Reached after a commit, or when the remote copy already existed. In both cases the
            ' document leaves the exportado = 0 selection for later runs.
            resultado = sql.SQLExec("UPDATE salidas SET exportado = 1 WHERE salida = " & drt("salida"))
            Console.WriteLine("Salida correctamente importada: " & drt("salida"))
        Next
    End Sub
End Class
