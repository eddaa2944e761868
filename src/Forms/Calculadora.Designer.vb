Namespace Forms
Partial Class Calculadora
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Variable del diseñador requerida.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Limpiar los recursos que se estén utilizando.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents txtPantalla As System.Windows.Forms.TextBox
    Friend WithEvents btn7 As System.Windows.Forms.Button
    Friend WithEvents btn8 As System.Windows.Forms.Button
    Friend WithEvents btn9 As System.Windows.Forms.Button
    Friend WithEvents btnDivide As System.Windows.Forms.Button
    Friend WithEvents btn4 As System.Windows.Forms.Button
    Friend WithEvents btn5 As System.Windows.Forms.Button
    Friend WithEvents btn6 As System.Windows.Forms.Button
    Friend WithEvents btnMultiplica As System.Windows.Forms.Button
    Friend WithEvents btn1 As System.Windows.Forms.Button
    Friend WithEvents btn2 As System.Windows.Forms.Button
    Friend WithEvents btn3 As System.Windows.Forms.Button
    Friend WithEvents btnResta As System.Windows.Forms.Button
    Friend WithEvents btn0 As System.Windows.Forms.Button
    Friend WithEvents btnPunto As System.Windows.Forms.Button
    Friend WithEvents btnIgual As System.Windows.Forms.Button
    Friend WithEvents btnSuma As System.Windows.Forms.Button
    Friend WithEvents btnLimpia As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button

#Region " Código generado por el Diseñador de Windows Forms "
    '
    '''Método necesario para admitir el Diseñador, no se puede modificar 
    ''' el contenido del método con el editor de código .
    '''
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.txtPantalla = New System.Windows.Forms.TextBox()
        Me.btn7 = New System.Windows.Forms.Button()
        Me.btn8 = New System.Windows.Forms.Button()
        Me.btn9 = New System.Windows.Forms.Button()
        Me.btnDivide = New System.Windows.Forms.Button()
        Me.btn4 = New System.Windows.Forms.Button()
        Me.btn5 = New System.Windows.Forms.Button()
        Me.btn6 = New System.Windows.Forms.Button()
        Me.btnMultiplica = New System.Windows.Forms.Button()
        Me.btn1 = New System.Windows.Forms.Button()
        Me.btn2 = New System.Windows.Forms.Button()
        Me.btn3 = New System.Windows.Forms.Button()
        Me.btnResta = New System.Windows.Forms.Button()
        Me.btn0 = New System.Windows.Forms.Button()
        Me.btnPunto = New System.Windows.Forms.Button()
        Me.btnIgual = New System.Windows.Forms.Button()
        Me.btnSuma = New System.Windows.Forms.Button()
        Me.btnLimpia = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtPantalla
        '
        Me.txtPantalla.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtPantalla.Location = New System.Drawing.Point(8, 8)
        Me.txtPantalla.Name = "txtPantalla"
        Me.txtPantalla.ReadOnly = True
        Me.txtPantalla.Size = New System.Drawing.Size(188, 26)
        Me.txtPantalla.TabIndex = 0
        Me.txtPantalla.TabStop = False
        Me.txtPantalla.Text = "0"
        Me.txtPantalla.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btn7
        '
        Me.btn7.Location = New System.Drawing.Point(8, 44)
        Me.btn7.Name = "btn7"
        Me.btn7.Size = New System.Drawing.Size(44, 32)
        Me.btn7.TabIndex = 1
        Me.btn7.Text = "7"
        '
        'btn8
        '
        Me.btn8.Location = New System.Drawing.Point(56, 44)
        Me.btn8.Name = "btn8"
        Me.btn8.Size = New System.Drawing.Size(44, 32)
        Me.btn8.TabIndex = 2
        Me.btn8.Text = "8"
        '
        'btn9
        '
        Me.btn9.Location = New System.Drawing.Point(104, 44)
        Me.btn9.Name = "btn9"
        Me.btn9.Size = New System.Drawing.Size(44, 32)
        Me.btn9.TabIndex = 3
        Me.btn9.Text = "9"
        '
        'btnDivide
        '
        Me.btnDivide.Location = New System.Drawing.Point(152, 44)
        Me.btnDivide.Name = "btnDivide"
        Me.btnDivide.Size = New System.Drawing.Size(44, 32)
        Me.btnDivide.TabIndex = 4
        Me.btnDivide.Text = "÷"
        '
        'btn4
        '
        Me.btn4.Location = New System.Drawing.Point(8, 80)
        Me.btn4.Name = "btn4"
        Me.btn4.Size = New System.Drawing.Size(44, 32)
        Me.btn4.TabIndex = 5
        Me.btn4.Text = "4"
        '
        'btn5
        '
        Me.btn5.Location = New System.Drawing.Point(56, 80)
        Me.btn5.Name = "btn5"
        Me.btn5.Size = New System.Drawing.Size(44, 32)
        Me.btn5.TabIndex = 6
        Me.btn5.Text = "5"
        '
        'btn6
        '
        Me.btn6.Location = New System.Drawing.Point(104, 80)
        Me.btn6.Name = "btn6"
        Me.btn6.Size = New System.Drawing.Size(44, 32)
        Me.btn6.TabIndex = 7
        Me.btn6.Text = "6"
        '
        'btnMultiplica
        '
        Me.btnMultiplica.Location = New System.Drawing.Point(152, 80)
        Me.btnMultiplica.Name = "btnMultiplica"
        Me.btnMultiplica.Size = New System.Drawing.Size(44, 32)
        Me.btnMultiplica.TabIndex = 8
        Me.btnMultiplica.Text = "×"
        '
        'btn1
        '
        Me.btn1.Location = New System.Drawing.Point(8, 116)
        Me.btn1.Name = "btn1"
        Me.btn1.Size = New System.Drawing.Size(44, 32)
        Me.btn1.TabIndex = 9
        Me.btn1.Text = "1"
        '
        'btn2
        '
        Me.btn2.Location = New System.Drawing.Point(56, 116)
        Me.btn2.Name = "btn2"
        Me.btn2.Size = New System.Drawing.Size(44, 32)
        Me.btn2.TabIndex = 10
        Me.btn2.Text = "2"
        '
        'btn3
        '
        Me.btn3.Location = New System.Drawing.Point(104, 116)
        Me.btn3.Name = "btn3"
        Me.btn3.Size = New System.Drawing.Size(44, 32)
        Me.btn3.TabIndex = 11
        Me.btn3.Text = "3"
        '
        'btnResta
        '
        Me.btnResta.Location = New System.Drawing.Point(152, 116)
        Me.btnResta.Name = "btnResta"
        Me.btnResta.Size = New System.Drawing.Size(44, 32)
        Me.btnResta.TabIndex = 12
        Me.btnResta.Text = "−"
        '
        'btn0
        '
        Me.btn0.Location = New System.Drawing.Point(8, 152)
        Me.btn0.Name = "btn0"
        Me.btn0.Size = New System.Drawing.Size(44, 32)
        Me.btn0.TabIndex = 13
        Me.btn0.Text = "0"
        '
        'btnPunto
        '
        Me.btnPunto.Location = New System.Drawing.Point(56, 152)
        Me.btnPunto.Name = "btnPunto"
        Me.btnPunto.Size = New System.Drawing.Size(44, 32)
        Me.btnPunto.TabIndex = 14
        Me.btnPunto.Text = "."
        '
        'btnIgual
        '
        Me.btnIgual.Location = New System.Drawing.Point(104, 152)
        Me.btnIgual.Name = "btnIgual"
        Me.btnIgual.Size = New System.Drawing.Size(44, 32)
        Me.btnIgual.TabIndex = 15
        Me.btnIgual.Text = "="
        '
        'btnSuma
        '
        Me.btnSuma.Location = New System.Drawing.Point(152, 152)
        Me.btnSuma.Name = "btnSuma"
        Me.btnSuma.Size = New System.Drawing.Size(44, 32)
        Me.btnSuma.TabIndex = 16
        Me.btnSuma.Text = "+"
        '
        'btnLimpia
        '
        Me.btnLimpia.Location = New System.Drawing.Point(8, 188)
        Me.btnLimpia.Name = "btnLimpia"
        Me.btnLimpia.Size = New System.Drawing.Size(44, 32)
        Me.btnLimpia.TabIndex = 17
        Me.btnLimpia.Text = "C"
        '
        'btnAceptar
        '
        Me.btnAceptar.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnAceptar.Location = New System.Drawing.Point(56, 188)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(68, 32)
        Me.btnAceptar.TabIndex = 18
        Me.btnAceptar.Text = "&Aceptar"
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Location = New System.Drawing.Point(128, 188)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(68, 32)
        Me.btnCancelar.TabIndex = 19
        Me.btnCancelar.Text = "&Cancelar"
        '
        'Calculadora
        '
        Me.AcceptButton = Me.btnAceptar
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(204, 228)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.btnLimpia)
        Me.Controls.Add(Me.btnSuma)
        Me.Controls.Add(Me.btnIgual)
        Me.Controls.Add(Me.btnPunto)
        Me.Controls.Add(Me.btn0)
        Me.Controls.Add(Me.btnResta)
        Me.Controls.Add(Me.btn3)
        Me.Controls.Add(Me.btn2)
        Me.Controls.Add(Me.btn1)
        Me.Controls.Add(Me.btnMultiplica)
        Me.Controls.Add(Me.btn6)
        Me.Controls.Add(Me.btn5)
        Me.Controls.Add(Me.btn4)
        Me.Controls.Add(Me.btnDivide)
        Me.Controls.Add(Me.btn9)
        Me.Controls.Add(Me.btn8)
        Me.Controls.Add(Me.btn7)
        Me.Controls.Add(Me.txtPantalla)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Calculadora"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Calculadora"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

End Class

End Namespace
