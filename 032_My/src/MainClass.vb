' Shows a modal message box whose text, title and icon come from one string of "?name=value"
' pairs. The caller sets AppPath and MyParameters before calling Main. The Load handler reads
' three values through ObtieneParametro and loads an icon file under AppPath. The button closes
' the dialog and recolors itself as the mouse moves over it.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.IO.Directory
Imports System.Double
Imports System.Console
Imports System.Windows.Forms

Partial Public Class MainClass

    Public AppPath As String = ""
    ''' <summary>
    ''' Parsed by ObtieneParametro, for example "?Mensaje=Hola?Titulo=Aviso"; when empty, every
    ''' lookup returns "".
    ''' </summary>
    Public MyParameters As String = ""

    Sub Main()
        InitializeComponent()
        ' Blocks until the dialog closes; Load runs inside this call, so both fields must already
        ' be set.
        Me.ShowDialog()
    End Sub

    Private Sub frmMensaje_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.txtMensaje.Text = ObtieneParametro("Mensaje")

        If ObtieneParametro("Titulo") <> "" Then
            Me.Text = ObtieneParametro("Titulo")
        Else
            Me.Text = "Mensaje"
        End If

        EstableceImagen(ObtieneParametro("Imagen"))

        Me.btnAceptar.Focus()

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Me.Close()

    End Sub

    Private Sub EstableceImagen(ByVal Imagen As String)

        ' Only "2" and "4" pick a distinct icon; any other code, including empty, shows Info.png.
        ' Image.FromFile throws if the file is absent.
        Select Case Imagen

            Case "1"
                Me.ptbImagen.Image = Image.FromFile(AppPath & "\interface\imagenes\Info.png")
            Case "2"
                Me.ptbImagen.Image = Image.FromFile(AppPath & "\interface\imagenes\Question.png")
            Case "3"
                Me.ptbImagen.Image = Image.FromFile(AppPath & "\interface\imagenes\Info.png")
            Case "4"
                Me.ptbImagen.Image = Image.FromFile(AppPath & "\interface\imagenes\Error.png")
            Case Else
                Me.ptbImagen.Image = Image.FromFile(AppPath & "\interface\imagenes\Info.png")

        End Select

    End Sub

    Private Sub btnAceptar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnAceptar.MouseDown

        ' Pressed state; MouseUp restores the hover color and MouseLeave restores white.
        Me.btnAceptar.BackColor = Color.SkyBlue

    End Sub

    Private Sub btnAceptar_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.MouseEnter

        Me.btnAceptar.BackColor = Color.LightBlue
    End Sub

    Private Sub btnAceptar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.MouseLeave

        Me.btnAceptar.BackColor = Color.White
    End Sub

    Private Sub btnAceptar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnAceptar.MouseUp

        Me.btnAceptar.BackColor = Color.LightBlue

    End Sub

    Public Function ObtieneParametro(ByVal strParametro As String) As String

        Dim strMensaje As String = MyParameters
        Dim itControlador As Boolean = True
        Dim intPosParametro As Integer
        Dim intPosAsig As Integer
        Dim parametro As String

        If MyParameters = "" Then Return ""

        While itControlador
            intPosParametro = strMensaje.IndexOf("?")
            intPosAsig = strMensaje.IndexOf("=")

            If intPosParametro >= 0 And intPosAsig >= 0 Then
                ' Takes the name after the "?" up to the first "=". The length intPosAsig-1 fits
                ' only when strMensaje starts with "?", as later passes ensure. The comparison
                ' below ignores case.
                parametro = Mid(strMensaje, intPosParametro + 2, intPosAsig - 1)
                If UCase(parametro) = UCase(strParametro) Then
                    itControlador = False
                    intPosParametro = intPosAsig + 2
                    ' Mid is 1-based, so intPosAsig+2 is the first character after "=". The value
                    ' is then cut at the next "?", so "Aviso?Imagen=4" becomes "Aviso".
                    strMensaje = Mid(strMensaje, intPosParametro)

                    intPosAsig = strMensaje.IndexOf("?")
                    If intPosAsig >= 0 Then
                        strMensaje = Mid(strMensaje, 1, intPosAsig)
                    End If
                Else
                    ' Skips past this pair's "=" and, if another "?name=" follows, restarts at
                    ' that "?". Looking up Titulo in "?Mensaje=Hola?Titulo=Aviso", the second pass
                    ' sees "?Titulo=Aviso".
                    strMensaje = Mid(strMensaje, intPosAsig + 2)
                    intPosParametro = strMensaje.IndexOf("?")
                    intPosAsig = strMensaje.IndexOf("=")
                    If intPosParametro >= 0 And intPosAsig >= 0 Then
                        strMensaje = Mid(strMensaje, intPosParametro + 1)
                    Else
                        itControlador = False
                        strMensaje = ""
                    End If
                End If
            Else
                ' Without both a "?" and an "=", the name is treated as absent and the result is
                ' "".
                itControlador = False
                strMensaje = ""
            End If
        End While

        Return strMensaje

    End Function

End Class
