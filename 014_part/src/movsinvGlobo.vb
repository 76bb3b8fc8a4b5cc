' Represents one inventory movement row in the Azure table "movsinvGlobo", with every business
' field kept as a string, and carries its own table client so it can write, read and page itself.
' The two-argument constructor sets the keys and the Table reference. insertar, update and the
' no-argument obtenermovsinvGlobo use Table without setting it, so an instance built with the
' parameterless constructor needs insertOrUpdate or the filtered query to run first. The filtered
' query keeps ContinuationTocken on the instance, so repeated calls on the same object walk
' through successive result segments.
Imports System.Net
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table
Public Class movsinvGlobo
    Inherits TableEntity
    Public Property rfc As String = ""
    Public Property guid As String = ""
    Public Property sucursal As String = ""
    Public Property dispositivo As String = ""
    Public Property consec As String = ""
    Public Property operacion As String = ""
    Public Property movimiento As String = ""
    Public Property ent_sal As String = ""
    Public Property tipo_movim As String = ""
    Public Property no_referen As String = ""
    Public Property articulo As String = ""
    Public Property descripcion As String = ""
    Public Property f_movim As String = ""
    Public Property hora As String = ""
    Public Property cantidad As String = ""
    Public Property costo As String = ""
    Public Property costoPromedio As String = ""
    Public Property existencia As String = ""
    Public Property valor As String = ""
    Public Property almacen As String = ""
    Public Property exist_alm As String = ""
    Public Property precio_vta As String = ""
    Public Property por_costea As String = ""
    Public Property partida As String = ""
    Public Property cerrado As String = ""
    Public Property usuario As String = ""
    Public Property usufecha As String = ""
    Public Property usuHora As String = ""
    Public Property claveadd As String = ""
    Public Property prcantidad As String = ""
    Public Property id_salida As String = ""
    Public Property id_entrada As String = ""
    Public Property reordena As String = ""
    Public Property inicial As String = ""
    Public Property areadenegocio As String = ""
    Public Property usuarionombre As String = ""
    Public Property tipodescripcion As String = ""
    ''' <summary>
    ''' Parsed from the "AzureStorage" app setting whenever an instance is constructed. That
    ''' includes the instances the storage SDK builds through the parameterless constructor when it
    ''' materializes Retrieve and query results.
    ''' </summary>
    Dim storageAccount As CloudStorageAccount = CloudStorageAccount.Parse(ConfigurationManager.AppSettings("AzureStorage"))
    ''' <summary>
    ''' Nothing means the next filtered query starts at the first segment. After the last segment
    ''' the service returns Nothing again, so a further call restarts from the beginning.
    ''' </summary>
    Public ContinuationTocken As TableContinuationToken = Nothing
    Public Mensaje As String

    Private Table As CloudTable
    Private tableClient As CloudTableClient

    Public Sub New(ByVal PartitionKey As String, ByVal GUID As String)
        tableClient = storageAccount.CreateCloudTableClient()

        Dim tableServicePoint As ServicePoint
        tableServicePoint = ServicePointManager.FindServicePoint(storageAccount.TableEndpoint)
        ' Turns off Nagle buffering on the shared ServicePoint for the table endpoint, so small
        ' table requests are sent without being held back. The setting affects every connection in
        ' the process that goes to that endpoint.
        tableServicePoint.UseNagleAlgorithm = False

        Me.PartitionKey = PartitionKey
        ' The row key repeats the partition key and adds the normalized GUID. For example,
        ' partition "ABC" with GUID " 1F2A " becomes "ABC*1f2a", so lookups must build the key the
        ' same way.
        Me.RowKey = PartitionKey + "*" + GUID.Trim.ToLower
        Table = tableClient.GetTableReference("movsinvGlobo")
        ' Makes a round trip to the service on every keyed construction.
        Table.CreateIfNotExists()
    End Sub
    Public Sub New()
        tableClient = storageAccount.CreateCloudTableClient()
    End Sub

    Public Sub insertar()
        ' Insert fails with a conflict if a row with the same PartitionKey and RowKey already
        ' exists.
        Dim tableOperation As TableOperation = TableOperation.Insert(Me)
        Table.Execute(tableOperation)
    End Sub
    Public Sub update()
        ' A wildcard ETag makes Replace unconditional, overwriting the stored row whatever changed
        ' since it was read. Replace still fails if the row does not exist.
        Me.ETag = "*"
        Dim tableOperation As TableOperation = TableOperation.Replace(Me)
        Table.Execute(tableOperation)
    End Sub
    Public Sub insertOrUpdate()
        ' Reassigns Table here so this method also works on instances made with the parameterless
        ' constructor. It then reads the row first and chooses Replace when the row exists, or
        ' Insert when it does not.
        Table = tableClient.GetTableReference("movsinvGlobo")
        Dim operacion As TableOperation = TableOperation.Retrieve(Of movsinvGlobo)(Me.PartitionKey, Me.RowKey)
        Dim tableResult As TableResult = Table.Execute(operacion)
        If Not tableResult.Result Is Nothing Then
            Me.update()
        Else
            Me.insertar()
        End If
    End Sub
    ''' <summary>
    ''' Loads the stored row with this instance's keys and copies every data property onto this
    ''' object. It reports the outcome in Mensaje and leaves the fields untouched when no row is
    ''' found.
    ''' </summary>
    Public Sub obtenermovsinvGlobo()
        Dim operacion As TableOperation = TableOperation.Retrieve(Of movsinvGlobo)(Me.PartitionKey, Me.RowKey)
        Dim tableResult As TableResult = Table.Execute(operacion)
        If Not tableResult.Result Is Nothing Then
            rfc = DirectCast(tableResult.Result, movsinvGlobo).rfc
            guid = DirectCast(tableResult.Result, movsinvGlobo).guid
            sucursal = DirectCast(tableResult.Result, movsinvGlobo).sucursal
            consec = DirectCast(tableResult.Result, movsinvGlobo).consec
            ' Me is required here because the local variable operacion shadows the property of the
            ' same name inside this method.
            Me.operacion = DirectCast(tableResult.Result, movsinvGlobo).operacion
            movimiento = DirectCast(tableResult.Result, movsinvGlobo).movimiento
            ent_sal = DirectCast(tableResult.Result, movsinvGlobo).ent_sal
            tipo_movim = DirectCast(tableResult.Result, movsinvGlobo).tipo_movim
            no_referen = DirectCast(tableResult.Result, movsinvGlobo).no_referen
            articulo = DirectCast(tableResult.Result, movsinvGlobo).articulo
            descripcion = DirectCast(tableResult.Result, movsinvGlobo).descripcion
            f_movim = DirectCast(tableResult.Result, movsinvGlobo).f_movim
            hora = DirectCast(tableResult.Result, movsinvGlobo).hora
            cantidad = DirectCast(tableResult.Result, movsinvGlobo).cantidad
            costo = DirectCast(tableResult.Result, movsinvGlobo).costo
            costoPromedio = DirectCast(tableResult.Result, movsinvGlobo).costoPromedio
            existencia = DirectCast(tableResult.Result, movsinvGlobo).existencia
            valor = DirectCast(tableResult.Result, movsinvGlobo).valor
            almacen = DirectCast(tableResult.Result, movsinvGlobo).almacen
            exist_alm = DirectCast(tableResult.Result, movsinvGlobo).exist_alm
            precio_vta = DirectCast(tableResult.Result, movsinvGlobo).precio_vta
            por_costea = DirectCast(tableResult.Result, movsinvGlobo).por_costea
            partida = DirectCast(tableResult.Result, movsinvGlobo).partida
            cerrado = DirectCast(tableResult.Result, movsinvGlobo).cerrado
            usuario = DirectCast(tableResult.Result, movsinvGlobo).usuario
            usufecha = DirectCast(tableResult.Result, movsinvGlobo).usufecha
            usuHora = DirectCast(tableResult.Result, movsinvGlobo).usuHora
            claveadd = DirectCast(tableResult.Result, movsinvGlobo).claveadd
            prcantidad = DirectCast(tableResult.Result, movsinvGlobo).prcantidad
            id_salida = DirectCast(tableResult.Result, movsinvGlobo).id_salida
            id_entrada = DirectCast(tableResult.Result, movsinvGlobo).id_entrada
            reordena = DirectCast(tableResult.Result, movsinvGlobo).reordena
            inicial = DirectCast(tableResult.Result, movsinvGlobo).inicial
            areadenegocio = DirectCast(tableResult.Result, movsinvGlobo).areadenegocio
            usuarionombre = DirectCast(tableResult.Result, movsinvGlobo).usuarionombre
            tipodescripcion = DirectCast(tableResult.Result, movsinvGlobo).tipodescripcion
            dispositivo = DirectCast(tableResult.Result, movsinvGlobo).dispositivo
            Me.Mensaje = "Ok."
        Else
            Me.Mensaje = "No se encontro venta"
        End If
    End Sub
    ''' <summary>
    ''' filtro is an OData filter expression. Each call returns a single segment, limited by the
    ''' service's page size, and resumes from the token saved by the previous call. Callers loop
    ''' until ContinuationTocken is Nothing to read every match.
    ''' </summary>
    Public Function obtenermovsinvGlobo(filtro As String) As List(Of movsinvGlobo)
        Dim tableClient As CloudTableClient
        Dim query As TableQuery(Of movsinvGlobo)
        Dim Respuesta
        Dim contador As Integer
        Dim mensaje As String

        tableClient = storageAccount.CreateCloudTableClient()
        Table = tableClient.GetTableReference("movsinvGlobo")

        query = New TableQuery(Of movsinvGlobo)().Where(filtro)
        contador = 0
        mensaje = ""
        Respuesta = Table.ExecuteQuerySegmented(query, ContinuationTocken)

        ' Saved on the instance so the next call continues after this segment.
        ContinuationTocken = Respuesta.ContinuationToken


        Return Respuesta.Results
    End Function


End Class
