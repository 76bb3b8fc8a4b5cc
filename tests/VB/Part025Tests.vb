''' <summary>
''' Runs part 025's Main, then checks that the CLIENTES card with key 445566778989987 reads back
''' with message "Ok.", and that a birth date saved by insertOrUpdate is returned by a key lookup
''' and by a filter query that must match exactly one row.
''' </summary>
Public Class Part025Tests
    Public Sub New()
        Ajustes.Lee()
    End Sub

    <Fact>
    Public Sub MainUpsertsTheCardReadBackByKeyAndFilter()
        Dim tipo = Parte("025_part")
        tipo.GetMethod("Main").Invoke(Activator.CreateInstance(tipo), Nothing)
        Dim tarjeta As New tarjetasDeClientes("CLIENTES", "445566778989987")
        tarjeta.obtenerCliente()
        Assert.Equal("Ok.", tarjeta.Mensaje)
        tarjeta.fechaNacimiento = "1990-05-01"
        tarjeta.insertOrUpdate()
        Dim leida As New tarjetasDeClientes("CLIENTES", "445566778989987")
        leida.obtenerCliente()
        Assert.Equal("1990-05-01", leida.fechaNacimiento)
        Dim filas = New tarjetasDeClientes().obtenerClientes("PartitionKey eq 'CLIENTES' and RowKey eq '445566778989987'")
        Assert.Equal("1990-05-01", Assert.Single(filas).fechaNacimiento)
    End Sub
End Class
