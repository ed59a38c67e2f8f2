Imports System.Web.Services
Imports System.Web.Services.Protocols

''' <summary>
''' SOAP client proxy of the FIO file service (FIO.asmx). The SOAP actions and namespaces must
''' equal what the server declares.
''' </summary>
<System.ComponentModel.DesignerCategoryAttribute("code"), _
 WebServiceBindingAttribute(Name:="FIOSoap", [Namespace]:="http://tempuri.org/")> _
Public Class FIO
    Inherits SoapHttpClientProtocol

    ''' <summary>
    ''' The wrapped literal style sends bMapPath and sFileName, in this order, as child elements of
    ''' a FileExists element in the tempuri namespace.
    ''' </summary>
    <SoapDocumentMethodAttribute("http://tempuri.org/FileExists", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
    Public Function FileExists(ByVal bMapPath As Boolean, ByVal sFileName As String) As Boolean
        ' Invoke waits for the server's reply. A SOAP fault or a network failure raises an
        ' exception to the caller.
        Dim results() As Object = Me.Invoke("FileExists", New Object() {bMapPath, sFileName})
        Return CType(results(0), Boolean)
    End Function

    <SoapDocumentMethodAttribute("http://tempuri.org/ReadFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
    Public Function ReadFile(ByVal bMapPath As Boolean, ByVal sFileName As String) As Byte()
        ' The reply's single result carries the file's bytes, which the serializer decodes from
        ' base64 into the array returned here.
        Dim results() As Object = Me.Invoke("ReadFile", New Object() {bMapPath, sFileName})
        Return CType(results(0), Byte())
    End Function
End Class
