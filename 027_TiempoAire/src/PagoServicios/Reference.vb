' Client proxy for a SOAP web service. Each remote operation has a blocking method that passes its
' arguments to Invoke and casts the first element of the returned array. It also has two async
' overloads that call InvokeAsync with a completion delegate, which is created once and then
' reused. That delegate raises the operation's Completed event. The constructor reads the endpoint
' from application settings. The shadowed Url and UseDefaultCredentials properties share one flag.
' It records whether default credentials were chosen by the caller or switched on only because the
' endpoint is on localhost. When the endpoint moves off localhost, credentials that were switched
' on automatically are dropped.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PagoServicios
    
    ''' <summary>
    ''' The binding name and the namespace declared here, together with the per-method
    ''' SoapDocumentMethod attributes, decide the SOAP actions and the XML element namespaces. If
    ''' the service changes its namespace, these strings must change in every attribute, or requests
    ''' will not match the server's operations.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PagosServiciosSoap", [Namespace]:="http://servicios.example/")>  _
    Public Class PagosServicios
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each OperationCompleted field holds the delegate handed to InvokeAsync for one
        ''' operation. It stays Nothing until that operation's first async call, and every later
        ''' call reuses the same delegate.
        ''' </summary>
        Private HelloWorldOperationCompleted As System.Threading.SendOrPostCallback
        
        Private PagoServiciosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DepositosServiciosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SaldosServiciosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultaBancoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultaCuentasOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultaOperacionesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultaDespositosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ServiciosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SKUServiciosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private TraeSiguienteOperationCompleted As System.Threading.SendOrPostCallback
        
        Private MensajesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AvisosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private URLdeServicioOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only when the constructor switched on default credentials because the configured
        ''' endpoint is on localhost. Any assignment through the shadowed UseDefaultCredentials
        ''' property sets it to True. After that, changing Url never touches credentials again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' The assignment goes through the shadowed Url setter below rather than straight to
            ' the base class, so the endpoint always comes from the settings value.
            Me.Url = Global.TiempoAire.My.MySettings.Default.TiempoAire_PagoServicios_Servicios
            ' For a localhost endpoint on port 1024 or above, default credentials are switched on.
            ' The flag is then reset to False after the property setter has set it to True. This
            ' ordering is what marks the credentials as automatic. Swapping the two lines would
            ' leave the flag True, and later moving Url off localhost would keep sending default
            ' credentials.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local endpoint counts as if credentials had been chosen explicitly, so the
                ' Url setter never changes them for this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so each new endpoint can be checked against the credential rule
        ''' before it is stored.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Credentials are cleared only when all three parts hold: the old URL is localhost
                ' on port 1024 or above, the flag is False, and the new URL is not such a
                ' localhost address. Example: the old URL is localhost port 8080, it was set by
                ' the constructor, and the new URL is a remote host, so credentials are dropped.
                ' Moving from localhost 8080 to localhost 9090 keeps them. The base property is
                ' written directly so the flag stays False.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                ' Stored after the check because the check must see the previous value through
                ' MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so any caller assignment marks credentials as explicit, which
        ''' protects them from the Url setter.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Set after the base value so that, from now on, URL changes leave this choice
                ' alone.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event HelloWorldCompleted As HelloWorldCompletedEventHandler
        
        '''<remarks/>
        Public Event PagoServiciosCompleted As PagoServiciosCompletedEventHandler
        
        '''<remarks/>
        Public Event DepositosServiciosCompleted As DepositosServiciosCompletedEventHandler
        
        '''<remarks/>
        Public Event SaldosServiciosCompleted As SaldosServiciosCompletedEventHandler
        
        '''<remarks/>
        Public Event ConsultaBancoCompleted As ConsultaBancoCompletedEventHandler
        
        '''<remarks/>
        Public Event ConsultaCuentasCompleted As ConsultaCuentasCompletedEventHandler
        
        '''<remarks/>
        Public Event ConsultaOperacionesCompleted As ConsultaOperacionesCompletedEventHandler
        
        '''<remarks/>
        Public Event ConsultaDespositosCompleted As ConsultaDespositosCompletedEventHandler
        
        '''<remarks/>
        Public Event ServiciosCompleted As ServiciosCompletedEventHandler
        
        '''<remarks/>
        Public Event SKUServiciosCompleted As SKUServiciosCompletedEventHandler
        
        '''<remarks/>
        Public Event TraeSiguienteCompleted As TraeSiguienteCompletedEventHandler
        
        '''<remarks/>
        Public Event MensajesCompleted As MensajesCompletedEventHandler
        
        '''<remarks/>
        Public Event AvisosCompleted As AvisosCompletedEventHandler
        
        '''<remarks/>
        Public Event URLdeServicioCompleted As URLdeServicioCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://servicios.example/HelloWorld", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HelloWorld() As String
            ' The operation takes no parameters, so an empty argument array is sent. The wrapped
            ' response yields one return value, read from index zero.
            Dim results() As Object = Me.Invoke("HelloWorld", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub HelloWorldAsync()
            ' The overload without a state object passes Nothing as userState. Handlers then
            ' cannot tell overlapping calls of this operation apart.
            Me.HelloWorldAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub HelloWorldAsync(ByVal userState As Object)
            ' The delegate is built on the first async call and cached in its field. Later calls
            ' pass the same instance to InvokeAsync.
            If (Me.HelloWorldOperationCompleted Is Nothing) Then
                Me.HelloWorldOperationCompleted = AddressOf Me.OnHelloWorldOperationCompleted
            End If
            ' Returns at once. The base class sends the request and later calls the cached
            ' delegate with an InvokeCompletedEventArgs, carrying userState through unchanged.
            Me.InvokeAsync("HelloWorld", New Object(-1) {}, Me.HelloWorldOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when the async call finishes and translates the base class's completion data into
        ''' this operation's typed event.
        ''' </summary>
        Private Sub OnHelloWorldOperationCompleted(ByVal arg As Object)
            ' HelloWorldCompletedEvent is the backing delegate Visual Basic creates for the event.
            ' When no handler is attached, nothing is raised, and the result or error of the call
            ' is discarded silently.
            If (Not (Me.HelloWorldCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are copied into the typed event args.
                ' Handlers should check Error and Cancelled before reading the result.
                RaiseEvent HelloWorldCompleted(Me, New HelloWorldCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://servicios.example/PagoServicios", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PagoServicios(ByVal idpos As String, ByVal pin As String, ByVal sku As String, ByVal proveedor As String, ByVal Monto As Double, ByVal referencia As String, ByVal usuario As String, ByVal usufecha As Date, ByVal usuhora As String, ByVal venta As Integer, ByVal xmldepeticion As String) As String
            ' The array order must match the parameter order the service expects in the wrapped
            ' request. Reordering the elements sends values under the wrong names. Monto, usufecha
            ' and venta are serialized as XML double, dateTime and int values.
            Dim results() As Object = Me.Invoke("PagoServicios", New Object() {idpos, pin, sku, proveedor, Monto, referencia, usuario, usufecha, usuhora, venta, xmldepeticion})
            ' The service's string reply is returned as is. Any structure inside it, such as XML,
            ' is left for the caller to parse.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub PagoServiciosAsync(ByVal idpos As String, ByVal pin As String, ByVal sku As String, ByVal proveedor As String, ByVal Monto As Double, ByVal referencia As String, ByVal usuario As String, ByVal usufecha As Date, ByVal usuhora As String, ByVal venta As Integer, ByVal xmldepeticion As String)
            ' Forwards every argument unchanged and adds Nothing as userState.
            Me.PagoServiciosAsync(idpos, pin, sku, proveedor, Monto, referencia, usuario, usufecha, usuhora, venta, xmldepeticion, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub PagoServiciosAsync(ByVal idpos As String, ByVal pin As String, ByVal sku As String, ByVal proveedor As String, ByVal Monto As Double, ByVal referencia As String, ByVal usuario As String, ByVal usufecha As Date, ByVal usuhora As String, ByVal venta As Integer, ByVal xmldepeticion As String, ByVal userState As Object)
            If (Me.PagoServiciosOperationCompleted Is Nothing) Then
                Me.PagoServiciosOperationCompleted = AddressOf Me.OnPagoServiciosOperationCompleted
            End If
            ' Uses the same argument order as the blocking call. The two arrays must be kept in
            ' step if either method changes.
            Me.InvokeAsync("PagoServicios", New Object() {idpos, pin, sku, proveedor, Monto, referencia, usuario, usufecha, usuhora, venta, xmldepeticion}, Me.PagoServiciosOperationCompleted, userState)
        End Sub
        
        Private Sub OnPagoServiciosOperationCompleted(ByVal arg As Object)
            ' Without a PagoServiciosCompleted handler, the outcome of the async payment call,
            ' including any error, is not reported anywhere.
            If (Not (Me.PagoServiciosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent PagoServiciosCompleted(Me, New PagoServiciosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://servicios.example/DepositosServicios", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DepositosServicios(ByVal idpos As String, ByVal pin As String, ByVal monto As Double, ByVal banco As String, ByVal referencia As String, ByVal mensaje As String, ByVal f_operacion As Date) As String
            ' The seven values go out positionally. monto is a Double and f_operacion a Date, both
            ' serialized by the XML layer rather than formatted here.
            Dim results() As Object = Me.Invoke("DepositosServicios", New Object() {idpos, pin, monto, banco, referencia, mensaje, f_operacion})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub DepositosServiciosAsync(ByVal idpos As String, ByVal pin As String, ByVal monto As Double, ByVal banco As String, ByVal referencia As String, ByVal mensaje As String, ByVal f_operacion As Date)
            Me.DepositosServiciosAsync(idpos, pin, monto, banco, referencia, mensaje, f_operacion, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub DepositosServiciosAsync(ByVal idpos As String, ByVal pin As String, ByVal monto As Double, ByVal banco As String, ByVal referencia As String, ByVal mensaje As String, ByVal f_operacion As Date, ByVal userState As Object)
            If (Me.DepositosServiciosOperationCompleted Is Nothing) Then
                Me.DepositosServiciosOperationCompleted = AddressOf Me.OnDepositosServiciosOperationCompleted
            End If
            ' The delegate cached for this operation is passed along with the caller's userState,
            ' which comes back in DepositosServicios Completed.
            Me.InvokeAsync("DepositosServicios", New Object() {idpos, pin, monto, banco, referencia, mensaje, f_operacion}, Me.DepositosServiciosOperationCompleted, userState)
        End Sub
        
        Private Sub OnDepositosServiciosOperationCompleted(ByVal arg As Object)
            If (Not (Me.DepositosServiciosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' A failed call still raises the event, with Error set. Reading the result
                ' property of the event args in that case is not meaningful.
                RaiseEvent DepositosServiciosCompleted(Me, New DepositosServiciosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://servicios.example/SaldosServicios", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SaldosServicios(ByVal idpos As String, ByVal pin As String) As String
            ' Sends only the two identifying strings and returns the service's string reply.
            Dim results() As Object = Me.Invoke("SaldosServicios", New Object() {idpos, pin})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub SaldosServiciosAsync(ByVal idpos As String, ByVal pin As String)
            Me.SaldosServiciosAsync(idpos, pin, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub SaldosServiciosAsync(ByVal idpos As String, ByVal pin As String, ByVal userState As Object)
            If (Me.SaldosServiciosOperationCompleted Is Nothing) Then
                Me.SaldosServiciosOperationCompleted = AddressOf Me.OnSaldosServiciosOperationCompleted
            End If
            ' Same pattern as the blocking call. A Nothing idpos or pin is sent as given, because
            ' no check is made here.
            Me.InvokeAsync("SaldosServicios", New Object() {idpos, pin}, Me.SaldosServiciosOperationCompleted, userState)
        End Sub
        
        Private Sub OnSaldosServiciosOperationCompleted(ByVal arg As Object)
            If (Not (Me.SaldosServiciosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SaldosServiciosCompleted(Me, New SaldosServiciosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://servicios.example/ConsultaBanco", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultaBanco() As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ConsultaBanco", New Object(-1) {})
            ' CType on the returned object gives a DataSet. If the reply element is empty and the
            ' value is Nothing, the cast yields Nothing rather than throwing, so callers should
            ' test the result before reading Tables.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ConsultaBancoAsync()
            Me.ConsultaBancoAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConsultaBancoAsync(ByVal userState As Object)
            If (Me.ConsultaBancoOperationCompleted Is Nothing) Then
                Me.ConsultaBancoOperationCompleted = AddressOf Me.OnConsultaBancoOperationCompleted
            End If
            ' No parameters are sent. The DataSet reaches handlers through
            ' ConsultaBancoCompletedEventArgs.
            Me.InvokeAsync("ConsultaBanco", New Object(-1) {}, Me.ConsultaBancoOperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultaBancoOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultaBancoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultaBancoCompleted(Me, New ConsultaBancoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://servicios.example/ConsultaCuentas", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultaCuentas(ByVal banco As String) As System.Data.DataSet
            ' The single banco string is the only request parameter, and the reply is cast to a
            ' DataSet in the same way as ConsultaBanco.
            Dim results() As Object = Me.Invoke("ConsultaCuentas", New Object() {banco})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ConsultaCuentasAsync(ByVal banco As String)
            Me.ConsultaCuentasAsync(banco, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConsultaCuentasAsync(ByVal banco As String, ByVal userState As Object)
            If (Me.ConsultaCuentasOperationCompleted Is Nothing) Then
                Me.ConsultaCuentasOperationCompleted = AddressOf Me.OnConsultaCuentasOperationCompleted
            End If
            ' The async form uses the same one-element argument array as the blocking call.
            Me.InvokeAsync("ConsultaCuentas", New Object() {banco}, Me.ConsultaCuentasOperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultaCuentasOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultaCuentasCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultaCuentasCompleted(Me, New ConsultaCuentasCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://servicios.example/ConsultaOperaciones", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultaOperaciones(ByVal IdPOS As String, ByVal fInicial As Date, ByVal FFinal As Date) As System.Data.DataSet
            ' The two Date values are sent as XML dateTime. No check is made here that fInicial
            ' comes before FFinal, so the range is left to the service.
            Dim results() As Object = Me.Invoke("ConsultaOperaciones", New Object() {IdPOS, fInicial, FFinal})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ConsultaOperacionesAsync(ByVal IdPOS As String, ByVal fInicial As Date, ByVal FFinal As Date)
            Me.ConsultaOperacionesAsync(IdPOS, fInicial, FFinal, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConsultaOperacionesAsync(ByVal IdPOS As String, ByVal fInicial As Date, ByVal FFinal As Date, ByVal userState As Object)
            If (Me.ConsultaOperacionesOperationCompleted Is Nothing) Then
                Me.ConsultaOperacionesOperationCompleted = AddressOf Me.OnConsultaOperacionesOperationCompleted
            End If
            ' The async call sends the same three values in the same order as the blocking form.
            Me.InvokeAsync("ConsultaOperaciones", New Object() {IdPOS, fInicial, FFinal}, Me.ConsultaOperacionesOperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultaOperacionesOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultaOperacionesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultaOperacionesCompleted(Me, New ConsultaOperacionesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://servicios.example/ConsultaDespositos", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultaDespositos(ByVal IdPOS As String, ByVal fInicial As Date, ByVal fFinal As Date) As System.Data.DataSet
            ' The operation name string must match the service's operation name exactly, spelling
            ' included. Renaming the literal would make every call fail on the server.
            Dim results() As Object = Me.Invoke("ConsultaDespositos", New Object() {IdPOS, fInicial, fFinal})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ConsultaDespositosAsync(ByVal IdPOS As String, ByVal fInicial As Date, ByVal fFinal As Date)
            Me.ConsultaDespositosAsync(IdPOS, fInicial, fFinal, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConsultaDespositosAsync(ByVal IdPOS As String, ByVal fInicial As Date, ByVal fFinal As Date, ByVal userState As Object)
            If (Me.ConsultaDespositosOperationCompleted Is Nothing) Then
                Me.ConsultaDespositosOperationCompleted = AddressOf Me.OnConsultaDespositosOperationCompleted
            End If
            ' Uses the same literal operation name as the blocking call, so the two must be
            ' changed together.
            Me.InvokeAsync("ConsultaDespositos", New Object() {IdPOS, fInicial, fFinal}, Me.ConsultaDespositosOperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultaDespositosOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultaDespositosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised with ConsultaDespositosCompletedEventArgs, which carries the DataSet
                ' result along with any error and the caller's userState.
                RaiseEvent ConsultaDespositosCompleted(Me, New ConsultaDespositosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://servicios.example/Servicios", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Servicios() As System.Data.DataSet
            ' Takes no input and casts the reply to a DataSet, so a Nothing reply reaches the
            ' caller as Nothing.
            Dim results() As Object = Me.Invoke("Servicios", New Object(-1) {})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ServiciosAsync()
            Me.ServiciosAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ServiciosAsync(ByVal userState As Object)
            If (Me.ServiciosOperationCompleted Is Nothing) Then
                Me.ServiciosOperationCompleted = AddressOf Me.OnServiciosOperationCompleted
            End If
            ' Starts the request without blocking. The result arrives only through
            ' ServiciosCompleted.
            Me.InvokeAsync("Servicios", New Object(-1) {}, Me.ServiciosOperationCompleted, userState)
        End Sub
        
        Private Sub OnServiciosOperationCompleted(ByVal arg As Object)
            If (Not (Me.ServiciosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ServiciosCompleted(Me, New ServiciosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://servicios.example/SKUServicios", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SKUServicios(ByVal servicio As String) As String
            ' Sends one string and returns the string the service replies with.
            Dim results() As Object = Me.Invoke("SKUServicios", New Object() {servicio})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub SKUServiciosAsync(ByVal servicio As String)
            Me.SKUServiciosAsync(servicio, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub SKUServiciosAsync(ByVal servicio As String, ByVal userState As Object)
            If (Me.SKUServiciosOperationCompleted Is Nothing) Then
                Me.SKUServiciosOperationCompleted = AddressOf Me.OnSKUServiciosOperationCompleted
            End If
            ' The cached delegate and the caller's userState go to the base class unchanged.
            Me.InvokeAsync("SKUServicios", New Object() {servicio}, Me.SKUServiciosOperationCompleted, userState)
        End Sub
        
        Private Sub OnSKUServiciosOperationCompleted(ByVal arg As Object)
            If (Not (Me.SKUServiciosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SKUServiciosCompleted(Me, New SKUServiciosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://servicios.example/TraeSiguiente", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TraeSiguiente(ByVal dato As String) As Integer
            ' Unlike the other operations, the reply is converted to Integer. In Visual Basic,
            ' CType of a Nothing object to Integer gives 0, so an empty reply reads as 0 instead
            ' of raising an error. A value that cannot be converted throws InvalidCastException.
            Dim results() As Object = Me.Invoke("TraeSiguiente", New Object() {dato})
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub TraeSiguienteAsync(ByVal dato As String)
            Me.TraeSiguienteAsync(dato, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub TraeSiguienteAsync(ByVal dato As String, ByVal userState As Object)
            If (Me.TraeSiguienteOperationCompleted Is Nothing) Then
                Me.TraeSiguienteOperationCompleted = AddressOf Me.OnTraeSiguienteOperationCompleted
            End If
            ' The Integer result reaches handlers through TraeSiguienteCompletedEventArgs, which
            ' applies its own conversion.
            Me.InvokeAsync("TraeSiguiente", New Object() {dato}, Me.TraeSiguienteOperationCompleted, userState)
        End Sub
        
        Private Sub OnTraeSiguienteOperationCompleted(ByVal arg As Object)
            If (Not (Me.TraeSiguienteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TraeSiguienteCompleted(Me, New TraeSiguienteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://servicios.example/Mensajes", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Mensajes() As String
            ' The service's string reply is returned without any conversion.
            Dim results() As Object = Me.Invoke("Mensajes", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub MensajesAsync()
            Me.MensajesAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub MensajesAsync(ByVal userState As Object)
            If (Me.MensajesOperationCompleted Is Nothing) Then
                Me.MensajesOperationCompleted = AddressOf Me.OnMensajesOperationCompleted
            End If
            ' Starts the request without blocking. If no MensajesCompleted handler is attached,
            ' the reply is dropped.
            Me.InvokeAsync("Mensajes", New Object(-1) {}, Me.MensajesOperationCompleted, userState)
        End Sub
        
        Private Sub OnMensajesOperationCompleted(ByVal arg As Object)
            If (Not (Me.MensajesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent MensajesCompleted(Me, New MensajesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://servicios.example/Avisos", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Avisos() As String
            ' Same shape as Mensajes: no parameters, and the reply is read as a string from index
            ' zero.
            Dim results() As Object = Me.Invoke("Avisos", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub AvisosAsync()
            Me.AvisosAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub AvisosAsync(ByVal userState As Object)
            If (Me.AvisosOperationCompleted Is Nothing) Then
                Me.AvisosOperationCompleted = AddressOf Me.OnAvisosOperationCompleted
            End If
            ' Uses the delegate cached in AvisosOperationCompleted, which is created on the first
            ' call.
            Me.InvokeAsync("Avisos", New Object(-1) {}, Me.AvisosOperationCompleted, userState)
        End Sub
        
        Private Sub OnAvisosOperationCompleted(ByVal arg As Object)
            If (Not (Me.AvisosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AvisosCompleted(Me, New AvisosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://servicios.example/URLdeServicio", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function URLdeServicio() As String
            ' Returns the string the service reports. This method does not assign it to Url, so
            ' the proxy keeps its current endpoint unless the caller assigns the value.
            Dim results() As Object = Me.Invoke("URLdeServicio", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub URLdeServicioAsync()
            Me.URLdeServicioAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub URLdeServicioAsync(ByVal userState As Object)
            If (Me.URLdeServicioOperationCompleted Is Nothing) Then
                Me.URLdeServicioOperationCompleted = AddressOf Me.OnURLdeServicioOperationCompleted
            End If
            ' Starts the request without blocking. The reported string arrives only through
            ' URLdeServicioCompleted.
            Me.InvokeAsync("URLdeServicio", New Object(-1) {}, Me.URLdeServicioOperationCompleted, userState)
        End Sub
        
        Private Sub OnURLdeServicioOperationCompleted(ByVal arg As Object)
            If (Not (Me.URLdeServicioCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent URLdeServicioCompleted(Me, New URLdeServicioCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Forwards to the base class, which cancels the pending async call started with this
            ' same userState. For that to work, callers must pass distinct state objects to the
            ' async overloads.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an endpoint counts as local for the credential rule. Both the
        ''' constructor and the Url setter depend on it.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing and String.Empty return False before a Uri is built, so an unset URL never
            ' counts as local.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL makes the Uri constructor throw UriFormatException. That
            ' exception reaches the constructor or the Url setter that called this function.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
