' Runs an endless once-a-minute mail cycle that builds HTML alert messages and then sends pending
' ones. Each pass first runs EmailLog_Manage. It then builds supervisor alarm digests per branch,
' archive reminders per company and automatic test mails, and each message is handed to
' EmailLog_ManageTestMail with a status argument of 0. Finally SendEmail reads up to 50 EmailLog
' rows with EmailStatus 0 and sets them to 1 on success or 2 on failure. Because generation runs
' before sending within a pass, messages queued in a pass can go out in that same pass.
' dtArchiveReminderDay limits archive reminders to one run per calendar day.
#Region " Imports "
Imports ICDAS3ServerService.clsCryptography
Imports System.Math
Imports System.Net.Mail
Imports System.Data
Imports System.Data.SqlClient
#End Region

Public Class clsPollEmail

#Region " Declarations "
    ''' <summary>
    ''' str1 and str2 collect the alarm rows and the pending-review rows for one branch, and
    ''' mainhtml holds that branch's finished body. GenerateSupervisorEmail clears or rebuilds all
    ''' three for every branch it mails.
    ''' </summary>
    Dim str1 As String = String.Empty
    Dim str2 As String = String.Empty
    Dim mainhtml As String = String.Empty
    Dim strCompanyId As String = String.Empty
    ''' <summary>
    ''' Holds the EquipmentMasterId of the last equipment heading written, so that consecutive alarm
    ''' rows for the same equipment appear under a single heading.
    ''' </summary>
    Dim strEquipmentId As String = String.Empty
    ' The day the archive reminders were last queued: they go out once a day.
    Dim dtArchiveReminderDay As Date
#End Region

#Region " Functions/Subroutines "

#Region "Email Generation Functins"

    ''' <summary>
    ''' Never returns, so the caller must give it a thread of its own. An exception anywhere in a
    ''' pass is logged under "PollEmail" and the steps after it are skipped for that pass. The loop
    ''' itself keeps running.
    ''' </summary>
    Public Sub PollEmail()
        While True
            Try
                ' EmailLog_Manage runs on every pass before any new message is generated or any
                ' pending row is sent.
                UpdateTableQuery("Execute EmailLog_Manage", strStepParameter6)
                UpdateSystemDiagnosisXml(strStepParameter6, "EMAIL GENERATED SUCCESSFULLY AT ")
                GenerateSupervisorEmail()
                AutoArchiveEmailGenerate()
                AutoGenerateTestEmail()
                SendEmail()
            Catch ex As Exception
                WriteErrorLogFile(ex.Message, "PollEmail")
            End Try
            ReleaseMemory()
            ' The one-minute wait starts after a pass ends, so the time between pass starts is one
            ' minute plus however long the pass took.
            System.Threading.Thread.Sleep(New TimeSpan(0, 1, 0))
        End While
    End Sub

    ''' <summary>
    ''' Builds one digest per branch that is due, listing unacknowledged alarms grouped by equipment
    ''' and review logs still pending. It queues a copy for each supervisor address and then calls
    ''' AppCompany_SupervisorEmailTime_Update for that branch. Errors are caught per row, per
    ''' recipient and per branch, so one bad branch does not stop the others.
    ''' </summary>
    Private Sub GenerateSupervisorEmail()
        Dim dt As DataTable = Nothing
        Dim dt1 As DataTable = Nothing
        Dim dt2 As DataTable = Nothing
        Try
            dt = New DataTable
            dt1 = New DataTable
            ' Each row is expected to carry BranchId, EmailTime, EquipmentMasterId, EquipmentName,
            ' AlarmLogDateTime, AlarmEvent and SupervisorEmailAdd. A Nothing result ends the
            ' method with nothing queued.
            dt = GetDATATable("Execute EquipmentSupervisorEmail")
            If dt Is Nothing Then
                Exit Sub
            End If
            ' Takes the distinct (BranchId, EmailTime) pairs, giving one iteration per branch. A
            ' branch whose rows carry two different EmailTime values would be processed twice.
            dt2 = dt.DefaultView.ToTable(True, "BranchId", "EmailTime")
            For i As Integer = 0 To dt2.Rows.Count - 1
                ' A branch is mailed only when DateDiff in days, from its EmailTime to now, is 1
                ' or more. For example, an EmailTime three days back gives 3 and the branch is
                ' mailed, while one from earlier today gives 0 and the branch is skipped.
                Try
                    'EquipmentName,AlarmLogDateTime,AlarmEvent
                    If DateDiff(DateInterval.Day, Convert.ToDateTime(TranslateDateTime(dt2.Rows(i).Item("EmailTime"))), Convert.ToDateTime(TranslateDateTime(Now))) >= 1 Then
                        ' Picks this branch's rows out of the full result by filtering on
                        ' BranchId, keeping the order the procedure returned them in.
                        Dim dr() As DataRow = dt.Select("BranchId='" & dt2.Rows(i).Item("BranchId").ToString & "'")
                        strEquipmentId = String.Empty
                        str1 = String.Empty
                        str2 = String.Empty
                        For j As Integer = 0 To dr.Length - 1
                            Try
                                ' A heading row is written on the first row and whenever the
                                ' equipment id changes. This relies on the rows arriving grouped
                                ' by equipment. For example, ids A, A, B, A produce the headings
                                ' A, B, A.
                                If j = 0 Or strEquipmentId <> dr(j).Item("EquipmentMasterId").ToString Then


                                    str1 = str1 & " <TR> "
                                    str1 = str1 & " <TD width='50%'><B>" & dr(j).Item("EquipmentName").ToString & "</B></TD>"
                                    str1 = str1 & "<TD width='50%'>" & "&nbsp;" & "</TD>"
                                    str1 = str1 & "</tr>"
                                    strEquipmentId = dr(j).Item("EquipmentMasterId").ToString
                                End If
                                str1 = str1 & "<TR>"
                                str1 = str1 & "<TD width='50%'>" & TranslateDateTime(dr(j).Item("AlarmLogDateTime").ToString) & "</TD>"
                                str1 = str1 & "<TD width='50%'>" & dr(j).Item("AlarmEvent").ToString & "</TD>"
                                str1 = str1 & "</tr>"
                            Catch ex As Exception
                                WriteErrorLogFile(ex.Message, "GenerateSupervisorEmail")
                            End Try
                        Next

                        ' Fetches the review-log rows for the branch. Only rows whose ToDateTime
                        ' is not DBNull become "Pending From" lines in str2.
                        dt1 = GetDATATable("Execute EquipmentSupervisorEmail_LogDateTime " & dt2.Rows(i).Item("BranchId"))

                        For j As Integer = 0 To dt1.Rows.Count - 1
                            Try
                                If IsDBNull(dt1.Rows(j).Item("ToDateTime")) = False Then
                                    str2 = str2 & "<TR>"
                                    str2 = str2 & "<TD width='50%'><B>" & dt1.Rows(j).Item("EquipmentName").ToString & "</B></TD>"
                                    str2 = str2 & "<TD width='50%'>Pending From :" & TranslateDateTime(dt1.Rows(j).Item("ToDateTime").ToString) & "</TD>"
                                    str2 = str2 & "</tr>"
                                End If
                            Catch ex As Exception
                                WriteErrorLogFile(ex.Message, "GenerateSupervisorEmail")
                            End Try

                        Next

                        ' Wraps both sections in a bordered table, each under its own shaded title
                        ' row. The signature table is appended after the closing body tag.
                        mainhtml = "<body bgcolor='#ffffff' " & _
                             " topmargin='0' leftmargin='0' rightmargin='0' marginwidth='0' marginheight='0' >"
                        mainhtml = mainhtml & "<br><br><TABLE cellSpacing='0' cellPadding='0' width='96%' align='center' border='0' style='border:1px solid #e0f2d8;background-color:#FFFFFF;padding:0 0 0 20px'>"
                        mainhtml = mainhtml & "<TBODY>"
                        mainhtml = mainhtml & "<tr ALIGN='CENTER' bgcolor='#e0f2d8'>"
                        mainhtml = mainhtml & "<TD style='font-family:Verdana;font-size:18px;line-height:22px;color:#10542f;font-weight:bold' colspan='2' align='Center'><B>Alarms Pending for Acknowledgment</B></TD>"
                        mainhtml = mainhtml & "</tr>"
                        mainhtml = mainhtml & str1
                        mainhtml = mainhtml & "<tr ALIGN='CENTER' bgcolor='#e0f2d8'>"
                        mainhtml = mainhtml & "<TD style='font-family:Verdana;font-size:18px;line-height:22px;color:#10542f;font-weight:bold' colspan='2' align='Center'><B>Pending Review Log</B></TD>"
                        mainhtml = mainhtml & "</tr>"
                        mainhtml = mainhtml & str2
                        mainhtml = mainhtml & "</TBODY>"
                        mainhtml = mainhtml & "</TABLE>"
                        mainhtml = mainhtml & "</body>"
                        'Table start
                        mainhtml = mainhtml & "<TABLE cellSpacing='0' cellPadding='0' width='96%' border='0' align='left'>"
                        mainhtml = mainhtml & "<tr>"
                        mainhtml = mainhtml & "<TD width='50%'>" & "&nbsp;" & "</TD>"
                        mainhtml = mainhtml & "<TD width='50%'>" & "&nbsp;" & "</TD>"
                        mainhtml = mainhtml & "</tr>"
                        mainhtml = mainhtml & "<tr>"
                        ' Line breaks in strEmailSignature are turned into <br/> so that a
                        ' multi-line signature keeps its layout in HTML.
                        mainhtml = mainhtml & "<TD style='font-family:Verdana;font-size:12px;line-height:22px;color:#000000;font-weight:bold' colspan='2' align='left'>" & strEmailSignature.Replace(System.Environment.NewLine, "<br/>") & "</TD>"


                        mainhtml = mainhtml & "</tr>"
                        mainhtml = mainhtml & "</TABLE>"

                        Dim str() As String

                        ' The recipient list comes from SupervisorEmailAdd on the first matched
                        ' row, split on commas. Empty entries, such as those left by "a@x,,b@x" or
                        ' a trailing comma, are skipped below.
                        If dr.Length > 0 Then
                            str = dr(0).Item("SupervisorEmailAdd").ToString.Split(",")
                        Else
                            str = dt.Rows(i).Item("SupervisorEmailAdd").ToString.Split(",")
                        End If
                        For k As Integer = 0 To str.Length - 1
                            Try
                                If str(k) <> "" Then
                                    ' Each recipient gets a separate message with the subject
                                    ' 'SuperVisor Email', with the HTML passed through ReplaceStr
                                    ' before it is placed in the query text. An
                                    ' App_UserMaster_AuditTrail call is made for every message
                                    ' queued.
                                    UpdateTableQuery("Execute EmailLog_ManageTestMail 0,'" & TranslateDateTime(Date.Now) & "','" & ReplaceStr(strSMTPEmaiAddress) & "','" & ReplaceStr(str(k)) & "','" & ReplaceStr(mainhtml) & "',0,'SuperVisor Email'", strStepParameter6)
                                    UpdateTableQuery("Execute App_UserMaster_AuditTrail '','Guest','Guest','AUTOTESTEMAILS',''", strStepParameter6)
                                End If
                            Catch ex As Exception
                                WriteErrorLogFile(ex.Message, "GenerateSupervisorEmail")
                            End Try
                        Next
                        ' Runs once per mailed branch after the recipient loop, even when some
                        ' recipients failed; those failures were only logged.
                        UpdateTableQuery("Execute AppCompany_SupervisorEmailTime_Update " & dt2.Rows(i).Item("BranchId"), strStepParameter6)
                    End If
                Catch ex As Exception
                    WriteErrorLogFile(ex.Message, "GenerateSupervisorEmail")
                End Try
            Next
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "GenerateSupervisorEmail")
        Finally
            ' The three tables are disposed whether the method finished normally or through the
            ' outer catch.
            If Not dt Is Nothing Then
                dt.Dispose()
            End If
            If Not dt1 Is Nothing Then
                dt1.Dispose()
            End If
            If Not dt2 Is Nothing Then
                dt2.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sends pending EmailLog rows oldest first, at most 50 per pass, so any backlog beyond that
    ''' waits for later passes. Rows without an equipment id are sent as stored. Rows with one get
    ''' their ~PV1=/~PV2= markers filled from decrypted parameter values and are wrapped in the
    ''' company template. Every row ends with EmailStatus 1, or 2 with the error text.
    ''' </summary>
    Private Sub SendEmail()

        Dim dt As New DataTable
        Dim str As New SmtpClient
        Dim mymsg As New System.Net.Mail.MailMessage
        Dim strPrefix As String = String.Empty
        Dim ds As DataSet = Nothing
        Dim DsPV As DataSet = Nothing
        Dim StrPV1 As String = String.Empty
        Dim strPVTag1 As String = String.Empty
        Dim StrPV2 As String = String.Empty
        Dim strPVTag2 As String = String.Empty
        Try
            DsPV = New DataSet
            ' A scratch table with four named columns. ImportRow copies the selected parameter row
            ' into it so that its ParameterLastValue can be read through Rows(0).
            DsPV.Tables.Add("PV")
            DsPV.Tables(0).Columns.Add("EquipmentMasterId")
            DsPV.Tables(0).Columns.Add("EquipmentMasterParameterId")
            DsPV.Tables(0).Columns.Add("ParameterOldValue")
            DsPV.Tables(0).Columns.Add("ParameterLastValue")

            str.Port = intEmailPort
            str.Host = strSMTPAddress
            ' Explicit credentials are set only when strSMTPAuthentication is "0". Any other value
            ' sends without setting them.
            If strSMTPAuthentication = "0" Then
                str.Credentials = New System.Net.NetworkCredential(strSMTPUserName, strSMTPPassword)
            End If
            ' Only rows with status 0 are read. Rows already set to 1 or 2 are never picked up
            ' again by this query.
            dt = GetDATATable("Select TOP 50 * From EmailLog Where EmailStatus=0 ORDER BY EmailDateTime ASC")
            For i As Integer = 0 To dt.Rows.Count - 1
                Try
                    ' A DBNull EquipmentMasterId selects the plain path. This covers the messages
                    ' queued by this class, whose HTML is already complete.
                    If IsDBNull(dt.Rows(i).Item("EquipmentMasterId")) = True Then
                        mymsg = New MailMessage
                        mymsg.From = New MailAddress(dt.Rows(i).Item("EmailFromAddress").ToString)
                        mymsg.To.Add(dt.Rows(i).Item("EmailToAddress").ToString)
                        mymsg.Subject = dt.Rows(i).Item("EmailSubject").ToString
                        ' The body begins with two CRLFs, and the stored HTML follows them.
                        mymsg.Body = vbCrLf & vbCrLf
                        Dim t As String = ""
                        t = dt.Rows(i).Item("EmailMessage").ToString

                        mymsg.IsBodyHtml = True
                        ' UTF-8 bodies go out in base64, whose lines keep within the mail server's
                        ' line limit (the HTML is built on one long line).
                        mymsg.BodyEncoding = System.Text.Encoding.UTF8
                        mymsg.Body = mymsg.Body & t
                        ' SSL is turned on when strSMTPSSL is "0". The same client is used for
                        ' every row, so once set it stays on for the rest of the batch.
                        If strSMTPSSL = "0" Then
                            str.EnableSsl = True
                        End If
                        str.Send(mymsg)
                        UpdateSystemDiagnosisXml(strStepParameter9, "EMAIL SENT SUCCESSFULLY AT ")
                        ' The stored text is left unchanged on success, and only the status
                        ' becomes 1.
                        UpdateTableQuery("Update EmailLog Set EmailStatus=1 Where EmailLogId=" & dt.Rows(i).Item("EmailLogId").ToString, strStepParameter9)
                    Else
                        ds = New DataSet
                        ' Loads the parameter rows for this equipment. Their row positions are the
                        ' indexes used by the ~PV1=/~PV2= markers.
                        ds = ReadXML(dt.Rows(i).Item("EquipmentMasterId").ToString)
                        mymsg = New MailMessage
                        mymsg.From = New MailAddress(dt.Rows(i).Item("EmailFromAddress").ToString)
                        mymsg.To.Add(dt.Rows(i).Item("EmailToAddress").ToString)
                        mymsg.Subject = dt.Rows(i).Item("EmailSubject").ToString
                        mymsg.Body = vbCrLf & vbCrLf
                        strPrefix = dt.Rows(i).Item("EmailMessage").ToString

                        'Remember Old value - STARTS
                        If strPrefix.IndexOf("~PV1=") > 0 Then
                            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                                DsPV.Clear()
                                ' The two characters after "~PV1=" give the parameter index. Val
                                ' reads their leading digits, so "03" gives 3, "3x" gives 3 and
                                ' "ab" gives 0. If fewer than two characters follow, Substring
                                ' throws and the row is marked 2.
                                StrPV1 = strPrefix.Substring(strPrefix.IndexOf("~PV1=") + 5, 2)
                                For intic As Integer = 0 To ds.Tables(0).Rows.Count - 1
                                    Try
                                        ' Imports only the row whose position equals the index. If
                                        ' the index is past the last row, nothing is imported and
                                        ' Rows(0) below throws, which sends the row to status 2.
                                        If intic = CInt(Val(StrPV1).ToString) Then
                                            DsPV.Tables(0).ImportRow(ds.Tables(0).Rows(intic))
                                        End If
                                    Catch ex As Exception
                                        WriteErrorLogFile(ex.Message, "SendEmail")
                                    End Try
                                Next
                                ' Reads the decrypted ParameterLastValue of the imported row. For
                                ' example, "~PV1=03" becomes "~PV=" followed by that value, and
                                ' every identical "~PV1=03" in the text is replaced.
                                strPVTag1 = Decrypt(DsPV.Tables(0).Rows(0).Item("ParameterLastValue")).ToString
                                strPrefix = strPrefix.Replace("~PV1=" & StrPV1, "~PV=" & strPVTag1)
                            End If
                        End If
                        ' Works the same way for the second marker. DsPV is cleared first, so
                        ' Rows(0) is the PV2 row rather than the one left over from PV1.
                        If strPrefix.IndexOf("~PV2=") > 0 Then
                            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                                DsPV.Clear()
                                StrPV2 = strPrefix.Substring(strPrefix.IndexOf("~PV2=") + 5, 2)
                                For intic As Integer = 0 To ds.Tables(0).Rows.Count - 1
                                    Try
                                        If intic = CInt(Val(StrPV2).ToString) Then
                                            DsPV.Tables(0).ImportRow(ds.Tables(0).Rows(intic))
                                        End If
                                    Catch ex As Exception
                                        WriteErrorLogFile(ex.Message, "SendEmail")
                                    End Try
                                Next
                                strPVTag2 = Decrypt(DsPV.Tables(0).Rows(0).Item("ParameterLastValue")).ToString
                                strPrefix = strPrefix.Replace("~PV2=" & StrPV2, "~PV=" & strPVTag2)
                            End If
                        End If
                        'Remember Old value - ENDS

                        strPrefix = strPrefix.Replace("~", System.Environment.NewLine)
                        'First Email Template START
                        Dim str1 As String = ""
                        ' By this point every "~" has become a newline, including those in the
                        ' "~PV=" text just substituted. The message is then framed by
                        ' strCompanyName, a fixed banner and a do-not-reply footer.
                        str1 = "<body bgcolor='#ffffff' " & _
                             " topmargin='0' leftmargin='0' rightmargin='0' marginwidth='0' marginheight='0' >"
                        str1 = str1 & "<br><br><TABLE cellSpacing='0' cellPadding='0' width='96%' align='center' border='0' style='border:1px solid #e0f2d8;background-color:#FFFFFF;padding:0 0 0 20px'>"
                        str1 = str1 & "<TBODY>"
                        str1 = str1 & "<tr ALIGN='CENTER' bgcolor='#e0f2d8'>"
                        str1 = str1 & "<TD style='font-family:Verdana;font-size:18px;line-height:22px;color:#10542f;font-weight:bold' >" & "<B>" & strCompanyName & "</B></TD>"
                        str1 = str1 & "</tr>"

                        str1 = str1 & "<TR>"
                        str1 = str1 & "<TD style='font-family:Verdana;font-size:10px;line-height:22px;color:#000000' >THIS IS AN AUTOGENERATED E-MAIL FROM ICDAS 3.0</TD>"
                        str1 = str1 & "</tr>"
                        str1 = str1 & "<TR>"
                        str1 = str1 & "<TR>"
                        str1 = str1 & "<TD style='font-family:Verdana;font-size:15px;line-height:22px;color:#000000' >"
                        ' The substituted message is placed inside a nested table in the
                        ' template's body cell.
                        str1 = str1 & "<table width='98%' align='center' style='font-family:Verdana;font-size:15px;color:#000000' >" & strPrefix & "</table>"
                        str1 = str1 & "</TD></TR>"
                        str1 = str1 & "<tr >"
                        str1 = str1 & "<TD style='height:10px'>&nbsp;</TD>"
                        str1 = str1 & "</tr>"
                        str1 = str1 & "<TR style='background-color:#E4E9E9;' >"
                        str1 = str1 & "<TD style='font-family:Verdana;font-size:15px;color:#000000;border-top:Solid 1px #C8C8C8;border-bottom:Solid 1px #C8C8C8;border-left:none;border-right:none;'>"
                        str1 = str1 & "<u>PLEASE DO NOT REPLY TO THIS E-MAIL</u>."
                        str1 = str1 & "</TD></TR>"
                        str1 = str1 & "<tr>"
                        str1 = str1 & "<TD style='height:20px'>&nbsp;</TD>"
                        str1 = str1 & "</tr>"
                        str1 = str1 & "</TBODY></TABLE>"
                        str1 = str1 & "</body>"
                        'First Email Template end

                        mymsg.IsBodyHtml = True
                        mymsg.BodyEncoding = System.Text.Encoding.UTF8
                        mymsg.Body = mymsg.Body & str1
                        If strSMTPSSL = "0" Then
                            str.EnableSsl = True
                        End If
                        str.Send(mymsg)
                        UpdateSystemDiagnosisXml(strStepParameter9, "EMAIL SENT SUCCESSFULLY AT ")

                        ' Besides setting status 1, this overwrites EmailMessage with the
                        ' substituted text. The stored row then no longer contains the ~PV1=/~PV2=
                        ' markers or the "~" separators.
                        UpdateTableQuery("Update EmailLog Set EmailStatus=1,EmailMessage='" + ReplaceStr(strPrefix) + "' Where EmailLogId=" & dt.Rows(i).Item("EmailLogId").ToString, strStepParameter9)
                    End If
                Catch ex As Exception
                    ' Any failure while building or sending a row records status 2 and the
                    ' exception message, so the query above skips that row from then on. The loop
                    ' then moves to the next row.
                    UpdateTableQuery("Update EmailLog Set EmailStatus=2,EmailErrorDesc = '" + ReplaceStr(ex.Message) + "' Where EmailLogId=" & dt.Rows(i).Item("EmailLogId").ToString, strStepParameter9)
                    WriteErrorLogFile(ex.Message, "SendEmail")
                End Try

            Next

        Catch ex As Exception
        Finally
            ' The outer catch is empty, so a failure before the row loop, such as the EmailLog
            ' query, leaves no log entry. The resources are still released here.
            If Not DsPV Is Nothing Then
                DsPV.Dispose()
            End If
            If Not dt Is Nothing Then
                dt.Dispose()
            End If
            If Not mymsg Is Nothing Then
                mymsg.Dispose()
            End If
            If Not ds Is Nothing Then
                ds.Dispose()
            End If
            If Not str Is Nothing Then
                str.Dispose()
            End If

        End Try
    End Sub

#Region "Auto Email storage generate"

    ''' <summary>
    ''' Walks every company returned by AppCompany_Populate 0 and queues archive reminders on fixed
    ''' offsets from its ArchiveEmailReminderDate. The once-a-day guard keeps the minute-by-minute
    ''' loop from queuing the same reminder up to 1440 times a day.
    ''' </summary>
    Public Sub AutoArchiveEmailGenerate()
        Dim dr As SqlDataReader = Nothing
        Dim cn As SqlConnection = Nothing
        ' Exits when today's run has already finished.
        If dtArchiveReminderDay = Date.Today Then Exit Sub



        Try

            cn = New SqlConnection(strConnectionString)
            cn.Open()
            ' The reader stays open on this connection while ManageAutoArchiveEmail runs its own
            ' queries for each company.
            Dim cmd = New SqlCommand("Execute AppCompany_Populate 0", cn)
            cmd.CommandType = CommandType.Text
            dr = cmd.ExecuteReader()
            While dr.Read()
                Try
                    If dr.Item("ArchiveEmailReminderDate").ToString <> String.Empty Then
                        ' Both dates go through TranslateDateTime before DateDiff in days,
                        ' measured from now to the reminder date. The result is positive before
                        ' the reminder date and negative after it. For example, a reminder date 14
                        ' days ahead gives 14, so "After 14 Days" is appended to the notice.
                        Dim CurrentDate As Date = TranslateDateTime(Date.Now)
                        Dim ReminderDate As Date = TranslateDateTime(dr.Item("ArchiveEmailReminderDate").ToString)


                        ' Reminders go out 28, 21, 14 and 7 days before the date with an "After N
                        ' Days" suffix, and 7, 14, 21 and 28 days after it with no suffix. Other
                        ' offsets, including day 0, send nothing.
                        If DateDiff(DateInterval.Day, CurrentDate, ReminderDate) = 28 Then
                            ManageAutoArchiveEmail(dr.Item("CompanyId").ToString, "After 28 Days")
                        ElseIf DateDiff(DateInterval.Day, CurrentDate, ReminderDate) = 21 Then
                            ManageAutoArchiveEmail(dr.Item("CompanyId").ToString, "After 21 Days")
                        ElseIf DateDiff(DateInterval.Day, CurrentDate, ReminderDate) = 14 Then
                            ManageAutoArchiveEmail(dr.Item("CompanyId").ToString, "After 14 Days")
                        ElseIf DateDiff(DateInterval.Day, CurrentDate, ReminderDate) = 7 Then
                            ManageAutoArchiveEmail(dr.Item("CompanyId").ToString, "After 7 Days")
                        ElseIf DateDiff(DateInterval.Day, CurrentDate, ReminderDate) = -7 Then
                            ManageAutoArchiveEmail(dr.Item("CompanyId").ToString, "")
                        ElseIf DateDiff(DateInterval.Day, CurrentDate, ReminderDate) = -14 Then
                            ManageAutoArchiveEmail(dr.Item("CompanyId").ToString, "")
                        ElseIf DateDiff(DateInterval.Day, CurrentDate, ReminderDate) = -21 Then
                            ManageAutoArchiveEmail(dr.Item("CompanyId").ToString, "")
                        ElseIf DateDiff(DateInterval.Day, CurrentDate, ReminderDate) = -28 Then
                            ManageAutoArchiveEmail(dr.Item("CompanyId").ToString, "")
                            ' On the last reminder, 28 days after the date, the App_Company row
                            ' whose BranchId equals this CompanyId has its
                            ' ArchiveEmailReminderDate moved one year forward. This starts the
                            ' next yearly cycle.
                            UpdateTableQuery("update App_Company set ArchiveEmailReminderDate=DateAdd(year,1,ArchiveEmailReminderDate) Where BranchId=" & dr.Item("CompanyId").ToString & "", strStepParameter6)
                        End If


                    End If
                Catch ex As Exception
                    WriteErrorLogFile(ex.Message, "AutoArchiveEmailGenerate")
                End Try

            End While
            dr.Close()
            ' The day stamp is set only after every company has been read. A failure while opening
            ' the connection or the reader skips this line, so the whole run is retried on the
            ' next pass.
            dtArchiveReminderDay = Date.Today
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "AutoArchiveEmailGenerate")
        Finally
            If Not cn Is Nothing Then
                cn.Close()
            End If
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds a fixed archive notice with strmsg appended to its text. It then looks up company BId
    ''' through App_Company_ListData and queues one message per comma-separated
    ''' SupervisorEmailAddress, with the subject 'SuperVisor Email - Auto Archive'. Only the first
    ''' returned row supplies addresses.
    ''' </summary>
    Public Sub ManageAutoArchiveEmail(ByVal BId As String, ByVal strmsg As String)
        Dim dt As DataTable = Nothing
        Dim strMainhtml As String = String.Empty
        Dim Ic As Integer = 0
        Try


            strMainhtml = "<body bgcolor='#ffffff' " & _
                                           " topmargin='0' leftmargin='0' rightmargin='0' marginwidth='0' marginheight='0' >"
            strMainhtml = strMainhtml & "<br><br><TABLE cellSpacing='0' cellPadding='0' width='96%' align='center' border='0' style='border:1px solid #e0f2d8;background-color:#FFFFFF;padding:0 0 0 20px'>"
            strMainhtml = strMainhtml & "<TBODY>"
            strMainhtml = strMainhtml & "<tr ALIGN='CENTER' bgcolor='#e0f2d8'>"
            strMainhtml = strMainhtml & "<TD style='font-family:Verdana;font-size:18px;line-height:22px;color:#10542f;font-weight:bold' width='50%'><B>Pending Alarm List</B></TD>"
            strMainhtml = strMainhtml & "<TD style='font-family:Verdana;font-size:18px;line-height:22px;color:#10542f;font-weight:bold' width='50%'>" & "&nbsp;" & "</TD>"
            strMainhtml = strMainhtml & "</tr>"
            strMainhtml = strMainhtml & "<TR>"
            strMainhtml = strMainhtml & "<TD width='100%' colspan='2'>" & " Alert for Database Archive. Kindly Archive the Data . "
            strMainhtml = strMainhtml & strmsg
            strMainhtml = strMainhtml & "</TD>"
            strMainhtml = strMainhtml & "</tr>"

            strMainhtml = strMainhtml & "<tr ALIGN='CENTER' bgcolor='#e0f2d8'>"
            strMainhtml = strMainhtml & "<TD style='font-family:Verdana;font-size:18px;line-height:22px;color:#10542f;font-weight:bold' width='50%'><B>Pending Review Log</B></TD>"
            strMainhtml = strMainhtml & "<TD style='font-family:Verdana;font-size:18px;line-height:22px;color:#10542f;font-weight:bold' width='50%'>" & "&nbsp;" & "</TD>"
            strMainhtml = strMainhtml & "</tr>"
            strMainhtml = strMainhtml & "</TBODY></TABLE>"
            strMainhtml = strMainhtml & "</body>"
            dt = GetDATATable("Execute App_Company_ListData " & BId & ",0")
            If Not IsDBNull(dt) Then
                If dt.Rows.Count > 0 Then
                    Dim str() As String
                    str = dt.Rows(0).Item("SupervisorEmailAddress").ToString.Split(",")

                    For Ic = 0 To str.Length - 1
                        Try
                            ' Blank entries left by doubled or trailing commas are skipped. A
                            ' failure for one address is logged, and the rest are still queued.
                            If str(Ic) <> "" Then
                                UpdateTableQuery("Execute EmailLog_ManageTestMail 0,'" & TranslateDateTime(Date.Now) & "','" & ReplaceStr(strSMTPEmaiAddress) & "','" & ReplaceStr(str(Ic)) & "','" & ReplaceStr(strMainhtml) & "',0,'SuperVisor Email - Auto Archive'", strStepParameter6)

                            End If
                        Catch ex As Exception
                            WriteErrorLogFile(ex.Message, "ManageAutoArchiveEmail")
                        End Try
                    Next
                End If
            End If
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "ManageAutoArchiveEmail")
        Finally
            If Not dt Is Nothing Then
                dt.Dispose()
            End If
        End Try
    End Sub

#End Region

#Region "AutoGenerated test Email"
    'for Auto Generated Test Emails
    Public Sub AutoGenerateTestEmail()

        ' Reads the first row of ApplicationSetup_TestEmailTime. Only when TestEmailTimeDiff is
        ' exactly 1 does it queue a test message from SMTPEmail to each comma-separated
        ' TestEmailAddress, record an audit entry and call ApplicationSetup_TestEmailTime_Update.
        ' Any other value does nothing in this pass.
        Dim cn As SqlConnection = Nothing
        Try
            Dim MyString As String = String.Empty
            Dim IntervalTime As Integer = 0
            Dim strSMTP As String = String.Empty
            cn = New SqlConnection(strConnectionString)
            cn.Open()
            Dim cmd = New SqlCommand("Execute ApplicationSetup_TestEmailTime", cn)
            cmd.CommandType = CommandType.Text
            ' MyChildReader is declared outside this method. The result of Read is ignored, so an
            ' empty result makes the Item calls throw, and the empty outer catch below swallows
            ' that.
            MyChildReader = cmd.ExecuteReader()
            MyChildReader.Read()

            IntervalTime = CInt(MyChildReader.Item("TestEmailTimeDiff"))
            MyString = MyChildReader.Item("TestEmailAddress").ToString
            strSMTP = MyChildReader.Item("SMTPEmail").ToString
            MyChildReader.Close()
            cmd.Dispose()


            If IntervalTime = 1 Then
                Try
                    ' The message body names strCompanyName, passed through ReplaceStr like the
                    ' addresses.
                    Dim str2() As String = MyString.Split(",")
                    For i As Integer = 0 To str2.Length - 1
                        UpdateTableQuery("Execute EmailLog_ManageTestMail 0,'" & TranslateDateTime(Date.Now) & "','" & ReplaceStr(strSMTP) & "','" & ReplaceStr(str2(i)) & "','Test message from ICDAS 2.1 " & ReplaceStr(strCompanyName) & "',0,'Test mail generated by System'", "")
                    Next
                    ' The success entry is written only when every address was queued. The first
                    ' failure jumps to the failure entry, and the addresses after it are not
                    ' queued.
                    UpdateTableQuery("Execute UserAuditTrail_Manage '1001','AUTO TEST EMAIL GENERATED SUCCESSFULLY'", "")
                Catch ex As Exception
                    UpdateTableQuery("Execute UserAuditTrail_Manage '1001','AUTO TEST EMAIL GENERATION FAILED'", "")
                End Try
                Try
                    ' Runs after either audit outcome, and any error it raises is ignored.
                    UpdateTableQuery("Execute ApplicationSetup_TestEmailTime_Update", "")
                Catch ex As Exception

                End Try
            End If
        Catch ex As Exception

        Finally
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try
    End Sub

#End Region

#End Region
#End Region

End Class
