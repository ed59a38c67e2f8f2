''' <summary>
''' Finger numbers as the server takes them: 1-10 from the right thumb to the left little finger,
''' 0 for an unknown finger.
''' </summary>
Public Class clsFingers

    Public Enum Fingers
        Unknown = 0
        RightThumb = 1
        RightIndex = 2
        RightMiddle = 3
        RightRing = 4
        RightLittle = 5
        LeftThumb = 6
        LeftIndex = 7
        LeftMiddle = 8
        LeftRing = 9
        LeftLittle = 10
    End Enum

    ''' <summary>
    ''' The number of a two-letter finger code ("RI" is RightIndex); any other text is Unknown.
    ''' </summary>
    Public Function GetPrintNumber(ByVal sCode As String) As Fingers
        Select Case sCode
            Case "RT"
                Return Fingers.RightThumb
            Case "RI"
                Return Fingers.RightIndex
            Case "RM"
                Return Fingers.RightMiddle
            Case "RR"
                Return Fingers.RightRing
            Case "RL"
                Return Fingers.RightLittle
            Case "LT"
                Return Fingers.LeftThumb
            Case "LI"
                Return Fingers.LeftIndex
            Case "LM"
                Return Fingers.LeftMiddle
            Case "LR"
                Return Fingers.LeftRing
            Case "LL"
                Return Fingers.LeftLittle
        End Select
        Return Fingers.Unknown
    End Function

End Class
