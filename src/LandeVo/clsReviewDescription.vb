Option Explicit On
Option Strict On

''' <summary>
''' Holds one review description with integer hit and arrest flags.
''' </summary>
Public Class clsReviewDescription

    ''' <summary>
    ''' The description
    ''' </summary>
    Private m_sDescription As String
    Public Property Description() As String
        Get
            Return Me.m_sDescription
        End Get
        Set(ByVal sVal As String)
            Me.m_sDescription = sVal
        End Set
    End Property

    ''' <summary>
    ''' Indicates if the description is for a hit
    ''' </summary>
    Private m_iIsHit As Integer
    ''' <summary>
    ''' The value is stored as given with no range check. The constructor starts it at 0.
    ''' </summary>
    Public Property IsHit() As Integer
        Get
            Return Me.m_iIsHit
        End Get
        Set(ByVal iVal As Integer)
            Me.m_iIsHit = iVal
        End Set
    End Property

    ''' <summary>
    ''' Indicates if the hit is an arrest hit
    ''' </summary>
    Private m_iIsArrest As Integer
    Public Property IsArrest() As Integer
        Get
            Return Me.m_iIsArrest
        End Get
        Set(ByVal iVal As Integer)
            Me.m_iIsArrest = iVal
        End Set
    End Property

    ''' <summary>
    ''' Creates a new review Description object
    ''' </summary>
    Public Sub New()
        ' Starting with an empty string means Description is never Nothing unless a caller sets it
        ' that way.
        Me.Description = String.Empty
        Me.IsHit = 0
        Me.IsArrest = 0
    End Sub

End Class
