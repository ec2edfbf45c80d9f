''' <summary>
''' Conversions of the activation check: base-36 text to a number, and a number to the serial
''' the activation key is compared with.
''' </summary>
Public Class CConvert
    Private Const Digits As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"

    Public Shared Function FromBase36(ByVal strValue As String) As Long
        Dim lngResult As Long = 0
        For Each c As Char In strValue.ToUpperInvariant()
            Dim intDigit As Integer = Digits.IndexOf(c)
            If intDigit < 0 Then Throw New FormatException("Not a base-36 digit: " & c)
            lngResult = lngResult * 36 + intDigit
        Next
        Return lngResult
    End Function

    ''' <summary>The number as ten digits in groups of five: 123 gives "00000-00123".</summary>
    Public Shared Function SerialFromKey(ByVal lngKey As Long) As String
        Dim strDigits As String = lngKey.ToString("D10")
        Return strDigits.Substring(0, 5) & "-" & strDigits.Substring(5)
    End Function
End Class
