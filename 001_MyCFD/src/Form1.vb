' Lists CFDI invoice XML files from a chosen folder and manages them, with the shared CFDI33
' object parsing each file. Only files whose last-write time falls between the two date pickers
' are listed, showing serie, folio, date, total, receiver and any UUID. The folder and
' report-template paths are saved to Param.xml beside the executable; the constructor restores
' them before building the parser and filling the list, and the text-changed handlers save them
' again. Buttons delete the selected XML or move it to a Cancelados subfolder with its PDF/TXT
' companions, regenerate and open its PDF, open the report designer and validate a chosen file.
Imports System.Windows.Forms
Imports System.IO


Public Class Form1
    Public sCon As String
    Public dbFile As String
    ''' <summary>
    ''' Shared parser state: each restauraComprobante call replaces its Comprobante, so any read
    ''' afterwards reflects the last file loaded, both in the list fill and in PDF regeneration.
    ''' </summary>
    Public cfdi As CFDI33.CFDI33
    ''' <summary>
    ''' Replaced in the constructor by the object restauraClase returns when Param.xml exists.
    ''' </summary>
    Public DatosAPP As New DatosApp
    Public AppFile As String

    Private Sub Form1_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Me.dtpFechaInicial.Value = Now.Date
        Me.dtpFechaFinal.Value = Now
    End Sub

    ''' <summary>
    ''' Clear removes both columns and items, so the eight columns are rebuilt on every call. Files
    ''' are listed through the legacy Dir function: the first call with a pattern returns the first
    ''' match and each later argument-less Dir() returns the next one.
    ''' </summary>
    Sub llenaArchivos(ByVal sRuta As String)
        Dim sArchivo As String
        Dim li As ListViewItem
        Dim lTam As Long
        lTam = 0

        Me.lvArchivos.Clear()

        Me.lvArchivos.Columns.Add("Factura")
        Me.lvArchivos.Columns.Add("Tipo")
        Me.lvArchivos.Columns.Add("Serie")
        Me.lvArchivos.Columns.Add("Folio")
        Me.lvArchivos.Columns.Add("Fecha")
        Me.lvArchivos.Columns.Add("Total")
        Me.lvArchivos.Columns.Add("cliente")
        Me.lvArchivos.Columns.Add("timbrado")

        ' Ensures a trailing backslash so folder and file name join into a path; for example
        ' "C:\Facturas" becomes "C:\Facturas\".
        If sRuta.Trim.Substring(sRuta.Length - 1) <> "\" Then
            sRuta = sRuta & "\"
        End If

        sArchivo = Dir(sRuta & "*.xml")

        If sArchivo Is Nothing Then
            Exit Sub
        End If

        If sArchivo.Trim.Length = 0 Then
            Exit Sub
        End If

        Me.lvArchivos.Items.Clear()

        Do While Not sArchivo Is Nothing

            ' Filtering uses the file's last-write time, not the invoice date inside the XML.
            ' Form1_Load sets the range from midnight today to the moment the form loaded.
            Dim dFecha As Date = System.IO.File.GetLastWriteTime(String.Format("{0}{1}", sRuta, sArchivo))

            If dFecha >= Me.dtpFechaInicial.Value And dFecha <= Me.dtpFechaFinal.Value Then

                ' Only files that restauraComprobante reports exactly as "Ok." get a row; any
                ' other result skips the file without a message.
                If Me.cfdi.restauraComprobante(String.Format("{0}{1}", sRuta, sArchivo)) = "Ok." Then

                    li = Me.lvArchivos.Items.Add(sArchivo)
                    li.SubItems.Add("CFDI")
                    li.SubItems.Add(cfdi.Comprobante.Serie)
                    li.SubItems.Add(cfdi.Comprobante.Folio)
                    li.SubItems.Add(cfdi.Comprobante.Fecha)
                    ' The format groups thousands and keeps two decimals, so 1234.5 shows as
                    ' "1,234.50".
                    li.SubItems.Add(cfdi.Comprobante.Total.ToString("##,##0.00"))
                    li.SubItems.Add(String.Format("{0}", cfdi.Comprobante.Receptor.Nombre))
                    Dim sUUID As String = ""

                    ' Egreso vouchers are tinted coral and all others floral white; a complement
                    ' block found below overrides either colour with aqua.
                    If cfdi.Comprobante.TipoDeComprobante.ToString = "egreso" Then
                        li.BackColor = Color.Coral
                    Else
                        li.BackColor = Color.FloralWhite
                    End If

                    If Not cfdi.Comprobante.Complemento Is Nothing Then

                        ' Scans the raw XML elements of each complement for an attribute whose
                        ' lower-cased name is "uuid"; a later match overwrites an earlier one. The
                        ' UUID cell is added once per complement node, and sUUID is not reset
                        ' between nodes.
                        For Each comp As CFDI33.ComprobanteComplemento In cfdi.Comprobante.Complemento
                            For x = 0 To comp.Any.Count - 1
                                Dim elemento As System.Xml.XmlElement = comp.Any(x)
                                For i As Integer = 0 To elemento.Attributes.Count - 1
                                    If elemento.Attributes(i).Name.ToLower = "uuid" Then
                                        sUUID = elemento.Attributes(i).Value
                                    End If

                                Next
                            Next

                            li.SubItems.Add(sUUID)

                            li.BackColor = Color.Aqua

                        Next

                    End If

                End If
            End If

            sArchivo = Dir()


        Loop

        Me.lvArchivos.FullRowSelect = True

        Me.lvArchivos.Columns(0).Width = 200

    End Sub

    ''' <summary>
    ''' Builds paths by plain concatenation, so txtDirectorio must already end in a backslash. The
    ''' PDF and TXT siblings are derived by replacing ".xml" in the file name and are deleted before
    ''' the XML itself; the list is then refilled so the row disappears.
    ''' </summary>
    Private Sub Button7_Click(sender As System.Object, e As System.EventArgs) Handles Button7.Click
        If File.Exists(Me.txtDirectorio.Text & Me.lvArchivos.SelectedItems(0).Text) = True Then
            If MsgBox("¿Desea eliminar el documento seleccionado?", MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then
                File.Delete(Me.txtDirectorio.Text & Me.lvArchivos.SelectedItems(0).Text.Replace(".xml", ".pdf"))
                File.Delete(Me.txtDirectorio.Text & Me.lvArchivos.SelectedItems(0).Text.Replace(".xml", ".txt"))
                File.Delete(Me.txtDirectorio.Text & Me.lvArchivos.SelectedItems(0).Text)
                Me.llenaArchivos(Me.txtDirectorio.Text)
            End If
        End If
    End Sub

    Private Sub Button8_Click(sender As System.Object, e As System.EventArgs) Handles Button8.Click
        If Me.lvArchivos.SelectedItems.Count = 0 Then
            Exit Sub
        End If
        ' The Cancelados subfolder is created on demand before any move.
        If Directory.Exists(Me.txtDirectorio.Text & "\Cancelados") = False Then
            Directory.CreateDirectory(Me.txtDirectorio.Text & "\Cancelados")
        End If
        If File.Exists(Me.txtDirectorio.Text & Me.lvArchivos.SelectedItems(0).Text) = True Then
            If MsgBox("¿Desea cancelar el documento seleccionado?", MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then
                ' The XML is moved first, then the PDF and TXT where they were generated. File.Move
                ' throws when its target exists.
                File.Move(Me.txtDirectorio.Text & Me.lvArchivos.SelectedItems(0).Text, Me.txtDirectorio.Text & "Cancelados\" & Me.lvArchivos.SelectedItems(0).Text)
                If File.Exists(Me.txtDirectorio.Text & Me.lvArchivos.SelectedItems(0).Text.Replace(".xml", ".pdf")) Then File.Move(Me.txtDirectorio.Text & Me.lvArchivos.SelectedItems(0).Text.Replace(".xml", ".pdf"), Me.txtDirectorio.Text & "Cancelados\" & Me.lvArchivos.SelectedItems(0).Text.Replace(".xml", ".pdf"))
                If File.Exists(Me.txtDirectorio.Text & Me.lvArchivos.SelectedItems(0).Text.Replace(".xml", ".txt")) Then File.Move(Me.txtDirectorio.Text & Me.lvArchivos.SelectedItems(0).Text.Replace(".xml", ".txt"), Me.txtDirectorio.Text & "Cancelados\" & Me.lvArchivos.SelectedItems(0).Text.Replace(".xml", ".txt"))
                Me.llenaArchivos(Me.txtDirectorio.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the selected invoice's PDF from its XML with the template in txtFormato and opens
    ''' it in the associated viewer.
    ''' </summary>
    Private Sub Button9_Click(sender As System.Object, e As System.EventArgs) Handles Button9.Click
        Try
            If Me.lvArchivos.FocusedItem Is Nothing Then
                Exit Sub
            End If
            ' Assigning txtDirectorio.Text here raises txtDirectorio_TextChanged, which saves
            ' Param.xml and refills the list before the selection check below.
            If Me.txtDirectorio.Text.Trim.Substring(Me.txtDirectorio.Text.Trim.Length - 1) <> "\" Then
                Me.txtDirectorio.Text = Me.txtDirectorio.Text.Trim & "\"
            End If
            If Me.lvArchivos.SelectedItems.Count = 0 Then
                Exit Sub
            End If
            Dim sRutaXML As String = Me.txtDirectorio.Text & Me.lvArchivos.SelectedItems(0).Text
            Dim sRuta As String
            ' The PDF shares the XML's name with the extension changed; any old copy is deleted
            ' first.
            sRuta = Path.ChangeExtension(sRutaXML, ".pdf")
            If File.Exists(sRuta) = True Then
                File.Delete(sRuta)
            End If
            ' Loads the XML into the shared parser so xml2pdf works on this comprobante; the
            ' returned status is not checked.
            cfdi.restauraComprobante(sRutaXML)
            Dim msg As String = cfdi.xml2pdf(Me.txtFormato.Text, False, "")
            If cfdi.xml2pdf(Me.txtFormato.Text, False, "") = "Ok." Then
                Process.Start(sRuta)
            Else
                MsgBox(msg)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the report designer on the template in txtFormato, fed by the sample ejemploSATV21.xml
    ''' from the startup folder as data source "DatosFactura", with the two variables the template
    ''' refers to registered first.
    ''' </summary>
    Private Sub Button13_Click(sender As System.Object, e As System.EventArgs) Handles Button13.Click
        Dim reporte As New Reportes.Reportes()

        reporte.LoadDataFromXML(Application.StartupPath & "\ejemploSATV21.xml", "DatosFactura")

        reporte.LoadReport(Me.txtFormato.Text)
        reporte.AddVariable("totalConLetra", "totalConLetra")
        reporte.AddVariable("CadenaOriginal", "cadenaOriginal")
        reporte.DesignReport()

    End Sub

    ''' <summary>
    ''' Each click flips the order based on the current Sorting, and assigning ListViewItemSorter
    ''' re-sorts the rows with the chosen column and comparison.
    ''' </summary>
    Private Sub lvArchivos_ColumnClick(sender As System.Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles lvArchivos.ColumnClick
        Dim sorter As New ListViewColumnSort
        If (lvArchivos.Sorting = SortOrder.Ascending) Then
            sorter.Sorting = SortOrder.Descending
        Else
            sorter.Sorting = SortOrder.Ascending
        End If
        lvArchivos.Sorting = sorter.Sorting
        sorter.ColumnIndex = e.Column
        ' Only columns 0, 5 (Total) and 4 (Fecha) set a comparison type; other columns keep the sorter's default.
        Select Case (e.Column)

            Case 0
                sorter.CompararPor = ListViewColumnSort.TipoCompare.Cadena
                Exit Select

            Case 5
                sorter.CompararPor = ListViewColumnSort.TipoCompare.Numero
                Exit Select

            Case 4
                sorter.CompararPor = ListViewColumnSort.TipoCompare.Fecha
                Exit Select
        End Select
        lvArchivos.ListViewItemSorter = sorter
    End Sub

    ''' <summary>
    ''' Same designer flow as Button13, but the data comes from an XML the user picks; a cancelled
    ''' dialog leaves FileName empty and nothing happens.
    ''' </summary>
    Private Sub Button14_Click(sender As System.Object, e As System.EventArgs) Handles Button14.Click
        OpenFileDialog2.FileName = ""
        OpenFileDialog2.Filter = "(*.xml)|*.xml|All files (*.*)|*.*"
        OpenFileDialog2.ShowDialog()
        If OpenFileDialog2.FileName.Trim.Length > 0 Then

            Dim reporte As New Reportes.Reportes()

            reporte.LoadDataFromXML(OpenFileDialog2.FileName, "DatosFactura")

            reporte.LoadReport(Me.txtFormato.Text)
            reporte.AddVariable("totalConLetra", "totalConLetra")
            reporte.AddVariable("CadenaOriginal", "cadenaOriginal")
            reporte.DesignReport()
        Else

        End If
    End Sub

    Private Sub Button15_Click(sender As System.Object, e As System.EventArgs) Handles Button15.Click
        Me.FolderBrowserDialog1.ShowNewFolderButton = True
        Me.FolderBrowserDialog1.ShowDialog()
        If Me.FolderBrowserDialog1.SelectedPath.Trim.Length > 0 Then
            ' TrimEnd before appending keeps exactly one trailing backslash, so "C:\Docs\" and
            ' "C:\Docs" both become "C:\Docs\". Setting the text also triggers the save and refill
            ' in txtDirectorio_TextChanged.
            Me.txtDirectorio.Text = Me.FolderBrowserDialog1.SelectedPath.TrimEnd("\"c) & "\"
        End If
    End Sub

    Private Sub Button16_Click(sender As System.Object, e As System.EventArgs) Handles Button16.Click
        Me.OpenFileDialog1.FileName = ""
        Me.OpenFileDialog1.Filter = "(*.mrt)|*.mrt|All files (*.*)|*.*"
        Me.OpenFileDialog1.ShowDialog()
        If Me.OpenFileDialog1.FileName.Trim.Length > 0 Then
            Me.txtFormato.Text = Me.OpenFileDialog1.FileName
        End If
    End Sub

    ''' <summary>
    ''' The Visible guard skips saving and refilling while the constructor sets the text before the
    ''' form is shown.
    ''' </summary>
    Private Sub txtDirectorio_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtDirectorio.TextChanged
        If Me.Visible = False Then
            Exit Sub
        End If
        If Me.txtDirectorio.Text.Length > 0 Then
            ' Only the saved value gets the trailing backslash; the text box and the list refill
            ' use the text as typed.
            If Me.txtDirectorio.Text.Trim.Substring(Me.txtDirectorio.Text.Length - 1) <> "\" Then
                DatosAPP.Directorio = Me.txtDirectorio.Text & "\"
            Else
                DatosAPP.Directorio = Me.txtDirectorio.Text
            End If

            DatosAPP.Formato = Me.txtFormato.Text
            DatosAPP.SalvaClase(Application.StartupPath & "\Param.xml")
            Me.llenaArchivos(Me.txtDirectorio.Text)

        End If

    End Sub

    ''' <summary>
    ''' Saves both paths on every template change; unlike the directory handler, the directory is
    ''' stored as typed.
    ''' </summary>
    Private Sub txtFormato_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtFormato.TextChanged
        If Me.Visible = False Then
            Exit Sub
        End If
        DatosAPP.Directorio = Me.txtDirectorio.Text
        DatosAPP.Formato = Me.txtFormato.Text
        DatosAPP.SalvaClase(Application.StartupPath & "\Param.xml")
    End Sub


    ''' <summary>
    ''' Order matters here: settings are restored and the directory normalised before the parser is
    ''' built with that directory, and only then is the list filled.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        AppFile = Application.StartupPath & "\Param.xml"

        If File.Exists(AppFile) = True Then
            Me.DatosAPP = Me.DatosAPP.restauraClase(AppFile)
            Me.txtDirectorio.Text = DatosAPP.Directorio
            Me.txtFormato.Text = DatosAPP.Formato

        End If

        If Not Me.txtDirectorio.Text.Trim.EndsWith("\") Then
            Me.txtDirectorio.Text = Me.txtDirectorio.Text & "\"
        End If
        ' The parser keeps the directory passed here and the startup folder with a trailing
        ' backslash.
        Me.cfdi = New CFDI33.CFDI33("", "", "", Me.txtDirectorio.Text, Application.StartupPath & "\", "SHA256", "", "", True, 0)
        Me.llenaArchivos(Me.txtDirectorio.Text)
        Me.Button7.Visible = False

        ' The presence of soloconsulta.txt in the startup folder switches to a read-only mode by
        ' hiding the delete, cancel and design buttons.
        If File.Exists(Application.StartupPath & "\soloconsulta.txt") = True Then
            Me.Button8.Visible = False
            Me.Button7.Visible = False
            Me.Button13.Visible = False
            Me.Button14.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Changing either date does nothing by itself; the list only reflects a new range after a
    ''' refill such as Button4.
    ''' </summary>
    Private Sub dtpFechaInicial_ValueChanged(sender As System.Object, e As System.EventArgs) Handles dtpFechaInicial.ValueChanged
    End Sub

    Private Sub dtpFechaFinal_ValueChanged(sender As System.Object, e As System.EventArgs) Handles dtpFechaFinal.ValueChanged
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Me.OpenFileDialog2.FileName = ""
        Me.OpenFileDialog2.Filter = "(*.xml)|*.xml|All files (*.*)|*.*"
        Me.OpenFileDialog2.ShowDialog()
        If Me.OpenFileDialog2.FileName.Trim.Length > 0 Then

            ' A separate parser with fixed folders is used, so the form's shared cfdi state is
            ' left untouched; the validation result string is shown as returned.
            Dim reporte2 As New CFDI33.CFDI33("", "", "", "C:\FacturaElectronica\Comprobantes\", "C:\FacturaElectronica\", "SHA256", "", "", True, 0)

            MsgBox(reporte2.validaCFDI(Me.OpenFileDialog2.FileName))
        Else
        End If
    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click

        Me.OpenFileDialog2.FileName = ""
        Me.OpenFileDialog2.Filter = "(*.xml)|*.xml|All files (*.*)|*.*"
        Me.OpenFileDialog2.ShowDialog()

        If Me.OpenFileDialog2.FileName.Trim.Length > 0 Then

            Dim reporte As New Reportes.Reportes()

            ' Again a separate parser with fixed folders converts the chosen XML using the
            ' template in txtFormato.
            Dim reporte2 As New CFDI33.CFDI33("", "", "", "C:\FacturaElectronica\Comprobantes\", "C:\FacturaElectronica\", "SHA256", "", "", True, 0)
            reporte2.xml2pdfWithoutAddenda(Me.OpenFileDialog2.FileName, Me.txtFormato.Text, True)

        Else

        End If
    End Sub

    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click
        ' Manual refresh, needed to apply new date-range values since the picker handlers do
        ' nothing.
        Me.llenaArchivos(Me.txtDirectorio.Text)
    End Sub
End Class
