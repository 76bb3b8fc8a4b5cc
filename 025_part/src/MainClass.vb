' Entry routine that stores one customer record under fixed keys, either inserting it or replacing
' the row already stored.
Imports Microsoft.VisualBasic
Imports System
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Auth
Imports Microsoft.WindowsAzure.Storage.Blob
Imports Microsoft.WindowsAzure.Storage.RetryPolicies
Imports Microsoft.WindowsAzure.Storage.Table
Imports System.Security.Cryptography

Public Class MainClass
    Public Sub Main()
        ' Declared As Object, so the insertOrUpdate call below is resolved at run time.
        Dim cumpleaños As Object = New tarjetasDeClientes("CLIENTES", "445566778989987")
        cumpleaños.insertOrUpdate()
    End Sub
End Class
