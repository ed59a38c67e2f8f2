' Calls the MUGRemoteService SOAP web service from the client side, with every request routed
' through SoapHttpClientProtocol. Each remote operation appears three times: a blocking call built
' on Invoke, and a Begin/End pair built on BeginInvoke and EndInvoke for asynchronous use. The End
' call must receive the IAsyncResult that its Begin call returned. Replies come back as an object
' array whose first slot is the return value and whose later slots are the updated ByRef arguments
' in declaration order. The constructor sets a local endpoint as the default, and callers can
' replace it through Url before any call.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MUGRemoteServer
    
    ''' <summary>
    ''' The binding name and tempuri.org namespace must match the service description. XmlInclude of
    ''' Object() lets the serializer accept object arrays where only Object is declared, as can
    ''' happen inside oArgs.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="MUGRemoteServiceSoap", [Namespace]:="http://tempuri.org/"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(Object()))>  _
    Public Class MUGRemoteService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Url is only a default; callers that target another server assign Url after construction
        ''' and before the first call.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = "http://localhost/MUGRemoteServer/MUGRemoteService.asmx"
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TestConnection", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TestConnection() As Boolean
            ' New Object(-1) {} is an empty array because the operation takes no parameters. The
            ' string passed to Invoke must match this method's name so that the SOAP attribute on
            ' it is found.
            Dim results() As Object = Me.Invoke("TestConnection", New Object(-1) {})
            ' results(0) holds the return value, and a value that cannot be converted to Boolean
            ' raises InvalidCastException.
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginTestConnection(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' BeginInvoke returns at once, and the reply is read only when EndTestConnection is
            ' given this IAsyncResult.
            Return Me.BeginInvoke("TestConnection", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndTestConnection(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TestFunction", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TestFunction(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String) As String
            ' Arguments are placed in the order of the method's parameters, which is the order
            ' they are written into the wrapped request element.
            Dim results() As Object = Me.Invoke("TestFunction", New Object() {iClientVersion, sAssembly, sMethod})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginTestFunction(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TestFunction", New Object() {iClientVersion, sAssembly, sMethod}, callback, asyncState)
        End Function
        
        Public Function EndTestFunction(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HandleRequestSimple", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HandleRequestSimple(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByRef sLastError As String) As Integer
            ' sLastError is ByRef, so its current value is sent and the reply's copy replaces it.
            ' results(1) is that updated string, while results(0) is the Integer return.
            Dim results() As Object = Me.Invoke("HandleRequestSimple", New Object() {iClientVersion, sAssembly, sMethod, sLastError})
            sLastError = CType(results(1),String)
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginHandleRequestSimple(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByVal sLastError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' sLastError is taken ByVal here because the Begin call only sends it; the updated
            ' value comes back through the ByRef parameter of EndHandleRequestSimple.
            Return Me.BeginInvoke("HandleRequestSimple", New Object() {iClientVersion, sAssembly, sMethod, sLastError}, callback, asyncState)
        End Function
        
        Public Function EndHandleRequestSimple(ByVal asyncResult As System.IAsyncResult, ByRef sLastError As String) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Slot order matches the synchronous call: slot 0 is the return value and slot 1 is
            ' the out string.
            sLastError = CType(results(1),String)
            Return CType(results(0),Integer)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HandleRequest", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HandleRequest(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            ' Both oArgs and sLastError are ByRef, so results(1) carries the reply's argument
            ' array and results(2) the error text. The caller's oArgs variable is reassigned to
            ' the array from the reply.
            Dim results() As Object = Me.Invoke("HandleRequest", New Object() {iClientVersion, sAssembly, sMethod, oArgs, sLastError})
            oArgs = CType(results(1),Object())
            sLastError = CType(results(2),String)
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginHandleRequest(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByVal oArgs() As Object, ByVal sLastError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("HandleRequest", New Object() {iClientVersion, sAssembly, sMethod, oArgs, sLastError}, callback, asyncState)
        End Function
        
        Public Function EndHandleRequest(ByVal asyncResult As System.IAsyncResult, ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Slot order follows the ByRef parameters of HandleRequest: slot 1 is oArgs and slot 2
            ' is sLastError.
            oArgs = CType(results(1),Object())
            sLastError = CType(results(2),String)
            Return CType(results(0),Integer)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HandleRequestWithState", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HandleRequestWithState(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByRef sSessionID As String, ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            ' sSessionID is sent and then overwritten by the reply, so reusing the same variable
            ' for the next call sends back what the service returned. Slots 1 to 3 hold
            ' sSessionID, oArgs and sLastError in that order.
            Dim results() As Object = Me.Invoke("HandleRequestWithState", New Object() {iClientVersion, sAssembly, sMethod, sSessionID, oArgs, sLastError})
            sSessionID = CType(results(1),String)
            oArgs = CType(results(2),Object())
            sLastError = CType(results(3),String)
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginHandleRequestWithState(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByVal sSessionID As String, ByVal oArgs() As Object, ByVal sLastError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The ByRef values of the synchronous form are taken ByVal here and sent as they are;
            ' EndHandleRequestWithState hands back their updated versions.
            Return Me.BeginInvoke("HandleRequestWithState", New Object() {iClientVersion, sAssembly, sMethod, sSessionID, oArgs, sLastError}, callback, asyncState)
        End Function
        
        Public Function EndHandleRequestWithState(ByVal asyncResult As System.IAsyncResult, ByRef sSessionID As String, ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sSessionID = CType(results(1),String)
            ' Reading a slot out of order, for instance taking oArgs from slot 1, would cast the
            ' session string to Object() and fail with InvalidCastException.
            oArgs = CType(results(2),Object())
            sLastError = CType(results(3),String)
            Return CType(results(0),Integer)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HandleRequestRetXML", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HandleRequestRetXML(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByVal oArgs() As Object) As String
            ' Unlike HandleRequest, oArgs is ByVal here, so only the single String return comes
            ' back and the argument array is not updated from the reply.
            Dim results() As Object = Me.Invoke("HandleRequestRetXML", New Object() {iClientVersion, sAssembly, sMethod, oArgs})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginHandleRequestRetXML(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByVal oArgs() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' EndHandleRequestRetXML takes no ByRef parameters because this operation returns only
            ' the string in slot 0.
            Return Me.BeginInvoke("HandleRequestRetXML", New Object() {iClientVersion, sAssembly, sMethod, oArgs}, callback, asyncState)
        End Function
        
        Public Function EndHandleRequestRetXML(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class
    
End Namespace
