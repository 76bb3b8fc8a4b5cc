Imports DPFP
Imports DPFP.Verification
Imports SQLCloud

Public Class MainClass

    Public ConnectionString As String = ""
    Public ReturnValue As String = ""
    Public gf As GlobalFunctions = New GlobalFunctions()
    Public sql As SQLWebTools
    Public sqlLocal As SQLServerTools = New SQLServerTools
    Public Uid As String = ""
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Lays out the dialog by hand; izq and arriba shift the text boxes and buttons together, so
    ''' arriba = -60 puts txtPorcentaje at y = 90 - 60 = 30, txtName at y = 90 and both buttons at y
    ''' = 140, beneath labels drawn at y = 5 and y = 65.
    ''' </summary>
    Public Sub inicialiceComponents()
        Dim izq As Integer = 0
        Dim arriba As Integer = -60

        VerificationControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        VerificationControl.Location = New System.Drawing.Point(440, 147)
        VerificationControl.Name = "VerificationControl"
        VerificationControl.Size = New System.Drawing.Size(48, 47)
        VerificationControl.TabIndex = 6

        lblPorcentaje.AutoSize = True
        lblPorcentaje.Font = New System.Drawing.Font("Arial Black", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblPorcentaje.Location = New System.Drawing.Point(20, 5)
        lblPorcentaje.Name = "lblPorcentaje"
        lblPorcentaje.Size = New System.Drawing.Size(512, 27)
        lblPorcentaje.TabIndex = 0
        lblPorcentaje.Text = "Porcentaje de descuento"

        ' The AutoComplete settings are assigned twice, and the later Append and AllSystemSources
        ' values are the ones that stay in effect.
        txtPorcentaje.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        txtPorcentaje.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.HistoryList
        txtPorcentaje.Font = New System.Drawing.Font("Arial Black", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        txtPorcentaje.Location = New System.Drawing.Point(20 + izq, 90 + arriba)
        txtPorcentaje.Name = "txtPorcentaje"
        txtPorcentaje.Size = New System.Drawing.Size(450, 50)
        txtPorcentaje.TabIndex = 1
        txtPorcentaje.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        txtPorcentaje.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.AllSystemSources

        lblName.AutoSize = True
        lblName.Font = New System.Drawing.Font("Arial Black", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblName.Location = New System.Drawing.Point(20, 65)
        lblName.Name = "lblName"
        lblName.Size = New System.Drawing.Size(512, 27)
        lblName.TabIndex = 2
        lblName.Text = "Usuario"

        ' As with txtPorcentaje, the second AutoComplete pair further down overrides this first
        ' one.
        txtName.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        txtName.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.HistoryList
        txtName.Font = New System.Drawing.Font("Arial Black", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        txtName.Location = New System.Drawing.Point(20 + izq, 150 + arriba)
        txtName.Name = "txtName"
        txtName.Size = New System.Drawing.Size(450, 50)
        txtName.TabIndex = 3
        txtName.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        txtName.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.AllSystemSources
        ' The box holds the user name and the password together, so the whole entry is masked.
        txtName.PasswordChar = "*"c

        btnCancelar.BackColor = System.Drawing.Color.WhiteSmoke
        btnCancelar.Font = New System.Drawing.Font("Arial Black", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        btnCancelar.Location = New System.Drawing.Point(250 + izq, 200 + arriba)
        btnCancelar.Name = "btnCancelar"
        btnCancelar.Size = New System.Drawing.Size(158, 58)
        btnCancelar.TabIndex = 5
        btnCancelar.Text = "&Cancelar"
        btnCancelar.UseVisualStyleBackColor = False

        btnDefault.BackColor = System.Drawing.Color.WhiteSmoke
        btnDefault.Font = New System.Drawing.Font("Arial Black", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        btnDefault.Location = New System.Drawing.Point(20 + izq, 200 + arriba)
        btnDefault.Name = "btnDefault"
        btnDefault.Size = New System.Drawing.Size(216, 58)
        btnDefault.TabIndex = 6
        btnDefault.Text = "&Aceptar"
        btnDefault.UseVisualStyleBackColor = False

        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ' The 512 x 205 client area has to fit the lowest row of buttons, which spans y = 140 to
        ' 198.
        Me.ClientSize = New System.Drawing.Size(512, 205)
        Me.Controls.Add(Me.VerificationControl)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnDefault)
        Me.Controls.Add(Me.lblPorcentaje)
        Me.Controls.Add(Me.txtPorcentaje)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "VerificationForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Verify Your Identity"
        Me.BackColor = System.Drawing.Color.White
    End Sub

#End Region

    ''' <summary>
    ''' Builds the form, picks the SQLWebTools endpoint and then blocks in ShowDialog;
    ''' ConnectionString must be set before this call, and ReturnValue is only meaningful once it
    ''' returns.
    ''' </summary>
    Sub Main()
        inicialiceComponents()
        ' Escape closes through btnCancelar, which sets ReturnValue to "CANCELADO"; Enter runs the
        ' same checks as a click on Aceptar.
        Me.CancelButton = btnCancelar
        Me.AcceptButton = btnDefault
        sqlLocal.SetConnection(ConnectionString)
        Dim tlocal = sqlLocal.SQLTable("SELECT * FROM configtouch", ConnectionString)

        ' With no row in the local configtouch table, the service on localhost is used with this
        ' form's own connection string; otherwise the first row's ip and connectionstring columns
        ' are used.
        If tlocal.Rows.Count = 0 Then
            sql = New SQLWebTools("http://localhost:54000/SQLConnection.asmx", ConnectionString)
        Else
            sql = New SQLWebTools("http://" + tlocal.Rows(0)("ip").ToString.Trim + ":54000/SQLConnection.asmx", tlocal.Rows(0)("connectionstring"))
        End If
        ' sql must exist before the form is shown, because both the accept handler and OnComplete
        ' query through it.
        ShowDialog()
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ReturnValue = "CANCELADO"
        Me.Close()
    End Sub

    Private Sub btnAcceptButton_Click(sender As Object, e As EventArgs) Handles btnDefault.Click
        If String.IsNullOrEmpty(txtName.Text) Then
            MessageBox.Show("Es necesario que escriba su usuario y password separados por un espacio en blanco")
            Exit Sub
        End If
        ' The entry is split at the first blank, so "ana secreto 1" gives usuario "ana" and clave
        ' "secreto 1".
        Dim pos = txtName.Text.Trim.IndexOf(" ")
        If pos < 0 Then
            MessageBox.Show("Es necesario que escriba su usuario y password separados por un espacio en blanco")
            Exit Sub
        End If

        Dim usuario As String = txtName.Text.Substring(0, pos)
        Dim clave As String = txtName.Text.Substring(pos + 1)

        ' Single quotes in the name are doubled before they are placed inside the quoted SQL
        ' literal.
        Dim tusuarios = sql.SQLTable("SELECT * FROM usuarios WHERE usuario = '" + usuario.Replace("'", "''") + "'", ConnectionString)
        If tusuarios.Rows.Count = 0 Then
            MessageBox.Show("El usuario indicado no existe")
            Exit Sub
        End If

        ' Compares the decoded stored password with the typed one in upper case, so "Secreto" and
        ' "SECRETO" both match.
        If Decrypta(tusuarios.Rows(0)("clave").ToString, 777).ToUpper() <> clave.ToUpper() Then
            MessageBox.Show("Password incorrecto")
            Exit Sub
        End If

        ' The percentage must lie in the range (0, 100]: "0" fails this check, "150" fails the
        ' next one, and "15" passes both.
        If gf.Val2(txtPorcentaje.Text) <= 0 Then
            MessageBox.Show("Debe de indicar un porcentaje de descuento al menos mayor a 0")
            Exit Sub
        End If

        If gf.Val2(txtPorcentaje.Text) > 100 Then
            MessageBox.Show("No puede indicar descuentos mayores al 100%")
            Exit Sub
        End If

        ' No usuventas row, a NULL descuento or a descuento of 0 all let the discount through; any
        ' other descuento value rejects it.
        Dim tpermisos = sql.SQLTable("SELECT precio, descuento FROM usuventas WHERE usuario = '" + Replace(usuario, "'", "''") + "'", ConnectionString)
        If tpermisos.Rows.Count > 0 Then
            If Not IsDBNull(tpermisos.Rows(0)("descuento")) Then
                If tpermisos.Rows(0)("descuento") <> 0 Then
                    MessageBox.Show("No tiene permiso para dar descuentos en operaciones de venta")
                    Exit Sub
                End If
            End If
        End If

        ' On success ReturnValue has the form "user;percentage", with the percentage formatted by
        ' gf.FormatoDecimal.
        ReturnValue = usuario + ";" + gf.FormatoDecimal(gf.Val2(txtPorcentaje.Text))
        Me.Close()
    End Sub

    ''' <summary>
    ''' Compares the captured fingerprint with each stored template in turn; the first match fills
    ''' txtName with the user name and the decoded password and then runs the accept handler, so the
    ''' password, percentage and permission checks still apply.
    ''' </summary>
    Sub OnComplete(ByVal Control As Object, ByVal FeatureSet As DPFP.FeatureSet, ByRef EventHandlerStatus As DPFP.Gui.EventHandlerStatus) Handles VerificationControl.OnComplete
        Try
            Dim sqlTools As New SQLServerTools
            Dim Verificator As New DPFP.Verification.Verification
            Dim result As New DPFP.Verification.Verification.Result

            ' Templates come from the connection string's database through a new SQLServerTools,
            ' while the password is looked up below through the web service in sql.
            Dim usuarios = sqlTools.SQLTable("SELECT * FROM usuarioshuella WHERE huella IS NOT NULL", ConnectionString)

            For Each reg As DataRow In usuarios.Rows
                Dim Template As New DPFP.Template
                Template.DeSerialize(reg.Item("huella"))
                ' The same result object is reused for every template and is read right after each
                ' Verify call.
                Verificator.Verify(FeatureSet, Template, result)
                If result.Verified Then
                    Dim tusuarios = sql.SQLTable("SELECT clave FROM usuarios WHERE usuario = '" + reg.Item("usuario").ToString.Replace("'", "''") + "'", ConnectionString)
                    ' A matched template whose user has no usuarios row ends the search without a
                    ' message.
                    If tusuarios.Rows.Count = 0 Then
                        Exit Sub
                    End If
                    txtName.Text = reg.Item("usuario") + " " + Decrypta(tusuarios.Rows(0)("clave").ToString, 777)
                    btnAcceptButton_Click(btnDefault, EventArgs.Empty)
                    Exit Sub
                End If
            Next
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Shifts each character code down by a fixed amount taken from the key; with key 777, 777 /
    ''' 256 * 4 = 12.140625, which is stored as 12, so "M" (77) becomes "A" (65).
    ''' </summary>
    Public Function Decrypta(ByVal cTexto As String, ByVal nLlave As Integer) As String
        Dim cCar As String
        Dim x As Long
        Dim cRet As String
        Dim cLetra As Long
        Dim nLen As Long
        ' The count comes from the trimmed text, but the characters are read from the start of the
        ' untrimmed string.
        nLen = cTexto.Trim.Length
        cRet = ""
        cLetra = (nLlave / 256) * 4
        For x = 1 To nLen Step 1
            cCar = Chr(Asc(Mid(cTexto, x, 1)) - cLetra)


            cRet = cRet + cCar
        Next

        Return cRet

    End Function

    ''' <summary>
    ''' Reverses Decrypta by adding the same key-derived shift to every character code, so key 777
    ''' turns "A" into "M".
    ''' </summary>
    Public Function Encrypta(ByVal cTexto As String, ByVal nLlave As Integer) As String
        ' A runtime error in any statement is skipped and execution carries on with the next
        ' statement, so errors are not passed back to the caller.
        On Error Resume Next

        Dim cCar As String
        Dim x As Long
        Dim cRet As String
        Dim cLetra As Long
        Dim nLen As Long

        ' Unlike Decrypta, the length here counts every character, including leading and trailing
        ' blanks.
        nLen = Len(cTexto)
        cRet = ""
        cLetra = (nLlave / 256) * 4
        For x = 1 To nLen Step 1

            cCar = Chr(Asc(Mid(cTexto, x, 1)) + cLetra)

            cRet = cRet + cCar

        Next

        Return cRet

    End Function
End Class
