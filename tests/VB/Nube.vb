Imports Mono.Data.Sqlite

''' <summary>Test data on the cloud stand-in: a new account with one user, written into its own database.</summary>
Module Nube
    ''' <summary>Answers {rfc, usuario, password} of a new account; a user of that name moves to it.</summary>
    Function NuevaCuenta(Optional usuario As String = Nothing, Optional password As String = "clave", Optional grupos As String = "") As String()
        Dim rfc = "PRU" & Guid.NewGuid().ToString("N").Substring(0, 10).ToUpper()
        usuario = If(usuario, rfc.ToLower() & "@prueba.example")
        Dim datos = If(Environment.GetEnvironmentVariable("STUBS_DATA"), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", ".data"))
        Using cn As New SqliteConnection("Data Source=" & IO.Path.Combine(datos, "cloud", "cloud.db") & ";Version=3;"),
              cmd As New SqliteCommand("DELETE FROM usuarios WHERE usuario = @u; INSERT INTO usuarios (rfc, usuario, password, nombre, grupos) VALUES (@r, @u, @p, @u, @g)", cn)
            cmd.Parameters.AddWithValue("@r", rfc)
            cmd.Parameters.AddWithValue("@u", usuario)
            cmd.Parameters.AddWithValue("@p", password)
            cmd.Parameters.AddWithValue("@g", grupos)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
        Return {rfc, usuario, password}
    End Function

    ''' <summary>A client of the account, logged in.</summary>
    Function Sesion(cuenta As String()) As SQLCloud.SQLCloud
        Dim s As New SQLCloud.SQLCloud
        s.StartSQLCloud(cuenta(1), cuenta(2))
        Assert.Equal("", s.errorMensaje())
        Return s
    End Function
End Module
