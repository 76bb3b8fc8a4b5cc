Namespace SQLCloud

    ''' <summary>A local SQLite file (Data Source=…;Version=3;…), through Mono.Data.Sqlite.</summary>
    Public Class SQLiteTools
        Private cadena As String = ""

        Public Sub SetConnection(connectionString As String)
            cadena = connectionString
        End Sub

        ''' <summary>The rows of a query on the given connection (the one set when it is empty).</summary>
        Public Function SQLTable(sql As String, connectionString As String) As DataTable
            Dim tabla As New DataTable("Tabla")
            Using cn As New Mono.Data.Sqlite.SqliteConnection(If(String.IsNullOrEmpty(connectionString), cadena, connectionString)),
                  da As New Mono.Data.Sqlite.SqliteDataAdapter(sql, cn)
                da.Fill(tabla)
            End Using
            Return tabla
        End Function
    End Class

End Namespace
