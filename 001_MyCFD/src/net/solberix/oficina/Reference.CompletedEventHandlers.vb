' Declares the delegate signatures that subscribers attach to completion events of asynchronous
' calls. Each delegate takes the sender and an event-args object of its own matching type, so a
' handler can read the outcome of one specific operation without casting.
Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace net.solberix.oficina
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")>  _
    Public Delegate Sub IsOkCompletedEventHandler(ByVal sender As Object, ByVal e As IsOkCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")>  _
    Public Delegate Sub ExecSQLCompletedEventHandler(ByVal sender As Object, ByVal e As ExecSQLCompletedEventArgs)
    
    ''' <summary>
    ''' The ID variant gets its own handler and args type, separate from plain ExecSQL, so the two
    ''' completions are never mixed up.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")>  _
    Public Delegate Sub ExecSQL_IDCompletedEventHandler(ByVal sender As Object, ByVal e As ExecSQL_IDCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")>  _
    Public Delegate Sub SelectSQLCompletedEventHandler(ByVal sender As Object, ByVal e As SelectSQLCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")>  _
    Public Delegate Sub LastErrorCompletedEventHandler(ByVal sender As Object, ByVal e As LastErrorCompletedEventArgs)
    
End Namespace
