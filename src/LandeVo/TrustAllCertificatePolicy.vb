Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Public Class TrustAllCertificatePolicy
    Implements System.Net.ICertificatePolicy

    ''' <summary>
    ''' Ignores all four arguments, including the certificateProblem code, and returns True, so when
    ''' this policy is installed every certificate presented for any request is accepted.
    ''' </summary>
    Public Function CheckValidationResult(ByVal srvPoint As ServicePoint, _
                     ByVal certificate As X509Certificate, ByVal request As WebRequest, _
                     ByVal certificateProblem As Integer) _
                     As Boolean _
                     Implements System.Net.ICertificatePolicy.CheckValidationResult

        Return True

    End Function

End Class
