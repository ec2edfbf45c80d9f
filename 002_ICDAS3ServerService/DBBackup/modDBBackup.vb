Imports System.Configuration
Imports System.Data.SqlClient

''' <summary>
''' DBBackup.exe, which the server service starts: "A" for the daily backup (clsBackup_RTC),
''' "M^user" for a backup asked for on the site's backup page (clsMSMQ). It backs the main and the
''' archive databases up into the backup folder, copies them to the remote folder when one is set,
''' and marks the requests in XMLDATA\DBBackup.xml done.
''' </summary>
Module modDBBackup
    Function Main(ByVal args() As String) As Integer
        Dim strFolder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim strStatus As String = "DONE"
        Try
            Dim strServer As String = clsCryptography.Decrypt(ConfigurationManager.AppSettings("DatabaseServer"))
            Dim strDatabase As String = clsCryptography.Decrypt(ConfigurationManager.AppSettings("DatabaseName"))
            Dim strConnection As String = "Data Source=" & strServer & ";Initial Catalog=" & strDatabase & ";User ID=" &
                clsCryptography.Decrypt(ConfigurationManager.AppSettings("DatabaseUserName")) & ";Password=" &
                clsCryptography.Decrypt(ConfigurationManager.AppSettings("DatabasePassword"))
            Using conn As New SqlConnection(strConnection)
                conn.Open()
                Dim strLocal As String = "", strRemote As String = ""
                Using reader As SqlDataReader = New SqlCommand("Execute ApplicationSetup_BackupTime", conn).ExecuteReader()
                    If reader.Read() Then
                        strLocal = reader("BackupLocalPath").ToString()
                        strRemote = reader("BackupRemotePath").ToString()
                    End If
                End Using
                If strLocal = "" Then strLocal = Path.Combine(strFolder, "DBBackup")
                For Each strName As String In {strDatabase, strDatabase & "_Archive"}
                    Dim strFile As String = Path.Combine(strLocal, strName & "_" & Now.ToString("dd-MM-yyyy") & ".bak")
                    Dim cmd As New SqlCommand("BACKUP DATABASE @DatabaseName TO DISK = @BackupFile WITH INIT", conn)
                    cmd.CommandTimeout = 0
                    cmd.Parameters.AddWithValue("@DatabaseName", strName)
                    cmd.Parameters.AddWithValue("@BackupFile", strFile)
                    cmd.ExecuteNonQuery()
                    If strRemote <> "" Then
                        Directory.CreateDirectory(strRemote)
                        File.Copy(strFile, Path.Combine(strRemote, Path.GetFileName(strFile)), True)
                    End If
                    Console.WriteLine("BACKUP " & strName & ": " & strFile)
                Next
            End Using
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            strStatus = "FAILED"
        End Try
        MarkRequests(Path.Combine(strFolder, "XMLDATA", "DBBackup.xml"), strStatus)
        Return If(strStatus = "DONE", 0, 1)
    End Function

    ''' <summary>The requests of the backup list get the result and the time it came.</summary>
    Private Sub MarkRequests(ByVal strFile As String, ByVal strStatus As String)
        If Not File.Exists(strFile) Then Exit Sub
        Dim ds As New DataSet
        ds.ReadXml(strFile)
        For Each row As DataRow In ds.Tables(0).Rows
            row("Status") = strStatus
            row("ProcessDateTime") = Now.ToString("dd-MM-yyyy HH:mm:ss")
        Next
        ds.WriteXml(strFile)
    End Sub
End Module
