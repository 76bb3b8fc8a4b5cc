Imports System.Reflection

''' <summary>Test data on the SQL Server stand-in: each test gets a new POS database.</summary>
Module Pos
    Function NuevaBase() As String
        Return "Data Source=127.0.0.1,1433;Initial Catalog=prueba_" & Guid.NewGuid().ToString("N") & ";User ID=sa;Password=pos"
    End Function

    ''' <summary>Inserts one row through the program's own builder and answers "Ok." &amp; its id.</summary>
    Function Inserta(cs As String, tabla As String, ParamArray campos() As Object) As String
        Dim sql As New SQLServerTools
        sql.SetConnection(cs)
        sql.CreateInsert(tabla)
        For i As Integer = 0 To campos.Length - 1 Step 2
            sql.AddField(campos(i), campos(i + 1))
        Next
        Dim res = sql.SQLExec_id(sql.CreateQuery())
        Assert.StartsWith("Ok.", res)
        Return res.Substring(3)
    End Function

    Function Tabla(cs As String, consulta As String) As DataTable
        Return New SQLServerTools().SQLTable(consulta, cs)
    End Function

    Function Ejecuta(proceso As String, cs As String, Optional parametros As String = "", Optional appPath As String = "") As String
        Return New SQLCloudTools().RunFromDatabase(proceso, cs, parametros, "SUP", "ESTACION01", appPath)
    End Function

    Private servidor As WebServer

    ''' <summary>The WebServer the touch screens reach at localhost:54000, started once per run.</summary>
    Function ServidorWeb(Optional raiz As String = "") As String
        If servidor Is Nothing Then
            servidor = New WebServer()
            servidor.startServer(54000, raiz)
        End If
        Return "http://localhost:54000/SQLConnection.asmx"
    End Function

    ''' <summary>What a process prints on the console while it runs.</summary>
    Function Salida(accion As Action) As String
        Dim anterior = Console.Out
        Dim texto As New IO.StringWriter()
        Console.SetOut(texto)
        Try
            accion()
        Finally
            Console.SetOut(anterior)
        End Try
        Return texto.ToString()
    End Function

    ''' <summary>A part's MainClass, for its public calls (every part has its own global MainClass).</summary>
    Function Parte(ensamblado As String) As Type
        Return Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ensamblado & ".dll")).GetTypes().First(Function(t) t.Name = "MainClass")
    End Function
End Module
