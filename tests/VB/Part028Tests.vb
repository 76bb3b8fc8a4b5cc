Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

Public Class Part028Tests
    Public Sub New()
        Ajustes.Lee()
    End Sub

    <Fact>
    Public Sub PrintsTheRowKeysOfPartitionBelvira()
        Dim tabla = CloudStorageAccount.Parse(ConfigurationManager.AppSettings("AzureStorage")).CreateCloudTableClient().GetTableReference("mensajes")
        tabla.CreateIfNotExists()
        Dim claves As New List(Of String)
        ' Two rows go into partition BELVIRA and one into OTRA, so the output must hold exactly
        ' the first two keys.
        For Each particion In {"BELVIRA", "BELVIRA", "OTRA"}
            Dim m As New mensajes With {.PartitionKey = particion, .RowKey = Guid.NewGuid().ToString()}
            tabla.Execute(TableOperation.Insert(m))
            claves.Add(m.RowKey)
        Next
        ' Pos.Salida captures what 028 prints while it runs on a fresh database, and the part
        ' itself must answer an empty string.
        Dim salida = Pos.Salida(Sub() Assert.Equal("", Ejecuta("028_part", NuevaBase())))
        Assert.Contains(claves(0), salida)
        Assert.Contains(claves(1), salida)
        Assert.DoesNotContain(claves(2), salida)
    End Sub
End Class
