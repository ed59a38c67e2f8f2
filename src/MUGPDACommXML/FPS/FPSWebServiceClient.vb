Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace FPS

    ''' <summary>
    ''' SOAP client proxy of the FPS web service (logon, device registration, search). Its replies
    ''' are the types of FPSWebService.asmx.vb, in their XML namespace.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Web.Services.WebServiceBindingAttribute(Name:="FPSWebServiceSoap", [Namespace]:=FPSWebService.NS)> _
    Public Class FPSWebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Serves both as the XML namespace of every request and reply element and as the prefix of
        ''' each SOAP action, so it must match the service's namespace exactly.
        ''' </summary>
        Friend Const NS As String = "http://biometrics.example/FPS/FPSService"

        ''' <summary>
        ''' Document-style SOAP: the action header is NS &amp; "/UserLogon" and the parameters
        ''' become child elements named after the parameters, in that namespace.
        ''' </summary>
        <SoapDocumentMethod(NS & "/UserLogon", RequestNamespace:=NS, ResponseNamespace:=NS)> _
        Public Function UserLogon(ByVal UserName As String, ByVal Password As String) As UserLogonRet
            ' Invoke finds the method by name and takes the arguments in the order of its
            ' parameter list; element 0 of its result is the return value, cast to the reply type.
            Return CType(Me.Invoke("UserLogon", New Object() {UserName, Password})(0), UserLogonRet)
        End Function

        <SoapDocumentMethod(NS & "/ChangePassword", RequestNamespace:=NS, ResponseNamespace:=NS)> _
        Public Function ChangePassword(ByVal UserName As String, ByVal OldPassword As String, ByVal NewPassword As String) As Ret
            Return CType(Me.Invoke("ChangePassword", New Object() {UserName, OldPassword, NewPassword})(0), Ret)
        End Function

        <SoapDocumentMethod(NS & "/RegisterDevice", RequestNamespace:=NS, ResponseNamespace:=NS)> _
        Public Function RegisterDevice(ByVal MachineName As String, ByVal DeviceType As String, ByVal UserName As String, ByVal DeviceId As String, ByVal DeviceModel As String) As Ret
            ' The array must follow the parameter order exactly, since swapped strings such as
            ' DeviceId and DeviceModel would still be sent without any error.
            Return CType(Me.Invoke("RegisterDevice", New Object() {MachineName, DeviceType, UserName, DeviceId, DeviceModel})(0), Ret)
        End Function

        <SoapDocumentMethod(NS & "/RegisterDeviceResults", RequestNamespace:=NS, ResponseNamespace:=NS)> _
        Public Function RegisterDeviceResults(ByVal DeviceId As String) As DeviceRegistrationRet
            Return CType(Me.Invoke("RegisterDeviceResults", New Object() {DeviceId})(0), DeviceRegistrationRet)
        End Function

        <SoapDocumentMethod(NS & "/Search", RequestNamespace:=NS, ResponseNamespace:=NS)> _
        Public Function Search(ByVal Print1() As Byte, ByVal Finger1 As Integer, ByVal Print2() As Byte, ByVal Finger2 As Integer, _
                               ByVal MachineName As String, ByVal DeviceId As String, ByVal UserName As String) As SearchRet
            ' The print byte arrays travel as base64 text in the SOAP body; the ReferenceId in the
            ' reply is what SearchResults and SearchResultReturn take.
            Return CType(Me.Invoke("Search", New Object() {Print1, Finger1, Print2, Finger2, MachineName, DeviceId, UserName})(0), SearchRet)
        End Function

        <SoapDocumentMethod(NS & "/SearchResults", RequestNamespace:=NS, ResponseNamespace:=NS)> _
        Public Function SearchResults(ByVal ReferenceId As String) As SearchResultsRet
            ' Called with the ReferenceId from Search to learn whether the search is still running
            ' and how many hits it has found.
            Return CType(Me.Invoke("SearchResults", New Object() {ReferenceId})(0), SearchResultsRet)
        End Function

        <SoapDocumentMethod(NS & "/SearchResultReturn", RequestNamespace:=NS, ResponseNamespace:=NS)> _
        Public Function SearchResultReturn(ByVal ReferenceId As String, ByVal Index As Integer) As SearchResultReturnRet
            ' Index selects one hit of that search; clsMUGPDACommXML passes it through unchanged,
            ' counting hits from 1.
            Return CType(Me.Invoke("SearchResultReturn", New Object() {ReferenceId, Index})(0), SearchResultReturnRet)
        End Function
    End Class

End Namespace
