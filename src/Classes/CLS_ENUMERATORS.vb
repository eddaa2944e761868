Namespace Classes
Public Class CLS_ENUMERATORS
    ''' <summary>
    ''' The password score of Funciones.GetPasswordSecurityLevel, from 0 to 5.
    ''' </summary>
    Public Enum eSecurityLevel As Integer
        NONE = 0
        VERY_LOW = 1
        LOW = 2
        MEDIUM = 3
        HIGH = 4
        VERY_HIGH = 5
    End Enum
End Class
End Namespace
