Imports LORVAVEX.EVRERA.Components

Namespace BusinessLayer
''' <summary>
''' AES256_Encrypt/AES256_Decrypt protect whole texts (settings files, passwords); Encrypt/Decrypt
''' protect each value inside the settings files and the licence table.
''' </summary>
Public Class CLS_Encryption
    Private Const AES_KEY As String = "LORVAVEX.EVRERA-AES256-Clave"
    Private Const AES_IV As String = "LORVAVEX.EVRERA-AES256-Vector"
    Private Const VALUE_KEY As String = "LORVAVEX.EVRERA-Valor-Clave"
    Private Const VALUE_IV As String = "LORVAVEX.EVRERA-Valor-Vector"

    Public Shared Function AES256_Encrypt(ByVal Text As String) As String
        Return CLS_AES256.Encrypt(Text, AES_KEY, AES_IV)
    End Function

    ''' <summary>
    ''' A text that does not decrypt under this key, an empty one included, gives String.Empty.
    ''' </summary>
    Public Shared Function AES256_Decrypt(ByVal Text As String) As String
        Try
            Return CLS_AES256.Decrypt(Text, AES_KEY, AES_IV)
        Catch
            Return String.Empty
        End Try
    End Function

    Public Shared Function Encrypt(ByVal Value As String) As String
        If String.IsNullOrEmpty(Value) Then Return String.Empty
        Return CLS_AES256.Encrypt(Value, VALUE_KEY, VALUE_IV)
    End Function

    ''' <summary>
    ''' Throws on a text that does not decrypt; the callers catch it.
    ''' </summary>
    Public Shared Function Decrypt(ByVal Value As String) As String
        If String.IsNullOrEmpty(Value) Then Return String.Empty
        Return CLS_AES256.Decrypt(Value, VALUE_KEY, VALUE_IV)
    End Function
End Class
End Namespace
