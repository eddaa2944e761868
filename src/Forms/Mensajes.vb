Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class Mensajes
    Inherits Form

    Public Sub New(ByVal Usuario As CLS_USUARIO)
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "Mensajes"
    End Sub
End Class
End Namespace
