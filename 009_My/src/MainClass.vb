' Edits one sale line in the partvta table, picked by the numeric id in MyParameters, through a
' modal dialog. Main reads the local configtouch table to choose the web SQL endpoint, loads the
' line, and shows its unit price with discount and tax applied. Main then blocks in ShowDialog.
' Accept checks the fields, turns the shown price back into a base price and updates the row,
' while Delete removes the row after confirmation. Each button sets ReturnValue to ACCEPT, CANCEL
' or DELETE for the caller to read once Main returns.
Option Explicit On
Imports System.Globalization
Imports SQLCloud
Imports MyBusinessPOS
Public Class MainClass
	Public ConnectionString As String = ""
	Public MyParameters As String = ""
	Public sql As SQLWebTools
	Public mensajes As mensajes
	Public gf As New GlobalFunctions
	Public ReturnValue As String = ""
    Public sqlLocal As New SQLServerTools
    Public Sub Main()
        Try


            InitializeComponent()
            sqlLocal.SetConnection(ConnectionString)
            ' The first configtouch row gives the server ip and connection string for the web
            ' service. An empty table falls back to localhost with the local connection string.
            Dim dt As Object = sqlLocal.SQLTable("SELECT * FROM configtouch", ConnectionString)
            If dt.Rows.Count = 0 Then
                sql = New SQLWebTools("http://localhost:54000/SQLConnection.asmx", ConnectionString)
            Else
                sql = New SQLWebTools("http://" + dt.Rows(0)("ip").ToString.Trim + ":54000/SQLConnection.asmx", dt.Rows(0)("connectionstring"))
            End If


            If String.IsNullOrEmpty(MyParameters) Then MyParameters = 73704

            Dim dt2 As Object = sql.SQLTable("SELECT * FROM partvta WHERE id_salida = " & IdSalida(), ConnectionString)
            If dt2.Rows.Count > 0 Then
                txtDescripcion.Text = dt2.Rows(0)("observ")
                ' Shown price is the net price, e.g. precio 100, descuento 10, impuesto 16 gives
                ' 100 × 0.9 × 1.16 = 104.40.
                Dim precio As Decimal = dt2.Rows(0)("precio") * (1 - (dt2.Rows(0)("descuento") / 100)) * (1 + (dt2.Rows(0)("impuesto") / 100))
                txtPrecio.Text = precio.ToString("##,##0.00")
                txtCantidad.Text = dt2.Rows(0)("cantidad")
            End If

            mensajes = New mensajes
            ' Esc runs buttonCancel, so ReturnValue becomes "CANCEL". Closing the window another
            ' way leaves it empty.
            CancelButton = buttonCancel

            ' Blocks until a handler or the user closes the form. Handlers need sql and mensajes,
            ' which are set above.
            ShowDialog()
        Catch ex As Exception
            ' Errors are only written to the console, so ReturnValue stays empty.
            Console.WriteLine(ex.ToString)

        End Try
	End Sub
	Private Function IdSalida() As String
		' Parsing and reformatting keeps the id as invariant digits. Text that is not an integer
		' throws.
		Return Long.Parse(MyParameters, NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
	End Function

	Private Sub buttonCancel_Click(sender As Object, e As EventArgs) Handles buttonCancel.Click
		ReturnValue = "CANCEL"
		Me.Close()
	End Sub

	Private Sub buttonAceptar_Click(sender As Object, e As EventArgs) Handles buttonAceptar.Click
		If String.IsNullOrEmpty(txtDescripcion.Text) Then
			mensajes.showMessage("Es necesario que describa este producto", "MyBusiness POS")
			txtDescripcion.Focus()
			Exit Sub
		End If

		If gf.Val2(txtPrecio.Text) <= 0 Then
			mensajes.showMessage("No ha indicado el precio del producto", "MyBusiness POS")
			txtPrecio.Focus()
			Exit Sub
		End If

		If gf.Val2(txtCantidad.Text) <= 0 Then
			mensajes.showMessage("No ha indicado la cantidad que desea vender", "MyBusiness POS")
			txtCantidad.Focus()
			Exit Sub
		End If

		' Re-read so the stored tax and discount are used to reverse the shown price.
		Dim dt2 As Object = sql.SQLTable("SELECT * FROM partvta WHERE id_salida = " & IdSalida(), ConnectionString)

		sql.Reset()
        sql.CreateUpdate("partvta", "id_salida = " & IdSalida())
        sql.AddField("observ", txtDescripcion.Text)
        Dim impuesto As Decimal = gf.Val2(dt2.Rows(0)("impuesto"))
        Dim descuento As Decimal = gf.Val2(dt2.Rows(0)("descuento"))
        Dim precio As Decimal = gf.Val2(txtPrecio.Text)
        ' Reverses the display formula: 104.40 / 1.16 = 90, then 90 / 0.9 = 100. At a 100%
        ' discount the second division is skipped, since it would divide by zero.
        precio = precio / (1 + (impuesto / 100))
        If descuento <> 100 Then
            precio = precio / (1 - (descuento / 100))
        End If

        sql.AddField("precio", precio)
		sql.AddField("cantidad", gf.Val2(txtCantidad.Text))

		sql.Exec()


        ReturnValue = "ACCEPT"
        Me.Close()
	End Sub

    Public Sub buttonPlus_Click(sender As Object, e As EventArgs) Handles buttonPlus.Click
        Dim cantidad As Decimal = gf.Val2(txtCantidad.Text) + 1
        txtCantidad.Text = cantidad.ToString("##,##0.00")
    End Sub

    Public Sub buttonLess_Click(sender As Object, e As EventArgs) Handles buttonLess.Click
        ' No lower bound here. Accept rejects a quantity of zero or less.
        Dim cantidad As Decimal = gf.Val2(txtCantidad.Text) - 1
        txtCantidad.Text = cantidad.ToString("##,##0.00")
    End Sub

    Public Sub buttonDelete_Click(sender As Object, e As EventArgs) Handles buttonDelete.Click
        ' DefaultButton2 makes No the default, so only an explicit Yes deletes.
        Dim myanswer = MsgBox("Desea eliminar este producto de la venta: " & txtDescripcion.Text, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2)
        If myanswer = MsgBoxResult.No Then Exit Sub

        sql.SQLExec("DELETE FROM partvta WHERE id_salida = " & IdSalida())
        ReturnValue = "DELETE"
        Me.Close()
    End Sub
End Class
