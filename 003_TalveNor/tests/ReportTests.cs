/*
 * Tests the audit reports through a signed-in Browser, which keeps the bytes and content type of
 * its most recent response. Body, PdfText and PdfPages therefore always read whatever the last Get
 * returned. A report test first seeds rows carrying a mark unique to its user, then posts the
 * report builder's Print for a date range. It reads the report page's name from the window.open
 * script in the reply, opens that page through its Display postback, and searches the text of the
 * PDF for the mark. Each postback is built from the page fetched just before it, because it needs
 * that page's hidden fields.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using iTextSharp.text.pdf;
using Xunit;

namespace TalveNor.Tests
{
    /// <summary>A signed-in browser of its own new user (pages and PDFs), shared by the report and data-log tests.</summary>
    public sealed class Browser
    {
        /// <summary>
        /// The name prefix of controls in the content placeholder, prepended to the field names the
        /// report forms post.
        /// </summary>
        public const string P = "ctl00$ContentPlaceHolder1$";
        private readonly CookieContainer cookies = new CookieContainer();
        /// <summary>
        /// "r" plus 8 hex characters. Tests also build their marks and user names from it.
        /// </summary>
        public readonly string Login = "r" + Guid.NewGuid().ToString("N").Substring(0, 8);
        public string ContentType;
        public byte[] Bytes;
        /// <summary>
        /// Decodes whatever Bytes holds, PDF bytes included. That lets a test search a PDF reply
        /// for file names as plain text.
        /// </summary>
        public string Body { get { return Encoding.UTF8.GetString(Bytes); } }

        public Browser()
        {
            // Login and password are stored encrypted. LastPasswordChange is set to NOW(); in the
            // sign-in tests, a null date sends the user to ChangePassword instead of Main.
            Sql("INSERT INTO App_UserMaster (CompanyId, UserGroupId, UserName, LoginName, LoginPassword, AccessibleCompanyId, LastPasswordChange) VALUES (1, 1, @p0, @p1, @p2, '1', NOW())",
                "@p0", "User " + Login, "@p1", clsCryptography.Encrypt(Login), "@p2", clsCryptography.Encrypt("Passw0rd1"));
            // Signing in is two postbacks: the login button, then the tick of the login timer,
            // posted from the page the first reply returned.
            PostBack("Login", Get("Login"), "", "ucLogin$txtLoginName", Login, "ucLogin$txtPassword", "Passw0rd1", "ucLogin$btnLogin", "Log in");
            PostBack("Login", Body, "ucLogin$tmrLogin", "ucLogin$txtLoginName", Login, "ucLogin$txtPassword", "Passw0rd1");
        }

        public static DataTable Sql(string sql, params object[] nameValues)
        {
            List<SqlParameter> parameters = new List<SqlParameter>();
            // Arguments alternate name, value, name, value. For example, ("@m", mark, "@u", login)
            // becomes two parameters; an odd count runs past the end of the array.
            for (int i = 0; i < nameValues.Length; i += 2) parameters.Add(new SqlParameter((string)nameValues[i], nameValues[i + 1]));
            DataSet ds = new CALVIVIO_DataLayer().GetDataSetSql(sql, parameters.ToArray());
            // Gives null when the data set comes back with no tables.
            return ds.Tables.Count > 0 ? ds.Tables[0] : null;
        }

        public string Get(string path, IDictionary<string, string> form = null)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(SiteFixture.BaseUrl + path);
            request.CookieContainer = cookies;
            // Three minutes, measured in milliseconds.
            request.Timeout = 180000;
            using (HttpWebResponse response = SiteFixture.Respond(request, form))
            using (MemoryStream memory = new MemoryStream())
            {
                // Copies the whole body before the response is disposed. ContentType and Bytes are
                // replaced on every call, including error statuses, which Respond returns rather
                // than throws.
                response.GetResponseStream().CopyTo(memory);
                ContentType = response.ContentType;
                Bytes = memory.ToArray();
            }
            return Body;
        }

        /// <summary>A postback of the page (its hidden fields, the event target, the fields given).</summary>
        public string PostBack(string path, string page, string target, params string[] fields)
        {
            return Get(path, SiteFixture.PostBackForm(page, target, fields));
        }

        /// <summary>A report page as its markup opens it: the page, then its display button posted back.</summary>
        public void OpenReport(string report)
        {
            // The display button is posted as the clicked field, with an empty event target.
            PostBack(report, Get(report), "", "btnDisplayReport", "Display");
        }

        /// <summary>The text drawn on the pages of the PDF just received.</summary>
        public string PdfText()
        {
            return string.Concat(PdfPages());
        }

        /// <summary>The text drawn on each page of the PDF just received.</summary>
        public string[] PdfPages()
        {
            Assert.Equal("application/pdf", ContentType);
            Assert.Equal("%PDF", Encoding.ASCII.GetString(Bytes, 0, 4));
            // TrimEnd allows trailing whitespace after the final %%EOF marker.
            Assert.EndsWith("%%EOF", Encoding.ASCII.GetString(Bytes).TrimEnd()); // nothing of the page after the PDF
            PdfReader reader = new PdfReader(Bytes);
            // PdfReader numbers pages from 1. Each page's raw content stream is decoded as
            // Windows-1252, so a search finds only text written literally in that stream.
            return Enumerable.Range(1, reader.NumberOfPages).Select(i => Encoding.GetEncoding(1252).GetString(reader.GetPageContent(i))).ToArray();
        }
    }

    /// <summary>The audit reports: the report builder's print for each book type and the PDF page it opens.</summary>
    public class ReportTests : IClassFixture<SiteFixture>
    {
        public ReportTests(SiteFixture site) { }

        /// <summary>
        /// Fetches the builder page, then posts Print with the format and the dates in dd-MM-yyyy
        /// form, from 00:00 on the first day to 23:59 on the last. Extra fields are appended last
        /// and PostBackForm assigns in order, so any of them can override a default.
        /// </summary>
        private static string Print(Browser browser, string route, string format, DateTime from, DateTime to, params string[] fields)
        {
            string page = browser.Get(route);
            List<string> form = new List<string> { Browser.P + "ddlFormats", format, Browser.P + "txtFromDate", from.ToString("dd-MM-yyyy"),
                Browser.P + "ddlFromHours", "00", Browser.P + "ddlFromMins", "00", Browser.P + "txtTodate", to.ToString("dd-MM-yyyy"),
                Browser.P + "ddlToHrs", "23", Browser.P + "ddlToMins", "59", Browser.P + "btnPrint", "Print" };
            return browser.PostBack(route, page, "", form.Concat(fields).ToArray());
        }

        /// <summary>
        /// Each case gives the builder's route, the book type that picks the seeding below, and the
        /// value posted to ddlFormats.
        /// </summary>
        [Theory]
        [InlineData("UserAuditTrail", "UAT", "U")]
        [InlineData("CombinedAuditTrail", "CAT", "D")]
        [InlineData("EquipmentAuditTrail", "EAT", "E")]
        [InlineData("EmailAuditTrail", "EMAT", "D")]
        [InlineData("SMSAuditTrail", "SMSAT", "D")]
        [InlineData("AlarmAuditTrail", "AAT", "D")]
        [InlineData("AlarmTrend", "ATR", "D")]
        [InlineData("ReviewedApprovedAuditTrail", "RAAT", "0")]
        public void EachBookTypesPrint_GivesAPdf_WithTheRowsOfItsFilter(string route, string bookType, string format)
        {
            Browser browser = new Browser();
            // The mark is unique to this user, so a match can only come from rows this test
            // seeded. The expected text defaults to the mark.
            string mark = "M" + browser.Login, expected = mark;
            string[] absent = new string[0];
            List<string> fields = new List<string>();
            switch (bookType)
            {
                // These two reports are filtered by the user name typed, and the PDF is expected
                // to show the login.
                case "UAT": case "CAT": fields.AddRange(new[] { Browser.P + "txtUserName", browser.Login }); expected = browser.Login; break;
                case "EAT": Browser.Sql("INSERT INTO EquipmentMasterAuditTrail (EquipmentMasterId, EquipmentName, Parameter, ParameterOldValue, ParameterNewValue, UserName) VALUES (1, 'HUMIDITY CHAMBER 1', @m, '1', '2', @u)", "@m", mark, "@u", browser.Login); break;
                case "EMAT": // the mail of the subject and the address typed, not those of only one of them
                    // Three mails: A matches both the subject and the address, B only the address,
                    // C only the subject. A must be printed, while B's subject and "mark: C" must
                    // be absent.
                    Browser.Sql("INSERT INTO EmailLog (EquipmentMasterId, EmailSubject, EmailMessage, EmailToAddress) VALUES (1, @m, 'A', @a), (1, @n, 'B', @a), (1, @m, 'C', @b)",
                        "@m", mark, "@n", "N" + browser.Login, "@a", browser.Login + "@a.b", "@b", browser.Login + "@c.d");
                    fields.AddRange(new[] { Browser.P + "txtEmailSubject", mark, Browser.P + "txtEmailAddress", browser.Login + "@a.b" });
                    expected = mark + ": A"; absent = new[] { "N" + browser.Login, mark + ": C" }; break;
                case "SMSAT": Browser.Sql("INSERT INTO SMSLog (EquipmentMasterId, MobileNo, SMSMessage) VALUES (1, '1234', @m)", "@m", mark); break;
                case "AAT": case "ATR":
                    Browser.Sql("INSERT INTO EquipmentMasterAlarmAuditTrail (EquipmentMasterId, EquipmentName, AlarmLogDateTime, AlarmEvent, AlarmType) VALUES (1, 'HUMIDITY CHAMBER 1', NOW(), @m, 'A')", "@m", mark);
                    break;
                case "RAAT": Browser.Sql("INSERT INTO EquipmentMasterLogReview (EquipmentMasterId, FromDateTime, ToDateTime, ReviewType, UserName) VALUES (1, NOW(), NOW(), 'R', @m)", "@m", mark); break;
            }
            string page = Print(browser, route, format, DateTime.Today.AddDays(-1), DateTime.Today, fields.ToArray());
            // Takes the page name from window.open('Name'). It is empty when the script is
            // missing, which the next assert rejects.
            string report = Regex.Match(page, "window.open\\('(\\w+)'\\)").Groups[1].Value;
            Assert.NotEqual("", report);
            browser.OpenReport(report);
            // The body is the failure message, so a failing run shows what came back instead of a
            // PDF.
            Assert.True(browser.ContentType == "application/pdf", browser.Body);
            string text = browser.PdfText();
            if (bookType == "ATR") // the trend is a chart: its image is drawn into ~/Image
                Assert.Contains(Directory.GetFiles(SiteFixture.SitePath("Image"), "imgAlarm*.png"), f => File.GetLastWriteTime(f) > DateTime.Now.AddMinutes(-1));
            else
                Assert.True(text.Contains(expected) && !absent.Any(text.Contains), text);
            if (bookType == "RAAT") // opened again, it is still the reviewed trail
            {
                browser.OpenReport(report);
                Assert.Contains(expected, browser.PdfText());
            }
        }

        [Fact]
        public void AlarmAuditTrailUserWise_ListsEachAcknowledgedAlarmUnderItsUserAlone()
        {
            Browser browser = new Browser();
            string[] users = { "U1" + browser.Login, "U2" + browser.Login, null }; // the last alarm nobody acknowledged
            // AcknowledgeStatus is true exactly when a user is given. A null user is stored as
            // DBNull.
            for (int i = 0; i < users.Length; i++)
                Browser.Sql("INSERT INTO EquipmentMasterAlarmAuditTrail (EquipmentMasterId, EquipmentName, AlarmLogDateTime, AlarmEvent, AlarmType, AcknowledgeStatus, AckUserId) VALUES (1, 'HUMIDITY CHAMBER 1', NOW(), @e, 'A', @u IS NOT NULL, @u)",
                    "@e", "E" + i + browser.Login, "@u", (object)users[i] ?? DBNull.Value);
            string page = Print(browser, "AlarmAuditTrail", "U", DateTime.Today.AddDays(-1), DateTime.Today);
            Assert.Contains("window.open('AlarmAuditTrailPdfReport')", page);
            browser.OpenReport("AlarmAuditTrailPdfReport");
            string[] pages = browser.PdfPages();
            for (int i = 0; i < users.Length; i++)
            {
                // Exactly one PDF page must hold each alarm's event text.
                string alarmPage = Assert.Single(pages, p => p.Contains("E" + i + browser.Login));
                // On that page, only the alarm's own user may appear as "Login Name : ...". For
                // the third alarm, users[i] is null, so neither named user may appear. For
                // example, at i = 0 the page must contain U1 and must not contain U2.
                Assert.True(users.All(u => u == null || alarmPage.Contains("Login Name : " + u) == (u == users[i])), alarmPage);
            }
        }

        [Fact]
        public void AnEmptyRange_ShowsTheNoDataImage()
        {
            Browser browser = new Browser();
            // A two-day range in 2001, which the test expects to hold no rows.
            Print(browser, "AlarmTrend", "D", new DateTime(2001, 1, 1), new DateTime(2001, 1, 2));
            browser.OpenReport("AlarmLogTrendPdfReport");
            Assert.Contains("NoData.png", browser.Body);
            Assert.DoesNotContain("Session.png", browser.Body);
        }

        [Fact]
        public void ARangeOverAYear_IsRefused()
        {
            Browser browser = new Browser();
            // 400 days back from today exceeds a year, so the page must show the alert and open no
            // report.
            string page = Print(browser, "UserAuditTrail", "D", DateTime.Today.AddDays(-400), DateTime.Today);
            Assert.Contains("bootbox.alert('Invalid Date Range...')", page);
            Assert.DoesNotContain("window.open", page);
        }
    }
}
