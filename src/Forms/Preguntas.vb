Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class Preguntas
    Inherits Form

    Public userInitials As String
    Public userName As String
    Public userLevel As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "Preguntas"
    End Sub
End Class
End Namespace
