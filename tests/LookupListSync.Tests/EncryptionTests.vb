Imports Xunit

Public Class EncryptionTests

    ''' <summary>
    ''' The legacy scheme of both parts goes through CreateObject("immEncryption.Secure").
    ''' </summary>
    <Fact>
    Public Sub LegacyEncryptRoundTripsInEachPart()
        ' Each part has its own Encryption class. Each must give cipher text unlike the input and
        ' turn it back into the exact text, space included.
        Dim objService As New TaldeTra.Encryption
        Dim objEditor As New EvraZo.Encryption

        Dim strCipher As String = objService.Encrypt("pass word")
        Assert.NotEqual("pass word", strCipher)
        Assert.Equal("pass word", objService.Decrypt(strCipher))
        strCipher = objEditor.Encrypt("pass word")
        Assert.NotEqual("pass word", strCipher)
        Assert.Equal("pass word", objEditor.Decrypt(strCipher))
    End Sub

End Class
