' Redirects TextWriter output into a TextBox by appending each character or string to its current
' text.
Imports System
Imports System.Windows.Forms
Imports System.Text
Imports System.IO

Public Class ControlWriter
    Inherits TextWriter
    Dim textbox As TextBox
    Public Sub New(ByVal textbox As Control)
        ' Throws InvalidCastException unless the control is a TextBox.
        Me.textbox = CType(textbox, TextBox)
    End Sub

    Public Overrides Sub Write(ByVal value As Char)
        textbox.AppendText(value)
    End Sub

    Public Overrides Sub Write(ByVal value As String)
        textbox.AppendText(value)
    End Sub

    Public Overrides Sub WriteLine(ByVal value As String)
        ' Appends CRLF so the next write starts on a new line.
        textbox.AppendText(value + vbCrLf)
    End Sub

    Public Overrides ReadOnly Property Encoding() As Encoding
        Get
            Return System.Text.Encoding.ASCII
        End Get
    End Property

End Class
