Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class Agenda
    Inherits Form

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "Agenda"
    End Sub
End Class
End Namespace
