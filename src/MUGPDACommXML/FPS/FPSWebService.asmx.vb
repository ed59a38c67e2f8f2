' Declares the result classes of the FPS service calls, each shaped for XmlSerializer so that its
' public fields become XML elements in one shared FPS namespace. Every class carries a Success
' flag and an ErrorStr text. Each class then adds the payload of one kind of call, such as a
' reference id, lists of past searches with their states, hit counts, or an image with matching
' prompt and value arrays.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Data.Odbc
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Data.SqlClient

Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace FPS
    ''' <summary>
    ''' The XmlType namespace sets the namespace of this type in the serialized XML, so changing the
    ''' string changes the wire format for any client built against it. DebuggerStepThrough makes
    ''' the debugger step over the class.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
    System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://biometrics.example/FPS/FPSService")> _
    Public Class SearchRet
        ''' <summary>
        ''' Public fields are serialized as elements named after the fields, so renaming one renames
        ''' the element that clients read.
        ''' </summary>
        Public Success As Boolean
        Public ErrorStr As String

        Public ReferenceId As String

    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
    System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://biometrics.example/FPS/FPSService")> _
    Public Class UserLogonRet

        Public Success As Boolean
        Public ErrorStr As String
        Public Warning As Boolean
        Public WarningMsg As String
    End Class
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
    System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://biometrics.example/FPS/FPSService")> _
    Public Class DeviceRegistrationRet

        Public Success As Boolean
        Public ErrorStr As String
        Public RegistrationPending As Boolean
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
    System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://biometrics.example/FPS/FPSService")> _
    Public Class Ret
        Public Success As Boolean
        Public ErrorStr As String

    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
    System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://biometrics.example/FPS/FPSService")> _
    Public Class SearchHistoryAllRet
        Public Success As Boolean
        Public ErrorStr As String

        ''' <summary>
        ''' ReferenceIdsCount is sent as its own element beside this array, and nothing in the class
        ''' keeps the two in step, so whoever fills the object must set both.
        ''' </summary>
        Public ReferenceIds() As String

        Public ReferenceIdsCount As Integer

        Public SearchPending() As Boolean

        Public NumberOfHits() As Integer

        Public SearchFailure() As Boolean

        Public SearchFailureMsg() As String

        Public SearchDT() As String
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
    System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://biometrics.example/FPS/FPSService")> _
    Public Class SearchHistoryRet
        Public Success As Boolean
        Public ErrorStr As String

        Public ReferenceIds() As String

        Public ReferenceIdsCount As Integer
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
    System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://biometrics.example/FPS/FPSService")> _
    Public Class SearchResultReturnTRet

        Public Success As Boolean
        Public ErrorStr As String

        ''' <summary>
        ''' Image here is a string, unlike SearchResultReturnRet, where the same element carries raw
        ''' bytes encoded as base64Binary.
        ''' </summary>
        Public Image As String

        Public DataPrompts() As String

        Public DataVals() As String

        Public NumDataItems As Integer

    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
    System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://biometrics.example/FPS/FPSService")> _
    Public Class SearchResultReturnRet

        Public Success As Boolean
        Public ErrorStr As String

        ''' <summary>
        ''' The base64Binary data type makes XmlSerializer write the byte array as Base64 text and
        ''' read it back into bytes.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> _
        Public Image() As Byte

        Public DataPrompts() As String

        Public DataVals() As String

        Public NumDataItems As Integer
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
    System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://biometrics.example/FPS/FPSService")> _
    Public Class SearchResultsRet
        Public Success As Boolean
        Public ErrorStr As String
        ''' <summary>
        ''' SearchPending and NumberOfHits are single values here, whereas SearchHistoryAllRet holds
        ''' one of each per array position.
        ''' </summary>
        Public SearchPending As Boolean
        Public NumberOfHits As Integer
    End Class

End Namespace
