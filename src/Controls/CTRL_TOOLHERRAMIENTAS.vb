' Hosts a toolbar that acts on a button's position: it opens tool dialogs modally, changes the
' password, launches an external agenda program or closes the host form. Each dialog goes into one
' shared form variable, so the Finally block can dispose whichever one a case created. The two key
' arrays are set in the constructors, can be replaced through the properties, and reach the
' key-help dialog only for level-1 users. When the messages dialog closes, new messages are
' checked and MessageFormClosed is raised.
Imports System.IO

Namespace Controls
Public Partial Class CTRL_TOOLHERRAMIENTAS
    Inherits UserControl

#Region "Variables Teclas"
    ''' <summary>
    ''' Both constructors fill this array and its companion in matching order, and the key-help
    ''' dialog receives them together.
    ''' </summary>
    Private _KeyNames As String()
    Private _KeyDescriptions As String()
#End Region

#Region "Constructores"
    Public Sub New()
        _KeyNames = {"Agenda", "Mensajes", "Calculadora", "Calendario", "Preguntas_Claves", "Cambio_Password", "Salir"}
        _KeyDescriptions = {"Nueva Agenda", "Mensajes", "Calculadora", "Calendario", "Preguntas Frecuentes", "Cambio de Clave", "Salir"}
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Unlike the parameterless constructor, stores the given user in gUsuario, which most toolbar
    ''' cases read.
    ''' </summary>
    Public Sub New(ByVal Usuario As Classes.CLS_USUARIO, ByVal FormaPrincipal As Form)
        _KeyNames = {"Agenda", "Mensajes", "Calculadora", "Calendario", "Preguntas_Claves", "Cambio_Password", "Salir"}
        _KeyDescriptions = {"Nueva Agenda", "Mensajes", "Calculadora", "Calendario", "Preguntas Frecuentes", "Cambio de Clave", "Salir"}
        InitializeComponent()
        gUsuario = Usuario
    End Sub
#End Region

#Region "Propiedades Generales"
    ''' <summary>
    ''' Raised only after the messages dialog closes and the new-message check has run.
    ''' </summary>
    Public Event MessageFormClosed()

    Public Property keyNames As String()
        Get
            Return _KeyNames
        End Get
        Set(ByVal value As String())
            _KeyNames = Value
        End Set
    End Property
    Public Property keyDescriptions As String()
        Get
            Return _KeyDescriptions
        End Get
        Set(ByVal value As String())
            _KeyDescriptions = Value
        End Set
    End Property
#End Region

#Region "Eventos Click"
    Private Sub ToolBarHerramientas_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBarHerramientas.ButtonClick
        Dim form As Form = Nothing

        Try

            ' IndexOf gives -1 for an unknown button; that value and any position above 8 match no
            ' case, so the click does nothing.
            Select Case ToolBarHerramientas.Buttons.IndexOf(e.Button)
                Case 0 'Ayuda
                    If gUsuario.Nivel = 1 Then
                        form = New FORMS.Teclas(_KeyNames, _KeyDescriptions)
                        form.ShowDialog()
                    Else
                        form = New FORMS.Teclas
                        form.ShowDialog()
                    End If
                Case 1 'Calculadora
                    form = New FORMS.Calculadora
                    form.ShowDialog()
                Case 2 'Calendario
                    form = New FORMS.Calendario
                    form.ShowDialog()
                Case 3 'Mensajes
                    form = New FORMS.Mensajes(gUsuario)
                    form.ShowDialog()

                    ''Buscar Mensajes.
                    Call CheckNewMessage()

                    RaiseEvent MessageFormClosed()
                Case 4 ' Agenda
                    form = New FORMS.Agenda
                    form.ShowDialog()
                Case 5 'Preguntas
                    ' A typed variable is needed to set the user properties; it is also assigned
                    ' to form so that Finally disposes it.
                    Dim frm As New FORMS.Preguntas()
                    form = frm
                    frm.userInitials = gUsuario.Iniciales
                    frm.userName = gUsuario.Nombre
                    frm.userLevel = gUsuario.Nivel
                    frm.ShowDialog()
                Case 6 'Password
                    ChPass_(gUsuario)
                Case 7
                    Call startNewAgenda()
                Case 8 ' Salir
                    ' No dialog is created here, so Finally has nothing to dispose; if the control
                    ' sits on no form, the click is ignored.
                    If Me.FindForm() IsNot Nothing Then Me.FindForm.Close()
            End Select
        Catch ex As Exception
            MessageBox.Show("Mensaje del Sistema:" + ex.Message)
        Finally
            ' Forms shown with ShowDialog are not disposed when they close, so this releases them,
            ' even after an exception.
            If form IsNot Nothing Then form.Dispose()
        End Try
    End Sub
#End Region

#Region "Metodos"

    Private Sub CheckNewMessage()
        Call CheckNewMessage_(gUsuario.ID)
    End Sub
    Sub startNewAgenda()
        Dim path As String = Application.StartupPath
        If File.Exists(mod_path_(path) + "AbreSADMI.exe") Then
            Dim start As New ProcessStartInfo
            Dim processAgenda As New Process
            ' The access is logged before the program is started.
            push_bitacora_(gUsuario, " acceso a la Agenda", 3)
            start.FileName = mod_path_(path) + "AbreSADMI.exe"
            start.WorkingDirectory = path
            start.Arguments = CStr(gUsuario.ID) & " " & gUsuario.Login
            processAgenda.StartInfo = start
            processAgenda.Start()

            ' Blocks the UI thread until the external program exits.
            processAgenda.WaitForExit()
            processAgenda.Dispose()
        Else
            MessageBox.Show("La Aplicacion indicada no se encuentra.", "Información")

        End If
    End Sub

#End Region

End Class
End Namespace
