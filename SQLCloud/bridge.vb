Namespace SQLCloud

    ''' <summary>
    ''' Requests to the devices of a cloud account and their answers, kept in the account's table
    ''' bridge under a key ("device-guid"), through the login that StartSQLCloud made for that account
    ''' in this process. The device writes its answer into the row's responce.
    ''' </summary>
    Public Class bridge
        Public Responce As String = ""

        Public Sub New()
        End Sub

        ''' <summary>The account and the key travel with each call.</summary>
        Public Sub New(account As String, guid As String)
        End Sub

        ''' <summary>Leaves a request for a device: "Ok." or the error.</summary>
        Public Function insertBridge(account As String, key As String, payload As String) As String
            Return SQLCloud.Sesion(account).SQLExec("INSERT OR REPLACE INTO bridge (clave, mensaje, fecha) VALUES (" & SQLCloud.Literal(key) & ", " & SQLCloud.Literal(payload) & ", " & SQLCloud.Literal(Now) & ")")
        End Function

        ''' <summary>"Ok." once the device has answered (the answer in Responce), otherwise why not.</summary>
        Public Function downloadBridgeResponce(account As String, key As String) As String
            Dim nube = SQLCloud.Sesion(account)
            Dim t = nube.SQLSelectAsDataTable("SELECT responce FROM bridge WHERE clave = " & SQLCloud.Literal(key))
            If t Is Nothing Then Return nube.errorMensaje
            If t.Rows.Count = 0 Then Return "No existe la solicitud " & key
            Responce = "" & t.Rows(0)("responce")
            Return If(Responce = "", "Sin respuesta", "Ok.")
        End Function
    End Class

End Namespace
