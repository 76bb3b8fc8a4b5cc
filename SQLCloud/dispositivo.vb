Namespace SQLCloud

    ''' <summary>
    ''' A device of a cloud account, read from the account's table dispositivos through the login that
    ''' StartSQLCloud made for that account in this process.
    ''' </summary>
    Public Class dispositivo
        Public mensaje As String = ""
        Public ultimaconexion As String = ""
        Private cuenta As String = ""
        Private iddispositivo As String = ""

        Public Sub New()
        End Sub

        Public Sub New(account As String, iddispositivo As Object)
            cuenta = account
            Me.iddispositivo = "" & iddispositivo
        End Sub

        ''' <summary>Reads the device: mensaje "Ok." and its ultimaconexion, or the error in mensaje.</summary>
        Public Function obtenerdispositivo() As String
            Dim nube = SQLCloud.Sesion(cuenta)
            Dim t = nube.SQLSelectAsDataTable("SELECT ultimaconexion FROM dispositivos WHERE dispositivo = " & SQLCloud.Literal(iddispositivo))
            If t Is Nothing Then
                mensaje = "Error: " & nube.errorMensaje
            ElseIf t.Rows.Count = 0 Then
                mensaje = "Error: no existe el dispositivo " & iddispositivo
            Else
                mensaje = "Ok."
                ultimaconexion = "" & t.Rows(0)("ultimaconexion")
            End If
            Return mensaje
        End Function

        ''' <summary>The account's devices as &lt;dispositivo&gt;&lt;dispositivo guiddispositivo Nombre ultimaconexion/&gt;…, or a text that starts with "Error".</summary>
        Public Function obtenerdispositivos(rfc As String, limite As Integer) As String
            Dim nube = SQLCloud.Sesion(rfc)
            Dim t = nube.SQLSelectAsDataTable("SELECT dispositivo, nombre, ultimaconexion FROM dispositivos ORDER BY nombre LIMIT " & limite)
            If t Is Nothing Then Return "Error: " & nube.errorMensaje
            Return (<dispositivo><%= From r In t.Rows.Cast(Of DataRow)()
                                     Select <dispositivo guiddispositivo=<%= "" & r("dispositivo") %> Nombre=<%= "" & r("nombre") %> ultimaconexion=<%= "" & r("ultimaconexion") %>/> %></dispositivo>).ToString
        End Function
    End Class

End Namespace
