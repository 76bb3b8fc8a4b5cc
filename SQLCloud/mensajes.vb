Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

Namespace SQLCloud

    ''' <summary>
    ''' A message of the account's Azure table "mensajes" (the account is the setting AzureStorage),
    ''' and the message box that the forms show.
    ''' </summary>
    Public Class mensajes
        Inherits TableEntity

        ''' <summary>Every message that matches the table filter, all pages read.</summary>
        Public Function getMessages(filtro As String) As List(Of mensajes)
            Dim tabla = CloudStorageAccount.Parse(ConfigurationManager.AppSettings("AzureStorage")).CreateCloudTableClient().GetTableReference("mensajes")
            tabla.CreateIfNotExists()
            Return tabla.ExecuteQuery(New TableQuery(Of mensajes)().Where(filtro)).ToList()
        End Function

        Public Sub showMessage(texto As String, titulo As String)
            MessageBox.Show(texto, titulo)
        End Sub
    End Class

End Namespace
