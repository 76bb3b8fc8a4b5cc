' Dialog that edits the cantidad of one option button within a shared list and rejects negative
' input or a new total above maxCantidad. The constructor receives that list and the active
' button's identifier. On accept, the matching Button object in the list is updated in place, so
' the caller sees the change through its own reference to the list. The cancelado flag tells the
' caller whether the edit was applied.
Imports FenriBexPOS
Imports SQLCloud


Friend Class frmDetalleOpciones
    Public cantidad As Decimal
    Public precio As Decimal
    Public descripcion As String
    Public maxCantidad As Decimal = 0
    Public butons As List(Of System.Windows.Forms.Button)
    Public cancelado As Boolean = False
    Public usados As Decimal = 0
    Public buttonActive As String = ""
    Public buttons As List(Of touchScreen.Button)
    Public gf As New GlobalFunctions

    ''' <summary>
    ''' cantidad and precio arrive as strings and are converted implicitly to Decimal by the field
    ''' assignments, so non-numeric text fails here rather than later.
    ''' </summary>
    Public Sub New(ByVal buttonActive As String, ByVal cantidad As String, ByVal precio As String, ByVal descripcion As String, ByVal maxCantidad As Decimal, ByVal buttons As List(Of touchScreen.Button))

        ' This call is required by the designer.
        InitializeComponent()
        Me.cantidad = cantidad
        Me.precio = precio
        Me.descripcion = descripcion
        Me.maxCantidad = maxCantidad
        Me.buttons = buttons

        txtCantidad.Text = Me.cantidad.ToString()
        txtPrecio.Text = Me.precio.ToString("c2")
        txtProducto.Text = Me.descripcion
        txtProducto.Enabled = False
        txtPrecio.Enabled = False
        Me.buttonActive = buttonActive
        mensaje = New mensajes

    End Sub
    Public mensaje As mensajes

    Public Sub buttonAceptar_Click(sender As Object, e As EventArgs) Handles buttonAceptar.Click

        'validar cantidades
        If gf.Val2(txtCantidad.Text) < 0 Then
            mensaje.showMessage("Se debe de indicar una cantidad al menos mayor o igual a cero", "FenriBex POS")
            Exit Sub
        End If

        usados = 0
        For Each button As touchScreen.Button In buttons
            usados += button.cantidad
        Next

        ' Swaps this button's old cantidad in the sum for the typed value: with buttons holding 1,
        ' 2 and 1, this one at 2 and input 3, the total is 4 - 2 + 3 = 5, which is rejected when
        ' maxCantidad is 4.
        usados = usados - cantidad + gf.Val2(txtCantidad.Text)

        If usados > maxCantidad Then
            mensaje.showMessage("No puede capturar más de la cantidad permitida: " & maxCantidad, "FenriBex POS")
            Exit Sub
        Else
            For Each button As touchScreen.Button In buttons
                ' buttonActive carries a 14-character prefix before the button name, which
                ' Substring(14) strips; every button whose name matches gets the new value.
                If button.ButtonName = buttonActive.Substring(14) Then
                    button.cantidad = gf.Val2(txtCantidad.Text)
                End If
            Next
            cancelado = False
            Me.Close()
        End If


    End Sub

    Public Sub buttonCancelar_Click(sender As Object, e As EventArgs) Handles buttonCancelar.Click

        ' Set so the caller knows the list was left unchanged.
        cancelado = True
        Me.Close()
    End Sub
   
End Class
