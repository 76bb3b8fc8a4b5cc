Imports System.Xml
Imports System.Xml.Serialization

Namespace CFDI33

    ''' <summary>
    ''' The program's CFDI 3.3 library: reads an invoice file into Comprobante, renders it through the
    ''' invoice template of the report engine (data source "DatosFactura", variables totalConLetra and
    ''' CadenaOriginal) and checks its stamp. Results are "Ok." or the reason.
    ''' </summary>
    Public Class CFDI33
        Public Comprobante As Comprobante
        Private archivoXML As String

        ''' <summary>
        ''' The certificate, key, password, folders, digest and PAC account set up the sealing and
        ''' stamping side of the library, which this program does not use.
        ''' </summary>
        Public Sub New(archivoCer As String, archivoKey As String, password As String, dirComprobantes As String, dirApp As String, algoritmo As String, usuarioPAC As String, passwordPAC As String, pruebas As Boolean, pac As Integer)
        End Sub

        Public Function restauraComprobante(archivo As String) As String
            archivoXML = archivo
            Comprobante = Nothing
            Try
                Using lector As New IO.StreamReader(archivo)
                    Comprobante = CType(New XmlSerializer(GetType(Comprobante)).Deserialize(lector), Comprobante)
                End Using
                If Comprobante.Version <> "3.3" Then Return "El comprobante no es CFDI 3.3."
                Return "Ok."
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Renders the comprobante last read by restauraComprobante into archivoPDF, or into the PDF
        ''' beside its XML when archivoPDF is empty; disenar opens the report designer instead.
        ''' </summary>
        Public Function xml2pdf(formato As String, disenar As Boolean, archivoPDF As String) As String
            Return Genera(archivoXML, formato, disenar, If(archivoPDF = "", IO.Path.ChangeExtension(archivoXML, ".pdf"), archivoPDF))
        End Function

        ''' <summary>As xml2pdf for the given file, with its Addenda left out of the report's data.</summary>
        Public Function xml2pdfWithoutAddenda(archivo As String, formato As String, disenar As Boolean) As String
            Dim res = restauraComprobante(archivo)
            If res <> "Ok." Then Return res
            Dim documento As New XmlDocument()
            documento.Load(archivo)
            For Each addenda In documento.GetElementsByTagName("Addenda", Comprobante.NS).Cast(Of XmlNode).ToList()
                addenda.ParentNode.RemoveChild(addenda)
            Next
            Dim sinAddenda = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetFileName(archivo))
            documento.Save(sinAddenda)
            Return Genera(sinAddenda, formato, disenar, IO.Path.ChangeExtension(archivo, ".pdf"))
        End Function

        ''' <summary>"Ok." and the UUID when the file is a CFDI 3.3 stamped for its own seal, else the reason.</summary>
        Public Function validaCFDI(archivo As String) As String
            Dim res = restauraComprobante(archivo)
            If res <> "Ok." Then Return res
            Dim tfd = Timbre()
            If tfd Is Nothing Then Return "El comprobante no está timbrado."
            If tfd.GetAttribute("SelloCFD") <> Comprobante.Sello Then Return "El timbre no corresponde al sello del comprobante."
            Return "Ok. UUID " & tfd.GetAttribute("UUID")
        End Function

        Private Function Genera(xml As String, formato As String, disenar As Boolean, pdf As String) As String
            Try
                Dim reporte As New Reportes.Reportes()
                reporte.LoadDataFromXML(xml, "DatosFactura")
                reporte.LoadReport(formato)
                reporte.AddVariable("totalConLetra", ConLetra(Comprobante.Total))
                Dim tfd = Timbre()
                ' The original string of the SAT stamp (TimbreFiscalDigital 1.1), as printed on invoices.
                reporte.AddVariable("CadenaOriginal", If(tfd Is Nothing, "", "||" & String.Join("|", From a In {"Version", "UUID", "FechaTimbrado", "RfcProvCertif", "Leyenda", "SelloCFD", "NoCertificadoSAT"} Where tfd.HasAttribute(a) Select tfd.GetAttribute(a)) & "||"))
                If disenar Then
                    reporte.DesignReport()
                Else
                    reporte.ExportToPdf(pdf)
                End If
                Return "Ok."
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Private Function Timbre() As XmlElement
            For Each complemento In If(Comprobante.Complemento, {})
                For Each elemento In If(complemento.Any, {})
                    If elemento.LocalName = "TimbreFiscalDigital" Then Return elemento
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>The total in words, as invoices print it: "MIL DOSCIENTOS PESOS 50/100 M.N."</summary>
        Private Shared Function ConLetra(total As Decimal) As String
            Dim pesos = Math.Truncate(total)
            Return If(pesos = 0, "CERO", Letras(pesos)) & " PESOS " & ((total - pesos) * 100).ToString("00") & "/100 M.N."
        End Function

        Private Shared Function Letras(n As Decimal) As String
            Dim unidades = Split("- UN DOS TRES CUATRO CINCO SEIS SIETE OCHO NUEVE DIEZ ONCE DOCE TRECE CATORCE QUINCE DIECISÉIS DIECISIETE DIECIOCHO DIECINUEVE VEINTE VEINTIÚN VEINTIDÓS VEINTITRÉS VEINTICUATRO VEINTICINCO VEINTISÉIS VEINTISIETE VEINTIOCHO VEINTINUEVE")
            Dim decenas = Split("- - - TREINTA CUARENTA CINCUENTA SESENTA SETENTA OCHENTA NOVENTA")
            Dim centenas = Split("- CIENTO DOSCIENTOS TRESCIENTOS CUATROCIENTOS QUINIENTOS SEISCIENTOS SETECIENTOS OCHOCIENTOS NOVECIENTOS")
            If n >= 1000000 Then Return (If(n < 2000000, "UN MILLÓN", Letras(Math.Truncate(n / 1000000)) & " MILLONES") & " " & If(n Mod 1000000 = 0, "", Letras(n Mod 1000000))).Trim()
            If n >= 1000 Then Return (If(n < 2000, "MIL", Letras(Math.Truncate(n / 1000)) & " MIL") & " " & If(n Mod 1000 = 0, "", Letras(n Mod 1000))).Trim()
            If n = 100 Then Return "CIEN"
            If n > 100 Then Return (centenas(n \ 100) & " " & If(n Mod 100 = 0, "", Letras(n Mod 100))).Trim()
            If n < 30 Then Return unidades(n)
            Return decenas(n \ 10) & If(n Mod 10 = 0, "", " Y " & unidades(n Mod 10))
        End Function
    End Class

    ''' <summary>A CFDI 3.3 invoice, with the parts the program reads.</summary>
    <XmlRoot([Namespace]:=Comprobante.NS), XmlType([Namespace]:=Comprobante.NS)>
    Public Class Comprobante
        Public Const NS = "http://www.sat.gob.mx/cfd/3"
        <XmlAttribute> Public Version As String
        <XmlAttribute> Public Serie As String
        <XmlAttribute> Public Folio As String
        <XmlAttribute> Public Fecha As String
        <XmlAttribute> Public Sello As String
        <XmlAttribute> Public Total As Decimal
        <XmlAttribute> Public TipoDeComprobante As c_TipoDeComprobante
        Public Receptor As ComprobanteReceptor
        <XmlElement("Complemento")> Public Complemento As ComprobanteComplemento()
    End Class

    <XmlType([Namespace]:=Comprobante.NS)>
    Public Class ComprobanteReceptor
        <XmlAttribute> Public Nombre As String
    End Class

    <XmlType([Namespace]:=Comprobante.NS)>
    Public Class ComprobanteComplemento
        <XmlAnyElement> Public Any As XmlElement()
    End Class

    ''' <summary>The SAT codes I, E, T, N and P, named as the program reads them ("egreso").</summary>
    Public Enum c_TipoDeComprobante
        <XmlEnum("I")> ingreso
        <XmlEnum("E")> egreso
        <XmlEnum("T")> traslado
        <XmlEnum("N")> nomina
        <XmlEnum("P")> pago
    End Enum
End Namespace
