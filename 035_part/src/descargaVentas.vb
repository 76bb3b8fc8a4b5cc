' Saves, updates and reads sale-download records in the Azure table "descargaVentas", and each
' entity carries its own storage account, table client and table reference. The two-argument
' constructor builds the keys and makes sure the table exists. insertar, update and the keyed
' lookup use the Table it sets, while insertOrUpdate and the filtered query fetch the reference
' themselves. The filtered query returns one segment per call and keeps the continuation token in
' the instance for the next call.
Imports Microsoft.WindowsAzure
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table
Imports System.Linq


Public Class descargaVentas
    Inherits TableEntity


    Public Property guid As String = ""
    Dim storageAccount As CloudStorageAccount = CloudStorageAccount.Parse(ConfigurationManager.AppSettings("AzureStorage"))
    Public ContinuationTocken As TableContinuationToken = Nothing
    Public Mensaje As String

    Dim Table As CloudTable

    Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()

    Public Sub New(PartitionKey As String, guidVenta As String)
        Me.PartitionKey = PartitionKey
        ' The key is the local time with seven fractional digits, then "*", then a new lowercase
        ' GUID, so two records made in the same tick still get different keys.
        RowKey = Now.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") + "*" + System.Guid.NewGuid().ToString.Trim.ToLower
        Me.guid = guidVenta

        Table = tableClient.GetTableReference("descargaVentas")
        Table.CreateIfNotExists()
    End Sub

    Public Sub New()

    End Sub

    Public Sub insertar()

        Dim insertOperation As TableOperation = TableOperation.Insert(Me) 'crea la operacion de insert  
        Table.Execute(insertOperation) ' inserta los datos en la base
    End Sub

    Public Sub update()
        ' With ETag "*", Replace overwrites the stored row whatever its version is, but it still
        ' fails if the row does not exist.
        ETag = "*"
        Dim updateOperation As TableOperation = TableOperation.Replace(Me)
        Table.Execute(updateOperation)
    End Sub

    Public Sub insertOrUpdate()
        'Obtiene la tableReference
        Table = tableClient.GetTableReference("descargaVentas")
        'intenta obener la tabla
        Dim retriveOperation As TableOperation = TableOperation.Retrieve(Of descargaVentas)(PartitionKey, RowKey)
        Dim result As TableResult = Table.Execute(retriveOperation)
        'Si hay datos devueltos, hace un update, si no inserta
        If result.Result IsNot Nothing Then
            update()
        Else
            insertar()
        End If
    End Sub

    Public Sub obtenerdescargaVentas()

        Dim retriveOperation As TableOperation = TableOperation.Retrieve(Of descargaVentas)(PartitionKey, RowKey)

        Dim result As TableResult = Table.Execute(retriveOperation)

        If result.Result IsNot Nothing Then
            ' Only guid is copied from the stored row into this instance.
            Me.guid = CType(result.Result, descargaVentas).guid
            Mensaje = "Ok."
        Else
            Mensaje = "No se encontro venta"
        End If

    End Sub

    Public Function obtenerdescargaVentas(filtro As String) As List(Of descargaVentas)
        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()
        ' The filter is a raw OData condition string passed unchanged to the query.
        Dim query As TableQuery(Of descargaVentas) = New TableQuery(Of descargaVentas)().Where(filtro)

        Table = tableClient.GetTableReference("descargaVentas")

        Dim counter As Integer = 0
        Dim tableOutput As String = ""
        Dim queryResult As Object


        'obtiene los datos de la tabla
        queryResult = Table.ExecuteQuerySegmented(query, ContinuationTocken)
        ' Reuse the same instance to read the next segment; the token is Nothing after the last
        ' one.
        ContinuationTocken = queryResult.ContinuationToken
        Return queryResult.Results


    End Function

End Class
