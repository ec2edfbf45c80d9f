Option Strict Off
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports System.IO
Imports SMSSendLibrary
Imports System.Threading

''' <summary>
''' Runs the periodic maintenance loop. It starts the daily database backup and expires stale login
''' rows. It queues daily clock-sync requests for all equipment and for biometric devices, and
''' removes remote backup files dated exactly 15 days back.
''' </summary>
Public Class clsBackup_RTC


#Region "Variables Declaration"

    ''' <summary>
    ''' Schedule values held as text. The constructor loads them, PollBackUpRTC compares them with
    ''' now, and after each successful run the date part is moved to today while the text after the
    ''' first space (the time of day) is kept.
    ''' </summary>
    Dim strLastBackupDateTime As String
    Dim strLastSyncDateTime As String
    Dim strLastBioSyncDateTime As String

    ''' <summary>
    ''' Loaded from the setup row. The remote path is joined directly to the file name when old
    ''' backups are deleted, so it needs its own trailing separator.
    ''' </summary>
    Dim strBackUpLocalPath As String
    Dim strBackUpRemotePath As String

    Dim myCommand As SqlCommand
    Dim blnBackupStatus As Boolean
    ''' <summary>
    ''' Each flag is reset to False by PollBackUpRTC just before the matching sync method runs. Only
    ''' that method sets it to True, and only when it reaches its end, so a failed run leaves the
    ''' schedule unchanged.
    ''' </summary>
    Dim blnSyncRTCStatus As Boolean
    Dim blnBioSyncRTCStatus As Boolean
    ''' <summary>
    ''' Shared by the constructor, SyncRTC and BIOSyncRTC; each assigns a new connection here and
    ''' closes and disposes it before returning.
    ''' </summary>
    Dim conn As SqlConnection
    Dim myLocalDataTable As DataTable

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Reads the single setup row once, so schedule times and paths changed in the database later
    ''' are not seen until a new instance is created.
    ''' </summary>
    Public Sub New()
        Try
            conn = New SqlConnection(strConnectionString)
            conn.Open()

            Dim mysqlCommand As Object = New SqlCommand("Execute ApplicationSetup_BackupTime", conn)
            mysqlCommand.CommandType = CommandType.Text
            ' MyChildReader is declared outside this class. Only the first row is read; if the
            ' procedure returns no row, the first field access throws and is logged, leaving the
            ' schedule fields unset.
            MyChildReader = mysqlCommand.ExecuteReader
            MyChildReader.Read()
            strLastBackupDateTime = MyChildReader("BackupTime")
            strBackUpLocalPath = MyChildReader("BackupLocalPath").ToString
            strBackUpRemotePath = MyChildReader("BackupRemotePath").ToString
            ' This path is stored in a variable declared outside this class, for use by other
            ' code.
            strHistoryRestoreDBPath = MyChildReader("HistoryRestoreDBPath").ToString
            strLastSyncDateTime = MyChildReader("SynchRTCTime")
            strLastBioSyncDateTime = MyChildReader("BioSynchRTCTime")
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "BACKUPRTC")
        Finally
            ' Closing the connection here also ends the reader opened on it.
            conn.Close()
            conn.Dispose()

        End Try


    End Sub
#End Region

#Region "Procedure"

    ''' <summary>
    ''' Loops forever with a five-minute pause, so it never returns and the caller must give it its
    ''' own thread. Each pass runs its steps in a fixed order, and an exception ends the pass early
    ''' with the stage number logged.
    ''' </summary>
    Public Sub PollBackUpRTC()
        Dim selCommand As SqlCommand
        Dim mydatareader As SqlDataReader
        Dim strQuery As String = ""
        Dim strMsgErr As String

        Dim intCtr As Int32
        Dim strDateTime As String

        Dim Decryptedstring As String
        Dim errmessage As String

        Dim myAlertReader As SqlDataReader
        Dim strEmailAddress As String = ""
        Dim strMobileNo1 As String

        Dim adp As SqlDataAdapter
        Dim ds As DataSet
        Dim lastpolleddisplayback As Integer

        Do While True
            Try
                ' Stage marker: the outer Catch logs this number, so a failure can be traced to
                ' the last section reached.
                lastpolleddisplayback = 1

                UpdateSystemDiagnosisXml(strStepParameter3, "LOCAL BACKUP PATH - " & strBackUpLocalPath & " - " & "SERVICE LAST POLL AT ")
                UpdateSystemDiagnosisXml(strStepParameter4, "REMOTE BACKUP PATH - " & strBackUpRemotePath & " - " & "SERVICE LAST POLL AT ")

                ' The backup is due once DateDiff reports at least one day between the stored
                ' backup time and now, both passed through TranslateDateTime first.
                If DateDiff(DateInterval.Day, Convert.ToDateTime(TranslateDateTime(strLastBackupDateTime)), Convert.ToDateTime(TranslateDateTime(Now))) >= 1 Then
                    Try
                        ' The backup program is started without waiting for it to finish. The
                        ' schedule advances as soon as the process launches, while a failure to
                        ' start is logged and leaves the schedule unchanged, so it is retried next
                        ' pass.
                        Dim startInfo As New System.Diagnostics.ProcessStartInfo(strStartupPath & "/DBBackup.exe")
                        startInfo.CreateNoWindow = True
                        startInfo.WindowStyle = ProcessWindowStyle.Hidden
                        startInfo.UseShellExecute = False
                        startInfo.Arguments = "A"
                        Dim process As System.Diagnostics.Process = System.Diagnostics.Process.Start(startInfo)

                        ' Keeps the time of day and replaces the date. For example, a stored value
                        ' whose time part is 02:00 becomes today's date plus 02:00, taking today's
                        ' date from the text before the first space of Now.ToString.
                        strLastBackupDateTime = TranslateDateTime(DateTime.Now.ToString.Split(" ")(0) & " " & strLastBackupDateTime.Split(" ")(1))
                        UpdateTableQuery("Execute ApplicationSetup_BackupTime_Update", strStepParameter3)
                    Catch ex As Exception
                        WriteErrorLogFile(ex.Message, "BACKUPRTC")
                    End Try
                End If

                lastpolleddisplayback = 8

                myLocalDataTable = New DataTable
                ' Picks up temporary login rows older than six hours by the database clock.
                myLocalDataTable = GetDATATable("SELECT * from App_Users_Login_Temp where DATEDIFF (hour,LoginDateTime,GETDATE ()) > 6")
                If Not myLocalDataTable Is Nothing Then
                    For i = 0 To myLocalDataTable.Rows.Count - 1
                        Try
                            ' Passes both the stored login name and its Decrypt_Web result,
                            ' doubling single quotes so the values stay inside their SQL string
                            ' literals. A failure on one row is logged and the remaining rows
                            ' still run.
                            UpdateTableQuery("Exec App_Users_Login_Temp_List '" & myLocalDataTable.Rows(i)("LoginName").ToString.Replace("'", "''") & "','" & clsCryptography.Decrypt_Web(CStr(myLocalDataTable.Rows(i)("LoginName"))).Replace("'", "''") & "','LogIn',0", "")
                        Catch ex As Exception
                            WriteErrorLogFile(ex.Message, "LOGINTEMP")
                        End Try
                    Next
                End If


                If Not myLocalDataTable Is Nothing Then
                    myLocalDataTable.Dispose()
                End If

                lastpolleddisplayback = 9

                UpdateSystemDiagnosisXml(strStepParameter5, "SERVICE LAST POOLL AT ")

                ' Same daily check as the backup, applied to the clock-sync schedule.
                If DateDiff(DateInterval.Day, Convert.ToDateTime(TranslateDateTime(strLastSyncDateTime)), Convert.ToDateTime(TranslateDateTime(Now))) >= 1 Then
                    UpdateSystemDiagnosisXml(strStepParameter5, "SYNC RTC POLLED STARTED ")
                    blnSyncRTCStatus = False
                    SyncRTC()

                    If blnSyncRTCStatus Then
                        ' Unlike the backup step, the new date is formatted as yyyy-MM-dd. If the
                        ' stored value has no space, Split(" ")(1) throws and the pass ends at
                        ' stage 9.
                        strLastSyncDateTime = TranslateDateTime(DateTime.Now.ToString("yyyy-MM-dd") & " " & strLastSyncDateTime.Split(" ")(1))
                        UpdateTableQuery("Execute ApplicationSetup_SYNCTime_Update", strStepParameter5)
                        UpdateSystemDiagnosisXml(strStepParameter5, "SYNC RTC POLLED SUCCESSFULLY ")
                    End If
                End If

                lastpolleddisplayback = 10

                UpdateSystemDiagnosisXml(strStepParameter40, "SERVICE LAST POOLL AT ")

                ' Biometric clock sync runs on its own schedule and flag, independent of the
                ' equipment sync above.
                If DateDiff(DateInterval.Day, Convert.ToDateTime(TranslateDateTime(strLastBioSyncDateTime)), Convert.ToDateTime(TranslateDateTime(Now))) >= 1 Then
                    UpdateSystemDiagnosisXml(strStepParameter40, "BIO SYNC RTC POLLED STARTED ")
                    blnBioSyncRTCStatus = False
                    BIOSyncRTC()

                    If blnBioSyncRTCStatus Then
                        strLastBioSyncDateTime = TranslateDateTime(DateTime.Now.ToString("yyyy-MM-dd") & " " & strLastBioSyncDateTime.Split(" ")(1))
                        ' Records the new biometric schedule value in the BIOSyncRTC log before it
                        ' is saved.
                        WriteErrorLogFile("BIOSyncRTC-" & strLastBioSyncDateTime.ToString(), "BIOSyncRTC")
                        UpdateTableQuery("Execute ApplicationSetup_BIOSYNCTime_Update", strStepParameter40)
                        UpdateSystemDiagnosisXml(strStepParameter40, "BIO SYNC RTC POLLED SUCCESSFULLY ")
                    End If
                End If

                lastpolleddisplayback = 11


                ' Delete old day backup
                If IO.File.Exists(strBackUpRemotePath & strDatabaseName & "_" & (Now.AddDays(-15)).ToString("dd-MM-yyyy") & ".bak") Then
                    Try
                        IO.File.Delete(strBackUpRemotePath & strDatabaseName & "_" & (Now.AddDays(-15)).ToString("dd-MM-yyyy") & ".bak")

                    Catch ex As Exception

                    End Try

                End If

                ' Same 15-day deletion for the archive database's backup file.
                If IO.File.Exists(strBackUpRemotePath & strDBName_Archive & "_" & (Now.AddDays(-15)).ToString("dd-MM-yyyy") & ".bak") Then
                    Try
                        IO.File.Delete(strBackUpRemotePath & strDBName_Archive & "_" & (Now.AddDays(-15)).ToString("dd-MM-yyyy") & ".bak")

                    Catch ex As Exception

                    End Try

                End If

            Catch ex As Exception
                WriteErrorLogFile(ex.Message, "PollBackUpRTC " & lastpolleddisplayback.ToString)
            Finally
                ReleaseMemory()
            End Try
            ' Sleeps even after a failed pass, so errors are retried at the same five-minute rate.
            Thread.Sleep(New TimeSpan(0, 5, 0))
        Loop
    End Sub

    ''' <summary>
    ''' Builds one pending RTC write request per equipment row and hands the whole set to
    ''' WriteEquipmentWriteFile. It also writes an AUTOSYNC audit entry per device. It sets
    ''' blnSyncRTCStatus only when the method completes.
    ''' </summary>
    Sub SyncRTC()
        Dim strQuery As String = ""

        Dim dsLast As New DataSet
        Dim dsUpdate As DataSet = Nothing
        Dim dslookup As DataSet = Nothing
        Dim dtLastdate As DataTable = Nothing
        Dim cmd As SqlCommand
        Dim sqlda As SqlDataAdapter = Nothing
        Dim i As Int32 = 0
        Dim strchkerr As String = ""

        Try

            Dim sqlstringMain As String = String.Empty
            Dim trReader As SqlDataReader
            ' Replaces the class-level connection, which the Finally block closes and disposes.
            conn = New SqlConnection(strConnectionString)
            conn.Open()
            Dim dr As DataRow

            UpdateSystemDiagnosisXml(strStepParameter5, "SYNC RTC POLLED INSIDE FUNCTION ")

            sqlstringMain = ("Execute EquipmentMaster_SynDate_ListData 0,0,0")
            sqlda = New SqlDataAdapter(sqlstringMain, conn)
            sqlda.SelectCommand.CommandType = CommandType.Text
            dsLast = New DataSet
            sqlda.Fill(dsLast)
            dtLastdate = dsLast.Tables(0)

            ' Fills the table that gives the request rows their columns. New rows are appended to
            ' whatever this procedure returns, and the full table is passed on.
            sqlstringMain = ("Execute EquipmentMasterWrite_ListData '',1,'P','','',''")
            sqlda = New SqlDataAdapter(sqlstringMain, conn)
            sqlda.SelectCommand.CommandType = CommandType.Text
            dsUpdate = New DataSet
            sqlda.Fill(dsUpdate)

            ' An empty equipment list skips both the loop and the write, yet still reaches the
            ' success flag, so the schedule advances with nothing sent.
            If dtLastdate.Rows.Count > 0 Then
                For i = 0 To dtLastdate.Rows.Count - 1
                    Try
                        UpdateSystemDiagnosisXml(strStepParameter5, "SYNC RTC POLLED INSIDE FOR LOOP " & i.ToString)
                        dr = dsUpdate.Tables(0).NewRow
                        ' Every request uses write id 0, the current local time, status PENDING
                        ' and the fixed ModbusAddress 130.
                        dr("EquipmentMasterWriteId") = "0"
                        dr("EquipmentMasterId") = dtLastdate.Rows(i)("EquipmentMasterId").ToString
                        dr("EquipmentName") = dtLastdate.Rows(i)("EquipmentName").ToString
                        dr("EquipmentId") = dtLastdate.Rows(i)("EquipmentId").ToString
                        dr("EquipmentType") = dtLastdate.Rows(i)("EquipmentType").ToString
                        dr("LogDatetime") = System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
                        dr("SettingParameterLabel") = " "
                        dr("SettingParameterValue") = " "
                        dr("SettingParameterType") = "RTC"
                        dr("Status") = "PENDING"
                        dr("StatusDescription") = " "
                        dr("CompanyId") = dtLastdate.Rows(i)("BranchId").ToString
                        dr("CompanyCode") = dtLastdate.Rows(i)("CompanyCode").ToString
                        dr("ModbusAddress") = "130"

                        dsUpdate.Tables(0).Rows.Add(dr)
                        ' The audit call comes after Rows.Add, so if it fails the request row has
                        ' already been queued; a failure before Rows.Add drops that device only.
                        UpdateTableQuery("Execute EquipmentMasterAuditTrail_Manage '" & dtLastdate.Rows(i)("EquipmentMasterId").ToString.Replace("'", "''") & "','" & dtLastdate.Rows(i)("EquipmentName").ToString.Replace("'", "''") & "','AUTOSYNC','','','','Guest',''", strStepParameter5)
                    Catch ex As Exception
                        WriteErrorLogFile(ex.Message, "RTC:LOOP")
                    End Try

                Next
                UpdateSystemDiagnosisXml(strStepParameter5, "SYNC RTC POLLED INSIDE FOR LOOP COMPLETED ")
                ' Any result other than "SUCCESS" leaves through Exit Try, which skips the success
                ' flag but still runs Finally.
                If WriteEquipmentWriteFile(dsUpdate) = "SUCCESS" Then
                    UpdateSystemDiagnosisXml(strStepParameter5, "SYNC RTC UPDATED SUCCESSFULLY")
                Else
                    Exit Try
                End If
            End If
            blnSyncRTCStatus = True
        Catch ex As Exception
            UpdateSystemDiagnosisXml(strStepParameter5, "SYNC RTC NOT UPDATED SUCCESSFULLY")
            WriteErrorLogFile(ex.Message, "RTC")
        Finally
            If Not conn Is Nothing Then
                conn.Close()
                conn.Dispose()
            End If
            If Not dtLastdate Is Nothing Then
                dtLastdate.Dispose()
            End If
            If Not sqlda Is Nothing Then
                sqlda.Dispose()
            End If
            If Not dsLast Is Nothing Then
                dsLast.Dispose()
            End If
            If Not dsUpdate Is Nothing Then
                dsUpdate.Dispose()
            End If
            If Not dslookup Is Nothing Then
                dslookup.Dispose()
            End If

        End Try
    End Sub


    ''' <summary>
    ''' Same flow as SyncRTC, but only for equipment whose DoorAccessType is "B". Each request is of
    ''' type BIORTC and carries an AUTOBIOSYNC audit entry, and completion sets blnBioSyncRTCStatus.
    ''' </summary>
    Sub BIOSyncRTC()
        Dim strQuery As String = ""

        Dim dsLast As New DataSet
        Dim dsUpdate As DataSet = Nothing
        Dim dslookup As DataSet = Nothing
        Dim dtLastdate As DataTable = Nothing
        Dim cmd As SqlCommand
        Dim sqlda As SqlDataAdapter = Nothing
        Dim i As Int32 = 0
        Dim strchkerr As String = ""

        Try

            Dim sqlstringMain As String = String.Empty
            Dim trReader As SqlDataReader
            conn = New SqlConnection(strConnectionString)
            conn.Open()
            Dim dr As DataRow

            UpdateSystemDiagnosisXml(strStepParameter40, "BIO SYNC RTC POLLED INSIDE FUNCTION ")

            sqlstringMain = ("Execute EquipmentMaster_SynDate_ListData 0,0,0")
            sqlda = New SqlDataAdapter(sqlstringMain, conn)
            sqlda.SelectCommand.CommandType = CommandType.Text
            dsLast = New DataSet
            sqlda.Fill(dsLast)
            dtLastdate = dsLast.Tables(0)

            sqlstringMain = ("Execute EquipmentMasterWrite_ListData '',1,'P','','',''")
            sqlda = New SqlDataAdapter(sqlstringMain, conn)
            sqlda.SelectCommand.CommandType = CommandType.Text
            dsUpdate = New DataSet
            sqlda.Fill(dsUpdate)

            If dtLastdate.Rows.Count > 0 Then
                For i = 0 To dtLastdate.Rows.Count - 1
                    If dtLastdate.Rows(i)("DoorAccessType") = "B" Then
                        Try
                            UpdateSystemDiagnosisXml(strStepParameter40, "BIO SYNC RTC POLLED INSIDE FOR LOOP " & i.ToString)
                            dr = dsUpdate.Tables(0).NewRow
                            dr("EquipmentMasterWriteId") = "0"
                            dr("EquipmentMasterId") = dtLastdate.Rows(i)("EquipmentMasterId").ToString
                            dr("EquipmentName") = dtLastdate.Rows(i)("EquipmentName").ToString
                            ' For biometric devices the EquipmentId column carries the biometric
                            ' IP address, and the equipment's own id moves to
                            ' SettingParameterValue.
                            dr("EquipmentId") = dtLastdate.Rows(i)("BiometricIPAddress").ToString
                            dr("EquipmentType") = dtLastdate.Rows(i)("EquipmentType").ToString
                            dr("LogDatetime") = System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
                            dr("SettingParameterLabel") = " "
                            dr("SettingParameterValue") = dtLastdate.Rows(i)("EquipmentId").ToString
                            dr("SettingParameterType") = "BIORTC"
                            dr("Status") = "PENDING"
                            dr("StatusDescription") = " "
                            dr("CompanyId") = dtLastdate.Rows(i)("BranchId").ToString
                            dr("CompanyCode") = dtLastdate.Rows(i)("CompanyCode").ToString
                            dr("ModbusAddress") = "130"

                            dsUpdate.Tables(0).Rows.Add(dr)
                            UpdateTableQuery("Execute EquipmentMasterAuditTrail_Manage '" & dtLastdate.Rows(i)("EquipmentMasterId").ToString.Replace("'", "''") & "','" & dtLastdate.Rows(i)("EquipmentName").ToString.Replace("'", "''") & "','AUTOBIOSYNC','','','','Guest',''", strStepParameter40)

                        Catch ex As Exception
                            WriteErrorLogFile(ex.Message, "BIO:LOOP")
                        End Try
                    End If
                Next
                UpdateSystemDiagnosisXml(strStepParameter40, "BIO SYNC RTC POLLED INSIDE FOR LOOP COMPLETED ")
                If WriteEquipmentWriteFile(dsUpdate) = "SUCCESS" Then
                    UpdateSystemDiagnosisXml(strStepParameter40, "BIO SYNC RTC UPDATED SUCCESSFULLY")
                Else
                    Exit Try
                End If
            End If
            blnBioSyncRTCStatus = True
        Catch ex As Exception
            UpdateSystemDiagnosisXml(strStepParameter40, "BIOSYNC RTC NOT UPDATED SUCCESSFULLY")
            WriteErrorLogFile(ex.Message, "BIOSYNC")
        Finally
            If Not conn Is Nothing Then
                conn.Close()
                conn.Dispose()
            End If
            If Not dtLastdate Is Nothing Then
                dtLastdate.Dispose()
            End If
            If Not sqlda Is Nothing Then
                sqlda.Dispose()
            End If
            dsLast.Dispose()
            If Not dsUpdate Is Nothing Then
                dsUpdate.Dispose()
            End If
            If Not dslookup Is Nothing Then
                dslookup.Dispose()
            End If

        End Try
    End Sub

#End Region

End Class
