' Runs a polling loop that reads pending equipment write requests as a DataSet from
' ReadEquipmentWriteFile. Restore-type rows are handled by RestoreDB, and SSR rows cause a restart
' batch file to be launched; the loop then waits one minute before polling again. RestoreDB first
' runs every GO-separated batch of Restore.sql on the master connection, then calls the Restore
' procedure for the main and archive databases or for the history database, depending on the type.
' Results are written back per equipment through UpdateEquipmentXML and progress through
' UpdateSystemDiagnosisXml. The field Conn is shared by RestoreDB, CreateDB, DeleteDB and
' ChangeLogicalFileName, so those calls must not overlap on one instance.
Imports System.IO
Imports System.Data.SqlClient


Public Class clsPollEquipmentWrite
    Dim MyDataSet As DataSet
    Dim MyDataRow() As DataRow
    ''' <summary>
    ''' Each database method assigns a new open connection here and closes and disposes it in its
    ''' own Finally, so a call replaces whatever connection an earlier call left in this field.
    ''' </summary>
    Dim Conn As SqlConnection
    ''' <summary>
    ''' Set only when pending SSR rows are found in PollEquipmentWrite.
    ''' </summary>
    Dim procStartInfo As ProcessStartInfo
    Dim procExecuting As Process
    ''' <summary>
    ''' Loops with no exit condition, so it occupies the calling thread for the life of the process.
    ''' An exception in one pass is logged and the next pass starts.
    ''' </summary>
    Public Sub PollEquipmentWrite()
        Do While True
            Try

                ' Both diagnostics entries are written at the start of every pass, before the
                ' request data is read.
                UpdateSystemDiagnosisXml(strStepParameter1, "SERVICE LAST POLL AT ") 'Poll At'
                UpdateSystemDiagnosisXml(strStepParameter36, "POLLEQUIPMENTWRITE STARTED ") 'Poll At'
                MyDataSet = New DataSet
                ' The DataSet created on the line above is replaced at once by the returned one. A
                ' Nothing result, no tables or an empty first table all lead straight to the
                ' sleep.
                MyDataSet = ReadEquipmentWriteFile()
                If MyDataSet IsNot Nothing Then
                    If MyDataSet.Tables.Count > 0 Then
                        If MyDataSet.Tables(0).Rows.Count > 0 Then
                            Try
                                MyDataRow = Nothing
                                ' Only PENDING rows are taken. Restore types are handled before
                                ' SSR rows in the same pass, so a restart requested in the same
                                ' poll is launched only after the restores have finished.
                                MyDataRow = MyDataSet.Tables(0).Select("(SettingParameterType='DREquipmentOnlineStatusBD' or SettingParameterType='DRHD'  or SettingParameterType='DRBD') And Status='PENDING'")
                                If MyDataRow IsNot Nothing AndAlso MyDataRow.Length > 0 Then
                                    For l As Integer = 0 To MyDataRow.Length - 1
                                        ' The row's type picks the branch in RestoreDB.
                                        ' DREquipmentOnlineStatusBD matches neither branch there,
                                        ' so for that type only the Restore.sql batches run and no
                                        ' equipment status is written.
                                        RestoreDB(MyDataRow(l)("SettingParameterType").ToString, MyDataRow(l))
                                    Next
                                End If
                                MyDataRow = Nothing
                                MyDataRow = MyDataSet.Tables(0).Select("SettingParameterType='SSR' And Status='PENDING'")
                                If MyDataRow IsNot Nothing AndAlso MyDataRow.Length > 0 Then

                                    Dim k As Integer
                                    For k = 0 To MyDataRow.Length - 1
                                        ' Every pending SSR row is marked DONE inside this loop,
                                        ' and the batch file is then started once after the loop,
                                        ' however many SSR rows were pending.
                                        UpdateSystemDiagnosisXml(strStepParameter39, "POLLEQUIPMENTWRITE SERVICE RESTART ") 'Poll At'
                                        UpdateEquipmentXML(MyDataRow(k)("EquipmentMasterId").ToString, MyDataRow(k)("SettingParameterType").ToString, "DONE", "")
                                    Next
                                    procStartInfo = New ProcessStartInfo()
                                    procExecuting = New Process()

                                    'Service Restart
                                    With procStartInfo
                                        ' The path joins strStartupPath and the file name with a
                                        ' forward slash, which Windows accepts as a separator.
                                        .FileName = strStartupPath + "/ICDAS3.0 Server Service.bat"

                                        .WindowStyle = ProcessWindowStyle.Hidden
                                        ' The runas verb asks the shell to start the batch file
                                        ' with elevated rights.
                                        .Verb = "runas"
                                    End With
                                    ' Process.Start does not wait for the batch file to finish, so
                                    ' the loop goes on to the sleep while the restart runs.
                                    procExecuting = Process.Start(procStartInfo)
                                End If
                            Catch ex As Exception
                                ' Errors while selecting or processing rows are logged under the
                                ' MyDataSet tag, and the pass still reaches the sleep below.
                                WriteErrorLogFile(ex.Message, "MyDataSet")
                            End Try

                        End If
                    End If
                End If
                ' The one-minute sleep (TimeSpan of 0 hours, 1 minute, 0 seconds) sets the poll
                ' interval. It sits inside the outer Try, so an exception thrown earlier skips the
                ' wait and the next poll starts at once.
                Threading.Thread.Sleep(New TimeSpan(0, 1, 0))
            Catch ex As Exception
                WriteErrorLogFile(ex.Message, "PollEquipmentWrite")
            Finally
                ' Runs on every pass, including after errors, and disposes the DataSet so the next
                ' pass works on a freshly read one.
                ReleaseMemory()
                If MyDataSet IsNot Nothing Then
                    MyDataSet.Dispose()
                End If
            End Try
        Loop
    End Sub


    ''' <summary>
    ''' An alternate loop that never reads the request file itself. It works on whatever MyDataSet
    ''' already holds and disposes it in Finally. It starts the batch file once per pending SSR row
    ''' inside the row loop, and it jumps to L1 when there are no tables or the restore selection is
    ''' Nothing.
    ''' </summary>
    Public Sub PollEquipmentWrite_bak()
        Do While True
            Try
                UpdateSystemDiagnosisXml(strStepParameter36, "POLLEQUIPMENTWRITE STARTED ") 'Poll At'
                If MyDataSet IsNot Nothing Then
                    If MyDataSet.Tables.Count = 0 Then
                        GoTo L1
                    End If
                    If MyDataSet.Tables(0).Rows.Count > 0 Then
                        Try
                            MyDataRow = Nothing
                            ' A failure in Select is swallowed here. MyDataRow then stays Nothing
                            ' from the line above, and the check below turns that into a jump to
                            ' L1.
                            MyDataRow = MyDataSet.Tables(0).Select("(SettingParameterType='DREquipmentOnlineStatusBD' or SettingParameterType='DRHD'  or SettingParameterType='DRBD') And Status='PENDING'")
                        Catch ex As Exception

                        End Try

                        If IsNothing(MyDataRow) Then
                            GoTo L1
                        End If
                        For l As Integer = 0 To MyDataRow.Length - 1
                            RestoreDB(MyDataRow(l)("SettingParameterType").ToString, MyDataRow(l))
                        Next
                        MyDataRow = MyDataSet.Tables(0).Select("SettingParameterType='SSR' And Status='PENDING'")
                        If MyDataRow.Length > 0 Then

                            Dim k As Integer
                            For k = 0 To MyDataRow.Length - 1
                                UpdateSystemDiagnosisXml(strStepParameter39, "POLLEQUIPMENTWRITE SERVICE RESTART ") 'Poll At'
                                UpdateEquipmentXML(MyDataRow(k)("EquipmentMasterId").ToString, MyDataRow(k)("SettingParameterType").ToString, "DONE", "")
                                ' These locals shadow the fields of the same names, so the class
                                ' fields are not changed by this loop.
                                Dim procStartInfo As New ProcessStartInfo()
                                Dim procExecuting As New Process()

                                'Service Restart
                                With procStartInfo
                                    .FileName = strStartupPath + "/ICDAS3.0 Server Service.bat"


                                    .WindowStyle = ProcessWindowStyle.Hidden
                                    .Verb = "runas"
                                End With
                                procExecuting = Process.Start(procStartInfo)
                            Next
                        End If
                    End If
                End If
' L1 is the target of the early exits above. It reaches the same one-minute sleep as the main
' loop.
L1:             Threading.Thread.Sleep(New TimeSpan(0, 1, 0))
            Catch ex As Exception
                WriteErrorLogFile(ex.Message, "PollEquipmentWrite")
            Finally
                ReleaseMemory()
                If MyDataSet IsNot Nothing Then
                    MyDataSet.Dispose()
                End If
            End Try
        Loop

    End Sub

    ''' <summary>
    ''' Handles one restore row: strType selects the branch and dr supplies EquipmentMasterId for
    ''' every status update. The Restore.sql step runs for every type before the branch. Any
    ''' exception there, such as a missing script or a failing batch, is only logged under Restore
    ''' DB, with no UpdateEquipmentXML call.
    ''' </summary>
    Private Sub RestoreDB(ByVal strType As String, ByVal dr As Data.DataRow)
        Dim strError As String = String.Empty
        Dim MyDataAdapter As SqlDataAdapter = Nothing
        Dim MyDataReader As SqlDataReader = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim i As Integer = 0
        Dim bolResult As Boolean
        Dim dt As New DataTable
        Try
            UpdateSystemDiagnosisXml(strStepParameter37, "POLLEQUIPMENTWRITE RESTORE DATABASE POLLED SUCCESSFULL ") 'Poll At'
            dt = New DataTable

            Dim conn2 As New clsConnection
            Conn = New SqlConnection(strMasterConnectionString)
            Conn.Open()
            Dim SR As New StreamReader(strStartupPath & "\Restore.sql")
            Dim content As String = SR.ReadToEnd()
            ' Splits the script on lines that hold only GO, in any case and with surrounding
            ' spaces allowed, because SqlCommand does not accept GO as a batch separator.
            ' Multiline makes ^ and $ match at each line, so "CREATE ..." newline "GO" newline
            ' "SELECT 1" yields two batches.
            Dim commands As IEnumerable(Of String) = System.Text.RegularExpressions.Regex.Split(content, "^\s*GO\s*$", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline)

            For Each c As String In commands
                ' Blank pieces, such as the text after a trailing GO, are skipped so no empty
                ' command is sent.
                If c.Trim() = "" Then Continue For
                Dim Command As New SqlCommand(c, Me.Conn)
                Command.ExecuteNonQuery()
            Next
            ' DRBD checks the BlankDB directory and the backup named after strDBName before
            ' touching any database. If either is missing, the row is marked FAILED and the method
            ' returns, and Finally still closes Conn.
            If strType = "DRBD" Then
                If Not Directory.Exists(strStartupPath + "\DB\BlankDB") Then
                    UpdateEquipmentXML(dr("EquipmentMasterId"), strType, "FAILED", "BLANK DATABASE BACKUP DIRECTORY NOT FOUND")
                    UpdateSystemDiagnosisXml(strStepParameter38, "POLLEQUIPMENTWRITE RESTORE DATABASE FAILED DUE TO DIRECTORY NOT FOUND ") 'Poll At'
                    Return
                End If
                If Not File.Exists(strStartupPath + "\DB\BlankDB\" & strDBName & ".bak") Then
                    UpdateEquipmentXML(dr("EquipmentMasterId"), strType, "FAILED", "BLANK DATABASE BACKUP FILE NOT FOUND")
                    UpdateSystemDiagnosisXml(strStepParameter38, "POLLEQUIPMENTWRITE RESTORE DATABASE FAILED DUE TO FILE NOT FOUND ") 'Poll At'
                    Return
                End If
                Try
                    ' Runs on the same database name right before its restore, because a SQL
                    ' Server restore needs no other sessions open on the target database.
                    CloseAllOpenConnection(strDBName)
                    ' The procedure arguments are concatenated into the text: the database name,
                    ' the full .bak path, 0 and an empty string. The boolean result alone decides
                    ' DONE or FAILED for this first attempt.
                    bolResult = UpdateTableQuery("Execute [dbo].[Restore] '" & strDBName & "','" & strStartupPath + "\DB\BlankDB\" & strDBName & ".bak',0,''", strType)
                    If bolResult Then
                        UpdateEquipmentXML(dr("EquipmentMasterId"), strType, "DONE", "ICDAS_3_0 RESTORE DATABASE SUCCESSFULL")
                        UpdateSystemDiagnosisXml(strStepParameter38, "POLLEQUIPMENTWRITE ICDAS_3_0 RESTORE DATABASE SUCCESSFULL") 'Poll At'
                    Else
                        UpdateEquipmentXML(dr("EquipmentMasterId"), strType, "FAILED", "PROCEDURE ERROR")
                        UpdateSystemDiagnosisXml(strStepParameter38, "POLLEQUIPMENTWRITE ICDAS_3_0 RESTORE DATABASE FAILED DUE TO PROCEDURE ERROR ") 'Poll At'
                    End If
                Catch ex As Exception
                    UpdateEquipmentXML(dr("EquipmentMasterId"), strType, "FAILED", "ICDAS_3_0:RESTORED FAILED DUE TO ERROR: " & ex.Message.ToString)
                    UpdateSystemDiagnosisXml(strStepParameter38, "POLLEQUIPMENTWRITE ICDAS_3_0:RESTORED FAILED DUE TO ERROR: " & ex.Message.ToString) 'Poll At'
                End Try
                Try
                    ' Only the first result row is read: ReturnId 0 means FAILED with ReturnMsg as
                    ' the text, and any other value counts as DONE. The database name is strDBName
                    ' plus _Archive, while the file name comes from strDBName_Archive. An empty
                    ' result makes Rows(0) throw, and the Catch then reports FAILED.
                    dt = GetDATATableMaster("Execute [dbo].[Restore] '" & strDBName & "_Archive','" & strStartupPath + "\DB\BlankDB\" & strDBName_Archive & ".bak',0,''", 1)
                    If dt IsNot Nothing Then
                        If dt.Rows(0)("ReturnId") = 0 Then
                            UpdateEquipmentXML(dr("EquipmentMasterId"), strType, "FAILED", dt.Rows(0)("ReturnMsg"))
                            UpdateSystemDiagnosisXml(strStepParameter38, "POLLEQUIPMENTWRITE ICDAS_3_0_ARCHIVE RESTORE DATABASE FAILED DUE TO " & dt.Rows(0)("ReturnMsg").ToString) 'Poll At'
                        Else
                            UpdateEquipmentXML(dr("EquipmentMasterId"), strType, "DONE", dt.Rows(0)("ReturnMsg"))
                            UpdateSystemDiagnosisXml(strStepParameter38, "POLLEQUIPMENTWRITE ICDAS_3_0_ARCHIVE RESTORE DATABASE SUCCESSFULL ") 'Poll At'
                        End If
                    Else
                        UpdateEquipmentXML(dr("EquipmentMasterId"), strType, "FAILED", "PROCEDURE ERROR")
                        UpdateSystemDiagnosisXml(strStepParameter38, "POLLEQUIPMENTWRITE ICDAS_3_0_ARCHIVE RESTORE DATABASE FAILED DUE TO PROCEDURE ERROR ") 'Poll At'
                    End If
                Catch ex As Exception
                    UpdateEquipmentXML(dr("EquipmentMasterId"), strType, "FAILED", "ICDAS_3_0_ARCHIVE:RESTORED FAILED DUE TO ERROR: " & ex.Message.ToString)
                    UpdateSystemDiagnosisXml(strStepParameter38, "POLLEQUIPMENTWRITE ICDAS_3_0_ARCHIVE:RESTORED FAILED DUE TO ERROR: " & ex.Message.ToString) 'Poll At'
                End Try

                Try

                    ' The main database is restored again here, after the UpdateTableQuery attempt
                    ' above. Each attempt writes its own status for the same row, so the status
                    ' from this attempt is the last one UpdateEquipmentXML receives.
                    dt = GetDATATableMaster("Execute [dbo].[Restore] '" & strDBName & "','" & strStartupPath + "\DB\BlankDB\" & strDBName & ".bak',0,''", 1)
                    If dt IsNot Nothing Then
                        If dt.Rows(0)("ReturnId") = 0 Then
                            UpdateEquipmentXML(dr("EquipmentMasterId"), strType, "FAILED", dt.Rows(0)("ReturnMsg"))
                            UpdateSystemDiagnosisXml(strStepParameter38, "POLLEQUIPMENTWRITE ICDAS_3_0 RESTORE DATABASE FAILED DUE TO " & dt.Rows(0)("ReturnMsg").ToString) 'Poll At'
                        Else
                            UpdateEquipmentXML(dr("EquipmentMasterId"), strType, "DONE", dt.Rows(0)("ReturnMsg"))
                            UpdateSystemDiagnosisXml(strStepParameter38, "POLLEQUIPMENTWRITE ICDAS_3_0 RESTORE DATABASE SUCCESSFULL ") 'Poll At'
                            ' Only after this success are the blank backups moved into
                            ' OLDBlankDatabase with a timestamp suffix. A later DRBD request then
                            ' fails the file check until a new backup is placed in BlankDB.
                            If Not Directory.Exists(strStartupPath + "\DB\OLDBlankDatabase") Then
                                Directory.CreateDirectory(strStartupPath + "\DB\OLDBlankDatabase")
                            End If
                            If File.Exists(strStartupPath + "\DB\BlankDB\" & strDBName & ".bak") Then
                                ' The archive file is moved only when the main file exists, and
                                ' its own existence is not checked. If it is missing, File.Move
                                ' throws and the Catch reports FAILED after the restore itself has
                                ' reported DONE.
                                File.Move(strStartupPath + "\DB\BlankDB\" & strDBName & ".bak", strStartupPath + "\DB\OLDBlankDatabase\" & strDBName & "_" & DateTime.Now.ToString("yyyMMdd_HHmmss") & ".bak")
                                File.Move(strStartupPath + "\DB\BlankDB\" & strDBName_Archive & ".bak", strStartupPath + "\DB\OLDBlankDatabase\" & strDBName_Archive & "_" & DateTime.Now.ToString("yyyMMdd_HHmmss") & ".bak")
                            End If

                        End If
                    Else
                        UpdateEquipmentXML(dr("EquipmentMasterId"), strType, "FAILED", "PROCEDURE ERROR")
                        UpdateSystemDiagnosisXml(strStepParameter38, "POLLEQUIPMENTWRITE ICDAS_3_0 RESTORE DATABASE FAILED DUE TO PROCEDURE ERROR ") 'Poll At'
                    End If
                Catch ex As Exception
                    UpdateEquipmentXML(dr("EquipmentMasterId"), strType, "FAILED", "ICDAS_3_0:RESTORED FAILED DUE TO ERROR: " & ex.Message.ToString)
                    UpdateSystemDiagnosisXml(strStepParameter38, "POLLEQUIPMENTWRITE ICDAS_3_0:RESTORED FAILED DUE TO ERROR: " & ex.Message.ToString) 'Poll At'
                End Try
            ElseIf strType = "DRHD" Then
                Try
                    CloseAllOpenConnection(strDBName & "_History")
                    bolResult = UpdateTableQuery("Execute [dbo].[Restore] '" & strDBName & "_History','" & strHistoryRestoreDBPath & strDBName & ".bak',0,''", strType)
                    If bolResult Then
                        UpdateEquipmentXML(dr("EquipmentMasterId"), strType, "DONE", "ICDAS_3_0_HISTORY RESTORE DATABASE SUCCESSFULL")
                        UpdateSystemDiagnosisXml(strStepParameter38, "POLLEQUIPMENTWRITE ICDAS_3_0_HISTORY RESTORE DATABASE SUCCESSFULL") 'Poll At'
                    Else
                        UpdateEquipmentXML(dr("EquipmentMasterId"), strType, "FAILED", "PROCEDURE ERROR")
                        UpdateSystemDiagnosisXml(strStepParameter38, "POLLEQUIPMENTWRITE ICDAS_3_0_HISTORY RESTORE DATABASE FAILED DUE TO PROCEDURE ERROR ") 'Poll At'
                    End If
                Catch ex As Exception
                    UpdateEquipmentXML(dr("EquipmentMasterId"), strType, "FAILED", "ICDAS_3_0_HISTORY:RESTORED FAILED DUE TO ERROR: " & ex.Message.ToString)
                    UpdateSystemDiagnosisXml(strStepParameter38, "POLLEQUIPMENTWRITE ICDAS_3_0_HISTORY:RESTORED FAILED DUE TO ERROR: " & ex.Message.ToString) 'Poll At'
                End Try
            End If
        Catch ex As Exception
            ' Reached for failures outside the inner Try blocks, mainly the connection and the
            ' Restore.sql step.
            WriteErrorLogFile(ex.Message, "Restore DB")
        Finally
            ' Runs even after the early Returns in the DRBD branch, so the shared connection is
            ' always released here.
            If dt IsNot Nothing Then
                dt.Dispose()
            End If
            If Conn IsNot Nothing Then
                Conn.Close()
                Conn.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Creates a database on the master connection and returns an empty string on success or the
    ''' error message on failure; on failure it also marks the equipment row FAILED with the name
    ''' and message. Closing brackets in the name are doubled so it stays inside its brackets: a]b
    ''' becomes [a]]b].
    ''' </summary>
    Public Function CreateDB(ByVal strDBName As String, ByVal strEquipmentMasterId As String, ByVal strType As String) As String
        Dim strError As String = String.Empty
        Try

            Dim conn2 As New clsConnection
            Conn = New SqlConnection(strMasterConnectionString)
            Conn.Open()
            Dim strquery As String = "CREATE DATABASE [" & Replace(strDBName, "]", "]]") & "]"
            Dim MyCommand As New SqlCommand(strquery, Conn)
            ' The statement returns no rows, so the reader is closed as soon as the command has
            ' run.
            Dim myReader As SqlDataReader = MyCommand.ExecuteReader()
            myReader.Close()
        Catch ex As Exception
            strError = ex.Message
            UpdateEquipmentXML(strEquipmentMasterId, strType, "FAILED", strDBName & " : " & strError)
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
                Conn.Dispose()
            End If
        End Try
        Return strError
    End Function

    ''' <summary>
    ''' Drops the database only if sys.databases lists it, so deleting a missing name still returns
    ''' an empty string. The name is escaped twice, quotes for the N string literal and brackets for
    ''' the identifier: O'Brien] gives N'O''Brien]' and [O'Brien]]].
    ''' </summary>
    Public Function DeleteDB(ByVal strDBName As String, ByVal strEquipmentMasterId As String, ByVal strType As String) As String
        Dim strError As String = String.Empty
        Try

            Dim conn2 As New clsConnection
            Conn = New SqlConnection(strMasterConnectionString)
            Conn.Open()
            Dim strquery As String = "IF EXISTS(SELECT name FROM sys.databases WHERE name = N'" & Replace(strDBName, "'", "''") & "')" & _
                                     "DROP DATABASE [" & Replace(strDBName, "]", "]]") & "]"
            Dim MyCommand As New SqlCommand(strquery, Conn)
            Dim myReader As SqlDataReader = MyCommand.ExecuteReader()
            myReader.Close()
        Catch ex As Exception
            strError = ex.Message
            UpdateEquipmentXML(strEquipmentMasterId, strType, "FAILED", strDBName & " : " & strError)
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
                Conn.Dispose()
            End If
        End Try
        Return strError
    End Function

    ''' <summary>
    ''' Renames a logical file of a database with ALTER DATABASE MODIFY FILE, quoting names the same
    ''' way as DeleteDB. Exceptions are caught and discarded, so the caller gets no sign of failure
    ''' and no equipment status is written.
    ''' </summary>
    Public Sub ChangeLogicalFileName(ByVal strDBName As String, ByVal strOldName As String, ByVal strNewName As String)
        Try

            Dim conn2 As New clsConnection
            Conn = New SqlConnection(strMasterConnectionString)
            Conn.Open()
            Dim strquery As String = "ALTER DATABASE [" & Replace(strDBName, "]", "]]") & "] MODIFY FILE (NAME=N'" & Replace(strOldName, "'", "''") & "', NEWNAME=N'" & Replace(strNewName, "'", "''") & "')"
            Dim MyCommand As New SqlCommand(strquery, Conn)
            Dim myReader As SqlDataReader = MyCommand.ExecuteReader()
            myReader.Close()

        Catch ex As Exception
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
                Conn.Dispose()
            End If
        End Try
    End Sub

End Class
