Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WSDocInterface
    
    ''' <summary>
    ''' SOAP client for the document service. Update sends one ParmText, and the server's message
    ''' comes back in ErrorText.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="DocInterfaceSoap", [Namespace]:="http://torvavel.com/DocInterface")>  _
    Public Class DocInterface
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Reads the endpoint address from application settings once, at construction; changing the
        ''' setting later does not move an instance already created unless its Url is reassigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = Global.ElriLin.My.MySettings.Default.ElriLin_localhost_DocInterface
        End Sub
        
        ''' <summary>
        ''' The SOAP action and both namespaces must match the service binding exactly. Wrapped,
        ''' literal style sends ParmText and ErrorText as child elements of a single Update element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://torvavel.com/DocInterface/Update", RequestNamespace:="http://torvavel.com/DocInterface", ResponseNamespace:="http://torvavel.com/DocInterface", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Update(ByVal ParmText As String, ByRef ErrorText As String) As Integer
            ' ErrorText is ByRef, so it travels in the request as well. Invoke returns the
            ' response's out values by position: element 0 is the function result and element 1 is
            ' the new ErrorText.
            Dim results() As Object = Me.Invoke("Update", New Object() {ParmText, ErrorText})
            ' The caller's ErrorText is overwritten here before the result is returned, whatever
            ' value it held going in.
            ErrorText = CType(results(1),String)
            Return CType(results(0),Integer)
        End Function
    End Class
    
    ''' <summary>
    ''' Holds the outcome of an asynchronous Update in the same two-element layout that Invoke
    ''' returns, together with any error, cancellation flag and caller state.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UpdateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' The array is kept as given and read only through the properties below, so its element
        ''' order must stay result first, ErrorText second.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                ' RaiseExceptionIfNecessary throws if the call failed or was cancelled, so Result
                ' never hands back a value from a failed call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
        
        Public ReadOnly Property ErrorText() As String
            Get
                ' Checks the error and cancel state before each read, just as Result does, so
                ' either property can be read first.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub UpdateCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateCompletedEventArgs)
End Namespace
