/*
 * Drives the site's SOAP web service end to end. Call wraps name/value pairs in a SOAP 1.1
 * envelope, posts it and returns the method's Result element, and CallDataSet and CallString read
 * that element as a DataSet or as text. Sql reaches the same database directly through
 * CALVIVIO_DataLayer, so a test can set up rows and then check what a call stored. TestEquipment
 * and SharedXmlFile own the rows a test adds and undo them in Dispose, so every assertion must run
 * inside their using blocks. UniqueId keeps the ids and company codes of tests apart, and
 * WriteRequest builds the write-request rows that several tests post.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using Xunit;

namespace TalveNor.Tests
{
    /// <summary>
    /// The site's SOAP web service (Web_Service/EquipmentWebService.asmx) as the local and server
    /// services call it: SOAP 1.1 requests against the running site, checked against the database
    /// and the files under ~/XMLData. Each test makes its own equipment, ids and rows and removes
    /// them again.
    /// </summary>
    public class WebServiceTests : IClassFixture<SiteFixture>
    {
        /// <summary>
        /// The service namespace. The method element, each parameter element and the Result element
        /// looked up in replies all live in it, and the SOAPAction header is built from it.
        /// </summary>
        private const string Ns = "http://tempuri.org/";
        /// <summary>
        /// One Random is shared by every test. UniqueId locks on it because xUnit can run test
        /// classes in parallel and Random is not thread-safe.
        /// </summary>
        private static readonly Random random = new Random();
        private readonly SiteFixture site;

        public WebServiceTests(SiteFixture site)
        {
            this.site = site;
        }

        // ---------------------------------------------------------------- helpers

        /// <summary>Calls a web method; the result element, or null when the method returned nothing.</summary>
        internal static XmlElement Call(string method, params object[] nameValues)
        {
            // The envelope is written into a StringBuilder first and encoded afterwards, so its
            // bytes are complete before the request stream is opened.
            StringBuilder body = new StringBuilder();
            // The XML declaration is left out because a writer over a StringBuilder would declare
            // UTF-16, while the body is sent as UTF-8.
            using (XmlWriter w = XmlWriter.Create(body, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                w.WriteStartElement("soap", "Envelope", "http://schemas.xmlsoap.org/soap/envelope/");
                w.WriteStartElement("soap", "Body", "http://schemas.xmlsoap.org/soap/envelope/");
                w.WriteStartElement(method, Ns);
                // nameValues alternates parameter name and value and must hold an even count. For
                // example, ("Id", "5") becomes <Id>5</Id> in the service namespace.
                for (int i = 0; i < nameValues.Length; i += 2)
                {
                    // A DataSet value is serialized as the parameter element itself, holding its
                    // schema and data, which is how a parameter such as myDataSet travels. Any
                    // other value is sent as text through Convert.ToString, so a null becomes an
                    // empty element.
                    if (nameValues[i + 1] is DataSet)
                        new XmlSerializer(typeof(DataSet), new XmlRootAttribute((string)nameValues[i]) { Namespace = Ns }).Serialize(w, nameValues[i + 1]);
                    else
                        w.WriteElementString((string)nameValues[i], Ns, Convert.ToString(nameValues[i + 1]));
                }
                w.WriteEndElement();
                w.WriteEndElement();
                w.WriteEndElement();
            }
            // A POST to the .asmx with text/xml and a SOAPAction header is handled as SOAP 1.1.
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(SiteFixture.BaseUrl + "Web_Service/EquipmentWebService.asmx");
            request.Method = "POST";
            request.ContentType = "text/xml; charset=utf-8";
            request.Headers.Add("SOAPAction", "\"" + Ns + method + "\"");
            // The timeout is two minutes, above the 100-second default of HttpWebRequest, to allow
            // for calls that work on the database or on files.
            request.Timeout = 120000;
            byte[] bytes = Encoding.UTF8.GetBytes(body.ToString());
            using (Stream s = request.GetRequestStream()) s.Write(bytes, 0, bytes.Length);
            XmlDocument reply = new XmlDocument();
            try
            {
                using (WebResponse response = request.GetResponse())
                    reply.Load(response.GetResponseStream());
            }
            catch (WebException ex) when (ex.Response != null)
            {
                // A SOAP fault arrives as an HTTP error with a body. That body is put into the
                // exception so a failing test shows the server's message and not only the status.
                // Errors without a response, such as a refused connection, pass through unchanged.
                using (StreamReader r = new StreamReader(ex.Response.GetResponseStream()))
                    throw new InvalidOperationException(method + ": " + r.ReadToEnd());
            }
            XmlNamespaceManager nsm = new XmlNamespaceManager(reply.NameTable);
            nsm.AddNamespace("t", Ns);
            // A reply has the shape <methodResponse><methodResult>. When there is no Result
            // element, SelectSingleNode gives null, which callers read as "nothing returned".
            return (XmlElement)reply.SelectSingleNode("//t:" + method + "Response/t:" + method + "Result", nsm);
        }

        private static DataSet CallDataSet(string method, params object[] nameValues)
        {
            // The Result element holds the DataSet's schema and data. It is deserialized with a
            // root named after methodResult in the service namespace, mirroring how Call
            // serializes DataSet arguments.
            XmlElement result = Call(method, nameValues);
            // A missing Result element means a null DataSet, as when no equipment or company
            // matches the call.
            if (result == null) return null;
            return (DataSet)new XmlSerializer(typeof(DataSet), new XmlRootAttribute(method + "Result") { Namespace = Ns })
                .Deserialize(new XmlNodeReader(result));
        }

        internal static string CallString(string method, params object[] nameValues)
        {
            XmlElement result = Call(method, nameValues);
            // A string result such as SUCCESS or 1 comes back as the element's text, unchanged.
            return result == null ? null : result.InnerText;
        }

        /// <summary>
        /// Runs SQL text with named parameters, again given as name/value pairs. For statements
        /// that return no result set, such as INSERT or DELETE, it gives null.
        /// </summary>
        private static DataTable Sql(string sql, params object[] nameValues)
        {
            List<SqlParameter> parameters = new List<SqlParameter>();
            for (int i = 0; i < nameValues.Length; i += 2)
                parameters.Add(new SqlParameter((string)nameValues[i], nameValues[i + 1]));
            DataSet ds = new CALVIVIO_DataLayer().GetDataSetSql(sql, parameters.ToArray());
            return ds.Tables.Count > 0 ? ds.Tables[0] : null;
        }

        private static string UniqueId()
        {
            // Returns six digits from 800000 to 899999, since the upper bound of Next is excluded.
            // The value serves as an id in the XMLData files and, prefixed with WS, as a company
            // code, so one test's filters do not match another test's rows.
            lock (random) return random.Next(800000, 900000).ToString();
        }

        /// <summary>
        /// A temperature/humidity chamber of its own company code (and of no branch, so that the
        /// site's branch pages don't show it), with its two channels; removed with everything
        /// stored for it.
        /// </summary>
        private sealed class TestEquipment : IDisposable
        {
            /// <summary>
            /// Each instance gets its own company code. The code is how the row is found again
            /// below and how GetEquipmentDetails is limited to this one equipment.
            /// </summary>
            public readonly string CompanyCode = "WS" + UniqueId();
            public readonly long Id;

            public TestEquipment()
            {
                // BranchId 0, type HC, ActiveChannel 2 and set values 25.0 and 55.0 are the values
                // the tests assert later.
                Sql("INSERT INTO EquipmentMaster (BranchId, EquipmentName, EquipmentId, EquipmentType, CompanyCode, ActiveChannel, TempratureSetValue, HumiditySetValue) VALUES (0, @Name, '127.0.0.1', 'HC', @Code, 2, 25.0, 55.0)",
                    "@Name", "WS TEST " + CompanyCode, "@Code", CompanyCode);
                // The generated key is read back through the unique company code, because Sql
                // returns only the rows of a SELECT.
                Id = Convert.ToInt64(Sql("SELECT EquipmentMasterId FROM EquipmentMaster WHERE CompanyCode = @Code", "@Code", CompanyCode).Rows[0][0]);
                // Two parameters, temperature in order 1 and humidity in order 2, match
                // ActiveChannel 2. They give GetEquipmentParameters its two rows and set
                // ParameterType2 to H.
                Sql("INSERT INTO EquipmentMasterParameter (EquipmentMasterId, ParameterOrder, ParameterName, ParameterType, ParameterResolution) VALUES (@Id, 1, 'TEMPERATURE', 'T', 1), (@Id, 2, 'HUMIDITY', 'H', 1)",
                    "@Id", Id);
            }

            public void Dispose()
            {
                // Rows that refer to the equipment are deleted before the equipment's own row. The
                // logs and alarms a test stored are removed here as well.
                foreach (string table in new[] { "EquipmentMasterParameter", "EquipmentMasterLog", "EquipmentMasterAlarmAuditTrail", "EquipmentMaster" })
                    Sql("DELETE FROM " + table + " WHERE EquipmentMasterId = @Id", "@Id", Id);
            }
        }

        /// <summary>
        /// A file under XMLData the test adds rows to: created (root only) when missing and then
        /// deleted afterwards; otherwise the test's rows are taken out again.
        /// </summary>
        internal sealed class SharedXmlFile : IDisposable
        {
            public readonly string Path;
            /// <summary>
            /// True only when this instance created the file. Dispose then deletes the whole file
            /// instead of picking out rows.
            /// </summary>
            private readonly bool created;
            /// <summary>
            /// rowName is the element of one row, keyName is the child element that identifies this
            /// test's rows, and key is that child's value.
            /// </summary>
            private readonly string rowName, keyName, key;

            public SharedXmlFile(string fileName, string rowName, string keyName, string key)
            {
                // The path is the file in the site's XMLData folder, the same file the service
                // reads and writes.
                Path = SiteFixture.SitePath("XMLData", fileName);
                this.rowName = rowName;
                this.keyName = keyName;
                this.key = key;
                if (!File.Exists(Path))
                {
                    Directory.CreateDirectory(System.IO.Path.GetDirectoryName(Path));
                    // An empty root element is enough for AddRow and for the service to add rows
                    // to. Reading it as a DataSet yields no tables.
                    File.WriteAllText(Path, "<NewDataSet />");
                    created = true;
                }
            }

            public DataTable Rows()
            {
                DataSet ds = new DataSet();
                ds.ReadXml(Path);
                // Clone copies only the columns, so the returned table holds just this test's
                // rows, picked by a filter such as EquipmentMasterId = '812345'. A file with no
                // rows gives an empty table with no columns. Only the first table of the file is
                // searched.
                DataTable table = ds.Tables.Count > 0 ? ds.Tables[0].Clone() : new DataTable();
                if (ds.Tables.Count > 0)
                    foreach (DataRow row in ds.Tables[0].Select(keyName + " = '" + key + "'")) table.ImportRow(row);
                return table;
            }

            public void AddRow(params string[] nameValues)
            {
                XmlDocument doc = new XmlDocument();
                doc.Load(Path);
                // Builds one row element with one child per name/value pair. For example,
                // ("LoginStatus", "PENDING") gives <LoginStatus>PENDING</LoginStatus>. The file is
                // saved at once, so the service sees the row on the next call.
                XmlElement row = doc.CreateElement(rowName);
                for (int i = 0; i < nameValues.Length; i += 2)
                    row.AppendChild(doc.CreateElement(nameValues[i])).InnerText = nameValues[i + 1];
                doc.DocumentElement.AppendChild(row);
                doc.Save(Path);
            }

            public void Dispose()
            {
                // A file this instance created is deleted whole. Otherwise, below, only the rows
                // whose key child equals this test's key are removed, and other rows in the shared
                // file stay.
                if (created)
                {
                    File.Delete(Path);
                    return;
                }
                XmlDocument doc = new XmlDocument();
                doc.Load(Path);
                foreach (XmlNode node in doc.DocumentElement.SelectNodes(rowName + "[" + keyName + "='" + key + "']"))
                    doc.DocumentElement.RemoveChild(node);
                doc.Save(Path);
            }
        }

        /// <summary>One write request as the site's pages and the server service add them.</summary>
        private static DataSet WriteRequest(string id, string companyCode, params string[] types)
        {
            DataSet ds = new DataSet();
            // The table name EquipmetWrite, spelled as it stands, is also the row element that
            // SharedXmlFile looks for in EquipmentWrite.xml.
            DataTable table = ds.Tables.Add("EquipmetWrite");
            foreach (string column in new[] { "EquipmentMasterWriteId", "EquipmentMasterId", "EquipmentName", "EquipmentId", "EquipmentType",
                "LogDatetime", "SettingParameterLabel", "SettingParameterValue", "SettingParameterType", "Status", "CompanyId", "CompanyCode", "ModbusAddress" })
                table.Columns.Add(column);
            // Adds one row per type, with the type in both SettingParameterLabel and
            // SettingParameterType, status PENDING, company id 1 and the current local time. For
            // example, the types RTC, EI and EI give three pending rows for the same id.
            foreach (string type in types)
                table.Rows.Add("0", id, "WS TEST", "127.0.0.1", "", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), type, "0", type, "PENDING", "1", companyCode, "0");
            return ds;
        }

        // ---------------------------------------------------------------- equipment and its settings

        [Fact]
        public void EquipmentDetails_OfACompany_AreItsEquipmentWithWhatTheLocalServiceReads()
        {
            using (TestEquipment equipment = new TestEquipment())
            {
                // EquipmentMasterId 0 asks for every equipment of the company. Because the company
                // code is unique, that is exactly the one inserted row.
                DataSet ds = CallDataSet("GetEquipmentDetails", "CompanyId", equipment.CompanyCode, "EquipmentMasterId", "0");

                DataRow row = ds.Tables[0].Rows.Cast<DataRow>().Single();
                Assert.Equal(equipment.Id, Convert.ToInt64(row["EquipmentMasterId"]));
                Assert.Equal("127.0.0.1", row["EquipmentId"]);
                Assert.Equal("WS TEST " + equipment.CompanyCode, row["EquipmentName"]);
                Assert.Equal("HC", row["EquipmentTypeGroup"]);
                Assert.Equal(2, Convert.ToInt32(row["ActiveChannel"]));
                Assert.Equal(25.0m, Convert.ToDecimal(row["TempratureSetValue"]));
                Assert.Equal(55.0m, Convert.ToDecimal(row["HumiditySetValue"]));
                Assert.Equal("H", row["ParameterType2"]);
                // The inserted row sets no value in these columns, so only their presence in the
                // result is checked.
                foreach (string column in new[] { "DoorAccessType", "BiometricIPAddress", "EquipmentAccessUserName", "EquipmentAccessUserCode",
                    "TempratureLowerLimit", "TempratureUpperLimit", "TempratureLowerLowerLimit", "TempratureUpperUpperLimit",
                    "HumidityLowerLimit", "HumidityUpperLimit", "HumidityLowerLowerLimit", "HumidityUpperUpperLimit", "ParameterId1", "ParameterId2" })
                    Assert.True(ds.Tables[0].Columns.Contains(column), column);

                // A nonzero EquipmentMasterId narrows the answer to that equipment. The second
                // call checks the unknown company code, which gives no Result element and so a
                // null DataSet.
                DataSet one = CallDataSet("GetEquipmentDetails", "CompanyId", equipment.CompanyCode, "EquipmentMasterId", equipment.Id.ToString());
                Assert.Equal(equipment.Id, Convert.ToInt64(one.Tables[0].Rows.Cast<DataRow>().Single()["EquipmentMasterId"]));
                Assert.Null(CallDataSet("GetEquipmentDetails", "CompanyId", equipment.CompanyCode + "X", "EquipmentMasterId", "0"));
            }
        }

        [Fact]
        public void EquipmentParameters_AndTheIOAndAlarmCodesOfItsGroup_AreWhatTheDatabaseHolds()
        {
            using (TestEquipment equipment = new TestEquipment())
            {
                // With the two inserted parameters, rowNum must number them 1 and 2 in
                // ParameterOrder, the order the direct query below also uses.
                DataTable parameters = CallDataSet("GetEquipmentParameters", "EquipmentMasterId", equipment.Id.ToString(), "ParameterAxis", "2").Tables[0];
                DataTable stored = Sql("SELECT EquipmentMasterParameterId, ParameterType FROM EquipmentMasterParameter WHERE EquipmentMasterId = @Id ORDER BY ParameterOrder", "@Id", equipment.Id);
                Assert.Equal(2, parameters.Rows.Count);
                for (int i = 0; i < 2; i++)
                {
                    Assert.Equal(i + 1, Convert.ToInt32(parameters.Rows[i]["rowNum"]));
                    Assert.Equal(equipment.Id, Convert.ToInt64(parameters.Rows[i]["EquipmentMasterId"]));
                    Assert.Equal(Convert.ToInt64(stored.Rows[i]["EquipmentMasterParameterId"]), Convert.ToInt64(parameters.Rows[i]["EquipmentMasterParameterId"]));
                    Assert.Equal(1, Convert.ToInt32(parameters.Rows[i]["ParameterResolution"]));
                }

                DataTable io = CallDataSet("GetIOStatusDefaultValue", "EquipmentTypeGroup", "HC").Tables[0];
                DataTable ioStored = Sql("SELECT IOStatusId, IODefaultValue FROM IOStatus WHERE EquipmentTypeGroup = @Group ORDER BY IOStatusId", "@Group", "HC");
                // The rows are compared one by one with IOStatus ordered by id, so count and order
                // must both match. The NotEqual check keeps the test from passing on two empty
                // tables.
                Assert.Equal(ioStored.Rows.Count, io.Rows.Count);
                Assert.NotEqual(0, io.Rows.Count);
                for (int i = 0; i < io.Rows.Count; i++)
                {
                    Assert.Equal(Convert.ToInt32(ioStored.Rows[i]["IOStatusId"]), Convert.ToInt32(io.Rows[i]["IOStatusId"]));
                    Assert.Equal(ioStored.Rows[i]["IODefaultValue"], io.Rows[i]["IODefaultValue"]);
                }

                DataTable alarms = CallDataSet("GetAlarmLookUpCode", "EquipmentTypeGroup", "HC", "CommCode", equipment.CompanyCode).Tables[0];
                // Alarm code 0 is the communication failure, with its description spelled as the
                // database holds it. Single fails if the code is listed twice.
                DataRow commFailure = alarms.Select("AlarmCode = '0'").Single();
                Assert.Equal("COMMUINICATION FAILURE", commFailure["AlarmDescription"]);
                Assert.True(alarms.Columns.Contains("ParameterNo") && alarms.Columns.Contains("AlarmType"));
            }
        }

        [Fact]
        public void EquipmentTypes_AreFoundByTheControllersCode_ForAWriteRequest()
        {
            string id = UniqueId(), code = "WS" + id;
            using (SharedXmlFile file = new SharedXmlFile("EquipmentWrite.xml", "EquipmetWrite", "EquipmentMasterId", id))
            {
                // The request is first written to EquipmentWrite.xml with an empty EquipmentType,
                // so that the update has a row to change.
                Assert.Equal("SUCCESS", CallString("WriteServerXMLFile", "myDataSet", WriteRequest(id, code, "ET")));

                // Controller code 31 must resolve to type HC, and afterwards the row must carry
                // both HC and status DONE.
                Assert.Equal("SUCCESS", CallString("EquipmentXMLETUpdate", "PLCCode", "31", "EquipmentMasterId", id, "Status", "DONE", "strCompanyCode", code));

                DataRow row = file.Rows().Rows.Cast<DataRow>().Single();
                Assert.Equal("HC", row["EquipmentType"]);
                Assert.Equal("DONE", row["Status"]);
            }
        }

        [Fact]
        public void SettingsReadFromTheController_AreStored_AndTheRequestIsDone()
        {
            using (TestEquipment equipment = new TestEquipment())
            using (SharedXmlFile file = new SharedXmlFile("EquipmentWrite.xml", "EquipmetWrite", "EquipmentMasterId", equipment.Id.ToString()))
            {
                // An EIR request is queued first. Storing the settings must then mark it DONE in
                // the file.
                Assert.Equal("SUCCESS", CallString("WriteServerXMLFile", "myDataSet", WriteRequest(equipment.Id.ToString(), equipment.CompanyCode, "EIR")));
                DataSet settings = new DataSet();
                DataTable table = settings.Tables.Add("EquipmentMaster");
                table.Columns.Add("Name");
                table.Columns.Add("Values");
                // Settings are sent as Name/Values rows, with hdnRecordKeyId naming the equipment.
                // The numeric values carry trailing spaces and must still be stored as numbers.
                table.Rows.Add("hdnRecordKeyId", equipment.Id.ToString());
                table.Rows.Add("ActiveChannel", "4");
                table.Rows.Add("TempratureSetValue", "26.5 ");
                table.Rows.Add("HumidityUpperUpperLimit", "70.0 ");
                table.Rows.Add("SetUVValue", "0.0 ");

                DataSet answer = CallDataSet("EquipmentMasterUpdate", "myDataSet", settings);

                Assert.Equal(equipment.Id, Convert.ToInt64(answer.Tables[0].Rows[0]["EquipmentMasterId"]));
                DataRow stored = Sql("SELECT ActiveChannel, TempratureSetValue, HumiditySetValue, HumidityUpperUpperLimit FROM EquipmentMaster WHERE EquipmentMasterId = @Id", "@Id", equipment.Id).Rows[0];
                Assert.Equal(4, Convert.ToInt32(stored["ActiveChannel"]));
                Assert.Equal(26.5m, Convert.ToDecimal(stored["TempratureSetValue"]));
                // HumiditySetValue was not sent, so it must keep the 55.0 from TestEquipment. A
                // field absent from the rows is left unchanged.
                Assert.Equal(55.0m, Convert.ToDecimal(stored["HumiditySetValue"]));
                Assert.Equal(70.0m, Convert.ToDecimal(stored["HumidityUpperUpperLimit"]));
                Assert.Equal("DONE", file.Rows().Rows[0]["Status"]);
            }
        }

        // ---------------------------------------------------------------- logs

        [Fact]
        public void ADataLog_IsStoredInTheDatabase()
        {
            using (TestEquipment equipment = new TestEquipment())
            {
                // The log is sent as XML text: a DataLog root with one DataLog row, and a date
                // written year/month/day with slashes and no seconds.
                string xml = "<DataLog><DataLog><EquipmentMasterId>" + equipment.Id + "</EquipmentMasterId><LogDateTime>2025/01/15 10:30</LogDateTime>"
                    + "<ReviewedApprovedStatus>0</ReviewedApprovedStatus><SensorValue1>25.0</SensorValue1><SensorType1>T</SensorType1>"
                    + "<SensorValue2>55.2</SensorValue2><SensorType2>H</SensorType2><SensorSetValue1>25.0</SensorSetValue1></DataLog></DataLog>";

                CallString("InsertDataLog", "EquipmentMasterId", equipment.Id.ToString(), "XmlData", xml);

                DataRow row = Sql("SELECT LogDateTime, SensorValue1, SensorValue2, SensorType2 FROM EquipmentMasterLog WHERE EquipmentMasterId = @Id", "@Id", equipment.Id).Rows.Cast<DataRow>().Single();
                // The stored time must be 10:30:00 on 15 January 2025, so the slash format has to
                // be read as year/month/day.
                Assert.Equal(new DateTime(2025, 1, 15, 10, 30, 0), Convert.ToDateTime(row["LogDateTime"]));
                Assert.Equal(25.0m, Convert.ToDecimal(row["SensorValue1"]));
                Assert.Equal(55.2m, Convert.ToDecimal(row["SensorValue2"]));
                Assert.Equal("H", row["SensorType2"]);
            }
        }

        [Fact]
        public void AnAlarmLog_IsStoredInTheDatabase_AndTheLastCommunicationFailureIsFound()
        {
            using (TestEquipment equipment = new TestEquipment())
            {
                // The failure is dated one minute ahead, so it is later than any failure already
                // stored. The assertion below expects GetCommFailiure to return exactly one row,
                // and for this equipment.
                string at = DateTime.Now.AddMinutes(1).ToString("yyyy-MM-dd HH:mm");
                string xml = "<AlarmLog><AlarmLog><EquipmentMasterId>" + equipment.Id + "</EquipmentMasterId><EquipmentName>WS TEST</EquipmentName>"
                    + "<AlarmLogDateTime>" + at + "</AlarmLogDateTime><AlarmEvent>COMMUINICATION FAILURE</AlarmEvent><AlarmCode>0</AlarmCode>"
                    + "<ParameterNo>0</ParameterNo><AlarmType>A</AlarmType><TSV>0</TSV><TPV>0</TPV><HSV>0</HSV><HPV>0</HPV></AlarmLog></AlarmLog>";

                // "1" is the service's answer for a stored alarm log.
                Assert.Equal("1", CallString("InsertAlarmLog", "EquipmentMasterId", equipment.Id.ToString(), "XmlData", xml));

                DataRow row = Sql("SELECT AlarmCode, AlarmEvent, AlarmType FROM EquipmentMasterAlarmAuditTrail WHERE EquipmentMasterId = @Id", "@Id", equipment.Id).Rows.Cast<DataRow>().Single();
                Assert.Equal("0", row["AlarmCode"]);
                Assert.Equal("A", row["AlarmType"]);
                DataRow last = CallDataSet("GetCommFailiure").Tables[0].Rows.Cast<DataRow>().Single();
                Assert.Equal(equipment.Id, Convert.ToInt64(last["EquipmentMasterId"]));
            }
        }

        // ---------------------------------------------------------------- files under XMLData

        [Fact]
        public void WriteRequests_AreListedForTheirCompany_MarkedDone_AndTakenOut()
        {
            string id = UniqueId(), code = "WS" + id;
            using (SharedXmlFile file = new SharedXmlFile("EquipmentWrite.xml", "EquipmetWrite", "EquipmentMasterId", id))
            {
                // Three requests are posted for one id: one RTC and two EI, all PENDING.
                Assert.Equal("SUCCESS", CallString("WriteServerXMLFile", "myDataSet", WriteRequest(id, code, "RTC", "EI", "EI")));

                // Listing by this company code must return just these three rows. Company 0 lists
                // the requests of every company, and that list must include them too.
                DataTable pending = CallDataSet("GetServerXMLFile", "CompanyId", code).Tables[0];
                Assert.Equal(3, pending.Rows.Count);
                Assert.All(pending.Rows.Cast<DataRow>(), r => Assert.Equal(id, r["EquipmentMasterId"]));
                Assert.Contains(CallDataSet("GetServerXMLFile", "CompanyId", "0").Tables[0].Rows.Cast<DataRow>(), r => Equals(r["EquipmentMasterId"], id));

                // Only the RTC row is marked DONE. The company's listing then drops it and keeps
                // the two EI rows.
                CallDataSet("UpdateEquipmentXML", "EquipmentMasterId", id, "Type", "RTC", "strStatus", "DONE", "StatusDescription", "");
                Assert.Equal("DONE", file.Rows().Select("SettingParameterType = 'RTC'").Single()["Status"]);
                Assert.Equal(2, CallDataSet("GetServerXMLFile", "CompanyId", code).Tables[0].Rows.Count);

                // Deleting by id must take out the rows still pending, leaving only the DONE RTC
                // row in the file.
                Assert.Equal("SUCCESS", CallString("DeleteServerXMLFile", "Id", id));
                Assert.Equal("RTC", file.Rows().Rows.Cast<DataRow>().Single()["SettingParameterType"]);
            }
        }

        [Fact]
        public void LoginRequests_AreListed_AndTheirResultIsRecorded()
        {
            string login = "wstest" + UniqueId();
            using (SharedXmlFile file = new SharedXmlFile("UserValidation.xml", "UserData", "LoginName", login))
            {
                // The login request is written straight into UserValidation.xml with status
                // PENDING.
                file.AddRow("LoginName", login, "LoginPassword", "secret", "DomainName", "ICDAS", "LoginStatus", "PENDING");

                // MasterId 0 lists all requests. This test's request is picked out by its unique
                // login name.
                DataTable requests = CallDataSet("UserValidationXml", "MasterId", "0").Tables[0];
                Assert.Equal("PENDING", requests.Select("LoginName = '" + login + "'").Single()["LoginStatus"]);

                // The request is matched on domain, login name and password together, and Value
                // becomes its new LoginStatus.
                CallDataSet("UpdateUserValidationStatus", "DomainName", "ICDAS", "LoginName", login, "LoginPassword", "secret", "Value", "DONE");

                Assert.Equal("DONE", file.Rows().Rows.Cast<DataRow>().Single()["LoginStatus"]);
            }
            // A result for a request no longer in the file (or with no file) changes nothing.
            Assert.Null(Call("UpdateUserValidationStatus", "DomainName", "ICDAS", "LoginName", login, "LoginPassword", "secret", "Value", "DONE"));
        }

        [Fact]
        public void RealTimeValues_WrittenForAnEquipment_AreReadBackDecrypted()
        {
            // Real-time values are kept one file per equipment, named id_REALTIME.xml in
            // XMLData/REALTIME.
            string id = UniqueId();
            string path = SiteFixture.SitePath("XMLData", "REALTIME", id + "_REALTIME.xml");
            DataSet ds = new DataSet();
            DataTable table = ds.Tables.Add("Equipment");
            foreach (string column in new[] { "EquipmentMasterId", "EquipmentMasterParameterId", "ParameterOldValue", "ParameterLastValue", "Type" })
                table.Columns.Add(column);
            // The old and last values are sent encrypted with clsCryptography, and what ReadXML
            // returns is decrypted with it, so both sides must use the same scheme.
            table.Rows.Add(id, "1", clsCryptography.Encrypt("24.9"), clsCryptography.Encrypt("25.0"), "REALTIME");
            table.Rows.Add(id, "2", clsCryptography.Encrypt("55.0"), clsCryptography.Encrypt("55.2"), "REALTIME");
            try
            {
                CallString("WriteToXML", "myDataSet", ds);

                Assert.True(File.Exists(path), path);
                DataTable read = CallDataSet("ReadXML", "EquipmentMasterId", id).Tables[0];
                Assert.Equal(new[] { "25.0", "55.2" }, read.Rows.Cast<DataRow>().Select(r => clsCryptography.Decrypt(r["ParameterLastValue"].ToString())));
                // GetUpdatedXYPlot answers with the decrypted last values as a JSON array, in the
                // order the rows were written.
                Assert.Equal("[\"25.0\",\"55.2\"]", CallString("GetUpdatedXYPlot", "Id", id));
            }
            finally
            {
                // The file is deleted even when an assertion fails, because nothing else removes
                // it.
                File.Delete(path);
            }
        }

        [Fact]
        public void AStatusFileOfTheLocalService_IsSavedUnderXMLData()
        {
            string id = UniqueId();
            string path = SiteFixture.SitePath("XMLData", "LOCAL_SERVICE_STATUS", "SystemDiagnosis_" + id + ".xml");
            try
            {
                // Folder type SYSTEM_DIAGNOSIS must store the XML as
                // LOCAL_SERVICE_STATUS/SystemDiagnosis_id.xml, and "1" is the success answer.
                Assert.Equal("1", CallString("SaveXMlFile", "EquipmentMasterId", id, "XmlData", "<SystemDiagnosis><ServiceStatus>ONLINE</ServiceStatus></SystemDiagnosis>", "strFolderType", "SYSTEM_DIAGNOSIS"));

                XmlDocument doc = new XmlDocument();
                doc.Load(path);
                Assert.Equal("ONLINE", doc.DocumentElement["ServiceStatus"].InnerText);
            }
            finally
            {
                File.Delete(path);
            }
        }

        // ---------------------------------------------------------------- status and activation

        [Fact]
        public void TheEquipmentsOnlineStatus_IsStored()
        {
            using (TestEquipment equipment = new TestEquipment())
            {
                Func<int> status = () => Convert.ToInt32(Sql("SELECT EquipmentOnlineStatus FROM EquipmentMaster WHERE EquipmentMasterId = @Id", "@Id", equipment.Id).Rows[0][0]);

                // The stored flag is the opposite of the word sent: Offline stores 1 and Online
                // stores 0.
                CallString("EquipmentStatusXML", "Type", "StatusOnline", "Status", "Offline", "Id", equipment.Id.ToString());
                Assert.Equal(1, status());

                CallString("EquipmentStatusXML", "Type", "StatusOnline", "Status", "Online", "Id", equipment.Id.ToString());
                Assert.Equal(0, status());
            }
        }

        [Fact]
        public void TheActivationCheck_AnswersOnlyTheStoredKey_AndKeepsTheMachineKey()
        {
            string code = "WS" + UniqueId();
            // The test inserts a company row of its own with no activation key and deletes it in
            // finally.
            Sql("INSERT INTO App_Company (CompanyLevel, CompanyCode, CompanyName) VALUES (1, @Code, @Code)", "@Code", code);
            try
            {
                // With no key stored, the answer's ActivationKey is empty, and the SoftKey sent
                // along is written to the company row.
                DataRow answer = CallDataSet("GetActivationKey", "Id", code, "SoftKey", "MACHINE-KEY").Tables[0].Rows.Cast<DataRow>().Single();
                Assert.Equal("", answer["ActivationKey"].ToString());
                Assert.Equal("MACHINE-KEY", Sql("SELECT SoftKey FROM App_Company WHERE CompanyCode = @Code", "@Code", code).Rows[0][0]);

                // strValue 1 must set ActivationStatus to 1, and the answer returns that value in
                // its ActivationKey column.
                Assert.Equal("1", CallDataSet("GetActivationKeyDeatils", "Id", code, "strValue", "1").Tables[0].Rows[0]["ActivationKey"].ToString());
                Assert.Equal(1, Convert.ToInt32(Sql("SELECT ActivationStatus FROM App_Company WHERE CompanyCode = @Code", "@Code", code).Rows[0][0]));
                // An unknown company code gives no DataSet at all.
                Assert.Null(CallDataSet("GetActivationKey", "Id", code + "X", "SoftKey", "MACHINE-KEY"));
            }
            finally
            {
                Sql("DELETE FROM App_Company WHERE CompanyCode = @Code", "@Code", code);
            }
        }
    }
}
