' Copies sale lines from a SQL Server database into a cloud storage table, one entity per line,
' and flags each copied line in the source so it is not sent twice. Main runs
' exportaVentasAzureTable and, if anything throws, writes the exception text to mensajesError and
' the console. The export reads the configuration tables once. It then handles at most 500
' unflagged lines per run, building a synoTo entity from the line, its sale header, its product
' and its tax. Each entity is upserted with insertOrUpdate before its source line is flagged.
' synoTo also holds the storage account, table reference and paging token used for reads and
' writes.
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Auth
Imports Microsoft.WindowsAzure.Storage.Blob
Imports Microsoft.WindowsAzure.Storage.Queue
Imports Microsoft.WindowsAzure.Storage.Table
Imports SQLCloud

Public Class MainClass
    ''' <summary>
    ''' Every query below passes this value, and it stays blank unless the caller sets it before
    ''' calling Main.
    ''' </summary>
    Public ConnectionString As String = ""
    Public sql As New SQLServerTools

    ''' <summary>
    ''' Any exception from the export ends the whole run. Lines already written and flagged keep
    ''' their flag, so the next run resumes with the lines still unflagged.
    ''' </summary>
    Public Sub Main()
        Try
            exportaVentasAzureTable()
        Catch ex As Exception
            ' A separate SQLServerTools instance is used so the error insert does not build on
            ' whatever state the failed export left in the shared sql object.
            Dim sqlstr As SQLServerTools = New SQLServerTools
            sqlstr.SetConnection(ConnectionString)
            sqlstr.Reset()
            sqlstr.CreateInsert("mensajesError") 'se agrega un Registro
            sqlstr.AddField("mensaje", ex.ToString()) 'se agrga un campo de tipo String/chat/varchar/text
            sqlstr.Exec()

            Console.WriteLine("Error general: " + ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Per run, the loop reads each unflagged line with its header, product, tax and user rows. It
    ''' maps them to string properties on a synoTo, upserts it, and only then marks the source line.
    ''' </summary>
    Public Sub exportaVentasAzureTable()
        Dim gf As New GlobalFunctions
        Dim contador As Integer
        ' Only the first row of cfd_datos is used later, for the RFC, device, coordinates and
        ' business area copied onto every entity.
        Dim tabla As Object = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If tabla.Rows.Count = 0 Then
            Exit Sub
        End If

        ' The SQLExec calls below are given no connection string, so the shared object needs its
        ' connection set first.
        sql.SetConnection(ConnectionString)

        Dim econfig As Object = sql.SQLTable("SELECT * FROM econfig", ConnectionString)

        ' These add the enazuretable flag column and an index on it. Their return values are not
        ' inspected, so the run goes on whether the column and index are new or already present.
        sql.SQLExec("ALTER TABLE partvta ADD enazuretable INT")
        sql.SQLExec("CREATE INDEX partvta_enazuretable ON partvta (enazuretable)")


        ' The selection requires the flag to be NULL, so each run picks up where the last left
        ' off. The LEFT JOIN keeps lines whose article has no prods row, leaving the cost columns
        ' as DBNull for them.
        Dim ventaspartidas As Object = sql.SQLTable("SELECT TOP 500 partvta.*, prods.costo as costopromedio, prods.costo_u as costoUltimo, prods.impuesto as cimpuesto, prods.unidad as unidad FROM partvta INNER JOIN ventas ON partvta.venta = ventas.venta LEFT JOIN prods ON partvta.articulo = prods.articulo WHERE ventas.f_movim >= '20170401' AND ventas.estado <> 'PE' AND partvta.enazuretable IS NULL", ConnectionString)
        contador = 0

        For Each row As DataRow In ventaspartidas.Rows
            contador = contador + 1
            ' The inner join above means a sale header exists for every selected line, which is
            ' why Rows(0) is read directly.
            Dim tablaVenta As Object = sql.SQLTable("SELECT * FROM ventas WHERE venta = " & row("venta"), ConnectionString)
            Dim ventas1 As Object = tablaVenta.Rows(0)

            ' Single quotes are doubled to keep the value inside the SQL literal; an article
            ' O'BRIEN becomes 'O''BRIEN'. If the article has no prods row, the Rows(0) read on the
            ' next line throws and ends the run through Main's handler.
            Dim impuestostabla As DataTable = sql.SQLTable("SELECT impuesto, iepslitro FROM prods WHERE articulo = '" & row("articulo").ToString().Replace("'", "''") & "'", ConnectionString)

            Dim impuestostablaIEPS As DataTable = sql.SQLTable("SELECT * FROM impuestos WHERE impuesto = '" & impuestostabla.Rows(0)("impuesto").ToString().Replace("'", "''") & "'", ConnectionString)
            ' This lookup may return no rows; that case is handled further down by leaving
            ' usuarionombre empty.
            Dim usuarioNombre As Object = sql.SQLTable("SELECT nombre FROM usuarios WHERE usuario = '" & ventas1("usuario").ToString().Replace("'", "''") & "'", ConnectionString)

            Dim fechaemision As Date
            fechaemision = ventas1("f_emision")
            Console.WriteLine(fechaemision.ToString("yyyy-MM-dd"))

            ' The partition key is the issue date as yyyy-MM-dd. Together with the sale time and
            ' both GUIDs it makes the row key, so re-exporting the same line targets the same
            ' entity.
            Dim x As New synoTo(fechaemision.ToString("yyyy-MM-dd"), ventas1("usuhora"), ventas1("guid").ToString(), row("puid").ToString())
            x.rfc = tabla.Rows(0)("rfcAzure").ToString.Trim.ToUpper
            ' The stored guid is upper-cased, while the constructor lowered the same GUID inside
            ' RowKey, so the two texts differ in case.
            x.guid = ventas1("guid").ToString().Trim.ToUpper()
            x.dispositivo = tabla.Rows(0)("iddispositivo")
            x.venta = ventas1("venta")
            x.cliente = ventas1("cliente")
            x.email = ""
            x.vendedor = ventas1("vend")
            x.fechaEmision = fechaemision.ToString("yyyy-MM-dd")
            Dim fechaVencimiento As Date
            If (IsDBNull(ventas1("f_venc"))) Then
                ' A sale without a due date is given the current date as its due date.
                fechaVencimiento = Now()
            Else
                fechaVencimiento = ventas1("f_venc")
            End If

            x.vencimiento = fechaVencimiento.ToString("yyyy-MM-dd")
            x.horaEmision = ventas1("usuhora")

            x.tipoDeCambio = gf.FormatoDecimal(ventas1("tipo_cam"))
            x.serieDocumento = ventas1("serieDocumento")
            x.folio = ventas1("no_referen")
            x.estacion = ventas1("estacion")
            x.usuario = ventas1("usuario")
            x.usufecha = ventas1("usufecha")
            x.usuhora = ventas1("usuhora")
            ' The total is the sale amount plus its tax, summed before formatting.
            x.total = gf.FormatoDecimal(ventas1("importe") + ventas1("impuesto"))
            x.formaDePago = ventas1("pago1")

            x.latitud = tabla.Rows(0)("latitud")
            x.longitud = tabla.Rows(0)("longitud")
            x.nombreDispositivo = ""
            ' The branch comes from the first econfig row, and a DBNull branch becomes an empty
            ' string.
            If IsDBNull(econfig.Rows(0)("sucursal")) = False Then
                x.sucursal = econfig.Rows(0)("sucursal")
            Else
                x.sucursal = ""
            End If
            x.cancelado = ventas1("estado")

            ' Concatenating with "" turns DBNull into an empty string instead of failing the
            ' assignment to a String property.
            x.areadenegocio = "" & tabla.Rows(0)("areadenegocio")
            x.importe = gf.FormatoDecimal(gf.Val2(ventas1("importe")))
            x.impuesto = gf.FormatoDecimal(gf.Val2(ventas1("impuesto")))
            x.estado = "" & row("estado")
            x.tipo_doc = "" & ventas1("tipo_doc")
            x.formaPago1 = "" & ventas1("concepto1")
            x.formaPago2 = "" & ventas1("concepto2")
            x.formaPago3 = "" & ventas1("concepto3")
            x.Pago1 = gf.FormatoDecimal(gf.Val2(ventas1("Pago1")))
            x.Pago2 = gf.FormatoDecimal(gf.Val2(ventas1("Pago2")))
            x.Pago3 = gf.FormatoDecimal(gf.Val2(ventas1("Pago3")))
            x.id = ventas1("venta")
            x.sku = row("articulo").ToString().Trim.ToUpper()
            x.idpartida = row("PUID").ToString().Trim.ToUpper()
            x.descripcion = row("observ")
            x.precio = gf.FormatoDecimal(row("precio"))
            x.cantidad = gf.FormatoDecimal(row("cantidad"))
            x.fecha = fechaemision.ToString("yyyy-MM-dd")
            x.hora = row("usuhora")
            x.unidad = "" & row("unidad")
            x.descuento = gf.FormatoDecimal(row("descuento"))
            Dim costoPromedio2 As Decimal = 0
            ' A DBNull cost, for example from an article without a prods row, cannot convert to
            ' Decimal. The empty Catch keeps the default 0 for such lines.
            Try
                costoPromedio2 = row("costoPromedio")
            Catch ex As Exception
            End Try
            ' This value is stored without FormatoDecimal, unlike the other amounts.
            x.costoPromedio = costoPromedio2
            ' Math.Round without digits rounds to a whole number using banker's rounding: 12.5
            ' becomes 12 and 13.5 becomes 14.
            x.costoUltimo = gf.FormatoDecimal(gf.Val2(System.Math.Round(row("costoUltimo"))))
            x.sku2 = "" & row("clave")
            x.descripcion2 = "" & row("prdescrip")
            x.cantidad2 = gf.FormatoDecimal(row("prcantidad"))
            x.cuentaPredial = ""
            Dim iva As Decimal = 0
            ' Line tax is price times quantity, minus the percent discount, times the tax percent.
            ' For price 100, quantity 2, discount 10 and tax 16: 100*2*0.9*0.16 = 28.8.
            iva = row("precio") * row("cantidad") * (1 - (row("descuento") / 100)) * (row("impuesto") / 100)
            x.iva = gf.FormatoDecimal(iva)
            x.ieps = "0"
            x.impuesto1 = gf.FormatoDecimal(gf.Val2(row("impuesto")))
            x.impuesto_ds = "0"
            x.bonificacion = "0"
            x.vdescuento = "0"
            x.porcentajeImpuesto = gf.FormatoDecimal(gf.Val2(row("impuesto")))
            x.preciobase = gf.FormatoDecimal(gf.Val2(row("preciobase")))

            x.nombreImpuesto = "" & impuestostablaIEPS.Rows(0)("descrip")
            ' Both this and the tax description above read Rows(0) without a count check, so a
            ' missing impuestos row also throws into Main's handler.
            x.iepslitro = gf.FormatoDecimal(gf.Val2(impuestostabla.Rows(0)("iepslitro")))
            x.corte = "" & ventas1("corte")
            If usuarioNombre.Rows.Count = 0 Then
                x.usuarionombre = ""
            Else
                x.usuarionombre = "" & usuarioNombre.Rows(0)("nombre")
            End If
            x.moneda = "" & ventas1("moneda")
            x.idPromo = row("idPromo")
            x.relpromo = row("relpromo")
            x.grupo = row("grupo")
            x.relpromo2 = row("relpromo2")
            x.tipoDescuento = "" & row("tipoDescuento")
            x.claveDescuento = "" & row("claveDescuento")
            ' The write happens before the flag update below. If it throws, the line stays
            ' unflagged and is retried next run, where the matching keys make it a replace.
            x.insertOrUpdate()
            ' The key is the line's id_salida, so only this line is flagged, and it is flagged
            ' only after its cloud write returned.
            Console.WriteLine("1-->" + sql.SQLExec("UPDATE partvta SET enazuretable = 1 WHERE id_salida = " & row("id_salida")))
            Console.WriteLine("Importando venta: " + contador.ToString + " " + x.sucursal + " " + x.RowKey + "-" + x.PartitionKey)
        Next

    End Sub

    ''' <summary>
    ''' This is one cloud table row per sale line, with every value stored as a string. The
    ''' constructor with keys also creates the synoTo table if it is missing.
    ''' </summary>
    Private Class synoTo
        Inherits TableEntity
        ''' <summary>
        ''' All properties are strings that start empty, so anything the export never assigns is
        ''' stored as an empty string. Values assigned from DataRow items rely on implicit
        ''' conversion.
        ''' </summary>
        Public Property rfc As String = ""
        Public Property guid As String = ""
        Public Property dispositivo As String = ""
        Public Property venta As String = ""
        Public Property cliente As String = ""
        Public Property email As String = ""
        Public Property vendedor As String = ""
        Public Property fechaEmision As String = ""
        Public Property vencimiento As String = ""
        Public Property horaEmision As String = ""
        Public Property tipoDeCambio As String = ""
        Public Property serieDocumento As String = ""
        Public Property folio As String = ""
        Public Property estacion As String = ""
        Public Property usuario As String = ""
        Public Property usufecha As String = ""
        Public Property usuhora As String = ""
        Public Property total As String = ""
        Public Property formaDePago As String = ""

        Public Property latitud As String = ""
        Public Property longitud As String = ""
        Public Property nombreDispositivo As String = ""
        Public Property sucursal As String = ""
        Public Property cancelado As String = ""
        Public Property areadenegocio As String = ""
        Public Property importe As String = ""
        Public Property impuesto As String = ""
        Public Property estado As String = ""
        Public Property tipo_doc As String = ""
        Public Property formaPago1 As String = ""
        Public Property formaPago2 As String = ""
        Public Property formaPago3 As String = ""
        Public Property Pago1 As String = ""
        Public Property Pago2 As String = ""
        Public Property Pago3 As String = ""
        Public Property id As String = ""


        Public Property sku As String = ""
        Public Property idpartida As String = ""
        Public Property descripcion As String = ""
        Public Property precio As String = ""
        Public Property cantidad As String = ""
        Public Property fecha As String = ""
        Public Property hora As String = ""
        Public Property unidad As String = ""
        Public Property descuento As String = ""
        Public Property costoPromedio As String = ""
        Public Property costoUltimo As String = ""
        Public Property sku2 As String = ""
        Public Property descripcion2 As String = ""
        Public Property cantidad2 As String = ""
        Public Property cuentaPredial As String = ""
        Public Property iva As String = ""
        Public Property ieps As String = ""
        Public Property impuesto1 As String = ""
        Public Property impuesto_ds As String = ""
        Public Property bonificacion As String = ""
        Public Property vdescuento As String = ""
        Public Property porcentajeImpuesto As String = ""
        Public Property preciobase As String = ""
        Public Property nombreImpuesto As String = ""
        Public Property iepslitro As String = ""
        Public Property corte As String = ""
        Public Property usuarionombre As String = ""
        Public Property moneda As String = ""
        Public Property idPromo As String = ""
        Public Property relpromo As String = ""
        Public Property grupo As String = ""
        Public Property relpromo2 As String = ""
        Public Property tipoDescuento As String = ""
        Public Property claveDescuento As String = ""

        ''' <summary>
        ''' Every instance parses the AzureStorage app setting, including instances the storage
        ''' library creates when it materializes query results.
        ''' </summary>
        Dim storageAccount As CloudStorageAccount = CloudStorageAccount.Parse(ConfigurationManager.AppSettings("AzureStorage"))
        ''' <summary>
        ''' This holds the position between calls to obtenerSynoTo. Each call returns the next
        ''' segment, and the token becomes Nothing after the last one.
        ''' </summary>
        Public ContinuationTocken As TableContinuationToken = Nothing
        ''' <summary>
        ''' Set by the keyed constructor, insertOrUpdate or obtenerSynoTo. insertar, update and
        ''' obtenerVentaGlobo use it without setting it.
        ''' </summary>
        Dim Table As CloudTable
        Dim tableClient As CloudTableClient
        ''' <summary>
        ''' Only obtenerVentaGlobo writes this.
        ''' </summary>
        Public Mensaje As String

        ''' <summary>
        ''' The row key is PartitionKey, "*", the time, then both GUIDs trimmed and lowered. For
        ''' "P", "10:15", " AB12 " and "CD34" it becomes "P*10:15-ab12-cd34". The table is created
        ''' on first use, at the cost of a service call per instance.
        ''' </summary>
        Public Sub New(ByVal PartitionKey As String, ByVal hora As String, ByVal GUIDVenta As String, ByVal GUIDPartida As String)
            tableClient = storageAccount.CreateCloudTableClient()
            Me.PartitionKey = PartitionKey
            Me.RowKey = PartitionKey + "*" + hora + "-" + GUIDVenta.Trim.ToLower + "-" + GUIDPartida.Trim.ToLower()
            Table = tableClient.GetTableReference("synoTo")
            Table.CreateIfNotExists()
        End Sub
        ''' <summary>
        ''' The storage library needs this parameterless constructor to build entities returned by
        ''' Retrieve and queries. It leaves Table unset, so only insertOrUpdate and
        ''' obtenerSynoTo can be used on such an instance without setting Table first.
        ''' </summary>
        Public Sub New()
            tableClient = storageAccount.CreateCloudTableClient()
        End Sub
        ''' <summary>
        ''' A plain Insert fails if an entity with the same PartitionKey and RowKey already exists,
        ''' which is why callers go through insertOrUpdate.
        ''' </summary>
        Public Sub insertar()
            Dim insertOperation As TableOperation = TableOperation.Insert(Me)
            Table.Execute(insertOperation)
        End Sub
        Public Sub update()
            ' An ETag of "*" makes the Replace unconditional, overwriting whatever version is
            ' stored. Replace still requires that the entity already exists.
            Me.ETag = "*"
            Dim updateOperation As TableOperation = TableOperation.Replace(Me)
            Table.Execute(updateOperation)
        End Sub
        Public Sub insertOrUpdate()
            ' The reference is fetched again so this works on instances made with the
            ' parameterless constructor.
            Table = tableClient.GetTableReference("synoTo")
            Dim getsQuery As TableOperation = TableOperation.Retrieve(Of synoTo)(PartitionKey, RowKey)
            Dim getsResult As TableResult = Table.Execute(getsQuery)
            ' A non-null retrieve result means an entity with these keys exists, so it is
            ' replaced; otherwise it is inserted.
            If (Nothing IsNot getsResult.Result) Then
                update()
            Else
                insertar()
            End If
        End Sub
        ''' <summary>
        ''' Looks up the stored entity with this instance's keys and copies each custom property
        ''' onto this instance, setting Mensaje to report whether it was found. The keys, ETag and
        ''' Timestamp are not copied.
        ''' </summary>
        Public Sub obtenerVentaGlobo()
            Dim queryInsert As TableOperation = TableOperation.Retrieve(Of synoTo)(PartitionKey, RowKey)
            Dim resultsInserts As TableResult = Table.Execute(queryInsert)
            If (Nothing IsNot resultsInserts.Result) Then
                rfc = CType(resultsInserts.Result, synoTo).rfc
                guid = CType(resultsInserts.Result, synoTo).guid
                dispositivo = CType(resultsInserts.Result, synoTo).dispositivo
                venta = CType(resultsInserts.Result, synoTo).venta
                cliente = CType(resultsInserts.Result, synoTo).cliente
                email = CType(resultsInserts.Result, synoTo).email
                vendedor = CType(resultsInserts.Result, synoTo).vendedor
                fechaEmision = CType(resultsInserts.Result, synoTo).fechaEmision
                vencimiento = CType(resultsInserts.Result, synoTo).vencimiento
                horaEmision = CType(resultsInserts.Result, synoTo).horaEmision
                tipoDeCambio = CType(resultsInserts.Result, synoTo).tipoDeCambio
                serieDocumento = CType(resultsInserts.Result, synoTo).serieDocumento
                folio = CType(resultsInserts.Result, synoTo).folio
                estacion = CType(resultsInserts.Result, synoTo).estacion
                usuario = CType(resultsInserts.Result, synoTo).usuario
                usufecha = CType(resultsInserts.Result, synoTo).usufecha
                usuhora = CType(resultsInserts.Result, synoTo).usuhora
                total = CType(resultsInserts.Result, synoTo).total
                formaDePago = CType(resultsInserts.Result, synoTo).formaDePago
                latitud = CType(resultsInserts.Result, synoTo).latitud
                longitud = CType(resultsInserts.Result, synoTo).longitud
                nombreDispositivo = CType(resultsInserts.Result, synoTo).nombreDispositivo
                sucursal = CType(resultsInserts.Result, synoTo).sucursal
                cancelado = CType(resultsInserts.Result, synoTo).cancelado
                areadenegocio = CType(resultsInserts.Result, synoTo).areadenegocio
                importe = CType(resultsInserts.Result, synoTo).importe
                impuesto = CType(resultsInserts.Result, synoTo).impuesto
                estado = CType(resultsInserts.Result, synoTo).estado
                tipo_doc = CType(resultsInserts.Result, synoTo).tipo_doc
                formaPago1 = CType(resultsInserts.Result, synoTo).formaPago1
                formaPago2 = CType(resultsInserts.Result, synoTo).formaPago2
                formaPago3 = CType(resultsInserts.Result, synoTo).formaPago3
                Pago1 = CType(resultsInserts.Result, synoTo).Pago1
                Pago2 = CType(resultsInserts.Result, synoTo).Pago2
                Pago3 = CType(resultsInserts.Result, synoTo).Pago3
                id = CType(resultsInserts.Result, synoTo).id
                sku = CType(resultsInserts.Result, synoTo).sku
                idpartida = CType(resultsInserts.Result, synoTo).idpartida
                descripcion = CType(resultsInserts.Result, synoTo).descripcion
                precio = CType(resultsInserts.Result, synoTo).precio
                cantidad = CType(resultsInserts.Result, synoTo).cantidad
                fecha = CType(resultsInserts.Result, synoTo).fecha
                hora = CType(resultsInserts.Result, synoTo).hora
                unidad = CType(resultsInserts.Result, synoTo).unidad
                descuento = CType(resultsInserts.Result, synoTo).descuento
                costoPromedio = CType(resultsInserts.Result, synoTo).costoPromedio
                costoUltimo = CType(resultsInserts.Result, synoTo).costoUltimo
                sku2 = CType(resultsInserts.Result, synoTo).sku2
                descripcion2 = CType(resultsInserts.Result, synoTo).descripcion2
                cantidad2 = CType(resultsInserts.Result, synoTo).cantidad2
                cuentaPredial = CType(resultsInserts.Result, synoTo).cuentaPredial
                iva = CType(resultsInserts.Result, synoTo).iva
                ieps = CType(resultsInserts.Result, synoTo).ieps
                impuesto1 = CType(resultsInserts.Result, synoTo).impuesto1
                impuesto_ds = CType(resultsInserts.Result, synoTo).impuesto_ds
                bonificacion = CType(resultsInserts.Result, synoTo).bonificacion
                vdescuento = CType(resultsInserts.Result, synoTo).vdescuento
                porcentajeImpuesto = CType(resultsInserts.Result, synoTo).porcentajeImpuesto
                preciobase = CType(resultsInserts.Result, synoTo).preciobase
                nombreImpuesto = CType(resultsInserts.Result, synoTo).nombreImpuesto
                iepslitro = CType(resultsInserts.Result, synoTo).iepslitro
                corte = CType(resultsInserts.Result, synoTo).corte
                usuarionombre = CType(resultsInserts.Result, synoTo).usuarionombre
                moneda = CType(resultsInserts.Result, synoTo).moneda
                idPromo = CType(resultsInserts.Result, synoTo).idPromo
                relpromo = CType(resultsInserts.Result, synoTo).relpromo
                grupo = CType(resultsInserts.Result, synoTo).grupo
                relpromo2 = CType(resultsInserts.Result, synoTo).relpromo2
                tipoDescuento = CType(resultsInserts.Result, synoTo).tipoDescuento
                claveDescuento = CType(resultsInserts.Result, synoTo).claveDescuento
                Mensaje = "Ok."
            Else
                Mensaje = "No se encontro venta"
            End If
        End Sub
        ''' <summary>
        ''' filtro is a table-service filter string, such as one built with
        ''' TableQuery.GenerateFilterCondition. A call returns only one segment of matches, which
        ''' the service caps at 1000 entities.
        ''' </summary>
        Public Function obtenerSynoTo(ByVal filtro As String) As List(Of synoTo)
            Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()
            Dim query As TableQuery(Of synoTo) = New TableQuery(Of synoTo)().Where(filtro)
            Table = tableClient.GetTableReference("synoTo")
            ' Passing the token saved from the previous call continues after the last segment
            ' returned; Nothing starts from the beginning.
            Dim arreglo As Object = Table.ExecuteQuerySegmented(query, ContinuationTocken)
            ContinuationTocken = arreglo.ContinuationToken
            Return arreglo.Results
        End Function
    End Class
End Class
