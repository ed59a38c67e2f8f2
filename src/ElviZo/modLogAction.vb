''' <summary>
''' Writes an action of a user at a location to the server's action log (procedure LogAction).
''' </summary>
Module modLogAction

    ''' <summary>
    ''' Returns 0 when the action was logged, else 1 with the reason in sError.
    ''' </summary>
    Public Function LogAction(ByVal sCommURL As String, ByVal sSQLServer As String, ByVal sDSN As String, _
            ByVal sDBUserName As String, ByVal sDBPassword As String, ByVal sSite As String, _
            ByVal sUserName As String, ByVal sAction As String, ByRef sError As String) As Integer
        On Error GoTo ErrorHandler
        Dim pParams As New Collection
        Dim pComm As New MUGPDACommXML.clsMUGPDACommXML

        pParams.Add(New MUGPDACommXML.clsCommDBParam("LocationCode", 1, False, sSite, Nothing, False))
        pParams.Add(New MUGPDACommXML.clsCommDBParam("UserName", 2, False, sUserName, Nothing, False))
        pParams.Add(New MUGPDACommXML.clsCommDBParam("Action", 3, False, sAction, Nothing, False))

        With pComm
            .CommURL = sCommURL
            .SQLServer = sSQLServer
            .DSN = sDSN
            .DBUserName = sDBUserName
            .DBPassword = sDBPassword

            If .ExecuteProcedure("LogAction", False, False, MUGPDACommXML.return_type.MUXML_LONG, pParams) <> 0 Then
                sError = .LastError()
                LogAction = 1
                Exit Function
            End If
        End With

        LogAction = 0
        Exit Function

ErrorHandler:
        sError = "modLogAction.LogAction: " & Err.Number & " - " & Err.Description
        LogAction = 1
    End Function

End Module
