Public Class clsCryptographyTests

    ''' <summary>
    ''' The local service reads settings and values that the server service encrypts.
    ''' </summary>
    <Fact>
    Public Sub Decrypt_ReadsWhatTheServerServiceEncrypts()
        Dim strEncrypted As String = ICDAS3ServerService.clsCryptography.Encrypt("127.0.0.1,502")
        Assert.Equal("127.0.0.1,502", WelmeNo.clsCryptography.Decrypt(strEncrypted))
        Assert.Equal("127.0.0.1,502", WelmeNo.clsCryptography.Decrypt_Web(Web.HttpUtility.UrlEncode(strEncrypted)))
    End Sub
End Class
