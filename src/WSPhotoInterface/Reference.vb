' Calls a remote photo SOAP web service with two operations: one uploads a byte array under a file
' name with a numeric function code, and one runs a batch update for a city and returns a Long.
' Each operation can be called three ways: as a blocking call, as a Begin/End pair around an
' IAsyncResult, or as an event-based Async overload whose completion is routed through a cached
' callback that raises a Completed event. The endpoint is read from application settings at
' construction. The Url and UseDefaultCredentials overrides share a flag that decides whether
' default credentials stay on when the endpoint moves away from a local high-port host. Batch
' results reach event handlers through BatchUpdateCompletedEventArgs, whose Result property
' rethrows any failure before it reads the value.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WSPhotoInterface
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PhotoInterfaceSoap", [Namespace]:="http://listings.example/PhotoInterface")>  _
    Public Class PhotoInterface
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Stays Nothing until the first UploadPhotoFileAsync call creates it, and the same
        ''' delegate is reused for every later call.
        ''' </summary>
        Private UploadPhotoFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private BatchUpdateOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether UseDefaultCredentials was chosen by a caller rather than switched on
        ''' automatically for a local endpoint; the Url setter reads it before it turns credentials
        ''' off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Assigning through Me.Url runs the overriding setter below, so the local-endpoint
            ' credential check applies to the configured address too.
            Me.Url = Global.ElriLin.My.MySettings.Default.ElriLin_WSPhotoInterface_PhotoInterface
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' This must run after the assignment above, because the UseDefaultCredentials
                ' setter sets the flag to true. Resetting it marks the credentials as automatic,
                ' so a later move to a non-local URL may drop them.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Overloads Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writing to MyBase rather than Me leaves the explicit flag unchanged, so the
                    ' change still counts as automatic.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Overloads Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' From now on, any URL change keeps whatever value the caller chose.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event UploadPhotoFileCompleted As UploadPhotoFileCompletedEventHandler
        
        '''<remarks/>
        Public Event BatchUpdateCompleted As BatchUpdateCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://listings.example/PhotoInterface/UploadPhotoFile", RequestNamespace:="http://listings.example/PhotoInterface", ResponseNamespace:="http://listings.example/PhotoInterface", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub UploadPhotoFile(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Data() As Byte, ByVal UploadFileName As String, ByVal UploadFunction As Long)
            ' The service returns no value, so the result array from Invoke is discarded; faults
            ' surface as exceptions from Invoke.
            Me.Invoke("UploadPhotoFile", New Object() {Data, UploadFileName, UploadFunction})
        End Sub
        
        '''<remarks/>
        Public Function BeginUploadPhotoFile(ByVal Data() As Byte, ByVal UploadFileName As String, ByVal UploadFunction As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("UploadPhotoFile", New Object() {Data, UploadFileName, UploadFunction}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Sub EndUploadPhotoFile(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UploadPhotoFileAsync(ByVal Data() As Byte, ByVal UploadFileName As String, ByVal UploadFunction As Long)
            Me.UploadPhotoFileAsync(Data, UploadFileName, UploadFunction, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UploadPhotoFileAsync(ByVal Data() As Byte, ByVal UploadFileName As String, ByVal UploadFunction As Long, ByVal userState As Object)
            ' The completion delegate is built lazily and cached, so repeated async calls do not
            ' allocate a new one each time.
            If (Me.UploadPhotoFileOperationCompleted Is Nothing) Then
                Me.UploadPhotoFileOperationCompleted = AddressOf Me.OnUploadPhotoFileOperationCompleted
            End If
            ' The argument order must match the service's parameter order, because the object
            ' array is mapped positionally onto the SOAP message.
            Me.InvokeAsync("UploadPhotoFile", New Object() {Data, UploadFileName, UploadFunction}, Me.UploadPhotoFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnUploadPhotoFileOperationCompleted(ByVal arg As Object)
            ' UploadPhotoFileCompletedEvent is the event's backing delegate and is Nothing when no
            ' handler is attached, in which case the completion is silently dropped.
            If (Not (Me.UploadPhotoFileCompletedEvent) Is Nothing) Then
                ' The base class delivers completions as InvokeCompletedEventArgs. Only the error,
                ' the cancellation flag and the user state are passed on, since this operation has
                ' no result.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UploadPhotoFileCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://listings.example/PhotoInterface/BatchUpdate", RequestNamespace:="http://listings.example/PhotoInterface", ResponseNamespace:="http://listings.example/PhotoInterface", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function BatchUpdate(ByVal CityId As String, ByVal BatchFileName As String, ByVal PhotoType As Long) As Long
            Dim results() As Object = Me.Invoke("BatchUpdate", New Object() {CityId, BatchFileName, PhotoType})
            ' The single return value is in slot 0 and is converted to Long; this cast fails if
            ' the response carries a value that cannot convert.
            Return CType(results(0),Long)
        End Function
        
        '''<remarks/>
        Public Function BeginBatchUpdate(ByVal CityId As String, ByVal BatchFileName As String, ByVal PhotoType As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("BatchUpdate", New Object() {CityId, BatchFileName, PhotoType}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndBatchUpdate(ByVal asyncResult As System.IAsyncResult) As Long
            ' EndInvoke rethrows any failure of the call started by BeginBatchUpdate before the
            ' result is read.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Long)
        End Function
        
        '''<remarks/>
        Public Overloads Sub BatchUpdateAsync(ByVal CityId As String, ByVal BatchFileName As String, ByVal PhotoType As Long)
            Me.BatchUpdateAsync(CityId, BatchFileName, PhotoType, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub BatchUpdateAsync(ByVal CityId As String, ByVal BatchFileName As String, ByVal PhotoType As Long, ByVal userState As Object)
            If (Me.BatchUpdateOperationCompleted Is Nothing) Then
                Me.BatchUpdateOperationCompleted = AddressOf Me.OnBatchUpdateOperationCompleted
            End If
            Me.InvokeAsync("BatchUpdate", New Object() {CityId, BatchFileName, PhotoType}, Me.BatchUpdateOperationCompleted, userState)
        End Sub
        
        Private Sub OnBatchUpdateOperationCompleted(ByVal arg As Object)
            If (Not (Me.BatchUpdateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The raw results array is passed through unread; it is only read when a handler
                ' asks for Result.
                RaiseEvent BatchUpdateCompleted(Me, New BatchUpdateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending InvokeAsync call whose userState matches, so callers must pass a
            ' distinct userState per call in order to cancel a specific one.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The Uri constructor throws on a string that is not an absolute URI, so a malformed
            ' Url assignment fails here before the URL is stored.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class BatchUpdateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the SOAP response values as received, where slot 0 is the Long returned by the
        ''' batch update.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Long
            Get
                ' Throws if the call failed or was cancelled, so results is never read in those
                ' cases, where it may not hold a value.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Long)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub BatchUpdateCompletedEventHandler(ByVal sender As Object, ByVal e As BatchUpdateCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub UploadPhotoFileCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
End Namespace
