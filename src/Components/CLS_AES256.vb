Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Components
''' <summary>
''' Encrypts and decrypts strings with AES, turning arbitrary key and IV strings into fixed-size
''' byte arrays by hashing them.
''' </summary>
Public Class CLS_AES256

    ''' <summary>
    ''' The same key and iv strings must later be passed to Decrypt, since both methods derive
    ''' identical bytes from them.
    ''' </summary>
    Public Shared Function Encrypt(ByVal plain_text As String, ByVal key As String, ByVal iv As String) As String

        Try
            ' Empty or Nothing inputs throw, but the Catch below rewraps them, so callers receive
            ' a plain Exception rather than ArgumentNullException.
            If plain_text Is Nothing OrElse plain_text.Length <= 0 Then
                Throw New ArgumentNullException("Error Function Encrypt -> plain_text")
            ElseIf key Is Nothing OrElse key.Length <= 0 Then
                Throw New ArgumentNullException("Error Function Encrypt -> key")
            ElseIf iv Is Nothing OrElse iv.Length <= 0 Then
                Throw New ArgumentNullException("Error Function Encrypt -> iv")
            End If

            Dim encrypted As Byte()

            Using aes_alg As Aes = Aes.Create()

                Using key_hash As SHA256 = SHA256.Create(), iv_hash As MD5 = MD5.Create()
                    ' SHA-256 always yields 32 bytes, giving an AES-256 key, and MD5 yields 16
                    ' bytes, matching the AES block size the IV needs.
                    aes_alg.Key = key_hash.ComputeHash(Encoding.UTF8.GetBytes(key))
                    aes_alg.IV = iv_hash.ComputeHash(Encoding.UTF8.GetBytes(iv))
                End Using
                Dim encryptor As ICryptoTransform = aes_alg.CreateEncryptor(aes_alg.Key, aes_alg.IV)

                Using ms_encrypt As New MemoryStream

                    Using cs_encrypt As New CryptoStream(ms_encrypt, encryptor, CryptoStreamMode.Write)
                        Using sw_encrypt As New StreamWriter(cs_encrypt)
                            sw_encrypt.Write(plain_text)
                        End Using
                        ' Disposing the writer flushes the final padded block through the crypto
                        ' stream before ToArray reads the buffer; MemoryStream.ToArray still works
                        ' on a closed stream.
                        encrypted = ms_encrypt.ToArray()
                    End Using
                End Using
            End Using

            ' With the default padding, "Hello" (5 bytes) pads to one 16-byte block, which encodes
            ' as 24 Base64 characters.
            Return Convert.ToBase64String(encrypted)

        Catch ex As Exception
            Throw New Exception($"doing something. {ex.Message}")
        End Try

    End Function


    ''' <summary>
    ''' A wrong key or iv usually surfaces as a padding error, which the Catch rewraps.
    ''' </summary>
    Public Shared Function Decrypt(ByVal cipher_text As String, ByVal key As String, ByVal iv As String) As String

        Try
            If cipher_text Is Nothing OrElse cipher_text.Length <= 0 Then
                Throw New ArgumentNullException("Error Function Decrypt -> cipher_text")
            ElseIf key Is Nothing OrElse key.Length <= 0 Then
                Throw New ArgumentNullException("Error Function Decrypt -> key")
            ElseIf iv Is Nothing OrElse iv.Length <= 0 Then
                Throw New ArgumentNullException("Error Function Decrypt -> iv")
            End If

            Dim plain_text As String = Nothing

            Using aes_alg As Aes = Aes.Create()
                Using key_hash As SHA256 = SHA256.Create(), iv_hash As MD5 = MD5.Create()
                    aes_alg.Key = key_hash.ComputeHash(Encoding.UTF8.GetBytes(key))
                    aes_alg.IV = iv_hash.ComputeHash(Encoding.UTF8.GetBytes(iv))
                End Using
                Dim decryptor As ICryptoTransform = aes_alg.CreateDecryptor(aes_alg.Key, aes_alg.IV)

                ' Text that is not valid Base64 throws FormatException here, which is also
                ' rewrapped.
                Using ms_decrypt As New MemoryStream(Convert.FromBase64String(cipher_text))
                    Using cs_decrypt As New CryptoStream(ms_decrypt, decryptor, CryptoStreamMode.Read)
                        Using sr_decrypt As New StreamReader(cs_decrypt)
                            plain_text = sr_decrypt.ReadToEnd()
                        End Using
                    End Using
                End Using
            End Using

            Return plain_text

        Catch ex As Exception
            Throw New Exception($"Something went wrong. {ex.Message}")
        End Try

    End Function

End Class
End Namespace
