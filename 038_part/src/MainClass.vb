' Runs one sync pass: opens a local and a central database connection, then calls the transfer
' routines in a fixed order, logging any exception rather than rethrowing it.
Imports SQLCloud
Partial Public Class MainClass
    Public ConnectionString As String = ""
    Public sql As New SQLCloud.SQLServerTools
    Public sqlRemoto As New SQLCloud.SQLServerTools
    Public gf As New SQLCloud.GlobalFunctions
    Public AppPath As String = ""

    Public Sub Main()
        Try
            ' ConnectionString starts empty, so it must be assigned before Main is called.
            sql.SetConnection(ConnectionString)
            ' The head office's connection string, with its login, is the host's setting ConnectionStringCentral.
            sqlRemoto.SetConnection(ConfigurationManager.AppSettings("ConnectionStringCentral"))
            RecibeVentaDeSucursal()
            EnviaEntradas()
            EnviaSalidas()
            EnviaFlujo()
            EnviaMovsinv()
            EnviaPolizas()
            ' Runs only if every earlier call returned without throwing, since an exception skips
            ' the remaining steps.
            CambiaEstado()
        Catch ex As Exception
            logErrorFile("ENVIAVENTAREMOTA: " & ex.ToString)
        End Try
    End Sub

End Class
