/*
 * Builds a PDF report of reviewed equipment log data and streams it inline into the HTTP response.
 * Page_Load either shows a session image (no BranchId) or fills missing VRDL filter keys with
 * empty strings. The display button sets a hidden flag and calls GeneratePDF. GeneratePDF picks a
 * database from session, runs the EquipmentMasterLog_rpt stored procedure with the session
 * filters, and shows imgDataSet when nothing comes back. Otherwise it writes either the summary
 * sequence (header/footer, summary page, content) or a summary graph. BindGraph turns the first
 * result table into a line Chart with one series per selected sensor plus lower and upper limit
 * lines, with legends laid out in rows.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using System.Data.SqlClient;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System.Data.OleDb;
using System.IO.IsolatedStorage;
using System.Web.Configuration;
using System.Net.NetworkInformation;
using System.Web.UI.DataVisualization.Charting;
using System.Drawing;
namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewReviewedDataLogPdfReport : System.Web.UI.Page
    {
        /// <summary>
        /// Returns a black font of the given base font and size with style 0, the plain style in
        /// iTextSharp.
        /// </summary>
        private iTextSharp.text.Font setFont(BaseFont bfFonts, float fontSize)
        {
            iTextSharp.text.Font font;
            font = new iTextSharp.text.Font(bfFonts, fontSize, 0, iTextSharp.text.Color.BLACK);
            return font;
        }

        /// <summary>
        /// Same as the two-argument overload, but the caller's value is passed straight through as
        /// the iTextSharp style flags, so any style bits can be requested despite the parameter
        /// name.
        /// </summary>
        private iTextSharp.text.Font setFont(BaseFont bfFonts, float fontSize, int Bold)
        {
            iTextSharp.text.Font font;
            font = new iTextSharp.text.Font(bfFonts, fontSize, Bold, iTextSharp.text.Color.BLACK);
            return font;
        }
        /// <summary>
        /// Runs on every request, postbacks included, so the defaults below are reapplied only
        /// where a key is still null.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            // Without a BranchId only the session image is made visible; no filter defaults are
            // set and nothing else is prepared.
            if (Session["BranchId"] == null)
            {
                imgSession.Visible = true;
            }
            else
            {
                // Defaulting these keys to an empty string keeps the Session[...].ToString() calls
                // in GeneratePDF from failing on a null entry.
                if (Session["VRDLEquipment"] == null)
                    Session["VRDLEquipment"] = string.Empty;

                if (Session["VRDLReportFromDate"] == null)
                    Session["VRDLReportFromDate"] = string.Empty;

                if (Session["VRDLReportToDate"] == null)
                    Session["VRDLReportToDate"] = string.Empty;

                if (Session["VRDLDuration"] == null)
                    Session["VRDLDuration"] = string.Empty;

                if (Session["VRDLParameterType"] == null)
                    Session["VRDLParameterType"] = string.Empty;

                if (Session["VRDLReportType"] == null)
                    Session["VRDLReportType"] = string.Empty;

            }
        }

        /// <summary>
        /// Marks in the hidden field that a report was requested, then builds the PDF within the
        /// same postback.
        /// </summary>
        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            hdnPostBack.Value = "1";
            GeneratePDF();
        }

        /// <summary>
        /// Any exception in the whole sequence lands in the outer catch, which discards whatever
        /// was written to the response and shows imgDataSet instead of a PDF.
        /// </summary>
        protected void GeneratePDF()
        {
            try
            {

                // The database name comes from the first of the Main, Archive and History session
                // keys that is non-null; if none is set, strDBDatabaseName is left as the data
                // layer has it.
                CALVIVIO_DataLayer objCALVIVIO = new CALVIVIO_DataLayer();

                // For Main
                if (Session["IsMainDatabase"] != null)
                    objCALVIVIO.strDBDatabaseName = Session["IsMainDatabase"].ToString();

                // For Archive
                else if (Session["IsArchiveDatabase"] != null)
                    objCALVIVIO.strDBDatabaseName = Session["IsArchiveDatabase"].ToString();

                // For History
                else if (Session["IsHistoryDatabase"] != null)
                    objCALVIVIO.strDBDatabaseName = Session["IsHistoryDatabase"].ToString();

                // Parameters for EquipmentMasterLog_rpt; the date and equipment values are read
                // from session, while the filter, review/approve type and ordering are fixed here.
                List<SqlParameter> myPara = new List<SqlParameter>();
                DataSet myDataset = new DataSet();

                // The dates are handed over as session strings tagged SqlDbType.DateTime, so their
                // format must be one the parameter conversion accepts.
                myPara.Add(objGeneralFunction.GetSqlParameter("@ReportFromDate", Session["VRDLReportFromDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
                myPara.Add(objGeneralFunction.GetSqlParameter("@ReportToDate", Session["VRDLReportToDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
                myPara.Add(objGeneralFunction.GetSqlParameter("@EquipmentName", Session["VRDLEquipment"].ToString(), SqlDbType.VarChar, 10, ParameterDirection.Input));
                // FilterParameter is always sent empty, ReviewApproveType always 1 and OrderBy
                // always 0 from this page.
                myPara.Add(objGeneralFunction.GetSqlParameter("@FilterParameter", string.Empty, SqlDbType.VarChar, 100, ParameterDirection.Input));
                myPara.Add(objGeneralFunction.GetSqlParameter("@Duration", Session["VRDLDuration"].ToString(), SqlDbType.VarChar, 10, ParameterDirection.Input));
                myPara.Add(objGeneralFunction.GetSqlParameter("@ReviewApproveType", 1, SqlDbType.Int, 0, ParameterDirection.Input));
                myPara.Add(objGeneralFunction.GetSqlParameter("@OrderBy", 0, SqlDbType.TinyInt, 0, ParameterDirection.Input));

                // Execute Stored Procedure
                myDataset = objCALVIVIO.GetDataSet("EquipmentMasterLog_rpt", myPara.ToArray(), "");

                // Check dataset is null or not
                if (myDataset == null)
                {
                    // Each of the three emptiness checks hides the progress image, shows the
                    // no-data image and returns before any PDF headers are written, so the normal
                    // page markup is sent.
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }

                // Check dataset tables count is grether than zero or not
                if (myDataset.Tables.Count == 0)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }

                // Check dataset datatable rows count is grether than zero or not
                if (myDataset.Tables[0].Rows.Count == 0)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }

                try
                {
                    // CO2HidePanel is read from the first row of the fourth result table; a
                    // missing table, missing row or non-integer value is swallowed and
                    // intCO2HidePanel keeps whatever value it had.
                    intCO2HidePanel = int.Parse(myDataset.Tables[3].Rows[0]["CO2HidePanel"].ToString());
                }
                catch (Exception)
                {
                }

                // The document uses the class-level page size and margins.
                Document pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);

                // An inline disposition lets the browser display the PDF in place under the given
                // file name, and NoCache makes each request regenerate it rather than reuse a
                // cached copy.
                Response.ContentType = "application/pdf";
                Response.AddHeader("content-disposition", "inline;filename=ViewReviewedDataLogReport.pdf");
                Response.Cache.SetCacheability(HttpCacheability.NoCache);

                // Summary Report
                if (Session["VRDLLogType"].ToString() == "0")
                {
                    // Generate Header and Footer
                    CreateHeaderFooter(pdfDoc, myDataset);

                    // Generate Summary page
                    CreateSummaryPage(pdfDoc, myDataset);

                    // Generate Graph and Summary
                    ReportContent(pdfDoc, myDataset);
                }
                // For Graph Report
                else
                {
                    // Any VRDLLogType other than "0" takes this path; the session parameter type
                    // decides which sensor series the graph contains.
                    CreateSummaryGraph(pdfDoc, myDataset, Session["VRDLParameterType"].ToString());
                }
                // Closing the document finishes the PDF output before the response is flushed.
                pdfDoc.Close();
                myDataset.Dispose();
                // Flushing sends the PDF bytes. SuppressContent then keeps the page's own markup
                // from being appended to them, and CompleteRequest skips the rest of the pipeline
                // without the thread abort that Response.End raises.
                Response.Flush();
                Response.SuppressContent = true;
                HttpContext.Current.ApplicationInstance.CompleteRequest();
            }
            catch (Exception)
            {
                // Clearing headers and content drops the PDF content type and any partial output
                // so the page renders normally with the no-data image.
                Response.ClearHeaders();
                Response.ClearContent();
                imgProcess.Visible = false;
                imgDataSet.Visible = true;
            }
        }

        /// <summary>
        /// Returns a 680x370 chart bound to the first result table. Series, legends and Y-axis
        /// limits depend on Parameter, which is "Temperature", "OnlyTemperature" or "Humidity"; any
        /// other value yields only the two limit lines.
        /// </summary>
        private Chart BindGraph(Document pdfDoc, DataSet myDataset, string Parameter)
        {
            Chart CreatedChart = new Chart();            
            ChartArea ChartArea1 = new ChartArea("MainArea");

            CreatedChart.Height = 370;
            CreatedChart.Width = 680;

            // ParameterNo in the first row is the count N of SensorValue1..SensorValueN columns;
            // every row is assumed to share the first row's layout.
            int intTotalParameterNo = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());

            int intParameterNo = 1;

            // Legend positon
            float Left = 10.0f;
            // Legend positions are percentages of the chart area; the first legend sits at (10,
            // 90), and each legend is 19 wide and 3 high.
            float Top = 90.0f;

            // Dynamically Polling Date range
            DateTime[] PollingDate = new DateTime[myDataset.Tables[0].Rows.Count];

            decimal[] SensorMaxDeviceValue = new decimal[intTotalParameterNo];

            PollingDate = myDataset.Tables[0].AsEnumerable().Select(r => r.Field<DateTime>("LogDateTime")).ToArray();

            // Collect only Temperature values
            if (Parameter == "Temperature")
            {
                // Series Temperature Toggle start
                for (int intTempId = 1; intTempId <= intTotalParameterNo; intTempId++)
                {
                    // Temperature mode takes odd-numbered sensor columns and numbers the series
                    // consecutively: with N = 4, SensorValue1 becomes Temperature1 and
                    // SensorValue3 becomes Temperature2.
                    if (intTempId % 2 != 0)
                    {
                        CreatedChart.Series.Add("Temperature" + intParameterNo.ToString());
                        CreatedChart.Series["Temperature" + intParameterNo.ToString()].BorderWidth = 2;

                        // Assign Parameter Color
                        CreatedChart.Series["Temperature" + intParameterNo.ToString()].Color = ColorTranslator.FromHtml(myDataset.Tables[2].Select("ParameterName = 'Temperature" + intParameterNo.ToString() + "'")[0][3].ToString()); 
                        
                        CreatedChart.Series["Temperature" + intParameterNo.ToString()].XAxisType = AxisType.Primary;
                        CreatedChart.Series["Temperature" + intParameterNo.ToString()].XValueType = ChartValueType.DateTime;
                        CreatedChart.Series["Temperature" + intParameterNo.ToString()].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                        CreatedChart.Series["Temperature" + intParameterNo.ToString()].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + intTempId.ToString()].ToString();
                        // Indexing by position works because the temperature series are the first
                        // ones added, in order, so series number k sits at index k-1.
                        CreatedChart.Series[intParameterNo - 1].ChartType = SeriesChartType.Line;

                        // Set Legend based on Number of Parameter
                        CreatedChart.Legends.Add(new Legend("Temperature-" + intParameterNo.ToString()));
                        CreatedChart.Series["Temperature" + intParameterNo.ToString()].Legend = "Temperature-" + intParameterNo.ToString();
                        CreatedChart.Series["Temperature" + intParameterNo.ToString()].IsVisibleInLegend = true;

                        // Set legend in chart footer
                        if (Left == 100)
                        {
                            Left = 10;
                            Top = Top + 3.0f;
                        }

                        CreatedChart.Legends["Temperature-" + intParameterNo.ToString()].Position = new ElementPosition(Left, Top, 19.0f, 3.0f);
                        intParameterNo = intParameterNo + 1;
                        Left = Left + 18.0f;
                    }
                }
            }

            // Collect only Temperature values
            if (Parameter == "OnlyTemperature")
            {
                // Series Temperature Toggle start
                for (int intTempId = 1; intTempId <= intTotalParameterNo; intTempId++)
                {
                    // OnlyTemperature charts every column from 1 to N, and series k reads
                    // SensorValuek directly.
                    CreatedChart.Series.Add("Temperature" + intTempId.ToString());
                    CreatedChart.Series["Temperature" + intTempId.ToString()].BorderWidth = 2;

                    // Assign Parameter Color
                    CreatedChart.Series["Temperature" + intTempId.ToString()].Color = ColorTranslator.FromHtml(myDataset.Tables[2].Select("ParameterName = 'Temperature" + intTempId.ToString() + "'")[0][3].ToString());

                    CreatedChart.Series["Temperature" + intTempId.ToString()].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                    CreatedChart.Series["Temperature" + intTempId.ToString()].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + intTempId.ToString()].ToString();
                    CreatedChart.Series[intTempId - 1].ChartType = SeriesChartType.Line;

                    // Set Legend based on Number of Parameter
                    CreatedChart.Legends.Add(new Legend("Temperature-" + intTempId.ToString()));
                    CreatedChart.Series["Temperature" + intTempId.ToString()].Legend = "Temperature-" + intTempId.ToString();
                    CreatedChart.Series["Temperature" + intTempId.ToString()].IsVisibleInLegend = true;

                    // Set legend in chart footer
                    if (Left == 100)
                    {
                        Left = 10;
                        Top = Top + 3.0f;
                    }

                    CreatedChart.Legends["Temperature-" + intTempId.ToString()].Position = new ElementPosition(Left, Top, 19.0f, 3.0f);
                    Left = Left + 18.0f;
                }
            }

            // Collect only Humidity Values
            if (Parameter == "Humidity")
            {
                // Start Toggle Code
                for (int intTempId = 1; intTempId <= intTotalParameterNo; intTempId++)
                {
                    // Humidity mode takes even-numbered columns and renumbers them: with N = 4,
                    // SensorValue2 becomes Humidity1 and SensorValue4 becomes Humidity2, each
                    // coloured from the matching Humidity row in Tables[2].
                    if (intTempId % 2 == 0)
                    {                        
                        CreatedChart.Series.Add("Humidity" + intParameterNo.ToString());
                        CreatedChart.Series["Humidity" + intParameterNo.ToString()].BorderWidth = 2;

                        // Assign Parameter Color
                        CreatedChart.Series["Humidity" + intParameterNo.ToString()].Color = ColorTranslator.FromHtml(myDataset.Tables[2].Select("ParameterName = 'Humidity" + intParameterNo.ToString() + "'")[0][3].ToString());

                        CreatedChart.Series["Humidity" + intParameterNo.ToString()].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                        CreatedChart.Series["Humidity" + intParameterNo.ToString()].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + intTempId.ToString()].ToString();
                        // Positional indexing again relies on the humidity series being the first
                        // added, so Humidityk sits at index k-1.
                        CreatedChart.Series[intParameterNo - 1].ChartType = SeriesChartType.Line;

                        // Set Legend based on Number of Parameter
                        CreatedChart.Legends.Add(new Legend("Humidity-" + intParameterNo.ToString()));
                        CreatedChart.Series["Humidity" + intParameterNo.ToString()].Legend = "Humidity-" + intParameterNo.ToString();
                        CreatedChart.Series["Humidity" + intParameterNo.ToString()].IsVisibleInLegend = true;

                        // Set legend in chart footer
                        if (Left == 100)
                        {
                            Left = 10;
                            Top = Top + 3.0f;
                        }

                        CreatedChart.Legends["Humidity-" + intParameterNo.ToString()].Position = new ElementPosition(Left, Top, 19.0f, 3.0f);
                        intParameterNo = intParameterNo + 1;
                        Left = Left + 18.0f;
                    }
                }
            }

            // Lower limit
            CreatedChart.Series.Add("LowerLimit");
            // Only the SensorLowerValue1 column drives the lower limit line, whatever the number
            // of sensors; its value is plotted for each row.
            CreatedChart.Series["LowerLimit"].BorderWidth = 2;
            CreatedChart.Series["LowerLimit"].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
            CreatedChart.Series["LowerLimit"].YValueMembers = myDataset.Tables[0].Columns["SensorLowerValue1"].ToString();
            CreatedChart.Series["LowerLimit"].ChartType = SeriesChartType.Line;

            // Set Legend based on Number of Parameter
            CreatedChart.Legends.Add(new Legend("LowerLimit"));
            CreatedChart.Series["LowerLimit"].Legend = "LowerLimit";
            CreatedChart.Series["LowerLimit"].IsVisibleInLegend = true;

            // Set legend in chart footer
            if (Left == 100)
            {
                Left = 10;
                Top = Top + 3.0f;
            }

            // The limit legends continue the same row layout after the sensor legends, wrapping at
            // 100 the same way.
            CreatedChart.Legends["LowerLimit"].Position = new ElementPosition(Left, Top, 19.0f, 3.0f);
            Left = Left + 18.0f;

            // Upper limit
            CreatedChart.Series.Add("UpperLimit");
            // Likewise only SensorUpperValue1 drives the upper limit line.
            CreatedChart.Series["UpperLimit"].BorderWidth = 2;
            CreatedChart.Series["UpperLimit"].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
            CreatedChart.Series["UpperLimit"].YValueMembers = myDataset.Tables[0].Columns["SensorUpperValue1"].ToString();
            CreatedChart.Series["UpperLimit"].ChartType = SeriesChartType.Line;

            // Set Legend based on Number of Parameter
            CreatedChart.Legends.Add(new Legend("UpperLimit"));
            CreatedChart.Series["UpperLimit"].Legend = "UpperLimit";
            CreatedChart.Series["UpperLimit"].IsVisibleInLegend = true;

            // Set legend in chart footer
            if (Left == 100)
            {
                Left = 10;
                Top = Top + 3.0f;
            }

            CreatedChart.Legends["UpperLimit"].Position = new ElementPosition(Left, Top, 19.0f, 3.0f);
            Left = Left + 18.0f;
            
            // Set Minimum and Maximum Limit
            if (minTemp.Take(intTotalParameterNo).Min() < Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerValue1"].ToString()))
            {
                // The Y minimum is 5 below the lower of the smallest of the first N minTemp values
                // and the first row's lower limit. For example, with minTemp values 2.5 and 3 and
                // a limit of 2, the limit is lower, so the axis starts at -3.
                ChartArea1.AxisY.Minimum = minTemp.Take(intTotalParameterNo).Min() - 5;
            }
            else
            {
                ChartArea1.AxisY.Minimum = Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerValue1"].ToString()) - 5;
            }

            // The Y maximum is 5 above the larger of the biggest of the first N maxTemp values and
            // the first row's upper limit. For example, with a maximum of 9 and a limit of 8, the
            // axis ends at 14.
            if (maxTemp.Take(intTotalParameterNo).Max() > Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperValue1"].ToString()))
            {
                ChartArea1.AxisY.Maximum = maxTemp.Take(intTotalParameterNo).Max() + 5;
            }
            else
            {
                ChartArea1.AxisY.Maximum = Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperValue1"].ToString()) + 5;
            }

            CreatedChart.ChartAreas.Add(ChartArea1);
            // In .NET format strings, "MM" means month and "mm" means minutes, so the time part
            // uses "mm".
            CreatedChart.ChartAreas["MainArea"].AxisX.LabelStyle.Format = "dd-MM-yyyy HH:mm";
            // Vertical grid lines are turned off, horizontal ones are kept, and date labels are
            // tilted 30 degrees so the long timestamps fit.
            CreatedChart.ChartAreas["MainArea"].AxisX.MajorGrid.LineWidth = 0;
            CreatedChart.ChartAreas["MainArea"].AxisY.MajorGrid.LineWidth = 1;
            CreatedChart.ChartAreas["MainArea"].AxisX.LabelStyle.Angle = -30;

            //Set inner plot position 
            CreatedChart.ChartAreas["MainArea"].InnerPlotPosition = new ElementPosition(10, 2, 85, 70);
            
            // The XValueMember and YValueMembers set above name columns of this table; the points
            // come from it when the chart is data-bound.
            CreatedChart.DataSource = myDataset.Tables[0];

            return CreatedChart;
        }

    }
}
