' Maps rows of the Azure table "synoTo" to objects whose String properties become columns, and
' carries that table's access code. The keyed constructor builds PartitionKey and a composite
' RowKey and makes sure the table exists. obtenerVentaGlobo then looks up that one row and copies
' its columns onto this instance, reporting the outcome in Mensaje. obtenerSynoTo runs a filtered
' query one segment per call, keeping the continuation token on the instance so that repeated
' calls page forward. Each instance parses its storage account from the "AzureStorage" app setting
' when it is created.
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table
''' <summary>
''' Each instance is both one table row and the accessor for the "synoTo" table. Every column is a
''' String defaulting to "", so unset values are stored as empty strings rather than left out.
''' </summary>
Public Class synoTo
	Inherits TableEntity
    'Datos del SAT.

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

    ''' <summary>
    ''' This initializer runs before either constructor body, for every instance, including each row
    ''' the table library materializes. A missing or malformed "AzureStorage" setting makes Parse
    ''' throw, so the object is never constructed.
    ''' </summary>
    Private storageAccount As CloudStorageAccount = CloudStorageAccount.Parse(ConfigurationManager.AppSettings("AzureStorage"))
    ''' <summary>
    ''' Nothing starts paging at the first segment. obtenerSynoTo replaces it after each call and
    ''' leaves it Nothing once the last segment is read. Reset it to Nothing to start over. Public
    ''' fields are not written as columns, because TableEntity only serializes properties.
    ''' </summary>
    Public ContinuationTocken As TableContinuationToken = Nothing
    ''' <summary>
    ''' Stays Nothing until obtenerVentaGlobo sets it to "Ok." or to the not-found text, so callers
    ''' should read it only after that call.
    ''' </summary>
    Public Mensaje As String
    ''' <summary>
    ''' Assigned by the keyed constructor and by obtenerSynoTo. Every table operation here goes
    ''' through this reference.
    ''' </summary>
    Private Table As CloudTable
    ''' <summary>
    ''' Created in both constructors. obtenerSynoTo builds its own local client instead of reusing
    ''' this one.
    ''' </summary>
    Private tableClient As CloudTableClient

    ''' <summary>
    ''' Sets the keys first so that obtenerVentaGlobo can run directly on this instance. A Nothing
    ''' guidVenta or GUIDPartida throws at Trim.
    ''' </summary>
    Public Sub New(ByVal PartitionKey As String, ByVal hora As String, ByVal guidVenta As String, ByVal GUIDPartida As String)
        tableClient = storageAccount.CreateCloudTableClient()

        Me.PartitionKey = PartitionKey
        ' The GUID parts are trimmed and lower-cased, so differently cased or padded GUIDs address
        ' the same row. For PartitionKey "P1", hora "10:15", guidVenta " ABC " and GUIDPartida
        ' "Def", the RowKey is "P1*10:15-abc-def". The Table service rejects keys containing '/',
        ' '\', '#' or '?', so hora must not contain them.
        Me.RowKey = PartitionKey & "*" & hora & "-" + guidVenta.Trim().ToLower() + "-" + GUIDPartida.Trim.ToLower()

        Table = tableClient.GetTableReference("synoTo")
        ' This costs a round trip to the service on every keyed construction. It means a later
        ' retrieve never fails because the table is missing.
        Table.CreateIfNotExists()
    End Sub
    ''' <summary>
    ''' Retrieve and query results are built through this constructor. Table stays unset here, so
    ''' obtenerVentaGlobo needs the keyed constructor or a prior obtenerSynoTo call.
    ''' </summary>
    Public Sub New()
        tableClient = storageAccount.CreateCloudTableClient()
    End Sub
    ''' <summary>
    ''' Performs a point lookup using the PartitionKey and RowKey already set on this instance. The
    ''' library builds the found row as a separate synoTo object through the parameterless
    ''' constructor, so its values must be copied onto Me column by column.
    ''' </summary>
    Public Sub obtenerVentaGlobo()

        Dim retrieveOperation As TableOperation = TableOperation.Retrieve(Of synoTo)(Me.PartitionKey, Me.RowKey)

        Dim retrievedResult As TableResult = Table.Execute(retrieveOperation)

        ' A retrieve that matches no row comes back with a Nothing Result rather than an
        ' exception. In that case every property keeps its current value.
        If Not retrievedResult.Result Is Nothing Then
            ' A column missing from the stored row keeps the "" default on the retrieved object,
            ' so "" is copied for it. ETag and Timestamp are not copied onto this instance.
            rfc = CType(retrievedResult.Result, synoTo).rfc
            guid = CType(retrievedResult.Result, synoTo).guid
            dispositivo = CType(retrievedResult.Result, synoTo).dispositivo
            venta = CType(retrievedResult.Result, synoTo).venta
            cliente = CType(retrievedResult.Result, synoTo).cliente
            email = CType(retrievedResult.Result, synoTo).email
            vendedor = CType(retrievedResult.Result, synoTo).vendedor
            fechaEmision = CType(retrievedResult.Result, synoTo).fechaEmision
            vencimiento = CType(retrievedResult.Result, synoTo).vencimiento
            horaEmision = CType(retrievedResult.Result, synoTo).horaEmision
            tipoDeCambio = CType(retrievedResult.Result, synoTo).tipoDeCambio
            serieDocumento = CType(retrievedResult.Result, synoTo).serieDocumento
            folio = CType(retrievedResult.Result, synoTo).folio
            estacion = CType(retrievedResult.Result, synoTo).estacion
            usuario = CType(retrievedResult.Result, synoTo).usuario
            usufecha = CType(retrievedResult.Result, synoTo).usufecha
            usuhora = CType(retrievedResult.Result, synoTo).usuhora
            total = CType(retrievedResult.Result, synoTo).total
            formaDePago = CType(retrievedResult.Result, synoTo).formaDePago
            latitud = CType(retrievedResult.Result, synoTo).latitud
            longitud = CType(retrievedResult.Result, synoTo).longitud
            nombreDispositivo = CType(retrievedResult.Result, synoTo).nombreDispositivo
            sucursal = CType(retrievedResult.Result, synoTo).sucursal
            cancelado = CType(retrievedResult.Result, synoTo).cancelado
            areadenegocio = CType(retrievedResult.Result, synoTo).areadenegocio
            importe = CType(retrievedResult.Result, synoTo).importe
            impuesto = CType(retrievedResult.Result, synoTo).impuesto
            estado = CType(retrievedResult.Result, synoTo).estado
            tipo_doc = CType(retrievedResult.Result, synoTo).tipo_doc
            formaPago1 = CType(retrievedResult.Result, synoTo).formaPago1
            formaPago2 = CType(retrievedResult.Result, synoTo).formaPago2
            formaPago3 = CType(retrievedResult.Result, synoTo).formaPago3
            Pago1 = CType(retrievedResult.Result, synoTo).Pago1
            Pago2 = CType(retrievedResult.Result, synoTo).Pago2
            Pago3 = CType(retrievedResult.Result, synoTo).Pago3
            id = CType(retrievedResult.Result, synoTo).id
            sku = CType(retrievedResult.Result, synoTo).sku
            idpartida = CType(retrievedResult.Result, synoTo).idpartida
            descripcion = CType(retrievedResult.Result, synoTo).descripcion
            precio = CType(retrievedResult.Result, synoTo).precio
            cantidad = CType(retrievedResult.Result, synoTo).cantidad
            fecha = CType(retrievedResult.Result, synoTo).fecha
            hora = CType(retrievedResult.Result, synoTo).hora
            unidad = CType(retrievedResult.Result, synoTo).unidad
            descuento = CType(retrievedResult.Result, synoTo).descuento
            costoPromedio = CType(retrievedResult.Result, synoTo).costoPromedio
            costoUltimo = CType(retrievedResult.Result, synoTo).costoUltimo
            sku2 = CType(retrievedResult.Result, synoTo).sku2
            descripcion2 = CType(retrievedResult.Result, synoTo).descripcion2
            cantidad2 = CType(retrievedResult.Result, synoTo).cantidad2
            cuentaPredial = CType(retrievedResult.Result, synoTo).cuentaPredial
            iva = CType(retrievedResult.Result, synoTo).iva
            ieps = CType(retrievedResult.Result, synoTo).ieps
            impuesto1 = CType(retrievedResult.Result, synoTo).impuesto1
            impuesto_ds = CType(retrievedResult.Result, synoTo).impuesto_ds
            bonificacion = CType(retrievedResult.Result, synoTo).bonificacion
            vdescuento = CType(retrievedResult.Result, synoTo).vdescuento
            porcentajeImpuesto = CType(retrievedResult.Result, synoTo).porcentajeImpuesto
            preciobase = CType(retrievedResult.Result, synoTo).preciobase
            nombreImpuesto = CType(retrievedResult.Result, synoTo).nombreImpuesto
            iepslitro = CType(retrievedResult.Result, synoTo).iepslitro
            corte = CType(retrievedResult.Result, synoTo).corte
            usuarionombre = CType(retrievedResult.Result, synoTo).usuarionombre
            ' A column added to the class must also get a line in this list, or a retrieve will
            ' leave it at its old value.
            moneda = CType(retrievedResult.Result, synoTo).moneda
            Mensaje = "Ok."
        Else
            ' Only Mensaje shows the miss; no exception is raised, so callers must check it.
            Mensaje = "No se encontro venta"


        End If
    End Sub
    ''' <summary>
    ''' filtro is an OData filter string passed through unchanged, for example one built with
    ''' TableQuery.GenerateFilterCondition("PartitionKey", QueryComparisons.Equal, "P1"). Each call
    ''' returns a single segment of at most 1000 rows. A segment may be empty even while more rows
    ''' remain, so callers should keep calling until ContinuationTocken is Nothing after a call.
    ''' Unlike the keyed constructor, this does not create the table.
    ''' </summary>
    Public Function obtenerSynoTo(ByVal filtro As String) As List(Of synoTo)
        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()
        ' Storing the reference in Table is what later lets obtenerVentaGlobo work on an instance
        ' built with the parameterless constructor.
        Table = tableClient.GetTableReference("synoTo")
        Dim query As TableQuery(Of synoTo) = New TableQuery(Of synoTo)().Where(filtro)
        Dim cont As Integer = 0
        Dim corte As String = ""
        ' On the first call the stored token is Nothing, so the query starts at the beginning; on
        ' later calls it resumes where the previous segment ended.
        Dim results As Object = Table.ExecuteQuerySegmented(Of synoTo)(query, ContinuationTocken)
        ' The token is saved before returning, so the next call on the same instance continues the
        ' same query. Calling with a different filtro while a token is held resumes at that
        ' position rather than starting fresh.
        ContinuationTocken = results.ContinuationToken
        Return results.Results
    End Function

End Class
