Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class Calculadora
    Inherits Form

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Calcula_(ByVal sender As Object)
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "Calculadora"
    End Sub
End Class
End Namespace
