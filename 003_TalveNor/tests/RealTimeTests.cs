/*
 * Exercises the real-time pages end to end. Each test builds one or two throwaway chambers in the
 * database and writes their files through the WriteToXML web call. It then opens the page and
 * posts its controls back in a new AdminBrowser, checking the markup that comes back. The Chamber
 * constructor inserts the equipment row first, because the parameter and running-hours inserts
 * need the EquipmentMasterId it generates. Write, WriteValues and Dispose all key on that Id. Each
 * using block ties a chamber's rows and files to the one test that made it.
 */
using System;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;
using Xunit;

namespace TalveNor.Tests
{
    /// <summary>
    /// Real-time pages: each test makes its own chamber in branch 1 and writes its files
    /// through the web service as the services do.
    /// </summary>
    public class RealTimeTests : IClassFixture<SiteFixture>
    {
        private const string C = AdminBrowser.C;

        /// <summary>A chamber of branch 1 with its two channels and running-hours components; removed with its files.</summary>
        private sealed class Chamber : IDisposable
        {
            /// <summary>
            /// The constructor finds the new row's id by selecting on this name, so the name must
            /// not match any other EquipmentMaster row.
            /// </summary>
            public readonly string Name = AdminBrowser.Unique("RT ");
            public readonly string Id;

            public Chamber()
            {
                // The set values are 25 and 55, with limits of 23 to 27 and 50 to 60. The summary
                // test relies on these limits: 25.4 and 55.6 fall inside them, while 29.7 is above
                // the upper temperature limit of 27.
                AdminBrowser.Sql("INSERT INTO EquipmentMaster (BranchId, EquipmentName, EquipmentId, EquipmentType, CompanyCode, ActiveChannel, TempratureSetValue, " +
                    "TempratureLowerLimit, TempratureUpperLimit, HumiditySetValue, HumidityLowerLimit, HumidityUpperLimit) VALUES (1, @p0, '127.0.0.9', 'HC', 'RT', 2, 25, 23, 27, 55, 50, 60)", Name);
                // The generated id is kept as a string, because it goes both into SQL parameters
                // and into file names such as "<Id>_REALTIME.xml".
                Id = AdminBrowser.Sql("SELECT EquipmentMasterId FROM EquipmentMaster WHERE EquipmentName = @p0", Name).ToString();
                // ParameterOrder 1 is temperature and 2 is humidity. WriteValues sorts by this
                // order, so its first id is temperature and its second is humidity.
                AdminBrowser.Sql("INSERT INTO EquipmentMasterParameter (EquipmentMasterId, ParameterOrder, ParameterName, ParameterType, ParameterUnit, ParameterAxis) " +
                    "VALUES (@p0, 1, 'TEMPERATURE', 'T', 'DEG C', 0), (@p0, 2, 'HUMIDITY', 'H', '%RH', 1)", Id);
                // Component ids 1 and 2 are the same ids the running-hours file writes in the
                // reset test, so each file row matches a linked component.
                AdminBrowser.Sql("INSERT INTO EquipmentComponentRunningHours (EquipmentMasterId, ComponentRunningHoursId) VALUES (@p0, 1), (@p0, 2)", Id);
            }

            /// <summary>A file of the kind (REALTIME, IOSTATUS, RUNNINGHOURS) through WriteToXML: rows of the columns and their values, values encrypted.</summary>
            public void Write(string strType, string[] columns, params string[][] rows)
            {
                // The table has the EquipmentMasterId column, then the caller's columns in order,
                // then Type, which carries the kind of file.
                DataSet ds = new DataSet();
                DataTable table = ds.Tables.Add("Equipment");
                table.Columns.Add("EquipmentMasterId");
                foreach (string column in columns) table.Columns.Add(column);
                table.Columns.Add("Type");
                foreach (string[] row in rows)
                    table.Rows.Add(new[] { Id, row[0] }.Concat(row.Skip(1).Select(v => clsCryptography.Encrypt(v))).Concat(new[] { strType }).ToArray());
                // The data set is sent as the myDataSet argument of WriteToXML.
                WebServiceTests.CallString("WriteToXML", "myDataSet", ds);
            }

            public void Dispose()
            {
                // Removes every row keyed by this chamber's id from four tables, with
                // EquipmentMaster deleted last, after the tables that refer to it by
                // EquipmentMasterId.
                foreach (string table in new[] { "EquipmentMasterParameter", "EquipmentComponentRunningHours", "EquipmentMasterAuditTrail", "EquipmentMaster" })
                    AdminBrowser.Sql("DELETE FROM " + table + " WHERE EquipmentMasterId = @p0", Id);
                // Deletes one file for each kind, at XMLData/<kind>/<Id>_<kind>.xml. File.Delete
                // does not throw for a missing file, so a chamber that wrote only one kind still
                // cleans up.
                foreach (string type in new[] { "REALTIME", "IOSTATUS", "RUNNINGHOURS" })
                    System.IO.File.Delete(SiteFixture.SitePath("XMLData", type, Id + "_" + type + ".xml"));
            }
        }

        private static void WriteValues(Chamber chamber, string strTemperature, string strHumidity)
        {
            // GROUP_CONCAT gives the parameter ids as one comma-separated string in
            // ParameterOrder, for example "41,42". After the split, ids[0] is temperature and
            // ids[1] is humidity.
            string[] ids = AdminBrowser.Sql("SELECT GROUP_CONCAT(EquipmentMasterParameterId ORDER BY ParameterOrder) FROM EquipmentMasterParameter WHERE EquipmentMasterId = @p0", chamber.Id).ToString().Split(',');
            chamber.Write("REALTIME", new[] { "EquipmentMasterParameterId", "ParameterLastValue" }, new[] { ids[0], strTemperature }, new[] { ids[1], strHumidity });
        }

        [Fact]
        public void Summary_ShowsEachEquipmentsValues_OutOfLimitInRed()
        {
            // Two chambers on one summary page: only the second has a value outside its limits,
            // 29.7 against an upper limit of 27.
            using (Chamber inLimit = new Chamber())
            using (Chamber outOfLimit = new Chamber())
            {
                WriteValues(inLimit, "25.4", "55.6");
                WriteValues(outOfLimit, "29.7", "55.1");
                AdminBrowser b = new AdminBrowser();
                b.Open("Main");
                // Both chambers must be listed, not only the one that is out of limit.
                foreach (string strName in new[] { inLimit.Name, outOfLimit.Name }) Assert.Contains(strName, b.Body);
                Assert.Contains("<p style=\"text-align:center\">25.4</p>", b.Body);
                Assert.Contains("<p style=\"text-align:center\">55.6</p>", b.Body);
                // Only the end of the style is matched: the white text that sets the out-of-limit
                // cell apart from the plain centred ones.
                Assert.Contains("color:white;text-align:center\">29.7</p>", b.Body);
                Assert.Contains("<p style=\"text-align:center\">55.1</p>", b.Body);
            }
        }

        [Fact]
        public void Display_ShowsThePickedEquipment_AndTheGraphFeedGivesItsValues()
        {
            // Another chamber with different values is written too, so values on the page can only
            // have come from the one picked.
            using (Chamber other = new Chamber())
            using (Chamber picked = new Chamber())
            {
                WriteValues(other, "20.0", "40.0");
                WriteValues(picked, "25.3", "56.1");
                AdminBrowser b = new AdminBrowser();
                b.Open("RealTimeDisplay");
                // Posts the equipment dropdown as the event target, with the picked chamber's id
                // as its value.
                b.Post("RealTimeDisplay", C + "ddlEquipment", C + "ddlEquipment", picked.Id);
                // The temperature set value of 25 may be rendered with or without two decimals.
                Assert.Matches("id=\"ctl00_ContentPlaceHolder1_tdTempSV\">25(\\.00)?<", b.Body);
                Assert.Contains("id=\"ctl00_ContentPlaceHolder1_temp0\"", b.Body);
                Assert.Contains("id=\"ctl00_ContentPlaceHolder1_humid0\"", b.Body);
                // Controls for index 0 exist, but none for index 1.
                Assert.DoesNotContain("id=\"ctl00_ContentPlaceHolder1_temp1\"", b.Body);
                // A postback of the timer refreshes the page. The reply carries a URL-encoded
                // chart setup, which names OnlineGraphData as its data stream and HUMIDITY as a
                // series.
                b.Post("RealTimeDisplay", C + "tmrRealTimeDisplay");
                Assert.Contains("dataStreamURL%3D%27OnlineGraphData%27", b.Body);
                Assert.Contains("seriesName%3D%27HUMIDITY%27", b.Body);
                b.Open("OnlineGraphData");
                // The feed is one label with an hh:mm:ss time, then the values in parameter order,
                // each followed by "|". For example: "&label=14:05:09&value=25.3|56.1|". The \z
                // anchor forbids anything after it.
                Assert.Matches("^&label=\\d\\d:\\d\\d:\\d\\d&value=25.3\\|56.1\\|\\z", b.Body);
            }
        }

        [Fact]
        public void IOStatus_ShowsTheStatesInTheFile()
        {
            using (Chamber chamber = new Chamber())
            {
                // The state strings are written in clear, since only values after the first column
                // are encrypted. The asserts below expect id 9 under DOOR STATUS and id 7 under
                // WATER LEVEL 1 among the inputs, and id 12 as IO STATUS 12 among the outputs.
                chamber.Write("IOSTATUS", new[] { "IOStatusId", "LastIOValue" }, new[] { "9", "CLOSE" }, new[] { "7", "LOW" }, new[] { "12", "ON" });
                AdminBrowser b = new AdminBrowser();
                b.Open("RealTimeIOStatus");
                b.Post("RealTimeIOStatus", C + "ddlEquipment", C + "ddlEquipment", chamber.Id);
                // The lazy match takes the text between the two headings as the inputs; the greedy
                // one takes everything after Output Status. This lets each state be checked
                // against its own section.
                string strInputs = Regex.Match(b.Body, "Input Status(.*?)Output Status", RegexOptions.Singleline).Groups[1].Value;
                string strOutputs = Regex.Match(b.Body, "Output Status(.*)", RegexOptions.Singleline).Groups[1].Value;
                Assert.Matches("DOOR STATUS</td>\\s*<td id=\"[^\"]*\" style=\"background-color:#28a067;color:white\"><span[^>]*>CLOSE<", strInputs);
                Assert.Matches("WATER LEVEL 1</td>\\s*<td id=\"[^\"]*\" style=\"background-color:#ff4b4b;color:white\"><span[^>]*>LOW<", strInputs);
                Assert.Matches("IO STATUS 12</td>\\s*<td[^>]*><span[^>]*>ON<", strOutputs);
                // The output id must not also appear among the inputs.
                Assert.DoesNotContain("IO STATUS 12", strInputs);
            }
        }

        [Fact]
        public void RunningHoursReset_IsQueued_ThenCancelled_AndOtherRequestsAreKept()
        {
            using (Chamber chamber = new Chamber())
            using (WebServiceTests.SharedXmlFile file = new WebServiceTests.SharedXmlFile("EquipmentWrite.xml", "EquipmetWrite", "EquipmentMasterId", chamber.Id))
            {
                // Component 1 is ON with 120 hours and component 2 is OFF with 7. The page is
                // expected to show COMPRESSOR 1 followed by ON and 120.
                chamber.Write("RUNNINGHOURS", new[] { "ComponentRunningHoursId", "LastValue", "RunHours" }, new[] { "1", "ON", "120" }, new[] { "2", "OFF", "7" });
                // Queues an unrelated PENDING request of type EI for the same chamber. Cancelling
                // the reset must leave it untouched.
                file.AddRow("EquipmentMasterWriteId", "0", "EquipmentMasterId", chamber.Id, "EquipmentName", chamber.Name, "EquipmentId", "127.0.0.9", "EquipmentType", "",
                    "LogDatetime", DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss"), "SettingParameterLabel", "OTHER", "SettingParameterValue", "1", "SettingParameterType", "EI",
                    "Status", "PENDING", "StatusDescription", "", "CompanyId", "1", "CompanyCode", "RT", "ModbusAddress", "0");
                AdminBrowser b = new AdminBrowser();
                // W is C followed by "wzMain$", the prefix of the wizard's controls.
                string W = C + "wzMain$";
                b.Open("RealTimeRunningHours");
                b.Post("RealTimeRunningHours", W + "ddlEquipmentList", W + "ddlEquipmentList", chamber.Id);
                Assert.Matches(">COMPRESSOR 1<[\\s\\S]*?>ON<[\\s\\S]*?>120<", b.Body);
                // Ticks the reset box of the data list's first item (ctl02) and fills in the
                // user-validation password and comment, then submits with the Continue button.
                b.Post("RealTimeRunningHours", "", W + "dtlstRunningHours$ctl02$chkReset", "on", W + "ucUserValidation$txtPassword", "Passw0rd1",
                    W + "ucUserValidation$txtComments", "reset", W + "ucUserValidation$btnContinue", "Save");
                Assert.Contains("RESET RUNNING HOURS REQUEST SENT SUCCESSFULLY", b.Alerts);
                // Single requires exactly one reset row, of type RSRHRCOMP1, and it must still be
                // PENDING.
                Assert.Equal("PENDING", file.Rows().Select("SettingParameterType = 'RSRHRCOMP1'").Single()["Status"]);

                // Collects the grid rows that carry a cancel box and takes the index of the first
                // one naming this chamber.
                int row = Regex.Matches(b.Body, "<tr>(.*?)</tr>", RegexOptions.Singleline).Cast<Match>()
                    .Where(m => m.Value.Contains("chkCancel")).Select(m => m.Value).ToList().FindIndex(r => r.Contains(chamber.Name));
                // The grid's control ids start at ctl02, so index 0 posts ctl02 and index 11 posts
                // ctl13.
                b.Post("RealTimeRunningHours", "", W + "grdWriteEvents$ctl" + (row + 2).ToString("00") + "$chkCancel", "on", W + "btnCancel", "Cancel Request");
                Assert.Equal("CANCELED", file.Rows().Select("SettingParameterType = 'RSRHRCOMP1'").Single()["Status"]);
                // After the cancel, the EI request is still PENDING.
                Assert.Equal("PENDING", file.Rows().Select("SettingParameterType = 'EI'").Single()["Status"]);
            }
        }
    }
}
