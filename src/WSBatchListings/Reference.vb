' Wraps one remote SOAP operation, Upload, in a client proxy that sends a record-set string along
' with city, user, access-level and database-version values and returns the service's reply. A
' caller can wait for the reply, use the Begin/End pair with an IAsyncResult, or call UploadAsync
' and handle UploadCompleted. The constructor reads the endpoint address from application
' settings. The shadowed Url and UseDefaultCredentials properties share a flag, so credentials
' switched on automatically for a localhost endpoint are switched off again when the address moves
' elsewhere. Completion data passes from the base class's InvokeCompletedEventArgs into
' UploadCompletedEventArgs.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WSBatchListings
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="BatchListingsSoap", [Namespace]:="http://torvavel.com/BatchListings")>  _
    Public Class BatchListings
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first UploadAsync call and reused by every later one, so each
        ''' asynchronous upload reports to OnUploadOperationCompleted through the same delegate.
        ''' </summary>
        Private UploadOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials are on because the address was detected as
        ''' localhost; any assignment through UseDefaultCredentials makes it True, and then the Url
        ''' setter leaves the credentials alone.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = Global.ElriLin.My.MySettings.Default.ElriLin_WSBatchListings_BatchListings
            ' The property setter always marks the value as explicit, so the flag is reset on the
            ' next line; swapping these two lines would leave the flag True, and a later move to a
            ' remote address would keep sending default credentials.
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
                ' All three conditions must hold: the current address is localhost on port 1024 or
                ' higher, the credentials were set automatically, and the new address is not such
                ' a localhost address. For example, going from localhost port 8080 to a remote
                ' host clears them, while going to localhost port 9000 keeps them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                ' The base address is written only after the check, because the check must read
                ' the old value.
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event UploadCompleted As UploadCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://torvavel.com/BatchListings/Upload", RequestNamespace:="http://torvavel.com/BatchListings", ResponseNamespace:="http://torvavel.com/BatchListings", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Upload(ByVal rsInput As String, ByVal CityId As String, ByVal UserId As String, ByVal UserAccessLevel As Long, ByVal DbVersion As Long) As Object
            ' Invoke looks up the proxy method by the name given and serializes the array against
            ' that method's parameter list, so the elements must keep Upload's parameter order;
            ' results(0) is the deserialized return value, and a SOAP fault surfaces here as an
            ' exception.
            Dim results() As Object = Me.Invoke("Upload", New Object() {rsInput, CityId, UserId, UserAccessLevel, DbVersion})
            Return CType(results(0),Object)
        End Function
        
        Public Function BeginUpload(ByVal rsInput As String, ByVal CityId As String, ByVal UserId As String, ByVal UserAccessLevel As Long, ByVal DbVersion As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The same request without blocking; asyncState comes back on the IAsyncResult, which
            ' must later be passed to EndUpload.
            Return Me.BeginInvoke("Upload", New Object() {rsInput, CityId, UserId, UserAccessLevel, DbVersion}, callback, asyncState)
        End Function
        
        Public Function EndUpload(ByVal asyncResult As System.IAsyncResult) As Object
            ' EndInvoke waits if the call has not finished and rethrows any error the call met.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Object)
        End Function
        
        Public Overloads Sub UploadAsync(ByVal rsInput As String, ByVal CityId As String, ByVal UserId As String, ByVal UserAccessLevel As Long, ByVal DbVersion As Long)
            Me.UploadAsync(rsInput, CityId, UserId, UserAccessLevel, DbVersion, Nothing)
        End Sub
        
        Public Overloads Sub UploadAsync(ByVal rsInput As String, ByVal CityId As String, ByVal UserId As String, ByVal UserAccessLevel As Long, ByVal DbVersion As Long, ByVal userState As Object)
            ' Lazy creation of the delegate means an instance that never calls UploadAsync never
            ' allocates it.
            If (Me.UploadOperationCompleted Is Nothing) Then
                Me.UploadOperationCompleted = AddressOf Me.OnUploadOperationCompleted
            End If
            ' userState tags this call, so the same value identifies it in UploadCompleted and in
            ' CancelAsync.
            Me.InvokeAsync("Upload", New Object() {rsInput, CityId, UserId, UserAccessLevel, DbVersion}, Me.UploadOperationCompleted, userState)
        End Sub
        
        Private Sub OnUploadOperationCompleted(ByVal arg As Object)
            ' The event is raised only when a handler is attached; without one the result is
            ' dropped.
            If (Not (Me.UploadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UploadCompleted(Me, New UploadCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing address counts as not local, so New Uri is never given Nothing; an address
            ' that is not an absolute URI makes New Uri throw.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            ' The host must equal localhost ignoring case and the port must be at least 1024, so
            ' localhost on port 80 or a numeric loopback address returns False.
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
    Public Class UploadCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Object
            Get
                ' Throws when the call failed or was cancelled, so results(0) is read only after a
                ' successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub UploadCompletedEventHandler(ByVal sender As Object, ByVal e As UploadCompletedEventArgs)
End Namespace
