Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class Calendario
    Inherits Form

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Fecha_(ByVal sender As Object)
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "Calendario"
    End Sub
End Class
End Namespace
