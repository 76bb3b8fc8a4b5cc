Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Registros2012
    
    ''' <summary>
    ''' SOAP client of the online registration service, with the operation this library calls. The
    ''' endpoint comes from the settings.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Registros2012Soap", [Namespace]:="http://pos-services.example/")>  _
    Partial Public Class Registros2012
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '''<remarks/>
        Public Sub New()
            ' Runs the SoapHttpClientProtocol setup first, so the endpoint assigned on the next
            ' line is not overwritten by the base defaults.
            MyBase.New
            ' The endpoint is read from the settings once, when the client is built; setting Url
            ' on an instance afterwards sends its later calls elsewhere without touching the
            ' stored setting.
            Me.Url = Global.filesOnTheWeb.My.MySettings.Default.filesOnTheWeb_Registros2012_Registros2012
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/Registro2012", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Registro2012(ByVal Trick As String, ByVal sSerie As String, ByVal codigo As String, ByVal email As String) As String
            ' Invoke looks this method up by the name given, so that string must match the
            ' method's own name, and the array must keep the parameter order. The call blocks
            ' until the reply arrives, and a SOAP fault is thrown as an exception.
            Dim results() As Object = Me.Invoke("Registro2012", New Object() {Trick, sSerie, codigo, email})
            ' Element 0 is the operation's return value; a reply without one gives Nothing.
            Return CType(results(0),String)
        End Function
    End Class
    
End Namespace
