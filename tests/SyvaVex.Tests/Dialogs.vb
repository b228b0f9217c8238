''' <summary>
''' Answers the message boxes that the code shows while an action runs, as a user pressing OK
''' would, and gives back their texts; any other window that opens is closed and listed by its
''' type name in brackets.
''' </summary>
Module Dialogs
    Function AnswerMessageBoxes(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           texts.Add(MessageText(f))
                                           f.Close()
                                       ElseIf f.Modal Then
                                           texts.Add("[" & f.GetType().Name & "]")
                                           f.Close()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return texts
    End Function

    ''' <summary>Mono's message box keeps its text in this field.</summary>
    Function MessageText(ByVal f As Form) As String
        Return CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
    End Function
End Module
