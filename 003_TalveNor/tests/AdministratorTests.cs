/*
 * Drives the administrator pages of a running site through browser-like helpers and checks each
 * page's effect in the database, in the site's XML files or in the returned body. Most tests first
 * save whatever shared state they will touch, such as setup columns, company rows, status files or
 * the logo file. They then use a page and put that state back in a finally block, so later tests
 * see the same data. The tests share the first App_ApplicationSetup row, BranchId 1 and the
 * XMLData folder, so each cleanup must run even when an assertion fails.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using Xunit;

namespace TalveNor.Tests
{
    /// <summary>Administrator pages.</summary>
    public class AdministratorTests : IClassFixture<SiteFixture>
    {
        private const string C = AdminBrowser.C;

        /// <summary>
        /// Returns the value of the first option marked selected that follows the element whose
        /// name attribute equals name. It searches across line breaks and matches lazily, so it
        /// stops at the nearest selected option. For a body with name="xParity" ...&gt;&lt;option
        /// value="N"&gt;...&lt;option selected="selected" value="E"&gt; it returns "E". If nothing
        /// matches, Groups[1].Value is an empty string. The pattern needs selected to come before
        /// value inside the option tag.
        /// </summary>
        private static string Selected(string body, string name)
        {
            return Regex.Match(body, "name=\"" + Regex.Escape(name) + "\"[^>]*>.*?<option selected=\"selected\" value=\"([^\"]*)\"", RegexOptions.Singleline).Groups[1].Value;
        }

        /// <summary>Saved settings come back on the page: password frequency, parity and baud rate (the selected items, not renamed ones).</summary>
        [Fact]
        public void ApplicationSetup_SavesAndShowsSettings()
        {
            // These fourteen columns are read before the post and written back afterwards. The
            // list must hold every column the Save button can change, or the test leaves the
            // shared setup row altered.
            string[] columns = { "PasswordFrequency", "Parity", "BaudRate", "BackupLocalPath", "BackupRemotePath", "HistoryRestoreDBPath", "BackupTime",
                "SynchRTCTime", "BioSynchRTCTime", "TestEmailTime", "TestSMSTime", "MovingMKTTime", "SMSSystem", "SMTPPassword" };
            // Each column is read from the first row by ApplicationSetupId, which is the same row
            // the UPDATE in the finally block writes. The values keep the order of columns, so
            // saved[i] matches parameter @pi.
            object[] saved = columns.Select(c => AdminBrowser.Sql("SELECT " + c + " FROM App_ApplicationSetup ORDER BY ApplicationSetupId LIMIT 1")).ToArray();
            try
            {
                AdminBrowser b = new AdminBrowser();
                b.Open("ApplicationSetup");
                b.Post("ApplicationSetup", "", C + "txtPasswordChange", "77", C + "optParity", "E", C + "optBaudRate", "19200", C + "optBackupHours", "04", C + "btnSave", "Save");
                Assert.Contains("RECORDS ADDED / UPDATED SUCCESSFULLY", b.Alerts);
                // Checks the stored row, not just the alert. CONCAT_WS joins the four values with
                // '|', and DATE_FORMAT with '%H' keeps only the hour of BackupTime, so a backup
                // hour of 04 reads back as "04".
                Assert.Equal("77|E|19200|04", Convert.ToString(AdminBrowser.Sql("SELECT CONCAT_WS('|', PasswordFrequency, Parity, BaudRate, DATE_FORMAT(BackupTime, '%H')) FROM App_ApplicationSetup ORDER BY ApplicationSetupId LIMIT 1")));
                b.Open("ApplicationSetup");
                Assert.Equal("77", b.Value(C + "txtPasswordChange"));
                // A drop-down is read through its selected option, because b.Value is only used
                // for text boxes here.
                Assert.Equal("E", Selected(b.Body, C + "optParity"));
                Assert.Equal("19200", Selected(b.Body, C + "optBaudRate"));
                Assert.Equal("04", Selected(b.Body, C + "optBackupHours"));
                // The parity list must still offer its None entry after a save.
                Assert.Contains(">None</option>", b.Body);
            }
            finally
            {
                // Builds "PasswordFrequency = @p0, Parity = @p1, ..." up to @p13 and binds saved
                // by position. A column read as null is written back as null.
                AdminBrowser.Sql("UPDATE App_ApplicationSetup SET " + string.Join(", ", columns.Select((c, i) => c + " = @p" + i)) + " ORDER BY ApplicationSetupId LIMIT 1", saved);
            }
        }

        /// <summary>Test e-mail and SMS: the messages are queued in the logs for the server service (e-mail and SMS switched on first, as a user does).</summary>
        [Fact]
        public void ApplicationSetup_QueuesTestMailAndSms()
        {
            // The mobile number is "9" followed by the tick count from its tenth digit on; with
            // today's 18-digit tick counts this gives ten digits that differ between runs. The
            // unique address and number are what make the later counts exactly 1.
            string strMail = AdminBrowser.Unique("t") + "@example.test", strMobile = "9" + DateTime.Now.Ticks.ToString().Substring(9);
            AdminBrowser b = new AdminBrowser();
            b.Open("ApplicationSetup");
            // Switches e-mail on first, with a post that names the first radio item as its second
            // argument, where the button posts pass an empty one. The send is only checked after
            // that switch.
            b.Post("ApplicationSetup", C + "optEmailStatus$0", C + "optEmailStatus", "0");
            // An image button posts its click point as name.x and name.y, so both coordinates are
            // sent to stand for the click.
            b.Post("ApplicationSetup", "", C + "txtTestEmail", strMail, C + "imgbtnSendEmail.x", "3", C + "imgbtnSendEmail.y", "3");
            Assert.Contains("TEST MAIL SENT SUCCESSFULLY", b.Alerts);
            // EmailStatus 0 is the state the row must be in for the server service to pick it up.
            Assert.Equal(1L, Convert.ToInt64(AdminBrowser.Sql("SELECT COUNT(*) FROM EmailLog WHERE EmailToAddress = @p0 AND EmailStatus = 0", strMail)));
            // SMS needs its own switch turned on before its test message is checked.
            b.Post("ApplicationSetup", C + "optSMSStatus$0", C + "optSMSStatus", "0");
            b.Post("ApplicationSetup", "", C + "txtTestMobileNumber", strMobile, C + "imgbtnSendSMSEmail.x", "3", C + "imgbtnSendSMSEmail.y", "3");
            Assert.Contains("TEST SMS SENT SUCCESSFULLY", b.Alerts);
            Assert.Equal(1L, Convert.ToInt64(AdminBrowser.Sql("SELECT COUNT(*) FROM SMSLog WHERE MobileNo = @p0", strMobile)));
        }

        /// <summary>
        /// Counts the DRHD entries in EquipmentWrite.xml by plain text match. A missing file counts
        /// as 0, so the first request also raises the count.
        /// </summary>
        private static int DrhdCount()
        {
            string strPath = SiteFixture.SitePath("XMLData", "EquipmentWrite.xml");
            return System.IO.File.Exists(strPath) ? Regex.Matches(System.IO.File.ReadAllText(strPath), "<SettingParameterType>DRHD</SettingParameterType>").Count : 0;
        }

        /// <summary>A restore request is queued for the server service (DRHD in EquipmentWrite.xml) and its state shown.</summary>
        [Fact]
        public void RestoreHistoryDatabase_QueuesRequest()
        {
            // Counting before and after, instead of expecting one, lets the test pass even when
            // earlier requests are still in the file.
            int intBefore = DrhdCount();
            AdminBrowser b = new AdminBrowser();
            b.Open("Restore_History_Database");
            b.Post("Restore_History_Database", "", C + "btnGenerateRequest", "Generate Request");
            // The try starts only after the post, so the cleanup runs only once a request may have
            // been written.
            try
            {
                Assert.True(DrhdCount() > intBefore);
                Assert.Contains("PENDING", b.Body);
            }
            finally
            {
                // Take the request back, so that no server service restores the history database for a test.
                System.Data.DataSet ds = new System.Data.DataSet();
                // Reads the request file into a DataSet so that one row can be removed and the
                // rest written back.
                ds.ReadXml(SiteFixture.SitePath("XMLData", "EquipmentWrite.xml"));
                System.Data.DataRow[] rows = ds.Tables[0].Select("SettingParameterType = 'DRHD' AND Status = 'PENDING'");
                // The last pending DRHD row in file order is removed, and only when one exists.
                // AcceptChanges applies the deletion before WriteXml, so the row is dropped from
                // the file.
                if (rows.Length > 0) { rows[rows.Length - 1].Delete(); ds.AcceptChanges(); ds.WriteXml(SiteFixture.SitePath("XMLData", "EquipmentWrite.xml")); }
            }
        }

        /// <summary>The page shows what the local service wrote for a communication group and what the server service wrote.</summary>
        [Fact]
        public void SystemDiagnosis_ShowsStatusFiles()
        {
            // The state text is unique, so finding it in the page proves the page read this test's
            // file and not an older one.
            string strCode = AdminBrowser.Unique("g"), strState = AdminBrowser.Unique("ONLINE");
            // The communication group is a level 2 company whose code and name are both the unique
            // code. That code also names the local status file.
            AdminBrowser.Sql("INSERT INTO App_Company (CompanyLevel, GroupId, CompanyCode, CompanyName) VALUES (2, 1, @p0, @p0)", strCode);
            string strLocal = SiteFixture.SitePath("XMLData", "LOCAL_SERVICE_STATUS", "SystemDiagnosis_" + strCode + ".xml"), strServer = SiteFixture.SitePath("XMLData", "SERVER_SERVICE_STATUS", "SystemDiagnosis_Server.xml");
            // Keeps the existing server status file, or null when there is none, so the finally
            // block can restore or remove it.
            string strSaved = System.IO.File.Exists(strServer) ? System.IO.File.ReadAllText(strServer) : null;
            try
            {
                // Both status folders may not exist on a fresh site, and WriteXml needs them.
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(strLocal));
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(strServer));
                System.Data.DataTable t = new System.Data.DataTable("SystemDiagnosis");
                // The column names are written as element names into the local file, so they must
                // match what the page reads.
                foreach (string c in "EquipmentMasterId,EquipmentName,StatusOnline,ServiceStatus,LogStatus,AlarmLogsStatus,RealTime,BioMetric,CompanyCode,MSMQStatus,LastLogDateTime".Split(',')) t.Columns.Add(c);
                t.Rows.Add("1", "HUMIDITY CHAMBER 1", "ONLINE", strState, "", "", "OK", "", strCode, "OK", "");
                t.WriteXml(strLocal);
                System.Data.DataTable s = new System.Data.DataTable("ServiceStatus");
                s.Columns.Add("Service Step"); s.Columns.Add("Service Step Value");
                s.Rows.Add("MSMQ READER", strState + "S");
                // The server table is written with its schema, and its one step value is the state
                // plus "S". The second assertion can only pass from this file and not from the
                // local one.
                s.WriteXml(strServer, System.Data.XmlWriteMode.WriteSchema);
                AdminBrowser b = new AdminBrowser();
                b.Open("SystemDiagnosis");
                // Choosing the group posts it back, and the page then shows that group's local
                // file.
                b.Post("SystemDiagnosis", C + "ddlCommGroup", C + "ddlCommGroup", strCode);
                Assert.Contains(">" + strState + "<", b.Body);
                // Moves the wizard to its server service step.
                b.Post("SystemDiagnosis", "", C + "wzMain$StartNavigationTemplateContainerID$btnNext", "Server Service");
                Assert.Contains(">" + strState + "S<", b.Body);
            }
            finally
            {
                // File.Delete does not throw when the file is absent, so this runs even if the try
                // failed before the file was written.
                System.IO.File.Delete(strLocal);
                if (strSaved != null) System.IO.File.WriteAllText(strServer, strSaved); else System.IO.File.Delete(strServer);
                AdminBrowser.Sql("DELETE FROM App_Company WHERE CompanyCode = @p0", strCode);
            }
        }

        /// <summary>A department is saved under a business unit with one of its alarm events as an event, found again with them, and printed.</summary>
        [Fact]
        public void Department_SavesAlarmEventsAndPrints()
        {
            // The department's parent business unit is created directly in the table with a unique
            // name. Its BranchId is then used as the drop-down value.
            string W = AdminBrowser.W, T = AdminBrowser.T, strName = AdminBrowser.Unique("Dept"), strUnit = AdminBrowser.Unique("BU");
            AdminBrowser.Sql("INSERT INTO App_Company (CompanyLevel, GroupId, CompanyCode, CompanyName) VALUES (2, 1, @p0, @p0)", strUnit);
            string strUnitId = Convert.ToString(AdminBrowser.Sql("SELECT BranchId FROM App_Company WHERE CompanyName = @p0", strUnit));
            try
            {
                AdminBrowser b = new AdminBrowser();
                b.Open("Department");
                b.Post("Department", T + "btnAdd");
                // After Add, the new unit must be offered as an option whose value is its
                // BranchId.
                Assert.Contains("<option value=\"" + strUnitId + "\">" + strUnit + "</option>", b.Body);
                b.Post("Department", T + "btnSave", W + "txtDepartmentName", strName, W + "ddlCommGroup$ddl", strUnitId, W + "ddlArchiveMonth", "6");
                Assert.Contains("RECORDS ADDED / UPDATED SUCCESSFULLY", b.Alerts);
                // A second save ticks the alarm-event row named ctl02 in the grid and sets its
                // type to E.
                b.Post("Department", T + "btnSave", W + "grdAlarmEvent$ctl02$chkAlarmEventId", "on", W + "grdAlarmEvent$ctl02$AlarmType", "E");
                Assert.Contains("RECORDS ADDED / UPDATED SUCCESSFULLY", b.Alerts);
                // A department is stored as a CompanyLevel 3 company whose GroupId is the unit's
                // BranchId and whose AchiveMonth holds the archive months. Exactly one alarm event
                // of type E must be joined to it.
                Assert.Equal(1L, Convert.ToInt64(AdminBrowser.Sql("SELECT COUNT(*) FROM App_Company_AlarmEvent e JOIN App_Company c ON c.BranchId = e.CompanyId " +
                    "WHERE c.CompanyName = @p0 AND c.CompanyLevel = 3 AND c.GroupId = @p1 AND c.AchiveMonth = 6 AND e.AlarmType = 'E'", strName, strUnitId)));
                b.OpenFound("Department", strName);
                Assert.Equal(strName, b.Value(W + "txtDepartmentName"));
                Assert.Equal(strUnitId, Selected(b.Body, W + "ddlCommGroup$ddl"));
                b.Post("Department", "", W + "StepNavigationTemplateContainerID$btnStepNext", "Next");
                // HTML allows the checked attribute on either side of the name, so the pattern
                // accepts both orders.
                Assert.Matches("checked=\"checked\"[^>]*name=\"" + Regex.Escape(W + "grdAlarmEvent$ctl02$chkAlarmEventId") + "\"|name=\"" + Regex.Escape(W + "grdAlarmEvent$ctl02$chkAlarmEventId") + "\"[^>]*checked=\"checked\"", b.Body);
                Assert.Equal("E", Selected(b.Body, W + "grdAlarmEvent$ctl02$AlarmType"));
                b.Post("Department", T + "btnPrint");
                // The print post returns script that opens the report; the URL inside
                // window.open('...') is the page to fetch.
                string strReport = Regex.Match(b.Body, "window.open\\('([^']*)'").Groups[1].Value;
                b.Open(strReport);
                b.Post(strReport, "", "btnDisplayReport", "Display Report");
                // A PDF file begins with "%PDF", so the report step must return the document
                // itself.
                Assert.StartsWith("%PDF", b.Body);
            }
            finally
            {
                // Alarm events are deleted through the join first, while the department row they
                // point to still exists.
                AdminBrowser.Sql("DELETE e FROM App_Company_AlarmEvent e JOIN App_Company c ON c.BranchId = e.CompanyId WHERE c.CompanyName = @p0", strName);
                AdminBrowser.Sql("DELETE FROM App_Company WHERE CompanyName IN (@p0, @p1)", strName, strUnit);
            }
        }

        /// <summary>A backup is made into the local backup path and downloaded, by a signed-in user only.</summary>
        [Fact]
        public void Backup_MakesAndDownloadsBackup()
        {
            // The backup goes into a fresh temporary folder so the produced file can be found and
            // the folder deleted whole.
            string W = AdminBrowser.W, strFolder = System.IO.Path.Combine(System.IO.Path.GetTempPath(), AdminBrowser.Unique("bk"));
            System.IO.Directory.CreateDirectory(strFolder);
            object saved = AdminBrowser.Sql("SELECT BackupLocalPath FROM App_ApplicationSetup ORDER BY ApplicationSetupId LIMIT 1");
            object remote = AdminBrowser.Sql("SELECT BackupRemotePath FROM App_ApplicationSetup ORDER BY ApplicationSetupId LIMIT 1");
            try
            {
                // The remote path is cleared so that the backup is made only into the local
                // folder.
                AdminBrowser.Sql("UPDATE App_ApplicationSetup SET BackupLocalPath = @p0, BackupRemotePath = '' ORDER BY ApplicationSetupId LIMIT 1", strFolder);
                AdminBrowser b = new AdminBrowser();
                b.Open("Backup");
                b.Post("Backup", "", W + "btnStepNext1", "Backup Now");
                string strFile = System.IO.Path.Combine(strFolder, "ICDAS_3_0.bak");
                // If the file is missing, the failure message shows the text of lblBackupMsg from
                // the page.
                Assert.True(System.IO.File.Exists(strFile), b.Body.Length > 0 ? Regex.Match(b.Body, "lblBackupMsg[^>]*>[^<]*").Value : "");
                // A post from Timer1 is what makes the page show the request message.
                b.Post("Backup", W + "Timer1");
                Assert.Contains("Database Backup Request sent", b.Body);
                b.Post("Backup", W + "btnDownload");
                Assert.StartsWith("application/octet-stream", b.ContentType);
                // The downloaded body must be as long as the backup file.
                Assert.Equal(new System.IO.FileInfo(strFile).Length, (long)b.Body.Length);
                // The download handler is also called directly, with the full file path escaped
                // into the query string.
                b.Open("ICDAS_3_0/Administrator/DownloadFile.ashx?FilePath=" + Uri.EscapeDataString(strFile));
                Assert.StartsWith("application/octet-stream", b.ContentType);
                // Contains, not StartsWith: the xsp4 stand-in chunks the flushed handler's output twice (chunk sizes show in the body).
                Assert.Contains(System.IO.File.ReadAllText(strFile).Substring(0, 20), b.Body);
                // Signed out, the handler sends no file.
                b.Open("LogOut");
                // The same handler call is repeated after LogOut. The file's first 20 characters
                // must then be absent from the response.
                b.Open("ICDAS_3_0/Administrator/DownloadFile.ashx?FilePath=" + Uri.EscapeDataString(strFile));
                Assert.DoesNotContain(System.IO.File.ReadAllText(strFile).Substring(0, 20), b.Body);
            }
            finally
            {
                // Puts both paths back, including the remote one that the test cleared.
                AdminBrowser.Sql("UPDATE App_ApplicationSetup SET BackupLocalPath = @p0, BackupRemotePath = @p1 ORDER BY ApplicationSetupId LIMIT 1", saved, remote);
                System.IO.Directory.Delete(strFolder, true);
            }
        }

        /// <summary>A business unit is saved with an activation key, found again (the key not valid: no check has passed it), and printed.</summary>
        [Fact]
        public void BusinessUnit_SavesFindsAndPrints()
        {
            // Both the name and the activation key are unique, so the row and the key on the page
            // can only come from this run.
            string W = AdminBrowser.W, T = AdminBrowser.T, strName = AdminBrowser.Unique("BU"), strKey = AdminBrowser.Unique("K");
            try
            {
                AdminBrowser b = new AdminBrowser();
                b.Open("BusinessUnitMaster");
                b.Post("BusinessUnitMaster", T + "btnAdd");
                b.Post("BusinessUnitMaster", T + "btnSave", W + "txtBussinessUnitName", strName, W + "txtActivationKey", strKey);
                Assert.Contains("RECORDS ADDED / UPDATED SUCCESSFULLY", b.Alerts);
                // A business unit is stored as CompanyLevel 2 under GroupId 1. Its BranchId is
                // what the page shows as the code.
                string strId = Convert.ToString(AdminBrowser.Sql("SELECT BranchId FROM App_Company WHERE CompanyName = @p0 AND CompanyLevel = 2 AND GroupId = 1", strName));
                b.OpenFound("BusinessUnitMaster", strName);
                Assert.Equal(strName, b.Value(W + "txtBussinessUnitName"));
                Assert.Equal(strId, b.Value(W + "txtCode"));
                Assert.Equal(strKey, b.Value(W + "txtActivationKey"));
                // The label reads invalid, because the unique key has not passed any check.
                Assert.Contains(">InValid Activation Key<", b.Body);
                b.Post("BusinessUnitMaster", T + "btnPrint");
                string strReport = Regex.Match(b.Body, "window.open\\('([^']*)'").Groups[1].Value;
                // The report link must point at the group PDF report page, with its values in the
                // query string.
                Assert.StartsWith("ICDAS_3_0/App_Reports/CommGroupPdfReport.aspx?", strReport);
                b.Open(strReport);
                b.Post(strReport, "", "btnDisplayReport", "Display Report");
                Assert.StartsWith("application/pdf", b.ContentType);
                Assert.StartsWith("%PDF", b.Body);
            }
            finally
            {
                AdminBrowser.Sql("DELETE FROM App_Company WHERE CompanyName = @p0 AND CompanyLevel = 2", strName);
            }
        }

        /// <summary>An archive run moves a department's log rows up to its archive date into the archive database; later rows stay.</summary>
        [Fact]
        public void DataArchive_MovesOldLogRowsToArchive()
        {
            // The department is set up so that its archive date is 1 January of the current year.
            string strName = AdminBrowser.Unique("Arch"), strYear = DateTime.Now.Year.ToString();
            // 1 December of last year at 10:00 lies before that date, so rows stamped with it must
            // be archived.
            DateTime dtOld = new DateTime(DateTime.Now.Year - 1, 12, 1, 10, 0, 0);
            // Resolves the test equipment through its department name in the main database. The
            // same subquery is reused against both databases.
            const string Equipment = "(SELECT m.EquipmentMasterId FROM EquipmentMaster m JOIN App_Company c ON c.BranchId = m.BranchId WHERE c.CompanyName = @p0)";
            try
            {
                // AchiveMonth 1 is the setting under which the page must show 01-Jan of this year.
                AdminBrowser.Sql("INSERT INTO App_Company (CompanyLevel, GroupId, CompanyCode, CompanyName, AchiveMonth) VALUES (3, 1, '1', @p0, 1)", strName);
                string strId = Convert.ToString(AdminBrowser.Sql("SELECT BranchId FROM App_Company WHERE CompanyName = @p0", strName));
                AdminBrowser.Sql("INSERT INTO EquipmentMaster (BranchId, EquipmentName, EquipmentType) VALUES (@p0, @p1, 'HC')", Convert.ToInt64(strId), strName);
                // The old log row carries SensorValue1 = 1 and the NOW() row carries 2. The values
                // show later which row ended up where.
                AdminBrowser.Sql("INSERT INTO EquipmentMasterLog (EquipmentMasterId, LogDateTime, SensorValue1) SELECT EquipmentMasterId, @p1, 1 FROM EquipmentMaster WHERE EquipmentName = @p0", strName, dtOld);
                AdminBrowser.Sql("INSERT INTO EquipmentMasterLog (EquipmentMasterId, LogDateTime, SensorValue1) SELECT EquipmentMasterId, NOW(), 2 FROM EquipmentMaster WHERE EquipmentName = @p0", strName);
                AdminBrowser.Sql("INSERT INTO EquipmentMasterAlarmAuditTrail (EquipmentMasterId, EquipmentName, AlarmLogDateTime, AlarmEvent) SELECT EquipmentMasterId, @p0, @p1, @p0 FROM EquipmentMaster WHERE EquipmentName = @p0", strName, dtOld);
                AdminBrowser b = new AdminBrowser();
                b.Open("DataArchive");
                b.Post("DataArchive", C + "ddlDepartmentName", C + "ddlDepartmentName", strId);
                // For example, in 2025 the page must show 01-Jan-2025.
                Assert.Equal("01-Jan-" + strYear, b.Value(C + "txtDataArchiveDate"));
                b.Post("DataArchive", "", C + "btnArchiveButton", "Archive");
                // The count is 2: one old log row plus one old alarm row. The NOW() log row falls
                // after the date and stays.
                Assert.Contains("2 RECORD(S) ARCHIVED SUCCESSFULLY", b.Alerts);
                // GROUP_CONCAT lists the values still in the main log, so "2" means only the
                // recent row is left there.
                Assert.Equal("2", Convert.ToString(AdminBrowser.Sql("SELECT GROUP_CONCAT(FLOOR(SensorValue1)) FROM EquipmentMasterLog WHERE EquipmentMasterId IN " + Equipment, strName)));
                Assert.Equal("1", Convert.ToString(AdminBrowser.Sql("SELECT GROUP_CONCAT(FLOOR(SensorValue1)) FROM ICDAS_3_0_Archive.EquipmentMasterLog WHERE EquipmentMasterId IN " + Equipment, strName)));
                Assert.Equal(1L, Convert.ToInt64(AdminBrowser.Sql("SELECT COUNT(*) FROM ICDAS_3_0_Archive.EquipmentMasterAlarmAuditTrail WHERE AlarmEvent = @p0", strName)));
                Assert.Equal(0L, Convert.ToInt64(AdminBrowser.Sql("SELECT COUNT(*) FROM EquipmentMasterAlarmAuditTrail WHERE AlarmEvent = @p0", strName)));
            }
            finally
            {
                // The archive database comes first. Its deletes use the Equipment subquery, which
                // reads EquipmentMaster and App_Company from the main database, so those rows must
                // still exist when the archive log rows are deleted.
                foreach (string db in new[] { "ICDAS_3_0_Archive.", "" })
                {
                    AdminBrowser.Sql("DELETE FROM " + db + "EquipmentMasterLog WHERE EquipmentMasterId IN " + Equipment, strName);
                    AdminBrowser.Sql("DELETE FROM " + db + "EquipmentMasterAlarmAuditTrail WHERE AlarmEvent = @p0", strName);
                    AdminBrowser.Sql("DELETE FROM " + db + "EquipmentMaster WHERE EquipmentName = @p0", strName);
                    AdminBrowser.Sql("DELETE FROM " + db + "App_Company WHERE CompanyName = @p0", strName);
                }
            }
        }

        /// <summary>The report builder's archive route (DBType 1) prints from the archive database: an alarm found only there.</summary>
        [Fact]
        public void ArchiveAlarmAuditTrail_PrintsArchivedRows()
        {
            // Uses Browser rather than AdminBrowser; its Sql takes named pairs such as "@m" and
            // the value.
            Browser browser = new Browser();
            string mark = "A" + browser.Login, P = Browser.P;
            // The alarm row is written only into the archive database. Finding its unique event
            // text in the PDF shows the report read from there.
            Browser.Sql("INSERT INTO ICDAS_3_0_Archive.EquipmentMasterAlarmAuditTrail (EquipmentMasterId, EquipmentName, AlarmLogDateTime, AlarmEvent, AlarmType) VALUES (1, 'HUMIDITY CHAMBER 1', NOW(), @m, 'A')", "@m", mark);
            try
            {
                // The range runs from yesterday 00:00 to today 23:59, so it covers the row stamped
                // with NOW().
                string page = browser.PostBack("ArchiveAlarmAuditTrail", browser.Get("ArchiveAlarmAuditTrail"), "", P + "ddlFormats", "D",
                    P + "txtFromDate", DateTime.Today.AddDays(-1).ToString("dd-MM-yyyy"), P + "ddlFromHours", "00", P + "ddlFromMins", "00",
                    P + "txtTodate", DateTime.Today.ToString("dd-MM-yyyy"), P + "ddlToHrs", "23", P + "ddlToMins", "59", P + "btnPrint", "Print");
                // The print post must answer with script that opens the PDF report page.
                Assert.Contains("window.open('AlarmAuditTrailPdfReport')", page);
                browser.OpenReport("AlarmAuditTrailPdfReport");
                string text = browser.PdfText();
                // The extracted PDF text is the failure message, so a miss shows what the report
                // held.
                Assert.True(text.Contains(mark), text);
            }
            finally
            {
                Browser.Sql("DELETE FROM ICDAS_3_0_Archive.EquipmentMasterAlarmAuditTrail WHERE AlarmEvent = @m", "@m", mark);
            }
        }

        /// <summary>The company's new name and address are saved and shown again, and its uploaded small logo is shown.</summary>
        [Fact]
        public void Company_SavesNameAddressAndLogo()
        {
            string strName = AdminBrowser.Unique("Co"), strLogo = SiteFixture.SitePath("CompanyLogo", "1_Logo_Small.png");
            // Keeps the name and address of company BranchId 1, and the finally block writes them
            // back by position as @p0 and @p1.
            object[] saved = { AdminBrowser.Sql("SELECT CompanyName FROM App_Company WHERE BranchId = 1"), AdminBrowser.Sql("SELECT CompanyAddress FROM App_Company WHERE BranchId = 1") };
            // The original logo bytes are read before any upload, so the file can be restored
            // exactly.
            byte[] logo = System.IO.File.ReadAllBytes(strLogo);
            try
            {
                AdminBrowser b = new AdminBrowser();
                b.Open("Company");
                b.Post("Company", "", C + "txtCompanyName", strName, C + "txtAddress", "1 Mill Road, Pune", C + "btnSave", "Save");
                Assert.Contains("RECORD UPDATED SUCCESSFULLY", b.Alerts);
                b.Open("Company");
                Assert.Equal(strName, b.Value(C + "txtCompanyName"));
                // The address is shown as the content of a textarea.
                Assert.Contains(">1 Mill Road, Pune</textarea>", b.Body);
                b.PostFile("Company", "", C + "fuplLogosmall", Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mNk+M9QDwADhgGAWjR9awAAAABJRU5ErkJggg=="));
                b.Post("Company", C + "btnLogoRefresh");
                // A PNG stores its width and height as big-endian 32-bit integers from byte 16, so
                // the stored logo must be 100 wide and 70 high.
                Assert.Equal(new byte[] { 0, 0, 0, 100, 0, 0, 0, 70 }, System.IO.File.ReadAllBytes(strLogo).Skip(16).Take(8).ToArray());   // PNG's IHDR width and height
                // The logo is referenced with a query string after its file name.
                Assert.Contains("src=\"CompanyLogo/1_Logo_Small.png?", b.Body);
            }
            finally
            {
                System.IO.File.WriteAllBytes(strLogo, logo);
                AdminBrowser.Sql("UPDATE App_Company SET CompanyName = @p0, CompanyAddress = @p1 WHERE BranchId = 1", saved);
            }
        }

        /// <summary>Company information names the application's edition.</summary>
        [Fact]
        public void CompanyInformation_ShowsVersion()
        {
            AdminBrowser b = new AdminBrowser();
            b.Open("Company_Information");
            // The version text must open a span and may be followed by more text before the span
            // closes.
            Assert.Matches(">ICDAS 3\\.0[^<]*</span>", b.Body);
        }
    }
}
