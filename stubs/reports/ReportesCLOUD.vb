' Stand-in for the report engine's cloud report (ReportesCLOUD: the reports of 018 and 036), a
' commercial report designer and renderer that can't be had here. It keeps the report's layout as
' text and the data tables it is given, shows them in a plain window (ShowReport views them,
' DesignReport also lets the layout text be edited) and gives the layout back as a text that
' LoadReportByString takes again. The layout is not interpreted: SincronizaDatos writes into it one
' line per data source with its columns, as the designer's dictionary lists them.
Imports System.Windows.Forms

Public Class ReportesCLOUD
    Private diseno As String = ""
    Private ReadOnly datos As New Dictionary(Of String, DataTable)

    Public Sub LoadReportByString(codigo As Object)
        diseno = "" & codigo
    End Sub

    Public Sub LoadData(tabla As DataTable, nombre As String)
        datos(nombre) = tabla
    End Sub

    ''' <summary>Each data source's line ("Datos: columna, ...") in the layout, replacing the old one.</summary>
    Public Sub SincronizaDatos()
        Dim lineas = diseno.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList()
        For Each d In datos
            lineas.RemoveAll(Function(l) l.StartsWith(d.Key & ":"))
            lineas.Add(d.Key & ": " & String.Join(", ", d.Value.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
        Next
        diseno = String.Join(vbCrLf, lineas)
    End Sub

    Public Sub ShowReport()
        Muestra("Reporte", False)
    End Sub

    ''' <summary>The designer: the layout can be edited until the window is closed.</summary>
    Public Sub DesignReport()
        Muestra("Diseñador de reportes", True)
    End Sub

    Public Function saveReportAsString() As String
        Return diseno
    End Function

    ''' <summary>A window with the layout above and the data's rows below, open until it is closed.</summary>
    Private Sub Muestra(titulo As String, editable As Boolean)
        Dim filas As New List(Of String)
        For Each d In datos
            filas.Add(d.Key)
            filas.Add(String.Join(" | ", d.Value.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
            filas.AddRange(d.Value.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" | ", r.ItemArray)))
        Next
        Using ventana As New Form With {.Text = titulo, .Width = 800, .Height = 500},
              layout As New TextBox With {.Name = "diseno", .Multiline = True, .ReadOnly = Not editable, .Dock = DockStyle.Top, .Height = 150, .Text = diseno},
              datosVista As New TextBox With {.Name = "datos", .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill, .Text = String.Join(vbCrLf, filas)}
            ventana.Controls.Add(datosVista)
            ventana.Controls.Add(layout)
            ventana.ShowDialog()
            diseno = String.Join(vbCrLf, layout.Lines)
        End Using
    End Sub
End Class
