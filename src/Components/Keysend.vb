Namespace Components
''' <summary>
''' Sends keystrokes (SendKeys syntax) to the control that has the focus.
''' </summary>
Public Class Keysend
    Public Shared Sub Sendkey(ByVal Keys As String, ByVal Wait As Integer)
        If Wait <> 0 Then
            SendKeys.SendWait(Keys)
        Else
            SendKeys.Send(Keys)
        End If
    End Sub
End Class
End Namespace
