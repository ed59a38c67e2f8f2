Imports System.Web.Services
Imports System.Web.Services.Protocols

''' <summary>
''' SOAP client proxy of the MU update service (MU.asmx). The SOAP actions and namespaces must
''' equal what the server declares.
''' </summary>
<System.ComponentModel.DesignerCategoryAttribute("code"), _
 WebServiceBindingAttribute(Name:="MUSoap", [Namespace]:="http://tempuri.org/")> _
Public Class MU
    Inherits SoapHttpClientProtocol

    ' One line per update file of the application: its MD5 (32 hex digits), a space, its name.
    <SoapDocumentMethodAttribute("http://tempuri.org/GetFileList", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
    Public Function GetFileList(ByVal sDeviceId As String, ByVal sAppName As String) As String()
        Dim results() As Object = Me.Invoke("GetFileList", New Object() {sDeviceId, sAppName})
        Return CType(results(0), String())
    End Function

    <SoapDocumentMethodAttribute("http://tempuri.org/GetFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
    Public Function GetFile(ByVal sAppName As String, ByVal sFileName As String) As Byte()
        Dim results() As Object = Me.Invoke("GetFile", New Object() {sAppName, sFileName})
        Return CType(results(0), Byte())
    End Function
End Class
