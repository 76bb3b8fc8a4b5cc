' Shared helpers: database access that picks the ODBC or SqlClient provider by looking for MYSQL
' in the connection string, SMTP mail, hex and zero-padded number formatting, file and folder
' chores, modal message dialogs, a character-shift text encoding and an update check against a web
' service. No state is kept between calls, and each database helper opens its own connection for
' one statement. Most helpers turn failures into a return value (0, False, an empty string or the
' exception text) instead of throwing. CreaDataTable lets exceptions reach its caller, and
' CreaArchivo shows them in a message box.
Option Strict Off
Imports System.IO
Imports System.Runtime.InteropServices

Imports System.Web
Imports System.Net.Mail

Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Security.Cryptography

Imports System.Text.RegularExpressions
Imports System.Net


Public Class Funciones

    ' Image codes of MyMessage (frmMensaje): 1 information, 2 question, 4 error.
    Public Enum Mensajes
        Informativo = 1
        [Error] = 4
    End Enum

    '*************************************************************************
    '*   Esta funcion recibe una cadena y devuelve su valor en decimales     *
    '*************************************************************************
    Public Shared Function Val2(ByVal s As String) As Decimal
        ' Decimal.Parse follows the current culture's separators, so the same text can read
        ' differently under different regional settings. Null, empty, malformed or out-of-range
        ' input all fall to 0.
        Try
            Return Decimal.Parse(s)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the literal "Ok." on success or the exception message on any failure, so callers
    ''' must compare the returned string. Attach, Attach2 and alternate are file paths, and blank
    ''' values skip them. port and useSSL are ByRef optionals with defaults 2527 and 0.
    ''' </summary>
    Public Shared Function SendEmail(ByVal Server As String, ByVal userName As String, ByVal password As String, _
							ByVal fromAddress As String, ByVal fromAddressName As String, _
							ByVal toAddress As String, ByVal toAddressName As String, ByVal Subject As String, _
							ByVal Body As String, Optional ByVal Attach As String = "", Optional ByVal alternate As String = "", Optional ByVal Attach2 As String = "", _
							Optional ByRef port As Integer = 2527, Optional ByRef useSSL As Integer = 0) As String
        Try
            'Send Email
            Dim EmailFrom As MailAddress = New MailAddress(fromAddress, fromAddressName)  'First is the email, the second is the display name of the sender
            Dim EmailTo As MailAddress = New MailAddress(toAddress, toAddressName)  'First is the email, the second is the display name of the recipient
            Dim Email As MailMessage = New MailMessage(EmailFrom, EmailTo)
            Email.Subject = Subject
            Email.Body = Body

            Dim SMTPServer As SmtpClient
            Dim att As Attachment
            Dim basicAuth As System.Net.NetworkCredential

            If (alternate.Trim.Length > 0) Then
                ' The AlternateView constructor that takes a string treats it as a file name, so
                ' alternate must be the path of an HTML file, not the HTML text.
                Dim view As AlternateView = New AlternateView(alternate, "text/html")
                Email.AlternateViews.Add(view)
            End If

            If (Attach.Trim.Length > 0) Then
                ' The attachment reads from disk, so a missing file throws here and its message is
                ' returned instead of "Ok.".
                att = New Attachment(Attach)
                Email.Attachments.Add(att)
            End If

            If (Attach2.Trim.Length > 0) Then
                att = New Attachment(Attach2)
                Email.Attachments.Add(att)
            End If

            SMTPServer = New SmtpClient(Server)
            SMTPServer.UseDefaultCredentials = False

            ' A blank user name switches to the process's default network credentials instead of
            ' the user name and password.
            If (userName.Trim.Length > 0) Then
                basicAuth = New System.Net.NetworkCredential(userName, password)
                SMTPServer.Credentials = basicAuth
            Else
                SMTPServer.UseDefaultCredentials = True
            End If

            ' A port of 0 or less keeps the client's default port, and any useSSL above 0 turns on
            ' SSL.
            If (port > 0) Then SMTPServer.Port = port
            If (useSSL > 0) Then SMTPServer.EnableSsl = True


            SMTPServer.Send(Email)
            SMTPServer = Nothing
            ' Disposing the message also releases the attachments and views, freeing their file
            ' handles.
            Email.Dispose()
            Email = Nothing

            Return "Ok."
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    '**************************************************************************************************************************************************
    '* Esta funcion recibe una sentencia SELECT  y devuelve un objeto de tabla estándar .Net llenado con el resultado                                 *
    '**************************************************************************************************************************************************
    Public Shared Function CreaDataTable(ByVal sSQL As String, ByVal strConn As String) As DataTable
        'ABRE CONEXION
        If UCase(strConn).IndexOf("MYSQL") > 0 Then
            ' ODBC is chosen when MYSQL occurs in the upper-cased string at an index above 0,
            ' otherwise SqlClient. Fill opens and closes the connection itself. There is no Try,
            ' so connection and query errors propagate. Only the first result table is returned,
            ' even if sSQL yields more.
            Using da As New OdbcDataAdapter(sSQL, strConn)
                Dim ds As New DataSet
                da.Fill(ds)
                Return ds.Tables(0)
            End Using
        Else
            Using da2 As New SqlDataAdapter(sSQL, strConn)
                Dim ds2 As New DataSet
                da2.Fill(ds2)
                Return ds2.Tables(0)
            End Using
        End If
    End Function

    '*************************************************************************
    '*   Esta funcion recibe una cadena y devuelve su valor en decimales     *
    '*************************************************************************
    Public Shared Function HexToDec(ByVal HexStr As String) As Double
        ' Walks the digits right to left, multiplying the place value by 16 after each one; A–F
        ' are accepted in either case. Example "1F": F gives 15×1, then 1 gives 1×16, total 31.
        ' Any other character, including a sign or a space, makes the whole result 0, and an empty
        ' string also returns 0.
        Dim PlaceVal As Double
        Dim HexDigit As String
        Dim DecNum As Double
        Dim x As Integer
        Dim TempNum As Integer

        PlaceVal = 1
        DecNum = 0
        TempNum = Len(HexStr)

        For x = TempNum To 1 Step -1
            HexDigit = Mid(HexStr, x, 1)

            If HexDigit >= "0" And HexDigit <= "9" Then
                DecNum = DecNum + (Val(HexDigit) * PlaceVal)
            Else
                If HexDigit >= "A" And HexDigit <= "F" Then
                    DecNum = DecNum + ((Asc(HexDigit) - Asc("A") + 10) * PlaceVal)
                Else
                    If HexDigit >= "a" And HexDigit <= "f" Then
                        DecNum = DecNum + ((Asc(HexDigit) - Asc("a") + 10) * PlaceVal)
                    Else
                        Return 0
                    End If
                End If
            End If

            PlaceVal = PlaceVal * 16
        Next

        Return DecNum
    End Function

    '*****************************************************************************
    '*   Esta funcion recibe un numero decimal y devuelve su valor hexadecimal   *
    '*****************************************************************************
    Public Shared Function DecToHex(ByVal DecNum As Double) As String
        ' Takes the remainder by 16 as the next digit from the right, then integer-divides by 16.
        ' Example 255: 255 Mod 16 = 15 gives "F", 255 \ 16 = 15, 15 Mod 16 = 15 gives "F", then 15
        ' \ 16 = 0 ends the loop with "FF".
        Dim HexDigit As Integer
        Dim HexStr As String

        HexStr = ""
        Do Until DecNum = 0
            HexDigit = DecNum Mod 16

            If HexDigit <= 9 Then
                ' Under Option Strict Off the integer becomes its one-character text, so
                ' Chr(Asc(5)) yields "5".
                HexStr = Chr(Asc(HexDigit)) & HexStr
            Else
                ' Values 10 to 15 map to "A" to "F" as offsets from the code of "A".
                HexStr = Chr(Asc("A") + HexDigit - 10) & HexStr
            End If

            DecNum = DecNum \ 16
        Loop

        ' A zero input never enters the loop, so it returns "0".
        If HexStr = "" Then HexStr = "0"

        Return HexStr
    End Function

    '**************************************************************************************************************************************************
    '* Esta funcion verifica si la conexión se puede estableser o no, en el caso de que si, la conexión no queda abierta                             *
    ''**************************************************************************************************************************************************
    Public Shared Function ConexionExitosa(ByVal sCadenaDeConexion As String) As Boolean
        Dim nPos As Integer = 0
        ' Routes to ODBC whenever MYSQL appears anywhere in the upper-cased string, including at
        ' index 0.
        nPos = UCase(sCadenaDeConexion).IndexOf("MYSQL")
        If nPos = -1 Then
            Return ConexionSQLServer(sCadenaDeConexion)
        Else
            Return ConexionMySQL(sCadenaDeConexion)
        End If
    End Function

    ''' <summary>
    ''' Opens and at once closes a throwaway connection. Any failure, such as a malformed string, an
    ''' unreachable server or a refused login, yields False.
    ''' </summary>
    Private Shared Function ConexionSQLServer(ByVal sCadenaDeConexion As String) As Boolean
        Dim cnConexion As New SqlConnection

        cnConexion.ConnectionString = sCadenaDeConexion

        Try
            cnConexion.Open()
            cnConexion.Close()

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same test through the ODBC driver manager, so the string must name a usable ODBC driver or
    ''' DSN.
    ''' </summary>
    Private Shared Function ConexionMySQL(ByVal sCadenaDeConexion As String) As Boolean
        Dim cnConexion As New OdbcConnection

        cnConexion.ConnectionString = sCadenaDeConexion

        Try
            cnConexion.Open()
            cnConexion.Close()

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '*****************************************************************************************************
    '*   Esta funcion regresa un  número (nNumero) en una cadena de caracteres con x elementos (nCeros) *
    '*   y los espacios que no se ocupen se rellenan con ceros (antes del numerod                        *
    '*****************************************************************************************************
    Public Shared Function strCero(ByVal nNumero As Long, ByVal nCeros As Integer) As String
        Dim sNumero As String
        Dim nLen As Integer

        ' Str puts a leading space before non-negative numbers, and Trim removes it.
        sNumero = Trim(Str(nNumero))
        nLen = Len(sNumero)

        ' Example: nNumero 42 and nCeros 5 give "42" of length 2, so StrDup adds three zeros for
        ' "00042". nCeros must be at least the digit count, because StrDup rejects a negative
        ' count.
        Return StrDup(nCeros - nLen, "0") & sNumero
    End Function

    '**************************************************************************
    '*   Esta funcion devuelve un numero aleatorio entre los dos limites      *
    '**************************************************************************
    Public Shared Function numeroAleatorio(ByVal minimo As Long, ByVal maximo As Long) As Long
        ' Randomize reseeds from the system timer on every call.
        Randomize()
        ' Rnd lies in [0,1), so with minimo 1 and maximo 6 the value lies in [1,7) and Int floors
        ' it to 1 through 6, both limits included.
        Return Int((maximo - minimo + 1) * (Rnd()) + minimo)
    End Function

    '***********************************************************************
    '*   Esta función crea una carpeta si es que no existe                 *
    '***********************************************************************
    Public Shared Sub CreaCarpeta(ByVal sDirectory As String)
        ' CreateDirectory also builds any missing parent folders, and an existing folder is left
        ' as it is.
        If Not Directory.Exists(sDirectory) Then Directory.CreateDirectory(sDirectory)
    End Sub

    '***********************************************************************
    '*   Funcion que verifica si un archivo existe, no se necesita para    *
    '*   el detalle del mismo                                              *
    '***********************************************************************
    Public Shared Function ExisteArchivo(ByVal sPath As String) As Boolean
        ' File.Exists gives False for a folder path, an empty path or an inaccessible one rather
        ' than throwing.
        If File.Exists(sPath) Then
            Return True
        Else
            Return False
        End If
    End Function

    '***********************************************************************
    '*   Sub que elimina un archivo                                        *
    '***********************************************************************
    Public Shared Sub EliminaArchivo(ByVal sPath As String)
        ' A missing file is skipped, but File.Delete can still throw for a file it cannot remove.
        If ExisteArchivo(sPath) Then File.Delete(sPath)
    End Sub

    '***********************************************************************
    '* Funcion que crea un archivo y graba una cadena en el                *
    '***********************************************************************
    Public Shared Sub CreaArchivo(ByVal sPath As String, ByVal sContenido As String)
        Try
            ' StreamWriter with only a path overwrites any existing file and writes UTF-8 without
            ' a byte-order mark.
            Using sw As New StreamWriter(sPath)
                sw.Write(sContenido)
            End Using
        Catch ex As Exception
            ' Errors are shown to the user and not passed back, so the caller cannot tell whether
            ' the file was written.
            MsgBox(ex.Message)
        End Try
    End Sub

    '***********************************************************************
    '* Funcion para ejecutar una sentencia SQL (sin respuesta)             *
    '***********************************************************************
    Public Shared Function execSQL1(ByVal strSQL As String, ByVal sCadenaDeConexion As String) As String
        ' Runs one statement without reading results and returns "Ok" or the exception text;
        ' execSQL does the same but returns True or False. strSQL runs exactly as given, so any
        ' values inside it must already be in the target database's syntax.
        Dim cnConexion As OdbcConnection
        Dim cmComando As OdbcCommand

        Dim cnConexion2 As SqlConnection
        Dim cmComando2 As SqlCommand

        Try
            If UCase(sCadenaDeConexion).IndexOf("MYSQL") > 0 Then
                cnConexion = New OdbcConnection
                cmComando = New OdbcCommand

                cnConexion.ConnectionString = sCadenaDeConexion
                cnConexion.Open()

                ' CreateCommand replaces the command built above with one already bound to the
                ' open connection.
                cmComando = cnConexion.CreateCommand

                cmComando.CommandText = strSQL
                cmComando.ExecuteNonQuery()

                cnConexion.Close()

                Return "Ok"
            Else
                cnConexion2 = New SqlConnection
                cmComando2 = New SqlCommand

                cnConexion2.ConnectionString = sCadenaDeConexion
                cnConexion2.Open()

                cmComando2 = cnConexion2.CreateCommand

                cmComando2.CommandText = strSQL
                cmComando2.ExecuteNonQuery()

                cnConexion2.Close()

                Return "Ok"
            End If
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    '***********************************************************************
    '* Funcion para ejecutar una sentencia SQL (sin respuesta)             *
    '***********************************************************************
    Public Shared Function execSQL(ByVal strSQL As String, ByVal sCadenaDeConexion As String) As Boolean
        ' Returns True only when the statement ran, and the exception is discarded. Callers that
        ' need the reason can use execSQL1.
        Dim cnConexion As OdbcConnection
        Dim cmComando As OdbcCommand

        Dim cnConexion2 As SqlConnection
        Dim cmComando2 As SqlCommand

        Try
            If UCase(sCadenaDeConexion).IndexOf("MYSQL") > 0 Then
                cnConexion = New OdbcConnection
                cmComando = New OdbcCommand

                cnConexion.ConnectionString = sCadenaDeConexion
                cnConexion.Open()

                cmComando = cnConexion.CreateCommand

                cmComando.CommandText = strSQL
                cmComando.ExecuteNonQuery()

                cnConexion.Close()

                Return True
            Else
                cnConexion2 = New SqlConnection
                cmComando2 = New SqlCommand

                cnConexion2.ConnectionString = sCadenaDeConexion
                cnConexion2.Open()

                cmComando2 = cnConexion2.CreateCommand

                cmComando2.CommandText = strSQL
                cmComando2.ExecuteNonQuery()

                cnConexion2.Close()

                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    '***********************************************************************
    '* Funcion que regresa el siguiente valor de un consecutivo en mysql   *
    '***********************************************************************
    Public Shared Function TraeSiguiente(ByVal sDato As String, ByVal sCadenaDeConexion As String) As Integer
        ' Reads the counter stored under sDato in table consec, adds one, writes the new value
        ' back and returns it. Example: a stored 41 returns 42 and leaves 42 stored. A missing row
        ' returns 0 without inserting one, and any error also returns 0.
        Dim cnConexion As OdbcConnection
        Dim cmComando As OdbcCommand
        Dim dsDatos As OdbcDataReader
        Dim nActual As Integer = 0

        Dim cnConexion2 As SqlConnection
        Dim cmComando2 As SqlCommand
        Dim dsDatos2 As SqlDataReader

        Try
            If UCase(sCadenaDeConexion).IndexOf("MYSQL") > 0 Then
                cnConexion = New OdbcConnection
                cmComando = New OdbcCommand

                cnConexion.ConnectionString = sCadenaDeConexion
                cnConexion.Open()

                cmComando = cnConexion.CreateCommand

                ' ODBC binds parameters by position to each "?", so the name "@dato" is not used.
                ' The same parameter later fills the single "?" of the UPDATE.
                cmComando.CommandText = "SELECT consec FROM consec WHERE dato = ?"
                cmComando.Parameters.AddWithValue("@dato", If(sDato, ""))
                dsDatos = cmComando.ExecuteReader

                If dsDatos.Read() Then
                    nActual = dsDatos.GetInt32(0) + 1
                    ' The reader is closed first so the connection is free for the UPDATE that
                    ' reuses this command.
                    dsDatos.Close()

                    ' nActual is an Integer written into the text, while the dato filter still
                    ' comes from the parameter added above.
                    cmComando.CommandText = "UPDATE consec SET consec = " & nActual & " WHERE dato = ?"
                    cmComando.ExecuteNonQuery()
                Else
                    nActual = 0
                End If

                cnConexion.Close()

                Return nActual
            Else
                cnConexion2 = New SqlConnection(sCadenaDeConexion)
                cmComando2 = New SqlCommand

                cnConexion2.Open()

                cmComando2 = cnConexion2.CreateCommand

                ' SqlClient binds by name, so "@dato" in the text must match the parameter added
                ' next.
                cmComando2.CommandText = "SELECT consec FROM consec WHERE dato = @dato"
                cmComando2.Parameters.AddWithValue("@dato", If(sDato, ""))
                dsDatos2 = cmComando2.ExecuteReader

                If dsDatos2.Read() Then
                    nActual = dsDatos2.GetInt32(0) + 1
                    dsDatos2.Close()

                    cmComando2.CommandText = "UPDATE consec SET consec = " & nActual & " WHERE dato = @dato"
                    cmComando2.ExecuteNonQuery()
                Else
                    nActual = 0
                End If

                cnConexion2.Close()

                Return nActual
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function

    '***********************************************************************
    '* Nueva fucion de mensajes a usuario                                  *
    '***********************************************************************
    Public Shared Sub MyMessage(ByVal Mensaje As String, Optional ByVal Imagen As Integer = 1, Optional ByVal Titulo As String = "")
        ' Blocks until the user closes the centred modal dialog; Imagen and Titulo are passed to
        ' frmMensaje unchanged.
        Dim msg As New frmMensaje(Mensaje, Imagen, Titulo)

        msg.StartPosition = FormStartPosition.CenterScreen

        msg.ShowDialog()
        msg.Close()

        msg = Nothing
    End Sub

    '***********************************************************************
    '* Nueva fucion de mensajes a usuario                                  *
    '***********************************************************************
    Public Shared Function Question(ByVal Mensaje As String, Optional ByVal Boton As Integer = 1, Optional ByVal Titulo As String = "") As Boolean
        ' Boton and Titulo go to frmPregunta unchanged. The answer is read from the form after
        ' ShowDialog returns.
        Dim qes As New frmPregunta(Mensaje, Boton, Titulo)
        Dim bValor As Boolean

        qes.StartPosition = FormStartPosition.CenterScreen

        qes.ShowDialog()
        bValor = qes.bRespuesta
        qes.Close()

        qes = Nothing

        Return bValor
    End Function

    '********************************************************************************************************
    '* Esta funcion recibe una cadena similar a la siguiente:                                               *
    '* <uno> dos <tres> cinco </tres> </uno>                                                                *
    '* El segundo parametro es una etiqueta y el valor devuelto es al valor contenido dentro de esa etiqueta *
    '********************************************************************************************************
    Public Shared Function MuestraDatoXML(ByVal Cadena As String, ByVal datoABuscar As String) As String
        ' Finds the first occurrence of datoABuscar, moves past the next ">", and returns the
        ' trimmed text before the following "<". A missing tag returns an empty string, and so
        ' does any failure.
        Dim nPos As Integer
        Dim sTemp As String = Cadena

        Try
            nPos = sTemp.IndexOf(datoABuscar)
            If nPos = -1 Then Return ""
            ' Mid is 1-based while IndexOf is 0-based, hence the +1. Example with the header
            ' string and "tres": IndexOf gives 11, and Mid from 16 leaves "> cinco </tres>
            ' </uno>".
            sTemp = Mid(sTemp, nPos + 1 + Len(datoABuscar))
            nPos = sTemp.IndexOf(">")
            ' Continuing the example: ">" is at 0, so Mid from 2 leaves " cinco </tres> </uno>".
            ' Then "<" is at 7, and Mid(…,1,7) trimmed gives "cinco".
            sTemp = Mid(sTemp, nPos + 2)
            nPos = sTemp.IndexOf("<")

            Return Trim(Mid(sTemp, 1, nPos))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    '********************************************************************************************************
    '* Esta funcion se sirve para encriptar cadenas de texto                                                *
    '* La cadena que se recibe se encripta usando como parámetro la llave recibida                          *
    '* El valor regresado es el texto encriptado                                                            *
    '********************************************************************************************************
    Public Shared Function Encripta(ByVal Texto As String, ByVal Llave As Integer) As String
        Dim lnLargo As Long = Texto.Length
        Dim I As Long
        Dim lcLetraCifrada As String
        Dim lcLetraTexto As Char
        Dim lcTextoCifrado As String = ""
        Dim lnMascara As Long

        ' The mask is Llave/256×4, rounded by CLng to the nearest even on .5. Example: Llave 512
        ' gives 8, so "A" (65) becomes "I" (73). Llave 0 through 32 gives mask 0 and leaves the
        ' text unchanged.
        lnMascara = CLng(((Llave / 256) * 4))

        For I = 0 To lnLargo - 1
            lcLetraTexto = Convert.ToChar(Texto.Substring(I, 1))
            lcLetraCifrada = Convert.ToChar(Convert.ToInt32(lcLetraTexto) + lnMascara).ToString
            lcTextoCifrado = lcTextoCifrado & lcLetraCifrada
        Next

        Return lcTextoCifrado
    End Function

    '********************************************************************************************************
    '* Esta funcion se sirve para desencriptar cadenas de texto                                             *
    '* La cadena que se recibe se desencripta usando como parámetro la llave recibida                       *
    '* El valor regresado es el texto desencriptado                                                         *
    '********************************************************************************************************
    Public Shared Function Desencripta(ByVal Texto As String, ByVal llave As Integer) As String
        Dim lnLargo As Long
        Dim I As Integer
        Dim lcLetraDesCifrada As String
        Dim lcLetraTexto As Char
        Dim lcTextoDesCifrado As String = ""
        Dim lnMascara As Long

        ' Decoding subtracts the same mask. With key 512, "I" (73) returns to "A" (65).
        lnLargo = Texto.Trim.Length

        lnMascara = CLng(((llave / 256) * 4))

        For I = 0 To lnLargo - 1
            lcLetraTexto = Convert.ToChar(Texto.Substring(I, 1))
            lcLetraDesCifrada = Convert.ToChar(Convert.ToInt32(lcLetraTexto) - lnMascara).ToString
            lcTextoDesCifrado = lcTextoDesCifrado & lcLetraDesCifrada
        Next

        Return lcTextoDesCifrado
    End Function

    '***********************************************************************
    '* Funcion que recibe una cadena y reemplaza las vocales acentuadas    *
    '* por vocales sin acento                                              *
    '***********************************************************************
    Public Shared Function QuitaAcentos(ByVal Texto As String) As String
        Dim cadena As String

        ' Only the ten listed acute vowels are mapped, so ñ, ü and other marks pass through. A
        ' standalone acute accent becomes a space.
        cadena = Texto.Replace("á", "a")
        cadena = cadena.Replace("é", "e")
        cadena = cadena.Replace("í", "i")
        cadena = cadena.Replace("ó", "o")
        cadena = cadena.Replace("ú", "u")
        cadena = cadena.Replace("Á", "A")
        cadena = cadena.Replace("É", "E")
        cadena = cadena.Replace("Í", "I")
        cadena = cadena.Replace("Ó", "O")
        cadena = cadena.Replace("Ú", "U")
        cadena = cadena.Replace("´", " ")

        Return cadena
    End Function

    '***********************************************************************
    '* Funcion que permite comprobar si una cadena es un correo valido     *
    '* true es correo valido, false es correo no valido                    *
    '***********************************************************************
    Public Shared Function IsValidEmail(ByVal email As String) As Boolean
        ' In VB a Nothing string compares equal to String.Empty, so null input also returns False.
        If email = String.Empty Then
            Return False
        End If

        'Prepare the email address
        email = email.ToLower()

        ' \w in .NET also matches accented and other Unicode letters, so ñ is rejected here rather
        ' than by the pattern.
        If email.IndexOf("ñ") >= 0 Then
            Return False
        End If

        'Regular expression that validates the emails
        Dim regEx As New Regex("^[\w._%-]+@[\w.-]+\.[a-zA-Z]{2,4}$")
        Dim match As Match = regEx.Match(email)
        ' A successful match has one capture, a failed one none.
        Return (match.Captures.Count <> 0)
    End Function

    ''' <summary>
    ''' Asks the update web service for the newest version and its change notes. If that version is
    ''' newer than the running assembly's, it lists the notes and offers to open the download link.
    ''' Any failure is swallowed, such as an unreachable service or a malformed version string, so
    ''' the caller never sees an error.
    ''' </summary>
    Public Shared Sub ComprobarVersion()
        Try
            Dim wsActualiza As New Actualiza.wsActualizar
            Dim info As String
            Dim sCambios() As String
            Dim sTemp() As String
            Dim vsn As String
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim f As String = ""

            vsn = wsActualiza.NuevaVersionTAE()
            ' Notes are ";"-separated entries whose ":"-separated parts each get their own line,
            ' so "a:b;c:d" becomes the lines a, b, c and d.
            sCambios = wsActualiza.InfoCambiosTAE.Split(";")
            info = My.Application.Info.Version.ToString

            ' Version compares each component as a number, so 1.10 counts as newer than 1.9.
            If New Version(vsn) > New Version(info) Then
                For i = 0 To sCambios.Count - 1
                    sTemp = sCambios(i).Split(":")
                    For j = 0 To sTemp.Count - 1
                        f = f & sTemp(j) & vbCrLf
                    Next
                Next

                ' info is reused to hold the button the user picked, which is then compared with
                ' vbOK.
                info = MsgBox(String.Format("Nueva version disponible (V{0}) {1}Informacion: {2}¿Descargar ahora?", vsn, vbCrLf, f), MsgBoxStyle.OkCancel)
                If info = vbOK Then
                    Dim uLiga As Uri = Nothing
                    ' Only an absolute http or https address is started, which opens it in the
                    ' default browser. Any other link is ignored without a message.
                    If Uri.TryCreate(wsActualiza.LigadeDescargaTAE, UriKind.Absolute, uLiga) AndAlso _
                        (uLiga.Scheme = Uri.UriSchemeHttp OrElse uLiga.Scheme = Uri.UriSchemeHttps) Then
                        Process.Start(uLiga.AbsoluteUri)
                        MyMessage("Cierre Tiempo Aire, Servicios o cualquier ventana relacionada, ademas de MyBusiness POS", 1, "Aviso")
                    End If
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

End Class
