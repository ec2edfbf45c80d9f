/*
 * Serves the approved data-log report as a PDF built from the result of the EquipmentMasterLog_rpt
 * stored procedure, filtered by values held in session. Page_Load checks that the session is still
 * alive and defaults the filter keys to empty strings. The button click then calls GeneratePDF,
 * which runs the query, switches the response to an inline PDF and passes the DataSet either to
 * the tabular report builders or to the trending-graph builder, depending on VADLLogType.
 * BindGraph turns that same DataSet into a line chart of sensor series with lower and upper limit
 * lines. If no data comes back or rendering throws, the page stays HTML and shows imgDataSet
 * instead.
 */
#region "Imports..."
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using Microsoft.Win32;

using System.Drawing;
using Drawing = System.Drawing;
using System.Drawing.Imaging;




using System.Web.UI.DataVisualization.Charting;


using iTextSharp.text;
using iTextSharp.text.pdf;
#endregion

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewApprovedDataLogPdfReport : System.Web.UI.Page
    {
        #region "Controls..."
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        /// <summary>
        /// Set to "1" by the button handler; it keeps that value in the HTML page that is rendered
        /// when PDF generation falls back.
        /// </summary>
        protected global::System.Web.UI.WebControls.HiddenField hdnPostBack;
        protected global::System.Web.UI.WebControls.Button btnDisplayReport;
        protected global::System.Web.UI.HtmlControls.HtmlImage imgProcess;
        /// <summary>
        /// Shown alone when BranchId is missing from session, which Page_Load treats as an expired
        /// session.
        /// </summary>
        protected global::System.Web.UI.HtmlControls.HtmlImage imgSession;
        /// <summary>
        /// Shown, with imgProcess hidden, whenever the query returns no tables or no rows, or
        /// whenever PDF generation throws.
        /// </summary>
        protected global::System.Web.UI.HtmlControls.HtmlImage imgDataSet;
        #endregion

        #region "Font Function..."
        /// <summary>
        /// Returns a black font of the given size in NORMAL style. The overload below passes its
        /// int straight through as the iTextSharp style, so any style constant can be given there,
        /// not only bold.
        /// </summary>
        iTextSharp.text.Font setFont(BaseFont bfFonts, float fontSize)
        {
            iTextSharp.text.Font ft = new iTextSharp.text.Font(bfFonts, fontSize, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK);
            return ft;
        }
        iTextSharp.text.Font setFont(BaseFont bfFonts, float fontSize, int Bold)
        {
            iTextSharp.text.Font ft = new iTextSharp.text.Font(bfFonts, fontSize, Bold, iTextSharp.text.Color.BLACK);
            return ft;
        }
        #endregion

        #region "Page Load..."
        /// <summary>
        /// Page_Load runs on every request, including the button postback, before the click
        /// handler. The defaults set here let GeneratePDF call ToString on these session keys
        /// without a null check.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            //   Check page session expire or not
            if (Session["BranchId"] == null)
            {
                // The session keys are left alone and nothing else is rendered for the report.
                imgSession.Visible = true;
                return;
            }
            else
            {
                if (Session["VADLEquipment"] == null)
                    Session["VADLEquipment"] = string.Empty;

                if (Session["VADLReportFromDate"] == null)
                    Session["VADLReportFromDate"] = string.Empty;

                if (Session["VADLReportToDate"] == null)
                    Session["VADLReportToDate"] = string.Empty;

                if (Session["VADLDuration"] == null)
                    Session["VADLDuration"] = string.Empty;

                if (Session["VADLParameterType"] == null)
                    Session["VADLParameterType"] = string.Empty;
                
                 if (Session["VADLReportType"] == null)
                    Session["VADLReportType"] = string.Empty;
            }
          
        }
        #endregion

        #region "Generate PDF Button Click..."
        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            // This is set before generation starts, so a fallback to HTML renders the form with
            // hdnPostBack already at "1".
            hdnPostBack.Value = "1";
            GeneratePDF();
        }
        #endregion

        #region "Generate PDF..."
        /// <summary>
        /// The order of work is query, guard against empty results, switch the response to PDF,
        /// build the document, then end the request. Every failure path ends in the same visible
        /// state: imgProcess hidden and imgDataSet shown.
        /// </summary>
        protected void GeneratePDF()
        {
            try
            {
                //   Create instance with class functions
                CALVIVIO_DataLayer objCalvivioDataLayer = new CALVIVIO_DataLayer();

                // The database is picked by priority: main, then archive, then history. If none of
                // the three keys is set, strDBDatabaseName keeps whatever value the data layer
                // gave it.
                if (Session["IsMainDatabase"] != null)
                    objCalvivioDataLayer.strDBDatabaseName = Session["IsMainDatabase"].ToString();
                else if (Session["IsArchiveDatabase"] != null)
                    objCalvivioDataLayer.strDBDatabaseName = Session["IsArchiveDatabase"].ToString();
                else if (Session["IsHistoryDatabase"] != null)
                    objCalvivioDataLayer.strDBDatabaseName = Session["IsHistoryDatabase"].ToString();

                List<SqlParameter> sqlPara = new List<SqlParameter>();
                DataSet myDataSet = new DataSet();

                
                // The report range comes straight from the session strings. Both dates are
                // declared as DateTime parameters, and the conversion is left to GetSqlParameter.
                sqlPara.Add(objGeneralFunction.GetSqlParameter("@ReportFromDate", Session["VADLReportFromDate"].ToString(),
                     SqlDbType.DateTime, 0, ParameterDirection.Input));

                sqlPara.Add(objGeneralFunction.GetSqlParameter("@ReportToDate", Session["VADLReportToDate"].ToString(),
                    SqlDbType.DateTime, 0, ParameterDirection.Input));

                sqlPara.Add(objGeneralFunction.GetSqlParameter("@EquipmentName", Session["VADLEquipment"].ToString(),
                    SqlDbType.VarChar, 10, ParameterDirection.Input));

                // On this page FilterParameter is always empty, and ReviewApproveType and OrderBy
                // are fixed at 2 and 0.
                sqlPara.Add(objGeneralFunction.GetSqlParameter("@FilterParameter", string.Empty,
                    SqlDbType.VarChar, 100, ParameterDirection.Input));

                sqlPara.Add(objGeneralFunction.GetSqlParameter("@Duration", Session["VADLDuration"].ToString(),
                    SqlDbType.VarChar, 10, ParameterDirection.Input));

                sqlPara.Add(objGeneralFunction.GetSqlParameter("@ReviewApproveType", 2,
                SqlDbType.Int, 0, ParameterDirection.Input));

                sqlPara.Add(objGeneralFunction.GetSqlParameter("@OrderBy", 0,
                    SqlDbType.TinyInt, 0, ParameterDirection.Input));
           


                // Later code reads table 0 (log rows with LogDateTime, SensorValueN and the limit
                // columns), table 2 (per-parameter colour in column index 3) and table 3
                // (CO2HidePanel).
                myDataSet = objCalvivioDataLayer.GetDataSet("EquipmentMasterLog_rpt", sqlPara.ToArray(), "");

                // A null result and a result with zero tables are handled the same way as an empty
                // first table below.
                if ((myDataSet == null) || myDataSet.Tables.Count == 0)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }

                //   If Data Count = 0, whole process should be stopped
                if (myDataSet.Tables[0].Rows.Count == 0)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }

                //   To get value of CO2hidePanel
                try
                {
                    // A missing table 3, an empty table 3 or a value that is not an integer is
                    // swallowed here. In that case intCO2HidePanel keeps its earlier value.
                    intCO2HidePanel = int.Parse(myDataSet.Tables[3].Rows[0]["CO2HidePanel"].ToString());
                }
                catch (Exception)
                { 
                }

                //   Create document for report
                iTextSharp.text.Document pdfDoc = new iTextSharp.text.Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);

                // The response is switched to PDF before anything is rendered. An exception after
                // this point falls into the catch block below, which clears these headers and the
                // output.
                Response.ContentType = "application/pdf";
                // With "inline", the browser shows the PDF in place rather than saving it, and the
                // file name is only a suggestion.
                Response.AddHeader("content-disposition", "inline;filename=ViewApprovedDataLogReport.pdf");
                // No-cache makes each click produce a fresh report rather than a cached copy of an
                // earlier range.
                Response.Cache.SetCacheability(HttpCacheability.NoCache);
                
                // "0" selects the tabular log report: header and footer first, then the summary
                // page, then the content. Any other value produces only the trending graph for the
                // chosen parameter type.
                if (Session["VADLLogType"].ToString() == "0")
                {
                    //   Create header, footer, trending graph for Log Report Type only
                    CreateHeaderFooter(pdfDoc, myDataSet);
                    CreateSummaryPage(pdfDoc, myDataSet);
                    ReportContent(pdfDoc, myDataSet);
                }
                else
                {
                    //   Create Trending graph report
                    CreateSummaryGraph(pdfDoc, myDataSet, Session["VADLParameterType"].ToString());
                }

                // Closing the document finalises the PDF. SuppressContent and CompleteRequest then
                // stop the page's own HTML from being appended after the PDF bytes.
                pdfDoc.Close();
                Response.Flush();
                Response.SuppressContent = true;
                HttpContext.Current.ApplicationInstance.CompleteRequest();
                // The DataSet is disposed only on success. On the catch path it is simply dropped.
                myDataSet.Dispose();
            }
            catch (Exception)
            {
                // Headers and buffered output are cleared first, so any partial PDF bytes and the
                // PDF content type are discarded before the page falls back to HTML.
                Response.ClearHeaders();
                Response.ClearContent();
                Response.ContentType = "text/html";
                imgProcess.Visible = false;
                imgDataSet.Visible = true;
                return;
            }
        }
        #endregion

        #region "Summary Graph Function..."

        #region "Bind graph"
        /// <summary>
        /// Builds, but does not render, a line chart over table 0. Parameter picks the sensor
        /// series: "Temperature" uses the odd sensor columns, "Humidity" the even ones, and
        /// "OnlyTemperature" all of them. Limit lines and a Y range padded by 5 are always added.
        /// An unrecognised Parameter still gets the two limit series.
        /// </summary>
        private Chart BindGraph(iTextSharp.text.Document pdfDoc, DataSet myDataset, string Parameter)
        {
            Chart Chart1 = new Chart();
            ChartArea mainArea = new ChartArea("MainArea");
            
            //     Chart Size Define
            Chart1.Height = 370;
            // These are pixel sizes. All ElementPosition values below are percentages of this
            // area.
            Chart1.Width = 680;

            //     Get Parameter Number
            int intParameterCount = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            
            //     Set Temperature Series
            int intTemperatureSeries = 1;
            // Legends start at 10% across and 90% down, below the plot area, which ends at 72%
            // height. Each one is 19% wide and 3% tall.
            float xLegendSize = 10;
            float yLegendSize = 90;

            //     Get DateTime Series
            DateTime[] lstDate = new DateTime[myDataset.Tables[0].Rows.Count];
            lstDate = myDataset.Tables[0].AsEnumerable().Select(r => r.Field<DateTime>("LogDateTime")).ToArray();
            decimal[] lstTemperature = new decimal[intParameterCount];
            // Sensor columns alternate between temperature and humidity. With ParameterNo 4,
            // SensorValue1 becomes Temperature1 and SensorValue3 becomes Temperature2.
            // intTemperatureSeries numbers only the series actually added.
            if (Parameter == "Temperature")
            {
                //     Loop for Temperature Series
                for (int i = 1; i <= intParameterCount; i++)
                {
                    //     Check Temperature or Humidity Flow
                    if (i % 2 != 0)
                    {
                        //     Create New Series
                        Chart1.Series.Add("Temperature" + intTemperatureSeries);
                        Chart1.Series["Temperature" + intTemperatureSeries].BorderWidth = 2;
                        // Table 2 must contain a row whose ParameterName is exactly
                        // "TemperatureN". Otherwise indexing [0] throws. The colour is an HTML
                        // colour string in column index 3.
                        Chart1.Series["Temperature" + intTemperatureSeries].Color = ColorTranslator.FromHtml(myDataset.Tables[2].Select("ParameterName = 'Temperature" + intTemperatureSeries + "'")[0][3].ToString());
                        Chart1.Series["Temperature" + intTemperatureSeries].XAxisType = AxisType.Primary;
                        Chart1.Series["Temperature" + intTemperatureSeries].XValueType = ChartValueType.DateTime;
                        Chart1.Series["Temperature" + intTemperatureSeries].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                        Chart1.Series["Temperature" + intTemperatureSeries].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + i].ToString();
                        // The position index and the name refer to the same series, because series
                        // are added in order from index 0 and the counter starts at 1.
                        Chart1.Series[intTemperatureSeries - 1].ChartType = SeriesChartType.Line;
                        Chart1.Legends.Add(new Legend("Temperature-" + intTemperatureSeries));
                        Chart1.Series["Temperature" + intTemperatureSeries].Legend = "Temperature-" + intTemperatureSeries;
                        Chart1.Series["Temperature" + intTemperatureSeries].IsVisibleInLegend = true;
                        // Legends advance 18% at a time: 10, 28, 46, 64, 82, then 100. At 100 the
                        // next legend wraps to x 10 and moves 3% lower, so each row holds five
                        // legends.
                        if (xLegendSize == 100)
                        {
                            xLegendSize = 10;
                            yLegendSize += 3;
                        }
                        Chart1.Legends["Temperature-" + intTemperatureSeries].Position = new ElementPosition(xLegendSize, yLegendSize, 19, 3);
                        intTemperatureSeries = intTemperatureSeries + 1;
                        xLegendSize += 18;
                    }
                }
            }
            // Every sensor column is plotted here, so SensorValue3 becomes Temperature3. Table 2
            // then needs a TemperatureN row for each i up to ParameterNo.
            if (Parameter == "OnlyTemperature")
            {
                //     Loop for Temperature Series
                for (int i = 1; i <= intParameterCount; i++)
                {
                    //     Create New Series
                    Chart1.Series.Add("Temperature" + i);
                    Chart1.Series["Temperature" + i].BorderWidth = 2;
                    Chart1.Series["Temperature" + i].Color = ColorTranslator.FromHtml(myDataset.Tables[2].Select("ParameterName = 'Temperature" + i + "'")[0][3].ToString());
                    Chart1.Series["Temperature" + i].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                    Chart1.Series["Temperature" + i].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + i].ToString();
                    Chart1.Series[i - 1].ChartType = SeriesChartType.Line;
                    Chart1.Legends.Add(new Legend("Temperature-" + i));
                    Chart1.Series["Temperature" + i].Legend = "Temperature-" + i;
                    Chart1.Series["Temperature" + i].IsVisibleInLegend = true;
                    if (xLegendSize == 100)
                    {
                        xLegendSize = 10;
                        yLegendSize += 3;
                    }
                    Chart1.Legends["Temperature-" + i].Position = new ElementPosition(xLegendSize, yLegendSize, 19, 3);
                    xLegendSize += 18;
                }
            }
            //     Set Humidity Series
            if (Parameter == "Humidity")
            {
                //     Loop for Humidity Series
                for (int i = 1; i <= intParameterCount; i++)
                {
                    //     Check Temperature or Humidity Flow
                    if (i % 2 == 0)
                    {
                        //     Create New Series
                        Chart1.Series.Add("Humidity" + intTemperatureSeries);
                        Chart1.Series["Humidity" + intTemperatureSeries].BorderWidth = 2;
                        // The humidity numbering reuses intTemperatureSeries starting at 1, so
                        // SensorValue2 becomes Humidity1 and SensorValue4 becomes Humidity2. Each
                        // one needs a matching HumidityN row in table 2.
                        Chart1.Series["Humidity" + intTemperatureSeries].Color = ColorTranslator.FromHtml(myDataset.Tables[2].Select("ParameterName = 'Humidity" + intTemperatureSeries + "'")[0][3].ToString());
                        Chart1.Series["Humidity" + intTemperatureSeries].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                        Chart1.Series["Humidity" + intTemperatureSeries].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + i].ToString();
                        Chart1.Series[intTemperatureSeries - 1].ChartType = SeriesChartType.Line;
                        Chart1.Legends.Add(new Legend("Humidity-" + intTemperatureSeries));
                        Chart1.Series["Humidity" + intTemperatureSeries].Legend = "Humidity-" + intTemperatureSeries;
                        Chart1.Series["Humidity" + intTemperatureSeries].IsVisibleInLegend = true;
                        if (xLegendSize == 100)
                        {
                            xLegendSize = 10;
                            yLegendSize += 3;
                        }
                        Chart1.Legends["Humidity-" + intTemperatureSeries].Position = new ElementPosition(xLegendSize, yLegendSize, 19, 3);
                        intTemperatureSeries = intTemperatureSeries + 1;
                        xLegendSize += 18;
                    }
                }
            }

            //     Set LowerLimit Series
            Chart1.Series.Add("LowerLimit");
            // The limit lines are read per row from SensorLowerValue1 and SensorUpperValue1, so a
            // limit that changes over time shows as a step in the line.
            Chart1.Series["LowerLimit"].BorderWidth = 2;
            Chart1.Series["LowerLimit"].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
            Chart1.Series["LowerLimit"].YValueMembers = myDataset.Tables[0].Columns["SensorLowerValue1"].ToString();
            Chart1.Series["LowerLimit"].ChartType = SeriesChartType.Line;
            Chart1.Legends.Add(new Legend("LowerLimit"));
            Chart1.Series["LowerLimit"].Legend = "LowerLimit";
            Chart1.Series["LowerLimit"].IsVisibleInLegend = true;
            // This wrap test uses 100 and resets to 10, the same as the series loops.
            if (xLegendSize == 100)
            {
                xLegendSize = 10;
                yLegendSize += 3;
            }
            // The limit legends continue from wherever the sensor legends stopped. For example,
            // with two temperature series, LowerLimit sits at x 46 and UpperLimit at x 64.
            Chart1.Legends["LowerLimit"].Position = new ElementPosition(xLegendSize, yLegendSize, 19, 3);
            xLegendSize += 18;
            
            
            //     Add in new series: UpperLimit
            Chart1.Series.Add("UpperLimit");
            Chart1.Series["UpperLimit"].BorderWidth = 2;
            Chart1.Series["UpperLimit"].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
            Chart1.Series["UpperLimit"].YValueMembers = myDataset.Tables[0].Columns["SensorUpperValue1"].ToString();
            Chart1.Series["UpperLimit"].ChartType = SeriesChartType.Line;
            Chart1.Legends.Add(new Legend("UpperLimit"));
            Chart1.Series["UpperLimit"].Legend = "UpperLimit";
            Chart1.Series["UpperLimit"].IsVisibleInLegend = true;
            if (xLegendSize == 100)
            {
                xLegendSize = 10;
                yLegendSize += 3;
            }
            Chart1.Legends["UpperLimit"].Position = new ElementPosition(xLegendSize, yLegendSize, 19, 3);
            xLegendSize += 18;
            // The Y minimum is 5 below the lower of two values: the smallest of the first
            // ParameterNo minTemp entries, or the first row's lower limit. For example, minimums
            // of 2 and 6 with a limit of 4 give -3. The first row's limit is used even if later
            // rows differ.
            if (minTemp.Take(intParameterCount).Min() < Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerValue1"].ToString()))
            {
                mainArea.AxisY.Minimum = minTemp.Take(intParameterCount).Min() - 5;
            }
            else
            {
                mainArea.AxisY.Minimum = Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerValue1"].ToString()) - 5;
            }

            // This mirrors the minimum. For example, maximums of 30 and 26 with an upper limit of
            // 25 give an axis maximum of 35.
            if (maxTemp.Take(intParameterCount).Max() > Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperValue1"].ToString()))
            {
                mainArea.AxisY.Maximum = maxTemp.Take(intParameterCount).Max() + 5;
            }
            else
            {
                mainArea.AxisY.Maximum = Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperValue1"].ToString()) + 5;
            }

            //       Add in ChartArea into Chart
            Chart1.ChartAreas.Add(mainArea);
            //       Set DateTimeFormat for AxisX
            Chart1.ChartAreas["MainArea"].AxisX.LabelStyle.Format = "dd-MM-yyyy HH:mm";
            //       Remove margin of AxisX
            Chart1.ChartAreas["MainArea"].AxisX.IsMarginVisible = false;
            // Vertical grid lines are switched off and horizontal ones are kept at width 1, so
            // readings are compared against value levels.
            Chart1.ChartAreas["MainArea"].AxisX.MajorGrid.LineWidth = 0;
            Chart1.ChartAreas["MainArea"].AxisY.MajorGrid.LineWidth = 1;
            //       Angle for date show on axisx
            Chart1.ChartAreas["MainArea"].AxisX.LabelStyle.Angle = -30;
            //       Define Position and Size
            Chart1.ChartAreas["MainArea"].InnerPlotPosition = new ElementPosition(10, 2, 85, 70);
            //       Fill up data
            Chart1.DataSource = myDataset.Tables[0];
            
            // The series only name their columns. Their points come from table 0 through
            // DataSource when the caller data-binds the chart.
            return Chart1;
        }
        #endregion
        #endregion
    }
}
