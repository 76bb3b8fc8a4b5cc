' Acts as a client-side SOAP proxy for a single remote operation, servidor, which sends one string
' and returns one string. Calls go through Invoke (blocking) or InvokeAsync, whose lazily created
' callback raises servidorCompleted with the reply wrapped in servidorCompletedEventArgs when
' handlers are attached. The address is read from application settings at construction. The
' shadowed Url and UseDefaultCredentials properties turn default credentials on for localhost on
' port 1024 or higher, and off again when Url moves to a non-local host, unless the caller set
' them explicitly.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace net.solberix.poscloud
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="serverServiceSoap", [Namespace]:="http://solberix.com/")>  _
    Partial Public Class serverService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Private servidorOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Becomes True once the credential setting is fixed, either by the caller or because the
        ''' starting address is not local; while it is False, a move away from localhost clears
        ''' default credentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.MyCFD_net_solberix_poscloud_serverService
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' The property assignment just before this marks the setting explicit, and this
                ' line clears that mark; the order must stay as it is.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Requires all three conditions to hold: the old address is local, the credentials
                ' were switched on automatically, and the new address is not local. A move between
                ' two localhost ports keeps the credentials.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any caller assignment pins the setting against later Url changes.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event servidorCompleted As servidorCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solberix.com/servidor", RequestNamespace:="http://solberix.com/", ResponseNamespace:="http://solberix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function servidor(ByVal rfc As String) As String
            ' Sends rfc as the only request element and blocks for the reply; a SOAP fault or
            ' transport error is thrown from Invoke.
            Dim results() As Object = Me.Invoke("servidor", New Object() {rfc})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub servidorAsync(ByVal rfc As String)
            Me.servidorAsync(rfc, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub servidorAsync(ByVal rfc As String, ByVal userState As Object)
            If (Me.servidorOperationCompleted Is Nothing) Then
                ' Creates the callback on the first asynchronous call and reuses it for later
                ' calls.
                Me.servidorOperationCompleted = AddressOf Me.OnservidorOperationCompleted
            End If
            Me.InvokeAsync("servidor", New Object() {rfc}, Me.servidorOperationCompleted, userState)
        End Sub
        
        Private Sub OnservidorOperationCompleted(ByVal arg As Object)
            ' Skips building event arguments when no handler is attached to servidorCompleted.
            If (Not (Me.servidorCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent servidorCompleted(Me, New servidorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending call started with this userState; its completion then reports
            ' Cancelled.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only for the host localhost, in any letter case, on port 1024 or higher.
        ''' Nothing returns False, and text that is not an absolute URI makes the Uri constructor
        ''' throw.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
