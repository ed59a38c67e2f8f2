Imports System.Reflection

Public Module ProgramStart
    ''' <summary>
    ''' Starts a program's main form as its program does (in a message loop of its own) and answers
    ''' each dialog and message box with oAnswer until the program ends; gives each one's type and
    ''' text (a message box's message).
    ''' </summary>
    Public Function StartProgram(ByVal oNewForm As Func(Of Form), ByVal oAnswer As DialogResult) As List(Of String)
        Dim sSeen As New List(Of String)
        Dim oThread As New Threading.Thread(
            Sub()
                Dim oTimer As New Timer With {.Interval = 50}
                AddHandler oTimer.Tick,
                    Sub()
                        For Each oForm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                            If Not oForm.Visible OrElse Not oForm.Modal Then Continue For
                            Dim oText As FieldInfo = oForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                            sSeen.Add(oForm.GetType().Name & ": " & If(oText Is Nothing, oForm.Text, oText.GetValue(oForm)))
                            oForm.DialogResult = oAnswer
                        Next
                    End Sub
                oTimer.Start()
                Application.Run(oNewForm())
                oTimer.Dispose()
            End Sub)
        oThread.Start()
        oThread.Join()
        Return sSeen
    End Function
End Module
