Imports System.Xml.Serialization

''' <summary>The program's settings, kept in Param.xml beside it: the invoice folder and template.</summary>
Public Class DatosApp
    Public Property Directorio As String = ""
    Public Property Formato As String = ""

    Public Function restauraClase(archivo As String) As DatosApp
        Using lector As New IO.StreamReader(archivo)
            Return CType(New XmlSerializer(GetType(DatosApp)).Deserialize(lector), DatosApp)
        End Using
    End Function

    Public Sub SalvaClase(archivo As String)
        Using escritor As New IO.StreamWriter(archivo)
            Call New XmlSerializer(GetType(DatosApp)).Serialize(escritor, Me)
        End Using
    End Sub
End Class
