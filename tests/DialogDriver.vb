''' <summary>
''' Drives the modal dialogs that the library opens: the action runs on the UI thread once a form of
''' type T is shown. Past the deadline every open form is closed, so that no test waits on a person.
''' </summary>
Public Module DialogDriver
    Public Sub WhenShown(Of T As Form)(ByVal Action As Action(Of T), Optional ByVal Seconds As Integer = 20)
        Dim deadline As Date = Now.AddSeconds(Seconds)
        Dim timer As New Timer() With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim shown As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                   If shown IsNot Nothing Then
                                       timer.Dispose()
                                       Action(shown)
                                   ElseIf Now > deadline Then
                                       timer.Dispose()
                                       For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                           open.Close()
                                       Next
                                   End If
                               End Sub
        timer.Start()
    End Sub
End Module
