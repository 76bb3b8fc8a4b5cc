' Example for 027: does the POS's part. The POS creates the COM class TiempoAire.Servicios (ProgID
' TiempoAire.Servicios) and calls LlamaAlServicio with an operation and, if it has them, the carrier,
' the sale number, the user and its database's connection string; the answer is printed. Operations
' with a window (RECARGA, ALTAPDV, ...) wait for the user.
' Usage: MONO_IOMAP=all mono bin/TiempoAireExample.exe OPERACION [proveedor [venta [usuario [cadena]]]]
Module TiempoAireExample
    <STAThread>
    Sub Main(args As String())
        Dim servicios As New TiempoAire.Servicios
        Console.WriteLine(servicios.LlamaAlServicio(args(0), If(args.Length > 1, args(1), ""), If(args.Length > 2, CInt(args(2)), 0),
                                                    If(args.Length > 3, args(3), ""), If(args.Length > 4, args(4), "")))
    End Sub
End Module
