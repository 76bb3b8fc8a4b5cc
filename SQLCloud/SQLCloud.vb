Imports System.Globalization

Namespace SQLCloud

    ''' <summary>
    ''' The cloud's SQLite database of one account, through the SQLiteWeb service
    ''' (net.solberix.oficina.SQLiteWeb). StartSQLCloud logs in with the account's user; every call
    ''' then leaves its outcome in errorMensaje ("" when it went well, the reason otherwise). The
    ''' service takes SQL text only, so the builder (Reset, CreateInsert/CreateUpdate, AddField,
    ''' CreateQuery, Exec) writes the values into it as SQLite literals.
    ''' </summary>
    Public Class SQLCloud
        Private servicio As New net.solberix.oficina.SQLiteWeb
        Private usuario As String = ""
        Private password As String = ""
        Private cuenta As String = ""
        Private mensaje As String = ""
        Private ReadOnly builder As New SQLServerTools
        Private consulta As String = ""
        ''' <summary>The logins of this process by account, for dispositivo and bridge.</summary>
        Private Shared sesiones As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Logs in; the service finds the user's account, whose RFC getAccount answers.</summary>
        Public Sub StartSQLCloud(user As String, password As String)
            usuario = user
            Me.password = password
            cuenta = ""
            Dim t = SQLSelectAsDataTable("SELECT rfc FROM cuenta")
            If t Is Nothing Then Exit Sub
            cuenta = t.Rows(0)("rfc")
            SyncLock sesiones
                sesiones(cuenta) = {usuario, password}
            End SyncLock
        End Sub

        ''' <summary>A client of the account logged in by this process (not logged in when none was).</summary>
        Friend Shared Function Sesion(account As String) As SQLCloud
            Dim s As New SQLCloud
            SyncLock sesiones
                If sesiones.ContainsKey("" & account) Then
                    s.usuario = sesiones(account)(0)
                    s.password = sesiones(account)(1)
                    s.cuenta = account
                End If
            End SyncLock
            Return s
        End Function

        Public Function errorMensaje() As String
            Return mensaje
        End Function

        Public Function MensajeError() As String
            Return mensaje
        End Function

        Public Function getAccount() As String
            Return cuenta
        End Function

        ''' <summary>The rows of a query, Nothing on error.</summary>
        Public Function SQLSelectAsDataTable(sql As String) As DataTable
            Dim r = Llama(Function() servicio.SelectSQL(cuenta, usuario, password, sql))
            Return If(r Is Nothing, Nothing, r.Table)
        End Function

        Public Function SQLExec(sql As String) As String
            Return If(Llama(Function() servicio.ExecSQL(cuenta, usuario, password, sql)) Is Nothing, mensaje, "Ok.")
        End Function

        ''' <summary>The service's answer when it went well; else Nothing, with the reason in mensaje.</summary>
        Private Function Llama(operacion As Func(Of net.solberix.oficina.SQLiteResult)) As net.solberix.oficina.SQLiteResult
            Try
                Dim r = operacion()
                mensaje = If(r.IsOk, "", r.LastError)
                Return If(r.IsOk, r, Nothing)
            Catch ex As Exception
                mensaje = ex.Message
                Return Nothing
            End Try
        End Function

        Public Sub Reset()
            builder.Reset()
            consulta = ""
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
            consulta = builder.Construye(Function(i) Literal(builder.campos(i).Value))
            Return consulta
        End Function

        Public Function SQL() As String
            Return consulta
        End Function

        Public Function Exec() As String
            Return SQLExec(CreateQuery())
        End Function

        ''' <summary>A value as a SQLite literal: text quoted (quotes doubled), numbers invariant, dates yyyy-MM-dd HH:mm:ss.</summary>
        Friend Shared Function Literal(valor As Object) As String
            If valor Is Nothing Then Return "NULL"
            Select Case Type.GetTypeCode(valor.GetType)
                Case TypeCode.DBNull
                    Return "NULL"
                Case TypeCode.Boolean
                    Return If(CBool(valor), "1", "0")
                Case TypeCode.DateTime
                    Return "'" & CDate(valor).ToString("yyyy-MM-dd HH:mm:ss") & "'"
                Case TypeCode.String, TypeCode.Char, TypeCode.Object
                    Return "'" & valor.ToString.Replace("'", "''") & "'"
                Case Else
                    Return Convert.ToString(valor, CultureInfo.InvariantCulture)
            End Select
        End Function

        ''' <summary>The account's upgrades after a watermark, as &lt;upgrades&gt;&lt;upgrades RowKey="…"/&gt;…, or the error.</summary>
        Public Function getUpgrades(since As String) As String
            Dim t = SQLSelectAsDataTable("SELECT rowkey FROM upgrades WHERE rowkey > " & Literal(since) & " ORDER BY rowkey")
            If t Is Nothing Then Return "Error: " & mensaje
            Return (<upgrades><%= From r In t.Rows.Cast(Of DataRow)() Select <upgrades RowKey=<%= r("rowkey") %>/> %></upgrades>).ToString
        End Function

        ''' <summary>Writes the upgrade's package (a SQLite file) into the folder: "Ok." &amp; its file name, or the error.</summary>
        Public Function getUpgrade(rowKey As String, folder As String) As String
            Dim t = SQLSelectAsDataTable("SELECT archivo, paquete FROM upgrades WHERE rowkey = " & Literal(rowKey))
            If t Is Nothing Then Return "Error: " & mensaje
            If t.Rows.Count = 0 Then Return "Error: no existe el upgrade " & rowKey
            Try
                IO.Directory.CreateDirectory(folder)
                IO.File.WriteAllBytes(IO.Path.Combine(folder, t.Rows(0)("archivo")), t.Rows(0)("paquete"))
                Return "Ok." & t.Rows(0)("archivo")
            Catch ex As Exception
                Return "Error: " & ex.Message
            End Try
        End Function
    End Class

End Namespace
