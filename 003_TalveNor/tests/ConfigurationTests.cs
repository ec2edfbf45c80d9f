/*
 * Tests the configuration pages as an admin: each test builds a throwaway branch-1 equipment of
 * type HC, drives a page with AdminBrowser posts, and checks the alert shown, the rows written,
 * and for some pages the entries queued in the site's EquipmentWrite.xml. Equipment is
 * IDisposable, so a using block deletes the equipment and the rows these pages wrote for it, even
 * when an assert fails. Shared state is restored in finally blocks: the application's EmailSystem
 * flag, filler equipment rows, and restart requests added to EquipmentWrite.xml. The theory runs
 * the print step of two search pages and checks which equipment the PDF shows.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml;
using Xunit;

namespace TalveNor.Tests
{
    /// <summary>
    /// Configuration pages (component hours, e-mail / SMS alerts, equipment activation,
    /// documents, door-access users, the equipment-list PDFs): each test makes its own equipment in
    /// branch 1 and removes it with what the pages wrote for it.
    /// </summary>
    public class ConfigurationTests : IClassFixture<SiteFixture>
    {
        private const string C = AdminBrowser.C, W = AdminBrowser.W, T = AdminBrowser.T;

        /// <summary>An equipment of branch 1 (type HC) with two running-hours components.</summary>
        private sealed class Equipment : IDisposable
        {
            /// <summary>
            /// Unique names let this equipment be found by search, and later deleted, without
            /// touching other rows.
            /// </summary>
            public readonly string Name = AdminBrowser.Unique("CF ");
            public readonly string Id;

            public Equipment(string strDoorAccessType = "", int intStatus = 0)
            {
                AdminBrowser.Sql("INSERT INTO EquipmentMaster (BranchId, EquipmentName, EquipmentId, EquipmentType, CompanyCode, ActiveChannel, DoorAccessType, " +
                    "BiometricIPAddress, EquipmentStatus) VALUES (1, @p0, '127.0.0.8', 'HC', '1', 2, @p1, IF(@p1 = 'B', '127.0.0.1', ''), @p2)", Name, strDoorAccessType, intStatus);
                Id = AdminBrowser.Sql("SELECT EquipmentMasterId FROM EquipmentMaster WHERE EquipmentName = @p0", Name).ToString();
                // Two components with 10 and 20 run hours give the running-hours grid two rows to
                // work on.
                AdminBrowser.Sql("INSERT INTO EquipmentComponentRunningHours (EquipmentMasterId, ComponentRunningHoursId, RunHours) VALUES (@p0, 1, 10), (@p0, 2, 20)", Id);
            }

            /// <summary>
            /// The column text goes into the SQL as written, so it can also be an expression, as
            /// the door-access test uses.
            /// </summary>
            public object Column(string strColumn) { return AdminBrowser.Sql("SELECT " + strColumn + " FROM EquipmentMaster WHERE EquipmentMasterId = @p0", Id); }

            public void Dispose()
            {
                // Child tables are cleared before EquipmentMaster; EquipmentAlarmConfig and
                // EquipmentMasterAuditTrail hold what the pages wrote.
                foreach (string table in new[] { "EquipmentAlarmConfig", "EquipmentComponentRunningHours", "EquipmentMasterAuditTrail", "EquipmentMaster" })
                    AdminBrowser.Sql("DELETE FROM " + table + " WHERE EquipmentMasterId = @p0", Id);
            }
        }

        [Fact]
        public void ComponentSetHours_NeedsThePassword_ThenSetsTheHours()
        {
            using (Equipment e = new Equipment())
            {
                AdminBrowser b = new AdminBrowser();
                b.OpenFound("ComponentSetHours", e.Name);
                Assert.Matches(">COMPRESSOR 1<", b.Body);
                // ctl02 is the first data row of the grid; only that component is ticked and given
                // 1500 hours.
                string[] fields = { W + "grdComRun$ctl02$chkEquipmentComponentRunningHoursId", "on", W + "grdComRun$ctl02$txtSetRunHours", "1500", W + "txtComments", "set hours" };
                b.Post("ComponentSetHours", T + "btnSave", fields.Concat(new[] { W + "txtPassword", "wrong" }).ToArray());
                Assert.Equal("INVALID LOGIN PASSWORD", b.Alerts);
                b.Post("ComponentSetHours", T + "btnSave", fields.Concat(new[] { W + "txtPassword", "Passw0rd1" }).ToArray());
                Assert.Equal("RECORD UPDATED SUCCESSFULLY", b.Alerts);
                // Ordered by component id, the ticked first component shows 1500 and the unticked
                // second still shows 0.
                Assert.Equal("1500|0", Convert.ToString(AdminBrowser.Sql("SELECT GROUP_CONCAT(SetRunHours ORDER BY ComponentRunningHoursId SEPARATOR '|') FROM EquipmentComponentRunningHours WHERE EquipmentMasterId = @p0", e.Id)));
            }
        }

        [Fact]
        public void EmailSmsAlert_SavesTheCodesForEmailAndSms()
        {
            // The first setup row's EmailSystem is saved here and written back in the finally
            // block, so the change below does not outlast the test.
            object saved = AdminBrowser.Sql("SELECT EmailSystem FROM App_ApplicationSetup ORDER BY ApplicationSetupId LIMIT 1");
            using (Equipment e = new Equipment())
            {
                try
                {
                    AdminBrowser.Sql("UPDATE App_ApplicationSetup SET EmailSystem = 0 ORDER BY ApplicationSetupId LIMIT 1");
                    // Alarm codes of type HC in id order; the first grid row (ctl02) holds
                    // codes[0] and the second (ctl03) codes[1].
                    string[] codes = AdminBrowser.Sql("SELECT GROUP_CONCAT(AlarmCodeLookUpId ORDER BY AlarmCodeLookUpId) FROM AlarmCodeLookUp WHERE EquipmentType = 'HC'").ToString().Split(',');
                    AdminBrowser b = new AdminBrowser();
                    b.OpenFound("EmailSmsAlert", e.Name);
                    // The email tick is posted together with the wizard's Next button, which moves
                    // to the SMS step.
                    b.Post("EmailSmsAlert", "", W + "GridEmailAlert$ctl02$chkAlarmCodeLookUpId", "on", W + "StepNavigationTemplateContainerID$btnStepNext", "SMS Alerts");
                    b.Post("EmailSmsAlert", T + "btnSave", W + "GridSMSAlert$ctl03$chkAlarmCodeLookUpId", "on");
                    Assert.Equal("DATA SAVED SUCCESSFULLY", b.Alerts);
                    // Ordered by AlarmType, E sorts before S; codes 4 and 5 would give "E4|S5".
                    Assert.Equal("E" + codes[0] + "|S" + codes[1], Convert.ToString(AdminBrowser.Sql("SELECT GROUP_CONCAT(CONCAT(AlarmType, AlarmCodeLookUpId) ORDER BY AlarmType SEPARATOR '|') " +
                        "FROM EquipmentAlarmConfig WHERE EquipmentMasterId = @p0", e.Id)));
                    b.OpenFound("EmailSmsAlert", e.Name);
                    // Reopening the equipment must show the saved email code ticked again.
                    Assert.Matches("name=\"" + Regex.Escape(W + "GridEmailAlert$ctl02$chkAlarmCodeLookUpId") + "\" checked=\"checked\"", b.Body);
                }
                finally
                {
                    AdminBrowser.Sql("UPDATE App_ApplicationSetup SET EmailSystem = @p0 ORDER BY ApplicationSetupId LIMIT 1", saved);
                }
            }
        }

        /// <summary>The restart requests (LSR) in the site's EquipmentWrite.xml.</summary>
        private static XmlNode[] LsrRequests(XmlDocument doc)
        {
            string strPath = SiteFixture.SitePath("XMLData", "EquipmentWrite.xml");
            // Loads into the caller's document, so the caller can remove nodes and save it; a
            // missing file is read as an empty NewDataSet.
            if (File.Exists(strPath)) doc.Load(strPath); else doc.LoadXml("<NewDataSet />");
            return doc.DocumentElement.ChildNodes.Cast<XmlNode>().Where(n => n["SettingParameterType"] != null && n["SettingParameterType"].InnerText == "LSR").ToArray();
        }

        /// <summary>Ticks the equipment's row of the list shown and saves with the password and a comment.</summary>
        private static void ChangeStatus(AdminBrowser b, Equipment e)
        {
            // Captures the chkRecordId checkbox name from the same table row as the equipment
            // name: the tempered dot stops the match at </tr>, so a box from another row cannot
            // pair with the name.
            Match row = Regex.Match(b.Body, "name=\"([^\"]*chkRecordId)\"[^>]*>(?:(?!</tr>).)*>" + Regex.Escape(e.Name) + "<", RegexOptions.Singleline);
            Assert.True(row.Success, e.Name + " is not listed");
            b.Post("EquipmentAction", "", row.Groups[1].Value, "on", C + "ucUserValidation$txtPassword", "Passw0rd1",
                C + "ucUserValidation$txtComments", "status", C + "ucUserValidation$btnContinue", "Save");
        }

        [Fact]
        public void AWrongPasswordAtTheSignature_CountsTowardsTheLock()
        {
            AdminBrowser b = new AdminBrowser();
            b.Open("EquipmentAction");
            b.Post("EquipmentAction", "", C + "ucUserValidation$txtPassword", "wrong", C + "ucUserValidation$txtComments", "status", C + "ucUserValidation$btnContinue", "Save");
            // Login names are stored encrypted, so the row is found by the encrypted form; a count
            // of exactly 1 holds only if the user had no failed attempts before this one.
            Assert.Equal("1", AdminBrowser.Sql("SELECT UserLockCount FROM App_UserMaster WHERE LoginName = @p0", clsCryptography.Encrypt(b.LoginName)).ToString());
        }

        [Fact]
        public void EquipmentAction_DeactivatesAndActivates_AndRefusesTheSeventeenth()
        {
            XmlDocument doc = new XmlDocument();
            // The count of restart requests before the test; new ones are taken to be those after
            // this index.
            int intRequests = LsrRequests(doc).Length;
            string strFiller = AdminBrowser.Unique("CF16 ");
            using (Equipment e = new Equipment())
            {
                try
                {
                    AdminBrowser b = new AdminBrowser();
                    b.Open("EquipmentAction");
                    // ucUserValidation.AccessRight: the user's save right leaves its Save button enabled.
                    Assert.Matches("<input(?![^>]*disabled)[^>]*btnContinue[^>]*>", b.Body);
                    ChangeStatus(b, e);
                    Assert.Equal("EQUIPMENT STATUS UPDATED SUCCESSFULLY", b.Alerts);
                    // The first change moves the new equipment from status 0 to 1.
                    Assert.Equal("1", e.Column("EquipmentStatus").ToString());
                    // Each status change is expected to queue exactly one LSR request in
                    // EquipmentWrite.xml.
                    Assert.Equal(intRequests + 1, LsrRequests(doc).Length);
                    // Posts radio value 1 so the list shows status-1 equipment, where ChangeStatus
                    // must find this row to change it back.
                    b.Post("EquipmentAction", C + "rdBtn$1", C + "rdBtn", "1");
                    ChangeStatus(b, e);
                    Assert.Equal("EQUIPMENT STATUS UPDATED SUCCESSFULLY", b.Alerts);
                    Assert.Equal("0", e.Column("EquipmentStatus").ToString());

                    // Sixteen active in the branch: the seventeenth is refused.
                    AdminBrowser.Sql("UPDATE EquipmentMaster SET EquipmentStatus = 1 WHERE EquipmentMasterId = @p0", e.Id);
                    long lngActive = Convert.ToInt64(AdminBrowser.Sql("SELECT COUNT(*) FROM EquipmentMaster WHERE BranchId = 1 AND EquipmentStatus = 0"));
                    // Adds filler rows until 16 have status 0: with 13 such rows, i runs 13, 14
                    // and 15, giving 3 fillers. With 16 or more, nothing is added.
                    for (long i = lngActive; i < 16; i++)
                        AdminBrowser.Sql("INSERT INTO EquipmentMaster (BranchId, EquipmentName, EquipmentType, EquipmentStatus) VALUES (1, @p0, 'HC', 0)", strFiller);
                    b.Post("EquipmentAction", C + "rdBtn$1", C + "rdBtn", "1");
                    ChangeStatus(b, e);
                    Assert.Equal("CAN NOT ACTIVE MORE THEN 16 EQUIPMENT", b.Alerts);
                    // The refused change leaves the equipment at status 1.
                    Assert.Equal("1", e.Column("EquipmentStatus").ToString());
                }
                finally
                {
                    // All fillers share one name, so a single delete removes them.
                    AdminBrowser.Sql("DELETE FROM EquipmentMaster WHERE EquipmentName = @p0", strFiller);
                    // Take the restart requests back, so that no local service restarts for a test.
                    XmlNode[] requests = LsrRequests(doc);
                    // Drops only the requests appended after the starting count; the file is
                    // rewritten only if any were added.
                    foreach (XmlNode node in requests.Skip(intRequests)) doc.DocumentElement.RemoveChild(node);
                    if (requests.Length > intRequests) doc.Save(SiteFixture.SitePath("XMLData", "EquipmentWrite.xml"));
                }
            }
        }

        [Fact]
        public void EquipmentDocument_IsUploadedListedAndDeleted()
        {
            using (Equipment e = new Equipment())
            {
                // The upload is stored as "<id>_logo.png" under UploadDocuments; the finally block
                // deletes it whether or not the page did.
                string strFile = SiteFixture.SitePath("UploadDocuments", e.Id + "_logo.png");
                try
                {
                    AdminBrowser b = new AdminBrowser();
                    b.OpenFound("EquipmentDocument", e.Name);
                    byte[] png = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mNk+M9QDwADhgGAWjR9awAAAABJRU5ErkJggg==");
                    b.PostFile("EquipmentDocument", "", W + "fuplLogosmall", png);
                    // The stored file must match the posted bytes exactly.
                    Assert.Equal(png, File.ReadAllBytes(strFile));
                    // The grid links to the stored file, with one or more slashes before its name,
                    // and shows it as logo.png.
                    Assert.Matches("UploadDocuments/+" + e.Id + "_logo.png\"[^>]*>logo.png<", b.Body);
                    // The delete link of the first grid row removes both the file and its row.
                    b.Post("EquipmentDocument", W + "grdViewUploadedFiles$ctl02$lnkDelete");
                    Assert.False(File.Exists(strFile));
                    Assert.DoesNotContain(">logo.png<", b.Body);
                }
                finally { File.Delete(strFile); }
            }
        }

        [Fact]
        public void DoorAccessUsers_AreSaved_AndQueuedAsTheLocalServiceReadsThem()
        {
            using (Equipment e = new Equipment("B"))
            using (WebServiceTests.SharedXmlFile file = new WebServiceTests.SharedXmlFile("EquipmentWrite.xml", "EquipmetWrite", "EquipmentMasterId", e.Id))
            {
                AdminBrowser b = new AdminBrowser();
                b.OpenFound("DoorAccessUsers", e.Name);
                // The door type stored as "B" shows as BIOMETRIC.
                Assert.Equal("BIOMETRIC", b.Value(W + "txtDoorAccessType"));
                // Picking 2 users gives the grid two rows, ctl02 and ctl03, which the save fills.
                b.Post("DoorAccessUsers", W + "ddlBioMetricUsers", W + "ddlBioMetricUsers", "2");
                b.Post("DoorAccessUsers", T + "btnSave", W + "grdBioMetric$ctl02$txtBioDoorAccessUsers", "ALICE", W + "grdBioMetric$ctl02$txtBioAccessCardNo", "101",
                    W + "grdBioMetric$ctl03$txtBioDoorAccessUsers", "BOB", W + "grdBioMetric$ctl03$txtBioAccessCardNo", "102", W + "txtBioMetricBannerText", "WELCOME",
                    W + "rdbDoorAccess", "1", W + "txtPassword", "Passw0rd1", W + "txtComments", "door users");
                Assert.Equal("RECORD UPDATED SUCCESSFULLY", b.Alerts);
                // Names and card numbers are stored as comma-terminated lists, each list keeping
                // the order of the grid rows.
                Assert.Equal("ALICE,BOB,|101,102,|WELCOME|1", Convert.ToString(e.Column("CONCAT_WS('|', EquipmentAccessUserName, EquipmentAccessUserCode, BiometricBannerText, DoorAccessUserNameDisplay)")));
                // clsPollEquipment.EquipmentWrite.vb: BIOBNR IP and banner, BIOUSR IP, name and card, BIOUND IP and option.
                DataTable rows = file.Rows();
                // Values of the pending rows of one parameter type, in the order the table holds
                // them.
                Func<string, string[]> values = type => rows.Select("SettingParameterType = '" + type + "' AND Status = 'PENDING'").Select(r => r["SettingParameterValue"].ToString()).ToArray();
                Assert.Equal(new[] { "127.0.0.1,WELCOME" }, values("BIOBNR"));
                Assert.Equal(new[] { "127.0.0.1,ALICE,101", "127.0.0.1,BOB,102" }, values("BIOUSR"));
                Assert.Equal(new[] { "127.0.0.1,1" }, values("BIOUND"));
            }
        }

        /// <summary>Print on the search step opens the PDF of the equipment the grid lists (the seeded chamber not found by the search).</summary>
        [Theory]
        [InlineData("ComponentSetHours")]
        [InlineData("EmailSmsAlert")]
        public void Print_OpensThePdfOfTheListedEquipment(string path)
        {
            using (Equipment e = new Equipment())
            {
                Browser browser = new Browser();
                // Searching by the unique name makes the grid list this equipment.
                string page = browser.PostBack(path, browser.Get(path), AdminBrowser.G + "btnSearch1", AdminBrowser.G + "txtSearch", e.Name);
                page = browser.PostBack(path, page, T + "btnPrint", AdminBrowser.G + "txtSearch", e.Name);
                // The report route is read from the window.open call the print response contains.
                browser.OpenReport(Regex.Match(page, "window.open\\('([^']*)'").Groups[1].Value);
                string text = browser.PdfText();
                Assert.Contains(e.Name, text);
                Assert.DoesNotContain("HUMIDITY CHAMBER 1", text);
            }
        }
    }
}
