Imports System.Security.Cryptography
Imports System.IO
Imports System.Web
Public Class clsCryptography

    ''' <summary>
    ''' Shared by all three methods. It is rebuilt on each call from the UTF-8 bytes of the first
    ''' eight characters of stringKey, the length DES requires.
    ''' </summary>
    Private Shared key As Byte() = {}
    Private Shared IV As Byte() = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    Private Shared stringKey As String = "PLACEHOLDER_KEY"

    ''' <summary>
    ''' Encrypts the UTF-8 bytes with DES and returns Base64. An empty return means failure, because
    ''' even empty input yields one padded block.
    ''' </summary>
    Public Shared Function Encrypt(ByVal text As String) As String
        Try
            key = System.Text.Encoding.UTF8.GetBytes(stringKey.Substring(0, 8))
            Dim des As New DESCryptoServiceProvider
            Dim inputByteArray() As Byte
            inputByteArray = System.Text.Encoding.UTF8.GetBytes(text)
            Dim ms As New System.IO.MemoryStream
            Dim cs As New CryptoStream(ms, des.CreateEncryptor(key, IV), System.Security.Cryptography.CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()
            Return Convert.ToBase64String(ms.ToArray())
        Catch
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' The text "0" is treated as no value and returns an empty string. Invalid Base64 or bad
    ''' padding is swallowed, and it also returns an empty string.
    ''' </summary>
    Public Shared Function Decrypt(ByVal text As String) As String
        Try
            If text <> "0" Then
                key = System.Text.Encoding.UTF8.GetBytes(stringKey.Substring(0, 8))
                Dim des As New DESCryptoServiceProvider
                Dim inputByteArray() As Byte
                inputByteArray = Convert.FromBase64String(text)
                Dim ms As New System.IO.MemoryStream
                Dim cs As New CryptoStream(ms, des.CreateDecryptor(key, IV), System.Security.Cryptography.CryptoStreamMode.Write)
                cs.Write(inputByteArray, 0, inputByteArray.Length)
                cs.FlushFinalBlock()
                Return System.Text.Encoding.UTF8.GetString(ms.ToArray())
            End If
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Used by PollBackUpRTC on stored login names. Any failure returns an empty string, which is
    ''' still passed on to the query.
    ''' </summary>
    Public Shared Function Decrypt_Web(ByVal text As String) As String
        Try
            ' URL decoding turns each Base64 '+' into a space, so spaces are changed back to '+'
            ' before decoding.
            text = HttpUtility.UrlDecode(text).Replace(" ", "+")
            key = System.Text.Encoding.UTF8.GetBytes(stringKey.Substring(0, 8))
            Dim des As New DESCryptoServiceProvider
            Dim inputByteArray() As Byte
            inputByteArray = Convert.FromBase64String(text)
            Dim ms As New System.IO.MemoryStream
            Dim cs As New CryptoStream(ms, des.CreateDecryptor(key, IV), System.Security.Cryptography.CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()
            Return System.Text.Encoding.UTF8.GetString(ms.ToArray())
        Catch
        End Try
        Return String.Empty
    End Function

End Class
