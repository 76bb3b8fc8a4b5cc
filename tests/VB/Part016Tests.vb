''' <summary>
''' Checks that flujoGlobo writes a cloud row keyed by a day and a guid, replaces it on a second
''' write with the same keys, and reads it back by key or by filter.
''' </summary>
Public Class Part016Tests
    Public Sub New()
        Ajustes.Lee()
    End Sub

    <Fact>
    Public Sub FlujoIsUpsertedAndReadBackByKeyAndFilter()
        Dim dia = DiaNuevo().ToString("yyyy-MM-dd"), guid = System.Guid.NewGuid().ToString().ToUpper()
        For Each importe In {"10.00", "25.50"}
            Dim f As New flujoGlobo(dia, guid)
            f.importe = importe
            f.concepto = "VENTA"
            f.insertOrUpdate()
        Next
        Dim leido As New flujoGlobo(dia, guid)
        leido.obtenerflujoGlobo()
        Assert.Equal("Ok.", leido.Mensaje)
        Assert.Equal("25.50", leido.importe)
        Dim filas = New flujoGlobo().obtenerflujoGlobo("PartitionKey eq '" & dia & "' and concepto eq 'VENTA'")
        ' The second write left a single row. Its key is the day, an asterisk and the guid in
        ' lowercase, even though the guid was given in uppercase.
        Assert.Equal(dia & "*" & guid.ToLower(), Assert.Single(filas).RowKey)
        Dim otro As New flujoGlobo(dia, "no-existe")
        otro.obtenerflujoGlobo()
        Assert.Equal("No se encontro flujo", otro.Mensaje)
    End Sub
End Class
