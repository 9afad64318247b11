Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WSMatchMakerInterface
    
    ''' <summary>
    ''' SOAP client for the MatchMaker file service: upload, download, list and delete files.
    ''' DownloadFile reports a missing file through ErrorText.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="MatchMakerInterfaceSoap", [Namespace]:="http://torvavel.com/MatchMakerInterface")>  _
    Public Class MatchMakerInterface
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' The endpoint comes from application settings, so pointing this client at another server
        ''' is a configuration change rather than a code change.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = Global.ElriLin.My.MySettings.Default.ElriLin_WSMatchMakerInterface_MatchMakerInterface
        End Sub
        
        ''' <summary>
        ''' The base64Binary data type sends Data as base64 text inside the XML element, so the
        ''' payload grows by about a third: a 3000-byte file travels as 4000 characters.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://torvavel.com/MatchMakerInterface/UploadFile", RequestNamespace:="http://torvavel.com/MatchMakerInterface", ResponseNamespace:="http://torvavel.com/MatchMakerInterface", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub UploadFile(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Data() As Byte, ByVal FileName As String)
            ' There are no out values, so the array from Invoke is discarded. A server fault
            ' reaches the caller only as an exception thrown from Invoke.
            Me.Invoke("UploadFile", New Object() {Data, FileName})
        End Sub
        
        ''' <summary>
        ''' The returned bytes are also declared base64Binary, so the response text is decoded back
        ''' into a Byte array before it reaches the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://torvavel.com/MatchMakerInterface/DownloadFile", RequestNamespace:="http://torvavel.com/MatchMakerInterface", ResponseNamespace:="http://torvavel.com/MatchMakerInterface", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DownloadFile(ByVal FileName As String, ByRef ErrorText As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' FileName and the current ErrorText are sent by position. ErrorText goes out because
            ' it is ByRef, and its reply replaces it on the next line.
            Dim results() As Object = Me.Invoke("DownloadFile", New Object() {FileName, ErrorText})
            ' ErrorText is assigned before the bytes are returned, so callers should inspect it
            ' alongside the returned array rather than relying on an exception.
            ErrorText = CType(results(1),String)
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' One string is sent and one string comes back. The client does not parse or validate
        ''' either; both are passed through as plain text.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://torvavel.com/MatchMakerInterface/ListProspects", RequestNamespace:="http://torvavel.com/MatchMakerInterface", ResponseNamespace:="http://torvavel.com/MatchMakerInterface", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ListProspects(ByVal Data As String) As String
            Dim results() As Object = Me.Invoke("ListProspects", New Object() {Data})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The three arguments are sent in this order. DeleteFunction is passed through untouched
        ''' as an integer, so its meaning rests with the service alone.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://torvavel.com/MatchMakerInterface/DeleteFile", RequestNamespace:="http://torvavel.com/MatchMakerInterface", ResponseNamespace:="http://torvavel.com/MatchMakerInterface", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub DeleteFile(ByVal CityId As String, ByVal FileName As String, ByVal DeleteFunction As Integer)
            ' Nothing is returned, so a completed call shows only that no exception was raised,
            ' not what the service actually deleted.
            Me.Invoke("DeleteFile", New Object() {CityId, FileName, DeleteFunction})
        End Sub
    End Class
    
    ''' <summary>
    ''' Carries the results of an asynchronous DownloadFile: element 0 holds the bytes and element 1
    ''' holds ErrorText, matching the synchronous order.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DownloadFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Byte()
            Get
                ' Throws instead of returning bytes when the call failed or was cancelled, so
                ' reading Result after an error cannot yield a partial file.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
        
        Public ReadOnly Property ErrorText() As String
            Get
                ' ErrorText is guarded the same way as Result, so a cancelled download cannot be
                ' mistaken for a server-reported message.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' ListProspects has a single out value, so only Result is exposed and it reads element 0 of
    ''' the stored array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ListProspectsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Result raises any stored error or cancellation before the string is cast and
                ' returned.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub DeleteFileCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub DownloadFileCompletedEventHandler(ByVal sender As Object, ByVal e As DownloadFileCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub ListProspectsCompletedEventHandler(ByVal sender As Object, ByVal e As ListProspectsCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub UploadFileCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
End Namespace
