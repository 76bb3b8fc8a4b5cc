Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Drives the parts' windows under Xvfb as a user would: the process runs through RunFromDatabase on
''' its own STA thread, and the test finds its windows in Application.OpenForms and acts on their
''' controls on that thread. The tests of 019 and the dialogs it opens inherit these helpers.
''' </summary>
Public MustInherit Class Ventanas
    Private Shared ReadOnly pendientes As New List(Of KeyValuePair(Of Form, IAsyncResult))

    ''' <summary>Runs a process on an STA thread; the task answers what RunFromDatabase answers.</summary>
    Protected Shared Function Arranca(proceso As String, cs As String, Optional parametros As String = "", Optional appPath As String = "") As Task(Of String)
        Dim fin As New TaskCompletionSource(Of String)
        Dim hilo As New Thread(Sub() fin.SetResult(Ejecuta(proceso, cs, parametros, appPath)))
        hilo.SetApartmentState(ApartmentState.STA)
        hilo.IsBackground = True
        hilo.Start()
        Return fin.Task
    End Function

    Private Shared Sub Espera(condicion As Func(Of Boolean), que As String)
        Dim limite = Now.AddSeconds(30)
        Do Until condicion()
            Assert.True(Now < limite, "Sin " & que)
            Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>The newest open window whose type or assembly has this name (e.g. "009_My", "MessageBoxForm").</summary>
    Protected Shared Function Ventana(nombre As String) As Form
        Dim f As Form = Nothing
        Espera(Function()
                   f = Dialogo.Abiertas().LastOrDefault(Function(x) x.GetType().Name = nombre OrElse x.GetType().Assembly.GetName().Name = nombre)
                   Return f IsNot Nothing
               End Function, "la ventana " & nombre)
        ' Mono would undo a dialog's owner link when it finalizes the dialog, and fail there.
        f.Invoke(Sub() f.Owner = Nothing)
        Return f
    End Function

    ''' <summary>The control with this name or text.</summary>
    Protected Shared Function Busca(padre As Control, nombre As String) As Control
        For Each c As Control In padre.Controls
            If c.Name = nombre OrElse c.Text = nombre Then Return c
            Dim hijo = Busca(c, nombre)
            If hijo IsNot Nothing Then Return hijo
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Calls a method of a control (PerformClick, or the protected OnX that raises an event) on the
    ''' window's thread; returns when it is done or has opened a window.
    ''' </summary>
    Protected Shared Sub Dispara(f As Form, control As String, metodo As String, ParamArray args() As Object)
        Dim antes = Dialogo.Abiertas().Count
        Dim hecho = f.BeginInvoke(Sub()
                                      Dim c = Busca(f, control)
                                      c.GetType().GetMethod(metodo, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, args)
                                  End Sub)
        SyncLock pendientes
            pendientes.Add(New KeyValuePair(Of Form, IAsyncResult)(f, hecho))
        End SyncLock
        Espera(Function() hecho.IsCompleted OrElse Dialogo.Abiertas().Count > antes, metodo & " en " & control)
    End Sub

    Protected Shared Sub Pulsa(f As Form, boton As String)
        Dispara(f, boton, "PerformClick")
    End Sub

    ''' <summary>Runs on the window's thread once the actions sent to that window have finished.</summary>
    Protected Shared Function Consulta(f As Form, accion As Func(Of Object)) As Object
        Espera(Function()
                   SyncLock pendientes
                       Return pendientes.All(Function(p) p.Key IsNot f OrElse p.Value.IsCompleted)
                   End SyncLock
               End Function, "el fin de las acciones en " & f.Name)
        Return f.Invoke(accion)
    End Function

    Protected Shared Sub Escribe(f As Form, control As String, texto As String)
        Consulta(f, Function()
                   Busca(f, control).Text = texto
                   Return Nothing
               End Function)
    End Sub

    Protected Shared Function Texto(f As Form, control As String) As String
        Return Consulta(f, Function() Busca(f, control).Text)
    End Function

    ''' <summary>Answers the newest message box with this button and returns its text.</summary>
    Protected Shared Function Responde(boton As String) As String
        Dim caja = Ventana("MessageBoxForm")
        Dim mensaje = Dialogo.Aviso(caja)
        Pulsa(caja, boton)
        Return mensaje
    End Function

    ''' <summary>Closes whatever windows a test left open.</summary>
    Protected Shared Sub CierraTodo()
        For Each f In Dialogo.Abiertas().AsEnumerable().Reverse()
            f.BeginInvoke(Sub() f.Close())
            Espera(Function() Not f.Visible, "cerrar " & f.Text)
        Next
        SyncLock pendientes
            pendientes.Clear()
        End SyncLock
    End Sub
End Class
