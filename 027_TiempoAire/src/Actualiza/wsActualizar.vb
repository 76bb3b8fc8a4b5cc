Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Actualiza
    
    ''' <summary>
    ''' SOAP client of the update service, with the operations Funciones.ComprobarVersion calls: the
    ''' newest version, its list of changes and the download link. The endpoint comes from the settings.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="wsActualizarSoap", [Namespace]:="http://actualiza.example/")>  _
    Partial Public Class wsActualizar
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '''<remarks/>
        Public Sub New()
            ' The base constructor leaves the client with no endpoint, so the next line must come
            ' after it. The address comes from the application setting
            ' TiempoAire_Actualiza_wsActualizar, and pointing the client at another server means
            ' editing that setting, not this code.
            MyBase.New
            Me.Url = Global.TiempoAire.My.MySettings.Default.TiempoAire_Actualiza_wsActualizar
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://actualiza.example/NuevaVersionTAE", RequestNamespace:="http://actualiza.example/", ResponseNamespace:="http://actualiza.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function NuevaVersionTAE() As String
            ' The operation takes no parameters, so an empty argument array is sent. Invoke blocks
            ' until the reply arrives, and when the call fails it throws, typically a
            ' SoapException or WebException, so callers get no error string.
            Dim results() As Object = Me.Invoke("NuevaVersionTAE", New Object(-1) {})
            ' The reply carries a single value, which is read from index 0 and cast to String.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://actualiza.example/InfoCambiosTAE", RequestNamespace:="http://actualiza.example/", ResponseNamespace:="http://actualiza.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function InfoCambiosTAE() As String
            ' Same synchronous pattern as NuevaVersionTAE: no arguments, one string back, and any
            ' failure surfaces as an exception from Invoke.
            Dim results() As Object = Me.Invoke("InfoCambiosTAE", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://actualiza.example/LigadeDescargaTAE", RequestNamespace:="http://actualiza.example/", ResponseNamespace:="http://actualiza.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LigadeDescargaTAE() As String
            ' The download link comes back as a plain string. Nothing here checks its form, so
            ' whatever the service sends is passed on to the caller.
            Dim results() As Object = Me.Invoke("LigadeDescargaTAE", New Object(-1) {})
            Return CType(results(0),String)
        End Function
    End Class
    
End Namespace
