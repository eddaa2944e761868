' Shows a CTRL_BANDERAS control built from the user and flag id given to the constructor, and
' turns its return, next and previous clicks into results on this form. Each click handler sets
' ReturnRequested and action, then disposes the form, so the caller reads those public fields
' afterwards to decide whether to leave or move to another record.
Imports LORVAVEX.EVRERA.Classes
Imports LORVAVEX.EVRERA.Controls
Namespace Forms
''' <summary>
''' Descripción breve de mensajes_visor.
''' </summary>
Public Class mensajes_visor

    Private mUsuario As CLS_USUARIO
    Private mIdBandera As Integer
    Public ReturnRequested As Boolean = False 'set in other function to see if program is leaving
    ''' <summary>
    ''' Set to 1 by next_click and 2 by prev_click.
    ''' </summary>
    Public action As Integer = 1 'next record
    ''' <summary>
    ''' Copied into the control only during Load, so set both before the form is shown.
    ''' </summary>
    Public firstRecord As Boolean = False
    Public lastRecord As Boolean = False

    Public Sub New()
        MyBase.New()

        '
        ' Necesario para admitir el Diseñador de Windows Forms
        '
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Load passes these values to the control; the parameterless constructor leaves them as
    ''' Nothing and 0.
    ''' </summary>
    Public Sub New(ByVal Usuario As CLS_USUARIO, ByVal IdBandera As Integer)
        MyBase.New()

        '
        ' Necesario para admitir el Diseñador de Windows Forms
        '
        InitializeComponent()

        mUsuario = Usuario
        mIdBandera = IdBandera
    End Sub

    Private Sub mensajes_visor_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            Dim ctrlBanderas As CTRL_BANDERAS
            ctrlBanderas = New CTRL_BANDERAS(mUsuario, mIdBandera, True)
            ctrlBanderas.Location = New Point(8, 8)

            ctrlBanderas.lastRecord = Me.lastRecord
            ctrlBanderas.firstRecord = Me.firstRecord

            AddHandler ctrlBanderas.RegresarClick, AddressOf regresar_Click
            AddHandler ctrlBanderas.NextClick, AddressOf next_click
            AddHandler ctrlBanderas.PrevClick, AddressOf prev_click
            Me.Controls.Add(ctrlBanderas)
            ctrlBanderas.BringToFront()

        Catch ex As Exception
            ' On failure the form stays open without the control.
            MessageBox.Show("Error:" + ex.Message)
        End Try

    End Sub

    Private Sub mensajes_visor_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape gives the same result as the control's return click.
        If e.KeyCode = Keys.Escape Then
            ReturnRequested = True
            Me.Dispose()
        End If
    End Sub

    Private Sub mensajes_visor_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

    Private Sub regresar_Click(sender As Object, e As EventArgs)
        Me.ReturnRequested = True
        Dispose(True)
    End Sub

    Private Sub next_click(sender As Object, e As EventArgs)
        ' Cleared so the caller treats this as navigation rather than leaving.
        Me.ReturnRequested = False
        action = 1
        Dispose(True)
    End Sub
    Private Sub prev_click(sender As Object, e As EventArgs)
        Me.ReturnRequested = False
        action = 2
        Dispose(True)
    End Sub

End Class

End Namespace
