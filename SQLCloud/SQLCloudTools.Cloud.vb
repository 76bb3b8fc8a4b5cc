Namespace SQLCloud

    Partial Public Class SQLCloudTools
        ''' <summary>The permission strings of the users that IsUserValid accepted, by account and user.</summary>
        Private grupos As New Dictionary(Of String, String)

        ''' <summary>True when the cloud (the host of the SQLiteWeb setting) answers.</summary>
        Public Function CheckForInternetConnection() As Boolean
            Try
                Dim peticion = System.Net.WebRequest.Create(My.MySettings.Default.MyCFD_net_solberix_oficina_SQLiteWeb)
                peticion.Timeout = 5000
                peticion.GetResponse().Close()
                Return True
            Catch ex As System.Net.WebException
                Return ex.Response IsNot Nothing
            End Try
        End Function

        ''' <summary>
        ''' Checks a POS user of the account in the cloud (pos service consultaUsuario): "Ok.",
        ''' "No se encontro usuario", or the reason.
        ''' </summary>
        Public Function IsUserValid(account As String, user As String, password As String) As String
            Dim r As String
            Try
                r = CreatePOS().validaUsuario(account, user, password)
            Catch ex As Exception
                Return ex.Message
            End Try
            If Not r.StartsWith("Ok.") Then Return r
            grupos(account & ">>" & user) = r.Substring(3)
            Return "Ok."
        End Function

        ''' <summary>"Ok." and the permission string (a 0/1 character per permission) of a user that IsUserValid accepted.</summary>
        Public Function gruposPosTools(account As String, user As String) As String
            Dim g As String = Nothing
            If grupos.TryGetValue(account & ">>" & user, g) Then Return "Ok." & g
            Return "Error: el usuario " & user & " no se ha validado en la nube"
        End Function
    End Class

End Namespace
