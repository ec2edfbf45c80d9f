/*
 * Builds a PDF line chart of one piece of equipment's logged sensor readings and sends it back to
 * the browser when the display button is clicked. The click handler first runs EquipmentMasterLog,
 * which decrypts the query-string settings into the page's fields, picks the database and runs the
 * EquipmentMasterLog_rpt procedure. BindGraph then reads those same fields, so the query must run
 * before it. BindGraph adds a line series for each sensor column of table 0, plus lower and upper
 * limit lines, and takes each sensor series' colour from table 2. It then sets the Y axis range
 * from the given limits or from the data, renders a PNG into GraphImages and wraps that image in a
 * landscape A4 PDF.
 */
using iTextSharp.text;
using iTextSharp.text.html;
using iTextSharp.text.pdf;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.DataVisualization.Charting;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class PrintGraphReport : System.Web.UI.Page
    {
        /// <summary>
        /// EquipmentMasterLog fills these from decrypted query-string values, and BindGraph reads
        /// them afterwards. A field stays empty when its key is absent from the query string.
        /// </summary>
        string DBType = string.Empty;
        string BookType = string.Empty;
        string Date = string.Empty;
        string Equipment = string.Empty;
        string EquipmentName = string.Empty;
        string Duration = string.Empty;
        string LowerLimit = string.Empty;
        string UpperLimit = string.Empty;
        string Axis = string.Empty;
        string ParamType = string.Empty;

        /// <summary>
        /// Used here only to build the SqlParameter list for the report procedure.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();

        /// <summary>
        /// Nothing runs on load; the report is built only when the button is clicked.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {

        }

        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            // The argument is evaluated first, so EquipmentName, ParamType, Axis and the limits
            // are set before BindGraph reads them. A null dataset from a failed query makes
            // BindGraph return without writing anything.
            BindGraph(EquipmentMasterLog());
        }

        /// <summary>
        /// Returns the report dataset, or null when anything inside the try throws, for example a
        /// Date without a '|' separator. A failure while decrypting a query value happens before
        /// the try, so it is not caught here.
        /// </summary>
        private DataSet EquipmentMasterLog()
        {
            // Each if governs only the single assignment below it, whatever the indentation
            // suggests. Every key is therefore read on its own, and a missing key leaves only its
            // own field empty without skipping the rest.
            if (Request.QueryString["DBType"] != null)
                DBType = clsCryptography.Decrypt(Request.QueryString["DBType"].ToString());
                if (Request.QueryString["BookType"] != null)
                    BookType = clsCryptography.Decrypt(Request.QueryString["BookType"].ToString());
                    if (Request.QueryString["Date"] != null)
                        Date = clsCryptography.Decrypt(Request.QueryString["Date"].ToString());
                        if (Request.QueryString["Equipment"] != null)
                            Equipment = clsCryptography.Decrypt(Request.QueryString["Equipment"].ToString());
                            if (Request.QueryString["EquipmentName"] != null)
                                EquipmentName = clsCryptography.Decrypt(Request.QueryString["EquipmentName"].ToString());
                                if (Request.QueryString["Duration"] != null)
                                    Duration = clsCryptography.Decrypt(Request.QueryString["Duration"].ToString());
                                    if (Request.QueryString["LL"] != null)
                                        LowerLimit = clsCryptography.Decrypt(Request.QueryString["LL"].ToString());
                                        if (Request.QueryString["UL"] != null)
                                            UpperLimit = clsCryptography.Decrypt(Request.QueryString["UL"].ToString());
                                            if (Request.QueryString["Axis"] != null)
                                                Axis = clsCryptography.Decrypt(Request.QueryString["Axis"].ToString());
                                                if (Request.QueryString["ParamType"] != null)
                                                    ParamType = clsCryptography.Decrypt(Request.QueryString["ParamType"].ToString());
            try
            {
                CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();

                //if DBType != string.Empty
                if (DBType != string.Empty)
                {
                    // DBType "1" switches the data layer to the archive database name and "2" to
                    // the history name. Any other non-empty value keeps the data layer's own
                    // default name and sets no session key.
                    if (DBType == "1")
                    {
                        objDataLayer.strDBDatabaseName = objDataLayer.strDBDatabaseName_Archive;
                        Session["IsArchiveDatabase"] = objDataLayer.strDBDatabaseName;
                    }
                    else if (DBType == "2")
                    {
                        objDataLayer.strDBDatabaseName = objDataLayer.strDBDatabaseName_History;
                        Session["IsHistoryDatabase"] = objDataLayer.strDBDatabaseName;
                    }
                }
                else
                {
                    // An empty DBType decrypts the main database name from the DBDatabaseName app
                    // setting. Each branch records the chosen name under its own session key.
                    objDataLayer.strDBDatabaseName = clsCryptography.Decrypt(System.Configuration.ConfigurationManager.AppSettings["DBDatabaseName"].ToString());
                    Session["IsMainDatabase"] = objDataLayer.strDBDatabaseName;
                }

                string ReviewApproveType = string.Empty;

                // Maps book type to the procedure's review/approve type: VDL and RVDL give 0, VRDL
                // and AVDL give 1, and VADL gives 2. Any other book type leaves the value as an
                // empty string.
                if (BookType == "VDL")
                    ReviewApproveType = "0";
                else if (BookType == "VRDL")
                    ReviewApproveType = "1";
                else if (BookType == "VADL")
                    ReviewApproveType = "2";
                else if (BookType == "RVDL")
                    ReviewApproveType = "0";
                else if (BookType == "AVDL")
                    ReviewApproveType = "1";

                // Date must hold two parts separated by '|', for example A|B, which gives A as the
                // start and B as the end. Without the separator, index [1] throws, and the method
                // returns null.
                string dateFrom = Date.Split('|')[0].ToString();
                string dateTo = Date.Split('|')[1].ToString();

                List<SqlParameter> lstSQLParam = new List<SqlParameter>();
                DataSet myDataset = new DataSet();

                // Both dates go in as DateTime parameters. FilterParameter is always empty and
                // OrderBy always 0, so the row order is whatever the procedure returns for 0. The
                // chart titles depend on that order for their first and last timestamps.
                lstSQLParam.Add(objGeneralFunction.GetSqlParameter("@ReportFromDate", dateFrom, System.Data.SqlDbType.DateTime, 0, System.Data.ParameterDirection.Input));
                lstSQLParam.Add(objGeneralFunction.GetSqlParameter("@ReportToDate", dateTo, System.Data.SqlDbType.DateTime, 0, System.Data.ParameterDirection.Input));
                lstSQLParam.Add(objGeneralFunction.GetSqlParameter("@EquipmentName", Equipment, System.Data.SqlDbType.VarChar, 10, System.Data.ParameterDirection.Input));
                lstSQLParam.Add(objGeneralFunction.GetSqlParameter("@FilterParameter", string.Empty, System.Data.SqlDbType.VarChar, 100, System.Data.ParameterDirection.Input));
                lstSQLParam.Add(objGeneralFunction.GetSqlParameter("@Duration", Duration, System.Data.SqlDbType.VarChar, 10, System.Data.ParameterDirection.Input));
                lstSQLParam.Add(objGeneralFunction.GetSqlParameter("@ReviewApproveType", ReviewApproveType, System.Data.SqlDbType.Int, 0, System.Data.ParameterDirection.Input));
                lstSQLParam.Add(objGeneralFunction.GetSqlParameter("@OrderBy", 0, System.Data.SqlDbType.TinyInt, 0, System.Data.ParameterDirection.Input));
                // BindGraph needs these in table 0: LogDateTime, SensorValue1..N,
                // SensorLowerValue1, SensorUpperValue1, ParameterNo and Equipment Type. It also
                // needs a colour row for each sensor series in table 2.
                myDataset = objDataLayer.GetDataSet("EquipmentMasterLog_rpt", lstSQLParam.ToArray(), string.Empty);

                return myDataset;
            }
            catch (Exception exc)
            {
                return null;
            }
        }

        /// <summary>
        /// Builds the chart, writes it to the response as a PDF and ends the request. It returns
        /// early with nothing written when table 0 has no first row or its ParameterNo cannot be
        /// read.
        /// </summary>
        private void BindGraph(DataSet myDataset)
        {
            Chart myChart = new Chart();
            ChartArea myChartArea = new ChartArea("MainArea");

            // Pixel size of the PNG that is later placed in the PDF.
            myChart.Height = 370;
            myChart.Width = 720;

            try
            {
                myChart.Titles.Add("MyGraphTittles1");
                myChart.Titles.Add("MyGraphTittles2");

                // Needs Session["CompanyName"] and at least one row. Any failure in this block is
                // swallowed, so the titles stay without text but the chart is still built.
                myChart.Titles[0].Text = "Company Name: " + Session["CompanyName"].ToString() + " Equipment Name: " + EquipmentName;

                // Uses the first and last rows as the time range, so the title is correct only
                // when the rows arrive in time order.
                myChart.Titles[1].Text = "Records From: " + Convert.ToDateTime(myDataset.Tables[0].Rows[0]["LogDateTime"].ToString()).ToString("dd-MM-yyyy HH:mm:ss")
                                          + " Record To: " + Convert.ToDateTime(myDataset.Tables[0].Rows[myDataset.Tables[0].Rows.Count - 1]["LogDateTime"].ToString()).ToString("dd-MM-yyyy HH:mm:ss");

                myChart.Titles[0].Docking = Docking.Top;
                myChart.Titles[1].Docking = Docking.Top;
            }
            catch (Exception exc)
            {
            }

            int maxSensor = 0;
            try
            {
                // ParameterNo on the first row gives the number of SensorValue columns to chart;
                // for example, 4 means SensorValue1 to SensorValue4. A null dataset or an empty
                // table lands in the catch, and the method ends with nothing rendered.
                maxSensor = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            }
            catch (Exception exc)
            {
                return;
            }

            int i = 1;
            int j = 1;
            // Minimum and maximum for each column, indexed by column number minus 1. The Y axis
            // range is worked out from these later.
            double[] sensorValue = new double[maxSensor];
            double[] sensorValue2 = new double[maxSensor];
            // Legend placement cursor, in percent of the chart area. X moves right after each
            // legend, and Y drops by 3 when a row fills. Legends start at Y 80, below the plot.
            float X = 0;
            float Y = 80;

            // Matches substrings of the first row's type, so any type containing CI, PS, TC, SHC
            // or DC gets temperature-only series. All other types are split into temperature and
            // humidity according to ParamType.
            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CI") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PS") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("TC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("SHC") ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
            {
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                {
                    // For DC equipment the channels are paired, odd columns the upper chamber and
                    // even ones the lower, as the summary page splits them: chamber l of pair k is
                    // SensorValue(2k-2+l). ParameterNo 6 gives six series over SensorValue1 to 6.
                    maxSensor = maxSensor / 2;
                    // Uses integer division, so ParameterNo 5 gives 2 pairs and charts four
                    // columns. The arrays are sized to the full column count so that intColumn - 1
                    // indexes them directly.
                    sensorValue = new double[maxSensor * 2];
                    sensorValue2 = new double[maxSensor * 2];
                    for (int k = 1; k <= maxSensor; k++)
                    {
                        for (int l = 1; l <= 2; l++)
                        {
                            int intColumn = 2 * k - 2 + l;

                            // Compute returns DBNull when a column has no values, and its ToString
                            // is empty, so such a column counts as 0 in the range. Otherwise the
                            // aggregate value is converted to double.
                            sensorValue[intColumn - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + intColumn.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + intColumn.ToString() + "])", string.Empty));
                            sensorValue2[intColumn - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + intColumn.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + intColumn.ToString() + "])", string.Empty));

                            // The series and its legend are keyed by chamber l and pair number i.
                            // The colour row is found by a ParameterName that contains a space,
                            // such as 'Chamber2 Temperature1'. Column 3 of the first matching row
                            // must hold a value that ColorTranslator.FromHtml accepts.
                            myChart.Series.Add("Chamber" + l.ToString() + "Temperature" + i.ToString());
                            myChart.Series["Chamber" + l.ToString() + "Temperature" + i.ToString()].BorderWidth = 1;
                            myChart.Series["Chamber" + l.ToString() + "Temperature" + i.ToString()].Color = System.Drawing.ColorTranslator.FromHtml(myDataset.Tables[2].Select("ParameterName = 'Chamber" + l.ToString() + " Temperature" + i.ToString() + "'")[0][3].ToString());
                            myChart.Series["Chamber" + l.ToString() + "Temperature" + i.ToString()].XAxisType = AxisType.Primary;
                            myChart.Series["Chamber" + l.ToString() + "Temperature" + i.ToString()].XValueType = ChartValueType.DateTime;
                            // Columns[...].ToString() gives just the column name, and a missing
                            // column throws here. The names are resolved against the DataSource
                            // that is set near the end of the method.
                            myChart.Series["Chamber" + l.ToString() + "Temperature" + i.ToString()].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                            myChart.Series["Chamber" + l.ToString() + "Temperature" + i.ToString()].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + intColumn.ToString()].ToString();
                            myChart.Series["Chamber" + l.ToString() + "Temperature" + i.ToString()].ChartType = SeriesChartType.Line;

                            myChart.Legends.Add(new Legend("Chamber" + l.ToString() + "Temperature-" + i.ToString()));

                            myChart.Series["Chamber" + l.ToString() + "Temperature" + i.ToString()].Legend = "Chamber" + l.ToString() + "Temperature-" + i.ToString();
                            myChart.Series["Chamber" + l.ToString() + "Temperature" + i.ToString()].IsVisibleInLegend = true;

                            // With a step of 20, legends sit at X 0, 20, 40, 60 and 80. The sixth
                            // sees X = 100, which is at least 90, so it starts a new row at X 0, Y
                            // 83.
                            if (X >= 90)
                            {
                                X = 0;
                                Y = Y + 3;
                            }
                            myChart.Legends["Chamber" + l.ToString() + "Temperature-" + i.ToString()].Position = new ElementPosition(X, Y, 23, 3);
                            X = X + 20;
                        }
                        // i counts pairs, so both chambers of a pair share the same number i.
                        i++;
                    }
                }
                else
                {
                    // Non-DC temperature-only types get one series per column, named Temperature1
                    // to TemperatureN.
                    for (int i1 = 1; i1 <= maxSensor; i1++)
                    {
                        sensorValue[i1 - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i1.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i1.ToString() + "])", string.Empty));
                        sensorValue2[i1 - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i1.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i1.ToString() + "])", string.Empty));

                        myChart.Series.Add("Temperature" + i1.ToString());
                        myChart.Series["Temperature" + i1.ToString()].BorderWidth = 1;
                        myChart.Series["Temperature" + i1.ToString()].Color = System.Drawing.ColorTranslator.FromHtml(myDataset.Tables[2].Select("ParameterName = 'Temperature" + i1.ToString() + "'")[0][3].ToString());
                        myChart.Series["Temperature" + i1.ToString()].XAxisType = AxisType.Primary;
                        myChart.Series["Temperature" + i1.ToString()].XValueType = ChartValueType.DateTime;
                        myChart.Series["Temperature" + i1.ToString()].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                        myChart.Series["Temperature" + i1.ToString()].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + i1.ToString()].ToString();
                        // Index i1 - 1 is the current series, because this loop adds exactly one
                        // series per column, in order.
                        myChart.Series[i1 - 1].ChartType = SeriesChartType.Line;

                        myChart.Legends.Add(new Legend("Temperature-" + i1.ToString()));

                        myChart.Series["Temperature" + i1.ToString()].Legend = "Temperature-" + i1.ToString();
                        myChart.Series["Temperature" + i1.ToString()].IsVisibleInLegend = true;

                        // With a step of 18, legends sit at X 0, 18, 36, 54 and 72. The sixth sees
                        // X = 90 and wraps to a new row at X 0, Y 83.
                        if (X >= 90)
                        {
                            X = 0;
                            Y = Y + 3;
                        }

                        myChart.Legends["Temperature-" + i1.ToString()].Position = new ElementPosition(X, Y, 19, 3);
                        X = X + 18;
                    }
                }
            }
            else
            {
                // Odd columns are temperatures and even columns are humidities. ParamType "0"
                // charts only the odd columns, "1" only the even ones, and "2" both. i and j
                // number the two kinds separately, so column 3 becomes Temperature2 and column 4
                // becomes Humidity2.
                for (int i1 = 1; i1 <= maxSensor; i1++)
                {
                    sensorValue[i1 - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i1.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i1.ToString() + "])", string.Empty));
                    sensorValue2[i1 - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i1.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i1.ToString() + "])", string.Empty));

                    if (((i1 % 2) != 0) && (ParamType == "0" || ParamType == "2"))
                    {
                        myChart.Series.Add("Temperature" + i.ToString());
                        myChart.Series["Temperature" + i.ToString()].BorderWidth = 1;
                        myChart.Series["Temperature" + i.ToString()].Color = System.Drawing.ColorTranslator.FromHtml(myDataset.Tables[2].Select("ParameterName = 'Temperature" + i.ToString() + "'")[0][3].ToString());
                        myChart.Series["Temperature" + i.ToString()].XAxisType = AxisType.Primary;
                        // Temperatures use the primary Y axis and humidities the secondary Y2
                        // axis, so each kind keeps its own scale.
                        myChart.Series["Temperature" + i.ToString()].YAxisType = AxisType.Primary;
                        myChart.Series["Temperature" + i.ToString()].XValueType = ChartValueType.DateTime;
                        myChart.Series["Temperature" + i.ToString()].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                        myChart.Series["Temperature" + i.ToString()].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + i1.ToString()].ToString();

                        // With "2", series are added one per column, so i1 - 1 is the current one.
                        // With "0", only temperatures are added, so i - 1 is.
                        if (ParamType == "2")
                            myChart.Series[i1 - 1].ChartType = SeriesChartType.Line;
                        else
                            myChart.Series[i - 1].ChartType = SeriesChartType.Line;

                        myChart.Legends.Add(new Legend("Temperature-" + i.ToString()));

                        myChart.Series["Temperature" + i.ToString()].Legend = "Temperature-" + i.ToString();
                        myChart.Series["Temperature" + i.ToString()].IsVisibleInLegend = true;

                        // A step of 25 fits four legends per row, at X 0, 25, 50 and 75. The next
                        // one sees X = 100 and wraps to X 0 one row lower.
                        if (X >= 100)
                        {
                            X = 0;
                            Y = Y + 3;
                        }
                        myChart.Legends["Temperature-" + i.ToString()].Position = new ElementPosition(X, Y, 25, 3);
                        i++;
                        X = X + 25;
                    }
                    else if ((((i1 % 2) == 0) && (ParamType == "1")) || ParamType == "2")
                    {
                        myChart.Series.Add("Humidity" + j.ToString());
                        myChart.Series["Humidity" + j.ToString()].BorderWidth = 1;
                        myChart.Series["Humidity" + j.ToString()].Color = System.Drawing.ColorTranslator.FromHtml(myDataset.Tables[2].Select("ParameterName = 'Humidity" + j.ToString() + "'")[0][3].ToString());
                        myChart.Series["Humidity" + j.ToString()].XAxisType = AxisType.Primary;
                        myChart.Series["Humidity" + j.ToString()].YAxisType = AxisType.Secondary;
                        myChart.Series["Humidity" + j.ToString()].XValueType = ChartValueType.DateTime;
                        myChart.Series["Humidity" + j.ToString()].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                        myChart.Series["Humidity" + j.ToString()].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + i1.ToString()].ToString();

                        // With "2", i1 - 1 is the current series. With "1", only humidities are
                        // added, so j - 1 is.
                        if (ParamType == "2")
                            myChart.Series[i1 - 1].ChartType = SeriesChartType.Line;
                        else
                            myChart.Series[j - 1].ChartType = SeriesChartType.Line;

                        myChart.Legends.Add(new Legend("Humidity-" + j.ToString()));

                        myChart.Series["Humidity" + j.ToString()].Legend = "Humidity-" + j.ToString();
                        myChart.Series["Humidity" + j.ToString()].IsVisibleInLegend = true;

                        if (X >= 100)
                        {
                            X = 0;
                            Y = Y + 3;
                        }
                        myChart.Legends["Humidity-" + j.ToString()].Position = new ElementPosition(X, Y, 25, 3);
                        j++;
                        X = X + 25;
                    }
                }
            }

            // Limit lines are drawn from the SensorLowerValue1 and SensorUpperValue1 values in
            // each row. No colour is set, so the chart palette chooses one, and they stay on the
            // primary Y axis.
            myChart.Series.Add("LowerLimit");

            myChart.Series["LowerLimit"].BorderWidth = 2;
            myChart.Series["LowerLimit"].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
            myChart.Series["LowerLimit"].YValueMembers = myDataset.Tables[0].Columns["SensorLowerValue1"].ToString();
            myChart.Series["LowerLimit"].ChartType = SeriesChartType.Line;

            myChart.Legends.Add(new Legend("LowerLimit"));
            myChart.Series["LowerLimit"].Legend = "LowerLimit";
            myChart.Series["LowerLimit"].IsVisibleInLegend = true;

            // The legend cursor carries on from where the sensor legends stopped.
            if (X >= 100)
            {
                X = 0;
                Y = Y + 3;
            }
            myChart.Legends["LowerLimit"].Position = new ElementPosition(X, Y, 25, 3);
            X = X + 25;

            myChart.Series.Add("UpperLimit");

            myChart.Series["UpperLimit"].BorderWidth = 2;
            myChart.Series["UpperLimit"].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
            myChart.Series["UpperLimit"].YValueMembers = myDataset.Tables[0].Columns["SensorUpperValue1"].ToString();
            myChart.Series["UpperLimit"].ChartType = SeriesChartType.Line;

            myChart.Legends.Add(new Legend("UpperLimit"));
            myChart.Series["UpperLimit"].Legend = "UpperLimit";
            myChart.Series["UpperLimit"].IsVisibleInLegend = true;

            if (X >= 100)
            {
                // Unlike the other legends, this one wraps to X 10 rather than X 0.
                X = 10;
                Y = Y + 3;
            }

            myChart.Legends["UpperLimit"].Position = new ElementPosition(X, Y, 25, 3);
            X = X + 25;

            // Y2 is shown on every chart and carries the humidity series when there are any.
            myChartArea.AxisY2.Enabled = AxisEnabled.True;
            myChartArea.AxisY2.LabelStyle.Enabled = true;

            // When limits come from the query string, Axis "0" applies them to the primary Y axis
            // and any other value applies them to Y2. A limit that does not parse, such as an
            // empty UpperLimit when only LowerLimit was given, falls back to the data minimum
            // minus 5 or the data maximum plus 5.
            if (LowerLimit != "" || UpperLimit != "")
            {
                if (Axis == "0")
                {
                    try
                    {
                        myChartArea.AxisY.Minimum = Convert.ToDouble(LowerLimit);
                    }
                    catch (Exception exc)
                    {
                        // Min and Max read every slot; with ParamType "0" the even (humidity)
                        // columns are in the arrays too and widen the range.
                        myChartArea.AxisY.Minimum = sensorValue.Min() - 5;
                    }
                    try
                    {
                        myChartArea.AxisY.Maximum = Convert.ToDouble(UpperLimit);
                    }
                    catch (Exception exc)
                    {
                        myChartArea.AxisY.Maximum = sensorValue2.Max() + 5;
                    }
                }
                else
                {
                    // Only Y2 is fixed here, and the primary axis keeps automatic scaling, just as
                    // Y2 does in the branch above.
                    try
                    {
                        myChartArea.AxisY2.Minimum = Convert.ToDouble(LowerLimit);
                    }
                    catch (Exception exc)
                    {
                        myChartArea.AxisY2.Minimum = sensorValue.Min() - 5;
                    }
                    try
                    {
                        myChartArea.AxisY2.Maximum = Convert.ToDouble(UpperLimit);
                    }
                    catch (Exception exc)
                    {
                        myChartArea.AxisY2.Maximum = sensorValue2.Max() + 5;
                    }
                }
            }
            else
            {
                // With no limits given, each bound is whichever is wider of the first row's spec
                // limit and the data, padded by 5, and it is applied to both axes. For example, a
                // SensorLowerValue1 of 2 with a data minimum of 4.5 gives a minimum of -3, while a
                // data minimum of 1 gives -4.
                if (Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerValue1"].ToString()) < sensorValue.Min())
                {
                    myChartArea.AxisY.Minimum = Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerValue1"].ToString()) - 5;
                    myChartArea.AxisY2.Minimum = Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerValue1"].ToString()) - 5;
                }
                else
                {
                    myChartArea.AxisY.Minimum = sensorValue.Min() - 5;
                    myChartArea.AxisY2.Minimum = sensorValue.Min() - 5;
                }
                // For example, a SensorUpperValue1 of 40 with a data maximum of 38 gives a maximum
                // of 45 on both axes.
                if (Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperValue1"].ToString()) > sensorValue2.Max())
                {
                    myChartArea.AxisY.Maximum = Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperValue1"].ToString()) + 5;
                    myChartArea.AxisY2.Maximum = Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperValue1"].ToString()) + 5;
                }
                else
                {
                    myChartArea.AxisY.Maximum = sensorValue2.Max() + 5;
                    myChartArea.AxisY2.Maximum = sensorValue2.Max() + 5;
                }
            }

            // Added once its axes are set up. The lookups by "MainArea" below need it to be in the
            // collection.
            myChart.ChartAreas.Add(myChartArea);

            myChart.ChartAreas["MainArea"].AxisX.LabelStyle.Format = "dd-MM-yyyy HH:mm";
            myChart.ChartAreas["MainArea"].AxisX.LabelStyle.Font = new System.Drawing.Font("Arial", 7);
            myChart.ChartAreas["MainArea"].AxisX.MajorGrid.LineWidth = 0;
            myChart.ChartAreas["MainArea"].AxisY.MajorGrid.LineWidth = 0;
            myChart.ChartAreas["MainArea"].AxisY2.MajorGrid.LineWidth = 0;
            myChart.ChartAreas["MainArea"].AxisX.LabelStyle.Angle = -15;

            // The plot covers 8 to 93 percent across and 5 to 65 percent down. That leaves the
            // lower band from Y 80 free for the legend rows and the rotated date labels.
            myChart.ChartAreas["MainArea"].InnerPlotPosition = new ElementPosition(8, 5, 85, 60);

            // This is the binding source for every XValueMember and YValueMembers set above.
            myChart.DataSource = myDataset.Tables[0];

            // The name is unique only down to the second.
            string ImageName = "WebImage" + DateTime.Now.ToString("dd_MM_yyyy_HH_mm_ss") + ".png";
            string DirectoryPath = Server.MapPath("~/GraphImages/");

            // Every file in GraphImages is deleted before the new image is written, so the folder
            // keeps only the latest graph.
            if (Directory.Exists(DirectoryPath))
            {
                String[] files = Directory.GetFiles(DirectoryPath);
                foreach (String file in files)
                {
                    File.Delete(file);
                }
            }

            string ImagePath = Server.MapPath("~/GraphImages/" + ImageName);
            // The PNG on disk is how the chart gets to iTextSharp, which reads it back by path.
            myChart.SaveImage(ImagePath);
            // Landscape A4 with a 50-point margin on each side.
            iTextSharp.text.Document doc = new iTextSharp.text.Document(PageSize.A4.Rotate(), 50, 50, 50, 50);

            using (MemoryStream memoryStream = new MemoryStream())
            {
                PdfWriter writer = PdfWriter.GetInstance(doc, memoryStream);
                doc.Open();
                doc.NewPage();

                iTextSharp.text.Image imgGraph = iTextSharp.text.Image.GetInstance(ImagePath);
                // A one-column table set to the full landscape page width. ExtendLastRow stretches
                // its single row down to the bottom of the page, and the image is centred in that
                // row at its own size, because fit is false.
                PdfPTable tableLayout = new PdfPTable(new float[] { 100f });
                tableLayout.TotalWidth = PageSize.A4.Rotate().Width;
                tableLayout.LockedWidth = true;
                tableLayout.ExtendLastRow = true;

                tableLayout.AddCell(new PdfPCell(imgGraph, false) { Border = 0, HorizontalAlignment = Element.ALIGN_CENTER, VerticalAlignment = Element.ALIGN_MIDDLE });

                doc.Add(tableLayout);
                // Closing the document finishes the PDF into memoryStream. ToArray still returns
                // the bytes even after the stream has been closed.
                doc.Close();

                byte[] bytes = memoryStream.ToArray();
                memoryStream.Close();
                Response.Clear();
                Response.ContentType = "application/pdf";
                // inline lets the browser display the PDF itself. The filename is the trimmed
                // equipment name plus a timestamp to the minute.
                Response.AddHeader("content-disposition", "inline;filename=" + EquipmentName.Trim().ToString() + "_" + DateTime.Now.ToString("yyyy_MM_dd_HH_mm") + ".pdf");
                Response.Buffer = true;
                Response.Cache.SetCacheability(HttpCacheability.NoCache);
                Response.BinaryWrite(bytes);
                // Ends the request, so no page markup is appended after the PDF bytes.
                Response.End();
                Response.Close();
            }
        }
    }
}
