' Stand-in for the fingerprint reader and its SDK (namespaces DPFP.*),
' with only the types and members that 005, 017 and 030 use. There is no device: a finger laid on the
' reader is a file of sample bytes dropped in $STUBS_DATA/dpfp/muestra (default stubs/.data beside bin/).
' A VerificationControl shown on a form takes that file, deletes it and raises OnComplete with its
' features; Verify finds the sample verified when it is the same as the stored template.
Namespace DPFP

    ''' <summary>The features the reader took from one finger sample.</summary>
    Public Class FeatureSet
        Friend Muestra As Byte()
    End Class

    ''' <summary>An enrolled finger, as stored in usuarioshuella.huella.</summary>
    Public Class Template
        Friend Huella As Byte()

        Public Sub DeSerialize(datos As Byte())
            Huella = datos
        End Sub
    End Class

End Namespace

Namespace DPFP.Verification

    Public Class Verification

        Public Class Result
            Public Property Verified As Boolean
        End Class

        Public Sub Verify(features As FeatureSet, template As Template, result As Result)
            result.Verified = features.Muestra IsNot Nothing AndAlso template.Huella IsNot Nothing AndAlso features.Muestra.SequenceEqual(template.Huella)
        End Sub

    End Class

End Namespace

Namespace DPFP.Gui

    Public Enum EventHandlerStatus
        Success
        Failure
    End Enum

End Namespace

Namespace DPFP.Gui.Verification

    ''' <summary>The control that waits for a finger on the reader while its form is open.</summary>
    Public Class VerificationControl
        Inherits UserControl

        Public Event OnComplete(Control As Object, FeatureSet As FeatureSet, ByRef EventHandlerStatus As EventHandlerStatus)
        Public Property ReaderSerialNumber As String

        Private WithEvents lector As New Timer With {.Interval = 200}

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            lector.Start()
        End Sub

        Protected Overrides Sub OnHandleDestroyed(e As EventArgs)
            lector.Stop()
            MyBase.OnHandleDestroyed(e)
        End Sub

        Private Sub lector_Tick(sender As Object, e As EventArgs) Handles lector.Tick
            Dim datos = Environment.GetEnvironmentVariable("STUBS_DATA")
            Dim archivo = Path.Combine(If(String.IsNullOrEmpty(datos), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", ".data"), datos), "dpfp", "muestra")
            If Not File.Exists(archivo) Then Return
            Dim muestra As New FeatureSet With {.Muestra = File.ReadAllBytes(archivo)}
            File.Delete(archivo)
            Dim estado = EventHandlerStatus.Success
            RaiseEvent OnComplete(Me, muestra, estado)
        End Sub

    End Class

End Namespace
