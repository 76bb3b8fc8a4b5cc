Imports System.IO
<ComClass(Servicios.ClassId, Servicios.InterfaceId, Servicios.EventsId)> _
Public Class Servicios

#Region "GUID de COM"
    ''' <summary>
    ''' ComClass uses these three GUIDs as the COM class, interface and events identifiers, so COM
    ''' clients registered against this class depend on them staying the same.
    ''' </summary>
    Public Const ClassId As String = "3550363b-ec84-4bcb-b9a9-75eea6828e08"
    Public Const InterfaceId As String = "0d2f696c-b599-402c-b0c4-29cd2f420e37"
    Public Const EventsId As String = "ac21508f-8505-46d1-91d6-40e6a28b95e2"
#End Region

    ''' <summary>
    ''' IDPOS and PIN are overwritten on every balance query with the decrypted first and second
    ''' lines of sArchivoDLL. They are then passed to the TAE or SRV balance call.
    ''' </summary>
    Dim IDPOS As String = ""
    Dim PIN As String = ""
    Dim TAE As New TiempoAire.Tae.TiempoAire
    Dim SRV As New TiempoAire.PagoServicios.PagosServicios
    Dim sArchivoDLL As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MyBusinessPOS\tmabep.dll"
    ''' <summary>
    ''' Public, so forms that receive this instance can reach it. Many operations return whatever it
    ''' holds once their dialog closes, and it keeps its value across calls on the same instance.
    ''' </summary>
    Public Respuesta As String = ""

    ''' <summary>
    ''' Single entry point for callers. Operacion selects either a modal form or a direct query. The
    ''' optional arguments matter only for the operations that use them: the provider for RECARGA,
    ''' Venta and Usuario for RECARGA and PAGOSERVICIOS, and the connection string for the database
    ''' check.
    ''' </summary>
    Function LlamaAlServicio(ByVal Operacion As String, Optional ByVal ProveedorTiempoAire As String = "", Optional ByVal Venta As Integer = 0, Optional ByVal Usuario As String = "", Optional ByVal sCadenaDeConexionMyBusinessPOS As String = "") As String
        Try
            ' The folder and version steps run before any database check or dispatch, so every
            ' operation, including an invalid one, goes through them first.
            CreaCarpeta(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MyBusinessPOS")
            ComprobarVersion()

            ' The table check runs only when a connection string is supplied. If it fails, the
            ' call returns the refusal text and no operation runs.
            If sCadenaDeConexionMyBusinessPOS <> "" Then
                If ActualizaBDMyBusinessPOS(sCadenaDeConexionMyBusinessPOS) = False Then
                    Return "No puede utilizar este componente, la base de datos aun no esta preparada para poder usar estos módulos." & vbCrLf & "Póngase en contacto con el fabricante"
                End If
            End If

            ' Operacion is compared against these literal codes, and anything unmatched returns
            ' "Operación inválida".
            Select Case Operacion
                Case "ACERCADE"
                    Dim frmAcerca As New frmAcerca
                    frmAcerca.StartPosition = FormStartPosition.CenterScreen : frmAcerca.ShowDialog()
                    Return Respuesta
                Case "RECARGA"
                    Dim frmRecargaTAE As New frmRecargaTAE(Me, sArchivoDLL, ProveedorTiempoAire, Venta, Usuario)
                    frmRecargaTAE.StartPosition = FormStartPosition.CenterScreen : frmRecargaTAE.ShowDialog()
                    Return Respuesta
                Case "REPORTAPAGO"
                    Dim frmD As New frmDepositos(Me, sArchivoDLL)
                    frmD.StartPosition = FormStartPosition.CenterScreen : frmD.ShowDialog()
                    Return Respuesta
                Case "ALTAPDV"
                    Dim frmA As New frmAltaPDV(Me, sArchivoDLL)
                    frmA.StartPosition = FormStartPosition.CenterScreen : frmA.ShowDialog()
                    Return Respuesta
                Case "NUEVAESTACION"
                    Dim frmR As New frmRecuperaIDPOS(Me, sArchivoDLL)
                    frmR.StartPosition = FormStartPosition.CenterScreen : frmR.ShowDialog()
                    Return Respuesta
                Case "CUENTASPAGO"
                    ' The raw account list uses "|" between fields and ";" between accounts. For
                    ' example, "A|B;C" becomes A, newline, B, blank line, C. An empty result shows
                    ' the retry message instead, and both branches return "Ok.".
                    Dim sCuentas As String = TAE.ConsultaCtaBanco
                    sCuentas = sCuentas.Replace("|", vbCrLf)
                    sCuentas = sCuentas.Replace(";", vbCrLf & vbCrLf)
                    If Not String.IsNullOrEmpty(sCuentas) Then
                        MyMessage(sCuentas, 1, "Información de cuentas")
                        Return "Ok."
                    Else
                        MyMessage("No se puede mostrar la información en este momento, inténtelo nuevamente más tarde", 4, "Información de cuentas")
                        Return "Ok."
                    End If
                Case "CONSULTAPAGOS"
                    Dim fConsulta As New frmConsultaDepositos(Me, sArchivoDLL)
                    fConsulta.StartPosition = FormStartPosition.CenterScreen : fConsulta.ShowDialog()
                    Return Respuesta

                Case "CONSULTASALDO"
                    ' Both balance cases store their result in Respuesta as well as returning it,
                    ' so a later form-based call on this instance starts with that value.
                    Respuesta = ConsultaSaldo()
                    Return Respuesta

                Case "CONSULTARECARGAS"
                    Dim fConsultaMovimientos As New frmConsultaMovimientos(Me, sArchivoDLL)
                    fConsultaMovimientos.StartPosition = FormStartPosition.CenterScreen : fConsultaMovimientos.ShowDialog()
                    Return Respuesta
                Case "PAGOSERVICIOS"
                    Dim fPagoSrv As New frmPagodeServicios(Me, sArchivoDLL, Venta, Usuario)
                    fPagoSrv.StartPosition = FormStartPosition.CenterScreen : fPagoSrv.ShowDialog()
                    Return Respuesta
                Case "CONSULTASALDOSRV"
                    Respuesta = ConsultaSaldoSRV()
                    Return Respuesta
                Case "CONSULTAMOVSSRV"
                    Dim fConsultaMovimientos As New frmConsultaMovimientosServicios(Me, sArchivoDLL)
                    fConsultaMovimientos.StartPosition = FormStartPosition.CenterScreen : fConsultaMovimientos.ShowDialog()
                    Return Respuesta
                Case "CONSULTAPAGOSSRV"
                    Dim fConsultaDep As New frmConsultaDepositosServicios(Me, sArchivoDLL)
                    fConsultaDep.StartPosition = FormStartPosition.CenterScreen : fConsultaDep.ShowDialog()
                    Return Respuesta
                Case "REPORTAPAGOSRV"
                    Dim fDep As New frmDepositosServicios(Me, sArchivoDLL)
                    fDep.StartPosition = FormStartPosition.CenterScreen : fDep.ShowDialog()
                    Return Respuesta
                Case Else : Return "Operación inválida"
            End Select
        Catch ex As Exception
            ' Exceptions are turned into their message text instead of being raised, so callers
            ' have to inspect the returned string to tell failure from success.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Loads the credentials from sArchivoDLL and asks TAE for the balance. The service's "not
    ''' possible" text is passed through unchanged, and any other reply is formatted as currency. A
    ''' missing file returns the retry message before anything is read.
    ''' </summary>
    Private Function ConsultaSaldo() As String
        Dim sRespuesta = ""
        If Not ExisteArchivo(sArchivoDLL) Then
            Return "La operación no pudo ser procesada correctamente, inteéntelo más tarde"
        End If
        Try
            Dim file As New StreamReader(sArchivoDLL)
            Dim readLine As String = ""
            Dim ix As Integer = 0
            Do
                ix += 1
                readLine = file.ReadLine()
                Select Case ix
                    Case 1 : IDPOS = Desencripta(readLine, 777)
                    Case 2 : PIN = Desencripta(readLine, 777) : readLine = Nothing
                End Select
            Loop While readLine IsNot Nothing
            file.Close()
            sRespuesta = TAE.ConsultaSaldo(IDPOS, PIN)
            ' FormatCurrency uses the current culture, so "1234.5" becomes something like
            ' "$1,234.50". A non-numeric reply makes it throw, and the catch below returns that
            ' reason.
            If sRespuesta.IndexOf("No es posible consultar su saldo en este momento.") >= 0 Then
                Return sRespuesta
            Else
                Return FormatCurrency(sRespuesta)
            End If
        Catch ex As Exception
            Return "La operación no pudo ser procesada correctamente" & vbCrLf & vbCrLf & "Motivo:" & vbCrLf & ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Same file reading and reply handling as ConsultaSaldo, but the balance comes from
    ''' SRV.SaldosServicios.
    ''' </summary>
    Private Function ConsultaSaldoSRV() As String
        Dim sRespuesta = ""
        If Not ExisteArchivo(sArchivoDLL) Then
            Return "La operación no pudo ser procesada correctamente, inteéntelo más tarde"
        End If
        Try
            Dim file As New StreamReader(sArchivoDLL)
            Dim readLine As String = ""
            Dim ix As Integer = 0
            Do
                ix += 1
                readLine = file.ReadLine()
                Select Case ix
                    Case 1 : IDPOS = Desencripta(readLine, 777)
                    Case 2 : PIN = Desencripta(readLine, 777) : readLine = Nothing
                End Select
            Loop While readLine IsNot Nothing
            file.Close()
            sRespuesta = SRV.SaldosServicios(IDPOS, PIN)
            If sRespuesta.IndexOf("No es posible consultar su saldo en este momento.") >= 0 Then
                Return sRespuesta
            Else
                Return FormatCurrency(sRespuesta)
            End If
        Catch ex As Exception
            Return "La operación no pudo ser procesada correctamente" & vbCrLf & vbCrLf & "Motivo:" & vbCrLf & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Makes sure the abonostae table exists and returns True when it already exists or was just
    ''' created. Any exception returns False, which makes LlamaAlServicio refuse the call.
    ''' </summary>
    Private Function ActualizaBDMyBusinessPOS(ByVal sCadenaDeConexion As String) As Boolean
        Try
            ' When "MYSQL" appears past the first character of the uppercased connection string,
            ' MySQL syntax is used. Every other string is treated as SQL Server and checked
            ' through Information_Schema.
            If UCase(sCadenaDeConexion).IndexOf("MYSQL") > 0 Then
                Dim dt As DataTable = CreaDataTable("SHOW TABLES LIKE 'abonostae'", sCadenaDeConexion)
                If dt.Rows.Count > 0 Then
                    Return True
                End If
                ' The MySQL table has no auto-increment on id and no default for usufecha, unlike
                ' the SQL Server version below, which uses IDENTITY(1,1) and getdate().
                Dim sSql = "CREATE TABLE abonostae (id INT NOT NULL, IDPOS VARCHAR (15), nombre VARCHAR (200), correo VARCHAR (200), fechaDeOperacion DATE, banco VARCHAR (50), cuenta VARCHAR (25), tipoDePago VARCHAR (25), folioDelPago VARCHAR (50), importe FLOAT DEFAULT '0', comentario VARCHAR (200), usufecha DATE, confirmado TINYINT (1) DEFAULT '0', PRIMARY KEY(id))  ENGINE = MyISAM"
                Return execSQL(sSql, sCadenaDeConexion)
            Else
                Dim dt As DataTable = CreaDataTable("SELECT TABLE_NAME from Information_Schema.Tables WHERE TABLE_NAME = 'abonostae'", sCadenaDeConexion)
                If dt.Rows.Count > 0 Then
                    Return True
                End If
                ' Same columns as the MySQL table, but ID is generated by IDENTITY and usufecha
                ' defaults to getdate(). Every column except comentario is NOT NULL.
                Dim sSql = "CREATE TABLE [dbo].[abonostae]([ID] [int] IDENTITY(1,1) NOT NULL,[IDPOS] [nvarchar](15) NOT NULL,[nombre] [nvarchar](200) NOT NULL,[correo] [nvarchar](200) NOT NULL,[fechaDeOperacion] [smalldatetime] NOT NULL,[banco] [nvarchar](50) NOT NULL,[cuenta] [nvarchar](25) NOT NULL,[tipoDePago] [nvarchar](25) NOT NULL,[folioDelPago] [nvarchar](50) NOT NULL,[importe] [float] NOT NULL DEFAULT ((0)),[comentario] [nvarchar](200) NULL,[usufecha] [smalldatetime] NOT NULL DEFAULT (getdate()),[confirmado] [smallint] NOT NULL DEFAULT ((0)),CONSTRAINT [PK_abonos] PRIMARY KEY CLUSTERED ([ID] ASC)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY]"
                Return execSQL(sSql, sCadenaDeConexion)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
