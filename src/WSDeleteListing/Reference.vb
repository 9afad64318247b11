' Proxies one SOAP operation, Execute, which takes a city identifier, a listing number and a user
' identifier, returns a Boolean, and hands back an error message through ErrorText. The operation
' can be called blocking, through BeginExecute/EndExecute, or through ExecuteAsync with the
' ExecuteCompleted event. The constructor reads the endpoint from application settings. The
' shadowed Url and UseDefaultCredentials properties work together through one flag, so
' automatically enabled credentials for a localhost endpoint are switched off when the address
' changes to a non-local one. The completion event args rethrow a failure before exposing the
' reply values.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WSDeleteListing
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="DeleteListingSoap", [Namespace]:="http://torvavel.com/DeleteListing")>  _
    Public Class DeleteListing
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first ExecuteAsync call and reused by every later one.
        ''' </summary>
        Private ExecuteOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Tracks whether credentials were set automatically (False) or by a caller (True); only
        ''' the automatic case lets the Url setter turn them off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = Global.ElriLin.My.MySettings.Default.ElriLin_WSDeleteListing_DeleteListing
            ' The order is needed because the UseDefaultCredentials setter makes the flag True, so
            ' the flag is cleared afterwards to mark the choice as automatic.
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
                ' Example: with an automatic localhost address on port 8080, assigning a remote
                ' host clears the credentials, while assigning localhost on port 8081 keeps them.
                ' If a caller has set UseDefaultCredentials, nothing changes here.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                ' Written last, so the check above still sees the address being replaced.
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' From now on, Url changes keep the caller's setting.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event ExecuteCompleted As ExecuteCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://torvavel.com/DeleteListing/Execute", RequestNamespace:="http://torvavel.com/DeleteListing", ResponseNamespace:="http://torvavel.com/DeleteListing", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Execute(ByVal CityId As String, ByVal MlsNumber As Long, ByVal UserId As String, ByRef ErrorText As String) As Boolean
            ' The elements follow Execute's parameter order, which Invoke relies on when it
            ' serializes by method name; ErrorText goes out with its current value.
            Dim results() As Object = Me.Invoke("Execute", New Object() {CityId, MlsNumber, UserId, ErrorText})
            ' Slot 1 is the first ByRef value in the reply; it overwrites the caller's ErrorText,
            ' and slot 0 is the Boolean result.
            ErrorText = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginExecute(ByVal CityId As String, ByVal MlsNumber As Long, ByVal UserId As String, ByVal ErrorText As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' ErrorText is passed by value here, so its reply value is available only from
            ' EndExecute.
            Return Me.BeginInvoke("Execute", New Object() {CityId, MlsNumber, UserId, ErrorText}, callback, asyncState)
        End Function
        
        Public Function EndExecute(ByVal asyncResult As System.IAsyncResult, ByRef ErrorText As String) As Boolean
            ' asyncResult must come from BeginExecute; EndInvoke rethrows a failure before the
            ' slots are read.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ErrorText = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub ExecuteAsync(ByVal CityId As String, ByVal MlsNumber As Long, ByVal UserId As String, ByVal ErrorText As String)
            Me.ExecuteAsync(CityId, MlsNumber, UserId, ErrorText, Nothing)
        End Sub
        
        Public Overloads Sub ExecuteAsync(ByVal CityId As String, ByVal MlsNumber As Long, ByVal UserId As String, ByVal ErrorText As String, ByVal userState As Object)
            If (Me.ExecuteOperationCompleted Is Nothing) Then
                ' The delegate is built once and shared by every later call.
                Me.ExecuteOperationCompleted = AddressOf Me.OnExecuteOperationCompleted
            End If
            ' userState tags the call, so the ExecuteCompleted handler and CancelAsync can tell
            ' calls apart.
            Me.InvokeAsync("Execute", New Object() {CityId, MlsNumber, UserId, ErrorText}, Me.ExecuteOperationCompleted, userState)
        End Sub
        
        Private Sub OnExecuteOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the completion is ignored.
            If (Not (Me.ExecuteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ExecuteCompleted(Me, New ExecuteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing is treated as not local; a non-absolute or malformed address makes New Uri
            ' throw.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Both tests must pass: the host is localhost, compared without case, and the port is
            ' 1024 or above. For example, localhost on port 80 returns False.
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
        
        Public ReadOnly Property Result() As Boolean
            Get
                ' A failed or cancelled call throws here before slot 0 is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        Public ReadOnly Property ErrorText() As String
            Get
                ' Slot 1 holds the service's ErrorText, available only after a successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub ExecuteCompletedEventHandler(ByVal sender As Object, ByVal e As ExecuteCompletedEventArgs)
End Namespace
