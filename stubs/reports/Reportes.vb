' Stand-in for the report engine behind Reportes.Reportes (001 MyCFD): it holds one report's data
' (an XML file), its template and its variables, shows them in a plain designer window and writes
' them to a plain PDF. Templates are kept as they are, not interpreted: the PDF lists the report's
' name, its variables and every element of the data with its attributes.
Imports System.Windows.Forms
Imports System.Xml

Namespace Reportes
    Public Class Reportes
        Private ReadOnly datos As New XmlDocument()
        Private nombreDatos As String = ""
        Private plantilla As String = ""
        Private ReadOnly variables As New Dictionary(Of String, Object)

        Public Sub LoadDataFromXML(xmlPath As String, dataSetName As String)
            datos.Load(xmlPath)
            nombreDatos = dataSetName
        End Sub

        ''' <summary>Reads the template (a missing file throws, as in the engine).</summary>
        Public Sub LoadReport(mrtPath As String)
            IO.File.ReadAllBytes(mrtPath)
            plantilla = mrtPath
        End Sub

        Public Sub AddVariable(name As String, value As Object)
            variables(name) = value
        End Sub

        ''' <summary>The designer: a window with what the report holds, open until it is closed.</summary>
        Public Sub DesignReport()
            Using ventana As New Form With {.Text = "Diseñador de reportes - " & plantilla, .Width = 800, .Height = 500}
                ventana.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill, .Text = String.Join(vbCrLf, Contenido())})
                ventana.ShowDialog()
            End Using
        End Sub

        Public Sub ExportToPdf(pdfPath As String)
            Pdf.Escribe(pdfPath, Contenido())
        End Sub

        Private Function Contenido() As List(Of String)
            Dim lineas As New List(Of String) From {IO.Path.GetFileNameWithoutExtension(plantilla), ""}
            For Each v In variables
                lineas.Add(v.Key & ": " & Convert.ToString(v.Value))
            Next
            lineas.Add("")
            lineas.Add(nombreDatos)
            For Each elemento As XmlElement In datos.SelectNodes("//*")
                Dim valores As New List(Of String)
                For Each a As XmlAttribute In elemento.Attributes
                    If a.Prefix = "" AndAlso a.Name <> "xmlns" Then valores.Add(a.Name & "=" & a.Value)
                Next
                lineas.Add(elemento.LocalName & ": " & String.Join(", ", valores))
            Next
            Return lineas
        End Function
    End Class
End Namespace
