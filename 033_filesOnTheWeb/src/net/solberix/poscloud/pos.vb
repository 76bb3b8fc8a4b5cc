Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace net.solberix.poscloud
    
    ''' <summary>
    ''' SOAP client of the poscloud pos service (devices, users, messages, sales and container/file
    ''' strings), with the operations this library calls. The endpoint comes from the settings.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="posSoap", [Namespace]:="http://solberix.com/")>  _
    Partial Public Class pos
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Invoke reads Url each time it sends a request, so a caller that assigns Url after
            ' construction sends its later calls to that address instead of the configured one.
            Me.Url = Global.filesOnTheWeb.My.MySettings.Default.filesOnTheWeb_net_solberix_poscloud_pos
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solberix.com/mensajeCorreo", RequestNamespace:="http://solberix.com/", ResponseNamespace:="http://solberix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mensajeCorreo(ByVal rfc As String, ByVal nombreEmisor As String, ByVal correo As String, ByVal receptorNombre As String, ByVal asunto As String, ByVal s As String) As String
            ' Invoke looks up this method's SOAP metadata by the name string, so the string must
            ' match the method name exactly; the array is serialized by position, so its order
            ' must follow the parameter list.
            Dim results() As Object = Me.Invoke("mensajeCorreo", New Object() {rfc, nombreEmisor, correo, receptorNombre, asunto, s})
            ' The wrapped response has a single return value at index 0; a SOAP fault raises a
            ' SoapException and a transport failure raises a WebException, so an error never
            ' reaches this line as a string.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solberix.com/insertarPOSString", RequestNamespace:="http://solberix.com/", ResponseNamespace:="http://solberix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function insertarPOSString(ByVal container As String, ByVal file As String, ByVal data As String) As String
            ' The data string is sent as element text, and the XML serializer escapes characters
            ' such as < and &, so callers pass it unescaped.
            Dim results() As Object = Me.Invoke("insertarPOSString", New Object() {container, file, data})
            ' The reply is handed back as raw text; parsing or checking it is left to the caller.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solberix.com/obtienePOSString", RequestNamespace:="http://solberix.com/", ResponseNamespace:="http://solberix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function obtienePOSString(ByVal container As String, ByVal file As String) As String
            ' The same container and file pair used by insertarPOSString addresses the stored
            ' string here.
            Dim results() As Object = Me.Invoke("obtienePOSString", New Object() {container, file})
            ' A nil return element comes back as Nothing, so callers that call string methods on
            ' it must check for that first.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solberix.com/consultaUsuario", RequestNamespace:="http://solberix.com/", ResponseNamespace:="http://solberix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function consultaUsuario(ByVal rfc As String, ByVal usuario As String, ByVal password As String) As String
            Dim results() As Object = Me.Invoke("consultaUsuario", New Object() {rfc, usuario, password})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solberix.com/insertaMensajes", RequestNamespace:="http://solberix.com/", ResponseNamespace:="http://solberix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function insertaMensajes(ByVal rfc As String, ByVal emisor As String, ByVal receptor As String, ByVal xmlMensaje As String) As String
            ' The message body travels as one string argument, so the serializer escapes any
            ' markup inside xmlMensaje rather than embedding it as child elements.
            Dim results() As Object = Me.Invoke("insertaMensajes", New Object() {rfc, emisor, receptor, xmlMensaje})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solberix.com/obtieneMensajes", RequestNamespace:="http://solberix.com/", ResponseNamespace:="http://solberix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function obtieneMensajes(ByVal rfc As String, ByVal receptor As String) As String
            ' rfc is the first argument of each messaging call, alongside the receptor that
            ' selects the messages.
            Dim results() As Object = Me.Invoke("obtieneMensajes", New Object() {rfc, receptor})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solberix.com/obtieneMensaje", RequestNamespace:="http://solberix.com/", ResponseNamespace:="http://solberix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function obtieneMensaje(ByVal rfc As String, ByVal guidMensaje As String) As String
            ' guidMensaje is sent as plain text; its format is not checked before the call.
            Dim results() As Object = Me.Invoke("obtieneMensaje", New Object() {rfc, guidMensaje})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solberix.com/entendidoMensaje", RequestNamespace:="http://solberix.com/", ResponseNamespace:="http://solberix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function entendidoMensaje(ByVal rfc As String, ByVal guidMensaje As String) As String
            ' Takes the same rfc and guidMensaje pair as obtieneMensaje, so a message is addressed
            ' the same way in both calls.
            Dim results() As Object = Me.Invoke("entendidoMensaje", New Object() {rfc, guidMensaje})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solberix.com/insertaDispositivos", RequestNamespace:="http://solberix.com/", ResponseNamespace:="http://solberix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function insertaDispositivos(ByVal rfc As String, ByVal concentrador As String, ByVal nombre As String, ByVal tipo As String, ByVal almacen As String) As String
            ' The five values are sent by position, so swapping two string arguments at the call
            ' site still compiles but sends them under the wrong element names.
            Dim results() As Object = Me.Invoke("insertaDispositivos", New Object() {rfc, concentrador, nombre, tipo, almacen})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solberix.com/obtieneVentas", RequestNamespace:="http://solberix.com/", ResponseNamespace:="http://solberix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function obtieneVentas(ByVal rfc As String, ByVal filtro As String, ByVal limit As Integer) As String
            ' limit is the only non-string argument in this client and is serialized as an integer
            ' element; the other two go as text.
            Dim results() As Object = Me.Invoke("obtieneVentas", New Object() {rfc, filtro, limit})
            ' Sales come back as a single string, whatever the service encodes in it.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solberix.com/obtenerDispositivo", RequestNamespace:="http://solberix.com/", ResponseNamespace:="http://solberix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function obtenerDispositivo(ByVal rfc As String, ByVal guidDispositivo As String) As String
            ' The device is identified by rfc plus its GUID, both sent as text.
            Dim results() As Object = Me.Invoke("obtenerDispositivo", New Object() {rfc, guidDispositivo})
            Return CType(results(0),String)
        End Function
    End Class
    
End Namespace
