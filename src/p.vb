''' <summary>
''' The obfuscator's string table. The hidden strings are not decoded here: every id gives an
''' empty string, so the jobs whose result rests on one of them do not work.
''' </summary>
Public Class p
    Public Shared Function a(ByVal id As Integer) As String
        Return String.Empty
    End Function
End Class
