' Acts as a client-side SOAP proxy for a remote SQL service and holds the data types its replies
' deserialize into. SQLiteWeb sends each operation over HTTP by passing the operation name and an
' argument array to Invoke (blocking) or InvokeAsync (callback), then casts the reply's first
' element to SQLiteResult, Boolean or String. On the asynchronous path, each ...Async method
' creates its SendOrPostCallback once. That callback wraps the InvokeCompletedEventArgs in the
' matching ...CompletedEventArgs and raises ...Completed when handlers are attached, and the
' handler then reads Result, which rethrows any failure. The shadowed Url and
' UseDefaultCredentials properties keep the credential switch consistent as the address moves
' between localhost and other hosts.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace net.solberix.oficina
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SQLiteWebSoap", [Namespace]:="http://solberix.com/")>  _
    Partial Public Class SQLiteWeb
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Holds one cached completion callback per operation. Each is created on the first
        ''' asynchronous call to that operation and reused afterwards, so all pending calls of one
        ''' operation share the same completion routine.
        ''' </summary>
        Private SelectSQLOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ExecSQLOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ExecSQL_IDOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsOkOperationCompleted As System.Threading.SendOrPostCallback
        
        Private LastErrorOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Becomes True once the caller, or the constructor for a non-local address, has fixed the
        ''' credential setting. While it is False, moving Url away from a localhost address turns
        ''' default credentials off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Reads the address from application settings and assigns it through the shadowed Url
            ' setter rather than the base property.
            Me.Url = My.MySettings.Default.MyCFD_net_solberix_oficina_SQLiteWeb
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Goes through the shadowed setter, which also marks the credentials as explicitly
                ' set.
                Me.UseDefaultCredentials = true
                ' Clears the mark that the previous assignment set, so a later move to a non-local
                ' Url can switch default credentials off again. Reversing these two assignments
                ' would leave the mark set.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local address the base credential setting is left unchanged but marked
                ' explicit, so later Url changes never alter it.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Switches default credentials off only when all three conditions hold: the
                ' current address is local, the credentials were switched on automatically, and
                ' the new address is not local. Example: moving from localhost on port 8080 to a
                ' remote host clears them, while moving from localhost port 8080 to localhost port
                ' 9000 keeps them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the explicit mark stays False.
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
                ' Any assignment by the caller, even False, pins the setting so that later Url
                ' changes leave it alone.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event SelectSQLCompleted As SelectSQLCompletedEventHandler
        
        '''<remarks/>
        Public Event ExecSQLCompleted As ExecSQLCompletedEventHandler
        
        '''<remarks/>
        Public Event ExecSQL_IDCompleted As ExecSQL_IDCompletedEventHandler
        
        '''<remarks/>
        Public Event IsOkCompleted As IsOkCompletedEventHandler
        
        '''<remarks/>
        Public Event LastErrorCompleted As LastErrorCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solberix.com/SelectSQL", RequestNamespace:="http://solberix.com/", ResponseNamespace:="http://solberix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SelectSQL(ByVal RFC As String, ByVal Usuario As String, ByVal Password As String, ByVal SQL As String) As SQLiteResult
            ' Sends the four values as wrapped request elements in the declared order and blocks
            ' until the reply arrives; results(0) is the single return element, deserialized as
            ' SQLiteResult. Transport errors and SOAP faults surface as exceptions from Invoke.
            Dim results() As Object = Me.Invoke("SelectSQL", New Object() {RFC, Usuario, Password, SQL})
            Return CType(results(0),SQLiteResult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub SelectSQLAsync(ByVal RFC As String, ByVal Usuario As String, ByVal Password As String, ByVal SQL As String)
            ' Passes Nothing as userState; the overload below does the work.
            Me.SelectSQLAsync(RFC, Usuario, Password, SQL, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub SelectSQLAsync(ByVal RFC As String, ByVal Usuario As String, ByVal Password As String, ByVal SQL As String, ByVal userState As Object)
            If (Me.SelectSQLOperationCompleted Is Nothing) Then
                ' Converts the method to a SendOrPostCallback only once, and InvokeAsync calls it
                ' when the reply, an error or a cancellation completes the call.
                Me.SelectSQLOperationCompleted = AddressOf Me.OnSelectSQLOperationCompleted
            End If
            Me.InvokeAsync("SelectSQL", New Object() {RFC, Usuario, Password, SQL}, Me.SelectSQLOperationCompleted, userState)
        End Sub
        
        Private Sub OnSelectSQLOperationCompleted(ByVal arg As Object)
            ' The implicit SelectSQLCompletedEvent backing field is Nothing when no handler is
            ' attached, and checking it avoids building event arguments for no listener.
            If (Not (Me.SelectSQLCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SelectSQLCompleted(Me, New SelectSQLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solberix.com/ExecSQL", RequestNamespace:="http://solberix.com/", ResponseNamespace:="http://solberix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ExecSQL(ByVal RFC As String, ByVal Usuario As String, ByVal Password As String, ByVal SQL As String) As SQLiteResult
            ' Uses the same request shape as SelectSQL; only the operation name and SOAP action
            ' differ.
            Dim results() As Object = Me.Invoke("ExecSQL", New Object() {RFC, Usuario, Password, SQL})
            Return CType(results(0),SQLiteResult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ExecSQLAsync(ByVal RFC As String, ByVal Usuario As String, ByVal Password As String, ByVal SQL As String)
            Me.ExecSQLAsync(RFC, Usuario, Password, SQL, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ExecSQLAsync(ByVal RFC As String, ByVal Usuario As String, ByVal Password As String, ByVal SQL As String, ByVal userState As Object)
            If (Me.ExecSQLOperationCompleted Is Nothing) Then
                Me.ExecSQLOperationCompleted = AddressOf Me.OnExecSQLOperationCompleted
            End If
            Me.InvokeAsync("ExecSQL", New Object() {RFC, Usuario, Password, SQL}, Me.ExecSQLOperationCompleted, userState)
        End Sub
        
        Private Sub OnExecSQLOperationCompleted(ByVal arg As Object)
            If (Not (Me.ExecSQLCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ExecSQLCompleted(Me, New ExecSQLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solberix.com/ExecSQL_ID", RequestNamespace:="http://solberix.com/", ResponseNamespace:="http://solberix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ExecSQL_ID(ByVal RFC As String, ByVal Usuario As String, ByVal Password As String, ByVal SQL As String) As SQLiteResult
            ' Uses the same four request values as SelectSQL and ExecSQL; the reply is likewise
            ' cast to SQLiteResult.
            Dim results() As Object = Me.Invoke("ExecSQL_ID", New Object() {RFC, Usuario, Password, SQL})
            Return CType(results(0),SQLiteResult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ExecSQL_IDAsync(ByVal RFC As String, ByVal Usuario As String, ByVal Password As String, ByVal SQL As String)
            Me.ExecSQL_IDAsync(RFC, Usuario, Password, SQL, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ExecSQL_IDAsync(ByVal RFC As String, ByVal Usuario As String, ByVal Password As String, ByVal SQL As String, ByVal userState As Object)
            If (Me.ExecSQL_IDOperationCompleted Is Nothing) Then
                Me.ExecSQL_IDOperationCompleted = AddressOf Me.OnExecSQL_IDOperationCompleted
            End If
            Me.InvokeAsync("ExecSQL_ID", New Object() {RFC, Usuario, Password, SQL}, Me.ExecSQL_IDOperationCompleted, userState)
        End Sub
        
        Private Sub OnExecSQL_IDOperationCompleted(ByVal arg As Object)
            If (Not (Me.ExecSQL_IDCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ExecSQL_IDCompleted(Me, New ExecSQL_IDCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solberix.com/IsOk", RequestNamespace:="http://solberix.com/", ResponseNamespace:="http://solberix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsOk() As Boolean
            ' New Object(-1) {} is an empty array (upper bound -1) because this operation takes no
            ' arguments; results(0) is unboxed to Boolean.
            Dim results() As Object = Me.Invoke("IsOk", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub IsOkAsync()
            Me.IsOkAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub IsOkAsync(ByVal userState As Object)
            If (Me.IsOkOperationCompleted Is Nothing) Then
                Me.IsOkOperationCompleted = AddressOf Me.OnIsOkOperationCompleted
            End If
            Me.InvokeAsync("IsOk", New Object(-1) {}, Me.IsOkOperationCompleted, userState)
        End Sub
        
        Private Sub OnIsOkOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsOkCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsOkCompleted(Me, New IsOkCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solberix.com/LastError", RequestNamespace:="http://solberix.com/", ResponseNamespace:="http://solberix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LastError() As String
            ' Sends no arguments and returns the reply's single string element.
            Dim results() As Object = Me.Invoke("LastError", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub LastErrorAsync()
            Me.LastErrorAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub LastErrorAsync(ByVal userState As Object)
            If (Me.LastErrorOperationCompleted Is Nothing) Then
                Me.LastErrorOperationCompleted = AddressOf Me.OnLastErrorOperationCompleted
            End If
            Me.InvokeAsync("LastError", New Object(-1) {}, Me.LastErrorOperationCompleted, userState)
        End Sub
        
        Private Sub OnLastErrorOperationCompleted(ByVal arg As Object)
            If (Not (Me.LastErrorCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent LastErrorCompleted(Me, New LastErrorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Forwards cancellation for the call started with this userState to the base class.
            ' That call's handler then sees Cancelled set, and reading Result throws.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Reports whether an address points at localhost on port 1024 or above, ignoring case in
        ''' the host name, and the constructor and Url setter use it to drive the credential switch.
        ''' Example: localhost on port 8080 gives True, localhost on the default HTTP port 80 gives
        ''' False, and any other host gives False.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' Returns False for Nothing or the String.Empty instance without parsing anything.
                Return false
            End If
            ' Text that is not an absolute URI makes the Uri constructor throw, and the exception
            ' reaches the constructor or the Url setter that called this.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2556.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://solberix.com/")>  _
    Partial Public Class SQLiteResult
        
        ''' <summary>
        ''' Backing fields for the four reply values. XmlSerializer fills them through the public
        ''' properties below, matching element names in the service's XML namespace.
        ''' </summary>
        Private tableField As DataTable
        
        Private isOkField As Boolean
        
        Private lastErrorField As String
        
        Private lastIDField As Long
        
        '''<remarks/>
        Public Property Table() As DataTable
            Get
                Return Me.tableField
            End Get
            Set
                Me.tableField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property IsOk() As Boolean
            Get
                Return Me.isOkField
            End Get
            Set
                Me.isOkField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LastError() As String
            Get
                Return Me.lastErrorField
            End Get
            Set
                Me.lastErrorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LastID() As Long
            Get
                Return Me.lastIDField
            End Get
            Set
                Me.lastIDField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SelectSQLCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw reply objects handed over from InvokeCompletedEventArgs; index 0 is the
        ''' operation's return value.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As SQLiteResult
            Get
                ' RaiseExceptionIfNecessary throws when the call failed or was cancelled, so
                ' Result is only readable after success. Handlers can check Error and Cancelled
                ' first, since those do not throw.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),SQLiteResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ExecSQLCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As SQLiteResult
            Get
                Me.RaiseExceptionIfNecessary
                ' Is guarded the same way as SelectSQL's Result, so a failed or cancelled ExecSQL
                ' throws here instead of returning.
                Return CType(Me.results(0),SQLiteResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ExecSQL_IDCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As SQLiteResult
            Get
                Me.RaiseExceptionIfNecessary
                ' Throws after a failure or cancellation, otherwise casts the single reply element
                ' to SQLiteResult.
                Return CType(Me.results(0),SQLiteResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class IsOkCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Throws after a failure or cancellation, otherwise unboxes the single reply
                ' element to Boolean.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class LastErrorCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Throws after a failure or cancellation, otherwise returns the reply element as
                ' String.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
