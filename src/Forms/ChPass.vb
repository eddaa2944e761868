Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class ChPass
    Inherits Form

    Public Sub New(ByVal Usuario As CLS_USUARIO)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal Usuario As CLS_USUARIO, ByVal formPermisivos As Object)
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "ChPass"
    End Sub
End Class
End Namespace
