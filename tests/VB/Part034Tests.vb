Imports System.Windows.Forms

''' <summary>034: one SQL text to every cloud device of the account through the bridge.</summary>
Public Class Part034Tests
    <Fact>
    Public Sub EjecutarSendsTheSqlToEveryDeviceAndColoursTheirAnswers()
        Dim cuenta = NuevaCuenta()
        Dim nube = Sesion(cuenta)
        Assert.Equal("Ok.", nube.SQLExec("INSERT INTO dispositivos (dispositivo, nombre, ultimaconexion) VALUES ('DISP-1', 'Norte', '2024-05-02 10:00:00'), ('DISP-2', 'Sur', '2024-05-03 11:00:00')"))
        Dim pos = NuevaBase()
        Inserta(pos, "cfd_datos", "rfcAzure", cuenta(0), "usuarioAzure", cuenta(1), "passwordazure", cuenta(2))
        Dim forma = Abre("034_part", pos)
        Try
            Assert.Equal({"DISP-1|Norte|2024-05-02 10:00:00|", "DISP-2|Sur|2024-05-03 11:00:00|"},
                         CType(Control(forma, "dgv1"), DataGridView).Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))))
            CType(Control(forma, "txtSQL"), TextBox).Text = "SELECT COUNT(*) FROM ventas"
            CType(Control(forma, "btnEjecutar"), Button).PerformClick()
            Dim guid As String = CObj(forma).GuidMensaje
            Assert.Equal({"DISP-1-" & guid & "|SQL:SELECT COUNT(*) FROM ventas", "DISP-2-" & guid & "|SQL:SELECT COUNT(*) FROM ventas"},
                         nube.SQLSelectAsDataTable("SELECT clave, mensaje FROM bridge ORDER BY clave").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)))
            ' The first device answers, as a branch does; the second doesn't.
            Assert.Equal("Ok.", nube.SQLExec("UPDATE bridge SET responce = '<resultado>12</resultado>' WHERE clave = 'DISP-1-" & guid & "'"))
            Dim dgv1 As DataGridView = Control(forma, "dgv1")
            Dim estado = Function() dgv1.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Style.BackColor.Name & ":" & r.Cells("intentos").Value).ToArray()
            Dim hasta = Now.AddSeconds(60)
            Do Until estado().SequenceEqual({"LightGreen:", "Red:1"}) OrElse Now > hasta
                Application.DoEvents()
                Threading.Thread.Sleep(200)
            Loop
            ' Answered: green; not answered: red, with one more attempt.
            Assert.Equal({"LightGreen:", "Red:1"}, estado())
        Finally
            forma.Close()
        End Try
    End Sub
End Class
