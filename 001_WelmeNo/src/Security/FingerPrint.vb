Imports System.Net.NetworkInformation
Imports System.Security.Cryptography
Imports System.Text

Namespace Security
    ''' <summary>
    ''' This machine's fingerprint for the activation check: a hash of its name and network
    ''' adapters' hardware addresses, as 8 groups of 4 upper-case hex digits joined by '-'.
    ''' </summary>
    Public Class FingerPrint
        Public Shared Function Value() As String
            Dim strIdentity As New StringBuilder(Environment.MachineName)
            For Each adapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces().OrderBy(Function(n) n.Id)
                If adapter.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then strIdentity.Append(adapter.GetPhysicalAddress().ToString())
            Next
            Dim strHash As String = BitConverter.ToString(SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(strIdentity.ToString()))).Replace("-", "")
            Return String.Join("-", Enumerable.Range(0, 8).Select(Function(i) strHash.Substring(i * 4, 4)))
        End Function
    End Class
End Namespace
