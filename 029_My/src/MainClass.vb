Imports SQLCloud
Imports System.IO
Imports System.Xml

''' <summary>
''' Callers must set AppPath, ConnectionString and Uid before calling Main, because every method
''' reads them from these shared fields.
''' </summary>
Public Class MainClass

    Public sql As New SQLServerTools
    Public sq As New SQLCloud.SQLCloud
    ''' <summary>
    ''' Root folder for the downloaded packages (the SourceScript subfolder), for file targets
    ''' written through the {app} placeholder, and for the daily log files.
    ''' </summary>
    Public AppPath As String = ""
    Public sqlite As New SQLiteTools
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Written as the usuario column on every row that procesaForma and procesaProceso insert or
    ''' update.
    ''' </summary>
    Public Uid As String = ""

    ''' <summary>
    ''' Reads the cloud credentials from the first cfd_datos row, starts the cloud client, makes
    ''' sure azuretables has an upgrades column, then downloads and applies pending upgrades.
    ''' </summary>
    Public Sub Main()
        sql.SetConnection(ConnectionString)
        Dim dt As DataTable = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)

        ' With no configuration row nothing is logged; the method just returns.
        If dt.Rows.Count = 0 Then Return

        sq.StartSQLCloud(dt.Rows(0)("usuarioazure"), dt.Rows(0)("passwordazure"))

        ' The client reports a failed start through a non-empty MensajeError rather than by
        ' throwing.
        If sq.MensajeError <> "" Then
            logErrorFile("Error al iniciar SQLCloud: " + sq.MensajeError)
            Return
        End If

        ' Any exception from the ALTER is ignored, so runs where the column already exists carry
        ' on to the download.
        Try
            sql.SQLExec("ALTER TABLE dbo.azuretables ADD upgrades nvarchar(MAX) NULL")
        Catch ex As Exception

        End Try

        descargaUpgrades()
    End Sub

    ''' <summary>
    ''' The first azuretables row holds the RowKey of the last applied upgrade. That key is sent to
    ''' the cloud, and each returned upgrade is applied in document order. The stored key moves
    ''' forward after each success.
    ''' </summary>
    Public Sub descargaUpgrades()
        Dim xmlDoc As New XmlDocument
        Dim dt, sResp As Object
        Dim xmlList As XmlNodeList
        Dim xmlNode As XmlNode
        Dim sValor As String
        Dim sUpgrade, sRowKey, sAplicado As String

        dt = sql.SQLTable("SELECT * FROM azuretables", ConnectionString)
        sValor = ""

        ' A missing row or an empty value falls back to the fixed starting marker.
        If dt.Rows.Count = 0 Then
            sValor = "2016-01-01"
        Else
            ' Concatenating with "" turns a DBNull cell into an empty string, so the emptiness
            ' check does not throw.
            If String.IsNullOrEmpty("" & dt.Rows(0)("upgrades")) Then
                sValor = "2016-01-01"
            Else
                sValor = dt.Rows(0)("upgrades")
            End If
        End If

        Console.WriteLine(sValor)
        sResp = sq.getUpgrades(sValor)
        ' Any occurrence of "Error" anywhere in the response is treated as a failure, and nothing
        ' is applied.
        If sResp.IndexOf("Error") >= 0 Then
            Console.WriteLine(sResp)
        Else
            Console.WriteLine(sResp)
            ' With no resolver, loading the XML never fetches external DTDs or entities.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(sResp)
            xmlList = xmlDoc.DocumentElement.ChildNodes
            For Each xmlNode In xmlList
                ' Only direct children of the root element named upgrades count; each one carries
                ' its key in the RowKey attribute.
                If xmlNode.Name.Trim = "upgrades" Then
                    sRowKey = xmlNode.Attributes("RowKey").InnerText

                    sUpgrade = ""
                    Try
                        sUpgrade = sq.getUpgrade(sRowKey, AppPath + "\SourceScript")
                        If sUpgrade.StartsWith("Ok.") Then
                            ' The text after the three-character "Ok." prefix names the package
                            ' file inside SourceScript; for example "Ok.pkg.db" passes "pkg.db".
                            sAplicado = startUpgrade(sUpgrade.Substring(3))
                            ' startUpgrade returns "" when no checked step ran, so that case keeps
                            ' the original "Ok." reply; any other non-Ok result replaces sUpgrade
                            ' and stops the loop below.
                            If sAplicado <> "" And sAplicado <> "Ok." Then sUpgrade = sAplicado
                        End If
                    Catch ex As Exception
                        sUpgrade = "Error al hacer upgrade: " + ex.ToString
                        logErrorFile(sUpgrade)
                    End Try

                    ' A failed upgrade keeps the marker before it, so the next run tries it again.
                    If Not sUpgrade.StartsWith("Ok.") Then
                        Console.WriteLine(sUpgrade)
                        Exit For
                    End If

                    ' The UPDATE has no WHERE clause and sets every row. When the table was empty,
                    ' one row is inserted and dt is reloaded, so later upgrades take the UPDATE
                    ' branch.
                    If dt.Rows.Count > 0 Then
                        Console.WriteLine(sql.SQLExec("UPDATE azuretables SET upgrades = '" + sRowKey.Replace("'", "''") + "'"))
                    Else
                        Console.WriteLine(sql.SQLExec("INSERT azuretables (upgrades) VALUES ('" + sRowKey.Replace("'", "''") + "')"))
                        dt = sql.SQLTable("SELECT * FROM azuretables", ConnectionString)
                    End If

                    Console.WriteLine(sUpgrade)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Opens the package as an SQLite database and runs its act rows in id order, dispatching on
    ''' type. Returns the last checked step's result, or "" if there was none.
    ''' </summary>
    Public Function startUpgrade(sFile As String) As String
        Dim dt As Object
        Dim sResp As String
        Dim sConn As String
        Dim r As DataRow

        sResp = ""

        sConn = AppPath + "\SourceScript\" + sFile

        sConn = "Data Source=" + sConn + ";Version=3;BinaryGUID=False;"
        sqlite.SetConnection(sConn)

        dt = sqlite.SQLTable("SELECT * FROM act ORDER BY id", sConn)

        For Each r In dt.Rows
            ' SQLServer rows run directly; their result is not checked and does not change sResp.
            ' Rows of unlisted types are skipped.
            Select Case r("type")
                Case "SQLServer"
                    sql.SQLExec(r("code"))

                Case "forma"
                    sResp = procesaForma(r)
                    Console.WriteLine(sResp)
                    If sResp <> "Ok." Then
                        logErrorFile(sResp)
                        Exit For
                    End If

                Case "Programa", "Reporte MRT", "Graficos", "Programa .NET", "Reporte", "Formato"
                    sResp = procesaProceso(r)
                    Console.WriteLine(sResp)
                    If sResp <> "Ok." Then
                        logErrorFile(sResp)
                        Exit For
                    End If

                Case "file"
                    sResp = procesaArchivo(r)
                    Console.WriteLine(sResp)
                    If sResp <> "Ok." Then
                        logErrorFile(sResp)
                        Exit For
                    End If

            End Select
        Next

        ' Logged on success as well as on failure.
        logErrorFile("Upgrade procesado: " + sFile + " " + sResp)

        Return sResp
    End Function

    ''' <summary>
    ''' Inserts or updates the formasdelta row keyed by the package row's name. Returns whatever
    ''' Exec reports; the caller counts only exactly "Ok." as success.
    ''' </summary>
    Public Function procesaForma(r As DataRow) As String
        Dim dt, sResp As Object
        Try

            dt = sql.SQLTable("SELECT * FROM formasdelta WHERE forma = '" & r("name").ToString().Replace("'", "''") & "'", ConnectionString)
            ' Clears the builder's previous statement before a new insert or update is started.
            sql.Reset()
            If dt.Rows.Count = 0 Then
                sql.CreateInsert("formasdelta")
            Else
                sql.CreateUpdate("formasdelta", "forma = '" & r("name").ToString().Replace("'", "''") & "'")
            End If

            sql.AddField("codigo", r("code"))
            sql.AddField("descrip", r("description"))
            sql.AddField("forma", r("name"))
            sql.AddField("frm", r("frm"))
            sql.AddField("usuario", Uid)
            sql.AddField("usufecha", Now)
            sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
            sResp = sql.Exec()

            Return sResp

        Catch ex As Exception
            Return "Error:" + ex.ToString
        End Try

    End Function

    ''' <summary>
    ''' Does the same insert-or-update against formatosdelta keyed by formato, storing the package
    ''' row's type as tipo.
    ''' </summary>
    Public Function procesaProceso(r As DataRow) As String
        Dim dt As Object
        Dim sResp As String
        Try

            dt = sql.SQLTable("SELECT * FROM formatosdelta WHERE formato = '" & r("name").ToString().Replace("'", "''") & "'", ConnectionString)
            sql.Reset()

            If dt.Rows.Count = 0 Then
                sql.CreateInsert("formatosdelta")
            Else
                sql.CreateUpdate("formatosdelta", "formato = '" & r("name").ToString().Replace("'", "''") & "'")
            End If

            sql.AddField("codigo", r("code"))
            sql.AddField("descrip", r("description"))
            sql.AddField("formato", r("name"))
            sql.AddField("grupo", "")
            sql.AddField("catalogo", r("catalogo"))
            sql.AddField("referencias", r("referen"))
            sql.AddField("tipo", r("type"))

            sql.AddField("usuario", Uid)
            sql.AddField("usufecha", Now)
            sql.AddField("usuhora", Now.ToString("HH:mm:ss"))

            sql.CreateQuery()

            sResp = sql.Exec()

            Return sResp

        Catch ex As Exception
            Return "Error:" + ex.ToString
        End Try

    End Function

    Public Function procesaArchivo(r As DataRow) As String
        Dim sFileName As Object
        Try
            ' description holds the target path and code holds the Base64 file content. With
            ' AppPath "C:\P", "{app}\x.dll" becomes "C:\P\x.dll"; an existing file is overwritten.
            sFileName = r("description").ToString().Replace("{app}", AppPath)
            File.WriteAllBytes(sFileName, System.Convert.FromBase64String(r("code")))
            Return "Ok."
        Catch ex As Exception
            Return "Error:" + ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Appends a timestamped line to AppPath\LogyyyyMMdd.txt, one file per day. Any write failure
    ''' is ignored, and the text is still echoed to the console.
    ''' </summary>
    Public Sub logErrorFile(sData As String)
        Dim sFileName As String

        sData = sData + vbCrLf

        sFileName = String.Format("{0}\Log{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            File.AppendAllText(sFileName, Now.ToString() & " --- " & sData)
        Catch
        End Try

        Console.Write(sData)
    End Sub
End Class
