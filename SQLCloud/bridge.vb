Namespace SQLCloud

    ''' <summary>
    ''' Requests to the devices of a cloud account and their answers, through the login that
    ''' StartSQLCloud made for that account in this process. A request under the key "device-guid"
    ''' is queued in the account's table sqlresult for that device, where the device's ENVIAQUERYS
    ''' (008) runs it and writes the result with contestado = 1.
    ''' </summary>
    Public Class bridge
        Public Responce As String = ""

        Public Sub New()
        End Sub

        ''' <summary>The account and the key travel with each call.</summary>
        Public Sub New(account As String, guid As String)
        End Sub

        ''' <summary>Leaves a request ("SQL:" and the query) for the device of the key: "Ok." or the error.</summary>
        Public Function insertBridge(account As String, key As String, payload As String) As String
            Dim dispositivo = Text.RegularExpressions.Regex.Replace(key, "-[0-9a-fA-F]{8}(-[0-9a-fA-F]{4}){3}-[0-9a-fA-F]{12}$", "")
            Dim query = If(payload.StartsWith("SQL:"), payload.Substring(4), payload)
            Return SQLCloud.Sesion(account).SQLExec("INSERT INTO sqlresult (clave, receptor, sqlquery, fecha) VALUES (" & SQLCloud.Literal(key) & ", " & SQLCloud.Literal(dispositivo) & ", " & SQLCloud.Literal(query) & ", " & SQLCloud.Literal(Now) & ")")
        End Function

        ''' <summary>"Ok." once the device has answered (the result in Responce), otherwise why not.</summary>
        Public Function downloadBridgeResponce(account As String, key As String) As String
            Dim nube = SQLCloud.Sesion(account)
            Dim t = nube.SQLSelectAsDataTable("SELECT sqlresult, contestado FROM sqlresult WHERE clave = " & SQLCloud.Literal(key))
            If t Is Nothing Then Return nube.errorMensaje
            If t.Rows.Count = 0 Then Return "No existe la solicitud " & key
            If Val("" & t.Rows(0)("contestado")) = 0 Then Return "Sin respuesta"
            Responce = "" & t.Rows(0)("sqlresult")
            Return "Ok."
        End Function
    End Class

End Namespace
