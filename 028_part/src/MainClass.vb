Imports SQLCloud

Public Class MainClass

    Public mensajes As New mensajes

    Public Sub Main()

        ' Passes a filter string for PartitionKey 'BELVIRA', then prints the RowKey of each
        ' returned row.
        For Each row As mensajes In mensajes.getMessages("PartitionKey eq 'BELVIRA'")
            Console.WriteLine(row.RowKey)
        Next

    End Sub

End Class
