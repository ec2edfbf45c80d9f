/*
 * Serves a data-log report as a PDF in the HTTP response, built from search criteria already saved
 * in session. Page_Load only checks that a branch is in session and seeds the criteria keys with
 * empty strings. The button click then runs GeneratePDF, which picks a database from session and
 * fetches a multi-table DataSet for the equipment and date range. It then writes either header,
 * summary and content pages or a single summary graph. BindGraph turns that DataSet into a line
 * chart: sensor columns from table 0, series colours from table 2, lower and upper limit lines,
 * and a Y range derived from the limits and minTemp/maxTemp. When there is no data or an error,
 * the page renders as HTML showing the imgDataSet image instead of a PDF.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System.Data.SqlClient;
using System.Drawing.Imaging;
using iTextSharp.text.xml;
using System.Web.UI.DataVisualization.Charting;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewDataLogPdfReport : System.Web.UI.Page
    {
        /// <summary>
        /// Page controls used as status flags: imgSession is shown when no branch is in session,
        /// imgDataSet when the query returns nothing or generation fails, and imgProcess is hidden
        /// in both of those fallback paths.
        /// </summary>
        protected System.Web.UI.HtmlControls.HtmlForm form1;
        protected HiddenField hdnPostBack;
        protected Button btnDisplayReport;
        protected System.Web.UI.HtmlControls.HtmlImage imgProcess;
        protected System.Web.UI.HtmlControls.HtmlImage imgSession;
        protected System.Web.UI.HtmlControls.HtmlImage imgDataSet;

        /// <summary>
        /// Builds a normal-weight black font of the given size from an iTextSharp base font.
        /// </summary>
        Font setFont(BaseFont bfFonts, float fontSize)
        {
            Font myFont = new Font(bfFonts, fontSize, Font.NORMAL, Color.BLACK);
            return myFont;
        }

        /// <summary>
        /// Same as the two-argument overload, but the style flags are passed through as Bold, so
        /// callers can pass an iTextSharp style value such as Font.BOLD; the colour stays black.
        /// </summary>
        Font setFont(BaseFont bfFonts, float fontSize, int Bold)
        {
            Font myFont = new Font(bfFonts, fontSize, Bold, Color.BLACK);
            return myFont;
        }

        #region Page Load
        protected void Page_Load(object sender, EventArgs e)
        {
            #region User Session Checking
            // Without BranchId the session is treated as expired: only the session image is shown
            // and the criteria keys are left untouched.
            if (Session["BranchId"] == null)
            {
                imgSession.Visible = true;
            }
            else
            {
                // Each report criterion missing from session is set to an empty string so that the
                // ToString calls in GeneratePDF don't throw on a fresh session; values already
                // present are kept.
                if (Session["VDLEquipment"] == null) { Session["VDLEquipment"] = string.Empty; }
                if (Session["VDLReportFromDate"] == null) { Session["VDLReportFromDate"] = string.Empty; }
                if (Session["VDLReportToDate"] == null) { Session["VDLReportToDate"] = string.Empty; }
                if (Session["VDLDuration"] == null) { Session["VDLDuration"] = string.Empty; }
                if (Session["VDLParameterType"] == null) { Session["VDLParameterType"] = string.Empty; }
                if (Session["VDLReportType"] == null) { Session["VDLReportType"] = string.Empty; }
            }
            #endregion
        }
        #endregion

        #region Display PDF FIle Based on Search Criteria Data
        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            // The flag is set before generation, so if GeneratePDF falls back to rendering HTML
            // the page comes back with hdnPostBack already at "1".
            hdnPostBack.Value = "1";
            GeneratePDF();
        }

        #endregion

        #region Generates PDF File

        protected void GeneratePDF()
        {
            try
            {
                CALVIVIO_DataLayer objda = new CALVIVIO_DataLayer();
                // Database choice follows a priority: the main database name wins, then archive,
                // then history. If none of the three keys is present, strDBDatabaseName keeps
                // whatever value the data layer object starts with.
                if (Session["IsMainDatabase"] != null) objda.strDBDatabaseName = Session["IsMainDatabase"].ToString();
                else if (Session["IsArchiveDatabase"] != null) objda.strDBDatabaseName = Session["IsArchiveDatabase"].ToString();
                else if (Session["IsHistoryDatabase"] != null) objda.strDBDatabaseName = Session["IsHistoryDatabase"].ToString();
                List<SqlParameter> lstSqlParameter = new List<SqlParameter>();
                DataSet dsLogData = new DataSet();
                // Dates, equipment and duration come straight from the session strings seeded in
                // Page_Load; the filter is always empty, and the review type and ordering are
                // fixed at 0.
                lstSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ReportFromDate", Session["VDLReportFromDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
                lstSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ReportToDate", Session["VDLReportToDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
                lstSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentName", Session["VDLEquipment"].ToString(), SqlDbType.VarChar, 10, ParameterDirection.Input));
                lstSqlParameter.Add(objGeneralFunction.GetSqlParameter("@FilterParameter", string.Empty, SqlDbType.VarChar, 100, ParameterDirection.Input));
                lstSqlParameter.Add(objGeneralFunction.GetSqlParameter("@Duration", Session["VDLDuration"].ToString(), SqlDbType.VarChar, 10, ParameterDirection.Input));
                lstSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ReviewApproveType", 0, SqlDbType.Int, 0, ParameterDirection.Input));
                lstSqlParameter.Add(objGeneralFunction.GetSqlParameter("@OrderBy", 0, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                // The result holds several tables: table 0 has the log rows, table 2 the parameter
                // colours read in BindGraph, and table 3 the CO2HidePanel value read below.
                dsLogData = objda.GetDataSet("EquipmentMasterLog_rpt", lstSqlParameter.ToArray(), "");
                #region Condition to Check Whether DB having Records for Selected Conditions
                // A missing result and an empty first table both end the request as a normal HTML
                // page showing the no-data image, before any PDF headers are written.
                if (dsLogData == null || dsLogData.Tables.Count == 0)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }
                if (dsLogData.Tables[0].Rows.Count == 0)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }
                // If table 3 or its first row is missing, or the value isn't an integer, the
                // exception is swallowed and intCO2HidePanel keeps its previous value.
                try
                {
                    intCO2HidePanel = int.Parse(dsLogData.Tables[3].Rows[0]["CO2HidePanel"].ToString());; //CO2 Hide Panel to Hide Three Overall Labels "Maximum, Minimum and Average"
                }
                catch (Exception) { }
                #endregion
                // Headers are set before any content is produced, so the browser shows the result
                // inline as ViewDataLogReport.pdf and does not cache it.
                Document pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);
                Response.ContentType = "application/pdf";
                Response.AddHeader("content-disposition", "inline;filename=ViewDataLogReport.pdf");
                Response.Cache.SetCacheability(HttpCacheability.NoCache);
                // A log type of "0" builds the full report in this order: header and footer, then
                // the summary page, then the log content. Any other value produces only the
                // summary graph for the selected parameter type.
                if (Session["VDLLogType"].ToString() == "0")
                {
                    CreateHeaderFooter(pdfDoc, dsLogData);
                    CreateSummaryPage(pdfDoc, dsLogData);
                    ReportContent(pdfDoc, dsLogData);
                }
                else
                {
                    CreateSummaryGraph(pdfDoc, dsLogData, Session["VDLParameterType"].ToString());
                }
                // Closing the document finishes it before the buffered response is flushed.
                // SuppressContent then stops the page's own HTML from being appended after the PDF
                // bytes, and CompleteRequest skips the remaining pipeline events.
                pdfDoc.Close();
                Response.Flush();
                Response.SuppressContent = true;
                HttpContext.Current.ApplicationInstance.CompleteRequest();
                dsLogData.Dispose();
            }
            catch (Exception ex)
            {
                // On any failure the full exception goes to the trace, the PDF headers and
                // buffered content are discarded, and the response is switched back to HTML so the
                // page renders with the no-data image.
                System.Diagnostics.Trace.TraceError(ex.ToString());
                Response.ClearHeaders();
                Response.ClearContent();
                Response.ContentType = "text/html";
                imgProcess.Visible = false;
                imgDataSet.Visible = true;
            }
        }
 
        #endregion

        #region Bind Graph
        /// <summary>
        /// Builds a 680 by 370 pixel line chart from the log DataSet. The Parameter value picks
        /// which SensorValue columns become series, each coloured from table 2; lower and upper
        /// limit series and a Y-axis range are then added. Series refer to table 0 columns only by
        /// name through the chart's DataSource, so points appear only once the chart is data-bound.
        /// </summary>
        private Chart BindGraph(Document pdfDoc, DataSet myDataset, string Parameter)
        {
            Chart newChart = new Chart();
            ChartArea mainChartArea = new ChartArea("MainArea");

            #region Set Dimensions
            newChart.Height = 370;
            newChart.Width = 680;
            #endregion
            #region Bind Temperature, Humidity Values in Graph
            // totalSensors is the number of SensorValue columns, read from ParameterNo in the
            // first row. i numbers the plotted series in the Temperature and Humidity branches,
            // starting at 1.
            int totalSensors = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString()), i = 1;
            // Legend positions are percentages of the chart: legendRow is the X offset and
            // legendColumn the Y offset, so legends run left to right near the bottom and wrap
            // downward.
            float legendRow = 10, legendColumn = 90;

            DateTime[] xValues = new DateTime[myDataset.Tables[0].Rows.Count];
            decimal[] yValues = new decimal[totalSensors];
            xValues  = myDataset.Tables[0].AsEnumerable().Select(r => r.Field<DateTime>("LogDateTime")).ToArray();
            if (Parameter == "Temperature")
            {
                // Sensor columns alternate temperature and humidity, so odd SensorValue columns
                // are temperatures; with totalSensors = 4, Temperature1 reads SensorValue1 and
                // Temperature2 reads SensorValue3.
                for (int seriesCount = 1; seriesCount <= totalSensors; seriesCount++)
                {
                    if ((seriesCount % 2) != 0)
                    {
                        newChart.Series.Add("Temperature" + i.ToString());
                        newChart.Series["Temperature" + i.ToString()].BorderWidth = 2;
                        // The colour is column 3 of the table 2 row whose ParameterName matches
                        // the series name, parsed as an HTML colour; if no row matches, indexing
                        // [0] throws.
                        newChart.Series["Temperature" + i.ToString()].Color = System.Drawing.ColorTranslator.FromHtml(
                            myDataset.Tables[2].Select("ParameterName = 'Temperature" + i.ToString() + "'")[0][3].ToString());
                        newChart.Series["Temperature" + i.ToString()].XAxisType = AxisType.Primary;
                        newChart.Series["Temperature" + i.ToString()].XValueType = ChartValueType.DateTime;
                        newChart.Series["Temperature" + i.ToString()].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                        newChart.Series["Temperature" + i.ToString()].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + seriesCount.ToString()].ToString();
                        // Series are added in order and the limit series come later, so index i -
                        // 1 is the series just created.
                        newChart.Series[i - 1].ChartType = SeriesChartType.Line;
                        //Legends
                        newChart.Legends.Add(new Legend("Temperature-" + i.ToString()));
                        newChart.Series["Temperature" + i.ToString()].Legend = "Temperature-" + i.ToString();
                        newChart.Series["Temperature" + i.ToString()].IsVisibleInLegend = true;
                        // Legends step 18 across starting from 10: 10, 28, 46, 64, 82. The sixth
                        // finds legendRow exactly 100, so it wraps to 10 and moves 3 down to 93.
                        if (legendRow == 100)
                        {
                            legendRow = 10;
                            legendColumn += 3;
                        }
                        newChart.Legends["Temperature-" + i.ToString()].Position = new ElementPosition(legendRow, legendColumn, 19, 3);
                        i++;
                        legendRow += 18;
                    }
                }
            }
            else if (Parameter == "OnlyTemperature")
            {
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                {

                }
                else
                {
                    // Every SensorValue column is plotted here, one series per sensor numbered
                    // like its column, so Temperature3 reads SensorValue3.
                    for (int seriesCount = 1; seriesCount <= totalSensors; seriesCount++)
                    {
                        newChart.Series.Add("Temperature" + seriesCount.ToString());
                        newChart.Series["Temperature" + seriesCount.ToString()].BorderWidth = 2;
                        newChart.Series["Temperature" + seriesCount.ToString()].Color = System.Drawing.ColorTranslator.FromHtml(
                            myDataset.Tables[2].Select("ParameterName = 'Temperature" + seriesCount.ToString() + "'")[0][3].ToString());
                        newChart.Series["Temperature" + seriesCount.ToString()].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                        newChart.Series["Temperature" + seriesCount.ToString()].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + seriesCount.ToString()].ToString();
                        newChart.Series[seriesCount - 1].ChartType = SeriesChartType.Line;
                        //Legends
                        newChart.Legends.Add(new Legend("Temperature-" + seriesCount.ToString()));
                        newChart.Series["Temperature" + seriesCount.ToString()].Legend = "Temperature-" + seriesCount.ToString();
                        newChart.Series["Temperature" + seriesCount.ToString()].IsVisibleInLegend = true;
                        if (legendRow == 100)
                        {
                            legendRow = 10;
                            legendColumn += 3;
                        }
                        newChart.Legends["Temperature-" + seriesCount.ToString()].Position = new ElementPosition(legendRow, legendColumn, 19, 3);
                        legendRow += 18;
                    }
                }
            }
            else if (Parameter == "Humidity")
            {
                for (int seriesCount = 1; seriesCount <= totalSensors; seriesCount++)
                {
                    // Even columns are humidities: with totalSensors = 4, Humidity1 reads
                    // SensorValue2 and Humidity2 reads SensorValue4. The colour lookup uses the
                    // Humidity name counted by i.
                    if ((seriesCount % 2) == 0)
                    {
                        newChart.Series.Add("Humidity" + i.ToString());
                        newChart.Series["Humidity" + i.ToString()].BorderWidth = 2;
                        newChart.Series["Humidity" + i.ToString()].Color = System.Drawing.ColorTranslator.FromHtml(
                            myDataset.Tables[2].Select("ParameterName = 'Humidity" + i.ToString() + "'")[0][3].ToString());
                        newChart.Series["Humidity" + i.ToString()].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                        newChart.Series["Humidity" + i.ToString()].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + seriesCount.ToString()].ToString();
                        newChart.Series[i - 1].ChartType = SeriesChartType.Line;
                        //Legends
                        newChart.Legends.Add(new Legend("Humidity-" + i.ToString()));
                        newChart.Series["Humidity" + i.ToString()].Legend = "Humidity-" + i.ToString();
                        newChart.Series["Humidity" + i.ToString()].IsVisibleInLegend = true;
                        if (legendRow == 100)
                        {
                            legendRow = 10;
                            legendColumn += 3;
                        }
                        newChart.Legends["Humidity-" + i.ToString()].Position = new ElementPosition(legendRow, legendColumn, 19, 3);
                        i++;
                        legendRow += 18;
                    }
                }
            }
            else if (Parameter == "Chamber1")
            {
                // Chamber legends start at the left edge and slightly higher, at 87, with a step
                // of 20 and 23-wide boxes; Count numbers the Chamber1 series from 1.
                int Count = 1;
                legendRow = 0;
                legendColumn = 87;
                for (int seriesCount = 1; seriesCount <= totalSensors; seriesCount++)
                {
                    
                    // Odd SensorValue columns belong to chamber 1. The table 2 lookup name
                    // contains a space, 'Chamber1 Temperature1', while the series and legend names
                    // do not.
                    if ((seriesCount % 2) != 0)
                    {
                        newChart.Series.Add("Chamber1Temperature" + Count.ToString());
                        newChart.Series["Chamber1Temperature" + Count.ToString()].BorderWidth = 2;
                        newChart.Series["Chamber1Temperature" + Count.ToString()].Color = System.Drawing.ColorTranslator.FromHtml(
                            myDataset.Tables[2].Select("ParameterName = 'Chamber1 Temperature" + Count.ToString() + "'")[0][3].ToString());
                        newChart.Series["Chamber1Temperature" + Count.ToString()].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                        newChart.Series["Chamber1Temperature" + Count.ToString()].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + seriesCount.ToString()].ToString();
                        newChart.Series[Count - 1].ChartType = SeriesChartType.Line;
                        //Legends
                        newChart.Legends.Add(new Legend("Chamber1Temperature" + Count.ToString()));
                        newChart.Series["Chamber1Temperature" + Count.ToString()].Legend = "Chamber1Temperature" + Count.ToString();
                        newChart.Series["Chamber1Temperature" + Count.ToString()].IsVisibleInLegend = true;
                        // Steps of 20 give 0, 20, 40, 60, 80; at 100 the >= 90 test wraps
                        // legendRow to 0 and moves legendColumn down 3, from 87 to 90.
                        if (legendRow >= 90)
                        {
                            legendRow = 0;
                            legendColumn += 3;
                        }
                        newChart.Legends["Chamber1Temperature" + Count.ToString()].Position = new ElementPosition(legendRow, legendColumn, 23, 3);
                        legendRow += 20;
                        Count++;
                    }
                }
            }
            else
            {
                // Any Parameter value not matched above lands here, not only a chamber 2 value,
                // and the even SensorValue columns are plotted as Chamber2Temperature series.
                int Count = 1;
                legendRow = 0;
                legendColumn = 87;
                for (int seriesCount = 1; seriesCount <= totalSensors; seriesCount++)
                {
                    if ((seriesCount % 2) == 0)
                    {
                        newChart.Series.Add("Chamber2Temperature" + Count.ToString());
                        newChart.Series["Chamber2Temperature" + Count.ToString()].BorderWidth = 2;
                        newChart.Series["Chamber2Temperature" + Count.ToString()].Color = System.Drawing.ColorTranslator.FromHtml(
                            myDataset.Tables[2].Select("ParameterName = 'Chamber2 Temperature" + Count.ToString() + "'")[0][3].ToString());
                        newChart.Series["Chamber2Temperature" + Count.ToString()].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                        newChart.Series["Chamber2Temperature" + Count.ToString()].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + seriesCount.ToString()].ToString();
                        newChart.Series[Count - 1].ChartType = SeriesChartType.Line;
                        //Legends
                        newChart.Legends.Add(new Legend("Chamber2Temperature" + Count.ToString()));
                        newChart.Series["Chamber2Temperature" + Count.ToString()].Legend = "Chamber2Temperature" + Count.ToString();
                        newChart.Series["Chamber2Temperature" + Count.ToString()].IsVisibleInLegend = true;
                        if (legendRow >= 90)
                        {
                            legendRow = 0;
                            legendColumn += 3;
                        }
                        newChart.Legends["Chamber2Temperature" + Count.ToString()].Position = new ElementPosition(legendRow, legendColumn, 23, 3);
                        legendRow += 20;
                        Count++;
                    }
                }
            }
            #endregion
            #region Bind Lower And Upper Limit Value Series
            //Bind Lower Limit Value Series
            newChart.Series.Add("LowerLimit");
            // The limit lines read SensorLowerValue1 and SensorUpperValue1 from every log row.
            // They are added after the sensor series, so the index-based ChartType calls above
            // still address sensor series.
            newChart.Series["LowerLimit"].BorderWidth = 2;
            newChart.Series["LowerLimit"].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
            newChart.Series["LowerLimit"].YValueMembers = myDataset.Tables[0].Columns["SensorLowerValue1"].ToString();
            newChart.Series["LowerLimit"].ChartType = SeriesChartType.Line;
            
            //Legends For Lower Limit Value
            newChart.Legends.Add(new Legend("LowerLimit"));
            newChart.Series["LowerLimit"].Legend = "LowerLimit";
            newChart.Series["LowerLimit"].IsVisibleInLegend = true;
            // The limit legends continue from wherever the sensor legends stopped. With two
            // Temperature series from totalSensors = 4, legendRow is 46, so LowerLimit sits at 46
            // and UpperLimit at 64.
            if (legendRow >= 90)
            {
                legendRow = 0;
                legendColumn += 3;              
            }
            newChart.Legends["LowerLimit"].Position = new ElementPosition(legendRow, legendColumn, 19, 3);
            legendRow += 18;

            //Bind Upper Limit Value Series
            newChart.Series.Add("UpperLimit");
            newChart.Series["UpperLimit"].BorderWidth = 2;
            newChart.Series["UpperLimit"].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
            newChart.Series["UpperLimit"].YValueMembers = myDataset.Tables[0].Columns["SensorUpperValue1"].ToString();
            newChart.Series["UpperLimit"].ChartType = SeriesChartType.Line;
            
            //Legends For Upper Limit Value
            newChart.Legends.Add(new Legend("UpperLimit"));
            newChart.Series["UpperLimit"].Legend = "UpperLimit";
            newChart.Series["UpperLimit"].IsVisibleInLegend = true;
            if (legendRow >= 90)
            {
                legendRow = 0;
                legendColumn += 3;
            }
            newChart.Legends["UpperLimit"].Position = new ElementPosition(legendRow, legendColumn, 19, 3);
            legendRow += 18;
            #endregion
            #region Graph Min, Max and Series Style
            // The Y minimum is 5 below the lower of two values: the smallest of the first
            // totalSensors minTemp entries and the first row's lower limit. For example, 18
            // against a limit of 20 gives 13, while 22 against 20 gives 15.
            if (minTemp.Take(totalSensors).Min() < Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerValue1"].ToString()))
                mainChartArea.AxisY.Minimum = minTemp.Take(totalSensors).Min() -5 ;
            else
                mainChartArea.AxisY.Minimum = Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerValue1"].ToString()) - 5;

            // The upper bound mirrors this: 5 above whichever is larger, the biggest of the first
            // totalSensors maxTemp entries or the first row's upper limit, so 32 against a limit
            // of 30 gives 37.
            if (maxTemp.Take(totalSensors).Max() > Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperValue1"].ToString()))
                mainChartArea.AxisY.Maximum = maxTemp.Take(totalSensors).Max() + 5;
            else
                mainChartArea.AxisY.Maximum = Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperValue1"].ToString()) + 5;

            newChart.ChartAreas.Add(mainChartArea);
            // X labels show day, month, year, hours and minutes, slanted at -30 degrees so long
            // timestamps fit.
            newChart.ChartAreas["MainArea"].AxisX.LabelStyle.Format = "dd-MM-yyyy HH:mm";
            newChart.ChartAreas["MainArea"].AxisX.MajorGrid.LineWidth = 0;
            newChart.ChartAreas["MainArea"].AxisY.MajorGrid.LineWidth = 1;
            newChart.ChartAreas["MainArea"].AxisX.LabelStyle.Angle = -30;
            // The inner plot fills 85 by 70 percent of the chart area, starting 10 in and 2 down,
            // which leaves room below for the slanted date labels and the legends.
            newChart.ChartAreas["MainArea"].InnerPlotPosition = new ElementPosition(10, 2, 85, 70);
            // The series were given column names only; binding to table 0 is what later fills
            // their points.
            newChart.DataSource = myDataset.Tables[0];
            #endregion            
            return newChart;
        }
        #endregion
    }
}
