''' <summary>
''' Runs a login dialog that checks a user name and password against the remote PosTools service
''' when the internet is reachable, and against the local usuarios table when it is not. It can also
''' log in by matching a fingerprint. Main reads cfd_datos and shows the form modally. The buttons
''' or the fingerprint handler then call loginUser, which sets ReturnValue and closes the form so
''' the caller can read the outcome. After an online login, the local usuarios row is kept in step
''' with the remote check, so that a later offline login can use the same password.
''' </summary>
Public Class MainClass
    ''' <summary>
    ''' Each constant is a zero-based character index into the permission string that permiso reads.
    ''' A "1" at that index grants the permission.
    ''' </summary>
    Public Const PERMISION_IS_ADMIN As Integer = 0
    Public Const PERMISION_CHANGE_PRICE As Integer = 1
    Public Const PERMISION_PRICE_LIST As Integer = 2
    Public Const PERMISION_TICKET_EDIT As Integer = 3
    Public Const PERMISION_CENEFA_EDIT As Integer = 4
    Public Const PERMISION_DEVICES As Integer = 5
    Public Const PERMISION_INVENTORY As Integer = 6
    Public Const PERMISION_PROVIDERS As Integer = 7
    Public Const PERMISION_ELECTRONIC_BILL As Integer = 8
    Public Const PERMISION_SKUS As Integer = 9
    Public Const PERMISION_SQLCLOUD As Integer = 10
    Public Const PERMISION_SKUSCHANGE As Integer = 11
    Public Const PERMISION_SALESADMIN As Integer = 12
    Public Const PERMISION_BITACORAS As Integer = 13
    Public Const PERMISION_POS As Integer = 14

    Public Const PERMISION_GRUPOCAJEROS As Integer = 15
    Public Const PERMISION_GRUPOADMINISTRADORES As Integer = 16
    Public Const PERMISION_GRUPOPROGRAMADORES As Integer = 17


    Public AppPath As String = ""
    ''' <summary>
    ''' Outcome read by the caller: "ABORTAR" on cancel; "" when remote login is not set up or no
    ''' fingerprint matches; "Ok." plus the user name on success.
    ''' </summary>
    Public ReturnValue As String = "ABORTAR"
    Public ConnectionString As String = ""
    Public tools As New SQLCloud.SQLCloudTools
    Public sqltools As New SQLCloud.SQLServerTools
    Public g As New SQLCloud.GlobalFunctions
    ''' <summary>
    ''' Account key sent to PosTools, taken from cfd_datos.rfcazure in Main.
    ''' </summary>
    Public cuentaPosTools As String = ""

    Sub Main()
        InitializeComponent(AppPath)

        Dim tbl As Object

        ' If cfd_datos is empty or its loginporazure flag is zero, the dialog closes at once with
        ' an empty ReturnValue and is never shown.
        tbl = sqltools.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If tbl.Rows.Count = 0 Then
            ReturnValue = ""
            Me.Close()
            Exit Sub
        End If
        If g.Val2(tbl.Rows(0).Item("loginporazure")) = 0 Then
            ReturnValue = ""
            Me.Close()
            Exit Sub
        End If

        cuentaPosTools = tbl.Rows(0).Item("rfcazure")

        If tools.CheckForInternetConnection() Then
            lblMensajes.Text = "Con internet: Validando contra usuarios de postools"
        Else
            lblMensajes.Text = "Sin internet: Validando contra usuarios locales"
        End If


        AutoCompletar(txtName)

        ShowDialog()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        loginUser()
    End Sub

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted SQL literal, e.g. O'Neil becomes
    ''' O''Neil.
    ''' </summary>
    Private Shared Function SqlText(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    Sub loginUser()

        sqltools.SetConnection(ConnectionString)

        If tools.CheckForInternetConnection() Then
            Dim respuesta As Object

            ' The online path accepts only the exact reply "Ok."; any other reply is shown to the
            ' user in a message box.
            respuesta = tools.IsUserValid(cuentaPosTools, txtName.Text, txtPassword.Text)
            If respuesta = "Ok." Then
                Dim tblv As Object
                tblv = sqltools.SQLTable("SELECT * FROM usuarios WHERE usuario = '" & SqlText(txtName.Text.Trim) & "'", ConnectionString)
                ' Keeps the local table in step: a first online login inserts the user with
                ' default flags, and later logins overwrite only the stored password.
                If tblv.Rows.Count = 0 Then
                    sqltools.Reset()
                    sqltools.CreateInsert("usuarios")
                    sqltools.AddField("usuario", txtName.Text.Trim)
                    sqltools.AddField("nombre", txtName.Text.Trim)
                    sqltools.AddField("clave", Encrypta(txtPassword.Text, 777))
                    sqltools.AddField("area", "")
                    sqltools.AddField("camfecha", 1)
                    sqltools.AddField("periodos", 1)
                    sqltools.AddField("numpoliza", 1)
                    sqltools.Exec()

                Else
                    sqltools.Reset()
                    sqltools.CreateUpdate("usuarios", "usuario = '" & SqlText(txtName.Text.Trim) & "'")
                    sqltools.AddField("clave", Encrypta(txtPassword.Text, 777))
                    sqltools.Exec()

                End If

                ' Online success value has the form "Ok.NAME>>1,GROUP;", or "Ok.NAME>>Error: ..."
                ' when the group lookup fails.
                ReturnValue = "Ok." & txtName.Text.Trim & ">>" & grupos(cuentaPosTools, txtName.Text.Trim)
                Me.Close()
                Exit Sub
            ElseIf respuesta = "No se encontro usuario" Then
                ' A user the service no longer knows is deleted locally, so an offline login
                ' cannot use that name afterwards.
                sqltools.SQLExec("DELETE FROM usuarios WHERE usuario = '" & SqlText(txtName.Text.Trim) & "'")
            End If
            MessageBox.Show(respuesta)
        Else
            validaAlUsuarioClasico()
        End If
    End Sub

    Function grupos(ByVal cuentaPosTools As String, ByVal usuario As String) As String
        Dim permisos As String
        Dim grupo As String = ""
        permisos = ""
        permisos = tools.gruposPosTools(cuentaPosTools, usuario)
        ' The service reply must begin with "Ok."; the rest is the permission string.
        If permisos.Substring(0, 3) <> "Ok." Then
            Return "Error: " & permisos
        End If
        permisos = permisos.Substring(3)
        ' The checks run in order and each overwrites grupo, so the highest one present wins; with
        ' none set, grupo stays "".
        If permiso(MainClass.PERMISION_GRUPOCAJEROS, permisos) Then
            grupo = "1,CAJERO;"
        End If
        If permiso(MainClass.PERMISION_GRUPOADMINISTRADORES, permisos) Then
            grupo = "1,GERENTE;"
        End If
        If permiso(MainClass.PERMISION_GRUPOPROGRAMADORES, permisos) Then
            grupo = "1,ASESORSENIOR;"
        End If

        Return grupo
    End Function

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ReturnValue = "ABORTAR"
        Me.Close()
    End Sub

    Sub btnDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefault.Click
        ' Fills fixed credentials and runs the normal login path with them.
        txtName.Text = "SUP"
        txtPassword.Text = "SUP"
        loginUser()
    End Sub

    Sub validaAlUsuarioClasico()
        Dim tbl As Object
        tbl = sqltools.SQLTable("SELECT * FROM usuarios WHERE usuario = '" & SqlText(txtName.Text) & "'", ConnectionString)

        If tbl.Rows.Count = 0 Then
            MessageBox.Show("El usuario indicado no existe")
        Else
            ' Compares the trimmed values without regard to case, so "sup" matches a stored "SUP".
            ' On success the name is returned in upper case, with no group suffix.
            If Decrypta(tbl.Rows(0).Item("clave"), 777).Trim.ToUpper <> txtPassword.Text.Trim.ToUpper Then
                MessageBox.Show("El password no coincide")
            Else
                ReturnValue = "Ok." & txtName.Text.Trim.ToUpper
                Me.Close()
            End If
        End If
    End Sub

    Sub OnComplete(ByVal Control As Object, ByVal FeatureSet As DPFP.FeatureSet, ByRef EventHandlerStatus As DPFP.Gui.EventHandlerStatus) Handles VerificationControl.OnComplete

        Try
            Dim sqltool As New SQLCloud.SQLServerTools
            Dim Verificator As New DPFP.Verification.Verification()
            Dim result As New DPFP.Verification.Verification.Result()
            Dim rst As Object = sqltool.SQLTable("SELECT * FROM usuarioshuella WHERE huella IS NOT NULL AND usuario <> ''", ConnectionString)
            Dim TemplateControl As DPFP.Template
            Dim tbl As Object
            ' Stops at the first stored template that verifies. If that user has no usuarios row,
            ' the handler exits and the form stays open.
            For Each dr As DataRow In rst.Rows
                TemplateControl = New DPFP.Template
                TemplateControl.DeSerialize(dr("huella"))
                Verificator.Verify(FeatureSet, TemplateControl, result)
                If result.Verified Then
                    tbl = sqltools.SQLTable("SELECT * FROM usuarios WHERE usuario = '" & SqlText(CStr(dr("usuario"))) & "'", ConnectionString)
                    If tbl.Rows.Count = 0 Then
                        Exit Sub
                    End If
                    txtName.Text = dr("usuario")
                    ' Sets the stored password back into the box, so loginUser runs just as it
                    ' does for typed credentials.
                    txtPassword.Text = Decrypta(tbl.Rows(0).Item("clave"), 777)
                    loginUser()

                    Exit Sub
                End If
            Next

            ' Reached only when no template matched; this closes the dialog with an empty
            ' ReturnValue.
            ReturnValue = ""
            Me.Close()

        Catch ex As Exception
            ' Errors are only written to the console, and the dialog stays open.
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    Public Function Decrypta(ByVal cTexto As String, ByVal nLlave As Integer) As String
        Dim nLen As Long
        Dim x As Long
        Dim caracter As String
        Dim cDecrypta As String
        Dim nOffset As Long

        nLen = Len(Trim(cTexto))
        cDecrypta = ""
        ' With key 777 the offset is 777/256*4 = 12.14, which is stored in a Long as 12. Each
        ' character is shifted down by that amount, reversing Encrypta.
        nOffset = nLlave / 256 * 4
        For x = 1 To nLen
            caracter = Chr(Asc(Mid(cTexto, x, 1)) - nOffset)
            cDecrypta = cDecrypta + caracter
        Next
        Return (cDecrypta)
    End Function

    Public Function Encrypta(ByVal cTexto As String, ByVal nLlave As Integer) As String
        ' An error in any step, such as a shifted code that Chr cannot take, is passed over and
        ' execution moves on to the next statement.
        On Error Resume Next
        Dim nLen As Long
        Dim x As Long
        Dim caracter As String
        Dim cEncrypta As String
        Dim nOffset As Long

        nLen = Len(cTexto)
        cEncrypta = ""
        nOffset = nLlave / 256 * 4
        For x = 1 To nLen
            ' Shifts each character code up by the offset: with key 777, 'A' (65) becomes 'M'
            ' (77).
            caracter = Chr(Asc(Mid(cTexto, x, 1)) + nOffset)
            cEncrypta = cEncrypta + caracter
        Next
        Return (cEncrypta)
    End Function

    Public Shared Function permiso(ByVal nPermiso As Integer, ByVal permisos As String) As Boolean
        ' Strings shorter than 200 characters grant nothing, whatever index is asked for.
        If permisos.Length < 200 Then
            Return (False)
        End If
        If permisos.Substring(nPermiso, 1) = "1" Then Return (True)
        Return (False)
    End Function

    ''' <summary>
    ''' Loads every local user name as a suggestion list for the box. SuggestAppend both lists
    ''' matches and completes the typed text inline.
    ''' </summary>
    Private Function AutoCompletar(ByVal Control As TextBox) As AutoCompleteStringCollection
        Dim Items As New AutoCompleteStringCollection()
        Dim tb As DataTable
        Dim sqltool As New SQLCloud.SQLServerTools()
        Dim sql As String = "SELECT usuario FROM usuarios"
        tb = sqltool.SQLTable(sql, ConnectionString)
        For i As Integer = 0 To tb.Rows.Count - 1
            Items.AddRange(New String() {tb.Rows(i)("usuario").ToString})
        Next

        Control.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        Control.AutoCompleteSource = AutoCompleteSource.CustomSource
        Control.AutoCompleteCustomSource = Items

        Return Items
    End Function


End Class
