' Calls a remote SOAP web service from the client side by deriving from SoapHttpClientProtocol,
' which does the HTTP transport and XML serialization. Each remote operation appears three ways: a
' blocking function that passes its arguments to Invoke and casts the first returned object, two
' Async overloads that start InvokeAsync with a lazily cached completion delegate, and a private
' handler that turns InvokeCompletedEventArgs into that operation's own Completed event. All
' operations share the base Url and credential settings. The constructor loads Url from
' application settings and turns on default credentials for a localhost endpoint on port 1024 or
' above. A private flag records whether the caller chose the credentials setting, so later Url
' changes only undo the automatic choice.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace filesWebService
    
    ''' <summary>
    ''' DebuggerStepThroughAttribute makes the debugger step over this class's members,
    ''' DesignerCategoryAttribute("code") keeps the designer from opening it as a component surface,
    ''' and WebServiceBindingAttribute names the SOAP binding and its XML namespace, which is the
    ''' same namespace each operation below uses for its request and response elements.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="fileOnTheWebSoap", [Namespace]:="http://pos-services.example/")>  _
    Public Class fileOnTheWeb
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One completion delegate per operation. Each field stays Nothing until its operation is
        ''' first started asynchronously, then holds a delegate bound to that operation's own
        ''' On...OperationCompleted handler and is reused for every later call. Pairing a field with
        ''' the wrong handler would raise the wrong Completed event.
        ''' </summary>
        Private copyFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private moveFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private deleteFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private updloadFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private fileLengthOperationCompleted As System.Threading.SendOrPostCallback
        
        Private publicidadOperationCompleted As System.Threading.SendOrPostCallback
        
        Private solicitaCodigoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private buscaCodigoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private salvaCodigoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private salvaCodigoAdmonOperationCompleted As System.Threading.SendOrPostCallback
        
        Private solicitaGiroOperationCompleted As System.Threading.SendOrPostCallback
        
        Private solicitaGiroAdmonOperationCompleted As System.Threading.SendOrPostCallback
        
        Private llamaGirosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private solicitaRFCOperationCompleted As System.Threading.SendOrPostCallback
        
        Private buscaRFCOperationCompleted As System.Threading.SendOrPostCallback
        
        Private salvaRFCOperationCompleted As System.Threading.SendOrPostCallback
        
        Private salvaRFCAdmonOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Like the other OperationCompleted fields, this one is only ever assigned its matching
        ''' handler, here OnenviaVentaAlServidorOperationCompleted, by the second
        ''' enviaVentaAlServidorAsync overload.
        ''' </summary>
        Private enviaVentaAlServidorOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has set UseDefaultCredentials through this class, or when the
        ''' constructor found a non-local Url. False only while the credentials setting is the one
        ''' the constructor picked for a localhost endpoint, which is the only case the Url setter
        ''' will undo.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Assigning through Me.Url runs the shadowing setter below rather than the base
            ' property, so its local-to-remote check takes part even here. The value comes from
            ' the My.Settings entry named on this line, so changing the endpoint means editing
            ' that setting, not this code.
            Me.Url = Global.filesOnTheWeb.My.MySettings.Default.filesOnTheWeb_filesWebService_fileOnTheWeb
            ' A localhost address on port 1024 or above (see IsLocalFileSystemWebService) gets the
            ' current security context's credentials sent automatically. For example, host
            ' localhost with port 8080 takes this branch, while the same host on the default HTTP
            ' port 80 does not.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Must come after the previous line. Setting UseDefaultCredentials through Me
                ' marks it as explicitly set, and resetting the flag here records that this True
                ' was the constructor's own choice, which lets the Url setter clear it again if
                ' the address later moves off localhost.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other address, the current credentials setting is treated as deliberate,
                ' so no later Url change will alter it.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows, not Overrides: the extra credential check runs only when Url is set through a
        ''' variable typed as this class. Setting it through a SoapHttpClientProtocol or
        ''' WebClientProtocol reference reaches the base property directly and skips the check.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' MyBase.Url is read before the assignment below, so this compares the old address
                ' with the new value. Example: built against localhost port 8080, then Url set to
                ' a remote host on port 80. The old address is local, the flag is still False and
                ' the new one is not local, so the setting is cleared. Had the caller set
                ' UseDefaultCredentials first, the flag would be True and nothing would change.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Goes through MyBase rather than the shadowing property, so the flag stays
                    ' False. Moving back to localhost later does not turn default credentials on
                    ' again, since only the constructor does that.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that any assignment made through this class, whether True
        ''' or False, marks the choice as the caller's own and stops the Url setter from overriding
        ''' it.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Visual Basic backs each Completed event with a delegate field named after it plus Event,
        ''' such as copyFileCompletedEvent, which the matching handler tests before raising. Each
        ''' handler passes on the Error, Cancelled and UserState values it received, so these events
        ''' fire for failed and cancelled calls too.
        ''' </summary>
        Public Event copyFileCompleted As copyFileCompletedEventHandler
        
        Public Event moveFileCompleted As moveFileCompletedEventHandler
        
        Public Event deleteFileCompleted As deleteFileCompletedEventHandler
        
        Public Event updloadFileCompleted As updloadFileCompletedEventHandler
        
        Public Event fileLengthCompleted As fileLengthCompletedEventHandler
        
        Public Event publicidadCompleted As publicidadCompletedEventHandler
        
        Public Event solicitaCodigoCompleted As solicitaCodigoCompletedEventHandler
        
        Public Event buscaCodigoCompleted As buscaCodigoCompletedEventHandler
        
        Public Event salvaCodigoCompleted As salvaCodigoCompletedEventHandler
        
        Public Event salvaCodigoAdmonCompleted As salvaCodigoAdmonCompletedEventHandler
        
        Public Event solicitaGiroCompleted As solicitaGiroCompletedEventHandler
        
        Public Event solicitaGiroAdmonCompleted As solicitaGiroAdmonCompletedEventHandler
        
        Public Event llamaGirosCompleted As llamaGirosCompletedEventHandler
        
        Public Event solicitaRFCCompleted As solicitaRFCCompletedEventHandler
        
        Public Event buscaRFCCompleted As buscaRFCCompletedEventHandler
        
        Public Event salvaRFCCompleted As salvaRFCCompletedEventHandler
        
        Public Event salvaRFCAdmonCompleted As salvaRFCAdmonCompletedEventHandler
        
        Public Event enviaVentaAlServidorCompleted As enviaVentaAlServidorCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal wrapped SOAP: the request body is one element named after the method,
        ''' in the namespace given here, holding one child element per parameter in declaration
        ''' order, and the first argument becomes the SOAPAction header. Renaming this function or
        ''' its parameters changes the XML sent, so they must keep matching the service's
        ''' description.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/copyFile", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function copyFile(ByVal usuario As String, ByVal password As String, ByVal fileSource As String, ByVal fileDestiny As String) As String
            ' Invoke looks up the method whose name is passed and serializes this array by
            ' position against that method's declared parameters. It then posts the request to Url
            ' and blocks until the response arrives. A SOAP fault comes back as a SoapException
            ' thrown from here.
            Dim results() As Object = Me.Invoke("copyFile", New Object() {usuario, password, fileSource, fileDestiny})
            ' Index 0 holds the return value. This operation has no ByRef parameters, so index 0
            ' is the only one read.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Convenience overload that starts the call with Nothing as userState. Use the next
        ''' overload to pass a distinct userState when the Completed handler must tell calls apart
        ''' or one must be cancelled.
        ''' </summary>
        Public Overloads Sub copyFileAsync(ByVal usuario As String, ByVal password As String, ByVal fileSource As String, ByVal fileDestiny As String)
            Me.copyFileAsync(usuario, password, fileSource, fileDestiny, Nothing)
        End Sub
        
        Public Overloads Sub copyFileAsync(ByVal usuario As String, ByVal password As String, ByVal fileSource As String, ByVal fileDestiny As String, ByVal userState As Object)
            ' The delegate is built once per proxy instance and reused for every later
            ' copyFileAsync call. It is bound to this instance's handler, so completions raise
            ' events on the proxy that started them.
            If (Me.copyFileOperationCompleted Is Nothing) Then
                Me.copyFileOperationCompleted = AddressOf Me.OncopyFileOperationCompleted
            End If
            ' InvokeAsync returns at once. When the response, an error or a cancellation arrives,
            ' the cached delegate is run through the synchronization context captured when this
            ' call was made, so a call started on a Windows Forms UI thread completes on that
            ' thread.
            Me.InvokeAsync("copyFile", New Object() {usuario, password, fileSource, fileDestiny}, Me.copyFileOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives the base class's completion notice for copyFile and republishes it as the typed
        ''' copyFileCompleted event. arg is typed Object only because SendOrPostCallback requires
        ''' it.
        ''' </summary>
        Private Sub OncopyFileOperationCompleted(ByVal arg As Object)
            ' Testing the event's backing field for Nothing skips the cast and the event-args
            ' allocation when nobody has subscribed.
            If (Not (Me.copyFileCompletedEvent) Is Nothing) Then
                ' InvokeAsync hands this callback an InvokeCompletedEventArgs, so the cast matches
                ' what the base class supplies for calls started by copyFileAsync.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results is the object array from the completed call, with the return value at
                ' index 0. It goes to the event-args type together with the error, the cancel flag
                ' and the caller's userState.
                RaiseEvent copyFileCompleted(Me, New copyFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' moveFile follows the same blocking, Async and completion pattern as copyFile, with its
        ''' own SOAPAction, request element and delegate field. The operation name string in each
        ''' call below must match this function's name for Invoke to find the right method metadata.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/moveFile", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function moveFile(ByVal usuario As String, ByVal password As String, ByVal fileSource As String, ByVal fileDestiny As String) As String
            ' Same four strings in the same order as copyFile. Swapping fileSource and fileDestiny
            ' in this array would silently send each value under the other's element name.
            Dim results() As Object = Me.Invoke("moveFile", New Object() {usuario, password, fileSource, fileDestiny})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub moveFileAsync(ByVal usuario As String, ByVal password As String, ByVal fileSource As String, ByVal fileDestiny As String)
            Me.moveFileAsync(usuario, password, fileSource, fileDestiny, Nothing)
        End Sub
        
        Public Overloads Sub moveFileAsync(ByVal usuario As String, ByVal password As String, ByVal fileSource As String, ByVal fileDestiny As String, ByVal userState As Object)
            If (Me.moveFileOperationCompleted Is Nothing) Then
                Me.moveFileOperationCompleted = AddressOf Me.OnmoveFileOperationCompleted
            End If
            ' Uses moveFileOperationCompleted, not the copyFile delegate, so a move's completion
            ' raises moveFileCompleted even when a copy is pending on the same proxy.
            Me.InvokeAsync("moveFile", New Object() {usuario, password, fileSource, fileDestiny}, Me.moveFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnmoveFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.moveFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent moveFileCompleted(Me, New moveFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' deleteFile sends three strings, credentials and one path, and returns whatever string
        ''' the service puts in its response. No result code is interpreted here, so callers must
        ''' inspect that string themselves.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/deleteFile", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function deleteFile(ByVal usuario As String, ByVal password As String, ByVal fileSource As String) As String
            Dim results() As Object = Me.Invoke("deleteFile", New Object() {usuario, password, fileSource})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub deleteFileAsync(ByVal usuario As String, ByVal password As String, ByVal fileSource As String)
            Me.deleteFileAsync(usuario, password, fileSource, Nothing)
        End Sub
        
        Public Overloads Sub deleteFileAsync(ByVal usuario As String, ByVal password As String, ByVal fileSource As String, ByVal userState As Object)
            If (Me.deleteFileOperationCompleted Is Nothing) Then
                Me.deleteFileOperationCompleted = AddressOf Me.OndeleteFileOperationCompleted
            End If
            ' The array must keep three elements in this order, because InvokeAsync serializes it
            ' against deleteFile's declared parameters.
            Me.InvokeAsync("deleteFile", New Object() {usuario, password, fileSource}, Me.deleteFileOperationCompleted, userState)
        End Sub
        
        Private Sub OndeleteFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.deleteFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent deleteFileCompleted(Me, New deleteFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' XmlElementAttribute with DataType base64Binary makes the byte array travel as a single
        ''' base64 text element, so n bytes grow to about 4n/3 characters. For example, a 3,000-byte
        ''' file becomes 4,000 base64 characters before the XML wrapping is added.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/updloadFile", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function updloadFile(ByVal usuario As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal contents() As Byte, ByVal fileDestiny As String) As String
            ' contents is sent whole in one request, so the full file must already be loaded into
            ' memory before this call.
            Dim results() As Object = Me.Invoke("updloadFile", New Object() {usuario, password, contents, fileDestiny})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub updloadFileAsync(ByVal usuario As String, ByVal password As String, ByVal contents() As Byte, ByVal fileDestiny As String)
            Me.updloadFileAsync(usuario, password, contents, fileDestiny, Nothing)
        End Sub
        
        Public Overloads Sub updloadFileAsync(ByVal usuario As String, ByVal password As String, ByVal contents() As Byte, ByVal fileDestiny As String, ByVal userState As Object)
            If (Me.updloadFileOperationCompleted Is Nothing) Then
                Me.updloadFileOperationCompleted = AddressOf Me.OnupdloadFileOperationCompleted
            End If
            ' The async overload carries no XmlElementAttribute on contents. The base64 mapping
            ' still applies, because InvokeAsync serializes against updloadFile's declared
            ' parameters, not this overload's.
            Me.InvokeAsync("updloadFile", New Object() {usuario, password, contents, fileDestiny}, Me.updloadFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnupdloadFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.updloadFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent updloadFileCompleted(Me, New updloadFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The only operation with a numeric result: the response element is read as a long and
        ''' returned as a Long.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/fileLength", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function fileLength(ByVal usuario As String, ByVal password As String, ByVal fileSource As String) As Long
            Dim results() As Object = Me.Invoke("fileLength", New Object() {usuario, password, fileSource})
            ' results(0) holds a boxed Long, so CType unboxes it. The value is whatever the
            ' service reports for fileSource, with no range check on this side.
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub fileLengthAsync(ByVal usuario As String, ByVal password As String, ByVal fileSource As String)
            Me.fileLengthAsync(usuario, password, fileSource, Nothing)
        End Sub
        
        Public Overloads Sub fileLengthAsync(ByVal usuario As String, ByVal password As String, ByVal fileSource As String, ByVal userState As Object)
            If (Me.fileLengthOperationCompleted Is Nothing) Then
                Me.fileLengthOperationCompleted = AddressOf Me.OnfileLengthOperationCompleted
            End If
            Me.InvokeAsync("fileLength", New Object() {usuario, password, fileSource}, Me.fileLengthOperationCompleted, userState)
        End Sub
        
        Private Sub OnfileLengthOperationCompleted(ByVal arg As Object)
            If (Not (Me.fileLengthCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent fileLengthCompleted(Me, New fileLengthCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Unlike the file operations, publicidad takes no usuario or password. Its three strings
        ''' are sent as the elements mensaje, uid and estacion, and the string reply is returned
        ''' unchanged.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/publicidad", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function publicidad(ByVal mensaje As String, ByVal uid As String, ByVal estacion As String) As String
            Dim results() As Object = Me.Invoke("publicidad", New Object() {mensaje, uid, estacion})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub publicidadAsync(ByVal mensaje As String, ByVal uid As String, ByVal estacion As String)
            Me.publicidadAsync(mensaje, uid, estacion, Nothing)
        End Sub
        
        Public Overloads Sub publicidadAsync(ByVal mensaje As String, ByVal uid As String, ByVal estacion As String, ByVal userState As Object)
            If (Me.publicidadOperationCompleted Is Nothing) Then
                Me.publicidadOperationCompleted = AddressOf Me.OnpublicidadOperationCompleted
            End If
            Me.InvokeAsync("publicidad", New Object() {mensaje, uid, estacion}, Me.publicidadOperationCompleted, userState)
        End Sub
        
        Private Sub OnpublicidadOperationCompleted(ByVal arg As Object)
            If (Not (Me.publicidadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent publicidadCompleted(Me, New publicidadCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' solicitaCodigo and buscaCodigo have identical signatures, two strings in and a string
        ''' out, and differ only in SOAPAction and request element name. Calling the wrong one
        ''' compiles fine but reaches a different server operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/solicitaCodigo", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function solicitaCodigo(ByVal codigo As String, ByVal mybusinessver As String) As String
            Dim results() As Object = Me.Invoke("solicitaCodigo", New Object() {codigo, mybusinessver})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub solicitaCodigoAsync(ByVal codigo As String, ByVal mybusinessver As String)
            Me.solicitaCodigoAsync(codigo, mybusinessver, Nothing)
        End Sub
        
        Public Overloads Sub solicitaCodigoAsync(ByVal codigo As String, ByVal mybusinessver As String, ByVal userState As Object)
            If (Me.solicitaCodigoOperationCompleted Is Nothing) Then
                Me.solicitaCodigoOperationCompleted = AddressOf Me.OnsolicitaCodigoOperationCompleted
            End If
            Me.InvokeAsync("solicitaCodigo", New Object() {codigo, mybusinessver}, Me.solicitaCodigoOperationCompleted, userState)
        End Sub
        
        Private Sub OnsolicitaCodigoOperationCompleted(ByVal arg As Object)
            If (Not (Me.solicitaCodigoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised on the context captured by solicitaCodigoAsync, so a UI handler may touch
                ' controls directly when the call was started from the UI thread.
                RaiseEvent solicitaCodigoCompleted(Me, New solicitaCodigoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/buscaCodigo", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function buscaCodigo(ByVal codigo As String, ByVal mybusinessver As String) As String
            ' The name "buscaCodigo" selects both this method's metadata and the response element
            ' to read. A mistyped name here fails at run time, not at compile time.
            Dim results() As Object = Me.Invoke("buscaCodigo", New Object() {codigo, mybusinessver})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub buscaCodigoAsync(ByVal codigo As String, ByVal mybusinessver As String)
            Me.buscaCodigoAsync(codigo, mybusinessver, Nothing)
        End Sub
        
        Public Overloads Sub buscaCodigoAsync(ByVal codigo As String, ByVal mybusinessver As String, ByVal userState As Object)
            If (Me.buscaCodigoOperationCompleted Is Nothing) Then
                Me.buscaCodigoOperationCompleted = AddressOf Me.OnbuscaCodigoOperationCompleted
            End If
            Me.InvokeAsync("buscaCodigo", New Object() {codigo, mybusinessver}, Me.buscaCodigoOperationCompleted, userState)
        End Sub
        
        Private Sub OnbuscaCodigoOperationCompleted(ByVal arg As Object)
            If (Not (Me.buscaCodigoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent buscaCodigoCompleted(Me, New buscaCodigoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' All four values, including impuesto, are strings, so this proxy does no parsing or
        ''' formatting of them: whatever text the caller passes is what the service receives.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/salvaCodigo", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function salvaCodigo(ByVal codigo As String, ByVal descripcion As String, ByVal impuesto As String, ByVal mybusinessver As String) As String
            Dim results() As Object = Me.Invoke("salvaCodigo", New Object() {codigo, descripcion, impuesto, mybusinessver})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub salvaCodigoAsync(ByVal codigo As String, ByVal descripcion As String, ByVal impuesto As String, ByVal mybusinessver As String)
            Me.salvaCodigoAsync(codigo, descripcion, impuesto, mybusinessver, Nothing)
        End Sub
        
        Public Overloads Sub salvaCodigoAsync(ByVal codigo As String, ByVal descripcion As String, ByVal impuesto As String, ByVal mybusinessver As String, ByVal userState As Object)
            If (Me.salvaCodigoOperationCompleted Is Nothing) Then
                Me.salvaCodigoOperationCompleted = AddressOf Me.OnsalvaCodigoOperationCompleted
            End If
            Me.InvokeAsync("salvaCodigo", New Object() {codigo, descripcion, impuesto, mybusinessver}, Me.salvaCodigoOperationCompleted, userState)
        End Sub
        
        Private Sub OnsalvaCodigoOperationCompleted(ByVal arg As Object)
            If (Not (Me.salvaCodigoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent salvaCodigoCompleted(Me, New salvaCodigoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' salvaCodigoAdmon widens salvaCodigo's parameter list to nine strings. precio and
        ''' validado are also passed as text, so their format is left entirely to the caller and the
        ''' service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/salvaCodigoAdmon", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function salvaCodigoAdmon(ByVal codigo As String, ByVal descripcion As String, ByVal precio As String, ByVal imagen As String, ByVal info As String, ByVal impuesto As String, ByVal validado As String, ByVal giro As String, ByVal mybusinessver As String) As String
            Dim results() As Object = Me.Invoke("salvaCodigoAdmon", New Object() {codigo, descripcion, precio, imagen, info, impuesto, validado, giro, mybusinessver})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub salvaCodigoAdmonAsync(ByVal codigo As String, ByVal descripcion As String, ByVal precio As String, ByVal imagen As String, ByVal info As String, ByVal impuesto As String, ByVal validado As String, ByVal giro As String, ByVal mybusinessver As String)
            Me.salvaCodigoAdmonAsync(codigo, descripcion, precio, imagen, info, impuesto, validado, giro, mybusinessver, Nothing)
        End Sub
        
        Public Overloads Sub salvaCodigoAdmonAsync(ByVal codigo As String, ByVal descripcion As String, ByVal precio As String, ByVal imagen As String, ByVal info As String, ByVal impuesto As String, ByVal validado As String, ByVal giro As String, ByVal mybusinessver As String, ByVal userState As Object)
            If (Me.salvaCodigoAdmonOperationCompleted Is Nothing) Then
                Me.salvaCodigoAdmonOperationCompleted = AddressOf Me.OnsalvaCodigoAdmonOperationCompleted
            End If
            ' Nine values in declaration order. They are paired with parameters by position only,
            ' so adding a parameter to the signature without updating both arrays, this one and
            ' the blocking function's, shifts every later value into the wrong element.
            Me.InvokeAsync("salvaCodigoAdmon", New Object() {codigo, descripcion, precio, imagen, info, impuesto, validado, giro, mybusinessver}, Me.salvaCodigoAdmonOperationCompleted, userState)
        End Sub
        
        Private Sub OnsalvaCodigoAdmonOperationCompleted(ByVal arg As Object)
            If (Not (Me.salvaCodigoAdmonCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent salvaCodigoAdmonCompleted(Me, New salvaCodigoAdmonCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns a System.Data.DataSet: the response element holds the DataSet's schema and data,
        ''' and XmlSerializer rebuilds a DataSet on this side. Its tables and columns are whatever
        ''' the service sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/solicitaGiro", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function solicitaGiro(ByVal giro As String, ByVal mybusinessver As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("solicitaGiro", New Object() {giro, mybusinessver})
            ' If index 0 is Nothing, CType passes Nothing through, so callers should check the
            ' result before reading Tables.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub solicitaGiroAsync(ByVal giro As String, ByVal mybusinessver As String)
            Me.solicitaGiroAsync(giro, mybusinessver, Nothing)
        End Sub
        
        Public Overloads Sub solicitaGiroAsync(ByVal giro As String, ByVal mybusinessver As String, ByVal userState As Object)
            If (Me.solicitaGiroOperationCompleted Is Nothing) Then
                Me.solicitaGiroOperationCompleted = AddressOf Me.OnsolicitaGiroOperationCompleted
            End If
            Me.InvokeAsync("solicitaGiro", New Object() {giro, mybusinessver}, Me.solicitaGiroOperationCompleted, userState)
        End Sub
        
        Private Sub OnsolicitaGiroOperationCompleted(ByVal arg As Object)
            If (Not (Me.solicitaGiroCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' solicitaGiroCompletedEventArgs receives the same Results array, so the DataSet
                ' reaches async handlers at index 0 just as the blocking call returns it.
                RaiseEvent solicitaGiroCompleted(Me, New solicitaGiroCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same DataSet return as solicitaGiro, but the first argument is named condicion instead
        ''' of giro, so the request element differs and the two calls are not interchangeable.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/solicitaGiroAdmon", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function solicitaGiroAdmon(ByVal condicion As String, ByVal mybusinessver As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("solicitaGiroAdmon", New Object() {condicion, mybusinessver})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub solicitaGiroAdmonAsync(ByVal condicion As String, ByVal mybusinessver As String)
            Me.solicitaGiroAdmonAsync(condicion, mybusinessver, Nothing)
        End Sub
        
        Public Overloads Sub solicitaGiroAdmonAsync(ByVal condicion As String, ByVal mybusinessver As String, ByVal userState As Object)
            If (Me.solicitaGiroAdmonOperationCompleted Is Nothing) Then
                Me.solicitaGiroAdmonOperationCompleted = AddressOf Me.OnsolicitaGiroAdmonOperationCompleted
            End If
            Me.InvokeAsync("solicitaGiroAdmon", New Object() {condicion, mybusinessver}, Me.solicitaGiroAdmonOperationCompleted, userState)
        End Sub
        
        Private Sub OnsolicitaGiroAdmonOperationCompleted(ByVal arg As Object)
            If (Not (Me.solicitaGiroAdmonCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent solicitaGiroAdmonCompleted(Me, New solicitaGiroAdmonCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Every operation from solicitaCodigo onward passes mybusinessver as its last argument.
        ''' llamaGiros sends only that value and gets a DataSet back.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/llamaGiros", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function llamaGiros(ByVal mybusinessver As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("llamaGiros", New Object() {mybusinessver})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub llamaGirosAsync(ByVal mybusinessver As String)
            Me.llamaGirosAsync(mybusinessver, Nothing)
        End Sub
        
        Public Overloads Sub llamaGirosAsync(ByVal mybusinessver As String, ByVal userState As Object)
            If (Me.llamaGirosOperationCompleted Is Nothing) Then
                Me.llamaGirosOperationCompleted = AddressOf Me.OnllamaGirosOperationCompleted
            End If
            ' Even a single argument must be wrapped in an Object array for InvokeAsync.
            Me.InvokeAsync("llamaGiros", New Object() {mybusinessver}, Me.llamaGirosOperationCompleted, userState)
        End Sub
        
        Private Sub OnllamaGirosOperationCompleted(ByVal arg As Object)
            If (Not (Me.llamaGirosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent llamaGirosCompleted(Me, New llamaGirosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' solicitaRFC and buscaRFC, like the Codigo pair, share a two-string signature and differ
        ''' only in the operation they name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/solicitaRFC", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function solicitaRFC(ByVal rfc As String, ByVal mybusinessver As String) As String
            Dim results() As Object = Me.Invoke("solicitaRFC", New Object() {rfc, mybusinessver})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub solicitaRFCAsync(ByVal rfc As String, ByVal mybusinessver As String)
            Me.solicitaRFCAsync(rfc, mybusinessver, Nothing)
        End Sub
        
        Public Overloads Sub solicitaRFCAsync(ByVal rfc As String, ByVal mybusinessver As String, ByVal userState As Object)
            If (Me.solicitaRFCOperationCompleted Is Nothing) Then
                Me.solicitaRFCOperationCompleted = AddressOf Me.OnsolicitaRFCOperationCompleted
            End If
            Me.InvokeAsync("solicitaRFC", New Object() {rfc, mybusinessver}, Me.solicitaRFCOperationCompleted, userState)
        End Sub
        
        Private Sub OnsolicitaRFCOperationCompleted(ByVal arg As Object)
            If (Not (Me.solicitaRFCCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Passes the Error and Cancelled values through unchanged, so a failed
                ' solicitaRFCAsync still reaches subscribers rather than being dropped here.
                RaiseEvent solicitaRFCCompleted(Me, New solicitaRFCCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/buscaRFC", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function buscaRFC(ByVal rfc As String, ByVal mybusinessver As String) As String
            Dim results() As Object = Me.Invoke("buscaRFC", New Object() {rfc, mybusinessver})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub buscaRFCAsync(ByVal rfc As String, ByVal mybusinessver As String)
            Me.buscaRFCAsync(rfc, mybusinessver, Nothing)
        End Sub
        
        Public Overloads Sub buscaRFCAsync(ByVal rfc As String, ByVal mybusinessver As String, ByVal userState As Object)
            If (Me.buscaRFCOperationCompleted Is Nothing) Then
                Me.buscaRFCOperationCompleted = AddressOf Me.OnbuscaRFCOperationCompleted
            End If
            Me.InvokeAsync("buscaRFC", New Object() {rfc, mybusinessver}, Me.buscaRFCOperationCompleted, userState)
        End Sub
        
        Private Sub OnbuscaRFCOperationCompleted(ByVal arg As Object)
            If (Not (Me.buscaRFCCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent buscaRFCCompleted(Me, New buscaRFCCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' salvaRFC sends eight strings, sharing its first seven with salvaRFCAdmon. The Admon form
        ''' adds validado before mybusinessver, so one call cannot be turned into the other by
        ''' appending an argument.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/salvaRFC", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function salvaRFC(ByVal rfc As String, ByVal nombre As String, ByVal calle As String, ByVal colonia As String, ByVal poblacion As String, ByVal estado As String, ByVal cp As String, ByVal mybusinessver As String) As String
            Dim results() As Object = Me.Invoke("salvaRFC", New Object() {rfc, nombre, calle, colonia, poblacion, estado, cp, mybusinessver})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub salvaRFCAsync(ByVal rfc As String, ByVal nombre As String, ByVal calle As String, ByVal colonia As String, ByVal poblacion As String, ByVal estado As String, ByVal cp As String, ByVal mybusinessver As String)
            Me.salvaRFCAsync(rfc, nombre, calle, colonia, poblacion, estado, cp, mybusinessver, Nothing)
        End Sub
        
        Public Overloads Sub salvaRFCAsync(ByVal rfc As String, ByVal nombre As String, ByVal calle As String, ByVal colonia As String, ByVal poblacion As String, ByVal estado As String, ByVal cp As String, ByVal mybusinessver As String, ByVal userState As Object)
            If (Me.salvaRFCOperationCompleted Is Nothing) Then
                Me.salvaRFCOperationCompleted = AddressOf Me.OnsalvaRFCOperationCompleted
            End If
            Me.InvokeAsync("salvaRFC", New Object() {rfc, nombre, calle, colonia, poblacion, estado, cp, mybusinessver}, Me.salvaRFCOperationCompleted, userState)
        End Sub
        
        Private Sub OnsalvaRFCOperationCompleted(ByVal arg As Object)
            If (Not (Me.salvaRFCCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent salvaRFCCompleted(Me, New salvaRFCCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/salvaRFCAdmon", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function salvaRFCAdmon(ByVal rfc As String, ByVal nombre As String, ByVal calle As String, ByVal colonia As String, ByVal poblacion As String, ByVal estado As String, ByVal cp As String, ByVal validado As String, ByVal mybusinessver As String) As String
            Dim results() As Object = Me.Invoke("salvaRFCAdmon", New Object() {rfc, nombre, calle, colonia, poblacion, estado, cp, validado, mybusinessver})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub salvaRFCAdmonAsync(ByVal rfc As String, ByVal nombre As String, ByVal calle As String, ByVal colonia As String, ByVal poblacion As String, ByVal estado As String, ByVal cp As String, ByVal validado As String, ByVal mybusinessver As String)
            Me.salvaRFCAdmonAsync(rfc, nombre, calle, colonia, poblacion, estado, cp, validado, mybusinessver, Nothing)
        End Sub
        
        Public Overloads Sub salvaRFCAdmonAsync(ByVal rfc As String, ByVal nombre As String, ByVal calle As String, ByVal colonia As String, ByVal poblacion As String, ByVal estado As String, ByVal cp As String, ByVal validado As String, ByVal mybusinessver As String, ByVal userState As Object)
            If (Me.salvaRFCAdmonOperationCompleted Is Nothing) Then
                Me.salvaRFCAdmonOperationCompleted = AddressOf Me.OnsalvaRFCAdmonOperationCompleted
            End If
            ' validado sits eighth, just before mybusinessver, matching salvaRFCAdmon's
            ' declaration. Keep this array and the blocking function's array in step when editing
            ' either.
            Me.InvokeAsync("salvaRFCAdmon", New Object() {rfc, nombre, calle, colonia, poblacion, estado, cp, validado, mybusinessver}, Me.salvaRFCAdmonOperationCompleted, userState)
        End Sub
        
        Private Sub OnsalvaRFCAdmonOperationCompleted(ByVal arg As Object)
            If (Not (Me.salvaRFCAdmonCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent salvaRFCAdmonCompleted(Me, New salvaRFCAdmonCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The only operation with typed numbers: Integer parameters go out as ints and Total as a
        ''' double. Any rounding of Total to a fixed number of decimals must therefore be done by
        ''' the caller before this call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://pos-services.example/enviaVentaAlServidor", RequestNamespace:="http://pos-services.example/", ResponseNamespace:="http://pos-services.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function enviaVentaAlServidor(ByVal idCliente As Integer, ByVal Cuenta As Integer, ByVal Total As Double, ByVal idTransaccion As Integer, ByVal idTransaccionPuntoClave As Integer, ByVal tipoOperacion As Integer, ByVal numeroDeAutorizacion As Integer, ByVal mensaje As String, ByVal afiliacion As Integer, ByVal debitoCredito As String, ByVal marcaTarjeta As String, ByVal emisoraDeTarjeta As String, ByVal idTerminal As Integer, ByVal empresa As String, ByVal tipoDocumento As String, ByVal numeroDocumento As Integer, ByVal usuario As String, ByVal mybusinessver As String) As String
            ' Eighteen values in declaration order. The Integer and Double values are boxed into
            ' the Object array and serialized by the parameter types declared on this function.
            Dim results() As Object = Me.Invoke("enviaVentaAlServidor", New Object() {idCliente, Cuenta, Total, idTransaccion, idTransaccionPuntoClave, tipoOperacion, numeroDeAutorizacion, mensaje, afiliacion, debitoCredito, marcaTarjeta, emisoraDeTarjeta, idTerminal, empresa, tipoDocumento, numeroDocumento, usuario, mybusinessver})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub enviaVentaAlServidorAsync(ByVal idCliente As Integer, ByVal Cuenta As Integer, ByVal Total As Double, ByVal idTransaccion As Integer, ByVal idTransaccionPuntoClave As Integer, ByVal tipoOperacion As Integer, ByVal numeroDeAutorizacion As Integer, ByVal mensaje As String, ByVal afiliacion As Integer, ByVal debitoCredito As String, ByVal marcaTarjeta As String, ByVal emisoraDeTarjeta As String, ByVal idTerminal As Integer, ByVal empresa As String, ByVal tipoDocumento As String, ByVal numeroDocumento As Integer, ByVal usuario As String, ByVal mybusinessver As String)
            Me.enviaVentaAlServidorAsync(idCliente, Cuenta, Total, idTransaccion, idTransaccionPuntoClave, tipoOperacion, numeroDeAutorizacion, mensaje, afiliacion, debitoCredito, marcaTarjeta, emisoraDeTarjeta, idTerminal, empresa, tipoDocumento, numeroDocumento, usuario, mybusinessver, Nothing)
        End Sub
        
        Public Overloads Sub enviaVentaAlServidorAsync(ByVal idCliente As Integer, ByVal Cuenta As Integer, ByVal Total As Double, ByVal idTransaccion As Integer, ByVal idTransaccionPuntoClave As Integer, ByVal tipoOperacion As Integer, ByVal numeroDeAutorizacion As Integer, ByVal mensaje As String, ByVal afiliacion As Integer, ByVal debitoCredito As String, ByVal marcaTarjeta As String, ByVal emisoraDeTarjeta As String, ByVal idTerminal As Integer, ByVal empresa As String, ByVal tipoDocumento As String, ByVal numeroDocumento As Integer, ByVal usuario As String, ByVal mybusinessver As String, ByVal userState As Object)
            If (Me.enviaVentaAlServidorOperationCompleted Is Nothing) Then
                Me.enviaVentaAlServidorOperationCompleted = AddressOf Me.OnenviaVentaAlServidorOperationCompleted
            End If
            ' The same eighteen values as the blocking call, in the same order, plus the delegate
            ' and userState. A userState that identifies the sale is the way to match each
            ' enviaVentaAlServidorCompleted event to the call that caused it.
            Me.InvokeAsync("enviaVentaAlServidor", New Object() {idCliente, Cuenta, Total, idTransaccion, idTransaccionPuntoClave, tipoOperacion, numeroDeAutorizacion, mensaje, afiliacion, debitoCredito, marcaTarjeta, emisoraDeTarjeta, idTerminal, empresa, tipoDocumento, numeroDocumento, usuario, mybusinessver}, Me.enviaVentaAlServidorOperationCompleted, userState)
        End Sub
        
        Private Sub OnenviaVentaAlServidorOperationCompleted(ByVal arg As Object)
            If (Not (Me.enviaVentaAlServidorCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The service's reply string reaches handlers through Results at index 0, the same
                ' value the blocking function returns.
                RaiseEvent enviaVentaAlServidorCompleted(Me, New enviaVentaAlServidorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Public pass-through to the base class's protected CancelAsync, so callers can cancel a
        ''' pending Async call by the userState it was started with. The cancelled call still raises
        ''' its Completed event, with the Cancelled flag set.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an address is a localhost endpoint on port 1024 or above. The
        ''' constructor calls it once; the Url setter calls it twice, with the old address and the
        ''' new one.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing counts as not local, so an unset address never triggers the credential
            ' changes.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' Any other string must be an absolute URI: New Uri throws UriFormatException for a
            ' relative or malformed value, and that exception propagates out of the constructor or
            ' the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
