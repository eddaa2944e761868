Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class xLogin
    Inherits Form

    Public bSalir As Boolean

    Public Sub New(ByVal Usuario As CLS_USUARIO)
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "xLogin"
    End Sub
End Class
End Namespace
