Imports SmartAccLibrary.SmartAcc.Security

Public Class SmartAccSecurityTests

    Private ReadOnly FSecurity As New SmartAccSecurity(SmartAccSecureKey.SmartTripleDesKey(), SmartAccSecureKey.SmartTripleDesIV())

    <Fact>
    Public Sub EncryptedTextIsBase64AndDecryptsBack()
        Dim encrypted As String = FSecurity.Encrypt("DynaMod pässword 123")

        Assert.NotEqual("DynaMod pässword 123", encrypted)
        ' Triple DES works on 8-byte blocks, so the ciphertext decoded from Base64 is always a
        ' whole number of blocks.
        Assert.Equal(0, Convert.FromBase64String(encrypted).Length Mod 8)
        ' A second instance built from the same key and IV decrypts the text, so decryption
        ' depends only on key and IV, not on the object that encrypted it.
        Assert.Equal("DynaMod pässword 123", New SmartAccSecurity(SmartAccSecureKey.SmartTripleDesKey(), SmartAccSecureKey.SmartTripleDesIV()).Decrypt(encrypted))
    End Sub

    <Fact>
    Public Sub EncryptedBytesDecryptBack()
        Dim plain As Byte() = Enumerable.Range(0, 20).Select(Function(i) CByte(i)).ToArray()
        Dim encrypted As Byte() = FSecurity.Encrypt(plain)

        ' The 20 input bytes fill two 8-byte blocks and part of a third, so the output is padded
        ' up to 24.
        Assert.Equal(24, encrypted.Length)
        Assert.Equal(plain, FSecurity.Decrypt(encrypted))
    End Sub

    <Fact>
    Public Sub DecryptOfTextThatIsNotBase64Fails()
        ' The string overload takes Base64 input, so plain text must fail with FormatException
        ' rather than give back bytes.
        Assert.Throws(Of FormatException)(Function() FSecurity.Decrypt("plain text!"))
    End Sub

End Class
