Namespace Components
Public Class DataGridEnterEvent
    Inherits DataGrid

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        ' Enter is turned into a Tab keystroke sent through Keysend.Sendkey, and returning True
        ' stops the grid's own Enter handling.
        If msg.WParam.ToInt32() = Keys.Enter Then
            Keysend.Sendkey("{TAB}", 0)
            Return True
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)

    End Function

End Class
End Namespace
