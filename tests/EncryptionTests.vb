Imports LORVAVEX.EVRERA.Components

Public Class EncryptionTests
    <Fact>
    Public Sub AES256RoundTripsAndFailsUnderAnotherKey()
        ' The text has accented characters to show the round trip keeps them. Decrypting under
        ' another key, or text that is not base64, is expected to throw rather than return
        ' garbage.
        Dim cipher As String = CLS_AES256.Encrypt("Texto con acentos: año", "clave", "vector")
        Assert.Equal("Texto con acentos: año", CLS_AES256.Decrypt(cipher, "clave", "vector"))
        Assert.ThrowsAny(Of Exception)(Function() CLS_AES256.Decrypt(cipher, "otra", "vector"))
        Assert.ThrowsAny(Of Exception)(Function() CLS_AES256.Decrypt("no es base64!", "clave", "vector"))
    End Sub

    ''' <summary>
    ''' Each row leaves one argument empty or Nothing. The message names the method and the
    ''' argument.
    ''' </summary>
    <Theory>
    <InlineData(Nothing, "k", "i", "plain_text")>
    <InlineData("", "k", "i", "plain_text")>
    <InlineData("t", "", "i", "key")>
    <InlineData("t", "k", Nothing, "iv")>
    Public Sub AES256ChecksItsArguments(Text As String, Key As String, IV As String, Name As String)
        Assert.Contains("Encrypt -> " & Name, Assert.ThrowsAny(Of Exception)(Function() CLS_AES256.Encrypt(Text, Key, IV)).Message)
        ' For Decrypt the first argument is named cipher_text, so "plain" is swapped for "cipher"
        ' in the expected text.
        Assert.Contains("Decrypt -> " & Name.Replace("plain", "cipher"), Assert.ThrowsAny(Of Exception)(Function() CLS_AES256.Decrypt(Text, Key, IV)).Message)
    End Sub

    <Fact>
    Public Sub AES256PairReadsForeignTextAsEmpty()
        ' The AES256 pair reads empty text, non-base64 text and output of the value cipher all as
        ' "" rather than throwing.
        Dim cipher As String = CLS_Encryption.AES256_Encrypt("Server=SRV1")
        Assert.Equal("Server=SRV1", CLS_Encryption.AES256_Decrypt(cipher))
        Assert.Equal("", CLS_Encryption.AES256_Decrypt(""))
        Assert.Equal("", CLS_Encryption.AES256_Decrypt("no es base64!"))
        Assert.Equal("", CLS_Encryption.AES256_Decrypt(CLS_Encryption.Encrypt("Server=SRV1")))
    End Sub

    <Fact>
    Public Sub ValuePairKeepsEmptyAndThrowsOnForeignText()
        ' The value cipher keeps XML-special characters and gives base64. Empty and Nothing
        ' encrypt to "". Plain text and AES256 output make Decrypt throw.
        Dim cipher As String = CLS_Encryption.Encrypt("p&ss<""word>")
        Assert.True(Funciones.IsBase64String(cipher))
        Assert.Equal("p&ss<""word>", CLS_Encryption.Decrypt(cipher))
        Assert.Equal("", CLS_Encryption.Encrypt(""))
        Assert.Equal("", CLS_Encryption.Encrypt(Nothing))
        Assert.Equal("", CLS_Encryption.Decrypt(""))
        Assert.ThrowsAny(Of Exception)(Function() CLS_Encryption.Decrypt("texto plano"))
        Assert.ThrowsAny(Of Exception)(Function() CLS_Encryption.Decrypt(CLS_Encryption.AES256_Encrypt("p")))
    End Sub
End Class
