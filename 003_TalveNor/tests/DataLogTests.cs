/*
 * Tests the data-log pages by storing three readings for a throwaway chamber and reading the PDFs,
 * graph image and review states the pages produce. Choose opens a route with the equipment
 * selected. Press posts the filter form with one button, and PrintPdf presses Print and returns
 * the PDF text it opens, with the page that followed through its out parameter. Review and
 * approval are posted on that returned page, so each save follows a print in the tests. Statuses
 * reads the stored rows' review state (0, then 1 after review, 2 after approval) in time order.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using Xunit;

namespace TalveNor.Tests
{
    /// <summary>
    /// The data-log pages (DataLog for each book type and the PDFs it opens): the log rows of an
    /// equipment of the branch of their own, stored through the web service.
    /// </summary>
    public class DataLogTests : IClassFixture<SiteFixture>
    {
        public DataLogTests(SiteFixture site) { }

        /// <summary>
        /// Yesterday, worked out once per run; both the stored readings and the posted range use
        /// it.
        /// </summary>
        private static readonly DateTime Day = DateTime.Today.AddDays(-1);

        /// <summary>
        /// A temperature/humidity chamber of branch 1 (controller version 401: the critical limits
        /// are marked) with three readings on Day at 10:00, 10:05 and 10:10, the second one above
        /// its temperature's upper critical limit; removed with its logs and their history.
        /// </summary>
        private sealed class Equipment : IDisposable
        {
            public readonly string Id;

            public Equipment()
            {
                string name = "DL TEST " + Guid.NewGuid().ToString("N").Substring(0, 8);
                Browser.Sql("INSERT INTO EquipmentMaster (BranchId, EquipmentName, EquipmentId, EquipmentType, CompanyCode, ActiveChannel, Version) VALUES (1, @n, '127.0.0.1', 'HC', 'DLTEST', 2, 401)", "@n", name);
                Id = Browser.Sql("SELECT EquipmentMasterId FROM EquipmentMaster WHERE EquipmentName = @n", "@n", name).Rows[0][0].ToString();
                Browser.Sql("INSERT INTO EquipmentMasterParameter (EquipmentMasterId, ParameterOrder, ParameterName, ParameterType, ParameterColorCode) VALUES (@Id, 1, 'TEMPERATURE', 'T', '#FF0000'), (@Id, 2, 'HUMIDITY', 'H', '#0000FF')", "@Id", Id);
                // Temperature limits are 22/23 below and 27/28 above: 25.1 and 24.9 lie inside,
                // and 29.7 lies beyond the upper-upper 28. Humidity 55.3 sits within 50 to 60.
                string rows = string.Concat(new[] { "10:00|25.1", "10:05|29.7", "10:10|24.9" }.Select(r => "<DataLog><LogDateTime>" + Day.ToString("yyyy/MM/dd ") + r.Split('|')[0]
                    + "</LogDateTime><SensorValue1>" + r.Split('|')[1] + "</SensorValue1><SensorValue2>55.3</SensorValue2><SensorType1>T</SensorType1><SensorType2>H</SensorType2>"
                    + "<SensorSetValue1>25.0</SensorSetValue1><SensorSetValue2>55.0</SensorSetValue2><SensorLowerLowerValue1>22.0</SensorLowerLowerValue1><SensorLowerValue1>23.0</SensorLowerValue1>"
                    + "<SensorUpperValue1>27.0</SensorUpperValue1><SensorUpperUpperValue1>28.0</SensorUpperUpperValue1><SensorLowerLowerValue2>45.0</SensorLowerLowerValue2>"
                    + "<SensorLowerValue2>50.0</SensorLowerValue2><SensorUpperValue2>60.0</SensorUpperValue2><SensorUpperUpperValue2>65.0</SensorUpperUpperValue2></DataLog>"));
                WebServiceTests.CallString("InsertDataLog", "EquipmentMasterId", Id, "XmlData", "<DataLog>" + rows + "</DataLog>");
            }

            public int[] Statuses()
            {
                // Ordered by log time, so the three entries stand for 10:00, 10:05 and 10:10.
                return Browser.Sql("SELECT ReviewedApprovedStatus FROM EquipmentMasterLog WHERE EquipmentMasterId = @Id ORDER BY LogDateTime", "@Id", Id)
                    .Rows.Cast<System.Data.DataRow>().Select(r => Convert.ToInt32(r[0])).ToArray();
            }

            public void Dispose()
            {
                // Review rows and parameters are deleted before the logs and the equipment they
                // refer to.
                foreach (string table in new[] { "EquipmentMasterLogReview", "EquipmentMasterParameter", "EquipmentMasterLog", "EquipmentMaster" })
                    Browser.Sql("DELETE FROM " + table + " WHERE EquipmentMasterId = @Id", "@Id", Id);
            }
        }

        /// <summary>The page of a book type with the equipment chosen (which fills the range of a review or an approval).</summary>
        private static string Choose(Browser browser, string route, Equipment equipment)
        {
            // Posting with ddlEquipment as the event target fills the page for the chosen
            // equipment.
            return browser.PostBack(route, browser.Get(route), Browser.P + "ddlEquipment", Browser.P + "ddlEquipment", equipment.Id);
        }

        /// <summary>The range of Day (or the one the page holds), all readings, both parameters; a button of the page.</summary>
        private static string Press(Browser browser, string route, string page, string button, params string[] fields)
        {
            string[] range = { Browser.P + "txtFromDate", Day.ToString("dd-MM-yyyy"), Browser.P + "ddlFromHours", "00", Browser.P + "ddlFromMins", "00",
                Browser.P + "txtTodate", Day.ToString("dd-MM-yyyy"), Browser.P + "ddlToHrs", "23", Browser.P + "ddlToMins", "59" };
            // The pressed button is posted with its own name as the caption value.
            string[] form = { Browser.P + "ddlDuration", "0", Browser.P + "ddlParameterType", "2", Browser.P + "ddlReportType", "0", Browser.P + button, button };
            // Only View routes are sent Day's range; Review and Approve pages keep the range
            // Choose filled in. Extra fields, such as a password, go last.
            return browser.PostBack(route, page, "", (route.StartsWith("View") ? range : new string[0]).Concat(form).Concat(fields).ToArray());
        }

        /// <summary>Prints the page's range and reads the PDF page it opens.</summary>
        private static string PrintPdf(Browser browser, string route, string page, out string after)
        {
            after = Press(browser, route, page, "btnPrint");
            // The report route is the single-word argument of window.open; an empty match fails
            // with the page as the message.
            string report = Regex.Match(after, "window.open\\('(\\w+)'\\)").Groups[1].Value;
            Assert.True(report != "", after);
            browser.OpenReport(report);
            // If the report is not a PDF, the body is shown as the failure message.
            Assert.True(browser.ContentType == "application/pdf", browser.Body);
            return browser.PdfText();
        }

        [Fact]
        public void ViewingARange_GivesAPdfWithItsRows_TheCriticalOnesMarked()
        {
            using (Equipment equipment = new Equipment())
            {
                Browser browser = new Browser();
                string after;
                string text = PrintPdf(browser, "ViewDataLog", Choose(browser, "ViewDataLog", equipment), out after);
                foreach (string value in new[] { "(25.10)", "(24.90)", "(55.30)" })
                    Assert.Contains(value, text);
                // beyond its critical limit: bold and underlined (a line drawn before it)
                Assert.Matches("0.5 w\\n[\\d. ]+ m\\n[\\d. ]+ l\\nS[^()]*\\(29.70\\)Tj", text);
            }
        }

        [Fact]
        public void TheWebGraph_IsDrawnIntoAnImage()
        {
            using (Equipment equipment = new Equipment())
            {
                Browser browser = new Browser();
                string page = Press(browser, "ViewDataLog", Choose(browser, "ViewDataLog", equipment), "btnGraph");
                // The image path may use forward or backslashes and any leading ./ prefix; the
                // backslashes are turned into slashes for the request.
                string image = Regex.Match(page, "src=\"[./\\\\]*(GraphImages[/\\\\]WebImage[\\w]+\\.png)\"").Groups[1].Value;
                Assert.True(image != "", page);
                browser.Get(image.Replace('\\', '/'));
                Assert.Equal("image/png", browser.ContentType);
                // The body must begin with the PNG signature bytes.
                Assert.Equal(new byte[] { 0x89, (byte)'P', (byte)'N', (byte)'G' }, browser.Bytes.Take(4).ToArray());
            }
        }

        [Fact]
        public void AReviewedRangeApproved_ShowsItsReviewerThenBothSignaturesInTheApprovedPdf()
        {
            using (Equipment equipment = new Equipment())
            {
                // Separate browsers, so review and approval are signed under two logins, and both
                // names are expected in the approved PDF.
                Browser reviewer = new Browser(), approver = new Browser();
                string after;
                PrintPdf(reviewer, "ReviewDataLog", Choose(reviewer, "ReviewDataLog", equipment), out after);
                Press(reviewer, "ReviewDataLog", after, "btnSave", Browser.P + "txtPassword", "Passw0rd1", Browser.P + "txtComments", "checked");
                // The review save marks all three readings of the range as 1.
                Assert.Equal(new[] { 1, 1, 1 }, equipment.Statuses());
                Assert.Contains("(" + reviewer.Login + ")", PrintPdf(reviewer, "ViewReviewedDataLog", Choose(reviewer, "ViewReviewedDataLog", equipment), out after));

                PrintPdf(approver, "ApproveDataLog", Choose(approver, "ApproveDataLog", equipment), out after);
                Press(approver, "ApproveDataLog", after, "btnSave", Browser.P + "txtPassword", "Passw0rd1", Browser.P + "txtComments", "approved");
                // Approval moves all three readings to 2.
                Assert.Equal(new[] { 2, 2, 2 }, equipment.Statuses());

                string text = PrintPdf(approver, "ViewApprovedDataLog", Choose(approver, "ViewApprovedDataLog", equipment), out after);
                Assert.Contains("(" + reviewer.Login + ")", text);
                Assert.Contains("(" + approver.Login + ")", text);
            }
        }

        [Fact]
        public void AWrongPassword_IsRefused()
        {
            using (Equipment equipment = new Equipment())
            {
                Browser browser = new Browser();
                string after;
                PrintPdf(browser, "ReviewDataLog", Choose(browser, "ReviewDataLog", equipment), out after);
                string page = Press(browser, "ReviewDataLog", after, "btnSave", Browser.P + "txtPassword", "wrong", Browser.P + "txtComments", "checked");
                Assert.Contains("bootbox.alert('INVALID LOGIN PASSWORD')", page);
                // The refused review must leave every reading at 0.
                Assert.Equal(new[] { 0, 0, 0 }, equipment.Statuses());
            }
        }
    }
}
