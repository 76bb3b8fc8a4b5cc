Imports System.Windows.Forms

''' <summary>034: one SQL text to every cloud device of the account through the bridge.</summary>
Public Class Part034Tests
    <Fact>
    Public Sub EjecutarSendsTheSqlToEveryDeviceAndColoursTheirAnswers()
        ' The user that 008 (ENVIAQUERYS) logs in with, written in its code.
        Dim cuenta = NuevaCuenta("YOUR_SQLCLOUD_USER", "YOUR_SQLCLOUD_KEY")
        Dim nube = Sesion(cuenta)
        Assert.Equal("Ok.", nube.SQLExec("INSERT INTO dispositivos (dispositivo, nombre, ultimaconexion) VALUES ('DISP-1', 'Norte', '2024-05-02 10:00:00'), ('DISP-2', 'Sur', '2024-05-03 11:00:00')"))
        Dim pos = NuevaBase()
        Inserta(pos, "cfd_datos", "rfcAzure", cuenta(0), "usuarioAzure", cuenta(1), "passwordazure", cuenta(2))
        Dim forma = Abre("034_part", pos)
        Dim ajenas = CeldasAjenas(Control(forma, "dgv1"))
        Try
            Assert.Equal({"DISP-1|Norte|2024-05-02 10:00:00|", "DISP-2|Sur|2024-05-03 11:00:00|"},
                         CType(Control(forma, "dgv1"), DataGridView).Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))))
            CType(Control(forma, "txtSQL"), TextBox).Text = "SELECT COUNT(*) FROM ventas"
            CType(Control(forma, "btnEjecutar"), Button).PerformClick()
            ' The first device answers through its ENVIAQUERYS on its own database; the second doesn't.
            Dim sucursal = NuevaBase()
            Inserta(sucursal, "cfd_datos", "iddispositivo", "DISP-1")
            Assert.Equal("", Ejecuta("ENVIAQUERYS", sucursal))
            Assert.Equal({"DISP-1|1", "DISP-2|0"}, nube.SQLSelectAsDataTable("SELECT receptor, contestado FROM sqlresult ORDER BY receptor").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)))
            Dim dgv1 As DataGridView = Control(forma, "dgv1")
            Dim estado = Function() dgv1.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Style.BackColor.Name & ":" & r.Cells("intentos").Value).ToArray()
            Dim hasta = Now.AddSeconds(60)
            Do Until estado().SequenceEqual({"LightGreen:", "Red:1"}) OrElse Now > hasta
                Application.DoEvents()
                Threading.Thread.Sleep(200)
            Loop
            ' Answered: green; not answered: red, with one more attempt, written on the form's thread.
            Assert.Equal({"LightGreen:", "Red:1"}, estado())
            Assert.Equal(0, ajenas())
        Finally
            forma.Close()
        End Try
    End Sub
End Class
