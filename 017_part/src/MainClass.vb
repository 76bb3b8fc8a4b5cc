Imports DPFP
Imports DPFP.Verification

''' <summary>
''' Sign-in dialog that identifies a user in one of two ways: typed user name and password checked
''' against the usuarios table, or a fingerprint matched against templates in usuarioshuella. The
''' identified user name is left in ReturnValue.
''' </summary>
Public Class MainClass
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Raises OnComplete when a fingerprint sample has been captured. The handler below compares
    ''' that sample against the stored templates.
    ''' </summary>
    Friend WithEvents VerificationControl As New DPFP.Gui.Verification.VerificationControl
    Friend WithEvents lblName As New System.Windows.Forms.Label
    Friend WithEvents txtName As New TextBox
    Friend WithEvents txtTest As New TextBox
    Friend WithEvents btnDefault As New System.Windows.Forms.Button
    Friend WithEvents btnCancelar As New System.Windows.Forms.Button

    ''' <summary>
    ''' The caller must set this before calling Main. Both the password lookup and the fingerprint
    ''' lookup pass it to SQLTable.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' The caller reads this after Main returns. It holds the user name after a successful sign-in.
    ''' It is empty after Cancelar, or if the dialog closes with no match.
    ''' </summary>
    Public ReturnValue As String = ""

    Public Sub inicialiceComponents()

        ' ftx and fty offset the text boxes and buttons. With fty at -60, the text boxes sit at y
        ' 60 and the buttons at y 140, which keeps them inside the 205-pixel client height.
        Dim ftx As Integer = 0
        Dim fty As Integer = -60

        'VerificationControl
        Me.VerificationControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.VerificationControl.Location = New System.Drawing.Point(440, 147)
        Me.VerificationControl.Name = "VerificationControl"
        Me.VerificationControl.ReaderSerialNumber = "00000000-0000-0000-0000-000000000000"
        Me.VerificationControl.Size = New System.Drawing.Size(48, 47)
        Me.VerificationControl.TabIndex = 6

        'lblName
        Me.lblName.AutoSize = True
        Me.lblName.Font = New System.Drawing.Font("Arial Black", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.Location = New System.Drawing.Point(20, 20)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(512, 27)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Usuario"

        'txtTest
        Me.txtTest.AutoCompleteMode = Windows.Forms.AutoCompleteMode.Suggest
        Me.txtTest.AutoCompleteSource = Windows.Forms.AutoCompleteSource.HistoryList
        Me.txtTest.Font = New System.Drawing.Font("Arial Black", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTest.Location = New System.Drawing.Point(20 + ftx, 120 + fty)
        Me.txtTest.Name = "txtTest"
        Me.txtTest.Size = New System.Drawing.Size(450, 50)
        Me.txtTest.TabIndex = 1


        'txtName
        Me.txtName.AutoCompleteMode = Windows.Forms.AutoCompleteMode.Suggest
        Me.txtName.AutoCompleteSource = Windows.Forms.AutoCompleteSource.HistoryList
        Me.txtName.Font = New System.Drawing.Font("Arial Black", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' txtName is placed at the same spot as txtTest. Because txtName is added to Controls
        ' first, it sits in front of txtTest.
        Me.txtName.Location = New System.Drawing.Point(20 + ftx, 120 + fty)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(450, 50)
        Me.txtName.TabIndex = 0
        ' The characters are masked because this one box takes both the user name and the
        ' password.
        Me.txtName.PasswordChar = "*"c

        'btnCancelar
        Me.btnCancelar.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnCancelar.Font = New System.Drawing.Font("Arial Black", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.Location = New System.Drawing.Point(250 + ftx, 200 + fty)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(158, 58)
        Me.btnCancelar.TabIndex = 5
        Me.btnCancelar.Text = "&Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = False

        'btnDefault
        Me.btnDefault.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnDefault.Font = New System.Drawing.Font("Arial Black", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDefault.Location = New System.Drawing.Point(20 + ftx, 200 + fty)
        Me.btnDefault.Name = "btnDefault"
        Me.btnDefault.Size = New System.Drawing.Size(216, 58)
        Me.btnDefault.TabIndex = 6
        Me.btnDefault.Text = "&Aceptar"
        Me.btnDefault.UseVisualStyleBackColor = False

        'VerificationForm
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(512, 205)
        ' The order of Controls.Add sets the z-order: controls added earlier are drawn above
        ' controls added later.
        Me.Controls.Add(Me.VerificationControl)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.txtTest)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnDefault)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "VerificationForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Verify Your Identity"
        Me.BackColor = System.Drawing.Color.White
        Me.TopMost = True

    End Sub

    Public Sub Main()
        inicialiceComponents()
        ' Esc now triggers Cancelar and Enter triggers Aceptar.
        CancelButton = btnCancelar
        AcceptButton = btnDefault
        ' ShowDialog blocks until a handler calls Close, so ReturnValue is final once Main
        ' returns.
        ShowDialog()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ReturnValue = ""
        Me.Close()
    End Sub

    Private Sub btnAcceptButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefault.Click
        If String.IsNullOrEmpty(txtName.Text) Then
            MessageBox.Show("Es necesario que escriba su usuario y password separados por un espacio en blanco")
            Exit Sub
        End If
        ' The first space in the trimmed text separates the user from the password. For example,
        ' "ana clave1" gives index 3, so Usuario is "ana" and Password is "clave1". Text with no
        ' inner space is rejected.
        Dim indice As Integer = txtName.Text.Trim.IndexOf(" ")
        If indice < 0 Then
            MessageBox.Show("Es necesario que escriba su usuario y password separados por un espacio en blanco")
            Exit Sub
        End If
        Dim Usuario As String = txtName.Text.Substring(0, indice)
        Dim Password As String = txtName.Text.Substring(indice + 1)

        Dim tools As New SQLCloud.SQLServerTools
        ' Single quotes are doubled so the name stays inside the SQL string literal. Table is
        ' late-bound, and its Rows are used as those of a DataTable.
        Dim Table As Object = tools.SQLTable("SELECT * FROM usuarios WHERE usuario = '" & Usuario.Replace("'", "''") & "'", ConnectionString)
        If Table.Rows.Count = 0 Then
            MessageBox.Show("El usuario indicado no existe")
            Exit Sub
        End If
        ' The stored clave is decoded with key 777, and both sides are upper-cased before
        ' comparing. This makes the check case-insensitive, so "Clave1" matches "CLAVE1".
        If Not Decrypta(Table.Rows(0)("clave").ToString, 777).ToUpper = Password.ToUpper Then
            MessageBox.Show("Password incorrecto")
            Exit Sub
        End If
        ReturnValue = Usuario
        Me.Close()
    End Sub

    Public Sub OnComplete(ByVal Control As Object, ByVal FeatureSet As DPFP.FeatureSet, ByRef EventHandlerStatus As DPFP.Gui.EventHandlerStatus) Handles VerificationControl.OnComplete
        Try
            Dim tools As New SQLCloud.SQLServerTools
            Dim Verificator As New DPFP.Verification.Verification()
            Dim Result As New DPFP.Verification.Verification.Result
            ' Every user row that has a stored template is loaded. The same Verificator and Result
            ' objects are reused for each row.
            Dim Table As Object = tools.SQLTable("SELECT * FROM usuarioshuella WHERE huella IS NOT NULL", ConnectionString)
            For Each r As System.Data.DataRow In Table.Rows
                Dim Template As New DPFP.Template
                ' Each row's stored huella is deserialized into a template before it is compared
                ' with the captured FeatureSet.
                Template.DeSerialize(r("huella"))
                Verificator.Verify(FeatureSet, Template, Result)
                ' The first matching row wins and the loop stops, so later rows are never checked.
                If Result.Verified Then
                    ReturnValue = r("usuario")
                    Me.Close()
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' Any failure is only written to the console. The dialog stays open, so the user can
            ' scan again or type credentials instead.
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Reverses Encrypta by lowering each character code by a shift derived from nLlave.
    ''' </summary>
    Public Function Decrypta(ByVal cTexto As String, ByVal nLlave As Integer) As String
        '' {Esta funcion se utiliza para desencriptar caracteres creada el 01/12/2003}
        '' { texto en ascii }
        Dim Resp As String
        Dim lNumdigit As Long
        Dim RespFin As String
        Dim NumAux As Long
        Dim LenCtexto As Long
        LenCtexto = cTexto.Trim.Length
        RespFin = ""
        '' por 4  para darle incertidumbre
        NumAux = CLng((nLlave / 256) * 4)
        ' Mid is 1-based, so the loop walks positions 1 through LenCtexto, one character at a
        ' time.
        For lNumdigit = 1 To LenCtexto
            Resp = Chr(Asc(Mid(cTexto, lNumdigit, 1)) - NumAux)
            RespFin = RespFin & Resp
        Next
        Decrypta = RespFin
    End Function

    ''' <summary>
    ''' Raises each character code by the same shift that Decrypta lowers it by. For the same key,
    ''' the two functions undo each other.
    ''' </summary>
    Public Function Encrypta(ByVal cTexto As String, ByVal nLlave As Integer) As String
        '' {Esta funcion se utiliza para encriptar caracteres creada el 01/12/2003}
        '' { texto en ascii }

        On Error Resume Next
        Dim Resp As String
        Dim lNumdigit As Long
        Dim RespFin As String
        Dim NumAux As Long
        Dim LenCtexto As Long
        LenCtexto = Len(cTexto)
        Resp = cTexto
        '' por 4  para darle incertidumbre
        RespFin = ""
        ' This is the same shift formula as in Decrypta, so key 777 again gives a shift of 12.
        NumAux = CLng((nLlave / 256) * 4)
        For lNumdigit = 1 To LenCtexto
            Resp = Chr(Asc(Mid(cTexto, lNumdigit, 1)) + NumAux)
            RespFin = RespFin & Resp
        Next
        Encrypta = RespFin
    End Function

End Class
