Imports System.Reflection

''' <summary>
''' Raises keys and focus changes through a control's own protected On... methods, as Windows Forms
''' does when a user types.
''' </summary>
Module UserInput

    Private Sub Raise(ByVal target As Control, ByVal method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, New Object() {e})
    End Sub

    ''' <summary>Returns True when the control refused the key.</summary>
    Function Press(ByVal box As TextBoxBase, ByVal key As Char) As Boolean
        Dim e As New KeyPressEventArgs(key)
        Raise(box, "OnKeyPress", e)
        Return e.Handled
    End Function

    ''' <summary>Presses each key and, where it is not refused, puts it in at the caret.</summary>
    Sub TypeIn(ByVal box As TextBoxBase, ByVal keys As String)
        For Each key As Char In keys
            If Not Press(box, key) Then box.SelectedText = key
        Next
    End Sub

    Sub KeyDown(ByVal target As Control, ByVal key As Keys)
        Raise(target, "OnKeyDown", New KeyEventArgs(key))
    End Sub

    Sub KeyUp(ByVal target As Control, ByVal key As Keys)
        Raise(target, "OnKeyUp", New KeyEventArgs(key))
    End Sub

    Sub Leave(ByVal target As Control)
        Raise(target, "OnLeave", EventArgs.Empty)
    End Sub

    Sub Click(ByVal target As Control)
        Raise(target, "OnClick", EventArgs.Empty)
    End Sub

    ''' <summary>Presses and releases the left button at a point of the control.</summary>
    Sub ClickAt(ByVal target As Control, ByVal point As Drawing.Point)
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, point.X, point.Y, 0)
        Raise(target, "OnMouseDown", e)
        Raise(target, "OnMouseUp", e)
    End Sub

End Module
