' A SOAP client proxy for a remote web service, reached over HTTP at the address held in Url. Each
' remote operation has a blocking method plus a Begin/End pair for asynchronous use. Every method
' puts its arguments into an object array in the service's parameter order and hands it to the
' base class Invoke or BeginInvoke. The response comes back as an object array: element 0 is the
' return value and the later elements are the ByRef values in their declared order, which the
' method copies back to the caller. Url is the one piece of state all calls share.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MUGRemoteServer
    
    ''' <summary>
    ''' Including Object() lets the XML serializer write and read object arrays found where a plain
    ''' Object is declared, such as arrays nested inside the elements of oArgs.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="MUGRemoteServiceSoap", [Namespace]:="http://tempuri.org/"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(Object()))> _
    Public Class MUGRemoteService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' The default endpoint is the local machine, so a caller aiming at another server must
            ' assign Url after construction and before the first call.
            Me.Url = "http://localhost/MUGRemoteServer/MUGRemoteService.asmx"
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TestConnection", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TestConnection() As Boolean
            ' New Object(-1) {} is an empty argument array because the operation takes no
            ' parameters, and results(0) carries the Boolean reply.
            Dim results() As Object = Me.Invoke("TestConnection", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginTestConnection(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TestConnection", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndTestConnection(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HandleRequestSimple", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HandleRequestSimple(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByRef sLastError As String) As Integer
            ' sLastError is sent as an input and also returned; results(0) is the Integer result
            ' and results(1) is the updated error text. If the array order differs from the
            ' service's parameter order, values land in the wrong SOAP elements.
            Dim results() As Object = Me.Invoke("HandleRequestSimple", New Object() {iClientVersion, sAssembly, sMethod, sLastError})
            sLastError = CType(results(1),String)
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' The ByRef parameters of the blocking form are taken ByVal here, because updated values
        ''' come back only through the matching End call.
        ''' </summary>
        Public Function BeginHandleRequestSimple(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByVal sLastError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("HandleRequestSimple", New Object() {iClientVersion, sAssembly, sMethod, sLastError}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' asyncResult must be the object returned by BeginHandleRequestSimple, and the ByRef
        ''' output is filled only once this End call completes the request.
        ''' </summary>
        Public Function EndHandleRequestSimple(ByVal asyncResult As System.IAsyncResult, ByRef sLastError As String) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sLastError = CType(results(1),String)
            Return CType(results(0),Integer)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HandleRequest", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HandleRequest(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            ' The whole oArgs array is sent and then replaced by the array the service returns, so
            ' the caller's variable ends up pointing at a new array rather than one changed in
            ' place. For example, sending {1, "a"} gives back a new array in results(1), and
            ' results(2) holds sLastError.
            Dim results() As Object = Me.Invoke("HandleRequest", New Object() {iClientVersion, sAssembly, sMethod, oArgs, sLastError})
            oArgs = CType(results(1),Object())
            sLastError = CType(results(2),String)
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Passing oArgs ByVal means the caller's array is not replaced until EndHandleRequest is
        ''' called.
        ''' </summary>
        Public Function BeginHandleRequest(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByVal oArgs() As Object, ByVal sLastError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("HandleRequest", New Object() {iClientVersion, sAssembly, sMethod, oArgs, sLastError}, callback, asyncState)
        End Function
        
        Public Function EndHandleRequest(ByVal asyncResult As System.IAsyncResult, ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            oArgs = CType(results(1),Object())
            sLastError = CType(results(2),String)
            Return CType(results(0),Integer)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HandleRequestWithState", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HandleRequestWithState(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByRef sSessionID As String, ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            ' The session ID makes a round trip along with the arguments: results(1) is the
            ' session ID, results(2) the argument array and results(3) the error text, with the
            ' Integer result at index 0.
            Dim results() As Object = Me.Invoke("HandleRequestWithState", New Object() {iClientVersion, sAssembly, sMethod, sSessionID, oArgs, sLastError})
            sSessionID = CType(results(1),String)
            oArgs = CType(results(2),Object())
            sLastError = CType(results(3),String)
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginHandleRequestWithState(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByVal sSessionID As String, ByVal oArgs() As Object, ByVal sLastError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("HandleRequestWithState", New Object() {iClientVersion, sAssembly, sMethod, sSessionID, oArgs, sLastError}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The three ByRef outputs are assigned in the same index order as the blocking form,
        ''' starting with the session ID at results(1).
        ''' </summary>
        Public Function EndHandleRequestWithState(ByVal asyncResult As System.IAsyncResult, ByRef sSessionID As String, ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sSessionID = CType(results(1),String)
            oArgs = CType(results(2),Object())
            sLastError = CType(results(3),String)
            Return CType(results(0),Integer)
        End Function
        
    End Class
    
End Namespace
