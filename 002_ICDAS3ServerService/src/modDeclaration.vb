' Holds the server service's shared state and its database helpers. Module-level fields keep
' configuration, serial-port, SMTP and diagnosis-step values that other code reads and writes. The
' two connection strings are built once, from encrypted app settings, when the module is first
' used. Callers run statements through UpdateTableQuery or UpdateMasterTableQuery, which return a
' Boolean, and read results through GetDATATable, GetDATATableMaster or GetDATATableField. Each
' helper opens its own connection per call and closes it, so no connection is shared between
' calls. Failures are caught rather than thrown, and all but GetDATATableField write them with
' WriteErrorLogFile.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Windows.Forms

Module modDeclaration
    ' Server Service Step1 Query 
    Public Const intSERVICESTATUS As Integer = 1
    Public Const intAutoBackUpLocal As Integer = 2
    Public Const intAutoBackUpRemote As Integer = 3
    Public Const intSyncRTC As Integer = 4
    ' Server Service Step2 Query 
    Public Const intAUTOEMAIL As Integer = 3
    Public Const intAUTOSMS As Integer = 4
    Public Const intSMSSend As Integer = 5
    Public Const intEmailDisable As Integer = 6
    Public Const intSMSDisable As Integer = 7

    Public blnCommunication As Boolean
    Public intCommuicationCount As Integer
    ''' <summary>
    ''' These four fields are overwritten by every GetConnectionString call with the decrypted
    ''' values used in the string it just built.
    ''' </summary>
    Public strDatabasePassword As String
    Public strDatabaseUserName As String
    Public strDatabaseServer As String
    Public strDatabaseName As String
    Public strDomainName As String
    Public strWebServiceURL As String
    Public strPort As String
    Public strErrorMessage As String

    Private strQuery As String
    Private myCommand As OleDbCommand


    Public MyChildDataSet As DataSet
    Public MyChildDataTabel As DataTable
    Public MyChildDataAdapter As SqlDataAdapter
    Public MyChildReader As SqlDataReader
    Public MyChildReader1 As SqlDataReader

    Private connTemp As OleDbConnection
    Private myTempCommand As OleDbCommand
    Public strSMTPEmaiAddress As String
    Public strSMTPAddress As String
    Public strSMTPUserName As String
    Public strSMTPPassword As String
    Public strReportFromDateTime As String
    Public strReportToDateTime As String
    Public strSMTPAuthentication As String
    Public strSMTPSSL As String
    Public strCommunicationPort As String
    Public strParity As String
    Public intBaudRate As Long
    Public intDataBits As Long
    Public intStopBits As Long
    Public strSMSOption As String
    Public intSMSDelay As Long
    Public intEmailPort As Integer
    Public strEmailSignature As String
    Public strHistoryRestoreDBPath As String

    ''' <summary>
    ''' connection string
    ''' </summary>
    Public Function GetConnectionString(Optional strConnectionType As String = "") As String
        ' All four settings pass through clsCryptography.Decrypt, and the results are also stored
        ' in the module's public database fields as a side effect.
        strDatabasePassword = clsCryptography.Decrypt(ConfigurationManager.AppSettings("DatabasePassword"))
        strDatabaseUserName = clsCryptography.Decrypt(ConfigurationManager.AppSettings("DatabaseUserName"))
        ' Doubled backslashes in the stored server value are collapsed, so host\\instance becomes
        ' host\instance.
        strDatabaseServer = clsCryptography.Decrypt(ConfigurationManager.AppSettings("DatabaseServer")).ToString.Replace("\\", "\")
        strDatabaseName = clsCryptography.Decrypt(ConfigurationManager.AppSettings("DatabaseName"))

        ' This is the default result, pointing at the configured database; any type other than
        ' "M", including the empty default, returns this string.
        GetConnectionString = "Data Source=" & strDatabaseServer & ";Initial Catalog=" & strDatabaseName & ";user id=" & strDatabaseUserName & ";persist security info=True;password=" & strDatabasePassword & ""

        ' "M" switches the catalog to master and adds a 30-second connect timeout;
        ' strMasterConnectionString is produced this way.
        If strConnectionType = "M" Then
            GetConnectionString = "Data Source=" & strDatabaseServer & ";Initial Catalog=master;Persist Security Info=True;User ID=" & strDatabaseUserName & ";password=" & strDatabasePassword & ";Connect Timeout=30;"
        End If
        Return GetConnectionString
    End Function

    ''' <summary>
    ''' replacing invalid string
    ''' </summary>
    Public Function ReplaceStr(ByVal strString As String)
        ' Doubles every single quote so a value can sit inside a quoted SQL literal, e.g. it's
        ' becomes it''s; the count of -1 replaces all occurrences, and with no return type
        ' declared the result comes back as Object.
        Return Replace(strString, "'", "''", , -1, CompareMethod.Binary)
    End Function

    ''' <summary>
    ''' execution queries
    ''' </summary>
    Function UpdateTableQuery(ByVal strTempQuery As String, ByVal strServiceStep As String) As Boolean
        ' Local Declaration
        Dim sqlConnection As SqlClient.SqlConnection = Nothing
        Dim sqlCommand As SqlClient.SqlCommand = Nothing

        ' The result stays False unless ExecuteNonQuery completes, so False tells the caller an
        ' exception was raised somewhere on the way.
        UpdateTableQuery = False

        Try
            ' SQL Query to insert/update the record.
            Select Case strServiceStep
                ' Steps DRBD and DRHD run against the master database; every other step code uses
                ' the main database.
                Case "DRBD", "DRHD"
                    sqlConnection = New SqlClient.SqlConnection(strMasterConnectionString)
                Case Else
                    sqlConnection = New SqlClient.SqlConnection(strConnectionString)
            End Select
            sqlConnection.Open()

            sqlCommand = New SqlClient.SqlCommand(strTempQuery, sqlConnection)
            ' A timeout of 0 lets the command run without any time limit instead of the 30-second
            ' default.
            sqlCommand.CommandTimeout = 0
            sqlCommand.CommandType = CommandType.Text
            sqlCommand.ExecuteNonQuery()
            sqlCommand.Dispose()

            'Set return value is TRUE.
            UpdateTableQuery = True
        Catch ex As Exception
            ' A failure is recorded twice: the step code and message go to
            ' UpdateSystemDiagnosisXml, and the query text plus message go to the error log;
            ' nothing is rethrown, so the caller sees only False.
            UpdateSystemDiagnosisXml(strServiceStep, ex.Message)
            WriteErrorLogFile(strTempQuery & "    " & ex.Message, "UpdateTableQuery")
        Finally
            ' Closing in Finally releases the connection whether the command succeeded or failed.
            If sqlConnection.State = ConnectionState.Open Then sqlConnection.Close()
        End Try
    End Function

    ''' <summary>
    ''' execution queries
    ''' </summary>
    Function UpdateMasterTableQuery(ByVal strTempQuery As String) As Boolean
        ' Local Declaration
        Dim sqlConnection As SqlClient.SqlConnection = Nothing
        Dim sqlCommand As SqlClient.SqlCommand = Nothing

        UpdateMasterTableQuery = False

        Try
            ' SQL Query to insert/update the record.
            sqlConnection = New SqlClient.SqlConnection(strConnectionString)

            ' Despite the name, this opens strConnectionString, the main database, not master;
            ' unlike UpdateTableQuery it takes no step code and reports nothing through
            ' UpdateSystemDiagnosisXml.
            sqlConnection.Open()

            sqlCommand = New SqlClient.SqlCommand(strTempQuery, sqlConnection)
            sqlCommand.CommandTimeout = 0
            sqlCommand.CommandType = CommandType.Text
            sqlCommand.ExecuteNonQuery()
            sqlCommand.Dispose()

            'Set return value is TRUE.
            UpdateMasterTableQuery = True
        Catch ex As Exception
            ' Errors are logged under the UpdateTableQuery label, so entries from the two methods
            ' look the same in the log.
            WriteErrorLogFile(strTempQuery & "    " & ex.Message, "UpdateTableQuery")
        Finally
            If sqlConnection.State = ConnectionState.Open Then sqlConnection.Close()
        End Try
    End Function

    ''' <summary>
    ''' getting datatable
    ''' </summary>
    Function GetDATATable(ByVal strQuery As String) As DataTable

        ' Local Declaration
        Dim sqlConnection As SqlClient.SqlConnection = Nothing
        Dim objRSMain As DataTable = Nothing
        Dim sqlAdaptor As SqlClient.SqlDataAdapter = Nothing
        Dim sqlDS As DataSet = Nothing

        Try
            sqlConnection = New SqlClient.SqlConnection(strConnectionString)
            sqlConnection.Open()
            ' No CommandTimeout is set here, so the SqlCommand default of 30 seconds applies,
            ' unlike GetDATATableMaster.
            sqlAdaptor = New SqlClient.SqlDataAdapter(strQuery, sqlConnection)
            sqlAdaptor.SelectCommand.CommandType = CommandType.Text

            sqlDS = New DataSet
            sqlAdaptor.Fill(sqlDS)
            ' Only the first result set is kept; any further tables from a multi-statement query
            ' are dropped.
            objRSMain = sqlDS.Tables(0)
            sqlAdaptor.Dispose()
            sqlDS.Dispose()
            Return objRSMain
        Catch ex As Exception
            ' On error no value is returned explicitly, so the function yields Nothing, and
            ' callers must check for it before reading rows.
            WriteErrorLogFile(strQuery & "    " & ex.Message, "GetDATATable")
        Finally
            If objRSMain IsNot Nothing Then objRSMain.Dispose()
            If Not sqlConnection Is Nothing Then
                sqlConnection.Close()
                sqlConnection.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' getting datatable
    ''' </summary>
    Function GetDATATableMaster(ByVal strQuery As String, Optional strCountTable As Integer = 1) As DataTable

        ' Local Declaration
        Dim sqlConnection As SqlClient.SqlConnection = Nothing
        Dim objRSMain As DataTable = Nothing
        Dim sqlAdaptor As SqlClient.SqlDataAdapter = Nothing
        Dim sqlDS As DataSet = Nothing

        Try
            sqlConnection = New SqlClient.SqlConnection(strMasterConnectionString)
            sqlConnection.Open()
            sqlAdaptor = New SqlClient.SqlDataAdapter(strQuery, sqlConnection)
            sqlAdaptor.SelectCommand.CommandType = CommandType.Text
            ' Reads against master run with no command time limit.
            sqlAdaptor.SelectCommand.CommandTimeout = 0

            sqlDS = New DataSet
            sqlAdaptor.Fill(sqlDS)
            ' strCountTable is a zero-based result-set index that defaults to 1, so the second
            ' result set is returned by default; a query with a single SELECT has only Tables(0),
            ' so Tables(1) throws and the catch returns Nothing.
            objRSMain = sqlDS.Tables(strCountTable)
            sqlAdaptor.Dispose()
            sqlDS.Dispose()
            Return objRSMain
        Catch ex As Exception
            WriteErrorLogFile(strQuery & "    " & ex.Message, "GetDATATableMaster")
            Return Nothing
        Finally
            If Not sqlConnection Is Nothing Then
                ' The connection is closed and disposed only if it reached the Open state.
                If sqlConnection.State = ConnectionState.Open Then
                    sqlConnection.Close()
                    sqlConnection.Dispose()
                End If
            End If
            If sqlDS IsNot Nothing Then sqlDS.Dispose()
            If objRSMain IsNot Nothing Then objRSMain.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' getting datatable field
    ''' </summary>
    Function GetDATATableField(ByVal strQuery As String, ByVal Fld As String, ByVal Defaultval As String) As String
        ' Starting from the default means that an empty result or any exception yields Defaultval;
        ' errors in this method are swallowed without being logged.
        GetDATATableField = Defaultval
        Dim sqlConnection As SqlClient.SqlConnection = Nothing
        Dim objRSMain As DataTable = Nothing
        Dim sqlAdaptor As SqlClient.SqlDataAdapter = Nothing
        Dim sqlDS As DataSet = Nothing

        Try
            ' This goes through SqlClient, like the other helpers.
            sqlConnection = New SqlClient.SqlConnection(strConnectionString)
            sqlConnection.Open()
            sqlAdaptor = New SqlClient.SqlDataAdapter(strQuery, sqlConnection)
            sqlAdaptor.SelectCommand.CommandType = CommandType.Text

            sqlDS = New DataSet
            sqlAdaptor.Fill(sqlDS)
            objRSMain = sqlDS.Tables(0)

            If objRSMain.Rows.Count > 0 Then
                ' Reads column Fld of the first row only; a DBNull cell becomes an empty string
                ' through ToString rather than the default, while an unknown column name throws
                ' and ends in the catch.
                GetDATATableField = objRSMain.Rows(0).Item(Fld).ToString()
            End If
            sqlAdaptor.Dispose()
            sqlDS.Dispose()
        Catch ex As Exception
            GetDATATableField = Defaultval
        Finally
            If sqlConnection IsNot Nothing Then sqlConnection.Close()
        End Try

        Return GetDATATableField
    End Function

    ''' <summary>
    ''' translate datetime
    ''' </summary>
    Public Function TranslateDateTime(ByVal strValue As Object) As String
        Dim strTranslateDateTime As String
        Dim dt_temp As DateTime
        ' Builds year/month/day hour:minute:second, padding month, day, minute and second to two
        ' digits; e.g. month 3, day 5, 7:04:09 gives yyyy/03/05 7:04:09.
        If Not IsDBNull(strValue) Then
            ' CDate accepts a Date or a parseable string; an unparseable value throws, because
            ' nothing here catches it.
            dt_temp = CDate(strValue)
            strTranslateDateTime = CStr(dt_temp.Year)
            If CStr(dt_temp.Month).Length = 1 Then
                strTranslateDateTime = strTranslateDateTime & "/0" & CStr(dt_temp.Month)
            Else
                strTranslateDateTime = strTranslateDateTime & "/" & CStr(dt_temp.Month)
            End If

            If CStr(dt_temp.Day).Length = 1 Then
                strTranslateDateTime = strTranslateDateTime & "/0" & CStr(dt_temp.Day)
            Else
                strTranslateDateTime = strTranslateDateTime & "/" & CStr(dt_temp.Day)
            End If

            ' Both branches append the same text, so the hour is never zero-padded, and 7 o'clock
            ' stays "7" rather than "07".
            If CStr(dt_temp.Hour).Length = 1 Then
                strTranslateDateTime = strTranslateDateTime & " " & CStr(dt_temp.Hour)
            Else
                strTranslateDateTime = strTranslateDateTime & " " & CStr(dt_temp.Hour)
            End If

            If CStr(dt_temp.Minute).Length = 1 Then
                strTranslateDateTime = strTranslateDateTime & ":0" & CStr(dt_temp.Minute)
            Else
                strTranslateDateTime = strTranslateDateTime & ":" & CStr(dt_temp.Minute)
            End If

            If CStr(dt_temp.Second).Length = 1 Then
                strTranslateDateTime = strTranslateDateTime & ":0" & CStr(dt_temp.Second)
            Else
                strTranslateDateTime = strTranslateDateTime & ":" & CStr(dt_temp.Second)
            End If
        Else
            ' DBNull becomes the bare word NULL, which can be spliced unquoted into SQL text; a
            ' real date comes back without quotes, so quoting it is up to the caller.
            strTranslateDateTime = "NULL"
        End If
        Return strTranslateDateTime
    End Function

    Public strSystemDignosisFolderPath As String = AppDomain.CurrentDomain.BaseDirectory & "\XMLDATA\SERVER_SERVICE_STATUS\"
    ''' <summary>
    ''' The file path repeats the folder text instead of reusing strSystemDignosisFolderPath, so a
    ''' change to the folder must be made in both fields.
    ''' </summary>
    Public strSystemDignosisFilePath As String = AppDomain.CurrentDomain.BaseDirectory & "\XMLDATA\SERVER_SERVICE_STATUS\" & "SystemDiagnosis_Server.xml"
    'Step Details
    Public strStepParameter1 As String = "SERVER SERVICE STATUS"
    ''' <summary>
    ''' Each strStepParameter field holds the text label of one diagnosis step, from SERVER SERVICE
    ''' STATUS in the first to BIOMETRIC SYNC RTC in the fortieth.
    ''' </summary>
    Public strStepParameter2 As String = "LDAP STATUS"
    Public strStepParameter3 As String = "AUTO BACKUP LOCAL"
    Public strStepParameter4 As String = "AUTO BACKUP REMOTE"
    Public strStepParameter5 As String = "SYNC RTC"
    Public strStepParameter6 As String = "AUTO EMAIL"
    Public strStepParameter7 As String = "AUTO SMS"
    Public strStepParameter8 As String = "SMS SENDING"
    Public strStepParameter9 As String = "EMAIL SENDING"
    Public strStepParameter10 As String = "EMAIL ENABLED"
    Public strStepParameter11 As String = "SMS ENABLED"
    Public strStepParameter12 As String = "MSMQ DATALOG STATUS"
    Public strStepParameter13 As String = "MSMQ DATALOG READING"
    Public strStepParameter14 As String = "MSMQ DATALOG DUMPING"
    Public strStepParameter15 As String = "MSMQ DATALOG DELETING"
    Public strStepParameter16 As String = "MSMQ ALARMLOG STATUS"
    Public strStepParameter17 As String = "MSMQ ALARMLOG READING"
    Public strStepParameter18 As String = "MSMQ ALARMLOG DUMPING"
    Public strStepParameter19 As String = "MSMQ ALARMLOG DELETING"
    Public strStepParameter20 As String = "MSMQ REALTIME STATUS"
    Public strStepParameter21 As String = "MSMQ REALTIME READING"
    Public strStepParameter22 As String = "MSMQ REALTIME DUMPING"
    Public strStepParameter23 As String = "MSMQ REALTIME DELETING"
    Public strStepParameter24 As String = "MSMQ IOSTATUS STATUS"
    Public strStepParameter25 As String = "MSMQ IOSTATUS READING"
    Public strStepParameter26 As String = "MSMQ IOSTATUS DUMPING"
    Public strStepParameter27 As String = "MSMQ IOSTATUS DELETING"
    Public strStepParameter28 As String = "MSMQ RUNNINGHOURS STATUS"
    Public strStepParameter29 As String = "MSMQ RUNNINGHOURS READING"
    Public strStepParameter30 As String = "MSMQ RUNNINGHOURS DUMPING"
    Public strStepParameter31 As String = "MSMQ RUNNINGHOURS DELETING"
    Public strStepParameter32 As String = "MSMQ SYSTEMDIAGNOSIS STATUS"
    Public strStepParameter33 As String = "MSMQ SYSTEMDIAGNOSIS READING"
    Public strStepParameter34 As String = "MSMQ SYSTEMDIAGNOSIS DUMPING"
    Public strStepParameter35 As String = "MSMQ SYSTEMDIAGNOSIS DELETING"
    Public strStepParameter36 As String = "POLLEQUIPMENTWRITE STARTED"
    Public strStepParameter37 As String = "POLLEQUIPMENTWRITE RESTORE DATABASE POLLED"
    Public strStepParameter38 As String = "POLLEQUIPMENTWRITE RESTORE DATABASE STATUS"
    Public strStepParameter39 As String = "POLLEQUIPMENTWRITE SERVICE RESTART"
    Public strStepParameter40 As String = "BIOMETRIC SYNC RTC"
    ''' <summary>
    ''' This is a path relative to a web server root, not a full URL.
    ''' </summary>
    Public strWebServiceName As String = "ICDAS_3_0/WebService/EquipmentWebService.asmx"
    ''' <summary>
    ''' Trailing slashes and backslashes are trimmed, so a separator can be appended without
    ''' doubling it.
    ''' </summary>
    Public strStartupPath As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)

    ''' <summary>
    ''' Module field initializers run once, in declaration order, when the module is first used;
    ''' both strings are built then, and later edits to the config settings are not picked up while
    ''' the process keeps running.
    ''' </summary>
    Public strConnectionString As String = GetConnectionString()
    ''' <summary>
    ''' This second call also rewrites the public database fields, so they end up holding the values
    ''' read during this call.
    ''' </summary>
    Public strMasterConnectionString As String = GetConnectionString("M")

    Public strSMSCommunicationPort As String = ""
    Public strSMSParity As String = ""
    Public strSMSBaudRate As String = ""
    Public strSMSDataBits As String = ""
    Public strSMSStopBits As String = ""
    Public strCompanyName As String = ""
    ''' <summary>
    ''' These are fixed names for the main and archive databases, independent of the DatabaseName
    ''' setting used to build the connection strings.
    ''' </summary>
    Public strDBName As String = "ICDAS_3_0"
    Public strDBName_Archive As String = "ICDAS_3_0_Archive"
End Module
