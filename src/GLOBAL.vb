''' <summary>
''' Settings and user shared by the whole application. CONFIG receives its connection strings from
''' CLS_LIC_LOCAL.LicenciaValida; gUsuario is set by CTRL_TOOLHERRAMIENTAS.
''' </summary>
Public Module [GLOBAL]
    Public CONFIG As New BusinessLayer.CLS_Config99
    Public gUsuario As Classes.CLS_USUARIO
End Module
