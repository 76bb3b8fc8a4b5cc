Namespace SQLCloud

    ''' <summary>
    ''' Access to a SQL Server database for the parts. SetConnection opens one connection per
    ''' instance that SQLExec, Exec, Execute and Execute_id share, so a BEGIN TRANSACTION sent
    ''' through SQLExec covers the statements that follow. SQLTable reads on the connection string
    ''' it is given. The builder (Reset, CreateInsert/CreateUpdate, AddField, CreateQuery) writes
    ''' parameterised SQL; the parameters go with the text when that text is executed.
    ''' Results: "Ok." (or "Ok." & the new id) on success, the error text otherwise.
    ''' </summary>
    Public Class SQLServerTools
        Private cadena As String = ""
        Private conexion As SqlConnection
        ' The builder's state; SQLWebTools sends it to the WebServer, SQLCloud writes it with literals.
        Friend tabla As String = ""
        Friend condicion As String = Nothing
        Friend campos As New List(Of KeyValuePair(Of String, Object))
        Private consulta As String = ""

        Public Sub SetConnection(connectionString As String)
            If conexion IsNot Nothing Then conexion.Dispose()
            conexion = Nothing
            cadena = Limpia(connectionString)
        End Sub

        Public Function ConnectionString() As String
            Return cadena
        End Function

        ''' <summary>OLE DB strings carry a Provider keyword that SqlClient refuses.</summary>
        Private Shared Function Limpia(connectionString As String) As String
            Dim b As New Common.DbConnectionStringBuilder()
            b.ConnectionString = If(connectionString, "")
            b.Remove("Provider")
            Return b.ConnectionString
        End Function

        Public Function SQLTable(sql As String, connectionString As String) As DataTable
            Dim tabla As New DataTable("Tabla")
            Using cn As New SqlConnection(Limpia(connectionString)), da As New SqlDataAdapter(sql, cn)
                da.Fill(tabla)
            End Using
            Return tabla
        End Function

        Private Function Comando(sql As String) As SqlCommand
            If conexion Is Nothing OrElse conexion.State <> ConnectionState.Open Then
                If conexion IsNot Nothing Then conexion.Dispose()
                conexion = New SqlConnection(cadena)
                conexion.Open()
            End If
            Dim cmd As New SqlCommand(sql, conexion)
            If sql = consulta Then
                For i As Integer = 0 To campos.Count - 1
                    cmd.Parameters.AddWithValue("@p" & i, If(campos(i).Value, DBNull.Value))
                Next
            End If
            Return cmd
        End Function

        Public Function SQLExec(sql As String) As String
            Try
                Comando(sql).ExecuteNonQuery()
                Return "Ok."
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Public Function Execute(sql As String) As String
            Return SQLExec(sql)
        End Function

        Public Function SQLExec_id(sql As String) As String
            Try
                Dim cmd = Comando(sql)
                ' The session's last id: after an UPDATE on this instance's connection it is still the
                ' id of the row its INSERT made (002 saves the same group again).
                cmd.CommandText &= "; SELECT @@IDENTITY"
                Return "Ok." & cmd.ExecuteScalar().ToString()
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Public Function Execute_id(sql As String) As String
            Return SQLExec_id(sql)
        End Function

        Public Sub Reset()
            tabla = ""
            condicion = Nothing
            campos.Clear()
            consulta = ""
        End Sub

        Public Sub CreateInsert(table As String)
            tabla = table
            condicion = Nothing
        End Sub

        Public Sub CreateUpdate(table As String, where As String)
            tabla = table
            condicion = where
        End Sub

        Public Sub AddField(name As String, value As Object)
            campos.Add(New KeyValuePair(Of String, Object)(name, value))
        End Sub

        Public Function CreateQuery() As String
            consulta = Construye(Function(i) "@p" & i)
            Return consulta
        End Function

        ''' <summary>The INSERT or UPDATE of the builder, with valor(i) standing for the i-th field's value.</summary>
        Friend Function Construye(valor As Func(Of Integer, String)) As String
            Dim indices = Enumerable.Range(0, campos.Count)
            If condicion Is Nothing Then
                Return "INSERT INTO " & tabla & " (" & String.Join(", ", campos.Select(Function(c) "[" & c.Key & "]")) & ") VALUES (" &
                    String.Join(", ", indices.Select(valor)) & ")"
            End If
            Return "UPDATE " & tabla & " SET " & String.Join(", ", indices.Select(Function(i) "[" & campos(i).Key & "] = " & valor(i))) & " WHERE " & condicion
        End Function

        Public Function SQL() As String
            Return consulta
        End Function

        Public Function Exec() As String
            Return SQLExec(CreateQuery())
        End Function
    End Class

End Namespace
