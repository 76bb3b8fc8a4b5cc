Imports System.Collections.Specialized
Imports System.IO
Imports System.Net

Namespace SQLCloud

    ''' <summary>
    ''' SQL Server access through a WebServer's /SQLConnection.asmx (the touch screens run their SQL
    ''' on the server that configtouch names). Every call runs on the connection string given to New:
    ''' it is the one configtouch chose for that server, so the connection string that callers pass
    ''' to SQLTable, their local one, is not used.
    ''' </summary>
    Public Class SQLWebTools
        Private ReadOnly url As String
        Private ReadOnly cadena As String
        Private ReadOnly builder As New SQLServerTools

        Public Sub New(url As String, connectionString As Object)
            Me.url = url
            Me.cadena = "" & connectionString
        End Sub

        Public Function getUrl() As String
            Return url
        End Function

        Public Function SQLTable(sql As String, connectionString As String) As DataTable
            Dim texto = Envia("tabla", sql)
            If Not texto.StartsWith("<") Then Throw New Exception(texto)
            Dim tabla As New DataTable()
            tabla.ReadXml(New StringReader(texto))
            Return tabla
        End Function

        Public Function SQLExec(sql As String) As String
            Return Envia("exec", sql)
        End Function

        Public Function SQLExec_id(sql As String) As String
            Return Envia("exec_id", sql)
        End Function

        Public Sub Reset()
            builder.Reset()
        End Sub

        Public Sub CreateInsert(table As String)
            builder.CreateInsert(table)
        End Sub

        Public Sub CreateUpdate(table As String, where As String)
            builder.CreateUpdate(table, where)
        End Sub

        Public Sub AddField(name As String, value As Object)
            builder.AddField(name, value)
        End Sub

        Public Function CreateQuery() As String
            Return builder.CreateQuery()
        End Function

        Public Function Exec() As String
            Return SQLExec(CreateQuery())
        End Function

        ''' <summary>Posts the SQL (with the builder's fields when it is the built query) and answers the server's text.</summary>
        Private Function Envia(operacion As String, sql As String) As String
            Dim datos As New NameValueCollection From {{"op", operacion}, {"sql", sql}, {"cs", cadena}}
            If sql = builder.SQL() Then datos.Add("campos", WebServer.CamposXml(builder))
            Using cliente As New WebClient()
                Return Text.Encoding.UTF8.GetString(cliente.UploadValues(url, datos))
            End Using
        End Function
    End Class

End Namespace
