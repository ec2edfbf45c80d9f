/*
 * Builds a PDF summary of one equipment's logged sensor readings and streams it back as the HTTP
 * response when the display button is clicked. Page_Load checks the session and fills any missing
 * report filter keys with empty strings, so the click path can call ToString on them. GeneratePDF
 * passes those keys as stored procedure parameters and picks the database from session flags. It
 * then writes into one iTextSharp Document in a fixed order: header and footer, a per-channel
 * minimum, maximum and average summary, and finally the log rows drawn by the View Data Log report
 * class. An empty result or any exception leaves the normal page in place with the no-data image
 * shown instead of a PDF.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using AjaxControlToolkit;

//For PDF
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ReviewDataLogPdfReport : System.Web.UI.Page
    {
        /// <summary>
        /// Controls declared in the page markup. imgProcess, imgSession and imgDataSet act as
        /// status images that the code shows or hides when no PDF is produced.
        /// </summary>
        protected HtmlForm form1;
        protected HiddenField hdnPostBack;
        protected ScriptManager ScriptManager1;
        protected Button btnDisplayReport;
        protected HtmlImage imgProcess;
        protected HtmlImage imgSession;
        protected HtmlImage imgDataSet;
        protected HtmlGenericControl chart;
        protected AjaxControlToolkit.LineChart ajxRDLReportChart;

        /// <summary>
        /// Returns a black, normal-style font built from the given base font and size. The summary
        /// code builds some fonts directly and others through this method or the overload below.
        /// </summary>
        iTextSharp.text.Font setFont(BaseFont bfFonts, float fontSize)
        {
            iTextSharp.text.Font fontParameter = new iTextSharp.text.Font(bfFonts, fontSize, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK);
            return fontParameter;
        }

        /// <summary>
        /// Same as the overload above, but the style comes from the caller as any iTextSharp Font
        /// style constant; the summary labels pass NORMAL and BOLD.
        /// </summary>
        iTextSharp.text.Font setFont(BaseFont bfFonts, float fontSize, int Bold)
        {
            iTextSharp.text.Font fontParameter = new iTextSharp.text.Font(bfFonts, fontSize, Bold, iTextSharp.text.Color.BLACK);
            return fontParameter;
        }

        /// <summary>
        /// Runs on every request, including the button postback, and does so before the click
        /// handler.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            // Evaluates any data-binding expressions in the page head.
            this.Page.Header.DataBind();
            // Without a branch in the session, the page only shows the session image and skips the
            // defaults below. If the report keys are also absent, a later click reads a null value
            // and ends in GeneratePDF's catch block.
            if (Session["BranchId"] == null)
            {
                imgSession.Visible = true;
                return;
            }
            else
            {
                // Each report key that the PDF code reads with ToString is set to an empty string
                // when it is missing, so those calls never meet null. Existing values are left as
                // they are.
                if (Session["RVDLEquipment"] == null) Session["RVDLEquipment"] = string.Empty;
                if (Session["RVDLReportFromDate"] == null) Session["RVDLReportFromDate"] = string.Empty;
                if (Session["RVDLReportToDate"] == null) Session["RVDLReportToDate"] = string.Empty;
                if (Session["RVDLDuration"] == null) Session["RVDLDuration"] = string.Empty;
                if (Session["RVDLParameterType"] == null) Session["RVDLParameterType"] = string.Empty;
                if (Session["RVDLReportType"] == null) Session["RVDLReportType"] = string.Empty;
            }
        }

        /// <summary>
        /// Marks the postback in the hidden field, then builds and streams the PDF in the same
        /// request.
        /// </summary>
        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            hdnPostBack.Value = "1";
            //start - PDF
            GeneratePDF();
            //end - PDF
        }

        /// <summary>
        /// Fetches the report data set and, when its first table has rows, streams a PDF of it.
        /// When there is no data, or when any step throws, it hides imgProcess and shows imgDataSet
        /// so the page renders normally.
        /// </summary>
        protected void GeneratePDF()
        {
            try
            {
                CALVIVIO_DataLayer calvivioDataLayer = new CALVIVIO_DataLayer();
                // The first database flag that is set wins, in the order main, then archive, then
                // history. When none is set, strDBDatabaseName is not assigned here.
                if (Session["IsMainDatabase"] != null)
                    calvivioDataLayer.strDBDatabaseName = Session["IsMainDatabase"].ToString();
                else if (Session["IsArchiveDatabase"] != null)
                    calvivioDataLayer.strDBDatabaseName = Session["IsArchiveDatabase"].ToString();
                else if (Session["IsHistoryDatabase"] != null)
                    calvivioDataLayer.strDBDatabaseName = Session["IsHistoryDatabase"].ToString();
                // Parameters for EquipmentMasterLog_rpt. The date range, equipment and duration
                // come from the session as strings, each with its SQL type and size. The filter is
                // empty, and the review/approve type and the order are fixed at 0.
                List<SqlParameter> iParams = new List<SqlParameter>();
                DataSet myDataset = new DataSet();
                iParams.Add(objGeneralFunction.GetSqlParameter("@ReportFromDate", Session["RVDLReportFromDate"].ToString(), SqlDbType.DateTime, 0));
                iParams.Add(objGeneralFunction.GetSqlParameter("@ReportToDate", Session["RVDLReportToDate"].ToString(), SqlDbType.DateTime, 0));
                iParams.Add(objGeneralFunction.GetSqlParameter("@EquipmentName", Session["RVDLEquipment"].ToString(), SqlDbType.VarChar, 10));
                iParams.Add(objGeneralFunction.GetSqlParameter("@FilterParameter", string.Empty, SqlDbType.VarChar, 100));
                iParams.Add(objGeneralFunction.GetSqlParameter("@Duration", Session["RVDLDuration"].ToString(), SqlDbType.VarChar, 10));
                iParams.Add(objGeneralFunction.GetSqlParameter("@ReviewApproveType", 0, SqlDbType.Int));
                iParams.Add(objGeneralFunction.GetSqlParameter("@OrderBy", 0, SqlDbType.TinyInt));
                myDataset = calvivioDataLayer.GetDataSet("EquipmentMasterLog_rpt", iParams.ToArray(), "");
                // A null result or a set with no tables is handled like an empty first table
                // below: no PDF is written and the no-data image is shown.
                if ((myDataset == null) || (myDataset.Tables.Count == 0))
                {
                    imgProcess.Visible = false; imgDataSet.Visible = true;
                    return;
                }
                // Every later step reads row 0 of the first table, so that row must exist before
                // any output starts.
                if (myDataset.Tables[0].Rows.Count == 0)
                {
                    imgProcess.Visible = false; imgDataSet.Visible = true;
                    return;
                }
                try
                {
                    // The fourth table's first row may carry CO2HidePanel. If that table, row or
                    // column is missing, or the value is not an integer, the exception is
                    // swallowed and intCO2HidePanel keeps the value it already had.
                    intCO2HidePanel = Int32.Parse(myDataset.Tables[3].Rows[0]["CO2HidePanel"].ToString());
                }
                catch (Exception)
                {
                }
                // One Document receives all three sections and is closed only after all of them
                // have been added.
                Document pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);
                // Marks the reply as a PDF named ReviewDataLogReport.pdf, shown inline and not
                // cached. These headers are set before any section is written.
                Response.ContentType = "application/pdf";
                Response.AddHeader("content-disposition", "inline;filename=" + "ReviewDataLogReport" + ".pdf");
                Response.Cache.SetCacheability(HttpCacheability.NoCache);
                // The sections are added in this order, so the summary comes before the log rows
                // in the output.
                CreateHeaderFooter(pdfDoc, myDataset);
                CreateSummaryPage(pdfDoc, myDataset);
                ReportContent(pdfDoc, myDataset);
                pdfDoc.Close();
                // After the document is closed, the buffered output is flushed, further page
                // rendering is suppressed and the request is ended early. This keeps page markup
                // from being appended after the PDF bytes.
                Response.Flush();
                Response.SuppressContent = true;
                HttpContext.Current.ApplicationInstance.CompleteRequest();
                myDataset.Dispose();
            }
            catch (Exception)
            {
                // On failure, the headers and any partial body are discarded. The ordinary page is
                // then returned with the no-data image instead of a PDF.
                Response.ClearHeaders();
                Response.ClearContent();
                imgProcess.Visible = false; imgDataSet.Visible = true;
            }
        }

        /// <summary>
        /// The log rows, laid out as the View Data Log report lays them out, for this report's
        /// parameter type.
        /// </summary>
        private void ReportContent(Document pdfDoc, DataSet myDataset)
        {
            // Copies this page's parameter type into the VDLParameterType session key before
            // delegating, which overwrites any value that key already held in this session. The
            // CO2 hide flag read in GeneratePDF is passed on to the new instance.
            Session["VDLParameterType"] = Session["RVDLParameterType"];
            new ViewDataLogPdfReport { intCO2HidePanel = intCO2HidePanel }.ReportContent(pdfDoc, myDataset);
        }

        /// <summary>
        /// Adds one paragraph that holds a two-cell table. The left side is table1 (temperature or
        /// upper chamber) and the right side is table2 (humidity or lower chamber). Each side has a
        /// label row, then one Ch-n row per sensor with the MIN, MAX and AVG of its SensorValue
        /// column over every row of the first table. Where each sensor goes, and which sides are
        /// shown, depends on the equipment type text in the first row and on RVDLParameterType: 0
        /// is temperature, 1 humidity and 2 both.
        /// </summary>
        private void CreateSummaryPage(Document pdfDoc, DataSet myDataset)
        {
            // fontBold and fontHeader are both underlined. fontHeader uses bfFonts1, while the
            // other two use bfFonts.
            iTextSharp.text.Font fontBold = new iTextSharp.text.Font(bfFonts, 12, iTextSharp.text.Font.UNDERLINE, iTextSharp.text.Color.BLACK);
            iTextSharp.text.Font fontText = new iTextSharp.text.Font(bfFonts, 12, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK);
            iTextSharp.text.Font fontHeader = new iTextSharp.text.Font(bfFonts1, 12, iTextSharp.text.Font.UNDERLINE, iTextSharp.text.Color.BLACK);

            int ParamCnt = 0;
            try
            {
                // ParameterNo in the first row gives how many SensorValue columns to summarise. A
                // missing or non-numeric value gives 0, and the loops below then add no channel
                // rows, only the label rows.
                ParamCnt = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            }
            catch (Exception)
            {
                ParamCnt = 0;
            }

            PdfPTable table1;
            PdfPCell cellparameter = null;
            table1 = new PdfPTable(4);
            // cellparameter starts as an empty cell. When the parameter type is neither 0 nor 2,
            // the label slot below still gets a blank cell instead of null.
            cellparameter = new PdfPCell();
            table1.WidthPercentage = 80;
            // Both side tables have four columns: label, then minimum, maximum and average. The
            // first column is sized from 8 and the other three from 6 through getCellWidth.
            table1.SetTotalWidth(new float[] { getCellWidth(8, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc) });
            table1.HorizontalAlignment = Element.ALIGN_LEFT;

            PdfPTable table2 = new PdfPTable(4);
            PdfPCell cellparameter2 = new PdfPCell();
            table2.WidthPercentage = 80;
            table2.SetTotalWidth(new float[] { getCellWidth(8, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc) });
            // table2 has the same shape as table1 but is right-aligned.
            table2.HorizontalAlignment = Element.ALIGN_RIGHT;

            if (Session["RVDLParameterType"].ToString() == "0" || Session["RVDLParameterType"].ToString() == "2") //Temp or Temp/Humidity
            {
                // DC equipment labels the left table Upper Chamber instead of Temperature.
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                    cellparameter = new PdfPCell(new Phrase("Upper Chamber", setFont(bfFonts1, 11, iTextSharp.text.Font.NORMAL)));
                else
                    cellparameter = new PdfPCell(new Phrase("Temperature (ºC)", setFont(bfFonts1, 11, iTextSharp.text.Font.NORMAL)));
            }

            // Every header and data cell in these tables is 22 points high and has no border.
            cellparameter.FixedHeight = 22;
            cellparameter.Border = PdfPCell.NO_BORDER;
            table1.AddCell(cellparameter);
            // The column headings use the underlined fontHeader and are centred over their
            // columns.
            cellparameter = new PdfPCell(new Phrase("Minimum", fontHeader));
            cellparameter.FixedHeight = 22;
            cellparameter.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            cellparameter.Border = PdfPCell.NO_BORDER;
            table1.AddCell(cellparameter);
            cellparameter = new PdfPCell(new Phrase("Maximum", fontHeader));
            cellparameter.FixedHeight = 22;
            cellparameter.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            cellparameter.Border = PdfPCell.NO_BORDER;
            table1.AddCell(cellparameter);
            cellparameter = new PdfPCell(new Phrase("Average", fontHeader));
            cellparameter.FixedHeight = 22;
            cellparameter.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            cellparameter.Border = PdfPCell.NO_BORDER;
            table1.AddCell(cellparameter);

            // ca and cb number the Ch-n labels of table1 and table2 independently of the sensor
            // index i, so each side counts from Ch-1.
            Int32 ca = 1;
            Int32 cb = 1;

            // Taken only when the equipment type contains CI, PS, TC, SHC, DC, VO or LO and
            // humidity is requested (type 1 or 2). These are substring tests, so for example a PSH
            // type also matches PS.
            if ((myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CI") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PS")
                || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("TC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("SHC")
                || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("VO") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("LO")) &&
                (Session["RVDLParameterType"].ToString() == "1" || Session["RVDLParameterType"].ToString() == "2"))
            {
                // Types containing DC, PSH or CO split their sensors between the two sides. The
                // other matched types put every sensor on the left.
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH")
                    || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO"))
                {
                    //Show Humidity
                    if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                        cellparameter2 = new PdfPCell(new Phrase("Lower Chamber", setFont(bfFonts1, 11, iTextSharp.text.Font.NORMAL)));
                    else
                        cellparameter2 = new PdfPCell(new Phrase("Humidity(%RH)", setFont(bfFonts1, 11, iTextSharp.text.Font.NORMAL)));

                    // The right side gets the same label row as the left, under the Lower Chamber
                    // or Humidity heading.
                    cellparameter2.FixedHeight = 22;
                    cellparameter2.Border = PdfPCell.NO_BORDER;
                    table2.AddCell(cellparameter2);
                    cellparameter2 = new PdfPCell(new Phrase("Minimum", fontHeader));
                    cellparameter2.FixedHeight = 22;
                    cellparameter2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    cellparameter2.Border = PdfPCell.NO_BORDER;
                    table2.AddCell(cellparameter2);
                    cellparameter2 = new PdfPCell(new Phrase("Maximum", fontHeader));
                    cellparameter2.FixedHeight = 22;
                    cellparameter2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    cellparameter2.Border = PdfPCell.NO_BORDER;
                    table2.AddCell(cellparameter2);
                    cellparameter2 = new PdfPCell(new Phrase("Average", fontHeader));
                    cellparameter2.FixedHeight = 22;
                    cellparameter2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    cellparameter2.Border = PdfPCell.NO_BORDER;
                    table2.AddCell(cellparameter2);

                    // Odd sensor columns go to table1 and even ones to table2. With ParamCnt 4,
                    // SensorValue1 becomes left Ch-1, SensorValue2 right Ch-1, SensorValue3 left
                    // Ch-2 and SensorValue4 right Ch-2. An odd ParamCnt leaves the left side one
                    // row longer.
                    for (int i = 1; i <= ParamCnt; i++)
                    {
                        if (i % 2 != 0)
                        {
                            cellparameter = new PdfPCell(new Phrase("Ch-" + ca.ToString(), fontText));
                            cellparameter.FixedHeight = 22;
                            cellparameter.Border = PdfPCell.NO_BORDER;
                            table1.AddCell(cellparameter);
                            // Compute aggregates the column across all rows of the first table,
                            // and the result is rounded to one decimal. For example, readings of
                            // 20.26 and 20.30 average 20.28 and print as 20.3.
                            cellparameter = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), fontText));
                            cellparameter.FixedHeight = 22;
                            cellparameter.HorizontalAlignment = Element.ALIGN_CENTER;
                            cellparameter.Border = PdfPCell.NO_BORDER;
                            table1.AddCell(cellparameter);
                            cellparameter = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), fontText));
                            cellparameter.FixedHeight = 22;
                            cellparameter.HorizontalAlignment = Element.ALIGN_CENTER;
                            cellparameter.Border = PdfPCell.NO_BORDER;
                            table1.AddCell(cellparameter);
                            cellparameter = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), fontText));
                            cellparameter.FixedHeight = 22;
                            cellparameter.HorizontalAlignment = Element.ALIGN_CENTER;
                            cellparameter.Border = PdfPCell.NO_BORDER;
                            table1.AddCell(cellparameter);
                            ca += 1;
                        }
                        else
                        {
                            // Even sensors are labelled from cb, so SensorValue2 prints as Ch-1 on
                            // the right.
                            cellparameter2 = new PdfPCell(new Phrase("Ch-" + cb.ToString(), fontText));
                            cellparameter2.FixedHeight = 22;
                            cellparameter2.Border = PdfPCell.NO_BORDER;
                            table2.AddCell(cellparameter2);
                            cellparameter2 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), fontText));
                            cellparameter2.FixedHeight = 22;
                            cellparameter2.HorizontalAlignment = Element.ALIGN_CENTER;
                            cellparameter2.Border = PdfPCell.NO_BORDER;
                            table2.AddCell(cellparameter2);
                            cellparameter2 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), fontText));
                            cellparameter2.FixedHeight = 22;
                            cellparameter2.HorizontalAlignment = Element.ALIGN_CENTER;
                            cellparameter2.Border = PdfPCell.NO_BORDER;
                            table2.AddCell(cellparameter2);
                            cellparameter2 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), fontText));
                            cellparameter2.FixedHeight = 22;
                            cellparameter2.HorizontalAlignment = Element.ALIGN_CENTER;
                            cellparameter2.Border = PdfPCell.NO_BORDER;
                            table2.AddCell(cellparameter2);
                            cb += 1;
                        }
                    }
                }
                else
                {
                    // Every sensor goes to table1. MIN and MAX are keyed by ca while AVG is keyed
                    // by i, but ca starts at 1 and rises with i on each pass, so all three read
                    // the same column; pass 3 reads SensorValue3.
                    for (int i = 1; i <= ParamCnt; i++)
                    {
                        cellparameter = new PdfPCell(new Phrase("Ch-" + ca.ToString(), fontText));
                        cellparameter.FixedHeight = 22;
                        cellparameter.Border = PdfPCell.NO_BORDER;
                        table1.AddCell(cellparameter);
                        cellparameter = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("MIN([SensorValue" + ca.ToString() + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + ca.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontText));
                        cellparameter.FixedHeight = 22;
                        cellparameter.HorizontalAlignment = Element.ALIGN_CENTER;
                        cellparameter.Border = PdfPCell.NO_BORDER;
                        table1.AddCell(cellparameter);
                        cellparameter = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("MAX([SensorValue" + ca.ToString() + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + ca.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontText));
                        cellparameter.FixedHeight = 22;
                        cellparameter.HorizontalAlignment = Element.ALIGN_CENTER;
                        cellparameter.Border = PdfPCell.NO_BORDER;
                        table1.AddCell(cellparameter);
                        cellparameter = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), fontText));
                        cellparameter.FixedHeight = 22;
                        cellparameter.HorizontalAlignment = Element.ALIGN_CENTER;
                        cellparameter.Border = PdfPCell.NO_BORDER;
                        table1.AddCell(cellparameter);
                        ca += 1;
                    }

                    // table2 gets one row of four blank cells, so the right side holds an empty
                    // row instead of no rows at all.
                    cellparameter2 = new PdfPCell(new Phrase("", setFont(bfFonts, 11, iTextSharp.text.Font.BOLD)));
                    cellparameter2.FixedHeight = 22;
                    cellparameter2.Border = PdfPCell.NO_BORDER;
                    table2.AddCell(cellparameter2);
                    cellparameter2 = new PdfPCell(new Phrase("", fontBold));
                    cellparameter2.FixedHeight = 22;
                    cellparameter2.HorizontalAlignment = Element.ALIGN_CENTER;
                    cellparameter2.Border = PdfPCell.NO_BORDER;
                    table2.AddCell(cellparameter2);
                    cellparameter2 = new PdfPCell(new Phrase("", fontBold));
                    cellparameter2.FixedHeight = 22;
                    cellparameter2.HorizontalAlignment = Element.ALIGN_CENTER;
                    cellparameter2.Border = PdfPCell.NO_BORDER;
                    table2.AddCell(cellparameter2);
                    cellparameter2 = new PdfPCell(new Phrase("", fontBold));
                    cellparameter2.FixedHeight = 22;
                    cellparameter2.HorizontalAlignment = Element.ALIGN_CENTER;
                    cellparameter2.Border = PdfPCell.NO_BORDER;
                    table2.AddCell(cellparameter2);
                }
            }
            else
            {
                // Reached when humidity is not requested, or when the equipment type matched none
                // of the substrings above.
                for (int i = 1; i <= ParamCnt; i++)
                {
                    // Equipment whose type is exactly CO2, or contains PSH, HC or DC, shows only
                    // the odd sensor columns on the left, so SensorValue2, 4 and so on are skipped
                    // here. HC also matches any type containing SHC.
                    if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "CO2" || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH")
                        || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("HC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                    {
                        if (i % 2 != 0)
                        {
                            cellparameter = new PdfPCell(new Phrase("Ch-" + ca.ToString(), fontText));
                            cellparameter.FixedHeight = 22;
                            cellparameter.Border = PdfPCell.NO_BORDER;
                            table1.AddCell(cellparameter);
                            // A DBNull aggregate has an empty ToString(), so it is swapped for
                            // "0". A channel with no readings therefore prints 0.0 instead of
                            // aborting the report.
                            cellparameter = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), fontText));
                            cellparameter.FixedHeight = 22;
                            cellparameter.HorizontalAlignment = Element.ALIGN_CENTER;
                            cellparameter.Border = PdfPCell.NO_BORDER;
                            table1.AddCell(cellparameter);
                            cellparameter = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), fontText));
                            cellparameter.FixedHeight = 22;
                            cellparameter.HorizontalAlignment = Element.ALIGN_CENTER;
                            cellparameter.Border = PdfPCell.NO_BORDER;
                            table1.AddCell(cellparameter);
                            cellparameter = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), fontText));
                            cellparameter.FixedHeight = 22;
                            cellparameter.HorizontalAlignment = Element.ALIGN_CENTER;
                            cellparameter.Border = PdfPCell.NO_BORDER;
                            table1.AddCell(cellparameter);
                            ca += 1;
                        }
                    }
                    else
                    {
                        // All other types list every sensor on the left, with Ch-n matching
                        // SensorValue n.
                        cellparameter = new PdfPCell(new Phrase("Ch-" + ca.ToString(), fontText));
                        cellparameter.FixedHeight = 22;
                        cellparameter.Border = PdfPCell.NO_BORDER;
                        table1.AddCell(cellparameter);
                        cellparameter = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), fontText));
                        cellparameter.FixedHeight = 22;
                        cellparameter.HorizontalAlignment = Element.ALIGN_CENTER;
                        cellparameter.Border = PdfPCell.NO_BORDER;
                        table1.AddCell(cellparameter);
                        cellparameter = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), fontText));
                        cellparameter.FixedHeight = 22;
                        cellparameter.HorizontalAlignment = Element.ALIGN_CENTER;
                        cellparameter.Border = PdfPCell.NO_BORDER;
                        table1.AddCell(cellparameter);
                        cellparameter = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), fontText));
                        cellparameter.FixedHeight = 22;
                        cellparameter.HorizontalAlignment = Element.ALIGN_CENTER;
                        cellparameter.Border = PdfPCell.NO_BORDER;
                        table1.AddCell(cellparameter);
                        ca += 1;
                    }
                }
                // The right side is filled only when humidity was requested for equipment outside
                // the substring list above. It then gets its own heading and the even sensor
                // columns.
                if (Session["RVDLParameterType"].ToString() == "1" || Session["RVDLParameterType"].ToString() == "2")
                {
                    cellparameter2 = new PdfPCell(new Phrase("Humidity (%RH)", setFont(bfFonts1, 11, iTextSharp.text.Font.NORMAL)));
                    cellparameter2.FixedHeight = 22;
                    cellparameter2.Border = PdfPCell.NO_BORDER;
                    table2.AddCell(cellparameter2);
                    cellparameter2 = new PdfPCell(new Phrase("Minimum", fontHeader));
                    cellparameter2.FixedHeight = 22;
                    cellparameter2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    cellparameter2.Border = PdfPCell.NO_BORDER;
                    table2.AddCell(cellparameter2);
                    cellparameter2 = new PdfPCell(new Phrase("Maximum", fontHeader));
                    cellparameter2.FixedHeight = 22;
                    cellparameter2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    cellparameter2.Border = PdfPCell.NO_BORDER;
                    table2.AddCell(cellparameter2);
                    cellparameter2 = new PdfPCell(new Phrase("Average", fontHeader));
                    cellparameter2.FixedHeight = 22;
                    cellparameter2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    cellparameter2.Border = PdfPCell.NO_BORDER;
                    table2.AddCell(cellparameter2);

                    // cb is set to 1 so the first even column, SensorValue2, is labelled Ch-1.
                    cb = 1;
                    for (int i = 1; i <= ParamCnt; i++)
                    {
                        if (i % 2 == 0)
                        {
                            cellparameter2 = new PdfPCell(new Phrase("Ch-" + cb.ToString(), fontText));
                            cellparameter2.FixedHeight = 22;
                            cellparameter2.Border = PdfPCell.NO_BORDER;
                            table2.AddCell(cellparameter2);
                            cellparameter2 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), fontText));
                            cellparameter2.FixedHeight = 22;
                            cellparameter2.HorizontalAlignment = Element.ALIGN_CENTER;
                            cellparameter2.Border = PdfPCell.NO_BORDER;
                            table2.AddCell(cellparameter2);
                            cellparameter2 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), fontText));
                            cellparameter2.FixedHeight = 22;
                            cellparameter2.HorizontalAlignment = Element.ALIGN_CENTER;
                            cellparameter2.Border = PdfPCell.NO_BORDER;
                            table2.AddCell(cellparameter2);
                            cellparameter2 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), fontText));
                            cellparameter2.FixedHeight = 22;
                            cellparameter2.HorizontalAlignment = Element.ALIGN_CENTER;
                            cellparameter2.Border = PdfPCell.NO_BORDER;
                            table2.AddCell(cellparameter2);
                            cb += 1;
                        }
                    }
                }
            }

            //This is a table with two cell, firstCell contains Temp and SecondCell contains Humidity
            PdfPTable table = new PdfPTable(2);
            table.WidthPercentage = 100;

            PdfPCell firstCell = new PdfPCell();
            PdfPCell secondCell = new PdfPCell();

            // Both outer cells are sized from the same value, so the two halves are equal.
            table.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc), getCellWidth(100, pdfDoc) });

            // Type 0 puts table1 on the left. For DC equipment, table2 sits beside it as built;
            // otherwise a blank one-cell table takes its place.
            if (Session["RVDLParameterType"].ToString() == "0") //Temperature
            {
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                {
                    firstCell.Border = PdfPCell.NO_BORDER;
                    firstCell.AddElement(table1);
                    table.AddCell(firstCell);

                    secondCell.Border = PdfPCell.NO_BORDER;
                    secondCell.AddElement(table2);
                    table.AddCell(secondCell);

                    Paragraph paragraph = new Paragraph();
                    paragraph.Add(table);
                    pdfDoc.Add(paragraph);
                }
                else
                {
                    firstCell.Border = PdfPCell.NO_BORDER;
                    firstCell.AddElement(table1);
                    table.AddCell(firstCell);

                    // A single blank cell keeps the right half of the outer row filled when there
                    // is no humidity side to show.
                    table2 = new PdfPTable(1);
                    cellparameter2 = new PdfPCell(new Phrase("", fontText));
                    cellparameter2.Border = PdfPCell.NO_BORDER;
                    table2.AddCell(cellparameter2);

                    secondCell.Border = PdfPCell.NO_BORDER;
                    secondCell.AddElement(table2);
                    table.AddCell(secondCell);

                    Paragraph paragraph = new Paragraph();
                    paragraph.Add(table);
                    pdfDoc.Add(paragraph);
                }
            }
            else if (Session["RVDLParameterType"].ToString() == "1") //Humidity
            {
                // Humidity only: table2 moves to the left half, and table1 is replaced by a blank
                // one-cell table on the right.
                firstCell.Border = PdfPCell.NO_BORDER;
                firstCell.AddElement(table2);
                table.AddCell(firstCell);

                table1 = new PdfPTable(1);
                cellparameter = new PdfPCell(new Phrase("", fontText));
                cellparameter.Border = PdfPCell.NO_BORDER;
                table1.AddCell(cellparameter);

                secondCell.Border = PdfPCell.NO_BORDER;
                secondCell.AddElement(table1);
                table.AddCell(secondCell);

                Paragraph paragraph = new Paragraph();
                paragraph.Add(table);
                pdfDoc.Add(paragraph);
            }
            else //Both Temp and Humidity
            {
                // Type 2 shows both tables side by side. So does any other value, including the
                // empty default set in Page_Load.
                firstCell.Border = PdfPCell.NO_BORDER;
                firstCell.AddElement(table1);
                table.AddCell(firstCell);

                secondCell.Border = PdfPCell.NO_BORDER;
                secondCell.AddElement(table2);
                table.AddCell(secondCell);

                // As in the other branches, the outer table is wrapped in a paragraph and added to
                // the document as one block.
                Paragraph paragraph = new Paragraph();
                paragraph.Add(table);
                pdfDoc.Add(paragraph);
            }
        }
    }
}
