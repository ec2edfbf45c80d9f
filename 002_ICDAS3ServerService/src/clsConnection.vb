Imports System.Data.SqlClient


Public Class clsConnection
    ''' <summary>
    ''' Tests that the connection string works. It returns an empty string on success, or the
    ''' exception message when opening fails.
    ''' </summary>
    Public Function OpenDBConnection(ByVal strConnectionString) As String
        Dim strErrMsg As String = String.Empty
        Try
            Dim conn As SqlConnection = New SqlConnection(strConnectionString)

            conn.Open()
            conn.Close()
        Catch ex As Exception
            strErrMsg = ex.Message
        End Try
        Return strErrMsg
    End Function
End Class
