' Start of 025's own example: its MainClass.Main upserts the customer card CLIENTES/445566778989987 in
' the Azure table evriLix; the card is then read back. Usage: mono bin/TarjetaExample.exe
Module TarjetaExample
    Sub Main()
        Call New MainClass().Main()
        Dim tarjeta As New tarjetasDeClientes("CLIENTES", "445566778989987")
        tarjeta.obtenerCliente()
        Console.WriteLine(tarjeta.Mensaje)
    End Sub
End Module
