Imports System.IO
Imports System.Threading

''' <summary>
''' Sends the files of a folder that were written after a time to a queue on the server, each
''' labelled with its file name; True when every one was sent.
''' </summary>
Module modPushValues
    Public Function PushChangedFiles(ByVal strFolder As String, ByVal strQueueName As String, ByVal dtSince As Date) As Boolean
        PushChangedFiles = True
        If Not Directory.Exists(strFolder) Then Exit Function
        For Each objFile As FileInfo In New DirectoryInfo(strFolder).GetFiles("*.xml")
            If objFile.LastWriteTime > dtSince Then
                If MSMQ(objFile.Name, objFile.FullName, strQueueName, objFile.Name.Split("_"c)(0)) = 0 Then PushChangedFiles = False
            End If
        Next
    End Function

    ''' <summary>
    ''' Every FileBackupInterval minutes sends the folder's files written since the time kept in the
    ''' setting; the setting moves on only when all were sent, so a failed file goes again.
    ''' </summary>
    Public Sub PushLogFiles(ByVal strFolder As String, ByVal strQueueName As String, ByVal strSetting As String, ByRef strLastTime As String)
        Do
            Try
                Dim dtStart As Date = Now
                Dim dtLast As Date = If(IsDate(strLastTime), CDate(strLastTime), Date.MinValue)
                If DateDiff(DateInterval.Minute, dtLast, dtStart) >= Val(FileBackTimeInterval) Then
                    If PushChangedFiles(strStartupPath & "\" & strFolder, strQueueName, dtLast) Then
                        strLastTime = dtStart.ToString("yyyy-MM-dd HH:mm:ss")
                        UpdateAppConfig(strSetting, strLastTime)
                    End If
                End If
            Catch ex As Exception
                WriteErrorLogFile(ex.Message, "Push " & strQueueName)
            End Try
            Thread.Sleep(New TimeSpan(0, 0, 30))
        Loop
    End Sub
End Module

''' <summary>Sends the data-log files to the server's DATALOG queue.</summary>
Public Class clsPushDataLog
    Public Sub PushValues()
        PushLogFiles("DATALOG", "DATALOG", "LastDataFileBackupTime", Last_DataFileBackupTime)
    End Sub
End Class

''' <summary>Sends the alarm-log files to the server's ALARMLOG queue.</summary>
Public Class clsPushAlarmLog
    Public Sub PushValues()
        PushLogFiles("ALARMLOG", "ALARMLOG", "LastAlarmFileBackupTime", Last_AlarmFileBackupTime)
    End Sub
End Class

''' <summary>
''' Sends the service's diagnosis file to the server's SYSTEMDIAGNOSIS queue whenever it changed.
''' </summary>
Public Class clsPushRealTime
    Public Sub PushValues()
        Dim dtLast As Date = Date.MinValue
        Do
            Try
                Dim dtStart As Date = Now
                If PushChangedFiles(strStartupPath & "\SYSTEM_DIAGNOSIS", "SYSTEMDIAGNOSIS", dtLast) Then dtLast = dtStart
            Catch ex As Exception
                WriteErrorLogFile(ex.Message, "Push SYSTEMDIAGNOSIS")
            End Try
            Thread.Sleep(New TimeSpan(0, 0, 10))
        Loop
    End Sub
End Class
