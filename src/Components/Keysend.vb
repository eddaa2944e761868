Namespace Components
''' <summary>
''' Sends keystrokes (SendKeys syntax) to the control that has the focus.
''' </summary>
Public Class Keysend
    Private Const WM_KEYDOWN As Integer = &H100

    Public Shared Sub Sendkey(ByVal Keys As String, ByVal Wait As Integer)
        If Form.ActiveForm Is Nothing Then
            ' SendKeys writes to the active window and drops the keys when there is none (Mono on
            ' an X server without a window manager): the one key named in braces ("{TAB}") goes to
            ' the focused control, and up its parents until one takes it (a grid's cell editor
            ' leaves Tab to the grid).
            Dim key As Integer = [Enum].Parse(GetType(System.Windows.Forms.Keys), Keys.Trim("{"c, "}"c), True)
            Dim target As Control = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.ContainsFocus)
            Do While TypeOf target Is ContainerControl AndAlso CType(target, ContainerControl).ActiveControl IsNot Nothing
                target = CType(target, ContainerControl).ActiveControl
            Loop
            Do Until target Is Nothing OrElse target.PreProcessMessage(Message.Create(target.Handle, WM_KEYDOWN, New IntPtr(key), IntPtr.Zero))
                target = target.Parent
            Loop
        ElseIf Wait <> 0 Then
            SendKeys.SendWait(Keys)
        Else
            SendKeys.Send(Keys)
        End If
    End Sub
End Class
End Namespace
