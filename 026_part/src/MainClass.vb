' Pushes product (SKU) records queued in a local SQL Server table up to a cloud database through
' SQLCloud. Main opens the local connection and calls subeProducto. subeProducto reads the cloud
' credentials from cfd_datos and starts a cloud session. For each queued 'sku' message in
' mensajesparalanube, it loads the product, chooses insert or update, adds the columns plus three
' XML snapshots and a version, and executes the write. Errors go through logErrorFile to a daily
' log file and the console. ConnectionString and AppPath must be set before Main runs.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports SQLCloud
Imports System.IO

Public Class MainClass

    ''' <summary>
    ''' Used both to open the connection and as the connection argument of every local SQLTable
    ''' call.
    ''' </summary>
    Public ConnectionString As String = ""
    Public sql As New SQLCloud.SQLServerTools
    ''' <summary>
    ''' Becomes "Ok." whenever subeProducto returns without throwing, even if errors were only
    ''' logged inside it; it stays "" when an exception reaches Main's Catch.
    ''' </summary>
    Public ReturnValue As String = ""
    ''' <summary>
    ''' Base folder for logs, which are written under AppPath\interface.
    ''' </summary>
    Public AppPath As String = ""
    Public gf As New GlobalFunctions

    Sub Main()
        Try
            'Abre conexión
            sql.SetConnection(ConnectionString)

            'HaceAlgo
            subeProducto()

            'Returns
            ReturnValue = "Ok."

        Catch ex As Exception
            ' The exception is logged and not rethrown, so any queued messages after the failing
            ' one wait for a later run.
            logErrorFile("Error al subir existencia: " & ex.ToString)
        End Try
    End Sub

    Sub subeProducto()

        Dim rfc As String

        'Validar que tenga datos la tabla cfd_datos
        Dim dtDatos As Object = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        ' With no configuration row the method does nothing and logs nothing.
        If dtDatos.Rows.Count() = 0 Then
        Else

            Dim cloud As Object = New SQLCloud.SQLCloud()
            ' Only the first cfd_datos row supplies the credentials.
            cloud.StartSQLCloud(dtDatos.Rows(0)("usuarioAzure"), dtDatos.Rows(0)("passwordazure"))
            ' A non-empty errorMensaje means the session did not start, so the whole run is
            ' abandoned after logging.
            If Not String.IsNullOrEmpty(cloud.errorMensaje) Then
                logErrorFile("Error en servicio: " & cloud.errorMensaje)
            Else

                Dim dtConfig As Object = sql.SQLTable("SELECT sucursal FROM econfig", ConnectionString)
                ' Normalised so every row carries the same key, e.g. " abc " becomes "ABC".
                rfc = dtDatos.Rows(0)("rfcAzure").ToString.Trim.ToUpper

                'Comando para agregar el campo a la tabla skus
                cloud.SQLExec("ALTER TABLE skus ADD COLUMN prods TEXT")
                cloud.SQLExec("ALTER TABLE skus ADD COLUMN clavesadd TEXT")
                cloud.SQLExec("ALTER TABLE skus ADD COLUMN componen TEXT")

                'Obtener los guid de los sku a actualizar
                Dim avisos As Object = sql.SQLTable("SELECT * FROM mensajesparalanube WHERE tipo = 'sku'", ConnectionString)

                ' The message named in guid is matched against prods.articulo and against skus.sku
                ' in the cloud.
                For Each aviso As DataRow In avisos.Rows()

                    'Obtener el sku
                    Dim dt As Object = sql.SQLTable("SELECT * FROM prods WHERE articulo = '" & SqlValue(aviso("guid")) & "'", ConnectionString)
                    ' If no prods row matches, Rows(0) throws and Main's Catch ends the loop.
                    Dim dr As DataRow = dt.Rows(0)

                    'Validar si el sku ya existe 
                    cloud.Reset()

                    ' The existence check picks between CreateInsert and CreateUpdate on the same
                    ' sku filter, so a sku is never inserted twice by this loop.
                    Dim vdt As Object = cloud.SQLSelectAsDataTable("SELECT * FROM skus WHERE sku = '" & SqlValue(aviso("guid")) & "'")
                    If vdt.Rows.Count = 0 Then
                        'Insertar
                        cloud.CreateInsert("skus")
                    Else
                        'Actualizar
                        cloud.CreateUpdate("skus", "sku = '" & SqlValue(aviso("guid")) & "'")
                    End If

                    cloud.AddField("rfc", rfc)
                    ' Concatenating with "" sends a string even when the column holds a null
                    ' value.
                    cloud.AddField("guid", "" & dr("guid"))
                    cloud.AddField("sku", dr("articulo"))
                    cloud.AddField("descripcion", dr("descrip"))

                    cloud.AddField("precio1", dr("precio1"))
                    cloud.AddField("precio2", dr("precio2"))
                    cloud.AddField("precio3", dr("precio3"))
                    cloud.AddField("precio4", dr("precio4"))
                    cloud.AddField("precio5", dr("precio5"))
                    cloud.AddField("precio6", dr("precio6"))
                    cloud.AddField("precio7", dr("precio7"))
                    cloud.AddField("precio8", dr("precio8"))
                    cloud.AddField("precio9", dr("precio9"))
                    cloud.AddField("precio10", dr("precio10"))

                    cloud.AddField("c2", dr("c2"))
                    cloud.AddField("c3", dr("c3"))
                    cloud.AddField("c4", dr("c4"))
                    cloud.AddField("c5", dr("c5"))
                    cloud.AddField("c6", dr("c6"))
                    cloud.AddField("c7", dr("c7"))
                    cloud.AddField("c8", dr("c8"))
                    cloud.AddField("c9", dr("c9"))
                    cloud.AddField("c10", dr("c10"))

                    cloud.AddField("unidad", dr("unidad"))
                    ' Local costo and costo_u map to differently named cloud columns, as invent
                    ' does to inventario below.
                    cloud.AddField("costopromedio", dr("costo"))
                    cloud.AddField("costoultimo", dr("costo_u"))

                    cloud.AddField("linea", dr("linea"))
                    cloud.AddField("marca", dr("marca"))
                    cloud.AddField("fabricante", dr("fabricante"))

                    cloud.AddField("bloqueado", dr("bloqueado"))
                    cloud.AddField("paraventa", dr("paraventa"))

                    cloud.AddField("serie", dr("serie"))
                    cloud.AddField("lote", dr("lote"))
                    cloud.AddField("inventario", dr("invent"))
                    cloud.AddField("compuesto", dr("compuesto"))

                    cloud.AddField("familia", dr("familia"))
                    cloud.AddField("subfamilia", dr("subfamilia"))
                    cloud.AddField("subfam1", dr("subfam1"))
                    cloud.AddField("subfam2", dr("subfam2"))


                    'Crear xml con los datos del sku
                    Dim xml As String = ""
                    Dim swDr As New StringWriter()

                    ' WriteXml serialises every row returned by the prods query, with its column
                    ' values, into one XML string.
                    dt.WriteXml(swDr)

                    xml = swDr.ToString()
                    cloud.AddField("prods", xml)



                    'Crear xml con las claves adicionales
                    swDr = New StringWriter()

                    Dim dtClav As Object
                    dtClav = sql.SQLTable("SELECT * FROM clavesadd WHERE articulo = '" & SqlValue(dr("articulo")) & "'", ConnectionString)
                    dtClav.WriteXml(swDr)

                    Dim xmlCl As String = swDr.ToString()


                    'Crear xml con la composición del producto
                    swDr = New StringWriter()

                    Dim dtComponen As Object
                    ' Inner joins keep only component lines that have both a compopt option and a
                    ' componen header.
                    dtComponen = sql.SQLTable("SELECT componen.Articulo,componen.Minimo,comppart.COMPONENTE,comppart.CANTIDAD,comppart.ALMACEN,comppart.Observ,comppart.IDPartida,comppart.Tiempo,compopt.id, compopt.idOpcion, compopt.articulo As 'opcion'  FROM comppart INNER JOIN compopt On comppart.idpartida = compopt.id INNER JOIN componen On comppart.articulo = componen.articulo WHERE comppart.ARTICULO = '" & SqlValue(dr("articulo")) & "'", ConnectionString)
                    dtComponen.WriteXml(swDr)

                    Dim xmlComp As String = swDr.ToString()


                    'Obtener el último campo version
                    Dim dtVer As Object = cloud.SQLSelectAsDataTable("SELECT MAX( version ) As version FROM skus")
                    ' The version is one above the highest version in the whole skus table, not
                    ' per sku; e.g. a maximum of 41 gives 42.
                    Dim version As Decimal = gf.Val2(dtVer.Rows(0)("version")) + 1

                    cloud.AddField("prods", xml)
                    cloud.AddField("clavesadd", xmlCl)
                    cloud.AddField("componen", xmlComp)
                    cloud.AddField("version", version)

                    Dim result As String = cloud.Exec()
                    ' Only the exact text "Ok." counts as success.
                    If result = "Ok." Then
                        ' The message leaves the queue only after a successful write; failed ones
                        ' stay and are retried on the next run.
                        sql.SQLExec("DELETE FROM mensajesparalanube WHERE id = '" & SqlValue(aviso("id")) & "'")
                    Else
                        logErrorFile("Error al subir sku: " & result)
                    End If

                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' For example, O'Neil becomes O''Neil; concatenating with "" turns Nothing into an empty
    ''' string.
    ''' </summary>
    Private Function SqlValue(ByVal value As Object) As String
        'Duplica las comillas simples para usar el valor dentro de un literal SQL
        Return Replace("" & value, "'", "''")
    End Function

    Sub logErrorFile(ByVal sData As String)
        'Graba log
        Dim vSubPath As Object

        sData &= vbCrLf

        Dim sqlt As New SQLCloudTools

        ' One file per day, named Log followed by the date as yyyyMMdd.
        vSubPath = String.Format("{0}\Log{1:yyyyMMdd}.txt", AppPath & "\interface", Now())

        Try
            ' Write failures are swallowed, so logging never throws back into Main or
            ' subeProducto.
            IO.File.AppendAllText(vSubPath, Now.ToString + " --- " + sData)
        Catch
        End Try

        ' The console copy carries no timestamp.
        Console.Write(sData)

    End Sub

End Class
