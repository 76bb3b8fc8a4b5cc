Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports MyCFD
Imports <xmlns:cfdi="http://www.sat.gob.mx/cfd/3">

''' <summary>
''' 001 MyCFD, driven through its form on invoice files in a folder of the test. The program keeps
''' Param.xml (and reads ejemploSATV21.xml) beside the running executable, here the test runner, so
''' only the picker test writes Param.xml there.
''' </summary>
Public Class Part001Tests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own folder of invoices,
    ''' which Dispose deletes.
    ''' </summary>
    Private ReadOnly carpeta As String = Path.Combine(Path.GetTempPath(), "mycfd_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly plantilla As String = Path.Combine(carpeta, "factura.mrt")
    ''' <summary>
    ''' Param.xml lies beside the test runner and is shared by every test. Dispose deletes it after
    ''' each one.
    ''' </summary>
    Private ReadOnly param As String = Path.Combine(Application.StartupPath, "Param.xml")
    Private ReadOnly forma As Form1

    Public Sub New()
        Directory.CreateDirectory(carpeta)
        File.WriteAllText(plantilla, "plantilla")
        Factura("A-10", "A", "10", "1234.50", "CLIENTE UNO", "UUID-A10")
        Factura("B-7", "B", "7", "900.00", "CLIENTE DOS", "UUID-B7")
        ' C-1 is dated a day back, and the filter leaves it out of the list.
        File.SetLastWriteTime(Factura("C-1", "C", "1", "5.00", "AYER", "UUID-C1"), Now.AddDays(-1))
        ' mala.xml is cut short and is not well-formed XML, yet it must not stop the listing.
        File.WriteAllText(Path.Combine(carpeta, "mala.xml"), "<cfdi:Comprobante Version=""3.3""")
        forma = New Form1()
        ' The folder is typed with a trailing backslash, the same form the program saves it in.
        forma.txtDirectorio.Text = carpeta & "\"
        forma.txtFormato.Text = plantilla
        ' The file dialogs start in the test's folder: Mono's hang on Open when they start on their
        ' virtual Desktop folder, where they go when the folder they remember is gone, and cannot paint
        ' a folder of thousands of entries such as the temp folder (the list grows wider than X allows a
        ' back buffer; the paint fails, and Mono, with no user to ask, then closes every form).
        forma.OpenFileDialog1.InitialDirectory = carpeta
        forma.OpenFileDialog2.InitialDirectory = carpeta
        forma.Show()
    End Sub

    ''' <summary>
    ''' File.Delete does nothing for a file that does not exist, so tests that never wrote Param.xml
    ''' or the example file still clean up without error.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        forma.Dispose()
        File.Delete(param)
        File.Delete(Path.Combine(Application.StartupPath, "ejemploSATV21.xml"))
        Directory.Delete(carpeta, True)
    End Sub

    ''' <summary>
    ''' Writes a minimal CFDI 3.3 invoice with a fiscal stamp complement and answers its path. The
    ''' serie, folio, total, receiver and UUID given here come back in the list and in the PDF.
    ''' </summary>
    Private Function Factura(nombre As String, serie As String, folio As String, total As String, cliente As String, uuid As String) As String
        Dim archivo = Path.Combine(carpeta, nombre & ".xml")
        ' Call lets the XML literal's Save stand as a statement.
        Call <cfdi:Comprobante Version="3.3" Serie=<%= serie %> Folio=<%= folio %> Fecha="2024-05-02T09:00:00" Sello="SELLO" Total=<%= total %> TipoDeComprobante="I">
                 <cfdi:Emisor Rfc="AAA010101AAA" Nombre="EMISOR"/>
                 <cfdi:Receptor Rfc="XAXX010101000" Nombre=<%= cliente %>/>
                 <cfdi:Complemento>
                     <tfd:TimbreFiscalDigital xmlns:tfd="http://www.sat.gob.mx/TimbreFiscalDigital" Version="1.1" UUID=<%= uuid %> FechaTimbrado="2024-05-02T09:01:00" RfcProvCertif="AAA010101AAA" SelloCFD="SELLO" NoCertificadoSAT="00001000000000000002"/>
                 </cfdi:Complemento>
             </cfdi:Comprobante>.Save(archivo)
        Return archivo
    End Function

    ''' <summary>
    ''' Clicks a button; each window it opens gets the next answer (the path to type in a file
    ''' dialog, or the button to press; with none left it is closed). Answers what the windows showed.
    ''' </summary>
    Private Function Pulsa(boton As Button, ParamArray respuestas() As String) As List(Of String)
        Dim pendientes As New Queue(Of String)(respuestas)
        Dim vistas As New List(Of String)
        Dim atendidas As New List(Of Form)
        ' A Forms timer ticks on this thread. Its ticks therefore run inside the message loop of
        ' any modal window the click opens, which is how windows get answered while PerformClick
        ' has not yet returned.
        Using reloj As New Timer With {.Interval = 100}
            AddHandler reloj.Tick,
                Sub()
                    ' Only modal, visible windows that were not handled yet are taken. ToList
                    ' copies the list first, because answering a window can close forms and change
                    ' OpenForms.
                    For Each ventana In Application.OpenForms.Cast(Of Form).Where(Function(v) v.Modal AndAlso v.Visible AndAlso Not atendidas.Contains(v)).ToList()
                        atendidas.Add(ventana)
                        ' A message box gives its text. Any other window gives its caption, then
                        ' the text of each of its text boxes, one per line.
                        vistas.Add(If(Dialogo.Aviso(ventana), ventana.Text & vbLf & String.Join(vbLf, ventana.Controls.OfType(Of TextBox).Select(Function(t) t.Text))))
                        ' Answers are used in the order the windows appear. Once none are left,
                        ' the empty answer matches only a button with empty text; otherwise the
                        ' window is closed.
                        Dim respuesta = If(pendientes.Count > 0, pendientes.Dequeue(), "")
                        Dim nombre = ventana.Controls.OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                        ' A window with an editable combo box is taken for a file dialog: the
                        ' answer is typed as the file name, and then Open is pressed.
                        If nombre IsNot Nothing Then nombre.Text = respuesta : respuesta = "Open"
                        Dim pulsado = ventana.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = respuesta)
                        If pulsado Is Nothing Then ventana.Close() Else pulsado.PerformClick()
                    Next
                End Sub
            reloj.Start()
            boton.PerformClick()
        End Using
        ' Every answer must have been used, so a window that never opened fails the test.
        Assert.Empty(pendientes)
        Return vistas
    End Function

    ''' <summary>
    ''' The program acts on the selected row. Both selection and focus are set because the cancel
    ''' test shows that focus alone does nothing.
    ''' </summary>
    Private Function Fila(factura As String) As ListViewItem
        Dim item = forma.lvArchivos.Items.Cast(Of ListViewItem).First(Function(i) i.Text = factura & ".xml")
        item.Selected = True
        item.Focused = True
        Return item
    End Function

    Private Function Columna(indice As Integer) As String()
        ' OnColumnClick is protected, so it is invoked through reflection to sort the list as a
        ' header click would. The column's texts are then read back in the new order.
        GetType(ListView).GetMethod("OnColumnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(forma.lvArchivos, {New ColumnClickEventArgs(indice)})
        Return forma.lvArchivos.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(indice).Text).ToArray()
    End Function

    <Fact>
    Public Sub FiltrarListsTheInvoicesOfTheRangeAndHeadersSortThem()
        forma.Button4.PerformClick()
        Assert.Equal({"A-10.xml", "B-7.xml"}, forma.lvArchivos.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(t) t))
        ' The columns are file, type, serie, folio, date, total with a thousands separator,
        ' receiver and UUID.
        Assert.Equal({"A-10.xml", "CFDI", "A", "10", "2024-05-02T09:00:00", "1,234.50", "CLIENTE UNO", "UUID-A10"}, Fila("A-10").SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))
        ' Two clicks on the totals header give opposite orders.
        Assert.Equal({"900.00", "1,234.50"}, Columna(5))
        Assert.Equal({"1,234.50", "900.00"}, Columna(5))
        Assert.Equal({"A-10.xml", "B-7.xml"}, Columna(0))
    End Sub

    <Fact>
    Public Sub ImprimirWritesThePdfAndCancelarMovesTheFiles()
        forma.Button4.PerformClick()
        Fila("A-10")
        ' Button9 prints the selected invoice to a PDF beside its XML, with no window to answer.
        Pulsa(forma.Button9)
        Dim pdf = File.ReadAllText(Path.Combine(carpeta, "A-10.pdf"), Text.Encoding.GetEncoding(1252))
        Assert.StartsWith("%PDF-1.4", pdf)
        Assert.Contains("Serie=A, Folio=10", pdf)
        Assert.Contains("MIL DOSCIENTOS TREINTA Y CUATRO PESOS 50/100 M.N.", pdf)
        ' The original chain is built from the complement: version 1.1, UUID, stamp date,
        ' RfcProvCertif, SelloCFD and NoCertificadoSAT, joined by bars and framed by double bars.
        Assert.Contains("CadenaOriginal: ||1.1|UUID-A10|2024-05-02T09:01:00|AAA010101AAA|SELLO|00001000000000000002||", pdf)

        ' An empty TXT shows that cancelling moves the PDF and TXT along with the XML.
        File.WriteAllText(Path.Combine(carpeta, "A-10.txt"), "")
        Fila("A-10")
        ' The confirmation is the only window, and "Yes" answers it.
        Assert.Equal({"¿Desea cancelar el documento seleccionado?"}, Pulsa(forma.Button8, "Yes"))
        Assert.Equal({"A-10.pdf", "A-10.txt", "A-10.xml"}, Directory.GetFiles(Path.Combine(carpeta, "Cancelados")).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.Equal({"B-7.xml"}, forma.lvArchivos.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))

        ' An invoice never printed has no PDF or TXT; with the focus on it but nothing selected, nothing happens.
        Fila("B-7").Selected = False
        ' With B-7 focused but not selected, no confirmation appears and nothing moves.
        Assert.Empty(Pulsa(forma.Button8))
        Fila("B-7")
        ' B-7 has no PDF or TXT, yet cancelling it still moves its XML and empties the list.
        Pulsa(forma.Button8, "Yes")
        Assert.True(File.Exists(Path.Combine(carpeta, "Cancelados", "B-7.xml")))
        Assert.Empty(forma.lvArchivos.Items)
    End Sub

    <Fact>
    Public Sub ValidarShowsTheAnswer()
        ' The typed path answers the file dialog, and the last window seen holds the validation
        ' result.
        Dim vistas = Pulsa(forma.Button2, Path.Combine(carpeta, "B-7.xml"))
        Assert.Equal("Ok. UUID UUID-B7", vistas.Last())
        Dim otroSello = Path.Combine(carpeta, "B-7.xml")
        ' Changing only the seal makes it disagree with the stamp's SelloCFD. validaCFDI is called
        ' directly and answers with the mismatch message.
        File.WriteAllText(otroSello, File.ReadAllText(otroSello).Replace("Sello=""SELLO""", "Sello=""OTRO"""))
        Assert.Equal("El timbre no corresponde al sello del comprobante.", forma.cfdi.validaCFDI(otroSello))
    End Sub

    <Fact>
    Public Sub EditarButtonsOpenTheReportDesigner()
        ' The designer buttons read ejemploSATV21.xml beside the runner, and Dispose removes this
        ' copy.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ejemploSATV21.xml"), Path.Combine(Application.StartupPath, "ejemploSATV21.xml"), True)
        ' Single fails unless exactly one window opened. That window is the designer on
        ' txtFormato's template, filled with the example data.
        Dim formato = Pulsa(forma.Button13).Single()
        Assert.StartsWith("Diseñador de reportes - " & plantilla, formato)
        Assert.Contains("DatosFactura", formato)
        Assert.Contains("Nombre=EMPRESA DE EJEMPLO SA DE CV", formato)
        ' Button14 first asks for an invoice through a file dialog, so Last skips the dialog's
        ' entry and takes the designer showing that invoice.
        Dim particular = Pulsa(forma.Button14, Path.Combine(carpeta, "B-7.xml")).Last()
        Assert.StartsWith("Diseñador de reportes", particular)
        Assert.Contains("UUID=UUID-B7", particular)
    End Sub

    <Fact>
    Public Sub PickersSaveParamXml()
        Dim otra = Path.Combine(carpeta, "otra")
        Directory.CreateDirectory(otra)
        ' B-7 alone moves to the subfolder, so the list after the pick must hold only it.
        File.Move(Path.Combine(carpeta, "B-7.xml"), Path.Combine(otra, "B-7.xml"))
        Dim otraPlantilla = Path.Combine(otra, "otra.mrt")
        File.WriteAllText(otraPlantilla, "")
        forma.FolderBrowserDialog1.SelectedPath = otra
        ' The folder browser opens on the preset SelectedPath, and "OK" keeps it.
        Pulsa(forma.Button15, "OK")
        Assert.Equal({"B-7.xml"}, forma.lvArchivos.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        ' The saved folder gains the trailing backslash that the browser's path lacks.
        Assert.Equal(otra & "\", New DatosApp().restauraClase(param).Directorio)
        ' The folder browser gives the folder without a trailing separator: printing and cancelling find the file.
        Fila("B-7")
        Pulsa(forma.Button9)
        Assert.True(File.Exists(Path.Combine(otra, "B-7.pdf")))
        Fila("B-7")
        Pulsa(forma.Button8, "Yes")
        Assert.Equal({"B-7.pdf", "B-7.xml"}, Directory.GetFiles(Path.Combine(otra, "Cancelados")).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        ' Button16 picks a template through a file dialog and saves it as Formato.
        Pulsa(forma.Button16, otraPlantilla)
        Assert.Equal(otraPlantilla, New DatosApp().restauraClase(param).Formato)
    End Sub

    <Fact>
    Public Sub StartsWhenParamXmlHasNoFolder()
        ' A Param.xml from a new DatosApp has no folder. The form must still open, showing only
        ' the separator.
        Call New DatosApp().SalvaClase(param)
        Using otra As New Form1()
            Assert.Equal("\", otra.txtDirectorio.Text)
        End Using
    End Sub
End Class
