using System;
using System.Linq;
using System.Text.RegularExpressions;
using Xunit;

namespace TalveNor.Tests
{
    /// <summary>Administrator pages (issue 10).</summary>
    public class AdministratorTests : IClassFixture<SiteFixture>
    {
        private const string C = AdminBrowser.C;

        private static string Selected(string body, string name)
        {
            return Regex.Match(body, "name=\"" + Regex.Escape(name) + "\"[^>]*>.*?<option selected=\"selected\" value=\"([^\"]*)\"", RegexOptions.Singleline).Groups[1].Value;
        }

        /// <summary>Saved settings come back on the page: password frequency, parity and baud rate (the selected items, not renamed ones).</summary>
        [Fact]
        public void ApplicationSetup_SavesAndShowsSettings()
        {
            string[] columns = { "PasswordFrequency", "Parity", "BaudRate", "BackupLocalPath", "BackupRemotePath", "HistoryRestoreDBPath", "BackupTime",
                "SynchRTCTime", "BioSynchRTCTime", "TestEmailTime", "TestSMSTime", "MovingMKTTime", "SMSSystem", "SMTPPassword" };
            object[] saved = columns.Select(c => AdminBrowser.Sql("SELECT " + c + " FROM App_ApplicationSetup ORDER BY ApplicationSetupId LIMIT 1")).ToArray();
            try
            {
                AdminBrowser b = new AdminBrowser();
                b.Open("ApplicationSetup");
                b.Post("ApplicationSetup", "", C + "txtPasswordChange", "77", C + "optParity", "E", C + "optBaudRate", "19200", C + "optBackupHours", "04", C + "btnSave", "Save");
                Assert.Contains("RECORDS ADDED / UPDATED SUCCESSFULLY", b.Alerts);
                Assert.Equal("77|E|19200|04", Convert.ToString(AdminBrowser.Sql("SELECT CONCAT_WS('|', PasswordFrequency, Parity, BaudRate, DATE_FORMAT(BackupTime, '%H')) FROM App_ApplicationSetup ORDER BY ApplicationSetupId LIMIT 1")));
                b.Open("ApplicationSetup");
                Assert.Equal("77", b.Value(C + "txtPasswordChange"));
                Assert.Equal("E", Selected(b.Body, C + "optParity"));
                Assert.Equal("19200", Selected(b.Body, C + "optBaudRate"));
                Assert.Equal("04", Selected(b.Body, C + "optBackupHours"));
                Assert.Contains(">None</option>", b.Body);
            }
            finally
            {
                AdminBrowser.Sql("UPDATE App_ApplicationSetup SET " + string.Join(", ", columns.Select((c, i) => c + " = @p" + i)) + " ORDER BY ApplicationSetupId LIMIT 1", saved);
            }
        }

        /// <summary>Test e-mail and SMS: the messages are queued in the logs for the server service (e-mail and SMS switched on first, as a user does).</summary>
        [Fact]
        public void ApplicationSetup_QueuesTestMailAndSms()
        {
            string strMail = AdminBrowser.Unique("t") + "@example.test", strMobile = "9" + DateTime.Now.Ticks.ToString().Substring(9);
            AdminBrowser b = new AdminBrowser();
            b.Open("ApplicationSetup");
            b.Post("ApplicationSetup", C + "optEmailStatus$0", C + "optEmailStatus", "0");
            b.Post("ApplicationSetup", "", C + "txtTestEmail", strMail, C + "imgbtnSendEmail.x", "3", C + "imgbtnSendEmail.y", "3");
            Assert.Contains("TEST MAIL SENT SUCCESSFULLY", b.Alerts);
            Assert.Equal(1L, Convert.ToInt64(AdminBrowser.Sql("SELECT COUNT(*) FROM EmailLog WHERE EmailToAddress = @p0 AND EmailStatus = 0", strMail)));
            b.Post("ApplicationSetup", C + "optSMSStatus$0", C + "optSMSStatus", "0");
            b.Post("ApplicationSetup", "", C + "txtTestMobileNumber", strMobile, C + "imgbtnSendSMSEmail.x", "3", C + "imgbtnSendSMSEmail.y", "3");
            Assert.Contains("TEST SMS SENT SUCCESSFULLY", b.Alerts);
            Assert.Equal(1L, Convert.ToInt64(AdminBrowser.Sql("SELECT COUNT(*) FROM SMSLog WHERE MobileNo = @p0", strMobile)));
        }
    }
}
