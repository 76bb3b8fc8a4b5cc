Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Tae
    
    ''' <summary>
    ''' SOAP client for the TiempoAireSoap binding. Each operation appears in three forms: a
    ''' blocking method that returns the result, a pair of Async overloads, and a Completed event
    ''' raised through a private callback. The Url and UseDefaultCredentials properties are shadowed
    ''' so that switching between local and remote endpoints can keep credentials in step.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="TiempoAireSoap", [Namespace]:="http://ws.recargas.example/")>  _
    Public Class TiempoAire
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' There is one callback field per operation, filled lazily by the matching Async method
        ''' and then kept for the life of the client.
        ''' </summary>
        Private HelloWorldOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The delegate stays Nothing for a client that only ever calls the blocking
        ''' RecargaTiempoAire. It is filled by the eleven-parameter RecargaTiempoAireAsync, which is
        ''' the overload that takes a userState.
        ''' </summary>
        Private RecargaTiempoAireOperationCompleted As System.Threading.SendOrPostCallback
        
        Private VersionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private OperadoresOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The delegate is filled by the two-parameter MontosRecargasAsync, the overload taking
        ''' operador and userState, and is not read by the blocking MontosRecargas.
        ''' </summary>
        Private MontosRecargasOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultaSaldoTOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultaSaldoOOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultaSaldoSysOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultaSaldoOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The delegate is filled only by the sixteen-parameter AltaPDVAsync, the overload taking
        ''' all fifteen values plus userState.
        ''' </summary>
        Private AltaPDVOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' RepDepositos and RepDeposito each keep their own delegate, so completions of the two
        ''' operations never share a callback even though their argument lists are close.
        ''' </summary>
        Private RepDepositosOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The delegate is filled by the nine-parameter RepDepositoAsync, the overload taking the
        ''' eight values plus userState.
        ''' </summary>
        Private RepDepositoOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The completion for TraeSiguiente, which returns an Integer, is delivered through this
        ''' delegate to OnTraeSiguienteOperationCompleted.
        ''' </summary>
        Private TraeSiguienteOperationCompleted As System.Threading.SendOrPostCallback
        
        Private VerificaIDOperationCompleted As System.Threading.SendOrPostCallback
        
        Private VerificaIDPOSOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The delegate is filled by the four-parameter RecuperaDatosDeIDPOSAsync, the overload
        ''' taking IDPOS, Pin, Correo and userState.
        ''' </summary>
        Private RecuperaDatosDeIDPOSOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultaCtaBancoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultaBancoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultaCuentasOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' ConsultaRecargas and ConsultaDespositos have the same parameter list but separate
        ''' delegates and events. A handler on one never sees the other's result.
        ''' </summary>
        Private ConsultaRecargasOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The delegate is filled by the four-parameter ConsultaDespositosAsync, the overload
        ''' taking IdPOS, fInicial, FFinal and userState.
        ''' </summary>
        Private ConsultaDespositosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private MensajesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AvisosOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The delegate is filled by URLdeServicioAsync(userState). Its completion only reports the
        ''' address and does not change this client's Url.
        ''' </summary>
        Private URLdeServicioOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This field is declared last of the callback fields, and PruebasAsync(Numero, userState)
        ''' fills it the same way as the others.
        ''' </summary>
        Private PruebasOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This flag is False only while default credentials were switched on automatically for a
        ''' local URL. Once it is True, the Url setter leaves credentials alone.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' No request is sent while the client is built. The first traffic happens when an
        ''' operation method or its Async form is called, and it goes to whatever Url holds at that
        ''' moment, so a caller may change Url before the first call.
        ''' </summary>
        Public Sub New()
            ' The base constructor runs first, so the shadowed Url and UseDefaultCredentials
            ' setters used below act on a fully initialized SoapHttpClientProtocol.
            MyBase.New
            ' The endpoint is read from the application settings each time a client is built.
            ' Changing the setting moves later clients without changing this class.
            Me.Url = My.MySettings.Default.TiempoAire_Tae_Servicios
            ' The decision rests only on the configured URL text. A localhost URL on port 8080
            ' counts as local because 8080 is at least 1024. A localhost URL with no port gives
            ' false, because it falls back to the scheme's default port of 80 or 443.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This assignment goes through the shadowed UseDefaultCredentials setter, which
                ' sets the explicit flag to True. The statement after it puts the flag back to
                ' False, so the order matters. With the two lines swapped, the flag would stay
                ' True and the Url setter could never clear these credentials.
                Me.UseDefaultCredentials = true
                ' Default credentials are switched on here but not marked as explicit. A later
                ' change of Url to a non-local address can therefore switch them off again through
                ' the Url setter.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local start marks the setting as explicit. From then on the Url setter
                ' never touches UseDefaultCredentials, whatever URLs are assigned later.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows hides the base property rather than overriding it. The credential rule below
        ''' runs only when the client is reached through a variable typed TiempoAire. Code that
        ''' holds it as SoapHttpClientProtocol writes the base Url directly and skips the check.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' Reading has no side effects. The value is whatever the constructor or the last
                ' assignment stored.
                Return MyBase.Url
            End Get
            Set
                ' The old URL in MyBase.Url is tested before the new value is stored. Swapping
                ' these steps would test the new URL twice, and the credentials would never be
                ' cleared. Default credentials are dropped only when all three hold: the client
                ' moves from a local URL to a non-local one, and no caller has ever assigned
                ' UseDefaultCredentials. Credentials switched on for a localhost endpoint are
                ' therefore not carried to a remote host.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' The base property is written here, not Me.UseDefaultCredentials, so the
                    ' explicit flag stays False. Example: a client built on localhost port 8080
                    ' and later given a remote host has its credentials cleared at this line.
                    ' Moving from localhost port 8080 to localhost port 9090 leaves them on,
                    ' because the third test fails.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The value is stored last, so it becomes the old URL that the next assignment
                ' tests. AndAlso stops at the first false test, so the new value is parsed only
                ' when the old URL is local and the flag is False. Only in that case can a parse
                ' exception stop this line and keep the previous URL.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' This property is shadowed like Url. Only assignments made through a TiempoAire reference
        ''' update the explicit flag, and assignments through a base-typed reference leave it as it
        ''' was.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' The getter returns the base value, which the constructor or the Url setter may
                ' have changed without going through this property.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Assigning False marks the setting as explicit just as True does. After either
                ' value, later Url changes leave credentials alone, so a caller can fix the
                ' setting for good by assigning it once.
                MyBase.UseDefaultCredentials = value
                ' Every assignment marks the setting as explicit, even one that repeats the
                ' current value. After that, no change of Url can reset it.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each Completed event is raised only when at least one handler is attached at the moment
        ''' the call finishes. Attaching a handler after the call ends does not deliver the earlier
        ''' result.
        ''' </summary>
        Public Event HelloWorldCompleted As HelloWorldCompletedEventHandler
        
        ''' <summary>
        ''' Handlers receive RecargaTiempoAireCompletedEventArgs built from the finished call. A
        ''' SOAP fault or transport error is passed to that args object's constructor rather than
        ''' thrown to the code that started the call.
        ''' </summary>
        Public Event RecargaTiempoAireCompleted As RecargaTiempoAireCompletedEventHandler
        
        ''' <summary>
        ''' This event is raised from OnVersionOperationCompleted, on the synchronization context
        ''' that was current when VersionAsync was called.
        ''' </summary>
        Public Event VersionCompleted As VersionCompletedEventHandler
        
        ''' <summary>
        ''' Handlers receive the Operadores result wrapped in OperadoresCompletedEventArgs, together
        ''' with the same error, cancel and state values InvokeAsync reported.
        ''' </summary>
        Public Event OperadoresCompleted As OperadoresCompletedEventHandler
        
        Public Event MontosRecargasCompleted As MontosRecargasCompletedEventHandler
        
        ''' <summary>
        ''' ConsultaSaldoT, ConsultaSaldoO, ConsultaSaldoSys and ConsultaSaldo each raise their own
        ''' event. A handler attached to one of them does not hear the others.
        ''' </summary>
        Public Event ConsultaSaldoTCompleted As ConsultaSaldoTCompletedEventHandler
        
        Public Event ConsultaSaldoOCompleted As ConsultaSaldoOCompletedEventHandler
        
        Public Event ConsultaSaldoSysCompleted As ConsultaSaldoSysCompletedEventHandler
        
        Public Event ConsultaSaldoCompleted As ConsultaSaldoCompletedEventHandler
        
        ''' <summary>
        ''' This event is raised once per finished AltaPDVAsync call, cancelled or failed calls
        ''' included, as long as a handler is attached.
        ''' </summary>
        Public Event AltaPDVCompleted As AltaPDVCompletedEventHandler
        
        ''' <summary>
        ''' Handlers for RepDepositosCompleted and RepDepositoCompleted are separate, so code that
        ''' uses both operations must attach to both events.
        ''' </summary>
        Public Event RepDepositosCompleted As RepDepositosCompletedEventHandler
        
        Public Event RepDepositoCompleted As RepDepositoCompletedEventHandler
        
        ''' <summary>
        ''' The args carry the boxed Integer result of TraeSiguiente, along with the error, cancel
        ''' and state values.
        ''' </summary>
        Public Event TraeSiguienteCompleted As TraeSiguienteCompletedEventHandler
        
        Public Event VerificaIDCompleted As VerificaIDCompletedEventHandler
        
        Public Event VerificaIDPOSCompleted As VerificaIDPOSCompletedEventHandler
        
        Public Event RecuperaDatosDeIDPOSCompleted As RecuperaDatosDeIDPOSCompletedEventHandler
        
        Public Event ConsultaCtaBancoCompleted As ConsultaCtaBancoCompletedEventHandler
        
        Public Event ConsultaBancoCompleted As ConsultaBancoCompletedEventHandler
        
        Public Event ConsultaCuentasCompleted As ConsultaCuentasCompletedEventHandler
        
        ''' <summary>
        ''' This event fires on the context where ConsultaRecargasAsync was called. On a UI thread,
        ''' its handler can bind the returned DataSet to a grid without marshalling.
        ''' </summary>
        Public Event ConsultaRecargasCompleted As ConsultaRecargasCompletedEventHandler
        
        Public Event ConsultaDespositosCompleted As ConsultaDespositosCompletedEventHandler
        
        Public Event MensajesCompleted As MensajesCompletedEventHandler
        
        Public Event AvisosCompleted As AvisosCompletedEventHandler
        
        ''' <summary>
        ''' Handlers receive the address text the server reported. Attaching here does not change
        ''' which endpoint later calls use.
        ''' </summary>
        Public Event URLdeServicioCompleted As URLdeServicioCompletedEventHandler
        
        ''' <summary>
        ''' This is the last operation event. It is raised by OnPruebasOperationCompleted in the
        ''' same way as all the others.
        ''' </summary>
        Public Event PruebasCompleted As PruebasCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal wrapped style: the request element takes the method name in the service
        ''' namespace, and each parameter name becomes a child element name. Renaming a parameter or
        ''' changing its type therefore changes the message the server receives, even though Visual
        ''' Basic callers are unaffected. The same holds for every operation below.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/HelloWorld", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HelloWorld() As String
            ' New Object(-1) {} is an empty array, so the request element carries no children.
            ' Operations without parameters all pass it.
            Dim results() As Object = Me.Invoke("HelloWorld", New Object(-1) {})
            ' results holds exactly one element, the return value of the operation. A String
            ' result may be Nothing, so callers should test for it before use.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The parameterless form forwards to the overload below, with Nothing as the userState.
        ''' </summary>
        Public Overloads Sub HelloWorldAsync()
            ' The overload without a state passes Nothing as userState. Calls started this way
            ' cannot be singled out by CancelAsync with a specific state object.
            Me.HelloWorldAsync(Nothing)
        End Sub
        
        Public Overloads Sub HelloWorldAsync(ByVal userState As Object)
            ' The callback delegate is created on the first call and reused for every later call
            ' of this operation. All concurrent calls of one operation share it and are told apart
            ' only by userState.
            If (Me.HelloWorldOperationCompleted Is Nothing) Then
                ' AddressOf Me binds the delegate to this client instance. Completions of this
                ' client's calls therefore raise this client's events only, even when several
                ' TiempoAire objects exist.
                Me.HelloWorldOperationCompleted = AddressOf Me.OnHelloWorldOperationCompleted
            End If
            ' InvokeAsync follows the event-based asynchronous pattern. The callback is posted to
            ' the synchronization context that is current when the call starts. A call started on
            ' a Windows Forms UI thread therefore raises its Completed event on that thread, and
            ' handlers may touch controls directly.
            Me.InvokeAsync("HelloWorld", New Object(-1) {}, Me.HelloWorldOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' This method is private and is reached only through the delegate that HelloWorldAsync
        ''' stores. No other code in the class calls it.
        ''' </summary>
        Private Sub OnHelloWorldOperationCompleted(ByVal arg As Object)
            ' When no handler is attached, the completion is discarded, including
            ' invokeArgs.Error. A failed asynchronous call then leaves no trace. The same holds
            ' for every On...OperationCompleted method in this class.
            If (Not (Me.HelloWorldCompletedEvent) Is Nothing) Then
                ' InvokeAsync hands its callback an InvokeCompletedEventArgs. The results, error,
                ' cancel flag and state are copied into the operation's own event arguments.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Me is passed as the sender, so a single handler attached to several clients can
                ' tell which client finished.
                RaiseEvent HelloWorldCompleted(Me, New HelloWorldCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/RecargaTiempoAire", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RecargaTiempoAire(ByVal IDPOS As String, ByVal pin As String, ByVal operador As String, ByVal Monto As Double, ByVal Numero As String, ByVal usuario As String, ByVal usufecha As Date, ByVal usuhora As String, ByVal venta As Integer, ByVal xmldepeticion As String) As String
            ' Invoke maps the array to the method's parameters by position. The order must match
            ' the signature exactly, and misplacing one value sends it under another element's
            ' name. usufecha is sent as an XML dateTime, while usuhora travels as plain text.
            ' xmldepeticion is a string, so any XML it holds is escaped as text rather than nested
            ' as elements.
            Dim results() As Object = Me.Invoke("RecargaTiempoAire", New Object() {IDPOS, pin, operador, Monto, Numero, usuario, usufecha, usuhora, venta, xmldepeticion})
            ' The reply text is returned as received. The method does not parse it, and a reply
            ' that reports a refused recharge does not become an exception here. Only a SOAP fault
            ' or a transport failure makes Invoke throw, so callers must inspect the string
            ' themselves.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' This overload forwards all ten values unchanged and adds Nothing as the userState for
        ''' the eleven-parameter overload below.
        ''' </summary>
        Public Overloads Sub RecargaTiempoAireAsync(ByVal IDPOS As String, ByVal pin As String, ByVal operador As String, ByVal Monto As Double, ByVal Numero As String, ByVal usuario As String, ByVal usufecha As Date, ByVal usuhora As String, ByVal venta As Integer, ByVal xmldepeticion As String)
            Me.RecargaTiempoAireAsync(IDPOS, pin, operador, Monto, Numero, usuario, usufecha, usuhora, venta, xmldepeticion, Nothing)
        End Sub
        
        ''' <summary>
        ''' The method starts the recharge request and returns at once. The outcome arrives only
        ''' through RecargaTiempoAireCompleted, so a caller that attached no handler never learns
        ''' it.
        ''' </summary>
        Public Overloads Sub RecargaTiempoAireAsync(ByVal IDPOS As String, ByVal pin As String, ByVal operador As String, ByVal Monto As Double, ByVal Numero As String, ByVal usuario As String, ByVal usufecha As Date, ByVal usuhora As String, ByVal venta As Integer, ByVal xmldepeticion As String, ByVal userState As Object)
            ' The test and the assignment are not locked. Two threads starting the first call
            ' together may each create a delegate. Either one works, because both point at the
            ' same method on the same client.
            If (Me.RecargaTiempoAireOperationCompleted Is Nothing) Then
                Me.RecargaTiempoAireOperationCompleted = AddressOf Me.OnRecargaTiempoAireOperationCompleted
            End If
            ' These are the same ten values in the same order as in the synchronous call. Both
            ' arrays must be kept in step when the signature changes.
            Me.InvokeAsync("RecargaTiempoAire", New Object() {IDPOS, pin, operador, Monto, Numero, usuario, usufecha, usuhora, venta, xmldepeticion}, Me.RecargaTiempoAireOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' This method runs once for each finished RecargaTiempoAireAsync call. Its arg is the
        ''' InvokeCompletedEventArgs that InvokeAsync built for that call.
        ''' </summary>
        Private Sub OnRecargaTiempoAireOperationCompleted(ByVal arg As Object)
            ' RecargaTiempoAireCompletedEvent is the hidden delegate field Visual Basic declares
            ' for the event, and it is Nothing when no handler is attached. RaiseEvent would do
            ' nothing in that case, so this test only saves the cast and the new args object.
            If (Not (Me.RecargaTiempoAireCompletedEvent) Is Nothing) Then
                ' The cast holds for every call here, because InvokeAsync is the only source of
                ' this callback's argument.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Attached handlers run one after another inside this call. If one throws, the
                ' handlers after it are skipped.
                RaiseEvent RecargaTiempoAireCompleted(Me, New RecargaTiempoAireCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/Version", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Version() As String
            Dim results() As Object = Me.Invoke("Version", New Object(-1) {})
            ' The version text is passed through unchanged. Any parsing or comparison of it is
            ' left to the caller.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub VersionAsync()
            ' This overload forwards with Nothing as the userState, so the call can only be
            ' matched by CancelAsync(Nothing).
            Me.VersionAsync(Nothing)
        End Sub
        
        Public Overloads Sub VersionAsync(ByVal userState As Object)
            ' The delegate is created on the first VersionAsync call and reused for every later
            ' one.
            If (Me.VersionOperationCompleted Is Nothing) Then
                Me.VersionOperationCompleted = AddressOf Me.OnVersionOperationCompleted
            End If
            ' The empty array matches the parameterless Version. Adding a parameter means changing
            ' this array and the one in Version together.
            Me.InvokeAsync("Version", New Object(-1) {}, Me.VersionOperationCompleted, userState)
        End Sub
        
        Private Sub OnVersionOperationCompleted(ByVal arg As Object)
            ' VersionCompletedEvent is the hidden delegate field behind VersionCompleted. It is
            ' read at completion time, when the callback runs.
            If (Not (Me.VersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The new args object is handed straight to the handlers. Nothing is cached, so a
                ' handler that needs the result later must keep it itself.
                RaiseEvent VersionCompleted(Me, New VersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/Operadores", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Operadores() As System.Data.DataSet
            ' The DataSet is rebuilt from the schema and rows in the response, so each call yields
            ' a new object. No operation in this class takes a DataSet, so edits a caller makes to
            ' it stay local.
            Dim results() As Object = Me.Invoke("Operadores", New Object(-1) {})
            ' The DataSet carries whatever tables and columns the server's response schema
            ' describes. Nothing here is typed, so a column rename on the server surfaces only
            ' when a caller reads the missing column.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub OperadoresAsync()
            ' The call forwards with Nothing as the userState.
            Me.OperadoresAsync(Nothing)
        End Sub
        
        Public Overloads Sub OperadoresAsync(ByVal userState As Object)
            ' This is the same lazy creation as in the other Async methods. The delegate belongs
            ' to the operation, not to a single call.
            If (Me.OperadoresOperationCompleted Is Nothing) Then
                Me.OperadoresOperationCompleted = AddressOf Me.OnOperadoresOperationCompleted
            End If
            ' Operadores takes no parameters, so the request array is empty here as it is in the
            ' blocking method.
            Me.InvokeAsync("Operadores", New Object(-1) {}, Me.OperadoresOperationCompleted, userState)
        End Sub
        
        Private Sub OnOperadoresOperationCompleted(ByVal arg As Object)
            ' The test reads the event's hidden delegate field. With no handler attached, the
            ' finished Operadores call is dropped.
            If (Not (Me.OperadoresCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The returned DataSet reaches handlers inside OperadoresCompletedEventArgs, built
                ' from the same Results array the blocking call would read.
                RaiseEvent OperadoresCompleted(Me, New OperadoresCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/MontosRecargas", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MontosRecargas(ByVal operador As String) As String
            ' operador is the only value and is sent as text under the element operador. An
            ' operador of Nothing is passed to Invoke as is.
            Dim results() As Object = Me.Invoke("MontosRecargas", New Object() {operador})
            ' The amounts come back as one String in whatever layout the server chose, not as a
            ' list or a DataSet.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub MontosRecargasAsync(ByVal operador As String)
            ' This overload adds Nothing as the userState and calls the two-parameter overload.
            Me.MontosRecargasAsync(operador, Nothing)
        End Sub
        
        Public Overloads Sub MontosRecargasAsync(ByVal operador As String, ByVal userState As Object)
            ' The delegate is created on the first MontosRecargasAsync call and shared by all
            ' later ones.
            If (Me.MontosRecargasOperationCompleted Is Nothing) Then
                Me.MontosRecargasOperationCompleted = AddressOf Me.OnMontosRecargasOperationCompleted
            End If
            ' The one-element array must match the blocking MontosRecargas call, with the same
            ' value in the same position.
            Me.InvokeAsync("MontosRecargas", New Object() {operador}, Me.MontosRecargasOperationCompleted, userState)
        End Sub
        
        Private Sub OnMontosRecargasOperationCompleted(ByVal arg As Object)
            ' The check uses the hidden field behind MontosRecargasCompleted. If no handler is
            ' attached, the reply is discarded.
            If (Not (Me.MontosRecargasCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The handler receives the String result inside MontosRecargasCompletedEventArgs.
                RaiseEvent MontosRecargasCompleted(Me, New MontosRecargasCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/ConsultaSaldoT", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultaSaldoT() As String
            ' Unlike ConsultaSaldo, this operation sends no idpos or pin. The request body is the
            ' same for every caller that uses this endpoint.
            Dim results() As Object = Me.Invoke("ConsultaSaldoT", New Object(-1) {})
            ' The balance is returned as text. Any conversion to a number is left to the caller,
            ' and that conversion depends on the caller's culture settings.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ConsultaSaldoTAsync()
            ' This overload forwards with Nothing as the userState.
            Me.ConsultaSaldoTAsync(Nothing)
        End Sub
        
        Public Overloads Sub ConsultaSaldoTAsync(ByVal userState As Object)
            ' The delegate is filled once per client and reused for every ConsultaSaldoTAsync
            ' call.
            If (Me.ConsultaSaldoTOperationCompleted Is Nothing) Then
                Me.ConsultaSaldoTOperationCompleted = AddressOf Me.OnConsultaSaldoTOperationCompleted
            End If
            ' The parameter array is empty, like the one in ConsultaSaldoT.
            Me.InvokeAsync("ConsultaSaldoT", New Object(-1) {}, Me.ConsultaSaldoTOperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultaSaldoTOperationCompleted(ByVal arg As Object)
            ' If ConsultaSaldoTCompleted has no handler, the result of the call is lost.
            If (Not (Me.ConsultaSaldoTCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The args are built from the four values InvokeAsync reported and raised with
                ' this client as the sender.
                RaiseEvent ConsultaSaldoTCompleted(Me, New ConsultaSaldoTCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/ConsultaSaldoO", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultaSaldoO() As String
            ' This operation also takes no parameters and differs from ConsultaSaldoT only in the
            ' action and element names. A request meant for one goes to the other if only the name
            ' string here is changed.
            Dim results() As Object = Me.Invoke("ConsultaSaldoO", New Object(-1) {})
            ' The reply String is returned unchanged.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ConsultaSaldoOAsync()
            ' This overload forwards with Nothing as the userState.
            Me.ConsultaSaldoOAsync(Nothing)
        End Sub
        
        Public Overloads Sub ConsultaSaldoOAsync(ByVal userState As Object)
            ' The delegate is created on the first call of this operation only.
            If (Me.ConsultaSaldoOOperationCompleted Is Nothing) Then
                Me.ConsultaSaldoOOperationCompleted = AddressOf Me.OnConsultaSaldoOOperationCompleted
            End If
            ' The empty array keeps the request element without children.
            Me.InvokeAsync("ConsultaSaldoO", New Object(-1) {}, Me.ConsultaSaldoOOperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultaSaldoOOperationCompleted(ByVal arg As Object)
            ' A completion arriving with no handler attached is not queued for later.
            If (Not (Me.ConsultaSaldoOCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive ConsultaSaldoOCompletedEventArgs built from the results, error,
                ' cancel flag and state.
                RaiseEvent ConsultaSaldoOCompleted(Me, New ConsultaSaldoOCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/ConsultaSaldoSys", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultaSaldoSys(ByVal sXML As String) As String
            ' sXML is a single string. The serializer escapes markup inside it, so a value such as
            ' <a/> is written as &lt;a/&gt; and the server receives it as text, not as nested
            ' elements.
            Dim results() As Object = Me.Invoke("ConsultaSaldoSys", New Object() {sXML})
            ' The reply is a String, so any XML the server puts in it arrives as text that the
            ' caller must load and parse itself.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ConsultaSaldoSysAsync(ByVal sXML As String)
            ' This overload forwards sXML with Nothing as the userState.
            Me.ConsultaSaldoSysAsync(sXML, Nothing)
        End Sub
        
        Public Overloads Sub ConsultaSaldoSysAsync(ByVal sXML As String, ByVal userState As Object)
            ' The delegate is created lazily and is shared by concurrent ConsultaSaldoSysAsync
            ' calls.
            If (Me.ConsultaSaldoSysOperationCompleted Is Nothing) Then
                Me.ConsultaSaldoSysOperationCompleted = AddressOf Me.OnConsultaSaldoSysOperationCompleted
            End If
            ' sXML is the single element of the array, matching the blocking call.
            Me.InvokeAsync("ConsultaSaldoSys", New Object() {sXML}, Me.ConsultaSaldoSysOperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultaSaldoSysOperationCompleted(ByVal arg As Object)
            ' The test reads the hidden event field. With no handler attached, the finished call
            ' is dropped silently.
            If (Not (Me.ConsultaSaldoSysCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The args carry the String reply together with any captured error.
                RaiseEvent ConsultaSaldoSysCompleted(Me, New ConsultaSaldoSysCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/ConsultaSaldo", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultaSaldo(ByVal idpos As String, ByVal pin As Integer) As String
            ' pin is an Integer in this operation, while RecargaTiempoAire and RepDepositos take
            ' it as a String. A pin such as 0123 reaches this operation as 123, because an Integer
            ' cannot hold the leading zero.
            Dim results() As Object = Me.Invoke("ConsultaSaldo", New Object() {idpos, pin})
            ' The balance comes back as text, unchanged.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ConsultaSaldoAsync(ByVal idpos As String, ByVal pin As Integer)
            ' This overload forwards both values with Nothing as the userState.
            Me.ConsultaSaldoAsync(idpos, pin, Nothing)
        End Sub
        
        Public Overloads Sub ConsultaSaldoAsync(ByVal idpos As String, ByVal pin As Integer, ByVal userState As Object)
            ' The delegate is filled on the first ConsultaSaldoAsync call.
            If (Me.ConsultaSaldoOperationCompleted Is Nothing) Then
                Me.ConsultaSaldoOperationCompleted = AddressOf Me.OnConsultaSaldoOperationCompleted
            End If
            ' The array holds idpos first and then pin, in the order the signature declares them.
            Me.InvokeAsync("ConsultaSaldo", New Object() {idpos, pin}, Me.ConsultaSaldoOperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultaSaldoOperationCompleted(ByVal arg As Object)
            ' The check is made when the call finishes, not when it starts.
            If (Not (Me.ConsultaSaldoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The String result reaches handlers inside ConsultaSaldoCompletedEventArgs.
                RaiseEvent ConsultaSaldoCompleted(Me, New ConsultaSaldoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/AltaPDV", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AltaPDV(ByVal IDPOS As String, ByVal pin As Integer, ByVal nombre As String, ByVal direccion As String, ByVal ciudad As String, ByVal estado As String, ByVal telefono As String, ByVal correo As String, ByVal cadena As String, ByVal giro As String, ByVal negocio As String, ByVal enviarPublicidad As Integer, ByVal celular As String, ByVal notificacion As Integer, ByVal montonotificacion As Double) As String
            ' The fifteen values go in signature order. enviarPublicidad and notificacion are
            ' Integers, so the server receives numbers rather than true or false.
            ' montonotificacion is a Double.
            Dim results() As Object = Me.Invoke("AltaPDV", New Object() {IDPOS, pin, nombre, direccion, ciudad, estado, telefono, correo, cadena, giro, negocio, enviarPublicidad, celular, notificacion, montonotificacion})
            ' The server's answer to the registration is returned as text. Nothing here checks it
            ' or turns it into an exception.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub AltaPDVAsync(ByVal IDPOS As String, ByVal pin As Integer, ByVal nombre As String, ByVal direccion As String, ByVal ciudad As String, ByVal estado As String, ByVal telefono As String, ByVal correo As String, ByVal cadena As String, ByVal giro As String, ByVal negocio As String, ByVal enviarPublicidad As Integer, ByVal celular As String, ByVal notificacion As Integer, ByVal montonotificacion As Double)
            ' This overload forwards all fifteen values and adds Nothing as the sixteenth
            ' argument.
            Me.AltaPDVAsync(IDPOS, pin, nombre, direccion, ciudad, estado, telefono, correo, cadena, giro, negocio, enviarPublicidad, celular, notificacion, montonotificacion, Nothing)
        End Sub
        
        Public Overloads Sub AltaPDVAsync(ByVal IDPOS As String, ByVal pin As Integer, ByVal nombre As String, ByVal direccion As String, ByVal ciudad As String, ByVal estado As String, ByVal telefono As String, ByVal correo As String, ByVal cadena As String, ByVal giro As String, ByVal negocio As String, ByVal enviarPublicidad As Integer, ByVal celular As String, ByVal notificacion As Integer, ByVal montonotificacion As Double, ByVal userState As Object)
            ' The delegate is created once and reused for every later AltaPDVAsync call.
            If (Me.AltaPDVOperationCompleted Is Nothing) Then
                Me.AltaPDVOperationCompleted = AddressOf Me.OnAltaPDVOperationCompleted
            End If
            ' This array must list the same fifteen values as AltaPDV. With this many String
            ' parameters side by side, swapping two of them still compiles and shows up only as
            ' wrong data on the server.
            Me.InvokeAsync("AltaPDV", New Object() {IDPOS, pin, nombre, direccion, ciudad, estado, telefono, correo, cadena, giro, negocio, enviarPublicidad, celular, notificacion, montonotificacion}, Me.AltaPDVOperationCompleted, userState)
        End Sub
        
        Private Sub OnAltaPDVOperationCompleted(ByVal arg As Object)
            ' If AltaPDVCompleted has no handler, the registration result, including any error, is
            ' not reported.
            If (Not (Me.AltaPDVCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive AltaPDVCompletedEventArgs built from the InvokeAsync results.
                RaiseEvent AltaPDVCompleted(Me, New AltaPDVCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/RepDepositos", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RepDepositos(ByVal idpos As String, ByVal pin As String, ByVal monto As Double, ByVal banco As String, ByVal referencia As String, ByVal mensaje As String, ByVal f_operacion As Date) As String
            ' The seven values follow the signature order. monto is a Double, so amounts are sent
            ' in binary floating point and not as an exact decimal.
            Dim results() As Object = Me.Invoke("RepDepositos", New Object() {idpos, pin, monto, banco, referencia, mensaje, f_operacion})
            ' The reply is returned as text. This method does not confirm that the deposit was
            ' recorded.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub RepDepositosAsync(ByVal idpos As String, ByVal pin As String, ByVal monto As Double, ByVal banco As String, ByVal referencia As String, ByVal mensaje As String, ByVal f_operacion As Date)
            ' This overload forwards the seven values with Nothing as the userState.
            Me.RepDepositosAsync(idpos, pin, monto, banco, referencia, mensaje, f_operacion, Nothing)
        End Sub
        
        Public Overloads Sub RepDepositosAsync(ByVal idpos As String, ByVal pin As String, ByVal monto As Double, ByVal banco As String, ByVal referencia As String, ByVal mensaje As String, ByVal f_operacion As Date, ByVal userState As Object)
            ' The delegate is created on the first RepDepositosAsync call.
            If (Me.RepDepositosOperationCompleted Is Nothing) Then
                Me.RepDepositosOperationCompleted = AddressOf Me.OnRepDepositosOperationCompleted
            End If
            ' This array must keep the same seven values in the same order as the blocking
            ' RepDepositos.
            Me.InvokeAsync("RepDepositos", New Object() {idpos, pin, monto, banco, referencia, mensaje, f_operacion}, Me.RepDepositosOperationCompleted, userState)
        End Sub
        
        Private Sub OnRepDepositosOperationCompleted(ByVal arg As Object)
            ' The test reads the hidden field behind RepDepositosCompleted.
            If (Not (Me.RepDepositosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The String reply is delivered inside RepDepositosCompletedEventArgs.
                RaiseEvent RepDepositosCompleted(Me, New RepDepositosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/RepDeposito", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RepDeposito(ByVal idpos As String, ByVal pin As String, ByVal monto As Double, ByVal banco As String, ByVal cuenta As String, ByVal referencia As String, ByVal mensaje As String, ByVal f_operacion As Date) As String
            ' This operation matches RepDepositos except that cuenta sits fifth, between banco and
            ' referencia. Every value after it is one position later than in RepDepositos, so
            ' eight values are sent.
            Dim results() As Object = Me.Invoke("RepDeposito", New Object() {idpos, pin, monto, banco, cuenta, referencia, mensaje, f_operacion})
            ' The text reply is returned as received.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub RepDepositoAsync(ByVal idpos As String, ByVal pin As String, ByVal monto As Double, ByVal banco As String, ByVal cuenta As String, ByVal referencia As String, ByVal mensaje As String, ByVal f_operacion As Date)
            ' This overload forwards the eight values with Nothing as the userState.
            Me.RepDepositoAsync(idpos, pin, monto, banco, cuenta, referencia, mensaje, f_operacion, Nothing)
        End Sub
        
        Public Overloads Sub RepDepositoAsync(ByVal idpos As String, ByVal pin As String, ByVal monto As Double, ByVal banco As String, ByVal cuenta As String, ByVal referencia As String, ByVal mensaje As String, ByVal f_operacion As Date, ByVal userState As Object)
            ' The delegate is separate from the one RepDepositos uses.
            If (Me.RepDepositoOperationCompleted Is Nothing) Then
                Me.RepDepositoOperationCompleted = AddressOf Me.OnRepDepositoOperationCompleted
            End If
            ' The eight values go in the same order as in RepDeposito, with cuenta in the fifth
            ' position.
            Me.InvokeAsync("RepDeposito", New Object() {idpos, pin, monto, banco, cuenta, referencia, mensaje, f_operacion}, Me.RepDepositoOperationCompleted, userState)
        End Sub
        
        Private Sub OnRepDepositoOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the completion is discarded.
            If (Not (Me.RepDepositoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive RepDepositoCompletedEventArgs with this client as the sender.
                RaiseEvent RepDepositoCompleted(Me, New RepDepositoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/TraeSiguiente", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TraeSiguiente(ByVal dato As String) As Integer
            ' dato is the only value sent, as text under the element dato.
            Dim results() As Object = Me.Invoke("TraeSiguiente", New Object() {dato})
            ' The result comes back boxed and is converted with CType. Under Option Strict Off, a
            ' Nothing here becomes 0 instead of throwing, so a zero result cannot be told apart
            ' from an absent one.
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub TraeSiguienteAsync(ByVal dato As String)
            ' This overload forwards dato with Nothing as the userState.
            Me.TraeSiguienteAsync(dato, Nothing)
        End Sub
        
        Public Overloads Sub TraeSiguienteAsync(ByVal dato As String, ByVal userState As Object)
            ' The delegate is created on the first TraeSiguienteAsync call.
            If (Me.TraeSiguienteOperationCompleted Is Nothing) Then
                Me.TraeSiguienteOperationCompleted = AddressOf Me.OnTraeSiguienteOperationCompleted
            End If
            ' The one-element array matches the blocking TraeSiguiente.
            Me.InvokeAsync("TraeSiguiente", New Object() {dato}, Me.TraeSiguienteOperationCompleted, userState)
        End Sub
        
        Private Sub OnTraeSiguienteOperationCompleted(ByVal arg As Object)
            ' The hidden event field is tested here. If no handler is attached, the Integer result
            ' is dropped.
            If (Not (Me.TraeSiguienteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The boxed Integer travels to handlers inside TraeSiguienteCompletedEventArgs.
                RaiseEvent TraeSiguienteCompleted(Me, New TraeSiguienteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/VerificaID", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function VerificaID(ByVal id As String) As Integer
            ' id is the only value and is sent as text.
            Dim results() As Object = Me.Invoke("VerificaID", New Object() {id})
            ' The boxed reply is converted to an Integer here. The conversion behaves the same way
            ' as in TraeSiguiente.
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub VerificaIDAsync(ByVal id As String)
            ' This overload forwards id with Nothing as the userState.
            Me.VerificaIDAsync(id, Nothing)
        End Sub
        
        Public Overloads Sub VerificaIDAsync(ByVal id As String, ByVal userState As Object)
            ' The delegate is created once and kept for the life of the client.
            If (Me.VerificaIDOperationCompleted Is Nothing) Then
                Me.VerificaIDOperationCompleted = AddressOf Me.OnVerificaIDOperationCompleted
            End If
            ' id is the single element of the array.
            Me.InvokeAsync("VerificaID", New Object() {id}, Me.VerificaIDOperationCompleted, userState)
        End Sub
        
        Private Sub OnVerificaIDOperationCompleted(ByVal arg As Object)
            ' The test reads the hidden field behind VerificaIDCompleted.
            If (Not (Me.VerificaIDCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The args carry the Integer result and any captured error.
                RaiseEvent VerificaIDCompleted(Me, New VerificaIDCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/VerificaIDPOS", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function VerificaIDPOS(ByVal id As String, ByVal pin As Integer) As String
            ' id and pin go in this order, and pin is an Integer. The result is returned as a
            ' String, while VerificaID returns an Integer for a single id.
            Dim results() As Object = Me.Invoke("VerificaIDPOS", New Object() {id, pin})
            ' The answer text is returned unchanged.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub VerificaIDPOSAsync(ByVal id As String, ByVal pin As Integer)
            ' This overload forwards id and pin with Nothing as the userState.
            Me.VerificaIDPOSAsync(id, pin, Nothing)
        End Sub
        
        Public Overloads Sub VerificaIDPOSAsync(ByVal id As String, ByVal pin As Integer, ByVal userState As Object)
            ' The delegate is created on the first VerificaIDPOSAsync call.
            If (Me.VerificaIDPOSOperationCompleted Is Nothing) Then
                Me.VerificaIDPOSOperationCompleted = AddressOf Me.OnVerificaIDPOSOperationCompleted
            End If
            ' The array holds id first and then pin, in the same order as the blocking call.
            Me.InvokeAsync("VerificaIDPOS", New Object() {id, pin}, Me.VerificaIDPOSOperationCompleted, userState)
        End Sub
        
        Private Sub OnVerificaIDPOSOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the result of the call is not reported.
            If (Not (Me.VerificaIDPOSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive VerificaIDPOSCompletedEventArgs built from the InvokeAsync
                ' values.
                RaiseEvent VerificaIDPOSCompleted(Me, New VerificaIDPOSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/RecuperaDatosDeIDPOS", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RecuperaDatosDeIDPOS(ByVal IDPOS As String, ByVal Pin As Integer, ByVal Correo As String) As String
            ' The parameter names start with capitals, so the child elements are named IDPOS, Pin
            ' and Correo. XML names are case-sensitive, so renaming one of these parameters
            ' changes what the server sees.
            Dim results() As Object = Me.Invoke("RecuperaDatosDeIDPOS", New Object() {IDPOS, Pin, Correo})
            ' The reply is returned as text.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub RecuperaDatosDeIDPOSAsync(ByVal IDPOS As String, ByVal Pin As Integer, ByVal Correo As String)
            ' This overload forwards the three values with Nothing as the userState.
            Me.RecuperaDatosDeIDPOSAsync(IDPOS, Pin, Correo, Nothing)
        End Sub
        
        Public Overloads Sub RecuperaDatosDeIDPOSAsync(ByVal IDPOS As String, ByVal Pin As Integer, ByVal Correo As String, ByVal userState As Object)
            ' The delegate is created on the first call of this operation.
            If (Me.RecuperaDatosDeIDPOSOperationCompleted Is Nothing) Then
                Me.RecuperaDatosDeIDPOSOperationCompleted = AddressOf Me.OnRecuperaDatosDeIDPOSOperationCompleted
            End If
            ' The array holds IDPOS, Pin and Correo, in the same order as the blocking call.
            Me.InvokeAsync("RecuperaDatosDeIDPOS", New Object() {IDPOS, Pin, Correo}, Me.RecuperaDatosDeIDPOSOperationCompleted, userState)
        End Sub
        
        Private Sub OnRecuperaDatosDeIDPOSOperationCompleted(ByVal arg As Object)
            ' The hidden event field is tested at completion time.
            If (Not (Me.RecuperaDatosDeIDPOSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The String reply reaches handlers inside RecuperaDatosDeIDPOSCompletedEventArgs.
                RaiseEvent RecuperaDatosDeIDPOSCompleted(Me, New RecuperaDatosDeIDPOSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/ConsultaCtaBanco", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultaCtaBanco() As String
            ' This operation returns a String, while the similarly named ConsultaBanco returns a
            ' DataSet. Callers must not treat the two results alike.
            Dim results() As Object = Me.Invoke("ConsultaCtaBanco", New Object(-1) {})
            ' The text is returned as received.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ConsultaCtaBancoAsync()
            ' This overload forwards with Nothing as the userState.
            Me.ConsultaCtaBancoAsync(Nothing)
        End Sub
        
        Public Overloads Sub ConsultaCtaBancoAsync(ByVal userState As Object)
            ' The delegate is created lazily on the first call.
            If (Me.ConsultaCtaBancoOperationCompleted Is Nothing) Then
                Me.ConsultaCtaBancoOperationCompleted = AddressOf Me.OnConsultaCtaBancoOperationCompleted
            End If
            ' The parameter array is empty.
            Me.InvokeAsync("ConsultaCtaBanco", New Object(-1) {}, Me.ConsultaCtaBancoOperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultaCtaBancoOperationCompleted(ByVal arg As Object)
            ' If no handler is attached, the reply is dropped.
            If (Not (Me.ConsultaCtaBancoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive ConsultaCtaBancoCompletedEventArgs.
                RaiseEvent ConsultaCtaBancoCompleted(Me, New ConsultaCtaBancoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/ConsultaBanco", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultaBanco() As System.Data.DataSet
            ' No parameters are sent, and the bank data comes back as a DataSet whose tables the
            ' server defines.
            Dim results() As Object = Me.Invoke("ConsultaBanco", New Object(-1) {})
            ' The DataSet is cast from the boxed result. A caller should check which tables it
            ' holds before indexing them.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub ConsultaBancoAsync()
            ' This overload forwards with Nothing as the userState.
            Me.ConsultaBancoAsync(Nothing)
        End Sub
        
        Public Overloads Sub ConsultaBancoAsync(ByVal userState As Object)
            ' The delegate is created on the first ConsultaBancoAsync call.
            If (Me.ConsultaBancoOperationCompleted Is Nothing) Then
                Me.ConsultaBancoOperationCompleted = AddressOf Me.OnConsultaBancoOperationCompleted
            End If
            ' The empty array matches the blocking ConsultaBanco.
            Me.InvokeAsync("ConsultaBanco", New Object(-1) {}, Me.ConsultaBancoOperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultaBancoOperationCompleted(ByVal arg As Object)
            ' The check reads the hidden field behind ConsultaBancoCompleted.
            If (Not (Me.ConsultaBancoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The DataSet reaches handlers inside ConsultaBancoCompletedEventArgs.
                RaiseEvent ConsultaBancoCompleted(Me, New ConsultaBancoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/ConsultaCuentas", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultaCuentas(ByVal banco As String) As System.Data.DataSet
            ' banco is sent as text. The matching accounts come back as a DataSet whose shape is
            ' set by the server.
            Dim results() As Object = Me.Invoke("ConsultaCuentas", New Object() {banco})
            ' A new DataSet is returned on every call. Nothing is cached between calls.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub ConsultaCuentasAsync(ByVal banco As String)
            ' This overload forwards banco with Nothing as the userState.
            Me.ConsultaCuentasAsync(banco, Nothing)
        End Sub
        
        Public Overloads Sub ConsultaCuentasAsync(ByVal banco As String, ByVal userState As Object)
            ' The delegate is created once per client.
            If (Me.ConsultaCuentasOperationCompleted Is Nothing) Then
                Me.ConsultaCuentasOperationCompleted = AddressOf Me.OnConsultaCuentasOperationCompleted
            End If
            ' banco is the only element of the array.
            Me.InvokeAsync("ConsultaCuentas", New Object() {banco}, Me.ConsultaCuentasOperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultaCuentasOperationCompleted(ByVal arg As Object)
            ' If no handler is attached, the accounts DataSet is discarded.
            If (Not (Me.ConsultaCuentasCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive ConsultaCuentasCompletedEventArgs with this client as the
                ' sender.
                RaiseEvent ConsultaCuentasCompleted(Me, New ConsultaCuentasCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/ConsultaRecargas", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultaRecargas(ByVal IdPOS As String, ByVal fInicial As Date, ByVal FFinal As Date) As System.Data.DataSet
            ' fInicial and FFinal are sent as XML dateTime values that include the time of day. A
            ' Date holding only a day goes out with a time of midnight, and its Kind decides
            ' whether a time-zone offset is written.
            Dim results() As Object = Me.Invoke("ConsultaRecargas", New Object() {IdPOS, fInicial, FFinal})
            ' The recharges come back as a DataSet shaped by the server.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub ConsultaRecargasAsync(ByVal IdPOS As String, ByVal fInicial As Date, ByVal FFinal As Date)
            ' This overload forwards the three values with Nothing as the userState.
            Me.ConsultaRecargasAsync(IdPOS, fInicial, FFinal, Nothing)
        End Sub
        
        Public Overloads Sub ConsultaRecargasAsync(ByVal IdPOS As String, ByVal fInicial As Date, ByVal FFinal As Date, ByVal userState As Object)
            ' The delegate is separate from the one used by ConsultaDespositos.
            If (Me.ConsultaRecargasOperationCompleted Is Nothing) Then
                Me.ConsultaRecargasOperationCompleted = AddressOf Me.OnConsultaRecargasOperationCompleted
            End If
            ' The array holds IdPOS, fInicial and FFinal, in the signature order.
            Me.InvokeAsync("ConsultaRecargas", New Object() {IdPOS, fInicial, FFinal}, Me.ConsultaRecargasOperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultaRecargasOperationCompleted(ByVal arg As Object)
            ' The hidden event field is tested when the call finishes.
            If (Not (Me.ConsultaRecargasCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The DataSet result reaches handlers inside ConsultaRecargasCompletedEventArgs.
                RaiseEvent ConsultaRecargasCompleted(Me, New ConsultaRecargasCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/ConsultaDespositos", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultaDespositos(ByVal IdPOS As String, ByVal fInicial As Date, ByVal FFinal As Date) As System.Data.DataSet
            ' This operation sends the same three values as ConsultaRecargas. The action and
            ' element names must stay spelled exactly as here, because the server matches on them.
            Dim results() As Object = Me.Invoke("ConsultaDespositos", New Object() {IdPOS, fInicial, FFinal})
            ' The deposits come back as a new DataSet.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub ConsultaDespositosAsync(ByVal IdPOS As String, ByVal fInicial As Date, ByVal FFinal As Date)
            ' This overload forwards the three values with Nothing as the userState.
            Me.ConsultaDespositosAsync(IdPOS, fInicial, FFinal, Nothing)
        End Sub
        
        Public Overloads Sub ConsultaDespositosAsync(ByVal IdPOS As String, ByVal fInicial As Date, ByVal FFinal As Date, ByVal userState As Object)
            ' The delegate is created on the first ConsultaDespositosAsync call.
            If (Me.ConsultaDespositosOperationCompleted Is Nothing) Then
                Me.ConsultaDespositosOperationCompleted = AddressOf Me.OnConsultaDespositosOperationCompleted
            End If
            ' The array holds the same three values in the same order as the blocking call.
            Me.InvokeAsync("ConsultaDespositos", New Object() {IdPOS, fInicial, FFinal}, Me.ConsultaDespositosOperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultaDespositosOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the completion is dropped.
            If (Not (Me.ConsultaDespositosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive ConsultaDespositosCompletedEventArgs.
                RaiseEvent ConsultaDespositosCompleted(Me, New ConsultaDespositosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/Mensajes", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Mensajes() As String
            ' No parameters are sent. The messages come back as one String.
            Dim results() As Object = Me.Invoke("Mensajes", New Object(-1) {})
            ' The text is returned unchanged.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub MensajesAsync()
            ' This overload forwards with Nothing as the userState.
            Me.MensajesAsync(Nothing)
        End Sub
        
        Public Overloads Sub MensajesAsync(ByVal userState As Object)
            ' The delegate is created on the first MensajesAsync call.
            If (Me.MensajesOperationCompleted Is Nothing) Then
                Me.MensajesOperationCompleted = AddressOf Me.OnMensajesOperationCompleted
            End If
            ' The parameter array is empty.
            Me.InvokeAsync("Mensajes", New Object(-1) {}, Me.MensajesOperationCompleted, userState)
        End Sub
        
        Private Sub OnMensajesOperationCompleted(ByVal arg As Object)
            ' If no handler is attached, the messages are discarded.
            If (Not (Me.MensajesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive MensajesCompletedEventArgs.
                RaiseEvent MensajesCompleted(Me, New MensajesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/Avisos", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Avisos() As String
            ' This operation has the same shape as Mensajes, no parameters and a String reply,
            ' under a different action name.
            Dim results() As Object = Me.Invoke("Avisos", New Object(-1) {})
            ' The reply is returned as received.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub AvisosAsync()
            ' This overload forwards with Nothing as the userState.
            Me.AvisosAsync(Nothing)
        End Sub
        
        Public Overloads Sub AvisosAsync(ByVal userState As Object)
            ' The delegate is created lazily.
            If (Me.AvisosOperationCompleted Is Nothing) Then
                Me.AvisosOperationCompleted = AddressOf Me.OnAvisosOperationCompleted
            End If
            ' The parameter array is empty.
            Me.InvokeAsync("Avisos", New Object(-1) {}, Me.AvisosOperationCompleted, userState)
        End Sub
        
        Private Sub OnAvisosOperationCompleted(ByVal arg As Object)
            ' The hidden field behind AvisosCompleted is tested.
            If (Not (Me.AvisosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive AvisosCompletedEventArgs with this client as the sender.
                RaiseEvent AvisosCompleted(Me, New AvisosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/URLdeServicio", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function URLdeServicio() As String
            ' The service address returned here is only handed back to the caller. Nothing in this
            ' class assigns it to Url.
            Dim results() As Object = Me.Invoke("URLdeServicio", New Object(-1) {})
            ' To use the returned address, a caller must assign it to Url. That assignment goes
            ' through the shadowed setter and its credential rule.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub URLdeServicioAsync()
            ' This overload forwards with Nothing as the userState.
            Me.URLdeServicioAsync(Nothing)
        End Sub
        
        Public Overloads Sub URLdeServicioAsync(ByVal userState As Object)
            ' The delegate is created on the first URLdeServicioAsync call.
            If (Me.URLdeServicioOperationCompleted Is Nothing) Then
                Me.URLdeServicioOperationCompleted = AddressOf Me.OnURLdeServicioOperationCompleted
            End If
            ' The parameter array is empty.
            Me.InvokeAsync("URLdeServicio", New Object(-1) {}, Me.URLdeServicioOperationCompleted, userState)
        End Sub
        
        Private Sub OnURLdeServicioOperationCompleted(ByVal arg As Object)
            ' If no handler is attached, the reported address is dropped.
            If (Not (Me.URLdeServicioCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive URLdeServicioCompletedEventArgs.
                RaiseEvent URLdeServicioCompleted(Me, New URLdeServicioCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.recargas.example/Pruebas", RequestNamespace:="http://ws.recargas.example/", ResponseNamespace:="http://ws.recargas.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Pruebas(ByVal Numero As String) As String
            ' Numero goes as the only parameter, and the String result is returned unchanged.
            Dim results() As Object = Me.Invoke("Pruebas", New Object() {Numero})
            ' The String reply is returned as received.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub PruebasAsync(ByVal Numero As String)
            ' This overload forwards Numero with Nothing as the userState.
            Me.PruebasAsync(Numero, Nothing)
        End Sub
        
        Public Overloads Sub PruebasAsync(ByVal Numero As String, ByVal userState As Object)
            ' The delegate is created once per client.
            If (Me.PruebasOperationCompleted Is Nothing) Then
                Me.PruebasOperationCompleted = AddressOf Me.OnPruebasOperationCompleted
            End If
            ' Numero is the single element of the array.
            Me.InvokeAsync("Pruebas", New Object() {Numero}, Me.PruebasOperationCompleted, userState)
        End Sub
        
        Private Sub OnPruebasOperationCompleted(ByVal arg As Object)
            ' The hidden field behind PruebasCompleted is tested when the call finishes.
            If (Not (Me.PruebasCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive PruebasCompletedEventArgs built from the InvokeAsync values.
                RaiseEvent PruebasCompleted(Me, New PruebasCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This passes straight through to the base class. It reaches only calls started with the
        ''' same userState object. The overloads without a userState parameter pass Nothing as their
        ''' state.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Nothing is done before or after the base call. Cancelling behaves the same whether
            ' the client is referenced as TiempoAire or as its base type.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Whether an endpoint counts as local is decided from the URL text alone, with no network
        ''' lookup. The constructor and the Url setter both use this result to decide about default
        ''' credentials.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A null URL returns False before any parsing, so a client with no URL yet counts as
            ' non-local.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' A value of Nothing returns here before New Uri is reached, so it never throws.
                Return false
            End If
            ' New Uri throws UriFormatException for a relative or malformed string. A bad value in
            ' the settings therefore makes the constructor throw, and a bad value given to the Url
            ' setter makes the setter throw.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                ' True is returned only for a localhost name on a port of 1024 or above.
                Return true
            End If
            ' Every other host gives False, including the machine's own name and loopback IP
            ' addresses.
            Return false
        End Function
    End Class
    
End Namespace
