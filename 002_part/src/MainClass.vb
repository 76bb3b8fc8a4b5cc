' Edits one touch option record and its detail rows in a modal form. Main must run first: it picks
' the SQLWebTools endpoint from the local configtouch table, parses MyParameters into option id,
' business unit and button text, loads the option and shows the form. Saving inserts or updates
' touchopciones and takes the option id from the reply. Detail rows are added or changed through
' the DETALLEGRUPOTOUCH routine run by tools, deleted directly through sql, and the grid is
' reloaded after each change.
Imports System.Windows.Forms

Imports SQLCloud
Imports MyBusinessPOS

Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Main uses it for the local configtouch query, and the option and detail queries pass it on.
    ''' </summary>
    Public ConnectionString As String = ""
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    Public MyParameters As String = ""
    Public sql As SQLWebTools
    Public sqlLocal As New SQLServerTools
    Public tools As New SQLCloudTools

    ''' <summary>
    ''' Filled from MyParameters in Main and sent with every save and detail call.
    ''' </summary>
    Public unidadDeNegocio As String = ""
    ''' <summary>
    ''' Kept as text because it is joined into SQL and comma strings, and replaced after a
    ''' successful save.
    ''' </summary>
    Public id_opcion As String = ""
    Public mensaje As mensajes
    ''' <summary>
    ''' Stays empty unless Main fails, in which case it holds the exception text.
    ''' </summary>
    Public ReturnValue As String = ""
    Public gf As New GlobalFunctions

    Public Sub Main()
        Try

            ' With no configtouch row the service is reached on localhost; otherwise its first row
            ' supplies both the host ip and the connection string the service uses.
            sqlLocal.SetConnection(ConnectionString)
            Dim dt = sqlLocal.SQLTable("SELECT * FROM configtouch", ConnectionString)
            If dt.Rows.Count = 0 Then
                sql = New SQLWebTools("http://localhost:54000/SQLConnection.asmx", ConnectionString)
            Else
                sql = New SQLWebTools("http://" + dt.Rows(0)("ip").ToString.Trim + ":54000/SQLConnection.asmx", dt.Rows(0)("connectionstring"))
            End If

            If String.IsNullOrEmpty(MyParameters) Then
                MyParameters = "0,BAR,2016-BWEA"
            End If

            ' Fields go by position: index 0 is the option id, 1 the business unit, 2 the button
            ' text, so fewer than three fields throws and ends up in ReturnValue.
            Dim MyArray As Object() = MyParameters.Split(",")

            unidadDeNegocio = MyArray(1)
            ' Parsing and reformatting makes the id a plain integer, so " 07" becomes "7";
            ' non-numeric text throws.
            id_opcion = Long.Parse(MyArray(0).ToString.Trim, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)

            Dim dt1 = sql.SQLTable("SELECT * FROM touchopciones WHERE id = " & id_opcion, ConnectionString)

            txtBoton.Text = MyArray(2)
            txtBoton.Enabled = False

            ' Adding details stays disabled until the option exists in touchopciones.
            If dt1.Rows.Count > 0 Then
                buttonAgregarProducto.Enabled = True
                txtBoton.Text = dt1.Rows(0)("boton")
                txtCantidad.Text = dt1.Rows(0)("cantidad")
                txtDescripcion.Text = dt1.Rows(0)("descripcion")
                txtNombre.Text = dt1.Rows(0)("nombreGrupo")

                Me.Text = "Botón: " & dt1.Rows(0)("boton") & " " & dt1.Rows(0)("nombreGrupo")
            Else
                buttonAgregarProducto.Enabled = False
                Me.Text = "Agregando opción"
            End If

            formateaGrid()
            Me.CancelButton = buttonCancelar

            ' mensaje is created here, so the handlers depend on Main having run.
            mensaje = New mensajes
            Me.ShowDialog()

        Catch ex As Exception
            ReturnValue = ex.ToString
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    Sub buttonSalvar_Click(sender As Object, e As EventArgs) Handles buttonSalvar.Click
        If Not salvarDatos() Then Exit Sub
        ' The option row now exists, so details can be attached to it.
        buttonAgregarProducto.Enabled = True
        mensaje.showMessage("Datos salvados", "MyBusiness POS")
    End Sub
    Sub buttonAgregarProducto_Click(sender As Object, e As EventArgs) Handles buttonAgregarProducto.Click
        ' Leading 0 marks a new detail; the modify handler sends the selected row's id in that
        ' position instead.
        Dim cadena As String = "0," + id_opcion + "," + txtBoton.Text + "," + unidadDeNegocio
        System.Console.WriteLine(tools.RunFromDatabase("DETALLEGRUPOTOUCH", ConnectionString, cadena, Uid, Estacion, AppPath))
        formateaGrid()
    End Sub

    Sub buttonModificar_Click(sender As Object, e As EventArgs) Handles buttonModificar.Click
        If DataGridView1.SelectedRows.Count = 0 Then
            mensaje.showMessage("Seleccione primero el registro que desea modificar", "MyBusiness POS")
        Else
            ' Cells(0) is the hidden id column that formateaGrid defines first.
            Dim cadena As String = DataGridView1.SelectedRows(0).Cells(0).Value.ToString + "," + id_opcion + "," + txtBoton.Text + "," + unidadDeNegocio
            System.Console.WriteLine(tools.RunFromDatabase("DETALLEGRUPOTOUCH", ConnectionString, cadena, Uid, Estacion, AppPath))
            formateaGrid()
        End If
    End Sub

    Sub buttonEliminar_Click(sender As Object, e As EventArgs) Handles buttonEliminar.Click
        If DataGridView1.SelectedRows.Count = 0 Then
            mensaje.showMessage("Seleccione primero el registro que desea eliminar", "MyBusiness POS")
        Else
            ' vbDefaultButton2 makes No the default answer.
            If MsgBox("Desea eliminar esta opción?", vbExclamation + MsgBoxStyle.YesNo + vbDefaultButton2) = vbNo Then
                Exit Sub
            End If

            Console.WriteLine("Commando DELETE -->" + sql.SQLExec("DELETE FROM touchopcionesdetalle WHERE id = " & DataGridView1.SelectedRows(0).Cells(0).Value))
            formateaGrid()
        End If
    End Sub


    Sub buttonAceptar_Click(sender As Object, e As EventArgs) Handles buttonAceptar.Click
        If Not salvarDatos() Then Exit Sub
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns False and shows the reply when the service does not report success, so callers leave
    ''' the form open and unchanged.
    ''' </summary>
    Function salvarDatos() As Boolean

        'Comprobar primero si existe el registros, actualizarlo
        Dim dt1 = sql.SQLTable("SELECT * FROM touchopciones WHERE id = " & id_opcion, ConnectionString)

        ' Clears the field list left by any earlier save before the next statement is built.
        sql.Reset()

        If dt1.Rows.Count() = 0 Then
            sql.CreateInsert("touchopciones")
        Else
            sql.CreateUpdate("touchopciones", "id = " & id_opcion)
        End If

        sql.AddField("unidaddenegocio", unidadDeNegocio)
        sql.AddField("boton", txtBoton.Text)
        sql.AddField("nombreGrupo", txtNombre.Text)
        sql.AddField("cantidad", txtCantidad.Text)
        sql.AddField("descripcion", txtDescripcion.Text)

        Dim cadena As String = sql.SQLExec_id(sql.CreateQuery())

        ' Success is recognised only by an "Ok." prefix; the rest, such as "15" from "Ok.15", goes
        ' through gf.Val2 and replaces id_opcion, so a newly inserted option is used by later grid
        ' loads and detail calls.
        If cadena.Substring(0, 3) <> "Ok." Then
            mensaje.showMessage("Error al salvar la venta, por favor intentelo de nuevo, no se realizo ninguna operación: " & cadena, "MyBusiness POS")
            Return False
        Else
            id_opcion = gf.Val2(cadena.Substring(3))
        End If
        Return True
    End Function

    Sub formateaGrid()
        ' Clearing first keeps repeated reloads from piling up duplicate columns.
        DataGridView1.Columns.Clear()
        Dim dt = sql.SQLTable("SELECT id, id_opcion, articulo, cantidad, precio, observaciones FROM touchopcionesdetalle WHERE id_opcion = " + id_opcion, ConnectionString)

        ' Width 0 hides id and id_opcion while keeping them bound for the handlers.
        setButtonColumn("id", 0, "id", "Left", "##", "")
        setButtonColumn("id_opcion", 0, "id_opcion", "Left", "##", "")
        setButtonColumn("articulo", 0, "Artículo", "Left", "", "")
        setButtonColumn("cantidad", 100, "Cantidad", "Left", "", "DisplayedCells")
        setButtonColumn("precio", 200, "Precio", "Left", "", "DisplayedCells")
        setButtonColumn("observaciones", 100, "Observaciones", "Left", "", "DisplayedCells")

        DataGridView1.AllowUserToAddRows = False
        DataGridView1.AllowUserToDeleteRows = False

        ' Cells cannot be edited in place; changes go through the buttons.
        DataGridView1.EditMode = DataGridViewEditMode.EditProgrammatically
        DataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect

        DataGridView1.DataSource = dt
    End Sub

    ''' <summary>
    ''' Only "Left"/"Right" and "Fill"/"DisplayedCells" are recognised; other values keep the grid
    ''' defaults.
    ''' </summary>
    Sub setButtonColumn(sColumn As String, intWidth As Integer, sCaption As String, align As String, sFormat As String, modeAutoFill As String)
        Dim oColumn As Object = New DataGridViewButtonColumn()
        If intWidth = 0 Then oColumn.Visible = False Else oColumn.Width = intWidth
        oColumn.HeaderText = sCaption
        If align = "Right" Then
            oColumn.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End If
        If align = "Left" Then
            oColumn.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End If

        If modeAutoFill = "Fill" Then
            oColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End If

        If modeAutoFill = "DisplayedCells" Then
            oColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        End If

        If Not String.IsNullOrEmpty(sFormat) Then
            oColumn.DefaultCellStyle.Format = sFormat
        End If
        ' DataPropertyName must match a column of the detail query so the cell shows that field.
        oColumn.DataPropertyName = sColumn
        oColumn.Name = sColumn
        DataGridView1.Columns.Add(oColumn)
    End Sub

End Class
