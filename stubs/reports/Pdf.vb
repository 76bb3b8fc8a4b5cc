' Part of the report engine's stand-in: writes lines of text as a plain PDF (Helvetica 9 pt, Letter
' pages of 60 lines, long lines wrapped at 100 characters).
Imports System.Text

''' <summary>
''' Wraps each line into rows of at most 100 characters (an empty line still takes one row), puts 60
''' rows on a page, and numbers page p's object 4 + 2p and its content stream 5 + 2p.
''' </summary>
Friend Class Pdf
    Shared Sub Escribe(archivo As String, lineas As IEnumerable(Of String))
        Dim renglones As New List(Of String)
        For Each l In lineas
            Do
                renglones.Add(l.Substring(0, Math.Min(100, l.Length)))
                l = l.Substring(Math.Min(100, l.Length))
            Loop While l.Length > 0
        Next
        Dim paginas = (renglones.Count + 59) \ 60
        Dim objetos As New List(Of String) From {
            "<< /Type /Catalog /Pages 2 0 R >>",
            "<< /Type /Pages /Count " & paginas & " /Kids [" & String.Join(" ", Enumerable.Range(0, paginas).Select(Function(p) (4 + 2 * p) & " 0 R")) & "] >>",
            "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>"}
        For p = 0 To paginas - 1
            Dim texto As New StringBuilder("BT /F1 9 Tf 12 TL 40 760 Td" & vbLf)
            For Each r In renglones.Skip(60 * p).Take(60)
                texto.Append("(" & r.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") '" & vbLf)
            Next
            texto.Append("ET")
            objetos.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] /Resources << /Font << /F1 3 0 R >> >> /Contents " & (5 + 2 * p) & " 0 R >>")
            objetos.Add("<< /Length " & texto.Length & " >>" & vbLf & "stream" & vbLf & texto.ToString() & vbLf & "endstream")
        Next
        ' One byte a character (Windows-1252, the font's encoding), so lengths and offsets are counts.
        Dim pdf As New StringBuilder("%PDF-1.4" & vbLf)
        Dim posiciones As New List(Of Integer)
        For i = 0 To objetos.Count - 1
            posiciones.Add(pdf.Length)
            pdf.Append((i + 1) & " 0 obj" & vbLf & objetos(i) & vbLf & "endobj" & vbLf)
        Next
        Dim xref = pdf.Length
        pdf.Append("xref" & vbLf & "0 " & (objetos.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
        For Each p In posiciones
            pdf.Append(p.ToString("0000000000") & " 00000 n " & vbLf)
        Next
        pdf.Append("trailer" & vbLf & "<< /Size " & (objetos.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
        IO.File.WriteAllBytes(archivo, Encoding.GetEncoding(1252).GetBytes(pdf.ToString()))
    End Sub
End Class
