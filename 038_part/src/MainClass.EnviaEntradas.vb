' Copies completed stock receipts and their line items from the local database to a remote one, in
' batches of up to 50 per call. For each unexported receipt with estado 'CO' (newest issue date
' first), it asks the remote side whether a row already carries this local number and business
' area. If none does, it inserts the header and then its line items inside one named remote
' transaction, and commits only when every insert answered "Ok.". The local row is flagged as
' exported after a commit or when the remote copy already existed. A failure rolls the remote work
' back and leaves the row for a later run.
Imports SQLCloud

Partial Public Class MainClass

    Public Sub EnviaEntradas()
        Dim re, dat, cfg As Object
        Dim entrada As String = ""
        Dim reentrada As Object
        Dim resultado As String = ""
        Dim rds As Object
        Dim rf As DataRow
        Dim rd2 As Object
        Dim r As DataRow
        Dim hayError As Boolean = False


        Console.WriteLine("Entradas de la sucursal ")
        ' Makes sure the exportado flag column exists before the query below filters on it; the
        ' default of 0 makes rows that already exist count as not yet exported. The outcome of
        ' this statement is not checked, so once the column exists, later runs carry on regardless
        ' of what this returns.
        sql.SQLExec("ALTER TABLE entradas ADD exportado INT NOT NULL DEFAULT((0))")
        ' Only the 50 newest unexported completed receipts are taken per call; older ones wait for
        ' later calls as newer ones get flagged.
        re = sql.SQLTable("SELECT TOP 50 * FROM entradas WHERE exportado = 0 And estado = 'CO' ORDER BY f_emision DESC", ConnectionString)
        dat = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        cfg = sql.SQLTable("SELECT * FROM econfig", ConnectionString)

        ' The first cfd_datos row supplies the business area that tags every exported receipt, so
        ' with no such row nothing is sent or flagged.
        If dat.Rows.Count = 0 Then

        Else
            For Each rf In re.Rows

                Application.DoEvents()
                ' buscar existencia por entrada
                reentrada = sqlRemoto.SQLTable("SELECT entrada FROM entradas WHERE entradaremota = " & rf("entrada") & " AND areadenegocio = '" & Replace("" & dat.Rows(0)("areadenegocio"), "'", "''") & "'", sqlRemoto.connectionstring)
                ' The remote copy is identified by the pair of ENTRADAREMOTA (the local receipt
                ' number written below) and the business area. A match skips the insert and goes
                ' straight to flagging the local row, so a receipt sent earlier is never
                ' duplicated.
                If reentrada.Rows.Count = 0 Then
                    ' The document and its line items are written in one remote transaction.
                    sqlRemoto.SQLExec("BEGIN TRANSACTION trans1")
                    hayError = False
                    ' Clears the builder left from the previous receipt or line item so its fields
                    ' do not carry into this insert.
                    sqlRemoto.Reset()
                    sqlRemoto.CreateInsert("entradas")
                    sqlRemoto.AddField("OCUPADO", 0)
                    sqlRemoto.AddField("TIPO_DOC", rf.Item("Tipo_doc"))
                    ' Null local values are replaced with fixed defaults: 0 for numbers, an empty
                    ' string for text, the current time for F_VENC, 1 for TIPO_CAM and MXN for
                    ' MONEDA.
                    If IsDBNull(rf.Item("factura")) Then
                        sqlRemoto.AddField("FACTURA", 0)
                    Else
                        sqlRemoto.AddField("FACTURA", rf.Item("factura"))
                    End If
                    sqlRemoto.AddField("F_EMISION", rf.Item("f_emision"))
                    If IsDBNull(rf.Item("f_venc")) Then
                        sqlRemoto.AddField("F_VENC", Now)
                    Else
                        sqlRemoto.AddField("F_VENC", rf.Item("f_venc"))
                    End If
                    If IsDBNull(rf.Item("proveedor")) Then
                        sqlRemoto.AddField("PROVEEDOR", "")
                    Else
                        sqlRemoto.AddField("PROVEEDOR", rf.Item("proveedor"))
                    End If
                    sqlRemoto.AddField("IMPORTE", rf.Item("Importe"))
                    sqlRemoto.AddField("COSTO", rf.Item("Costo"))
                    sqlRemoto.AddField("ALMACEN", rf.Item("Almacen"))
                    sqlRemoto.AddField("ESTADO", rf.Item("Estado"))
                    sqlRemoto.AddField("OBSERV", "" & rf.Item("Observ"))
                    If IsDBNull(rf.Item("tipo_cam")) Then
                        sqlRemoto.AddField("TIPO_CAM", 1)
                    Else
                        sqlRemoto.AddField("TIPO_CAM", rf.Item("tipo_cam"))
                    End If
                    If IsDBNull(rf.Item("moneda")) Then
                        sqlRemoto.AddField("MONEDA", "MXN")
                    Else
                        sqlRemoto.AddField("MONEDA", rf.Item("Moneda"))
                    End If

                    sqlRemoto.AddField("DATOS", rf.Item("datos"))
                    sqlRemoto.AddField("USUARIO", rf.Item("Usuario"))
                    sqlRemoto.AddField("USUFECHA", rf.Item("Usufecha"))
                    sqlRemoto.AddField("USUHORA", rf.Item("Usuhora"))
                    If IsDBNull(rf.Item("sucursal")) Then
                        sqlRemoto.AddField("SUCURSAL", "")
                    Else
                        sqlRemoto.AddField("SUCURSAL", rf.Item("sucursal"))
                    End If
                    If IsDBNull(rf.Item("ensamble")) Then
                        sqlRemoto.AddField("ENSAMBLE", 0)
                    Else
                        sqlRemoto.AddField("ENSAMBLE", rf.Item("ensamble"))
                    End If
                    If IsDBNull(rf.Item("pedimentos")) Then
                        sqlRemoto.AddField("PEDIMENTOS", "")
                    Else
                        sqlRemoto.AddField("PEDIMENTOS", rf.Item("pedimentos"))
                    End If
                    If IsDBNull(rf.Item("origen")) Then
                        sqlRemoto.AddField("ORIGEN", "")
                    Else
                        sqlRemoto.AddField("ORIGEN", rf.Item("origen"))
                    End If
                    If IsDBNull(rf.Item("destino")) Then
                        sqlRemoto.AddField("DESTINO", "")
                    Else
                        sqlRemoto.AddField("DESTINO", rf.Item("destino"))
                    End If

                    sqlRemoto.AddField("AREADENEGOCIO", dat.Rows(0)("areadenegocio"))

                    sqlRemoto.AddField("ENTRADAREMOTA", rf.Item("entrada"))

                    ' Stores the user's display name from the local usuarios table, falling back
                    ' to the raw user code when no match is found; quotes in the code are doubled
                    ' for the literal.
                    rds = sql.SQLTable("SELECT nombre FROM usuarios WHERE usuario = '" & Replace("" & rf.Item("Usuario"), "'", "''") & "'", ConnectionString)
                    If rds.Rows.Count > 0 Then
                        sqlRemoto.AddField("usuarionombre", rds.Rows(0)("nombre"))
                    Else
                        sqlRemoto.AddField("usuarionombre", rf.Item("Usuario"))
                    End If

                    sqlRemoto.CreateQuery()
                    ' A successful insert returns "Ok." followed by the new remote key. For
                    ' example, "Ok.1234" gives entrada = "1234", and the line items below are
                    ' linked to that key.
                    reentrada = sqlRemoto.Execute_id(sqlRemoto.SQL())
                    If reentrada.Substring(0, 3) = "Ok." Then
                        entrada = reentrada.Substring(3)
                    Else
                        ' On any other reply the header is rolled back and the receipt keeps
                        ' exportado = 0, so it is retried whole on the next call.
                        Console.WriteLine("Salvando entrada " & reentrada)
                        sqlRemoto.SQLExec("ROLLBACK TRANSACTION trans1")
                        Continue For
                    End If

                    ' Importar partidas
                    rd2 = sql.SQLTable("SELECT * FROM entpart WHERE entrada = " & rf.Item("entrada"), ConnectionString)
                    Console.WriteLine("Importando partidas: " & rd2.Rows.Count)
                    For Each r In rd2.Rows
                        Application.DoEvents()

                        sqlRemoto.Reset()
                        sqlRemoto.CreateInsert("entpart")
                        ' Line items point at the remote header key obtained above, not at the
                        ' local receipt number, so they attach to the newly inserted remote
                        ' header.
                        sqlRemoto.AddField("ENTRADA", Convert.ToDouble(gf.Val2(entrada)))
                        sqlRemoto.AddField("TIPO_DOC", r.Item("tipo_doc").ToString())
                        sqlRemoto.AddField("ARTICULO", r.Item("articulo"))

                        sqlRemoto.AddField("CANTIDAD", r.Item("cantidad"))
                        sqlRemoto.AddField("PRECIO", r.Item("precio"))
                        sqlRemoto.AddField("OBSERV", r.Item("observ"))
                        sqlRemoto.AddField("PARTIDA", r.Item("partida"))
                        sqlRemoto.AddField("Usuario", r.Item("usuario"))
                        sqlRemoto.AddField("UsuFecha", r.Item("usufecha"))
                        sqlRemoto.AddField("UsuHora", r.Item("usuhora"))
                        sqlRemoto.AddField("PRCANTIDAD", r.Item("prcantidad"))
                        sqlRemoto.AddField("PRDESCRIP", "" & r.Item("prdescrip"))
                        sqlRemoto.AddField("CLAVEADD", r.Item("claveadd"))
                        If IsDBNull(r.Item("ensamble")) Then
                            sqlRemoto.AddField("ENSAMBLE", 0)
                        Else
                            sqlRemoto.AddField("ENSAMBLE", r.Item("ensamble"))
                        End If

                        ' Any reply other than exactly "Ok." marks the whole receipt as failed.
                        ' The loop still runs over the remaining items, so each failing insert is
                        ' logged together with its SQL.
                        resultado = sqlRemoto.Exec()
                        If resultado <> "Ok." Then
                            Console.WriteLine("Salvando partidas " & resultado & "-->" & sqlRemoto.SQL())
                            hayError = True
                        End If


                    Next

                    ' A failed line item undoes the whole document remotely; like a failed header, it
                    ' leaves the document unexported, to be sent whole on a later run.
                    If hayError Then
                        sqlRemoto.SQLExec("ROLLBACK TRANSACTION trans1")
                        Continue For
                    End If
                    sqlRemoto.SQLExec("COMMIT TRANSACTION trans1")
                End If

                ' Reached only after a commit or when the remote copy already existed; this
                ' removes the receipt from future batches. The result is stored but not checked
                ' before the success message is printed.
                resultado = sql.SQLExec("UPDATE entradas SET exportado = 1 WHERE entrada = " & rf.Item("entrada"))
                Console.WriteLine("Entrada correctamente importada: " & rf.Item("entrada"))

            Next
        End If

    End Sub

End Class
