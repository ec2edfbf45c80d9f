/*
 * Builds an approval data-log PDF from session-held filters and streams it inline to the browser.
 * Page_Load fills any missing filter keys in session with empty strings, so that the report can
 * read them later. The button click runs GeneratePDF, which picks the database from session and
 * runs the EquipmentMasterLog_rpt procedure. It then writes the header and footer, the summary
 * page and the content into one iTextSharp document, in that order. If there are no rows or any
 * step throws, the page shows imgDataSet instead of a PDF.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data.SqlClient;
using System.Data;
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ApproveDataLogPdfReport : System.Web.UI.Page
    {
        protected System.Web.UI.HtmlControls.HtmlForm form1;
        protected HiddenField hdnPostBack;
        protected Button btnDisplayReport;
        /// <summary>
        /// imgProcess is hidden whenever imgDataSet is shown. imgSession is shown only when
        /// BranchId is absent from session.
        /// </summary>
        protected System.Web.UI.HtmlControls.HtmlImage imgProcess;
        protected System.Web.UI.HtmlControls.HtmlImage imgSession;
        protected System.Web.UI.HtmlControls.HtmlImage imgDataSet;

        private Font setFont(BaseFont bfFonts, float fontSize)
        {
            Font font = new Font(bfFonts, fontSize, Font.NORMAL, Color.BLACK);
            return font;
        }

        /// <summary>
        /// The int argument is passed as the iTextSharp font style, so callers can pass Font.BOLD
        /// or any other style value, not just bold.
        /// </summary>
        private Font setFont(BaseFont bfFonts, float fontSize, int Bold)
        {
            Font font = new Font(bfFonts, fontSize, Bold, Color.BLACK);
            return font;
        }
        
        protected void Page_Load(object sender, EventArgs e)
        {
            // When BranchId is missing, only the session image is shown and the AVDL keys are not
            // filled.
            if (Session["BranchId"] == null)
            { imgSession.Visible = true; }
            else
            {
                // Filling these with empty strings keeps the later ToString calls in GeneratePDF
                // from throwing on null.
                if (Session["AVDLEquipment"] == null) { Session["AVDLEquipment"] = string.Empty; }
                if (Session["AVDLReportFromDate"] == null) { Session["AVDLReportFromDate"] = string.Empty; }
                if (Session["AVDLReportToDate"] == null) { Session["AVDLReportToDate"] = string.Empty; }
                if (Session["AVDLDuration"] == null) { Session["AVDLDuration"] = string.Empty; }
                if (Session["AVDLParameterType"] == null) { Session["AVDLParameterType"] = string.Empty; }
                if (Session["AVDLReportType"] == null) { Session["AVDLReportType"] = string.Empty; }
            }

        }

        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            // The hidden field is set to "1" before the PDF is built, whether or not generation
            // succeeds.
            hdnPostBack.Value = "1";
            GeneratePDF();
        }

        protected void GeneratePDF()
        {
            try
            {
                CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
                // The first non-null of the three keys wins, checked main, then archive, then
                // history. If none is set, the data layer keeps its own database name.
                if (Session["IsMainDatabase"] != null)
                    objDataLayer.strDBDatabaseName = Session["IsMainDatabase"].ToString();
                else if (Session["IsArchiveDatabase"] != null)
                    objDataLayer.strDBDatabaseName = Session["IsArchiveDatabase"].ToString();
                else if (Session["IsHistoryDatabase"] != null)
                    objDataLayer.strDBDatabaseName = Session["IsHistoryDatabase"].ToString();


                List<SqlParameter> spList = new List<SqlParameter>();
                DataSet ds = new DataSet();
                spList.Add(objGeneralFunction.GetSqlParameter("@ReportFromDate", Session["AVDLReportFromDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
                spList.Add(objGeneralFunction.GetSqlParameter("@ReportToDate", Session["AVDLReportToDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
                spList.Add(objGeneralFunction.GetSqlParameter("@EquipmentName", Session["AVDLEquipment"].ToString(), SqlDbType.VarChar, 10, ParameterDirection.Input));
                // The filter is always empty, the review/approve type is fixed at 1 and the order
                // is fixed at 0.
                spList.Add(objGeneralFunction.GetSqlParameter("@FilterParameter", string.Empty, SqlDbType.VarChar, 100, ParameterDirection.Input));
                spList.Add(objGeneralFunction.GetSqlParameter("@Duration", Session["AVDLDuration"].ToString(), SqlDbType.VarChar, 10, ParameterDirection.Input));
                spList.Add(objGeneralFunction.GetSqlParameter("@ReviewApproveType", 1, SqlDbType.Int, 0, ParameterDirection.Input));
                spList.Add(objGeneralFunction.GetSqlParameter("@OrderBy", 0, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                ds = objDataLayer.GetDataSet("EquipmentMasterLog_rpt", spList.ToArray(), "");
                // The report is built only when the first table has at least one row. Later tables
                // are not checked here.
                if (ds != null && ds.Tables.Count != 0 && ds.Tables[0].Rows.Count != 00)
                {
                    try
                    {
                        // A missing fourth table, an empty table or a non-numeric value is
                        // swallowed, and intCO2HidePanel keeps its prior value.
                        intCO2HidePanel = int.Parse(ds.Tables[3].Rows[0]["CO2HidePanel"].ToString());
                    }
                    catch (Exception) { }
                    Document document = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);
                    // The headers are set before any PDF bytes are written. The inline disposition
                    // lets the browser display the file rather than download it.
                    Response.ContentType = "application/pdf";
                    Response.AddHeader("content-disposition", "inline;filename=" + "ApproveDataLogReport.pdf");
                    Response.Cache.SetCacheability(HttpCacheability.NoCache);

                    CreateHeaderFooter(document, ds);

                    CreateSummaryPage(document, ds);                    

                    ReportContent(document, ds);

                    // Closing the document finishes the PDF output. Flush then sends it, and
                    // SuppressContent together with CompleteRequest keeps the page markup from
                    // being appended to the PDF bytes.
                    document.Close();
                    Response.Flush();
                    Response.SuppressContent = true;
                    HttpContext.Current.ApplicationInstance.CompleteRequest();
                    ds.Dispose();
                }
                else
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                }
            }
            catch (Exception)
            {
                // Clearing the headers and buffered content drops the PDF content type and any
                // partial output. The page then renders normally with the no-data image.
                Response.ClearHeaders();
                Response.ClearContent();
                imgProcess.Visible = false;
                imgDataSet.Visible = true;
            }
        }
    }
}
