Namespace Forms
''' <summary>
''' Calculadora de cuatro operaciones.
''' </summary>
Public Class Calculadora

    Private mAcumulado As Decimal = 0
    Private mOperacion As String = String.Empty
    ''' <summary>
    ''' True cuando el siguiente dígito empieza un número nuevo.
    ''' </summary>
    Private mNuevo As Boolean = True

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        btnPunto.Text = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    End Sub

    ''' <summary>
    ''' Abre la calculadora con el número del control (una caja de texto) y, al aceptar, le escribe el resultado.
    ''' </summary>
    Public Sub Calcula_(ByVal sender As Object)
        Dim destino As Control = TryCast(sender, Control)
        If TypeOf destino Is Form Then destino = Nothing
        If destino IsNot Nothing Then Decimal.TryParse(destino.Text, mAcumulado)
        txtPantalla.Text = mAcumulado.ToString("G29")
        ' Un "Error" en la pantalla no se escribe.
        If Me.ShowDialog() = DialogResult.OK AndAlso destino IsNot Nothing AndAlso txtPantalla.Text <> "Error" Then
            destino.Text = txtPantalla.Text
        End If
    End Sub

    Private Sub Digito_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn0.Click, btn1.Click, btn2.Click, btn3.Click, btn4.Click, btn5.Click, btn6.Click, btn7.Click, btn8.Click, btn9.Click, btnPunto.Click
        Dim texto As String = CType(sender, Button).Text
        If mNuevo Then
            txtPantalla.Text = "0"
            mNuevo = False
        End If
        If sender Is btnPunto Then
            If Not txtPantalla.Text.Contains(texto) Then txtPantalla.Text &= texto
        ElseIf txtPantalla.Text = "0" Then
            txtPantalla.Text = texto
        Else
            txtPantalla.Text &= texto
        End If
    End Sub

    Private Sub Operacion_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSuma.Click, btnResta.Click, btnMultiplica.Click, btnDivide.Click
        ' Dos operadores seguidos: vale el último.
        If Not mNuevo Then Opera_()
        mOperacion = CType(sender, Button).Text
    End Sub

    Private Sub btnIgual_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnIgual.Click
        Opera_()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAceptar.Click
        If mOperacion <> String.Empty Then Opera_()
    End Sub

    Private Sub btnLimpia_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLimpia.Click
        mAcumulado = 0
        mOperacion = String.Empty
        mNuevo = True
        txtPantalla.Text = "0"
    End Sub

    ''' <summary>
    ''' Aplica la operación pendiente al acumulado y la pantalla; una división entre cero o un
    ''' desbordamiento deja "Error" en la pantalla y el acumulado en cero.
    ''' </summary>
    Private Sub Opera_()
        Dim valor As Decimal
        Decimal.TryParse(txtPantalla.Text, valor)
        Try
            Select Case mOperacion
                Case "+" : mAcumulado += valor
                Case "−" : mAcumulado -= valor
                Case "×" : mAcumulado *= valor
                Case "÷" : mAcumulado /= valor
                Case Else : mAcumulado = valor
            End Select
            txtPantalla.Text = mAcumulado.ToString("G29")
        Catch ex As ArithmeticException
            mAcumulado = 0
            txtPantalla.Text = "Error"
        End Try
        mOperacion = String.Empty
        mNuevo = True
    End Sub

End Class
End Namespace
