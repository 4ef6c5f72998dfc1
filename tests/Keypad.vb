Imports System.Reflection

''' <summary>
''' Drives a form as the keypad does: each key is pressed and released on the control that has the
''' focus at that moment, through the control's own KeyDown and KeyUp events.
''' </summary>
Public Module Keypad
    Public Sub Press(ByVal form As Form, ByVal ParamArray keyCodes() As Keys)
        For Each keyCode As Keys In keyCodes
            Raise(form.ActiveControl, "OnKeyDown", keyCode)
            If form.IsDisposed Then Exit For
            Raise(form.ActiveControl, "OnKeyUp", keyCode)
        Next
    End Sub

    ''' <summary>
    ''' Presses the keys on the next message box, once its modal loop runs.
    ''' </summary>
    Public Sub AnswerNextBox(ByVal ParamArray keyCodes() As Keys)
        Dim answer As New Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    Dim box As Form = Application.OpenForms.OfType(Of UI.MessageBoxForm)().FirstOrDefault()
                                    If box Is Nothing Then Return
                                    answer.Dispose()
                                    Press(box, keyCodes)
                                End Sub
        answer.Start()
    End Sub

    Private Sub Raise(ByVal target As Control, ByVal name As String, ByVal keyCode As Keys)
        GetType(Control).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, New Object() {New KeyEventArgs(keyCode)})
    End Sub
End Module
