Imports System
Imports System.Data.SqlClient
Imports System.Data.OleDb
Public Class clsConnection

    ''' <summary>
    ''' Returns True only if a connection built from strConnectionString opens; it is closed at
    ''' once, and any exception from construction or Open yields False instead.
    ''' </summary>
    Public Function OpenDBConnection() As Boolean
        Try
            Dim dbconnection As OleDbConnection
            dbconnection = New OleDbConnection(strConnectionString)
            dbconnection.Open()
            dbconnection.Close()
            OpenDBConnection = True
        Catch ex As Exception
            OpenDBConnection = False
            Exit Function
        End Try

    End Function


End Class
