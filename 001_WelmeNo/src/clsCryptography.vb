Imports System.Security
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO
Public Class clsCryptography

    ''' <summary>
    ''' Rebuilt at the start of every Encrypt or Decrypt call from the first eight characters of
    ''' stringKey, so the two methods always use the same key.
    ''' </summary>
    Private Shared key() As Byte = {}
    ''' <summary>
    ''' Eight bytes, matching the DES block size; the same IV is used for both encryption and
    ''' decryption.
    ''' </summary>
    Private Shared IV() As Byte = {&H1, &H2, &H3, &H4, &H5, &H6, &H7, &H8}
    Private Shared stringKey As String = "KEY_PLACEHOLDER"

    Public Shared Function Encrypt(ByVal text As String) As String
        Try
            ' Substring throws if stringKey has fewer than eight characters, and the catch then
            ' turns that into an empty result.
            key = Encoding.UTF8.GetBytes(stringKey.Substring(0, 8))
            Dim des As New DESCryptoServiceProvider()
            Dim byteText() As Byte = Encoding.UTF8.GetBytes(text)
            Dim ms As New MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateEncryptor(key, IV), CryptoStreamMode.Write)
            cs.Write(byteText, 0, byteText.Length)
            ' Writes the final padded block; without it the last bytes never reach the
            ' MemoryStream.
            cs.FlushFinalBlock()
            Return Convert.ToBase64String(ms.ToArray)
        Catch ex As Exception
        End Try
        ' Reached only after an exception, so callers see an empty string rather than an error.
        Return String.Empty
    End Function

    Public Shared Function Decrypt(ByVal text As String) As String
        Try
            ' An input of exactly "0" skips decryption and returns an empty string.
            If Not (text = "0") Then
                key = Encoding.UTF8.GetBytes(stringKey.Substring(0, 8))
                Dim des As New DESCryptoServiceProvider()
                Dim byteText() As Byte = Convert.FromBase64String(text)
                Dim ms As New MemoryStream()
                Dim cs As New CryptoStream(ms, des.CreateDecryptor(key, IV), CryptoStreamMode.Write)
                cs.Write(byteText, 0, byteText.Length)
                ' Bad padding from corrupt input throws here, and the method returns an empty
                ' string, as it does for invalid Base64 text.
                cs.FlushFinalBlock()
                Return Encoding.UTF8.GetString(ms.ToArray)
            End If
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

End Class
