' Stores customer records in the Azure table evriLix, in the account named by the AzureStorage app
' setting; each record has a partition key, a row key and a birth-date string. An instance's own
' keys pick the row that obtenerCliente reads and that insertar, update and insertOrUpdate write,
' and the lookup result goes to Mensaje. obtenerCliente, insertar and update need Table set first,
' by the keyed constructor, obtenerClientes or insertOrUpdate.
Imports Microsoft.WindowsAzure.Storage.Shared
Imports System
Imports System.Collections.Generic

Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Auth
Imports Microsoft.WindowsAzure.Storage.Blob
Imports Microsoft.WindowsAzure.Storage.RetryPolicies
Imports Microsoft.WindowsAzure.Storage.Table

Public Class tarjetasDeClientes

    Inherits TableEntity
    Public Property fechaNacimiento As String = ""

    Private storageAccount As CloudStorageAccount
    Public ContinuationTocken As TableContinuationToken = Nothing
    Public Mensaje As String
    Private Table As CloudTable
    Private tableClient As CloudTableClient
    ''' <summary>
    ''' Creating the table here lets later operations run against a new storage account with no
    ''' separate setup step.
    ''' </summary>
    Public Sub New(PartitionKey As String, RowKey As String)
        Me.storageAccount = CloudStorageAccount.Parse(ConfigurationManager.AppSettings("AzureStorage"))
        Me.tableClient = Me.storageAccount.CreateCloudTableClient()
        Me.PartitionKey = PartitionKey
        Me.RowKey = RowKey
        Me.Table = Me.tableClient.GetTableReference("evriLix")
        Me.Table.CreateIfNotExists()

    End Sub
    ''' <summary>
    ''' The storage library builds tarjetasDeClientes instances itself when it retrieves or queries
    ''' rows; this constructor leaves Table unset.
    ''' </summary>
    Public Sub New()
        Me.storageAccount = CloudStorageAccount.Parse(ConfigurationManager.AppSettings("AzureStorage"))
        Me.tableClient = Me.storageAccount.CreateCloudTableClient()
    End Sub

    Public Sub obtenerCliente()
        Dim TableOperation As TableOperation = TableOperation.Retrieve(Of tarjetasDeClientes)(Me.PartitionKey, Me.RowKey)
        Dim TableResult As TableResult = Me.Table.Execute(TableOperation)

        ' Result is Nothing when no row matches both keys, and only fechaNacimiento is copied from
        ' the stored entity.
        If TableResult.Result IsNot Nothing Then
            Me.fechaNacimiento = CType(TableResult.Result, tarjetasDeClientes).fechaNacimiento

            Me.Mensaje = "Ok."
        Else
            Me.Mensaje = "No se encontro venta"

        End If
    End Sub
    ''' <summary>
    ''' Each call returns one segment of rows matching the OData filter in filtro. The saved token
    ''' lets the next call continue, and once the token comes back Nothing the next call starts
    ''' over.
    ''' </summary>
    Public Function obtenerClientes(filtro As String) As List(Of tarjetasDeClientes)
        Dim tableClient As CloudTableClient = Me.storageAccount.CreateCloudTableClient()
        Me.Table = tableClient.GetTableReference("evriLix")

        Dim QueryCliente As TableQuery(Of tarjetasDeClientes) = New TableQuery(Of tarjetasDeClientes)().Where(filtro)
        Dim ResultObject = Me.Table.ExecuteQuerySegmented(QueryCliente, ContinuationTocken)
        Me.ContinuationTocken = ResultObject.ContinuationToken
        Return ResultObject.Results

    End Function

    Public Sub insertar()

        Dim TableOperation As TableOperation = TableOperation.Insert(Me)

        Me.Table.Execute(TableOperation)
    End Sub
    Public Sub update()
        ' The wildcard ETag makes Replace overwrite whatever version is stored, so it does not
        ' fail on an ETag mismatch.
        Me.ETag = "*"
        Dim TableOperation As TableOperation = TableOperation.Replace(Me)

        Me.Table.Execute(TableOperation)
    End Sub
    Public Sub insertOrUpdate()

        Me.Table = Me.tableClient.GetTableReference("evriLix")

        Dim TableOperation As TableOperation = TableOperation.Retrieve(Of tarjetasDeClientes)(Me.PartitionKey, Me.RowKey)
        Dim TableResult As TableResult = Me.Table.Execute(TableOperation)

        ' An existing row is overwritten; otherwise Insert runs, and it fails if the row is
        ' created between this check and the write.
        If TableResult.Result IsNot Nothing Then
            Me.update()
        Else
            Me.insertar()
        End If


    End Sub

End Class
