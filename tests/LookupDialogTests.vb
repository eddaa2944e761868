Imports LORVAVEX.EVRERA.Forms

<Collection("db")>
Public Class LookupDialogTests
    ''' <summary>
    ''' SIST connection string, taken from the global settings that the shared fixture set up.
    ''' </summary>
    Private ReadOnly Sist As String

    Public Sub New(ByVal fixture As SqlServerFixture)
        Sist = [GLOBAL].CONFIG.CONN_STRING_SIST
        ' Runs before every test, so each test starts from the same four payments: three on
        ' invoice F-1, one of them after the cutoff that the payment tests use, and one on F-2.
        SqlHelper.ExecuteNonQuery("DELETE FROM PagosFactura", Sist)
        For Each p As String In {"'1105', 'F-1', '2026-01-10', 500, 'Anticipo'", "'1105', 'F-1', '2026-02-10', 300, 'Abono'",
                                 "'1105', 'F-1', '2026-04-01', 200, 'Fuera de corte'", "'1105', 'F-2', '2026-01-15', 900, 'Otra factura'"}
            SqlHelper.ExecuteNonQuery("INSERT INTO PagosFactura (CveCtaContable, Referencia, Fecha, Importe, Concepto) VALUES (" & p & ")", Sist)
        Next
    End Sub

    ''' <summary>
    ''' None of the dialog calls below shows Notas, so Goma's 'plástico' lets a test tell whether
    ''' filtering looks only at the shown columns.
    ''' </summary>
    Private Shared Function Articulos() As DataTable
        Dim t As New DataTable()
        t.Columns.Add("Clave") : t.Columns.Add("Nombre") : t.Columns.Add("Notas")
        t.Rows.Add("01", "Lápiz", "sin punta")
        t.Rows.Add("02", "Pluma", "azul")
        t.Rows.Add("03", "Goma", "plástico")
        Return t
    End Function

    ''' <summary>
    ''' Searches the form's whole control tree by name and casts the first hit; a missing name
    ''' throws IndexOutOfRangeException instead of returning Nothing.
    ''' </summary>
    Private Shared Function Ctl(Of T As Control)(f As Form, Name As String) As T
        Return CType(f.Controls.Find(Name, True)(0), T)
    End Function

    ''' <summary>
    ''' Joins one column of every grid row with commas, so a grid reads as text such as '01,02,03'
    ''' or 'True,False,True'.
    ''' </summary>
    Private Shared Function Celdas(g As DataGridView, Col As Integer) As String
        Return String.Join(",", g.Rows.Cast(Of DataGridViewRow).Select(Function(r) Convert.ToString(r.Cells(Col).Value)))
    End Function

    ' Cierra la forma si la acción no la cerró, para que la prueba falle en vez de esperar.
    Private Shared Function Cierra(f As Form) As DialogResult
        ' Read before closing, because closing a modal dialog sets its result to Cancel, which
        ' would hide that the action never closed it.
        Dim r As DialogResult = f.DialogResult
        If r = DialogResult.None Then f.Close()
        Return r
    End Function

    Private Shared Function Clic(f As Form, Boton As String) As DialogResult
        Ctl(Of Button)(f, Boton).PerformClick()
        Return Cierra(f)
    End Function

    ' La tecla pasa por PreProcessMessage como en el ciclo de mensajes (SendKeys no llega bajo Mono y Xvfb).
    Private Shared Function Tecla(c As Control, k As Keys) As DialogResult
        ' &H100 is WM_KEYDOWN with the key code as wParam, so the grid's and the form's dialog-key
        ' handling see Enter or Escape.
        c.PreProcessMessage(Message.Create(c.Handle, &H100, New IntPtr(k), IntPtr.Zero))
        Return Cierra(c.FindForm())
    End Function

    <Fact>
    Public Sub AyudaF4FiltraLasColumnasVisiblesYDevuelveElRenglon()
        Dim t As DataTable = Articulos()
        Dim titulo As String = "", encabezados As String = "", filtrados As String = "", todos As String = ""
        ' Registered before the call that opens the dialog, since that call only returns once the
        ' handler has picked a row; the handler copies what it saw into locals that are asserted
        ' afterwards.
        DialogDriver.WhenShown(Of ayuda)(Sub(f)
                                             Dim g As DataGridView = Ctl(Of DataGridView)(f, "dgvDatos")
                                             titulo = f.Text
                                             encabezados = String.Join(",", g.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText))
                                             filtrados = Celdas(g, 0)
                                             ' Clearing the filter text must show all three rows
                                             ' again at once, so the grid refilters as the text
                                             ' changes.
                                             Ctl(Of TextBox)(f, "txtFiltro").Text = ""
                                             todos = Celdas(g, 0)
                                             g.CurrentCell = g.Rows(1).Cells(0)
                                             Tecla(g, Keys.Enter)
                                         End Sub)
        ' Filter 'PL' keeps Pluma only: Goma's Notas 'plástico' also contains it, but Notas is not
        ' a shown column, and the match ignores case. Nombre is shown under the header
        ' Descripción.
        Dim r As DataRow = Funciones.ayudaF4_(t, "PL", "Artículos", "Clave", "Clave", "Nombre", "Descripción")
        Assert.Equal("Artículos", titulo)
        Assert.Equal("Clave,Descripción", encabezados)
        Assert.Equal("02", filtrados)
        Assert.Equal("01,02,03", todos)
        ' The dialog hands back the table's own row object, not a copy.
        Assert.Same(t.Rows(1), r)

        Dim escape As DialogResult
        ' Escape must close the dialog with Cancel, and the call with only key columns then
        ' returns Nothing.
        DialogDriver.WhenShown(Of ayuda)(Sub(f) escape = Tecla(Ctl(Of DataGridView)(f, "dgvDatos"), Keys.Escape))
        Assert.Null(Funciones.ayudaF4_(t, "", "Artículos", "Clave", "Clave"))
        Assert.Equal(DialogResult.Cancel, escape)
    End Sub

    <Fact>
    Public Sub Ayuda_F4TomaTablaFiltroYColumnasDeSuConstructor()
        Dim t As DataTable = Articulos()
        Dim titulo As String = "", filtrados As String = ""
        DialogDriver.WhenShown(Of AyudaF4)(Sub(f)
                                               titulo = f.Text
                                               filtrados = Celdas(Ctl(Of DataGridView)(f, "dgvDatos"), 1)
                                               Clic(f, "btnAceptar")
                                           End Sub)
        ' Here the title comes first. Filter 'go' leaves only Goma, so Aceptar with that single
        ' row returns the table's third row.
        Assert.Same(t.Rows(2), Funciones.ayuda_F4("Buscar artículo", t, "go", "Clave", "Clave", "Nombre", "Nombre"))
        Assert.Equal("Buscar artículo", titulo)
        Assert.Equal("Goma", filtrados)
    End Sub

    <Fact>
    Public Sub AyudaMultipleDevuelveElValorDeLosMarcados()
        Dim t As DataTable = Articulos()
        Dim lista As String = ""
        DialogDriver.WhenShown(Of ayudaMultiple)(Sub(f)
                                                     Dim l As CheckedListBox = Ctl(Of CheckedListBox)(f, "clbDatos")
                                                     lista = String.Join(",", l.Items.Cast(Of String))
                                                     l.SetItemChecked(0, True)
                                                     l.SetItemChecked(2, True)
                                                     Clic(f, "btnAceptar")
                                                 End Sub)
        ' The items show Nombre, and checking items 0 and 2 returns their Clave values in list
        ' order.
        Assert.Equal({"01", "03"}, Funciones.ayudaMultiple_(t, "Nombre", "Clave"))
        Assert.Equal("Lápiz,Pluma,Goma", lista)

        DialogDriver.WhenShown(Of ayudaMultiple)(Sub(f)
                                                     Ctl(Of CheckedListBox)(f, "clbDatos").SetItemChecked(0, True)
                                                     Clic(f, "btnCancelar")
                                                 End Sub)
        ' Cancelar returns Nothing even when an item is checked.
        Assert.Null(Funciones.ayudaMultiple_(t, "Nombre", "Clave"))
    End Sub

    <Fact>
    Public Sub AyudaMultiplexMarcaLaSeleccionYDevuelveLaNueva()
        Dim t As DataTable = Articulos()
        Dim marcas As String = "", encabezados As String = ""
        DialogDriver.WhenShown(Of ayudaMultiplex)(Sub(f)
                                                      Dim g As DataGridView = Ctl(Of DataGridView)(f, "dgvDatos")
                                                      marcas = Celdas(g, 0)
                                                      encabezados = String.Join(",", g.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText))
                                                      g.Rows(0).Cells(0).Value = False
                                                      g.Rows(1).Cells(0).Value = True
                                                      Clic(f, "btnAceptar")
                                                  End Sub)
        ' Preselection '03, 01' marks rows 01 and 03 despite the space and the order. After 01 is
        ' unchecked and 02 is checked, the result is '02,03', listed in table order. A 'Sel.'
        ' checkbox column comes before the shown columns.
        Assert.Equal("02,03", Funciones.ayudaMultiplex_(t, "03, 01", "Artículos", "Clave", "Clave", "Nombre", "Nombre"))
        Assert.Equal("True,False,True", marcas)
        Assert.Equal("Sel.,Clave,Nombre", encabezados)

        DialogDriver.WhenShown(Of ayudaMultiplex)(Sub(f)
                                                      Ctl(Of DataGridView)(f, "dgvDatos").Rows(1).Cells(0).Value = True
                                                      Clic(f, "btnCancelar")
                                                  End Sub)
        ' Cancelar returns the preselection string unchanged, although row 02 was checked.
        Assert.Equal("03,01", Funciones.ayudaMultiplex_(t, "03,01", "Artículos", "Clave", "Clave"))
    End Sub

    <Fact>
    Public Sub LlenaTablaDevuelveLasFilasOMuestraLaFalla()
        Dim t As DataTable = Funciones.llenaTabla_("SELECT Referencia FROM PagosFactura WHERE CveCtaContable = '1105'", Sist)
        ' Three F-1 payments and one F-2 payment carry account 1105.
        Assert.Equal(4, t.Rows.Count)

        Dim mensaje As String = Nothing
        ' Declared first so that the lambda can hand itself back to DialogDriver.
        Dim espera As Action(Of frmLlenaTabla) = Nothing
        espera = Sub(f)
                     ' The error box is any other visible open form; if it has not appeared yet,
                     ' the handler registers itself again so that the search repeats instead of
                     ' failing.
                     Dim caja As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x IsNot f AndAlso x.Visible)
                     If caja Is Nothing Then
                         DialogDriver.WhenShown(espera, 5)
                     Else
                         mensaje = caja.Text
                         caja.Close()
                     End If
                 End Sub
        DialogDriver.WhenShown(espera, 5)
        Assert.Null(Funciones.llenaTabla_("SELECT * FROM NoExiste", Sist))
        Assert.Equal("Error", mensaje)
    End Sub

    <Fact>
    Public Sub PagosAfacturaListaLosPagosHastaLaFechaDeCorte()
        Dim datos As String = "", importes As String = ""
        DialogDriver.WhenShown(Of frmPagosAfactura)(Sub(f)
                                                        datos = Ctl(Of Label)(f, "lblDatos").Text
                                                        importes = Celdas(Ctl(Of DataGridView)(f, "dgvPagos"), 1)
                                                        Clic(f, "btnCerrar")
                                                    End Sub)
        ' The cutoff falls between the second and third F-1 payments, so 500 and 300 are listed
        ' with two decimals while 200 and the F-2 payment are not. The balance text passed in
        ' appears in the label.
        Assert.True(Funciones.frmPagosAfacturas("1105", "F-1", "1,200.00", #3/31/2026#, True))
        Assert.Equal("500.00,300.00", importes)
        Assert.Contains("Saldo: 1,200.00", datos)
    End Sub

    <Fact>
    Public Sub PagosAfacturaSinPagosSeEscondeSoloSiSePide()
        Dim filas As Integer = -1
        DialogDriver.WhenShown(Of frmPagosAfactura)(Sub(f)
                                                        filas = Ctl(Of DataGridView)(f, "dgvPagos").Rows.Count
                                                        Clic(f, "btnCerrar")
                                                    End Sub, 5)
        ' With False, an invoice that has no payments still opens the form, with an empty grid.
        Funciones.frmPagosAfacturas("1105", "F-9", "0.00", #3/31/2026#, False)
        Assert.Equal(0, filas)

        Dim mostrada As Boolean = False
        DialogDriver.WhenShown(Of frmPagosAfactura)(Sub(f)
                                                        mostrada = True
                                                        f.Close()
                                                    End Sub, 1)
        Funciones.frmPagosAfacturas("1105", "F-9", "0.00", #3/31/2026#, True)
        ' Pumps messages for 1.5 seconds, the time the form would need to appear and trigger the
        ' handler; with True and no payments it must not show.
        Dim hasta As Date = Now.AddSeconds(1.5)
        Do While Now < hasta
            Application.DoEvents()
        Loop
        Assert.False(mostrada)
    End Sub
End Class
