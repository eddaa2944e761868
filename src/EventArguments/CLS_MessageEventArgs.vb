' Event data carrying one message string, set by the constructor yet still writable afterward.
Imports System
Namespace EventArguments
    Public Class CLS_MessageEventArgs
        Inherits EventArgs

        Sub New(ByVal Message As String)
            Me.Message = Message
        End Sub
        Property Message As String
    End Class
End Namespace
