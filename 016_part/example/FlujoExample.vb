' Example of 016 (flujoGlobo, Azure table flujoGlobo): upserts one cash-flow row, reads it back by key
' and lists its day by filter. Usage: mono bin/FlujoExample.exe [DAY yyyy-MM-dd] [AMOUNT]
Module FlujoExample
    Sub Main(args As String())
        Dim dia = If(args.Length > 0, args(0), Now.ToString("yyyy-MM-dd"))
        Dim guid = System.Guid.NewGuid().ToString()
        Dim flujo As New flujoGlobo(dia, guid)
        flujo.importe = If(args.Length > 1, args(1), "100.00")
        flujo.insertOrUpdate()
        Dim leido As New flujoGlobo(dia, guid)
        leido.obtenerflujoGlobo()
        Console.WriteLine(leido.Mensaje & " " & leido.RowKey & " " & leido.importe)
        For Each f In New flujoGlobo().obtenerflujoGlobo("PartitionKey eq '" & dia & "'")
            Console.WriteLine(f.RowKey & " " & f.importe)
        Next
    End Sub
End Module
