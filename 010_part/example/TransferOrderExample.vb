' Example for 010: reads a transfer-order file (<START>) and writes it back.
' Usage: mono bin/TransferOrderExample.exe input.xml output.xml
Module TransferOrderExample
    Sub Main(args As String())
        Dim serializer As New XmlSerializer(GetType(START))
        Dim orden As START
        Using reader As New StreamReader(args(0))
            orden = CType(serializer.Deserialize(reader), START)
        End Using
        Console.WriteLine("Traspaso " & orden.FILEHEADER.TRANSFERORDER_ORDER_NUM & " de la tienda " & orden.SYSTEMHEADER.STORENUMBERORGINATED &
                          " a la tienda " & orden.SYSTEMHEADER.STORENUMBERDESTINATION & ": " & orden.FILEDETAILS.Length & " partidas")
        Using writer As New StreamWriter(args(1))
            serializer.Serialize(writer, orden)
        End Using
    End Sub
End Module
