/*
 * Tests the alarm-log and MKT analysis pages end to end: readings and alarms go in through the web
 * service, a Browser drives the pages with form postbacks, and results are checked in the database
 * and in the PDF text the pages open. StoreAlarm stores an alarm for equipment 1 under a per-login
 * event text and returns its row id. Fields and Listed post a filter that covers that alarm, and
 * each test then posts a button on the listed page. The MKT test works out the expected mean
 * kinetic temperature from the daily means and looks for it in the report.
 */
using System;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using Xunit;

namespace TalveNor.Tests
{
    /// <summary>The alarm-log page (acknowledgement, print, trend) and MKT analysis, as a new user signed in meets them.</summary>
    public class AlarmLogTests : IClassFixture<SiteFixture>
    {
        public AlarmLogTests(SiteFixture site) { }

        private const string P = Browser.P;

        /// <summary>An alarm of the seed chamber stored through the web service, now; its id.</summary>
        private static long StoreAlarm(string alarmEvent)
        {
            // The alarm is stamped one minute ago, so it falls inside the range Fields posts
            // (yesterday 00:00 to today 23:59) even just after midnight.
            string xml = "<AlarmLog><AlarmLog><EquipmentMasterId>1</EquipmentMasterId><EquipmentName>HUMIDITY CHAMBER 1</EquipmentName>"
                + "<AlarmLogDateTime>" + DateTime.Now.AddMinutes(-1).ToString("yyyy-MM-dd HH:mm") + "</AlarmLogDateTime><AlarmEvent>" + alarmEvent
                + "</AlarmEvent><AlarmCode>1</AlarmCode><ParameterNo>1</ParameterNo><AlarmType>A</AlarmType><TSV>25.0</TSV><TPV>30.0</TPV><HSV>55.0</HSV><HPV>55.0</HPV></AlarmLog></AlarmLog>";
            // InsertAlarmLog answers "1" when it stores the record; any other answer fails the
            // test before the lookup below.
            Assert.Equal("1", WebServiceTests.CallString("InsertAlarmLog", "EquipmentMasterId", "1", "XmlData", xml));
            // The event text carries the browser's login, so this query matches only this test's
            // alarm; Rows[0] throws if the insert stored nothing.
            return Convert.ToInt64(Browser.Sql("SELECT EquipmentMasterAlarmAuditTrailId FROM EquipmentMasterAlarmAuditTrail WHERE AlarmEvent = @e", "@e", alarmEvent).Rows[0][0]);
        }

        /// <summary>The alarm-log page's fields: the seed chamber, all types, yesterday 00:00 to today 23:59, and those given.</summary>
        private static string[] Fields(params string[] more)
        {
            // Pairs of control name and value; more adds further pairs, such as a button and its
            // caption, after the filter.
            return new[] { P + "ddlEquipment", "1", P + "ddlAlarmType", "0", P + "txtFromDate", DateTime.Today.AddDays(-1).ToString("dd-MM-yyyy"),
                P + "ddlFromHours", "00", P + "ddlFromMins", "00", P + "txtTodate", DateTime.Today.ToString("dd-MM-yyyy"),
                P + "ddlToHrs", "23", P + "ddlToMins", "59" }.Concat(more).ToArray();
        }

        private static string Listed(Browser browser)
        {
            // Posts the filter with ddlEquipment as the event target, giving the page that lists
            // the chamber's alarms in the range.
            return browser.PostBack("AlarmLog", browser.Get("AlarmLog"), P + "ddlEquipment", Fields());
        }

        [Fact]
        public void AnAlarm_IsAcknowledgedWithTheUsersPassword_AndRefusedWithAWrongOne()
        {
            Browser browser = new Browser();
            long id = StoreAlarm("ACK " + browser.Login);
            string page = Listed(browser);
            // Singleline lets the lazy match run across lines from the cell holding the id to the
            // first chkRecordId checkbox after it, which is taken as that row's box.
            string box = Regex.Match(page, "<td>" + id + "</td>.*?name=\"([^\"]*chkRecordId)\"", RegexOptions.Singleline).Groups[1].Value;
            Assert.NotEqual("", box);

            // Ticking the box with a wrong password must leave AcknowledgeStatus at 0.
            page = browser.PostBack("AlarmLog", page, "", Fields(box, "on", P + "txtPassword", "wrong", P + "txtComments", "checked", P + "btnAck", "Acknowledge"));
            Assert.Contains("INVALID LOGIN PASSWORD", page);
            Assert.Equal(0, Convert.ToInt32(Browser.Sql("SELECT AcknowledgeStatus FROM EquipmentMasterAlarmAuditTrail WHERE EquipmentMasterAlarmAuditTrailId = @id", "@id", id).Rows[0][0]));

            // The right password is posted on the page returned by the refused attempt, so both
            // attempts act on the same listed row.
            page = browser.PostBack("AlarmLog", page, "", Fields(box, "on", P + "txtPassword", "Passw0rd1", P + "txtComments", "checked", P + "btnAck", "Acknowledge"));
            Assert.Contains("ALARM ACKNOWLEDGED SUCCESSFULLY", page);
            DataRow row = Browser.Sql("SELECT AcknowledgeStatus, AckUserId, AckComments FROM EquipmentMasterAlarmAuditTrail WHERE EquipmentMasterAlarmAuditTrailId = @id", "@id", id).Rows[0];
            Assert.Equal(1, Convert.ToInt32(row["AcknowledgeStatus"]));
            Assert.Equal(browser.Login, row["AckUserId"]);
            Assert.Equal("checked", row["AckComments"]);
        }

        [Fact]
        public void TheAlarmLog_AndItsTrend_PrintFromThePage()
        {
            Browser browser = new Browser();
            string alarmEvent = "PRINT " + browser.Login;
            StoreAlarm(alarmEvent);
            string page = Listed(browser);

            Assert.Contains("window.open('AlarmLogPdfReport')", browser.PostBack("AlarmLog", page, "", Fields(P + "btnPrint", "Print")));
            browser.OpenReport("AlarmLogPdfReport");
            Assert.Contains(alarmEvent, browser.PdfText());

            // The trend report reads the ATR keys the page sets: its name heads the PDF.
            Assert.Contains("window.open('AlarmLogTrendPdfReport')", browser.PostBack("AlarmLog", page, "", Fields(P + "btnTrendReport", "Trend")));
            browser.OpenReport("AlarmLogTrendPdfReport");
            Assert.Contains("Alarm AuditTrail Trend Report", browser.PdfText());
        }

        [Fact]
        public void AnMKTReport_GivesTheMeanKineticTemperatureOfTheStoredReadings()
        {
            // Three days of the seed chamber (sensor 1 temperature, 2 humidity): daily means 25, 35 and 22.5.
            string[][] readings = { new[] { "2003/03/10 10:00", "20.0" }, new[] { "2003/03/10 11:00", "30.0" }, new[] { "2003/03/11 10:00", "35.0" },
                new[] { "2003/03/12 10:00", "22.4" }, new[] { "2003/03/12 11:00", "22.6" } };
            string xml = "<DataLog>" + string.Concat(readings.Select(r => "<DataLog><EquipmentMasterId>1</EquipmentMasterId><LogDateTime>" + r[0]
                + "</LogDateTime><SensorValue1>" + r[1] + "</SensorValue1><SensorType1>T</SensorType1><SensorValue2>90.0</SensorValue2><SensorType2>H</SensorType2></DataLog>")) + "</DataLog>";
            WebServiceTests.CallString("InsertDataLog", "EquipmentMasterId", "1", "XmlData", xml);

            double[] means = { 25, 35, 22.5 };
            // Converts each daily mean to kelvin with +273 and uses 10000 as the activation-energy
            // term: 298, 308 and 295.5 K give about 29.09, above the plain average because the
            // exponential weights the warmest day most.
            double mkt = 10000 / -Math.Log(means.Average(t => Math.Exp(-10000 / (t + 273)))) - 273;
            // Rounded to two places, with halves away from zero, in the current culture so the
            // string matches the number printed in the PDF.
            string expected = Math.Round(mkt, 2, MidpointRounding.AwayFromZero).ToString(CultureInfo.CurrentCulture);

            Browser browser = new Browser();
            string[] fields = { P + "ddlEquipment", "1", P + "ddlAction", "D", P + "txtFromDate", "10-03-2003", P + "ddlFromHours", "00", P + "ddlFromMins", "00",
                P + "txtTodate", "12-03-2003", P + "ddlToHrs", "23", P + "ddlToMins", "59" };
            string page = browser.PostBack("MKTAnalysis", browser.Get("MKTAnalysis"), P + "ddlEquipment", fields);
            // Takes the value of the first option in lstMkt, which must be labelled TEMPERATURE;
            // an empty match means no such option was listed.
            string temperature = Regex.Match(page, "name=\"ctl00\\$ContentPlaceHolder1\\$lstMkt\\$0\" value=\"(\\w+)\" /><label[^>]*>TEMPERATURE").Groups[1].Value;
            Assert.NotEqual("", temperature);
            page = browser.PostBack("MKTAnalysis", page, "", fields.Concat(new[] { P + "lstMkt$0", temperature, P + "btnReport", "Report" }).ToArray());
            Assert.Contains("window.open('MKTAnalysisPdfReport')", page);
            browser.OpenReport("MKTAnalysisPdfReport");
            string text = browser.PdfText();
            // PDF text operators hold strings in parentheses, so the value is searched as
            // "(value)" to match a whole printed number.
            Assert.True(text.Contains("(" + expected + ")"), expected + " not in " + text);
            Assert.Contains("(27.5)", text); // the average of the daily means
        }
    }
}
