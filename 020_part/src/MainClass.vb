Imports System.Data.SqlClient
Imports System.IO
Imports System.Threading

''' <summary>
''' Runs one synchronization pass of warehouse transfers between the local SQL Server database and
''' the cloud store reached through SQLCloud, and posts the resulting stock movements locally.
''' Public fields carry configuration set by the caller plus values Main reads from cfd_datos. The
''' inventory helpers below (AfectaInventario, InsertaMovsInv and the assembly routines) serve the
''' receive path and call each other recursively for kits.
''' </summary>
Public Class MainClass

    Public PanrentClass As Object
    ''' <summary>
    ''' Connection string of the local SQL Server database. Every local helper here opens its own
    ''' connection from it, and Main never assigns it, so it has to be set before Main runs.
    ''' </summary>
    Public ConnectionString As String
    ''' <summary>
    ''' Late-bound cloud client, so calls such as StartSQLCloud, SQLSelectAsDataTable and SQLExec
    ''' resolve at run time. Inserts follow the sequence Reset, CreateInsert, AddField for each
    ''' column, CreateQuery, then Exec, whose result is the text "Ok." on success.
    ''' </summary>
    Public SQLCloudNew As Object = New SQLCloud.SQLCloud
    Public tools As New SQLCloud.SQLCloudTools
    Public MyParameters As String = ""
    Public POS, SQLBuilder As Object
    Public Uid As String = "SYS"
    Public Estacion As String = "SYS"
    Public sEstacion As String = ""
    ''' <summary>
    ''' Folder that logErrorFile writes its daily log file into.
    ''' </summary>
    Public AppPath As String = ""
    Public GlobalFunctions As Object
    Public dtDatosSQL, dtDatosSQLite As DataTable
    Public sTablaVentas As String = "ventas"
    Public sTablaPartVta As String = "partvta"
    Public sTablaProds As String = "prods"
    Public sTablaClavesAdd As String = "clavesadd"
    Public noReferencia As Integer = 0
    Public ValEntrada As DataTable
    Public ValPartida As DataTable
    Public idPartida As String
    Public bDescargarOperaciones As Boolean = True
    Public bProcesaMensajesDeLaNube As Boolean = True
    Public bAfectarInventario As Boolean = True
    Public bAfectaExistenciaPorDispositivo As Boolean = False
    Public tr As Thread
    ''' <summary>
    ''' Device identifier read from cfd_datos.iddispositivo. It is the origin key when uploading
    ''' transfers and the destination key (column sucursal) when downloading them; when it is empty,
    ''' Main skips all transfer work.
    ''' </summary>
    Public sSucursalOrigen As String = ""
    ''' <summary>
    ''' Warehouse number read from cfd_datos.almacen. Received entries and their stock changes go to
    ''' this warehouse, and a value of 0 or less makes Main skip the transfer steps.
    ''' </summary>
    Public numAlmacen As Int32 = 0

    ''' <summary>
    ''' Entry point of one pass, and the order matters: local schema columns are added first, then
    ''' the cloud session is opened with credentials from cfd_datos and the device is checked, and
    ''' only then do the three transfer steps run. Any failure before the transfer steps is logged
    ''' and ends the pass without touching transfer data.
    ''' </summary>
    Sub Main()
        ' Adds the identificador columns that RecibeTraspasosDeLaNube reads and writes on
        ' entradas; it runs before anything else so that those statements find the column.
        ActualizaBasesDeDatos()
        Dim dtParametros As Object
        Dim errorDetail As String

        Try
            dtParametros = SQLTable("SELECT * FROM cfd_datos", ConnectionString)
            ' Without a configuration row nothing is known about the device or its credentials, so
            ' the pass ends silently.
            If dtParametros.Rows.Count() = 0 Then Exit Sub

            sSucursalOrigen = dtParametros.Rows(0).Item("iddispositivo").ToString()
            ' A non-numeric almacen value throws here and is logged by the Catch below, which ends
            ' the pass.
            numAlmacen = Convert.ToInt32(dtParametros.Rows(0).Item("almacen").ToString)

            SQLCloudNew.StartSQLCloud(dtParametros.Rows(0).Item("usuarioAzure").ToString.Trim(), dtParametros.Rows(0).Item("passwordazure").ToString())

            ' StartSQLCloud reports failure through errorMensaje rather than by throwing, so the
            ' text is checked explicitly.
            If Not String.IsNullOrEmpty(SQLCloudNew.errorMensaje) Then
                logErrorFile("Error en SERVICIO: " & SQLCloudNew.errorMensaje)
                Exit Sub
            End If

            ' The returned text counts as a failure whenever it contains "Error:"; any other text
            ' lets the pass continue.
            errorDetail = POS.obtenerDispositivo(dtParametros.Rows(0).Item("rfcAzure").ToString(), dtParametros.Rows(0).Item("iddispositivo").ToString())
            If errorDetail.IndexOf("Error:") >= 0 Then
                logErrorFile(errorDetail)
                Exit Sub
            End If

            ' Both a device id and a positive warehouse are required. The steps run in this order
            ' so that entry numbers assigned by destinations are recorded locally first, then
            ' pending outgoing transfers are uploaded, and finally incoming ones are downloaded.
            ' The two Boolean results are not checked, so a failed upload does not stop the
            ' download.
            If sSucursalOrigen <> "" And numAlmacen > 0 Then
                ActualizaInfoDelTraspaso()
                EnviaTraspasosALaNube()
                RecibeTraspasosDeLaNube()
            End If
        Catch ex As Exception
            logErrorFile("Error en SERVICIO: " & ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Copies back to local salidas the entry number that the receiving device stored in the cloud
    ''' row. Only transfers sent from this device, already downloaded and with a nonzero entSucursal
    ''' are read; for example, a cloud row with salida 120 and entSucursal 57 runs UPDATE salidas
    ''' SET entsuc = 57 WHERE salida = 120.
    ''' </summary>
    Sub ActualizaInfoDelTraspaso()
        Try
            Dim dt As DataTable = SQLCloudNew.SQLSelectAsDataTable("SELECT salida, entSucursal FROM traspasos WHERE sucursalOrigen = '" & sSucursalOrigen & "' AND descargado = 1 AND entSucursal <> 0")
            For i As Integer = 0 To dt.Rows.Count - 1
                ' ExecSQL logs and returns its own errors, so one failed update does not stop the
                ' remaining rows.
                ExecSQL("UPDATE salidas SET entsuc = " & dt.Rows(i)("entSucursal").ToString() & " WHERE salida = " & dt.Rows(i)("salida").ToString(), ConnectionString)
            Next

        Catch ex As Exception
            logErrorFile("Error en función ActualizaInfoDelTraspaso: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Uploads each completed local transfer that is not yet synchronized, as one cloud traspasos
    ''' header plus one partidasTraspasos row per salpart line. A transfer becomes visible to
    ''' receivers only when its header gets completo = 1, which happens after all lines are written
    ''' and the local row is marked sincronizado = 1. Returns False and stops at the first failure,
    ''' leaving later rows for the next pass.
    ''' </summary>
    Function EnviaTraspasosALaNube() As Boolean
        Try
            Dim noTraspaso As Integer = 0
            Dim salidasIns As Integer = 0
            Dim s = ""
            ' Candidates are local outgoing transfers with estado 'CO', flagged for the cloud and
            ' still at sincronizado = 0; setting that flag to 1 later keeps a row from being sent
            ' twice.
            Dim dtDatos As DataTable = GlobalFunctions.SQLTable("SELECT * FROM salidas WHERE estado = 'CO' AND sincronizado = 0 AND traspasoNube = 1", ConnectionString)

            Console.WriteLine("Enviando traspasos: " & dtDatos.Rows.Count)

            ' Both statements run on every pass and their result text is ignored, so the error
            ' returned once the column or index already exists does not affect the upload.
            SQLCloudNew.SQLExec("ALTER TABLE traspasos ADD COLUMN completo NUMERIC")
            SQLCloudNew.SQLExec("CREATE INDEX traspasos_completo ON traspasos (completo)")

            For i As Integer = 0 To dtDatos.Rows.Count - 1

                salidasIns = Convert.ToInt32(dtDatos.Rows(i).Item("salida").ToString())
                ' The cloud header is keyed by origin device plus local salida number; a header
                ' left by an earlier pass is reused rather than inserted again.
                Dim dtDatos2 As DataTable = SQLCloudNew.SQLSelectAsDataTable("SELECT id FROM traspasos WHERE sucursalOrigen = '" & sSucursalOrigen & "' AND salida = " & salidasIns)
                If dtDatos2.Rows.Count() = 0 Then
                    SQLCloudNew.Reset()
                    SQLCloudNew.CreateInsert("traspasos")
                    SQLCloudNew.AddField("sucursalOrigen", sSucursalOrigen)
                    SQLCloudNew.AddField("salida", salidasIns)
                    SQLCloudNew.AddField("descargado", 0)
                    SQLCloudNew.AddField("tipo_doc", "T-")
                    ' Dates are stored in the cloud as eight-digit yyyyMMdd integers. A value that
                    ' is not a valid date throws, and the Catch then ends the whole upload.
                    SQLCloudNew.AddField("f_emision", Convert.ToInt32(Convert.ToDateTime(dtDatos.Rows(i).Item("f_emision").ToString()).ToString("yyyyMMdd")))
                    SQLCloudNew.AddField("importe", Val2(dtDatos.Rows(i).Item("importe").ToString()))
                    SQLCloudNew.AddField("costo", Val2(dtDatos.Rows(i).Item("costo").ToString()))
                    SQLCloudNew.AddField("almacen", Val2(dtDatos.Rows(i).Item("almacen").ToString()))
                    SQLCloudNew.AddField("observ", dtDatos.Rows(i).Item("observ").ToString())
                    SQLCloudNew.AddField("datos", dtDatos.Rows(i).Item("datos").ToString())
                    SQLCloudNew.AddField("usuario", dtDatos.Rows(i).Item("usuario").ToString())
                    SQLCloudNew.AddField("usufecha", Convert.ToInt32(Convert.ToDateTime(dtDatos.Rows(i).Item("usufecha").ToString()).ToString("yyyyMMdd")))
                    SQLCloudNew.AddField("usuhora", dtDatos.Rows(i).Item("usuhora").ToString())
                    SQLCloudNew.AddField("sucursal", dtDatos.Rows(i).Item("sucursal").ToString())
                    ' entSucursal and descargado both start at 0 and are later set by the
                    ' receiving device; ActualizaInfoDelTraspaso reads entSucursal back once it is
                    ' nonzero.
                    SQLCloudNew.AddField("entSucursal", 0)
                    SQLCloudNew.AddField("folio", Convert.ToInt32(dtDatos.Rows(i).Item("folio").ToString()))
                    SQLCloudNew.AddField("estacion", dtDatos.Rows(i).Item("estacion").ToString())
                    SQLCloudNew.AddField("GUIDsalida", dtDatos.Rows(i).Item("GUIDSalida").ToString())
                    ' completo starts at 0, so receivers, which read only rows with completo = 1,
                    ' ignore this header until all of its lines exist.
                    SQLCloudNew.AddField("completo", 0)

                    SQLCloudNew.CreateQuery()
                    s = SQLCloudNew.Exec()

                    ' A failed header insert stops the upload before any lines are written. The
                    ' local row stays at sincronizado = 0 and is retried on the next pass.
                    If s <> "Ok." Then
                        logErrorFile("Error en función EnviaTraspasosALaNube: " & s)
                        Return False
                    Else
                        dtDatos2 = Nothing
                        ' Exec does not return the cloud id, so the new header is read back by the
                        ' same origin and salida key to get the id that the lines must reference.
                        dtDatos2 = SQLCloudNew.SQLSelectAsDataTable("SELECT id FROM traspasos WHERE sucursalOrigen = '" & sSucursalOrigen & "' AND salida = " & salidasIns)
                        If dtDatos2.Rows.Count > 0 Then
                            noTraspaso = Convert.ToInt32(dtDatos2.Rows(0).Item("id").ToString())
                        End If
                    End If
                Else
                    noTraspaso = Convert.ToInt32(dtDatos2.Rows(0).Item("id").ToString())
                End If

                dtDatos2 = Nothing
                Dim dtDatos3 As DataTable = GlobalFunctions.SQLTable("SELECT * FROM salpart WHERE salida = " & salidasIns, ConnectionString)
                For j As Integer = 0 To dtDatos3.Rows.Count - 1
                    SQLCloudNew.Reset()
                    SQLCloudNew.CreateInsert("partidasTraspasos")
                    ' Every line points at the header id found or created above.
                    SQLCloudNew.AddField("idTraspaso", noTraspaso)
                    SQLCloudNew.AddField("articulo", dtDatos3.Rows(j).Item("articulo").ToString())
                    SQLCloudNew.AddField("cantidad", Val2(dtDatos3.Rows(j).Item("cantidad").ToString()))
                    SQLCloudNew.AddField("precio", Val2(dtDatos3.Rows(j).Item("precio").ToString()))
                    SQLCloudNew.AddField("observ", dtDatos3.Rows(j).Item("observ").ToString())
                    SQLCloudNew.AddField("id_salida", Convert.ToInt32(dtDatos3.Rows(j).Item("id_salida").ToString()))
                    SQLCloudNew.AddField("prCantidad", Val2(dtDatos3.Rows(j).Item("prCantidad").ToString()))
                    SQLCloudNew.AddField("prDescrip", dtDatos3.Rows(j).Item("prDescrip").ToString())
                    SQLCloudNew.AddField("claveAdd", dtDatos3.Rows(j).Item("claveAdd").ToString())
                    SQLCloudNew.AddField("costo", Val2(dtDatos3.Rows(j).Item("costo").ToString()))
                    SQLCloudNew.CreateQuery()
                    s = SQLCloudNew.Exec()

                    ' When a line fails, all lines already written for this header are deleted,
                    ' trying the DELETE up to three times and stopping at the first "Ok.", so the
                    ' next pass starts from no lines. The header keeps completo = 0.
                    If s <> "Ok." Then
                        dtDatos3 = Nothing
                        If SQLCloudNew.SQLExec("DELETE FROM partidasTraspasos WHERE idTraspaso = " & noTraspaso) <> "Ok." Then
                            If SQLCloudNew.SQLExec("DELETE FROM partidasTraspasos WHERE idTraspaso = " & noTraspaso) <> "Ok." Then
                                SQLCloudNew.SQLExec("DELETE FROM partidasTraspasos WHERE idTraspaso = " & noTraspaso)
                            End If
                        End If
                        Console.WriteLine("Error en función EnviaTraspasosALaNube: " & s)
                        logErrorFile("Error en función EnviaTraspasosALaNube: " & s)
                        Return False
                    End If
                Next

                ' Marks the local transfer as sent. If that fails, the cloud lines are removed the
                ' same way and the upload stops, so the row is picked up again without a receiver
                ' ever seeing it.
                If ExecSQL("UPDATE salidas SET sincronizado = 1 WHERE salida = " & salidasIns, ConnectionString) <> "Ok." Then
                    If SQLCloudNew.SQLExec("DELETE FROM partidasTraspasos WHERE idTraspaso = " & noTraspaso) <> "Ok." Then
                        If SQLCloudNew.SQLExec("DELETE FROM partidasTraspasos WHERE idTraspaso = " & noTraspaso) <> "Ok." Then
                            SQLCloudNew.SQLExec("DELETE FROM partidasTraspasos WHERE idTraspaso = " & noTraspaso)
                        End If
                    End If
                    Return False
                Else
                    ' Setting completo = 1 is the last step and releases the transfer to
                    ' receivers. A failure here is only logged; the local row stays marked as sent
                    ' and the loop continues.
                    Dim rs As String = SQLCloudNew.SQLExec("UPDATE traspasos SET completo = 1 WHERE id = " & noTraspaso)
                    If rs = "Ok." Then
                        Console.WriteLine("Envio de traspasos Finalizado!!!")
                    Else
                        logErrorFile("Error al subir traspaso: " & noTraspaso & " -->" & rs)
                    End If
                End If

                dtDatos3 = Nothing
            Next

            dtDatos = Nothing

            Return True
        Catch ex As Exception

            Console.WriteLine("Error en función EnviaTraspasosALaNube: " & ex.ToString)
            logErrorFile("Error en función EnviaTraspasosALaNube: " & ex.ToString)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Downloads transfers addressed to this device and turns each one into a local entry in this
    ''' order: entpart lines, the entradas header with estado 'PE', the cloud row marked as
    ''' downloaded with the local entry number, then inventory for each line, after which the entry
    ''' is set to 'CO' with the transfer GUID. A failure marking the cloud row rolls back the local
    ''' entry, while an inventory failure leaves the entry in 'PE'. Returns True only when no row
    ''' had a resolvable origin name.
    ''' </summary>
    Function RecibeTraspasosDeLaNube() As Boolean
        Dim noTraspaso As Integer = 0
        Dim noEntrada As Integer = 0
        Dim noPartidaEntrada As Integer = 0
        Try
            Dim sucursalOrigen = ""
            Dim sucursalDestino = ""
            Dim sDispositivoOrigen = ""
            Dim GUIDSalida = ""
            Dim numRegistros As Integer = 0
            Dim strListaTraspasos As String = ""
            Dim dtPartidasDeTraspaso As DataTable
            Dim dtDatos As DataTable
            Dim dtDatosSucursal As Object
            Dim dtEntradas As Object
            Dim idEntrada As Integer = 0
            Dim idPartidaEntrada As Integer = 0

            ' A single local connection and command are reused for every insert in the pass and
            ' closed at the end.
            Dim cnTraspaso As New SqlConnection
            Dim cmdTraspaso As SqlCommand

            ' The configuration is read again and the cloud session is restarted with the same
            ' credentials that Main used.
            Dim dtSucursal As Object = SQLTable("SELECT * FROM cfd_datos", ConnectionString)
            If dtSucursal.Rows.Count() = 0 Then Exit Function

            SQLCloudNew.StartSQLCloud(dtSucursal.Rows(0).Item("usuarioAzure").ToString.Trim(), dtSucursal.Rows(0).Item("passwordazure").ToString())
            cnTraspaso.ConnectionString = ConnectionString
            cnTraspaso.Open()
            cmdTraspaso = cnTraspaso.CreateCommand()

            ' Only rows addressed to this device (sucursal), not yet downloaded and released by
            ' the sender with completo = 1 are taken, oldest id first.
            dtDatos = SQLCloudNew.SQLSelectAsDataTable("SELECT * FROM traspasos WHERE sucursal = '" & sSucursalOrigen & "' AND descargado = 0 AND completo = 1 ORDER BY id")

            Console.WriteLine("Recibiendo traspasos: " & dtDatos.Rows.Count)

            For i As Integer = 0 To dtDatos.Rows.Count - 1

                sucursalOrigen = ""
                sucursalDestino = ""

                ' Device rows map the origin and destination ids to display names. A missing row
                ' leaves the name empty, which later gives empty origen and destino codes and
                ' keeps that origin out of the notification list.
                dtDatosSucursal = SQLCloudNew.SQLSelectAsDataTable("SELECT * FROM dispositivos WHERE dispositivo = '" & dtDatos.Rows(i).Item("sucursalOrigen") & "'")
                If dtDatosSucursal.Rows.Count > 0 Then
                    sucursalOrigen = dtDatosSucursal.Rows(0).Item("nombre").ToString()
                    sDispositivoOrigen = dtDatosSucursal.Rows(0).Item("dispositivo").ToString().Trim()
                    strListaTraspasos = strListaTraspasos & sucursalOrigen & vbCrLf
                End If

                dtDatosSucursal = SQLCloudNew.SQLSelectAsDataTable("SELECT * FROM dispositivos WHERE dispositivo = '" & dtDatos.Rows(i).Item("sucursal").ToString() & "'")
                If dtDatosSucursal.Rows.Count > 0 Then
                    sucursalDestino = dtDatosSucursal.Rows(0).Item("nombre").ToString()
                End If

                GUIDSalida = dtDatos.Rows(i).Item("GUIDSalida")

                ' An entry whose identificador equals the transfer GUID means this transfer was
                ' already applied. The GUID is written there only after every line has updated
                ' inventory, so only entries that finished that step match.
                dtEntradas = SQLTableParams("SELECT * FROM entradas WHERE identificador = @identificador ", New SqlParameter("@identificador", GUIDSalida.ToString))

                If dtEntradas.Rows.Count = 0 Then
                    ' The entry number comes from the MovEnt counter in consec; the same number is
                    ' used as entrada and as no_referen on both the lines and the header.
                    noEntrada = TraeSiguiente("MovEnt")
                    dtPartidasDeTraspaso = SQLCloudNew.SQLSelectAsDataTable("SELECT * FROM partidasTraspasos WHERE idTraspaso = " & dtDatos.Rows(i).Item("id").ToString())
                    numRegistros = 0
                    For p As Integer = 0 To dtPartidasDeTraspaso.Rows.Count - 1
                        ' Each line gets its own id from the entpart counter.
                        idPartidaEntrada = TraeSiguiente("entpart")
                        cmdTraspaso.CommandText = "INSERT INTO entpart (entrada, tipo_doc, no_referen, articulo, cantidad, precio, observ, partida, id_entrada, usuario, usufecha, usuhora, prcantidad, prdescrip, claveadd) VALUES (@entrada, @tipo_doc, @no_referen, @articulo, @cantidad, @precio, @observ, @partida, @id_entrada, @usuario, @usufecha, @usuhora, @prcantidad, @prdescrip, @claveadd)"
                        cmdTraspaso.Parameters.AddWithValue("entrada", noEntrada)
                        cmdTraspaso.Parameters.AddWithValue("tipo_doc", "T+")
                        cmdTraspaso.Parameters.AddWithValue("no_referen", noEntrada)
                        cmdTraspaso.Parameters.AddWithValue("articulo", dtPartidasDeTraspaso.Rows(p).Item("articulo").ToString())
                        cmdTraspaso.Parameters.AddWithValue("cantidad", Val2(dtPartidasDeTraspaso.Rows(p).Item("cantidad").ToString()))
                        cmdTraspaso.Parameters.AddWithValue("precio", Val2(dtPartidasDeTraspaso.Rows(p).Item("precio").ToString()))
                        cmdTraspaso.Parameters.AddWithValue("observ", dtPartidasDeTraspaso.Rows(p).Item("observ").ToString())
                        ' partida is stored as 0 on every line; each line is identified by
                        ' id_entrada.
                        cmdTraspaso.Parameters.AddWithValue("partida", 0)
                        cmdTraspaso.Parameters.AddWithValue("id_entrada", idPartidaEntrada)
                        cmdTraspaso.Parameters.AddWithValue("usuario", "MyBusiness")
                        cmdTraspaso.Parameters.AddWithValue("usufecha", Now.ToString("yyyyMMdd"))
                        cmdTraspaso.Parameters.AddWithValue("usuhora", Now.ToString("HH:mm:ss"))
                        cmdTraspaso.Parameters.AddWithValue("prcantidad", Val2(dtPartidasDeTraspaso.Rows(p).Item("prCantidad").ToString()))
                        cmdTraspaso.Parameters.AddWithValue("prdescrip", dtPartidasDeTraspaso.Rows(p).Item("prDescrip").ToString())
                        cmdTraspaso.Parameters.AddWithValue("claveadd", dtPartidasDeTraspaso.Rows(p).Item("claveAdd").ToString())
                        cmdTraspaso.ExecuteNonQuery()
                        ' The same command object is reused for the next line and for the header,
                        ' so its parameters are cleared after each execution to avoid duplicate
                        ' names.
                        cmdTraspaso.Parameters.Clear()
                        cmdTraspaso.Dispose()
                        numRegistros = numRegistros + 1
                    Next

                    ' The header is written only when every line was inserted; an insert error
                    ' throws before this point and is handled by the outer Catch.
                    If dtPartidasDeTraspaso.Rows.Count = numRegistros Then
                        cmdTraspaso.CommandText = "INSERT INTO entradas (entrada, ocupado, tipo_doc, factura, f_emision, f_venc, proveedor, importe, costo, almacen, estado, observ, tipo_cam, moneda, datos, usuario, usufecha, usuhora, origen, destino, identificador) VALUES (@entrada, @ocupado, @tipo_doc, @factura, @f_emision, @f_venc, @proveedor, @importe, @costo, @almacen, @estado, @observ, @tipo_cam, @moneda, @datos, @usuario, @usufecha, @usuhora, @origen, @destino, @identificador)"
                        cmdTraspaso.Parameters.AddWithValue("entrada", noEntrada)
                        cmdTraspaso.Parameters.AddWithValue("ocupado", 0)
                        cmdTraspaso.Parameters.AddWithValue("tipo_doc", "T+")
                        ' The sender's salida number is kept in factura, and the cloud f_emision
                        ' is copied into both f_emision and f_venc.
                        cmdTraspaso.Parameters.AddWithValue("factura", Convert.ToInt32(dtDatos.Rows(i).Item("salida").ToString()))
                        cmdTraspaso.Parameters.AddWithValue("f_emision", dtDatos.Rows(i).Item("f_emision").ToString())
                        cmdTraspaso.Parameters.AddWithValue("f_venc", dtDatos.Rows(i).Item("f_emision").ToString())
                        cmdTraspaso.Parameters.AddWithValue("proveedor", "")
                        cmdTraspaso.Parameters.AddWithValue("importe", 0)
                        cmdTraspaso.Parameters.AddWithValue("costo", 0)
                        cmdTraspaso.Parameters.AddWithValue("almacen", numAlmacen)
                        ' The entry starts in 'PE' and moves to 'CO' only after inventory has been
                        ' updated for all of its lines.
                        cmdTraspaso.Parameters.AddWithValue("estado", "PE")
                        cmdTraspaso.Parameters.AddWithValue("observ", "Entrada automatica del almacen de distribución que corresponde a la salida: " & dtDatos.Rows(i).Item("salida").ToString() & " con folio: " & dtDatos.Rows(i).Item("folio").ToString() & " de la sucursal: " & dtDatos.Rows(i).Item("sucursalOrigen").ToString())
                        cmdTraspaso.Parameters.AddWithValue("tipo_cam", 1)
                        cmdTraspaso.Parameters.AddWithValue("moneda", "MN")
                        cmdTraspaso.Parameters.AddWithValue("datos", "")
                        cmdTraspaso.Parameters.AddWithValue("usuario", "MyBusiness")
                        cmdTraspaso.Parameters.AddWithValue("usufecha", Now.ToString("yyyyMMdd"))
                        cmdTraspaso.Parameters.AddWithValue("usuhora", Now.ToString("HH:mm:ss"))
                        ' origen and destino hold the first four characters of the device names;
                        ' for example, "Centro" becomes "Cent". Any name shorter than four
                        ' characters, including an empty one, is stored as "".
                        If sucursalOrigen.ToString().Length >= 4 Then
                            cmdTraspaso.Parameters.AddWithValue("origen", "" & sucursalOrigen.ToString().Substring(0, 4))
                        Else
                            cmdTraspaso.Parameters.AddWithValue("origen", "")
                        End If

                        If sucursalDestino.ToString().Length >= 4 Then
                            cmdTraspaso.Parameters.AddWithValue("destino", "" & sucursalDestino.ToString().Substring(0, 4))
                        Else
                            cmdTraspaso.Parameters.AddWithValue("destino", "")
                        End If
                        ' identificador starts empty, so the duplicate check above does not treat
                        ' this entry as finished until inventory succeeds.
                        cmdTraspaso.Parameters.AddWithValue("identificador", "")
                        cmdTraspaso.ExecuteNonQuery()
                        cmdTraspaso.Parameters.Clear()
                        cmdTraspaso.Dispose()

                        ' Marking the cloud row stores the local entry number in entSucursal,
                        ' which the sender later copies into its salidas.entsuc. If the update
                        ' fails, the local lines and header are deleted so that the transfer is
                        ' downloaded again on the next pass.
                        If SQLCloudNew.SQLExec("UPDATE Traspasos SET entSucursal = " & noEntrada & ", descargado = 1 WHERE GUIDSalida = '" & GUIDSalida & "'") <> "Ok." Then
                            logErrorFile("Error al procesar el traspaso: " & GUIDSalida)
                            ExecSQLParams("DELETE FROM entpart WHERE entrada = @entrada", New SqlParameter("@entrada", noEntrada))
                            ExecSQLParams("DELETE FROM entradas WHERE entrada = @entrada", New SqlParameter("@entrada", noEntrada))
                        Else
                            ' afectar inventario
                            Try
                                ' Each line is posted as an "E" movement of type "T+" into
                                ' numAlmacen, with the line price passed as both price and cost. A
                                ' False result throws with the article code, so the remaining
                                ' lines are skipped.
                                For j = 0 To dtPartidasDeTraspaso.Rows.Count - 1
                                    If Not AfectaInventario("E", False, Val2(dtPartidasDeTraspaso.Rows(j).Item("precio").ToString()), Val2(dtPartidasDeTraspaso.Rows(j).Item("precio").ToString()),
                                                          dtPartidasDeTraspaso.Rows(j).Item("articulo").ToString(), Val2(dtPartidasDeTraspaso.Rows(j).Item("cantidad").ToString()),
                                                          idPartidaEntrada, "T+", "T+", 0, Now, 0, 0, "", Decimal.One, numAlmacen) Then Throw New Exception(dtPartidasDeTraspaso.Rows(j).Item("articulo").ToString())
                                Next
                                ' This point is reached only when every line updated inventory:
                                ' the entry closes as 'CO' and receives the GUID that marks it as
                                ' applied.
                                Call ExecSQLParams("UPDATE entradas SET estado = 'CO' , identificador = @identificador WHERE entrada = " & noEntrada, New SqlParameter("@identificador", GUIDSalida.ToString))
                            Catch ex As Exception
                                Console.WriteLine("Error al afectar inventario de la transferencia: " & GUIDSalida)
                                logErrorFile("Error al afectar inventario de la transferencia: " & GUIDSalida)

                            End Try
                        End If

                    End If
                    dtPartidasDeTraspaso = Nothing

                End If
            Next

            cnTraspaso.Close()

            ' When at least one transfer had a known origin, the names are shown to the user, one
            ' per line, and Exit Function then returns False, the Boolean default.
            If strListaTraspasos.ToString().Trim() <> "" Then
                Console.WriteLine("Trasferencias: " & vbCrLf & strListaTraspasos.ToString().Trim())
                MsgBox("La siguiente sucursal le a realizado una transferencia !!!!" & vbCrLf & strListaTraspasos.ToString().Trim(), MsgBoxStyle.Information, "Traspaso!!!")
                Exit Function
            End If
            Return True
        Catch ex As Exception
            Console.WriteLine("ERRORRRR " & ex.ToString)
            logErrorFile("Error en función RecibeTraspasosDeLaNube: " & ex.ToString)
            MsgBox("ERRORRRR " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Converts a value to Decimal with Decimal.Parse under the current culture and returns 0 for
    ''' anything that does not parse, such as an empty string. With a period as decimal separator,
    ''' "12.50" gives 12.50 and "abc" gives 0, so blank database text becomes 0 instead of an
    ''' exception.
    ''' </summary>
    Public Function Val2(ByVal s As Object) As Decimal
        Try
            Return Decimal.Parse(s)
        Catch ex As Exception
            Return 0.0
        End Try
    End Function
    ''' <summary>
    ''' Returns the next value of the named counter in the consec table and stores it. An existing
    ''' value of 41 gives 42 and the row is updated to 42, while a missing row is created with 1 and
    ''' 1 is returned; any database exception returns 0.
    ''' </summary>
    Function TraeSiguiente(ByVal sDato As String) As Integer
        Dim siguiente As Integer = 0
        Try
            Dim cn As New SqlConnection(ConnectionString)
            Dim cmd As New SqlCommand
            Dim reg As SqlDataReader

            cn.Open()
            cmd = cn.CreateCommand

            cmd.CommandText = "SELECT consec FROM consec WHERE dato = @dato"
            cmd.Parameters.AddWithValue("@dato", sDato)
            reg = cmd.ExecuteReader()

            ' The reader has to be closed before the same command runs the UPDATE or INSERT on
            ' this connection.
            If reg.Read() Then '' existe el registro en la tabla consec? entonces incrementa en 1 el valor y lo regresa
                siguiente = reg.GetInt32(0) + 1
                reg.Close()
                cmd.CommandText = "UPDATE consec SET consec = " & siguiente & " WHERE dato = @dato"
                cmd.ExecuteNonQuery()
            Else
                reg.Close()
                cmd.CommandText = "INSERT INTO consec (consec, dato) VALUES (1, @dato)"
                cmd.ExecuteNonQuery()
                siguiente = 1
            End If
            cn.Close()
            Return siguiente
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Fills a DataSet from raw SQL text on its own connection and returns the first table. Errors
    ''' are not caught here and go to the caller.
    ''' </summary>
    Function SQLTable(ByVal sSQL As String, ByVal strConn As String) As DataTable
        Using da As New SqlClient.SqlDataAdapter(sSQL, strConn)
            Dim ds As New DataSet
            ' CommandTimeout is measured in seconds, so 120000 allows a very long-running query.
            da.SelectCommand.CommandTimeout = 120000
            da.Fill(ds)
            Return ds.Tables(0)
        End Using
    End Function
    ''' <summary>
    ''' Runs one non-query statement on a fresh connection and reports the outcome as text: "Ok." on
    ''' success, otherwise the exception text after logging it together with the SQL. Callers
    ''' compare the result with "Ok." instead of catching exceptions, and the parameter shadows the
    ''' ConnectionString field.
    ''' </summary>
    Function ExecSQL(ByVal SQL As String, ByVal ConnectionString As String) As String

        Dim cnApp As SqlConnection
        Dim cmd As Object

        Try
            cnApp = New SqlClient.SqlConnection
            cnApp.ConnectionString = ConnectionString
            cnApp.Open()
            cmd = cnApp.CreateCommand

            cmd.CommandText = SQL
            cmd.ExecuteNonQuery()
            cmd.Dispose()

            cnApp.Close()
            cnApp.Dispose()
            Return "Ok."
        Catch ex As Exception
            logErrorFile("Error en función ExecSQL: " & SQL & " ---- " & ex.ToString())
            Return ex.ToString()
        End Try
    End Function
    ''' <summary>
    ''' Works like SQLTable but always uses the ConnectionString field and binds SqlParameter values
    ''' to the query; errors go to the caller.
    ''' </summary>
    Private Function SQLTableParams(ByVal sSQL As String, ByVal ParamArray parametros As SqlParameter()) As DataTable
        Using da As New SqlClient.SqlDataAdapter(sSQL, ConnectionString)
            Dim ds As New DataSet
            da.SelectCommand.CommandTimeout = 120000
            da.SelectCommand.Parameters.AddRange(parametros)
            da.Fill(ds)
            Return ds.Tables(0)
        End Using
    End Function
    ''' <summary>
    ''' Parameterised version of ExecSQL on the ConnectionString field. The Using blocks close the
    ''' connection and command even when the statement fails, and the result follows the same "Ok."
    ''' convention.
    ''' </summary>
    Private Function ExecSQLParams(ByVal SQL As String, ByVal ParamArray parametros As SqlParameter()) As String
        Try
            Using cnApp As New SqlClient.SqlConnection(ConnectionString)
                cnApp.Open()
                Using cmd As SqlCommand = cnApp.CreateCommand()
                    cmd.CommandText = SQL
                    cmd.Parameters.AddRange(parametros)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return "Ok."
        Catch ex As Exception
            logErrorFile("Error en función ExecSQL: " & SQL & " ---- " & ex.ToString())
            Return ex.ToString()
        End Try
    End Function
    ''' <summary>
    ''' Applies one stock movement for an article: "E" adds Cantidad and "S" subtracts it, from both
    ''' prods.existencia and the per-warehouse existenciaalmacen row, then records a movsinv row
    ''' with the stock read after the change. Entries whose tipominv row has afectacosto set first
    ''' recompute the average cost. Returns False when the article is missing or a step throws, and
    ''' True otherwise, whatever InsertaMovsInv returns.
    ''' </summary>
    Public Function AfectaInventario(ByVal EntradaSalida As String, ByVal Devolucion As Boolean, ByVal Precio As Decimal, ByVal Costo As Decimal, ByVal Articulo As String, ByVal Cantidad As Decimal,
                                     ByVal Movimiento As Integer, ByVal TipoOperacion As String, ByVal TipoMovimiento As String, ByVal NoMovim As String,
                                     ByVal Fecha As Date, ByVal IdSalida As Integer, ByVal IdEntrada As Integer, ByVal ClaveAdd As String, ByVal PrCantidad As Decimal, ByVal iAlmacen As Integer, Optional ByVal pguid As String = "") As Boolean

        Try
            Dim dtProds, dtExistenciaAlmacen, dtTipoMov As Object
            Dim Afectacosto As Boolean = False
            Dim nCantidad, nCosto, ExistAct, CostoAct, NuevoCostoProm, PrecioM As Decimal

            dtProds = SQLTableParams("SELECT * FROM prods WHERE articulo = @articulo", New SqlParameter("@articulo", Articulo))

            If dtProds.Rows.Count = 0 Or dtProds Is Nothing Then
                Return False
            End If

            ' Val of an empty or zero invent value is 0, which compares equal to Nothing, so
            ' articles not flagged for inventory return True with no stock change.
            If Val(cNull(dtProds.Rows(0).Item("invent").ToString)) = Nothing Then
                Return True
            End If

            ' Only an output of an article whose Kit and ensambladoenlinea values are both nonzero
            ' can trigger assembly. When the warehouse holds less than requested, the shortfall is
            ' built first so that the subtraction below does not draw on missing stock.
            If Val(cNull(dtProds.Rows(0).Item("Kit").ToString)) <> 0 And Val(cNull(dtProds.Rows(0).Item("ensambladoenlinea").ToString)) <> 0 Then
                ' revision de cantidades necesarias para el ensamble

                If EntradaSalida = "S" Then

                    dtExistenciaAlmacen = SQLTableParams("SELECT * FROM existenciaalmacen WHERE articulo = @articulo AND almacen = " & iAlmacen, New SqlParameter("@articulo", Articulo))

                    If dtExistenciaAlmacen.Rows.Count > 0 And dtExistenciaAlmacen IsNot Nothing Then
                        ExistAct = Val(cNull(dtExistenciaAlmacen.Rows(0).Item("existencia").ToString()))
                    Else
                        ExistAct = 0
                    End If

                    ' Example: with warehouse stock 3 and Cantidad 5, 2 units are assembled. If
                    ' ensamblaProducto returns a total cost of 40, the unit cost becomes 20, which
                    ' is written to costo and costo_u before realizaEntrada adds the 2 units.
                    If ExistAct < Cantidad Then
                        'Revisa la  existencia de partes 
                        CostoAct = ensamblaProducto(Articulo, Cantidad - ExistAct, Fecha, iAlmacen)
                        CostoAct = CostoAct / (Cantidad - ExistAct)

                        ExecSQLParams("UPDATE prods SET costo = " & CostoAct & ", costo_u = " & CostoAct & " WHERE articulo = @articulo", New SqlParameter("@articulo", Articulo))

                        'ensambla el producto
                        realizaEntrada(Articulo, Cantidad - ExistAct, CostoAct, Fecha, iAlmacen)
                    End If
                End If
            End If
            ' Reset so that the movsinv branch below depends only on the tipominv lookup made in
            ' this call.
            Afectacosto = False

            ' The average cost is recomputed only for entries whose movement type row in tipominv
            ' has an afectacosto value that converts to True.
            If EntradaSalida = "E" Then
                'Revisa el tipo de movimiento para ver si afecta el costo
                dtTipoMov = SQLTable("SELECT * FROM tipominv WHERE tipo_movim = '" & TipoMovimiento & "'", ConnectionString)
                If dtTipoMov.Rows.Count > 0 And Not dtTipoMov Is Nothing Then
                    If cNull(dtTipoMov.Rows(0).Item("afectacosto").ToString()) Then
                        Afectacosto = True
                        ExistAct = Val(cNull(dtProds.Rows(0).Item("existencia").ToString))
                        CostoAct = Val(cNull(dtProds.Rows(0).Item("costo").ToString))
                        nCantidad = Cantidad
                        PrecioM = Precio

                        ' Costo Promedio = [(Existencias actuales x costo promedio actual) + (Entradas x precio Proveedor)] / (Entradas+Existencias Actuales)
                        If ExistAct + nCantidad > 0 Then
                            ' Weighted average of current stock and incoming units: stock 10 at
                            ' cost 5 plus an entry of 5 at price 8 gives (50 + 40) / 15 = 6. When
                            ' stock plus entry is 0 or less, the incoming price is used instead,
                            ' which also avoids division by zero.
                            NuevoCostoProm = ((ExistAct * CostoAct) + (nCantidad * PrecioM)) / (ExistAct + nCantidad)
                        Else
                            NuevoCostoProm = Precio
                        End If

                        ' costo_u takes the incoming price and costo the new average. This runs
                        ' before the stock is increased, so ExistAct above is the stock before
                        ' this movement.
                        ExecSQLParams("UPDATE prods SET costo_u = " & Precio & ", costo = " & NuevoCostoProm & " WHERE articulo = @articulo", New SqlParameter("@articulo", Articulo))

                    End If
                End If

            End If

            ' nCosto carries the signed quantity, not a cost: positive for entries and negative
            ' for outputs.
            nCosto = Cantidad

            If EntradaSalida = "S" Then
                nCosto = nCosto * (-1)

            End If

            'afecta la existencia del producto

            ExecSQLParams("UPDATE prods SET existencia = existencia + " & nCosto & " WHERE articulo = @articulo", New SqlParameter("@articulo", Articulo))
            ' A missing per-warehouse row is created with the signed quantity, so a first output
            ' leaves a negative balance; an existing row is adjusted in place.
            dtExistenciaAlmacen = SQLTableParams("SELECT * FROM existenciaalmacen WHERE articulo = @articulo AND almacen = " & iAlmacen, New SqlParameter("@articulo", Articulo))

            If dtExistenciaAlmacen.Rows.Count = 0 Or dtExistenciaAlmacen Is Nothing Then
                ExecSQLParams("INSERT INTO existenciaalmacen (almacen, articulo, existencia) VALUES (" & iAlmacen & ", @articulo, " & nCosto & ")", New SqlParameter("@articulo", Articulo))
            Else
                ExecSQLParams("UPDATE existenciaalmacen SET existencia = existencia + " & nCosto & " WHERE articulo = @articulo AND almacen = " & iAlmacen, New SqlParameter("@articulo", Articulo))
            End If

            ' Both rows are read again so that movsinv records the stock and average cost as they
            ' stand after this movement.
            dtProds = SQLTableParams("SELECT * FROM prods WHERE articulo = @articulo", New SqlParameter("@articulo", Articulo))
            If dtProds.Rows.Count = 0 Or dtProds Is Nothing Then
                Return False
            End If

            dtExistenciaAlmacen = SQLTableParams("SELECT * FROM existenciaalmacen WHERE articulo = @articulo AND almacen = " & iAlmacen, New SqlParameter("@articulo", Articulo))
            If dtExistenciaAlmacen.Rows.Count = 0 Or dtExistenciaAlmacen Is Nothing Then
                Return False
            End If

            ' When cost was affected, the movement stores the entry price as its cost; otherwise
            ' it stores the article's current average cost.
            If Afectacosto Then
                InsertaMovsInv(EntradaSalida, False, Precio, Precio, Articulo, nCosto, Movimiento, TipoOperacion, TipoMovimiento, NoMovim, Fecha, IdSalida, IdEntrada, ClaveAdd,
                               PrCantidad, Val(cNull(dtExistenciaAlmacen.rows(0).Item("existencia").ToString)), Val(cNull(dtProds.Rows(0).Item("existencia").ToString)), Val(cNull(dtProds.Rows(0).Item("Costo").ToString)), iAlmacen, pguid)
            Else
                InsertaMovsInv(EntradaSalida, False, Precio, Val(cNull(dtProds.Rows(0).Item("costo").ToString)), Articulo, nCosto, Movimiento, TipoOperacion, TipoMovimiento, NoMovim, Fecha, IdSalida, IdEntrada, ClaveAdd,
                               PrCantidad, Val(cNull(dtExistenciaAlmacen.rows(0).Item("existencia").ToString)), Val(cNull(dtProds.Rows(0).Item("existencia").ToString)), Val(cNull(dtProds.Rows(0).Item("Costo").ToString)), iAlmacen, pguid)
            End If

            Return True
        Catch ex As Exception
            logErrorFile("Error en función AfectaInventario: " & ex.ToString())
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes one movsinv row from values already computed and does no stock arithmetic itself.
    ''' f_movim and usufecha take today's date, while hora takes the time part of Fecha. Returns
    ''' False after logging when the insert fails.
    ''' </summary>
    Public Function InsertaMovsInv(ByVal EntradaSalida As String, ByVal Devolucion As Boolean, ByVal Precio As Decimal, ByVal Costo As Decimal, ByVal Articulo As String, ByVal Cantidad As Decimal,
                                   ByVal Movimiento As Integer, ByVal TipoOperacion As String, ByVal TipoMovimiento As String, ByVal NoMovim As String,
                                   ByVal Fecha As Date, ByVal IdSalida As Integer, ByVal IdEntrada As Decimal, ByVal ClaveAdd As String,
                                   ByVal PrCantidad As Decimal, ByVal existenciaAlmacen As Decimal, ByVal existencia As Decimal, ByVal costoPromedio As Decimal, ByVal iAlmacen As Integer, Optional ByVal pguid As String = "") As Boolean
        Try
            Dim cn As New SqlConnection
            Dim cmd As SqlCommand

            cn.ConnectionString = ConnectionString
            cn.Open()
            cmd = cn.CreateCommand()

            cmd.CommandText = "INSERT INTO movsinv (costopromedio, exist_alm, movimiento, ent_sal, tipo_movim, no_referen, articulo, almacen, f_movim, hora, cantidad, cerrado, usuario, usufecha, precio_vta, usuhora, por_costea, operacion, id_entrada, id_salida, claveadd, donativo, prcantidad, reordena, afectacosto, existencia, costo, PUID) VALUES (@costopromedio, @exist_alm, @movimiento, @ent_sal, @tipo_movim, @no_referen, @articulo, @almacen, @f_movim, @hora, @cantidad, @cerrado, @usuario, @usufecha, @precio_vta, @usuhora, @por_costea, @operacion, @id_entrada, @id_salida, @claveadd, @donativo, @prcantidad, @reordena, @afectacosto, @existencia, @costo, @PUID)"
            cmd.Parameters.AddWithValue("costopromedio", costoPromedio)
            cmd.Parameters.AddWithValue("exist_alm", existenciaAlmacen)
            cmd.Parameters.AddWithValue("movimiento", Movimiento)
            cmd.Parameters.AddWithValue("ent_sal", EntradaSalida)
            cmd.Parameters.AddWithValue("tipo_movim", TipoMovimiento)
            cmd.Parameters.AddWithValue("no_referen", NoMovim)
            cmd.Parameters.AddWithValue("articulo", Articulo)
            cmd.Parameters.AddWithValue("almacen", iAlmacen)
            cmd.Parameters.AddWithValue("f_movim", Now.ToString("yyyyMMdd"))
            cmd.Parameters.AddWithValue("hora", Fecha.ToString("HH:mm:ss"))
            cmd.Parameters.AddWithValue("cantidad", Cantidad)
            cmd.Parameters.AddWithValue("cerrado", 0)
            cmd.Parameters.AddWithValue("precio_vta", Precio)
            ' por_costea receives the same signed quantity as cantidad, and afectacosto is always
            ' stored as 1, whichever branch the caller took.
            cmd.Parameters.AddWithValue("por_costea", Cantidad)
            cmd.Parameters.AddWithValue("operacion", TipoOperacion)
            cmd.Parameters.AddWithValue("id_entrada", IdEntrada)
            cmd.Parameters.AddWithValue("id_salida", IdSalida)
            cmd.Parameters.AddWithValue("claveadd", ClaveAdd)
            cmd.Parameters.AddWithValue("donativo", 0)
            cmd.Parameters.AddWithValue("prcantidad", PrCantidad)
            cmd.Parameters.AddWithValue("reordena", 0)
            cmd.Parameters.AddWithValue("afectacosto", 1)
            cmd.Parameters.AddWithValue("existencia", existencia)
            cmd.Parameters.AddWithValue("costo", Costo)
            cmd.Parameters.AddWithValue("PUID", pguid)
            cmd.Parameters.AddWithValue("usuario", "MyBusiness")
            cmd.Parameters.AddWithValue("usufecha", Now.ToString("yyyyMMdd"))
            cmd.Parameters.AddWithValue("usuhora", Now.ToString("HH:mm:ss"))

            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            cmd.Dispose()
            cn.Close()

            Return True
        Catch ex As Exception
            logErrorFile("Error en función InsertaMovsInv: " & ex.ToString())
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Consumes the components needed to build Cantidad units of a kit and returns their total
    ''' cost. Each component's quantity is Cantidad times its comppart cantidad divided by the kit's
    ''' componen minimo; building 2 units where a part has cantidad 3 and minimo 1 takes 6. Returns
    ''' 0 for a kit without a componen row, and 0 after logging any exception.
    ''' </summary>
    Function ensamblaProducto(ByVal Articulo As String, ByVal Cantidad As Decimal, ByVal Fecha As Date, ByVal iAlmacen As Integer) As Decimal
        Try
            Dim dtComponentesOrig, dtComponentesMinimos As Object
            Dim costo As Decimal = 0.0

            dtComponentesOrig = SQLTableParams("SELECT comppart.componente, prods.costo, prods.kit, comppart.cantidad FROM comppart INNER JOIN prods ON comppart.componente = prods.articulo WHERE comppart.articulo = @articulo", New SqlParameter("@articulo", Articulo))
            dtComponentesMinimos = SQLTableParams("SELECT minimo FROM componen WHERE articulo = @articulo", New SqlParameter("@articulo", Articulo))

            If dtComponentesMinimos.Rows.Count = 0 Or dtComponentesMinimos Is Nothing Then
                Return 0.0
            End If
            For i As Integer = 0 To dtComponentesOrig.Rows.Count - 1
                ' A nonzero kit value marks a sub-kit: it is built in the needed quantity through
                ' EnsambleProducto, its returned total cost is added, and it is then taken out of
                ' stock as a "DE" output.
                If Val(cNull(dtComponentesOrig.Rows(i).Item("kit").ToString())) Then
                    costo = costo + EnsambleProducto(cNull(dtComponentesOrig.Rows(i).Item("componente").ToString()), Cantidad * (CDec(Val(cNull(dtComponentesOrig.Rows(i).Item("cantidad").ToString()))) / CDec(Val(cNull(dtComponentesMinimos.Rows(0).Item("minimo").ToString)))), Fecha, 0, "", iAlmacen)
                    ' el subensamble armado se consume en el ensamble, como las demas partes
                    Dim id_salida As Integer = TraeSiguiente("ENSAMBLE")
                    AfectaInventario("S", False, 0, 0, cNull(dtComponentesOrig.Rows(i).Item("componente").ToString()), Cantidad * (CDec(Val(cNull(dtComponentesOrig.Rows(i).Item("cantidad").ToString()))) / CDec(Val(cNull(dtComponentesMinimos.Rows(0).Item("minimo").ToString)))), id_salida, "DE", "DE", id_salida, Fecha, 0, 0, "", Decimal.One, iAlmacen)
                Else

                    ' An ordinary component adds its cost times its quantity (for example, cost 4
                    ' times 6 units adds 24). It is then taken out as a "DE" output, with a fresh
                    ' ENSAMBLE counter value as movement number.
                    costo = costo + (CDec(Val(cNull(dtComponentesOrig.Rows(i).Item("costo").ToString))) * Cantidad) * (CDec(Val(cNull(dtComponentesOrig.Rows(i).Item("cantidad").ToString()))) / CDec(Val(cNull(dtComponentesMinimos.Rows(0).Item("minimo").ToString))))
                    ' el costo del componente se ya esta restado del valor priemdio del producto existente
                    Dim id_entrada As Integer = TraeSiguiente("ENSAMBLE")

                    AfectaInventario("S", False, costo, 0, cNull(dtComponentesOrig.Rows(i).Item("componente").ToString()), Cantidad * (CDec(Val(cNull(dtComponentesOrig.Rows(i).Item("cantidad").ToString()))) / CDec(Val(cNull(dtComponentesMinimos.Rows(0).Item("minimo").ToString)))), id_entrada, "DE", "DE", id_entrada, Fecha, 0, 0, "", Decimal.One, iAlmacen)
                End If
            Next
            Return costo
        Catch ex As Exception
            logErrorFile("Error en función ensamblaProducto: " & ex.ToString())
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Builds nCantidad units of a kit as two local documents. One is a salidas output of type 'DE'
    ''' with one salpart line per part, each part taken out of stock; the other is an entradas entry
    ''' of type 'EN' that puts the finished units into stock at their unit cost. Part quantities use
    ''' the same cantidad / minimo ratio as ensamblaProducto, and parts that are kits are built
    ''' first by recursion. Returns the total cost of the parts, or 0 after logging any exception.
    ''' </summary>
    Public Function EnsambleProducto(ByVal strArticulo As String, ByVal nCantidad As Decimal, ByVal Fecha As Date, Optional ByVal id_salida As Integer = 0, Optional ByVal TipoMovim As String = "", Optional ByVal iAlmacen As Integer = 1) As Decimal
        Try

            Dim nCostoTotal, nCostoUnitario As Decimal
            Dim cArticulo, sDescripcion As String
            Dim nMovim As Integer
            Dim noSalida, nPartidaS As Long
            Dim dtProds, dtSubComponentes, dtPartes, dtCompOpc, dtOpciones, dtSalPart As Object

            Dim idPartida As Integer

            cArticulo = strArticulo
            sDescripcion = ""
            nMovim = 0
            idPartida = 0

            dtProds = SQLTableParams("SELECT articulo, descrip, costo FROM prods WHERE articulo = @articulo", New SqlParameter("@articulo", strArticulo))
            dtSubComponentes = SQLTableParams("SELECT * FROM componen WHERE articulo = @articulo", New SqlParameter("@articulo", strArticulo))
            dtPartes = SQLTableParams("SELECT * FROM comppart  WHERE articulo = @articulo", New SqlParameter("@articulo", strArticulo))

            ' The output header takes its number from the Salida counter and its folio from the
            ' ESTACION01salida counter.
            noSalida = TraeSiguiente("Salida")
            ExecSQL("INSERT INTO salidas (salida, ocupado, tipo_doc, f_emision, importe, costo, almacen, estado, observ, ensamble, usuario, usufecha, usuhora, traspaso, almt, estraspaso, sucursal, esparasucursal, entsuc, folio, estacion, traspasoestacion, estaciontraspaso, cliente, fecharetorno, direccionembarque) VALUES (" & noSalida & ", 0, 'DE', '" & Fecha.ToString("yyyyMMdd") & "', 0, 0, " & iAlmacen & ", 'CO', 'Creado automaticamente', 1, 'USUDS', '" & Now().ToString("yyyyMMdd") & "', '" & Now().ToString("HH:mm:ss") & "', 0, 0, 0, '', 0, 0, " & TraeSiguiente("ESTACION01salida") & ", 'ESTACION01', 0, '', '', '" & Fecha.ToString("yyyyMMdd") & "', '')", ConnectionString)

            nCostoTotal = 0.0

            For i As Integer = 0 To dtPartes.Rows.Count - 1

                ' A component without a prods row leaves dtCompOpc empty; the later reads of its
                ' first row then throw, so the whole assembly ends in the Catch with 0.
                dtCompOpc = SQLTableParams("SELECT articulo, descrip, kit, costo, existencia FROM prods WHERE articulo = @articulo", New SqlParameter("@articulo", cNull(dtPartes.Rows(i).Item("Componente"))))
                If dtCompOpc.Rows.Count > 0 And Not dtCompOpc Is Nothing Then
                    If Val(cNull(dtCompOpc.Rows(0).Item("Kit"))) Then
                        EnsambleProducto(cNull(dtCompOpc.Rows(0).Item("articulo").ToString()), (CDec(Val(cNull(dtPartes.Rows(i).Item("cantidad").ToString()))) / CDec(Val(cNull(dtSubComponentes.Rows(0).Item("minimo").ToString())))) * nCantidad, Fecha, 0, "", iAlmacen)
                    End If
                End If

                nMovim = TraeSiguiente("ENSAMBLE")

                cArticulo = dtPartes.Rows(i).Item("Componente").ToString()

                ' Only when id_salida is positive and TipoMovim is "VE", a part chosen in
                ' partvtaopciones for that id replaces the original part, in both the stock output
                ' and the salpart line.
                If id_salida > 0 And TipoMovim = "VE" Then
                    ' Revisando si el componente no es un articulo opcional, si asi, lo remplazamos por el articulo seleccionado 
                    ' tanto en el desglose de partes, como en la salida que se esta generando

                    dtOpciones = SQLTableParams("SELECT * FROM partvtaopciones WHERE id_salida = " & id_salida & " AND original = @original", New SqlParameter("@original", cNull(dtPartes.Rows(i).Item("Componente").ToString())))

                    If dtOpciones.Rows.Count > 0 And Not dtOpciones Is Nothing Then
                        cArticulo = cNull(dtOpciones.Rows(0).Item("articulo").ToString())
                    End If
                End If

                ' The price passed here is the cost of the original component from prods, even
                ' when an option replaced the article.
                AfectaInventario("S", False, Val(cNull(dtCompOpc.Rows(0).Item("costo").ToString())), 0, cArticulo, (CDec(Val(cNull(dtPartes.Rows(i).Item("cantidad").ToString()))) / CDec(Val(cNull(dtSubComponentes.Rows(0).Item("minimo").ToString())))) * nCantidad, nMovim, "DE", "DE", nMovim, Fecha, 0, 0, "", Decimal.One, iAlmacen)
                If dtCompOpc.Rows.Count > 0 And Not dtCompOpc Is Nothing Then
                    sDescripcion = cNull(dtCompOpc.Rows(0).Item("Descrip").ToString())
                End If

                ' Counter values are drawn until one is not already used as id_salida in salpart,
                ' so a counter that lags behind existing lines skips past them.
                Do
                    nPartidaS = TraeSiguiente("salpart")
                    dtSalPart = SQLTable("SELECT id_salida FROM salpart WHERE id_salida = " & nPartidaS, ConnectionString)
                    If dtSalPart.Rows.Count > 0 And Not dtSalPart Is Nothing Then
                        ' si existe la partida, solicitamos otro consecutivo
                    Else
                        ' no existe la partida, continuamos
                        Exit Do
                    End If
                Loop
                ExecSQLParams("INSERT INTO salpart (salida, tipo_doc, no_referen, articulo, cantidad, precio, observ, partida, id_salida, usuario, usufecha, usuhora, prcantidad, prdescrip, claveadd, costo, ensamble) VALUES (" & noSalida & ", 'CO', " & noSalida & ", @articulo, " & (CDec(Val(cNull(dtPartes.Rows(i).Item("cantidad").ToString()))) / CDec(Val(cNull(dtSubComponentes.Rows(0).Item("minimo").ToString())))) * nCantidad & ", 0, @observ, 0, " & nPartidaS & ", 'MyBusiness', '" & Now().ToString("yyyyMMdd") & "', '" & Now().ToString("HH:mm:ss") & "', 1, '', '', " & Convert.ToDecimal(Me.cNull(dtCompOpc.Rows(0).Item("costo").ToString())) & ", 1)", New SqlParameter("@articulo", cArticulo), New SqlParameter("@observ", sDescripcion))

                ' The running total uses the same quantity as the salpart line: part cost times
                ' cantidad / minimo times nCantidad.
                nCostoTotal = nCostoTotal + CDec(Val(cNull(dtCompOpc.Rows(0).Item("costo")))) * (CDec(Val(cNull(dtPartes.Rows(i).Item("cantidad").ToString()))) / CDec(Val(cNull(dtSubComponentes.Rows(0).Item("minimo").ToString())))) * nCantidad

            Next
            ' noSalida is reused for the entry number from the MovEnt counter, since the output
            ' number is not needed after this point.
            noSalida = TraeSiguiente("MovEnt")
            ExecSQL("INSERT INTO entradas (entrada, ocupado, tipo_doc, factura, f_emision, f_venc, proveedor, importe, costo, almacen, estado, observ, tipo_cam, moneda, datos, usuario, usufecha, usuhora, sucursal, ensamble) VALUES (" & noSalida & ", 0, 'EN', 0, '" & Fecha.ToString("yyyyMMdd") & "', '" & Fecha.ToString("yyyyMMdd") & "', '', 0, " & nCostoTotal & ", " & iAlmacen & ", 'CO', 'Generado automáticamente', 1, 'MN', '', 'MyBusiness', '" & Now().ToString("yyyyMMdd") & "', '" & Now().ToString("HH:mm:ss") & "', '', 1)", ConnectionString)

            ' The entpart price is the unit cost, the total divided by nCantidad; for example, 60
            ' over 3 units gives 20. An nCantidad of 0 throws a division by zero, which ends in
            ' the Catch.
            ExecSQLParams("INSERT INTO entpart (entrada, tipo_doc, no_referen, articulo, cantidad, precio, observ, partida, id_entrada, usuario, usufecha, usuhora, prcantidad, prdescrip, claveadd, ensamble) " & "VALUES (" & noSalida & ", 'EN', " & noSalida & ", @articulo, " & nCantidad & ", " & (nCostoTotal / nCantidad) & ", @observ, 0, " & TraeSiguiente("entpart") & ", 'MyBusiness', '" & Now().ToString("yyyyMMdd") & "', '" & Now().ToString("HH:mm:ss") & "', 1, '', '', 1)", New SqlParameter("@articulo", strArticulo), New SqlParameter("@observ", cNull(dtProds.Rows(0).Item("descrip").ToString())))

            ' The finished units enter stock at that unit cost; whether the average cost changes
            ' depends on the tipominv row for "EN".
            AfectaInventario("E", False, (nCostoTotal / nCantidad), 0, strArticulo, nCantidad, nMovim, "EN", "EN", 0, Fecha, 0, 0, "", Decimal.One, iAlmacen)
            Return nCostoTotal
        Catch ex As Exception
            logErrorFile("Error en función EnsambleProducto: " & ex.ToString())
            Return 0.0
        End Try
    End Function
    ''' <summary>
    ''' Puts assembled units into stock as an "EN" entry under a new ENSAMBLE counter value, used as
    ''' both movement and reference number. nCosto is passed as the price, so the average cost is
    ''' recalculated when tipominv marks "EN" as affecting cost.
    ''' </summary>
    Public Sub realizaEntrada(ByVal cArticulo As String, ByVal nCantidad As Decimal, ByVal nCosto As Decimal, ByVal Fecha As Date, ByVal iAlmacen As Integer)
        Dim idEntrada As Object
        idEntrada = TraeSiguiente("ENSAMBLE")
        ' en producto Costeo Promedio se maneja solo el nuevo costo
        AfectaInventario("E", False, nCosto, 0, cArticulo, nCantidad, idEntrada, "EN", "EN", idEntrada, Fecha, 0, 0, "", Decimal.One, iAlmacen)
    End Sub
    ''' <summary>
    ''' Returns an empty string for Nothing and the trimmed text otherwise, so callers can hand the
    ''' result to Val without a null check.
    ''' </summary>
    Public Function cNull(ByVal cadena As String) As String
        If cadena Is Nothing Or cadena Is DBNull.Value Then
            Return ""
        Else
            Return cadena.Trim()
        End If
    End Function
    ''' <summary>
    ''' Appends a timestamped line to a per-day log file in AppPath, named Log followed by the
    ''' yyyyMMdd date, then echoes the text to the console. A failure writing the file is ignored,
    ''' so it never reaches the caller.
    ''' </summary>
    Public Sub logErrorFile(ByVal sData As String)
        sData += vbCrLf
        Dim logFilename As String = String.Format("{0}\Log{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            File.AppendAllText(logFilename, (Now().ToString() + " --- " + sData))
        Catch
        End Try
        Console.Write(sData)
    End Sub
    ''' <summary>
    ''' Adds the identificador column to entpart, entradas and movsinv. ExecSQL catches and logs its
    ''' own errors, so when a column already exists the error is logged and the next statement still
    ''' runs.
    ''' </summary>
    Function ActualizaBasesDeDatos()
        Try
            ExecSQL("ALTER TABLE entpart ADD identificador nvarchar(50) NULL", ConnectionString)
            ExecSQL("ALTER TABLE entradas ADD identificador nvarchar(50) NULL", ConnectionString)
            ExecSQL("ALTER TABLE movsinv ADD identificador nvarchar(50) NULL", ConnectionString)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
