Imports System.IO
Imports System.Xml
Imports System.Data.SqlClient

''' <summary>
''' Logs, the server diagnosis file and the calls through the site's web service that the
''' server service's workers share.
''' </summary>
Module modProjectRelatedFunction
    Private ReadOnly objFileLock As New Object

    Private Declare Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal hProcess As IntPtr, ByVal dwMinimumWorkingSetSize As Int32, ByVal dwMaximumWorkingSetSize As Int32) As Int32

    Public Sub ReleaseMemory()
        Try
            GC.Collect()
            GC.WaitForPendingFinalizers()
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                SetProcessWorkingSetSize(System.Diagnostics.Process.GetCurrentProcess().Handle, -1, -1)
            End If
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "ReleaseMemory")
        End Try
    End Sub

    ''' <summary>
    ''' Log type 0 appends to a monthly file, any other type to a daily file; the daily file of
    ''' seven days back is removed when a new day's file starts.
    ''' </summary>
    Public Sub WriteLogFile(ByVal strMsg As String, ByVal intLogData As Integer, Optional ByVal strSection As String = "")
        Try
            SyncLock objFileLock
                Directory.CreateDirectory(strStartupPath & "\LogFiles")
                If intLogData = 0 Then
                    File.AppendAllText(strStartupPath & "\LogFiles\LogFile-" & Now.ToString("MMM-yyyy") & "-" & strSection & ".ini", "System Date Time : " & Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & strMsg.ToUpper() & vbCrLf)
                Else
                    Dim strFile As String = strStartupPath & "\LogFiles\LogFile-" & Now.ToString("dd-MM-yyyy") & "-" & strSection & ".ini"
                    If Not File.Exists(strFile) Then
                        File.Delete(strStartupPath & "\LogFiles\LogFile-" & Now.AddDays(-7).ToString("dd-MM-yyyy") & "-" & strSection & ".ini")
                    End If
                    File.AppendAllText(strFile, Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & "|" & strMsg & vbCrLf)
                End If
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Appends one entry to the day's XML error log under ERRORLOG and removes the one of seven
    ''' days back.
    ''' </summary>
    Public Sub WriteErrorLogFile(ByVal strMsg As String, ByVal strSection As String)
        Try
            SyncLock objFileLock
                Directory.CreateDirectory(strStartupPath & "\ERRORLOG")
                Dim strFile As String = strStartupPath & "\ERRORLOG\ErrorLogFile_" & Now.ToString("yyyyMMdd") & ".xml"
                Dim docLogfile As XDocument
                If File.Exists(strFile) Then
                    docLogfile = XDocument.Load(strFile)
                Else
                    docLogfile = New XDocument(New XElement("ErrorLog"))
                End If
                docLogfile.Root.Add(New XElement("ErrorLogFile", New XElement("LogDateTime", TranslateDateTime(Now)), New XElement("Section", strSection), New XElement("Error", strMsg)))
                docLogfile.Save(strFile)
                File.Delete(strStartupPath & "\ERRORLOG\ErrorLogFile_" & Now.AddDays(-7).ToString("yyyyMMdd") & ".xml")
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts a fresh diagnosis file: one row per service step, filled in as the steps report.
    ''' </summary>
    Public Sub CreateSystemDiagnosisFile()
        Try
            SyncLock objFileLock
                Directory.CreateDirectory(strSystemDignosisFolderPath)
                Dim dt As New DataTable("ServiceStatus")
                dt.Columns.Add("Service Step")
                dt.Columns.Add("Service Step Value")
                Dim ds As New DataSet("SystemDiagnosis")
                ds.Tables.Add(dt)
                WriteDiagnosis(ds)
            End SyncLock
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "CreateSystemDiagnosisFile")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the diagnosis file in one step, so that the site never reads it half written.
    ''' </summary>
    Private Sub WriteDiagnosis(ByVal ds As DataSet)
        ds.WriteXml(strSystemDignosisFilePath & ".tmp", XmlWriteMode.WriteSchema)
        If File.Exists(strSystemDignosisFilePath) Then
            File.Replace(strSystemDignosisFilePath & ".tmp", strSystemDignosisFilePath, Nothing)
        Else
            File.Move(strSystemDignosisFilePath & ".tmp", strSystemDignosisFilePath)
        End If
    End Sub

    ''' <summary>
    ''' Sets the step's value to the text followed by the current date and time.
    ''' </summary>
    Public Sub UpdateSystemDiagnosisXml(ByVal strStep As String, ByVal strValue As String)
        Try
            SyncLock objFileLock
                If Not File.Exists(strSystemDignosisFilePath) Then Exit Sub
                Dim ds As New DataSet
                ds.ReadXml(strSystemDignosisFilePath)
                Dim dt As DataTable = ds.Tables(0)
                Dim drStep As DataRow() = dt.Select("[Service Step]='" & strStep.Replace("'", "''") & "'")
                Dim dr As DataRow
                If drStep.Length > 0 Then
                    dr = drStep(0)
                Else
                    dr = dt.NewRow()
                    dr("Service Step") = strStep
                    dt.Rows.Add(dr)
                End If
                dr("Service Step Value") = strValue & Now.ToString("dd-MM-yyyy HH:mm:ss")
                WriteDiagnosis(ds)
            End SyncLock
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "UpdateSystemDiagnosisXml")
        End Try
    End Sub

    ''' <summary>
    ''' Creates XMLDATA\DBBackup.xml, the backup list the site's backup page reads, when it is
    ''' missing.
    ''' </summary>
    Public Sub CreateDBBackupXML()
        Try
            Dim strFile As String = strStartupPath & "\XMLDATA\DBBackup.xml"
            If File.Exists(strFile) Then Exit Sub
            Directory.CreateDirectory(strStartupPath & "\XMLDATA")
            Dim dt As New DataTable("Table1")
            For Each strColumn As String In New String() {"DataBaseType", "LogDateTime", "ProcessDateTime", "Status"}
                dt.Columns.Add(strColumn)
            Next
            dt.Rows.Add("LOCAL DATABASE", Now.ToString("dd-MM-yyyy HH:mm:ss"), "", "DONE")
            dt.Rows.Add("REMOTE DATABASE", Now.ToString("dd-MM-yyyy HH:mm:ss"), "", "DONE")
            Dim ds As New DataSet("NewDataSet")
            ds.Tables.Add(dt)
            ds.WriteXml(strFile)
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "CreateDBBackupXML")
        End Try
    End Sub

    ''' <summary>
    ''' Closes this service's pooled connections, so that none holds the database being restored.
    ''' </summary>
    Public Sub CloseAllOpenConnection(ByVal strDatabase As String)
        Try
            SqlConnection.ClearAllPools()
            WriteLogFile(" CONNECTIONS CLOSED BEFORE RESTORE OF " & strDatabase, 1, "SERVICE")
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "CloseAllOpenConnection")
        End Try
    End Sub

    ''' <summary>
    ''' The site's pending write requests of every company.
    ''' </summary>
    Public Function ReadEquipmentWriteFile() As DataSet
        Try
            Using SiteService As New EquipmentWebService.EquipmentWebService
                Return SiteService.GetServerXMLFile("0")
            End Using
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "ReadEquipmentWriteFile")
        End Try
        Return New DataSet
    End Function

    ''' <summary>
    ''' Adds the rows to the site's write requests; "SUCCESS" when done.
    ''' </summary>
    Public Function WriteEquipmentWriteFile(ByVal myDataSet As DataSet) As String
        Try
            Using SiteService As New EquipmentWebService.EquipmentWebService
                Return SiteService.WriteServerXMLFile(myDataSet)
            End Using
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "WriteEquipmentWriteFile")
        End Try
        Return ""
    End Function

    Public Function UpdateEquipmentXML(ByVal EquipmentMasterId As String, ByVal Type As String, ByVal Status As String, ByVal StatusDescription As String) As DataSet
        Try
            Using SiteService As New EquipmentWebService.EquipmentWebService
                Return SiteService.UpdateEquipmentXML(EquipmentMasterId, Type, Status, StatusDescription)
            End Using
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "UpdateEquipmentXML")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The equipment's real-time values as the site holds them.
    ''' </summary>
    Public Function ReadXML(ByVal EquipmentMasterId As String) As DataSet
        Try
            Using SiteService As New EquipmentWebService.EquipmentWebService
                Return SiteService.ReadXML(EquipmentMasterId)
            End Using
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "ReadXML")
        End Try
        Return Nothing
    End Function

    Public Sub UpdateUserValidationStatus1(ByVal strDomain As String, ByVal strLoginName As String, ByVal strLoginPassword As String, ByVal strStatus As String)
        Try
            Using SiteService As New EquipmentWebService.EquipmentWebService
                SiteService.UpdateUserValidationStatus(strDomain, strLoginName, strLoginPassword, strStatus)
            End Using
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "UpdateUserValidationStatus")
        End Try
    End Sub
End Module
