Imports System.IO
Imports System.Reflection

Namespace SQLCloud

    Partial Public Class SQLCloudTools

        ''' <summary>
        ''' Runs a process registered in the POS table formatosdelta (formato = name, codigo = the
        ''' file of its assembly beside this library, tipo = 'Programa .NET'): creates its MainClass,
        ''' sets the host's fields that the class has, calls Main and answers its ReturnValue ("" when
        ''' it has none). An unknown name answers a text that starts with "Error".
        ''' </summary>
        Public Function RunFromDatabase(nombre As String, ConnectionString As String, parametros As String, Uid As String, Estacion As String, AppPath As String) As String
            ' Reads the process's assembly file name from the database, loads that assembly beside
            ' this library, and fills MainClass's public instance fields by name before calling
            ' Main. The answer is the ReturnValue field's text or an error text; no exception
            ' leaves this function.
            Dim codigo As Object
            Try
                Using cn As New SqlConnection(ConnectionString), cmd As New SqlCommand("SELECT codigo FROM formatosdelta WHERE formato = @formato AND tipo = @tipo", cn)
                    cmd.Parameters.AddWithValue("@formato", nombre)
                    cmd.Parameters.AddWithValue("@tipo", "Programa .NET")
                    cn.Open()
                    ' ExecuteScalar gives Nothing when no row matches and DBNull when codigo is
                    ' NULL, and both are turned away below.
                    codigo = cmd.ExecuteScalar()
                End Using
            Catch ex As Exception
                Return "Error al leer el proceso " & nombre & ": " & ex.Message
            End Try
            If codigo Is Nothing OrElse IsDBNull(codigo) Then Return "Error: el proceso " & nombre & " no esta registrado"

            Try
                ' The name is trimmed, so trailing padding stored in codigo does not reach the
                ' file path.
                Dim ensamblado = Assembly.LoadFrom(Path.Combine(Path.GetDirectoryName(GetType(SQLCloudTools).Assembly.Location), codigo.ToString.Trim))
                ' The match is on the simple name in any namespace. With no MainClass, First
                ' throws and the general catch reports it.
                Dim tipo = ensamblado.GetTypes().First(Function(t) t.Name = "MainClass")
                Dim proceso = Activator.CreateInstance(tipo)
                ' The case-insensitive comparer lets a field named, for example, connectionString
                ' still receive the value.
                Dim valores As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                    {"ConnectionString", ConnectionString}, {"MyParameters", parametros}, {"Uid", Uid},
                    {"Estacion", Estacion}, {"AppPath", AppPath}}
                For Each campo In tipo.GetFields(BindingFlags.Public Or BindingFlags.Instance)
                    If valores.ContainsKey(campo.Name) Then
                        campo.SetValue(proceso, valores(campo.Name))
                    ElseIf campo.Name.Equals("POS", StringComparison.OrdinalIgnoreCase) Then
                        ' Each run gets a new POS object.
                        campo.SetValue(proceso, CreatePOS())
                    ElseIf campo.Name = "GlobalFunctions" Then
                        ' The match here is case-sensitive, and the field receives a
                        ' SQLServerTools object.
                        campo.SetValue(proceso, New SQLServerTools())
                    End If
                Next
                ' Only a parameterless Main, public or not, is called; without one GetMethod
                ' yields Nothing and the call fails into the general catch.
                tipo.GetMethod("Main", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, Type.EmptyTypes, Nothing).Invoke(proceso, Nothing)
                Dim respuesta = tipo.GetField("ReturnValue")
                ' Concatenating with "" turns a Nothing value into "".
                Return If(respuesta Is Nothing, "", "" & respuesta.GetValue(proceso))
            Catch ex As TargetInvocationException
                ' Exceptions thrown inside Main arrive wrapped, so the inner message is the one
                ' reported.
                Return "Error en el proceso " & nombre & ": " & ex.InnerException.Message
            Catch ex As Exception
                Return "Error al iniciar el proceso " & nombre & ": " & ex.Message
            End Try
        End Function

    End Class

End Namespace
