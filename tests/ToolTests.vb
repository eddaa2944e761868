Imports LORVAVEX.EVRERA.Components
Imports LORVAVEX.EVRERA.Controls
Imports LORVAVEX.EVRERA.Forms

Public Class ToolTests
    ''' <summary>
    ''' Builds one string from the form's "lvTeclas" list, one "text=first subitem" entry per row,
    ''' joined by ";". For example, two rows give "F2=Nuevo;F5=Actualizar". It throws if the control
    ''' is missing or a row has no subitem. ToolDialogTests.Pulsa also uses it and keeps only the
    ''' text before the first "=".
    ''' </summary>
    Friend Shared Function Filas(ByVal f As Form) As String
        Return String.Join(";", CType(f.Controls("lvTeclas"), ListView).Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & "=" & i.SubItems(1).Text))
    End Function

    <Fact>
    Public Sub ShortcutsListsEachKeyBesideItsDescription()
        Dim vistas As String = Nothing
        ' The action must be registered before Shortcuts_ runs, because the assertion reads vistas
        ' as soon as that call returns.
        DialogDriver.WhenShown(Of Teclas)(Sub(f)
                                              vistas = Filas(f)
                                              f.Close()
                                          End Sub)
        ' Keys and descriptions are parallel arrays paired by index, so "F2" goes with "Nuevo" and
        ' "F5" with "Actualizar".
        Funciones.Shortcuts_({"F2", "F5"}, {"Nuevo", "Actualizar"})
        Assert.Equal("F2=Nuevo;F5=Actualizar", vistas)
    End Sub

    ''' <summary>Opens Calculadora_ on a box holding Inicial, presses Teclas, then the button named Boton.</summary>
    Private Shared Function Calcula(ByVal Inicial As String, ByVal Teclas As String, ByVal Boton As String) As String
        ' The box is the only link to the dialog: Calculadora_ starts from its text, and the
        ' returned caja.Text shows whether a result was written back.
        Dim caja As New TextBox() With {.Text = Inicial}
        DialogDriver.WhenShown(Of Calculadora)(Sub(f)
                                                   For Each c As Char In Teclas
                                                       ' The "." in Teclas stands for the decimal key,
                                                       ' whose caption is the current culture's separator,
                                                       ' so "1.5" also finds the button on a comma-decimal
                                                       ' machine.
                                                       Dim texto As String = If(c = "."c, Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, c.ToString())
                                                       ' First throws when no button has that exact
                                                       ' caption, so an unknown key character fails the
                                                       ' test instead of being skipped.
                                                       f.Controls.OfType(Of Button)().First(Function(b) b.Text = texto).PerformClick()
                                                   Next
                                                   ' Boton is a control name such as "btnAceptar", not
                                                   ' a caption, so it is looked up in Controls by name.
                                                   CType(f.Controls(Boton), Button).PerformClick()
                                               End Sub)
        ' Calculadora_ returns 0 in every case these tests drive, whether the dialog closes with
        ' Aceptar or Cancelar.
        Assert.Equal(0, Funciones.Calculadora_(caja))
        Return caja.Text
    End Function

    <Fact>
    Public Sub CalculadoraWritesTheResultIntoTheBox()
        Assert.Equal("15", Calcula("12", "+3=", "btnAceptar"))
    End Sub

    <Fact>
    Public Sub CalculadoraRules()
        ' Trace: 2+3 gives 5 when × is pressed, then 5×4 gives 20; operator precedence would give
        ' 14.
        Assert.Equal("20", Calcula("0", "2+3×4=", "btnAceptar")) ' left to right
        ' No "=" is pressed, so 3 appears only because Aceptar completes 1.5+1.5.
        Assert.Equal("3", Calcula("0", "1.5+1.5", "btnAceptar")) ' Aceptar ends the pending operation
        ' "+" followed at once by "×" replaces the operator, so the sum is 2×3=6, not 2+3.
        Assert.Equal("6", Calcula("2", "+×3", "btnAceptar")) ' the last operator counts
        Assert.Equal("0", Calcula("7", "C", "btnAceptar"))
        ' Dividing by zero leaves the box at its starting value.
        Assert.Equal("12", Calcula("12", "÷0=", "btnAceptar")) ' "Error" is not written
        ' The result 15 is computed but Cancelar keeps the starting text.
        Assert.Equal("12", Calcula("12", "+3=", "btnCancelar"))
    End Sub

    ''' <summary>
    ''' Returns the calendar's SelectionStart as the dialog opened, then selects a fixed date and
    ''' clicks Boton. Callers can check both the starting date and what was written.
    ''' </summary>
    Private Shared Function Fecha(ByVal Caja As TextBox, ByVal Boton As String) As Date
        Dim inicial As Date
        DialogDriver.WhenShown(Of Calendario)(Sub(f)
                                                  Dim mes As MonthCalendar = CType(f.Controls("mcFecha"), MonthCalendar)
                                                  inicial = mes.SelectionStart
                                                  mes.SetDate(New Date(2024, 4, 2))
                                                  CType(f.Controls(Boton), Button).PerformClick()
                                              End Sub)
        ' Calendario_ also returns 0 after both Aceptar and Cancelar.
        Assert.Equal(0, Funciones.Calendario_(Caja))
        Return inicial
    End Function

    <Fact>
    Public Sub CalendarioStartsFromTheBoxDateAndWritesTheChosenOne()
        ' The box text uses the current culture's short date format, the same format the assertion
        ' below expects after Aceptar.
        Dim caja As New TextBox() With {.Text = New Date(2024, 3, 15).ToShortDateString()}
        Assert.Equal(New Date(2024, 3, 15), Fecha(caja, "btnAceptar"))
        Assert.Equal(New Date(2024, 4, 2).ToShortDateString(), caja.Text)
    End Sub

    <Fact>
    Public Sub CalendarioWithoutADateStartsTodayAndCancelKeepsTheBox()
        Dim caja As New TextBox() With {.Text = "sin fecha"}
        ' Text that is not a date makes the calendar start at Today.
        Assert.Equal(Today, Fecha(caja, "btnCancelar"))
        Assert.Equal("sin fecha", caja.Text)
    End Sub

    <Fact>
    Public Sub GridMovesToTheNextCellWithEnter()
        ' One row with two columns, so an Enter in cell (0,0) can only reach (0,1) by moving
        ' right, not down.
        Dim tabla As New DataTable()
        tabla.Columns.Add("A")
        tabla.Columns.Add("B")
        tabla.Rows.Add("1", "2")
        Dim forma As New Form()
        Dim grid As New DataGridEnterEvent() With {.DataSource = tabla, .Dock = DockStyle.Fill}
        forma.Controls.Add(grid)
        Dim celda As DataGridCell
        AddHandler forma.Shown, Sub()
                                    ' Lets pending messages from showing the form run before the
                                    ' grid is focused and a key is sent.
                                    Application.DoEvents()
                                    grid.Select()
                                    ' The message loop hands a key press to the focused control's PreProcessMessage (here the cell editor).
                                    Dim foco As Control = forma.ActiveControl
                                    ' &H100 is WM_KEYDOWN, and wParam carries the Enter key code,
                                    ' as a real key press would.
                                    foco.PreProcessMessage(Message.Create(foco.Handle, &H100, New IntPtr(Keys.Enter), IntPtr.Zero))
                                    ' The current cell is read before Close, because the grid goes
                                    ' away with the form.
                                    celda = grid.CurrentCell
                                    forma.Close()
                                End Sub
        ' ShowDialog blocks until the Shown handler closes the form, so celda is set before the
        ' assertion.
        forma.ShowDialog()
        ' DataGridCell takes row then column, so this is row 0, second column.
        Assert.Equal(New DataGridCell(0, 1), celda)
    End Sub
End Class

''' <summary>
''' Sharing the "db" collection keeps these tests from running in parallel with the other database
''' tests.
''' </summary>
<Collection("db")>
Public Class ToolDialogTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so the level change in the toolbar test does not
    ''' leak into the other tests.
    ''' </summary>
    Private ReadOnly _Usuario As New CLS_USUARIO() With {.ID = 1, .Login = "jperez", .Nombre = "Juan Pérez", .Iniciales = "JP", .Nivel = 1}

    Public Sub New(ByVal fixture As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub Teclas1ReturnsOneOnlyWhenAltMOpensMensajes()
        Dim abiertos As Integer = 0
        DialogDriver.WhenShown(Of Mensajes)(Sub(f)
                                                abiertos += 1
                                                f.Close()
                                            End Sub)
        ' Plain M with a user opens nothing, and Alt+M without a user argument returns 0 and opens
        ' nothing.
        Assert.Equal(0, Funciones.Teclas1_(Nothing, New KeyEventArgs(Keys.M), _Usuario))
        Assert.Equal(0, Funciones.Teclas1_(Nothing, New KeyEventArgs(Keys.M Or Keys.Alt)))
        Assert.Equal(0, abiertos)
        ' Only Alt+M together with a user returns 1, and the Mensajes dialog was opened exactly
        ' once.
        Assert.Equal(1, Funciones.Teclas1_(Nothing, New KeyEventArgs(Keys.M Or Keys.Alt), _Usuario))
        Assert.Equal(1, abiertos)
    End Sub

    ''' <summary>Clicks the toolbar's button as ToolBar does and notes the dialog of type T it opens.</summary>
    Private Shared Sub Pulsa(Of T As Form)(ByVal Barra As CTRL_TOOLHERRAMIENTAS, ByVal Boton As Integer, ByVal Vistos As List(Of String))
        DialogDriver.WhenShown(Of T)(Sub(f)
                                         ' For Teclas it records the text of the first shortcut
                                         ' row, which depends on the user's level. For any other
                                         ' dialog it records the form's type name.
                                         Vistos.Add(If(TypeOf f Is Teclas, ToolTests.Filas(f).Split("="c)(0), f.GetType().Name))
                                         f.Close()
                                     End Sub)
        Clic(Barra, Boton)
    End Sub

    Private Shared Sub Clic(ByVal Barra As CTRL_TOOLHERRAMIENTAS, ByVal Boton As Integer)
        ' ToolBar.OnButtonClick is protected, so reflection calls it on the inner toolbar with
        ' args for the button at index Boton. This raises ButtonClick as a real click would.
        GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(
            Barra.ToolBarHerramientas, {New ToolBarButtonClickEventArgs(Barra.ToolBarHerramientas.Buttons(Boton))})
    End Sub

    <Fact>
    Public Sub ToolbarButtonsOpenTheirDialogsAndSalirClosesItsForm()
        Dim forma As New Form()
        ' The host form is passed in so the Salir button has a form to close.
        Dim barra As New CTRL_TOOLHERRAMIENTAS(_Usuario, forma)
        forma.Controls.Add(barra)
        Dim vistos As New List(Of String)
        AddHandler forma.Shown, Sub()
                                    ' The same button 0 is clicked at level 1 and then at level 2,
                                    ' and the two recorded first rows ("Agenda", then "Alt + S")
                                    ' show that the list depends on Nivel.
                                    Pulsa(Of Teclas)(barra, 0, vistos)
                                    _Usuario.Nivel = 2
                                    Pulsa(Of Teclas)(barra, 0, vistos)
                                    ' Buttons 1, 2, 4 and 5 each open one dialog; indexes 3, 6 and
                                    ' 7 are not clicked.
                                    Pulsa(Of Calculadora)(barra, 1, vistos)
                                    Pulsa(Of Calendario)(barra, 2, vistos)
                                    Pulsa(Of Agenda)(barra, 4, vistos)
                                    Pulsa(Of Preguntas)(barra, 5, vistos)
                                    ' Button 8 closes the host form, which also ends the
                                    ' ShowDialog below; the last assertion checks it is hidden.
                                    Clic(barra, 8)
                                End Sub
        forma.ShowDialog()
        Assert.Equal({"Agenda", "Alt + S", "Calculadora", "Calendario", "Agenda", "Preguntas"}, vistos)
        Assert.False(forma.Visible)
    End Sub
End Class
