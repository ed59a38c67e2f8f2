' Holds lookup tables and small parsers for an identification request: an enum of print positions,
' parallel RFP code and description lists, and a positional flag string of request options. The
' constructor fills both lists at the same indices, so entry i of one list pairs with entry i of
' the other. The Is…RFP predicates, GetPrintNumber and the ParseSettings helpers read only their
' arguments and share no state with the lists.
Option Explicit On
Option Strict On

Public Class clsFLRapidID

    ''' <summary>
    ''' Values 1–10 are single fingers, 11–14 are slaps and 15–22 are palm areas; GetPrintNumber
    ''' only yields 1–10 or Invalid.
    ''' </summary>
    Public Enum Fingers
        Invalid = -1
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

        LeftSlap = 11
        LeftThumbSlap = 12
        RightThumbSlap = 13
        RightSlap = 14

        RightWriterPalm = 15
        RightLowerPalm = 16
        RightUpperPalm = 17
        LeftWriterPalm = 18
        LeftLowerPalm = 19
        LeftUpperPalm = 20
        LeftFullPalm = 21
        RightFullPalm = 22
    End Enum

    Private m_sLastError As String = ""

    ''' <summary>
    ''' Bounds 0 to 16 give 17 slots, and the constructor leaves slots 7, 13 and 16 as empty
    ''' strings, so callers listing codes should skip empty entries.
    ''' </summary>
    Private m_sRFPCodeList(16) As String
    Private m_sRFPDescriptionList(16) As String

    Public Const sDEFAULTRFP As String = "003"

    ''' <summary>
    ''' Position 1 is the search/match selector read by ParseSettingsSearchMatch, and positions 2–7
    ''' are on/off flags addressed by the index constants below. This default decodes as Search,
    ''' full history on, summary off, SID only off, wants/warrants on, III status check on, III full
    ''' history on.
    ''' </summary>
    Public Const sDEFAULTSETTINGS As String = "1100111"
    Public Const iSettingsIndex_CriminalHistoryFull As Integer = 2
    Public Const iSettingsIndex_CriminalHistorySummary As Integer = 3
    Public Const iSettingsIndex_SIDOnly As Integer = 4
    Public Const iSettingsIndex_WantsWarrants As Integer = 5
    Public Const iSettingsIndex_IIIStatusCheck As Integer = 6
    Public Const iSettingsIndex_IIICriminalHistoryFull As Integer = 7

    ''' <summary>
    ''' Returns the field's array itself rather than a copy, so changes made by a caller alter this
    ''' instance's list; the same holds for the description list.
    ''' </summary>
    Public Function GetRFPCodeList() As String()

        Return m_sRFPCodeList
    End Function

    Public Function GetRFPDescriptionList() As String()

        Return m_sRFPDescriptionList
    End Function

    Public Function LastError() As String

        LastError = m_sLastError
    End Function

    ''' <summary>
    ''' Mid is 1-based, so iIndex uses the constants above directly. An index past the end yields ""
    ''' and so False, and only the exact character "1" counts as set. For example, "1100111" with
    ''' index 3 reads "0", giving False.
    ''' </summary>
    Public Function ParseSettings(ByVal sSettings As String, ByVal iIndex As Integer) As Boolean

        Dim sTempSetting As String
        Dim bReturn As Boolean = False

        sTempSetting = Mid(sSettings, iIndex, 1)
        If sTempSetting = "1" Then bReturn = True

        Return bReturn
    End Function

    ''' <summary>
    ''' Reads only the first character: "1" gives Search, "2" gives Match, and anything else,
    ''' including an empty string, gives Unknown.
    ''' </summary>
    Public Function ParseSettingsSearchMatch(ByVal sSettings As String) As String

        Dim sTempSetting As String
        Dim sReturn As String

        sTempSetting = Mid(sSettings, 1, 1)
        If sTempSetting = "1" Then
            sReturn = "Search"
        ElseIf sTempSetting = "2" Then
            sReturn = "Match"
        Else
            sReturn = "Unknown"
        End If

        Return sReturn
    End Function

    ''' <summary>
    ''' These predicates compare the whole three-digit code, so "8" or " 008" do not match.
    ''' </summary>
    Public Function IsDNARFP(ByVal sRFP As String) As Boolean
        Return sRFP = "008"
    End Function

    Public Function IsRISCRFP(ByVal sRFP As String) As Boolean
        Return sRFP = "009" Or sRFP = "013" Or sRFP = "015" Or sRFP = "016"
    End Function

    Public Function IsSORFP(ByVal sRFP As String) As Boolean
        Return sRFP = "002"
    End Function

    ''' <summary>
    ''' Maps two-letter labels, side (R or L) then finger (T, I, M, R, L), to values 1–10. Slap and
    ''' palm positions have no label here and, like any unknown text, return Invalid.
    ''' </summary>
    Public Function GetPrintNumber(ByVal sLabel As String) As Fingers

        Select Case sLabel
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
            Case Else
                Return Fingers.Invalid
        End Select
    End Function

    Public Sub New()

        Dim iLoop As Integer

        ' Every slot is blanked first so the gaps left below hold "" rather than Nothing.
        For iLoop = LBound(m_sRFPCodeList) To UBound(m_sRFPCodeList)
            m_sRFPCodeList(iLoop) = ""
            m_sRFPDescriptionList(iLoop) = ""
        Next iLoop

        ' Each code sits at the index one less than its numeric value, with its description at the
        ' same index.
        m_sRFPCodeList(0) = "001"
        m_sRFPDescriptionList(0) = "Probationer Identification"
        m_sRFPCodeList(1) = "002"
        m_sRFPDescriptionList(1) = "Sex Offender Re-Registration"
        m_sRFPCodeList(2) = sDEFAULTRFP
        m_sRFPDescriptionList(2) = "Other"
        m_sRFPCodeList(3) = "004"
        m_sRFPDescriptionList(3) = "Amnesia Victim"
        m_sRFPCodeList(4) = "005"
        m_sRFPDescriptionList(4) = "Compromised Identity/Identity Theft"
        m_sRFPCodeList(5) = "006"
        m_sRFPDescriptionList(5) = "Court Appearance"
        m_sRFPCodeList(6) = "007"
        m_sRFPDescriptionList(6) = "Deceased Unknown"
        m_sRFPCodeList(8) = "009"
        m_sRFPDescriptionList(8) = "Domestic Security"
        m_sRFPCodeList(9) = "010"
        m_sRFPDescriptionList(9) = "Inmate Intake/Release/Movement"
        m_sRFPCodeList(10) = "011"
        m_sRFPDescriptionList(10) = "Intelligence and Special Task Force"
        m_sRFPCodeList(11) = "012"
        m_sRFPDescriptionList(11) = "Medical"
        m_sRFPCodeList(12) = "013"
        m_sRFPDescriptionList(12) = "Road-Side Stop"
        m_sRFPCodeList(14) = "015"
        m_sRFPDescriptionList(14) = "Sex Offender ID with RISC"
        m_sRFPCodeList(15) = "016"
        m_sRFPDescriptionList(15) = "Inmate Release with RISC"
    End Sub

End Class
