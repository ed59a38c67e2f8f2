''' <summary>
''' One entry of a code list (a finger, for example): shown in a list by its Description.
''' </summary>
Public Class clsCode

    Private m_sC_ID As String = ""
    Private m_sCode As String = ""
    Private m_sDescription As String = ""

    Public Property C_ID() As String
        Get
            Return m_sC_ID
        End Get
        Set(ByVal Value As String)
            m_sC_ID = Value
        End Set
    End Property

    Public Property Code() As String
        Get
            Return m_sCode
        End Get
        Set(ByVal Value As String)
            m_sCode = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_sDescription
        End Get
        Set(ByVal Value As String)
            m_sDescription = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return m_sDescription
    End Function

End Class
