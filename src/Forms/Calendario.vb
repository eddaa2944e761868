Namespace Forms
''' <summary>
''' Calendario de un mes para escoger una fecha.
''' </summary>
Public Class Calendario

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Abre el calendario en la fecha del control (una caja de texto) y, al aceptar, le escribe la
    ''' fecha escogida en formato corto.
    ''' </summary>
    Public Sub Fecha_(ByVal sender As Object)
        Dim destino As Control = TryCast(sender, Control)
        If TypeOf destino Is Form Then destino = Nothing
        If destino IsNot Nothing AndAlso IsDate(destino.Text) Then mcFecha.SetDate(CDate(destino.Text))
        If Me.ShowDialog() = DialogResult.OK AndAlso destino IsNot Nothing Then
            destino.Text = mcFecha.SelectionStart.ToShortDateString()
        End If
    End Sub

End Class
End Namespace
