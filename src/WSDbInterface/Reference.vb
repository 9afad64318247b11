' Proxies two SOAP operations, Execute and UpdateBatch, through one client class, and offers each
' of them as a blocking call, a Begin/End pair, and an Async method with its own completion event.
' Both operations take ErrorText as an in/out value: it is sent in the request and replaced from
' the second slot of the reply array. The endpoint address comes from application settings in the
' constructor. The shadowed Url and UseDefaultCredentials properties share a flag, so credentials
' switched on automatically for a localhost endpoint are turned off when the address moves to
' another host. Two event-args classes copy the reply array and rethrow any failure when a caller
' reads them.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WSDbInterface
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="DbInterfaceSoap", [Namespace]:="http://torvavel.com/DbInterface")>  _
    Public Class DbInterface
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first ExecuteAsync call and then reused, so every Execute completion goes
        ''' through OnExecuteOperationCompleted.
        ''' </summary>
        Private ExecuteOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Kept separate from the Execute delegate, so each operation's completions raise only that
        ''' operation's event.
        ''' </summary>
        Private UpdateBatchOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials were switched on by the localhost check in the
        ''' constructor; any write through UseDefaultCredentials sets it True, and after that the
        ''' Url setter never changes the credentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = Global.ElriLin.My.MySettings.Default.ElriLin_WSDbInterface_DbInterface
            ' The property setter marks the value as explicit, so the flag is reset afterwards; if
            ' the order were reversed, the flag would stay True and a later remote address would
            ' still carry default credentials.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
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
                ' Credentials are cleared only when the old address is localhost on port 1024 or
                ' higher, they were set automatically, and the new address is not local in that
                ' sense. For example, moving from localhost port 5000 to a remote host turns them
                ' off, and moving between two high localhost ports does not.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                ' The assignment comes after the check, which needs the previous address.
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Records a deliberate choice, so the Url setter will not override it.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event ExecuteCompleted As ExecuteCompletedEventHandler
        
        Public Event UpdateBatchCompleted As UpdateBatchCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://torvavel.com/DbInterface/Execute", RequestNamespace:="http://torvavel.com/DbInterface", ResponseNamespace:="http://torvavel.com/DbInterface", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Execute(ByVal CityId As String, ByVal SQLEncrypted As String, ByVal DbFile As Integer, ByVal CursorType As Integer, ByVal CommandType As Integer, ByVal LockType As Integer, ByRef ErrorText As String, ByVal SqlHash As String) As String
            ' The array order must match Execute's parameter list, because Invoke serializes by
            ' the method found under that name; ErrorText is sent with whatever value the caller
            ' passed in.
            Dim results() As Object = Me.Invoke("Execute", New Object() {CityId, SQLEncrypted, DbFile, CursorType, CommandType, LockType, ErrorText, SqlHash})
            ' The reply array holds the return value first and then ByRef values in declaration
            ' order, so results(1) is the ErrorText returned by the service and replaces the
            ' caller's variable.
            ErrorText = CType(results(1),String)
            Return CType(results(0),String)
        End Function
        
        Public Function BeginExecute(ByVal CityId As String, ByVal SQLEncrypted As String, ByVal DbFile As Integer, ByVal CursorType As Integer, ByVal CommandType As Integer, ByVal LockType As Integer, ByVal ErrorText As String, ByVal SqlHash As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' ErrorText is only sent here; the returned value is read back through EndExecute.
            Return Me.BeginInvoke("Execute", New Object() {CityId, SQLEncrypted, DbFile, CursorType, CommandType, LockType, ErrorText, SqlHash}, callback, asyncState)
        End Function
        
        Public Function EndExecute(ByVal asyncResult As System.IAsyncResult, ByRef ErrorText As String) As String
            ' Waits if needed and rethrows a failed call before any slot is read; asyncResult must
            ' be the object returned by BeginExecute.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ErrorText = CType(results(1),String)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ExecuteAsync(ByVal CityId As String, ByVal SQLEncrypted As String, ByVal DbFile As Integer, ByVal CursorType As Integer, ByVal CommandType As Integer, ByVal LockType As Integer, ByVal ErrorText As String, ByVal SqlHash As String)
            ' Passing Nothing as userState allows only one untagged call to be distinguished by
            ' the completion handler.
            Me.ExecuteAsync(CityId, SQLEncrypted, DbFile, CursorType, CommandType, LockType, ErrorText, SqlHash, Nothing)
        End Sub
        
        Public Overloads Sub ExecuteAsync(ByVal CityId As String, ByVal SQLEncrypted As String, ByVal DbFile As Integer, ByVal CursorType As Integer, ByVal CommandType As Integer, ByVal LockType As Integer, ByVal ErrorText As String, ByVal SqlHash As String, ByVal userState As Object)
            ' Builds the delegate once, the first time it is needed, and reuses it for every later
            ' call.
            If (Me.ExecuteOperationCompleted Is Nothing) Then
                Me.ExecuteOperationCompleted = AddressOf Me.OnExecuteOperationCompleted
            End If
            ' The ErrorText value goes out with the request, but its updated value reaches the
            ' caller only through ExecuteCompletedEventArgs.ErrorText.
            Me.InvokeAsync("Execute", New Object() {CityId, SQLEncrypted, DbFile, CursorType, CommandType, LockType, ErrorText, SqlHash}, Me.ExecuteOperationCompleted, userState)
        End Sub
        
        Private Sub OnExecuteOperationCompleted(ByVal arg As Object)
            ' Raises the event only when a handler is attached; otherwise the completion is
            ' silently discarded.
            If (Not (Me.ExecuteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ExecuteCompleted(Me, New ExecuteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://torvavel.com/DbInterface/UpdateBatch", RequestNamespace:="http://torvavel.com/DbInterface", ResponseNamespace:="http://torvavel.com/DbInterface", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateBatch(ByVal CityId As String, ByRef ErrorText As String, ByVal rsInput As String) As Integer
            ' Same order rule as Execute: CityId, ErrorText and rsInput must stay in the order of
            ' UpdateBatch's parameters.
            Dim results() As Object = Me.Invoke("UpdateBatch", New Object() {CityId, ErrorText, rsInput})
            ErrorText = CType(results(1),String)
            ' results(0) is converted to Integer; with Option Strict Off the conversion happens at
            ' run time and throws if the value cannot be converted.
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginUpdateBatch(ByVal CityId As String, ByVal ErrorText As String, ByVal rsInput As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("UpdateBatch", New Object() {CityId, ErrorText, rsInput}, callback, asyncState)
        End Function
        
        Public Function EndUpdateBatch(ByVal asyncResult As System.IAsyncResult, ByRef ErrorText As String) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' results(1) again carries the service's ErrorText back into the caller's variable.
            ErrorText = CType(results(1),String)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub UpdateBatchAsync(ByVal CityId As String, ByVal ErrorText As String, ByVal rsInput As String)
            Me.UpdateBatchAsync(CityId, ErrorText, rsInput, Nothing)
        End Sub
        
        Public Overloads Sub UpdateBatchAsync(ByVal CityId As String, ByVal ErrorText As String, ByVal rsInput As String, ByVal userState As Object)
            If (Me.UpdateBatchOperationCompleted Is Nothing) Then
                Me.UpdateBatchOperationCompleted = AddressOf Me.OnUpdateBatchOperationCompleted
            End If
            ' userState is the key that CancelAsync and the UpdateBatchCompleted handler use to
            ' recognize this call.
            Me.InvokeAsync("UpdateBatch", New Object() {CityId, ErrorText, rsInput}, Me.UpdateBatchOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateBatchOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateBatchCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The full reply array is handed over, so the event args can expose both the count
                ' and ErrorText.
                RaiseEvent UpdateBatchCompleted(Me, New UpdateBatchCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Passes the userState given to ExecuteAsync or UpdateBatchAsync on to the base class,
            ' which cancels the matching pending call.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing counts as not local before New Uri runs; a relative or malformed address
            ' makes New Uri throw.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Only the host localhost, compared without case, on port 1024 or above counts as
            ' local; localhost on port 80 returns False.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ExecuteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws when the call failed or was cancelled, so slot 0 is read only after
                ' success.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        Public ReadOnly Property ErrorText() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Second slot of the reply; throws under the same conditions as Result.
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub ExecuteCompletedEventHandler(ByVal sender As Object, ByVal e As ExecuteCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UpdateBatchCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 0 holds the integer returned by UpdateBatch; a failed or cancelled call
                ' throws before it is read.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
        
        Public ReadOnly Property ErrorText() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 1 holds the service's ErrorText; a failed or cancelled call throws before
                ' it is read.
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub UpdateBatchCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateBatchCompletedEventArgs)
End Namespace
