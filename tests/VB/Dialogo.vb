Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' A dialog process run as the host runs it (RunFromDatabase) on its own STA thread, while the test
''' works its open forms as a user would.
''' </summary>
Class Dialogo
    Private ReadOnly hilo As Thread
    Private resultado As String

    Sub New(proceso As String, cs As String, Optional parametros As String = "", Optional appPath As String = "")
        hilo = New Thread(Sub() resultado = Ejecuta(proceso, cs, parametros, appPath))
        hilo.SetApartmentState(ApartmentState.STA)
        hilo.Start()
    End Sub

    ''' <summary>
    ''' The form on top once n forms are open (the process's own is 1, a message box over it 2) and its
    ''' Load has run (Mono's Form keeps that in shown_raised).
    ''' </summary>
    Function Forma(Optional n As Integer = 1) As Form
        Dim mostrada = GetType(Form).GetField("shown_raised", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For i = 1 To 200
            If Application.OpenForms.Count = n AndAlso Application.OpenForms(n - 1).Visible AndAlso CBool(mostrada.GetValue(Application.OpenForms(n - 1))) Then Return Application.OpenForms(n - 1)
            Thread.Sleep(50)
        Next
        Throw New TimeoutException(n & " formas abiertas esperadas, hay " & Application.OpenForms.Count)
    End Function

    ''' <summary>Runs accion on the form's thread and answers its result.</summary>
    Shared Function En(Of T)(forma As Form, accion As Func(Of T)) As T
        Return CType(forma.Invoke(accion), T)
    End Function

    ''' <summary>The visible open forms (read again when the list changes meanwhile).</summary>
    Shared Function Abiertas() As List(Of Form)
        Do
            Try
                Return Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
            Catch ex As InvalidOperationException
            End Try
        Loop
    End Function

    Shared Function Campo(forma As Form, nombre As String) As Control
        Return forma.Controls.Find(nombre, True)(0)
    End Function

    Shared Sub Escribe(forma As Form, nombre As String, texto As String)
        forma.Invoke(New MethodInvoker(Sub() Campo(forma, nombre).Text = texto))
    End Sub

    ''' <summary>Clicks the button without waiting: its handler may open a modal box.</summary>
    Shared Sub Pulsa(forma As Form, nombre As String)
        forma.BeginInvoke(New MethodInvoker(Sub() CType(Campo(forma, nombre), Button).PerformClick()))
    End Sub

    ''' <summary>The text of a message box (Mono's MessageBoxForm keeps it in msgbox_text); Nothing for another window.</summary>
    Shared Function Aviso(caja As Form) As String
        Return CStr(caja.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(caja))
    End Function

    ''' <summary>
    ''' The text of a message box, which is then closed. It leaves its owner first: Mono would undo that
    ''' link when the box is finalized, and fail there.
    ''' </summary>
    Shared Function Mensaje(caja As Form) As String
        Dim texto = En(caja, Function() Aviso(caja))
        caja.BeginInvoke(New MethodInvoker(Sub()
                                                     caja.Owner = Nothing
                                                     caja.Close()
                                                 End Sub))
        Return texto
    End Function

    ''' <summary>What the process returned once its form closed.</summary>
    Function Respuesta() As String
        Assert.True(hilo.Join(10000), "el proceso no termino")
        Return resultado
    End Function

    ''' <summary>Lays a finger on the reader stand-in (stubs/dpfp): the sample a VerificationControl takes.</summary>
    Shared Sub Dedo(muestra As String)
        Dim datos = Environment.GetEnvironmentVariable("STUBS_DATA")
        Dim carpeta = IO.Path.Combine(If(String.IsNullOrEmpty(datos), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", ".data"), datos), "dpfp")
        IO.Directory.CreateDirectory(carpeta)
        IO.File.WriteAllBytes(IO.Path.Combine(carpeta, "muestra"), System.Text.Encoding.UTF8.GetBytes(muestra))
    End Sub

    ''' <summary>
    ''' A new AppPath folder with interface\imagenes\ images, the i-th one i + 1 pixels wide. Each is also
    ''' saved under the name that AppPath &amp; "\interface\imagenes\x" gives on Linux, because libgdiplus
    ''' opens that path verbatim (MONO_IOMAP does not reach it).
    ''' </summary>
    Shared Function Carpeta(ParamArray imagenes() As String) As String
        Dim appPath = IO.Path.Combine(IO.Path.GetTempPath(), "app_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(appPath, "interface", "imagenes"))
        For i = 0 To imagenes.Length - 1
            Dim formato = If(imagenes(i).EndsWith(".bmp"), Imaging.ImageFormat.Bmp, Imaging.ImageFormat.Png)
            Using imagen As New Bitmap(i + 1, 1)
                imagen.Save(IO.Path.Combine(appPath, "interface", "imagenes", imagenes(i)), formato)
                imagen.Save(appPath & "\interface\imagenes\" & imagenes(i), formato)
            End Using
        Next
        Return appPath
    End Function
End Class
