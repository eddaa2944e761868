Namespace Forms
''' <summary>
''' Directorio de contactos (tabla Agenda de SIST): lista, búsqueda por nombre, alta, cambio y baja.
''' </summary>
Public Class Agenda

    ''' <summary>
    ''' This is the IdContacto of the contact in the edit boxes. 0 means a new contact, so Guardar
    ''' inserts instead of updating and Eliminar does nothing.
    ''' </summary>
    Private mIdContacto As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Agenda_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Carga()
    End Sub

    ''' <summary>
    ''' Reloads the list filtered by the search box, then clears the edit boxes through
    ''' btnNuevo_Click. After every search, save or delete, the form is back in new-contact mode.
    ''' </summary>
    Private Sub Carga()
        lvContactos.Items.Clear()
        ' The search text goes between % wildcards as a parameter. "ana" matches "Juana", and an
        ' empty box matches every contact whose Nombre is not NULL.
        Dim dt As DataTable = Tabla_("SELECT IdContacto, Nombre, Empresa, Telefono, Email, Direccion FROM Agenda WHERE Nombre LIKE @Nombre ORDER BY Nombre", CONFIG.CONN_STRING_SIST,
                                     "@Nombre", "%" & txtBuscar.Text.Trim & "%")
        For Each r As DataRow In dt.Rows
            Dim item As ListViewItem = lvContactos.Items.Add(r("Nombre").ToString)
            item.SubItems.Add(r("Empresa").ToString)
            item.SubItems.Add(r("Telefono").ToString)
            item.SubItems.Add(r("Email").ToString)
            ' The whole row is kept on the item so that selecting it can fill Direccion and
            ' IdContacto, which the list does not show.
            item.Tag = r
        Next
        btnNuevo_Click(Nothing, Nothing)
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Carga()
    End Sub

    Private Sub lvContactos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvContactos.SelectedIndexChanged
        If lvContactos.SelectedItems.Count = 0 Then Return
        Dim r As DataRow = CType(lvContactos.SelectedItems(0).Tag, DataRow)
        mIdContacto = CInt(r("IdContacto"))
        txtNombre.Text = r("Nombre").ToString
        txtEmpresa.Text = r("Empresa").ToString
        txtTelefono.Text = r("Telefono").ToString
        txtEmail.Text = r("Email").ToString
        txtDireccion.Text = r("Direccion").ToString
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        mIdContacto = 0
        For Each txt As TextBox In {txtNombre, txtEmpresa, txtTelefono, txtEmail, txtDireccion}
            txt.Clear()
        Next
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' A blank name, spaces only included, saves nothing. The name is stored trimmed, while the
        ' other fields are stored exactly as typed.
        If txtNombre.Text.Trim = String.Empty Then Return
        ' One parameter list serves both statements; only the UPDATE uses @Id.
        Dim Valores() As Object = {"@Nombre", txtNombre.Text.Trim, "@Empresa", txtEmpresa.Text, "@Telefono", txtTelefono.Text, "@Email", txtEmail.Text, "@Direccion", txtDireccion.Text, "@Id", mIdContacto}
        If mIdContacto = 0 Then
            Ejecuta_("INSERT INTO Agenda (Nombre, Empresa, Telefono, Email, Direccion) VALUES (@Nombre, @Empresa, @Telefono, @Email, @Direccion)", CONFIG.CONN_STRING_SIST, Valores)
        Else
            Ejecuta_("UPDATE Agenda SET Nombre = @Nombre, Empresa = @Empresa, Telefono = @Telefono, Email = @Email, Direccion = @Direccion WHERE IdContacto = @Id", CONFIG.CONN_STRING_SIST, Valores)
        End If
        Carga()
    End Sub

    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        If mIdContacto = 0 Then Return
        Ejecuta_("DELETE FROM Agenda WHERE IdContacto = @Id", CONFIG.CONN_STRING_SIST, "@Id", mIdContacto)
        Carga()
    End Sub
End Class
End Namespace
