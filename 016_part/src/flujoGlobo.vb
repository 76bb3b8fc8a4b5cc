' Maps one cash-flow record to an Azure Table Storage entity in the "flujoGlobo" table and offers
' insert, replace, upsert, single-row lookup and a filtered paged query. The storage account comes
' from the "AzureStorage" app setting, and each instance creates its own table client. The keyed
' constructor builds PartitionKey and RowKey and makes sure the table exists. insertOrUpdate reads
' the row first and then calls update or insertar on the same Table reference. Single-row lookups
' copy the stored row into the current instance and report through Mensaje, while the filtered
' query returns a list and keeps its continuation token in a field for the next page.
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Auth
Imports Microsoft.WindowsAzure.Storage.Table
Imports Microsoft.WindowsAzure.Storage.Queue

Public Class flujoGlobo
    Inherits TableEntity
    ' Retrieve storage account from connection string.
    Private storageAccount As CloudStorageAccount = CloudStorageAccount.Parse(ConfigurationManager.AppSettings("AzureStorage"))
    ''' <summary>
    ''' Holds the token from the last filtered query, so calling the query again on the same
    ''' instance resumes at the next segment; after the final segment it is Nothing, and a further
    ''' call starts again from the first segment.
    ''' </summary>
    Public ContinuationTocken As TableContinuationToken = Nothing
    ''' <summary>
    ''' Set by the single-row lookup to "Ok." when the row is found, or to a not-found text
    ''' otherwise.
    ''' </summary>
    Public Mensaje As String
    Private Table As CloudTable
    ' Create the table client.
    Private tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()

    ''' <summary>
    ''' Every record field is a string that defaults to empty, so all of them are stored as string
    ''' columns.
    ''' </summary>
    Public Property rfc As String = ""
    Public Property guid As String = ""
    Public Property sucursal As String = ""
    Public Property dispositivo As String = ""
    Public Property flujo As String = ""
    Public Property abono As String = ""
    Public Property concepto As String = ""
    Public Property ing_eg As String = ""
    Public Property importe As String = ""
    Public Property fecha As String = ""
    Public Property moneda As String = ""
    Public Property estacion As String = ""
    Public Property usuario As String = ""
    Public Property usufecha As String = ""
    Public Property hora As String = ""
    Public Property modulo As String = ""
    Public Property venta As String = ""
    Public Property corte As String = ""
    Public Property cierretienda As String = ""
    Public Property tipo_cam As String = ""
    Public Property cargo As String = ""
    Public Property concepto2 As String = ""
    Public Property banco As String = ""
    Public Property cheque As String = ""
    Public Property verificado As String = ""
    Public Property id_cobdet As String = ""
    Public Property observaciones As String = ""
    Public Property NumeroCorte As String = ""
    Public Property fechaCorte As String = ""
    Public Property nombreUsuario As String = ""
    Public Property areadenegocio As String = ""

    Sub New(ByVal PartitionKey As String, ByVal GUID As String)
        Me.PartitionKey = PartitionKey
        ' RowKey repeats the partition key and adds the trimmed, lower-cased GUID. For example,
        ' partition "ABC" and GUID " X1Y " give "ABC*x1y", so GUIDs that differ only in case or
        ' padding map to the same row.
        Me.RowKey = PartitionKey + "*" + GUID.Trim.ToLower
        Table = tableClient.GetTableReference("flujoGlobo")
        ' Runs on every keyed construction, which costs one storage round trip per new instance.
        Table.CreateIfNotExists()
    End Sub

    ''' <summary>
    ''' Leaves Table unassigned. The storage client uses this constructor when it materialises rows
    ''' from retrieve and query results.
    ''' </summary>
    Sub New()
    End Sub

    Public Sub insertar()
        ' Create the TableOperation object that inserts the entity.
        Dim insertOperation As TableOperation = TableOperation.Insert(Me)
        ' Execute the insert operation.
        Table.Execute(insertOperation)
    End Sub

    Public Sub update()
        ' The wildcard ETag makes Replace overwrite whatever version is stored, but Replace still
        ' fails when the row does not exist.
        ETag = "*"
        ' Create the TableOperation object that replaces the entity.
        Dim updateOperation As TableOperation = TableOperation.Replace(Me)
        ' Execute the replace operation.
        Table.Execute(updateOperation)
    End Sub

    Public Sub insertOrUpdate()
        Table = tableClient.GetTableReference("flujoGlobo")
        ' Looks up the row by the current keys to choose between replacing an existing row and
        ' inserting a new one.
        Dim retrieveOperation As TableOperation = TableOperation.Retrieve(Of flujoGlobo)(PartitionKey, RowKey)
        Dim retrievedResult As TableResult = Table.Execute(retrieveOperation)
        If retrievedResult.Result IsNot Nothing Then
            update()
        Else
            insertar()
        End If

    End Sub

    Public Sub obtenerflujoGlobo()

        Dim retrieveOperation As TableOperation = TableOperation.Retrieve(Of flujoGlobo)(PartitionKey, RowKey)
        Dim retrievedResult As TableResult = Table.Execute(retrieveOperation)
        Dim var As flujoGlobo
        If retrievedResult.Result IsNot Nothing Then
            ' Copies each property field by field, so the caller's own instance, including its
            ' Table reference, receives the stored values; the retrieved object itself is then
            ' discarded.
            var = CType(retrievedResult.Result, flujoGlobo)
            rfc = var.rfc
            guid = var.guid
            sucursal = var.sucursal
            dispositivo = var.dispositivo
            flujo = var.flujo
            abono = var.abono
            concepto = var.concepto
            ing_eg = var.ing_eg
            importe = var.importe
            fecha = var.fecha
            hora = var.hora
            moneda = var.moneda
            estacion = var.estacion
            usuario = var.usuario
            usufecha = var.usufecha
            modulo = var.modulo
            venta = var.venta
            corte = var.corte
            cierretienda = var.cierretienda
            tipo_cam = var.tipo_cam
            cargo = var.cargo
            concepto2 = var.concepto2
            banco = var.banco
            cheque = var.cheque
            verificado = var.verificado
            id_cobdet = var.id_cobdet
            observaciones = var.observaciones
            NumeroCorte = var.NumeroCorte
            fechaCorte = var.fechaCorte
            nombreUsuario = var.nombreUsuario
            areadenegocio = var.areadenegocio
            Mensaje = "Ok."
        Else
            Mensaje = "No se encontro flujo"
        End If
    End Sub

    ''' <summary>
    ''' Runs one segment of a query built from an OData filter string; call it repeatedly on the
    ''' same instance to walk through the pages.
    ''' </summary>
    Public Function obtenerflujoGlobo(ByVal filtro As String) As List(Of flujoGlobo)
        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()
        Dim query As TableQuery(Of flujoGlobo) = New TableQuery(Of flujoGlobo)().Where(filtro)
        Table = tableClient.GetTableReference("flujoGlobo")
        Dim index As Integer = 0
        Dim box As String = ""

        ' Fetches a single segment only, so the returned list can hold fewer rows than all matches
        ' even when more exist.
        Dim contenido As Object = Table.ExecuteQuerySegmented(query, ContinuationTocken)
        ContinuationTocken = contenido.ContinuationToken
        Return contenido.Results
    End Function

End Class
