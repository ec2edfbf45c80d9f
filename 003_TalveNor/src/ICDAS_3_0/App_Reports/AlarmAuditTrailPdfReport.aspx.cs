/*
 * Builds an alarm audit trail report as a PDF on a landscape A4 page with iTextSharp and streams
 * it straight into the HTTP response. Page_Load seeds default filter values in session. The button
 * handler calls GeneratePDF, which reads every filter from session, runs the stored procedure
 * AlarmAuditTrail_rpt and writes the result. CreateHeaderFooter binds a PdfWriter to the response
 * stream and hands titles, filters, notes and fonts to the nested page event helper, which draws
 * the header block, the footer and "Page n of m" on each page. The body is then drawn by
 * bindPdfTable, one table per group value, for report types E and U, and by ReportContent as a
 * single flat table otherwise; both leave the last data column out of the PDF.
 */
using System;
using System.Data;
using System.Configuration;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using System.Data.SqlClient;
using System.Collections.Generic;

using iTextSharp.text.pdf;
using iTextSharp.text;

namespace TalveNor.ICDAS_3_0.App_Reports
{
/// <summary>
/// Every report value passes through session. Keys not seeded in Page_Load, such as
/// AATReportBranchId, AATReportFromDate, AATReportToDate, AATReportName, CompanyName and UserName,
/// must already be present, or ToString on the null entry throws.
/// </summary>
public class AlarmAuditTrailPdfReport : System.Web.UI.Page
{
    protected HtmlForm form1;
    protected Button btnDisplayReport;
    protected HtmlImage imgProcess;
    protected HtmlImage imgSession;
    protected HtmlImage imgDataSet;

    /// <summary>
    /// A4 rotated to landscape is 842 points wide and 595 high. The 135-point top margin keeps the
    /// body below the header block, whose lowest line the event helper draws at y = 470, so table
    /// content starts at y = 460.
    /// </summary>
    Rectangle pageSize = PageSize.A4.Rotate();
    float marginLeft = 40;
    float marginRight = 40;
    float marginTop = 135;
    /// <summary>
    /// The bottom margin leaves 60 points for the footer, which is drawn between y = 25 and y = 48.
    /// </summary>
    float marginBottom = 60;
    /// <summary>
    /// The same size 11 serves table cells as a float and header or footer text as an int; the
    /// company name adds 2 to it.
    /// </summary>
    float pdfTableFont = 11f;
    int intFontSize = 11;

    /// <summary>
    /// Standard Times fonts in Windows-1252 encoding, not embedded, so characters outside that code
    /// page cannot be shown. Both instances are also handed to the event helper.
    /// </summary>
    BaseFont bfFonts = BaseFont.CreateFont(BaseFont.TIMES_ROMAN, BaseFont.CP1252, false);//Font for report
    BaseFont bfFonts1 = BaseFont.CreateFont(BaseFont.TIMES_BOLD, BaseFont.CP1252, false);//Font for report header

    string recordsFrom = string.Empty;//Display First alarm occurred datetime into Report
    string recordsTo = string.Empty;//Display last alarm occurred datetime into Report
    string reportdate = string.Empty;//Display Report generated date and time

    string ReportDisplayDateTime = string.Empty;//Displayed based on admin appliction setup config
    string ReportDisplayHeaderFooterNote = string.Empty;//Display based on branch header footer note
    public string strGroupFormat = string.Empty;

    /// <summary>
    /// One instance builds the SQL parameters and reads the date-time display setting and the
    /// branch notes for the whole request.
    /// </summary>
    GeneralFunction objGeneralFunction = new GeneralFunction();
   
    #region Page Load
    protected void Page_Load(object sender, EventArgs e)
    {
            // Without a branch in session only the session image is shown, and the defaults below
            // are skipped.
            if (Session["BranchId"] == null)
        {
            imgSession.Visible = true;
        }
        else
        {
            // Defaults are written only where a key is missing, so values already chosen stay.
            // GeneratePDF calls ToString on these keys and relies on them being non-null. Report
            // type defaults to D, which draws the flat table.
            if (Session["AATOrderBy"] == null)
                Session["AATOrderBy"] = "0";
            if (Session["AATGroupBy"] == null)
                Session["AATGroupBy"] = "0";

            if (Session["AATFilterParameter"] == null)
                Session["AATFilterParameter"] = string.Empty;
            if (Session["AATUserList"] == null)
                Session["AATUserList"] = string.Empty;
            if (Session["AATEquipmentList"] == null)
                Session["AATEquipmentList"] = string.Empty;
            if (Session["AATEquipmentName"] == null)
                Session["AATEquipmentName"] = string.Empty;

            if (Session["AATAlarmType"] == null)
                Session["AATAlarmType"] = "A";
            if (Session["AATReviewApproveType"] == null)
                Session["AATReviewApproveType"] = "1";

            if (Session["AATReportType"] == null)
                Session["AATReportType"] = "D";
        }
    }
    #endregion

    protected void btnDisplayReport_Click(object sender, EventArgs e)
    {
        // Without a branch no PDF is produced, and the click returns silently, leaving whatever
        // Page_Load showed.
        if (Session["BranchId"] == null)
            return;
        GeneratePDF();
    }

    #region Dynamic Font Setting For Header, Footer And Table Content
    /// <summary>
    /// This function returns dynamic font.
    /// </summary>
    /// <param name="bfFonts"></param>
    /// <param name="fontSize"></param>
    /// <param name="Bold"></param>
    /// <returns></returns>
    protected Font setFont(BaseFont bfFonts, float fontSize, int Bold)
    {
        // Bold is passed straight through as the iTextSharp style value, so 0 gives the normal
        // style.
        Font font = new Font(bfFonts, fontSize, Bold, Color.BLACK);
        return font;
    }
    #endregion

    #region Pdf Generation
    /// <summary>
    /// This function displays summary and content of report in pdf.
    /// </summary>
    protected void GeneratePDF()
    {
        try
        {
            CALVIVIO_DataLayer objDSDL = new CALVIVIO_DataLayer();
            List<System.Data.SqlClient.SqlParameter> objSqlParameterCollection = new List<System.Data.SqlClient.SqlParameter>();
            DataSet myDataSet = new DataSet();

            // Picks the database by precedence: main, then archive, then history. If none is set,
            // strDBDatabaseName is left untouched.
            if (Session["IsMainDatabase"] != null)
                objDSDL.strDBDatabaseName = Session["IsMainDatabase"].ToString();
            else if (Session["IsArchiveDatabase"] != null)
                objDSDL.strDBDatabaseName = Session["IsArchiveDatabase"].ToString();
            else if (Session["IsHistoryDatabase"] != null)
                objDSDL.strDBDatabaseName = Session["IsHistoryDatabase"].ToString();

            #region SP-AlarmAuditTrail_rpt-Input parameters
            // @EquipmentList takes the AATEquipmentName value. The dates are passed as the session
            // strings with the DateTime type.
            objSqlParameterCollection.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["AATReportBranchId"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
            objSqlParameterCollection.Add(objGeneralFunction.GetSqlParameter("@ReportFromDate", Session["AATReportFromDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
            objSqlParameterCollection.Add(objGeneralFunction.GetSqlParameter("@ReportToDate", Session["AATReportToDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
            objSqlParameterCollection.Add(objGeneralFunction.GetSqlParameter("@UserList", Session["AATUserList"].ToString(), SqlDbType.VarChar, 4000, ParameterDirection.Input));
            objSqlParameterCollection.Add(objGeneralFunction.GetSqlParameter("@EquipmentList", Session["AATEquipmentName"].ToString(), SqlDbType.VarChar, 4000, ParameterDirection.Input));
            objSqlParameterCollection.Add(objGeneralFunction.GetSqlParameter("@FilterParameter", Session["AATFilterParameter"].ToString(), SqlDbType.VarChar, 100, ParameterDirection.Input));

            objSqlParameterCollection.Add(objGeneralFunction.GetSqlParameter("@ReviewApproveType", Session["AATReviewApproveType"], SqlDbType.Int, 0, ParameterDirection.Input));

            // The report type picks @GroupBy: D and E send 2, and U sends 1. Any other type sends
            // no @GroupBy parameter at all.
            if (Session["AATReportType"].ToString() == "D")
            {
                objSqlParameterCollection.Add(objGeneralFunction.GetSqlParameter("@GroupBy", 2, SqlDbType.TinyInt, 0, ParameterDirection.Input));
            }
            else if (Session["AATReportType"].ToString() == "U")
            {
                objSqlParameterCollection.Add(objGeneralFunction.GetSqlParameter("@GroupBy", 1, SqlDbType.TinyInt, 0, ParameterDirection.Input));
            }
            else if (Session["AATReportType"].ToString() == "E")
            {
                objSqlParameterCollection.Add(objGeneralFunction.GetSqlParameter("@GroupBy", 2, SqlDbType.TinyInt, 0, ParameterDirection.Input));
            }
            // @OrderBy is sent as the session string, "0" by default, with the TinyInt type.
            objSqlParameterCollection.Add(objGeneralFunction.GetSqlParameter("@OrderBy", Session["AATOrderBy"].ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
            objSqlParameterCollection.Add(objGeneralFunction.GetSqlParameter("@AlarrmType", Session["AATAlarmType"].ToString(), SqlDbType.NVarChar, 10, ParameterDirection.Input));
            #endregion

            // Only a null result is treated as a failure here. An empty first table still produces
            // a PDF with one blank row.
            myDataSet = objDSDL.GetDataSet("AlarmAuditTrail_rpt", objSqlParameterCollection.ToArray(), "");

            // On failure the processing image is hidden and the data set image is shown, and the
            // normal page renders instead of a PDF.
            if (myDataSet == null)
            {
                imgProcess.Visible = false;
                imgDataSet.Visible = true;
                return;
            }
            else
            {
                // From here output goes to the response. The content type and the inline
                // disposition present AlarmAuditTrailReport.pdf in the browser, and no-cache keeps
                // a stale report from being reused.
                Document pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);
                Response.ContentType = "application/pdf";
                Response.AddHeader("content-disposition", "inline;filename=AlarmAuditTrailReport.pdf");
                Response.Cache.SetCacheability(HttpCacheability.NoCache);
                
                // Must run before the table builders: it binds the PdfWriter to
                // Response.OutputStream and opens the document, and the builders only add content
                // to it.
                CreateHeaderFooter(pdfDoc, myDataSet);

                // E and U are grouped on the column at index 9, counted after bindPdfTable removes
                // one column. Every other type, including the default D, gets the flat table.
                if (Session["AATReportType"].ToString() == "E")
                {
                    bindPdfTable(pdfDoc, myDataSet.Tables[0], 9,"E");
                }
                else if (Session["AATReportType"].ToString() == "U")
                {
                    bindPdfTable(pdfDoc, myDataSet.Tables[0], 9,"U");
                }
                else
                {
                    ReportContent(pdfDoc, myDataSet);
                }                
                
                // Closing finishes the PDF on the stream and fills in the page count.
                // SuppressContent then keeps the page's own markup from being appended after the
                // PDF bytes, and CompleteRequest skips the rest of the pipeline.
                pdfDoc.Close();
                Response.Flush();
                Response.SuppressContent = true;
                HttpContext.Current.ApplicationInstance.CompleteRequest();
                myDataSet.Dispose();
            }
        }
        catch (Exception ex)
        {
            // Any failure, including one after PDF bytes have begun streaming, is rethrown as
            // InvalidOperationException. It carries only the original message, not the original
            // exception.
            throw new InvalidOperationException("AlarmAuditTrailReport GeneratePDF\n" + ex.Message);
        }
    }
    #endregion

    #region Pdf Header And Footer
    /// <summary>
    /// Wires the page event helper to a new PdfWriter and fills all of the helper's fields before
    /// pdfDoc.Open, because the helper reads those fields whenever a page starts.
    /// </summary>
    protected void CreateHeaderFooter(Document pdfDoc, DataSet myDataset)
    {
        //Writer Instance
        PdfWriter writer = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);

        AlarmAuditTrailEventHelper AlarmAuditTrailEventHelperObj = new AlarmAuditTrailEventHelper();
        writer.PageEvent = AlarmAuditTrailEventHelperObj;

        // Company name, report name and both filter dates come from session. The dates are shown
        // as day-month-year with a 24-hour time.
        AlarmAuditTrailEventHelperObj.companyName = Session["CompanyName"].ToString();
        AlarmAuditTrailEventHelperObj.logoURL = "~/CompanyLogo/1_Logo_Small.png";
        AlarmAuditTrailEventHelperObj.reportType = Session["AATReportName"].ToString();
        AlarmAuditTrailEventHelperObj.filterFrom = Convert.ToDateTime(Session["AATReportFromDate"]).ToString("dd-MM-yyyy HH:mm"); 
        AlarmAuditTrailEventHelperObj.filterTo = Convert.ToDateTime(Session["AATReportToDate"]).ToString("dd-MM-yyyy HH:mm"); 

        ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();
        reportdate = DateTime.Now.ToString("dd-MM-yyyy HH:mm");
        // The branch note holds the header and footer text separated by '@': for "Head@Foot",
        // index 0 is the header note and index 1 the footer note. A note without '@' splits into
        // one part, and reading index 1 then throws.
        ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));
        string[] strHeaderFooterNote = ReportDisplayHeaderFooterNote.Split('@');

        // With no rows the records range stays empty. Otherwise each end joins columns 1 and 2
        // with a space, taken from the first row and from the last row in the order the procedure
        // returned them.
        if (myDataset.Tables[0].Rows.Count == 0)
        {
            AlarmAuditTrailEventHelperObj.recordsFrom = string.Empty;
            AlarmAuditTrailEventHelperObj.recordsTo = string.Empty;
        }
        else
        {
            AlarmAuditTrailEventHelperObj.recordsFrom = myDataset.Tables[0].Rows[0][1].ToString()
                + " " + myDataset.Tables[0].Rows[0][2].ToString();
            AlarmAuditTrailEventHelperObj.recordsTo = myDataset.Tables[0].Rows[myDataset.Tables[0].Rows.Count - 1][1].ToString()
                + " " + myDataset.Tables[0].Rows[myDataset.Tables[0].Rows.Count - 1][2].ToString();
        }

        // The setting "1" hides the printed-by line: printedBy is cleared, the flag is passed on,
        // and the helper prints an empty text. For any other value the flag field stays null, so
        // the helper prints "Printed By - " followed by the user name and the time.
        if (ReportDisplayDateTime == "1")
        {
            AlarmAuditTrailEventHelperObj.printedBy = string.Empty;
            AlarmAuditTrailEventHelperObj.ReportDisplaDateTimeVal = ReportDisplayDateTime;
        }
        else
        {
            AlarmAuditTrailEventHelperObj.printedBy = Session["UserName"].ToString() + " on " + reportdate;
        }
        // Shown at the right of the footer, read from the ApplicationTitle app setting.
        AlarmAuditTrailEventHelperObj.softwareVersion = ConfigurationManager.AppSettings["ApplicationTitle"];
        AlarmAuditTrailEventHelperObj.headerNote = strHeaderFooterNote[0].ToString();
        AlarmAuditTrailEventHelperObj.footerNote = strHeaderFooterNote[1].ToString();
        AlarmAuditTrailEventHelperObj.pdfTableFont = pdfTableFont;
        AlarmAuditTrailEventHelperObj.bfFonts = bfFonts;
        AlarmAuditTrailEventHelperObj.bfFonts1 = bfFonts1;
        AlarmAuditTrailEventHelperObj.pdfTableFont = pdfTableFont;
        AlarmAuditTrailEventHelperObj.intFontSize = intFontSize;

        // Open comes after all fields are set. The explicit OnOpenDocument call then creates the
        // header and footer templates that the page events draw with.
        pdfDoc.Open();
        AlarmAuditTrailEventHelperObj.OnOpenDocument(writer, pdfDoc);
    }
    #endregion

    #region Pdf Event class for Header and Footer text
    /// <summary>
    /// Draws the fixed page furniture on every page. Coordinates are in points from the bottom-left
    /// corner. GetTop(n) is n points below the top edge and GetBottom(n) is n points above the
    /// bottom edge, so on the 595-point page GetTop(40) is y = 555.
    /// </summary>
    public class AlarmAuditTrailEventHelper : PdfPageEventHelper
    {
        /// <summary>
        /// Both content bytes point to the writer's direct content, the layer drawn over the page
        /// body, so the header and footer share one drawing surface.
        /// </summary>
        PdfContentByte headerPdfCB;
        PdfContentByte footerPdfcb;

        /// <summary>
        /// Both templates are 50 by 50 points. The footer template later receives the total page
        /// count, so that number must fit in 50 points of width.
        /// </summary>
        PdfTemplate headerTemplate;
        PdfTemplate footerTemplate;

        public int intFontSize;
        public float pdfTableFont;
        string text;
        
        public string companyName = string.Empty;
        public string logoURL = string.Empty;
        public string reportType = string.Empty;
        public string filterFrom = string.Empty;
        public string filterTo = string.Empty;
        public string recordsFrom = string.Empty;
        public string recordsTo = string.Empty;
        public string printedBy = string.Empty;
        public string softwareVersion = string.Empty;
        public string headerNote = string.Empty;
        public string footerNote = string.Empty;
        public string ReportDisplaDateTimeVal;
        public BaseFont bfFonts;
        public BaseFont bfFonts1;

        iTextSharp.text.Image imghead;
        
        /// <summary>
        /// A running cursor shared by every drawing step. Each block sets it afresh before it
        /// draws.
        /// </summary>
        float currentLine_X_Size;
        float currentLine_Y_Size;
        float pageNo_X_Size;

        /// <summary>
        /// Must run before the first page starts, because OnStartPage and OnEndPage draw through
        /// these fields.
        /// </summary>
        public override void OnOpenDocument(PdfWriter writer, Document document)
        {
            headerPdfCB = writer.DirectContent;
            headerTemplate = headerPdfCB.CreateTemplate(50, 50);

            footerPdfcb = writer.DirectContent;
            footerTemplate = footerPdfcb.CreateTemplate(50, 50);
         
        }
        public override void OnStartPage(PdfWriter writer, Document document)
        {
            base.OnStartPage(writer, document);

            /****Writting header*****/
            #region Company Name

            text = companyName;
            // Centres the company name in the bold font at size 13: x = (842 − text width) / 2, on
            // a baseline 40 points below the top (y = 555).
            currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(companyName, intFontSize + 2)) / 2;
            currentLine_Y_Size = document.PageSize.GetTop(40);
                       
            headerPdfCB.BeginText();
            headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
            headerPdfCB.ShowText(text);

            // The logo is loaded from disk again on every page. It sits right-aligned against the
            // 40-point right margin, with its bottom edge 69 points below the top (y = 526). The
            // text block is closed before AddImage because PDF allows only text operators inside a
            // text block.
            imghead = iTextSharp.text.Image.GetInstance(System.Web.HttpContext.Current.Server.MapPath(logoURL));
            imghead.SetAbsolutePosition((document.PageSize.Width) - imghead.Width - document.RightMargin, document.PageSize.GetTop(69));
            headerPdfCB.EndText();
            headerPdfCB.AddImage(imghead);
            currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);

            #endregion

            #region Header Note

            text = headerNote;
            // Centres the header note in the regular font, 15 points below the company name (y =
            // 540).
            currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(headerNote, intFontSize)) / 2;
            currentLine_Y_Size = document.PageSize.GetTop(55);

            headerPdfCB.BeginText();
            headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
            headerPdfCB.ShowText(text);
            headerPdfCB.EndText();
            currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

            #endregion

            #region Horizontal line after header

            // A half-point rule under the header at y = 525, running from the left margin to 4
            // points past the right margin.
            headerPdfCB.SetColorStroke(Color.BLACK);
            headerPdfCB.SetLineWidth(0.5f);
            headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70));
            headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(70));
            headerPdfCB.Stroke();
            
            #endregion

            currentLine_X_Size = document.LeftMargin;            

            #region Report Type

            // The report name goes at the left margin, y = 510.
            currentLine_Y_Size = document.PageSize.GetTop(85);
            text = reportType;
            headerPdfCB.BeginText();
            headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
            headerPdfCB.ShowText(text);
            headerPdfCB.EndText();
            currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
            #endregion

            currentLine_X_Size = 0;
            // The filter row sits at y = 490. "Filter From" is drawn in bold, followed by a gap of
            // the label's regular-font width plus 25, then the value. "Filter To" starts at a
            // fixed x of 280 (left margin + 240), so it lines up the same on every page.
            currentLine_Y_Size = document.PageSize.GetTop(105);           
            currentLine_X_Size = document.LeftMargin;

            #region Filter From

            text = "Filter From";
            headerPdfCB.BeginText();
            headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
            headerPdfCB.ShowText(text);
            headerPdfCB.EndText();
            currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
            currentLine_X_Size = currentLine_X_Size + 25;

            headerPdfCB.BeginText();
            text = ": " + filterFrom;
            headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
            headerPdfCB.ShowText(text);
            headerPdfCB.EndText();
            currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
           
            #endregion

            currentLine_X_Size = document.LeftMargin + 240;

            #region Filter To

            headerPdfCB.BeginText();
            text = "Filter To";
            headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
            headerPdfCB.ShowText(text);
            headerPdfCB.EndText();
            currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
            currentLine_X_Size = currentLine_X_Size + 38;

            headerPdfCB.BeginText();
            text = ": " + filterTo;
            headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
            headerPdfCB.ShowText(text);
            headerPdfCB.EndText();
            currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
            

            #endregion
                                 
            currentLine_X_Size = 0;
            // The records row sits at y = 470 with the same layout, using a 10-point gap after
            // "Records From" and 25 after "Records To". This is the lowest header line, just above
            // the body, which starts at y = 460.
            currentLine_Y_Size = document.PageSize.GetTop(125);
            currentLine_X_Size = document.LeftMargin;

            #region Records From
            
            text = "Records From";
            headerPdfCB.BeginText();
            headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
            headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);
            headerPdfCB.ShowText(text);
            headerPdfCB.EndText();
            currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize);
            currentLine_X_Size = currentLine_X_Size + 10;

            headerPdfCB.BeginText();
            text = ": " + recordsFrom;
            headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
            headerPdfCB.ShowText(text);
            headerPdfCB.EndText();
            currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
            

            #endregion

            currentLine_X_Size = document.LeftMargin + 240;

            #region Records To

            text = "Records To";
            headerPdfCB.BeginText();
            headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
            headerPdfCB.ShowText(text);
            headerPdfCB.EndText();
            currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
            currentLine_X_Size = currentLine_X_Size + 25;

            headerPdfCB.BeginText();
            text = ": " + recordsTo;
            headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
            headerPdfCB.ShowText(text);
            headerPdfCB.EndText();
            currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

            #endregion
            currentLine_X_Size = document.LeftMargin;

            #region Header and and Footer content of report

            currentLine_X_Size = document.LeftMargin;
            currentLine_Y_Size = document.PageSize.GetTop(85);
            text = reportType;
            headerPdfCB.BeginText();
            headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
            headerPdfCB.ShowText(text);
            headerPdfCB.EndText();
            currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

            // An empty text is still drawn: its width is 0, so it is centred at x = 421, and the
            // setting only blanks the line.
            if (ReportDisplaDateTimeVal == "1")
                text = string.Empty;
            else
                text = "Printed By - " + printedBy;

            currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize)) / 2;
            // The footer baseline lies 35 points below the 60-point bottom margin, at y = 25. The
            // printed-by text is centred on it.
            currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;

            headerPdfCB.BeginText();
            headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
            headerPdfCB.ShowText(text);
            headerPdfCB.EndText();
            currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

            // document.Right is the page width minus the right margin (802), so the version text
            // starts at x = 742. Its width is not measured.
            currentLine_X_Size = document.Right - 60;
            currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
            text = softwareVersion;
            headerPdfCB.BeginText();
            headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
            headerPdfCB.ShowText(text);
            headerPdfCB.EndText();
            currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

            currentLine_X_Size = document.LeftMargin;
            // The footer note goes at the left margin, y = 37, between the rule and the
            // page-number line.
            currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 23;
            text = footerNote;
            headerPdfCB.BeginText();
            headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
            headerPdfCB.ShowText(text);
            headerPdfCB.EndText();
            currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

            headerPdfCB.SetColorStroke(Color.BLACK);
            headerPdfCB.SetLineWidth(0.5f);
            // The footer rule is drawn at GetBottom(60 − 12), which is y = 48, between the
            // margins.
            headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
            headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
            headerPdfCB.Stroke();
            // Places the header template at the left margin on the top margin line (x = 40, y =
            // 460).
            headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));
            #endregion
        }
        /// <summary>
        /// Writes "Page n of " at the left of the footer baseline (y = 25) and places the footer
        /// template right after it. The template is still blank at this point and is filled once at
        /// close, so every page shows the same final total.
        /// </summary>
        public override void OnEndPage(PdfWriter writer, Document document)
        {
            base.OnEndPage(writer, document);

            currentLine_X_Size = document.LeftMargin;
            currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
            text = "Page " + writer.PageNumber.ToString() + " of ";

            footerPdfcb.BeginText();
            footerPdfcb.SetFontAndSize(bfFonts, intFontSize);
            footerPdfcb.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
            footerPdfcb.ShowText(text);
            footerPdfcb.EndText();
            currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
            pageNo_X_Size = currentLine_X_Size;
            //Template for page no of pages
            footerPdfcb.AddTemplate(footerTemplate, document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize), document.PageSize.GetBottom(document.BottomMargin) - 35);
        }
        /// <summary>
        /// Page count is displayed while closing documnet
        /// </summary>
        public override void OnCloseDocument(PdfWriter writer, Document document)
        {
            // Fills the shared footer template with the total page count, which then appears
            // everywhere OnEndPage placed the template. By close the writer's page number has
            // moved one past the last page, so a 3-page report reads 4 and prints 3.
            base.OnCloseDocument(writer, document);
            currentLine_X_Size = 0;
            currentLine_Y_Size = 0;

            // The text starts at the template's origin, which OnEndPage placed on the footer
            // baseline.
            footerTemplate.BeginText();
            text = (writer.PageNumber - 1).ToString();            

            footerTemplate.SetFontAndSize(bfFonts, intFontSize);
            footerTemplate.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
            footerTemplate.ShowText(text);
            footerTemplate.EndText();
            currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
        }
    }
    #endregion

    /// <summary>
    /// Draws one table per distinct value of the group column, each on its own page. Each table
    /// holds the group value as a heading, the column names, a zero-height spacer and numbered
    /// rows. It removes a column from the passed table first, so the caller's data set is changed.
    /// </summary>
    private void bindPdfTable(Document pdfDoc,DataTable dvalarmAuditTrailDataList, int groupByColumnNo,string strReportType)
    {
        PdfPTable pdfTable;
        PdfPCell pdfCell;
        DataTable myNewDs;
        bool checkEmpty = false;
        DataTable myEquipNames = null;

        // E drops "Equipment Name" and U drops "Acknowledged By" before any index is used, so
        // groupByColumnNo and the fixed column positions below refer to the reduced table. Remove
        // throws ArgumentException if the named column is absent.
        if(strReportType=="E")
            dvalarmAuditTrailDataList.Columns.Remove("Equipment Name");
        if (strReportType == "U")
            dvalarmAuditTrailDataList.Columns.Remove("Acknowledged By");

                
        // An empty result gets one blank row, so a single group with one empty line is still
        // printed. checkEmpty switches the later steps into that mode.
        if (dvalarmAuditTrailDataList.Rows.Count == 0)
        {
            DataRow row = dvalarmAuditTrailDataList.NewRow();
            dvalarmAuditTrailDataList.Rows.Add(row);           
            checkEmpty = true;
            row = null;
        }

        try
        {
            // The view is sorted ascending on the group column, so the distinct list below comes
            // out in that order. The brackets allow column names that contain spaces.
            dvalarmAuditTrailDataList.DefaultView.Sort = "["+dvalarmAuditTrailDataList.Columns[groupByColumnNo].ColumnName +"] ASC";
           
            myNewDs = new DataTable();
            for (int j = 0; j < dvalarmAuditTrailDataList.Columns.Count-1; j++)
            {
                myNewDs.Columns.Add(dvalarmAuditTrailDataList.Columns[j].ColumnName, dvalarmAuditTrailDataList.Columns[j].GetType());
            }

            myEquipNames = new DataTable();
            // Holds only the distinct values of the group column, one row each. In the empty mode
            // this is the single null value, which gives exactly one group.
            myEquipNames = dvalarmAuditTrailDataList.DefaultView.ToTable(dvalarmAuditTrailDataList.TableName, true, dvalarmAuditTrailDataList.Columns[groupByColumnNo].ColumnName);
                       

            // The PDF table gets one column fewer than the reduced table. SetTotalWidth needs
            // exactly one width per column, so the nine-entry arrays below hold only when ten
            // columns remain. In that case index 9, the group column, is the last one and is never
            // drawn as a cell.
            if (strReportType == "E")
                pdfTable = new PdfPTable(dvalarmAuditTrailDataList.Columns.Count - 1);
            else
                pdfTable = new PdfPTable(dvalarmAuditTrailDataList.Columns.Count - 1);

            pdfTable.WidthPercentage = 100;

            // Because the width is not locked, iTextSharp uses these as proportions of the
            // 762-point usable width. The E array's 150 out of its total of 590 gives the fourth
            // column about 194 points.
            if(strReportType=="E")
                pdfTable.SetTotalWidth(new float[] { 40f, 50f, 50f, 150f, 45f, 40f, 65f, 100f, 50f });
            else if (strReportType == "U")
                pdfTable.SetTotalWidth(new float[] { 20f, 50f, 50f, 100f, 120f, 45f, 40f, 65f,70f});

            for (int i = 0; i < myEquipNames.Rows.Count; i++)
            {                
                // The empty mode takes every row, which is the one blank row. Otherwise the filter
                // takes the rows equal to the current group value, with single quotes doubled, so
                // a value A'B becomes 'A''B' inside the filter.
                if (checkEmpty)
                    myNewDs = dvalarmAuditTrailDataList.Select().CopyToDataTable(); 
                else
                    myNewDs = dvalarmAuditTrailDataList.Select("[" + dvalarmAuditTrailDataList.Columns[groupByColumnNo].ColumnName + "]='" + myEquipNames.Rows[i][0].ToString().Replace("'", "''") + "'").CopyToDataTable();

                #region Binding Group By Value in PDF heading

                // The group heading spans all nine columns with no border. It is the first of the
                // three header rows.
                if (strReportType == "E")
                {
                    pdfCell = new PdfPCell(new Phrase("Equipment Name :" + myNewDs.Rows[0][groupByColumnNo].ToString(), new Font(bfFonts1, pdfTableFont, 0, Color.BLACK)));
                    pdfCell.FixedHeight = 15f;
                    pdfCell.Colspan = myNewDs.Columns.Count - 1;
                    pdfCell.Border = 0;
                    pdfTable.AddCell(pdfCell);
                }
                else if (strReportType == "U")
                {
                    pdfCell = new PdfPCell(new Phrase("Login Name : " + myNewDs.Rows[0][groupByColumnNo].ToString(), new Font(bfFonts1, pdfTableFont, 0, Color.BLACK)));
                    pdfCell.FixedHeight = 15f;
                    pdfCell.Colspan = myNewDs.Columns.Count - 1;
                    pdfCell.Border = 0;
                    pdfTable.AddCell(pdfCell);
                }
                else
                {
                    pdfCell = new PdfPCell(new Phrase("", new Font(bfFonts1, pdfTableFont, 0, Color.BLACK)));
                    pdfCell.FixedHeight = 15f;
                    pdfCell.Colspan = myNewDs.Columns.Count - 1;
                    pdfCell.Border = 0;
                    pdfTable.AddCell(pdfCell);
                }

                #endregion

                #region Table Header column
                //Table header column
                for (int j = 0; j < myNewDs.Columns.Count-1; j++)
                {
                    // The check drops the group column only when it falls inside the loop; with
                    // ten columns, index 9 is already past the bound of 8.
                    if (j != groupByColumnNo)
                    {
                        pdfCell = new PdfPCell(new Phrase(myNewDs.Columns[j].ToString(), new Font(bfFonts1, pdfTableFont, 0, Color.BLACK)));
                        pdfCell.FixedHeight = 15f;
                        pdfCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        pdfTable.AddCell(pdfCell);
                    }
                        
                }
                #endregion

                #region Space between Header and Content

                // A zero-height spacer row with no top border. As the single footer row it is
                // drawn at the bottom of each page and closes the lower edge of the content cells,
                // which have no top or bottom borders.
                for (int j = 0; j < myNewDs.Columns.Count-1;j++ )
                {
                    if (j != groupByColumnNo)
                    {
                        pdfCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, 0, Color.BLACK)));
                        pdfCell.FixedHeight = 0f;
                        pdfCell.BorderWidthTop = 0f;
                        pdfTable.AddCell(pdfCell);
                    }
                }

                #endregion

                #region Table Content Column
                if (myNewDs.Rows.Count > 0)
                {
                    for (int j = 0; j < myNewDs.Rows.Count; j++)
                    {
                        for (int k = 0; k < myNewDs.Columns.Count-1; k++)
                        {
                            if (k != groupByColumnNo)
                            {
                                // Column 0 shows a running row number, restarting at 1 in each
                                // group, instead of the data value. In the empty mode it is blank
                                // with a fixed 15-point height so the blank row keeps its size.
                                if (k == 0)
                                {
                                    if (checkEmpty == false)
                                    {
                                        pdfCell = new PdfPCell(new Phrase((j + 1).ToString(), new Font(bfFonts, pdfTableFont, 0, Color.BLACK)));
                                    }
                                    else
                                    {
                                        pdfCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, 0, Color.BLACK)));
                                        pdfCell.FixedHeight = 15f;
                                    }
                                }
                                else
                                {
                                    // DBNull values print as empty strings.
                                    pdfCell = new PdfPCell(new Phrase(myNewDs.Rows[j][k].ToString(), new Font(bfFonts, pdfTableFont, 0, Color.BLACK)));
                                }

                                // Content cells have no top or bottom border, so rows run together
                                // with only vertical lines, and the spacer footer row closes the
                                // table.
                                pdfCell.BorderWidthBottom = 0f;
                                pdfCell.BorderWidthTop = 0f;
                                // The centred columns are fixed indexes in the reduced table: 0,
                                // 1, 2, 4 and 5 for E, and 0, 1, 2, 5 and 6 for U.
                                if ((k == 0 || k == 1 || k == 2 || k == 4 || k == 5) && strReportType == "E")
                                    pdfCell.HorizontalAlignment = Element.ALIGN_CENTER;
                                else if ((k == 0 || k == 1 || k == 2 || k == 5 || k == 6) && strReportType == "U")
                                    pdfCell.HorizontalAlignment = Element.ALIGN_CENTER;

                                pdfTable.AddCell(pdfCell);
                            }
                        }
                    }
                }
                else
                {
                    for (int j = 0; j < myNewDs.Columns.Count - 1; j++)
                    {
                        if (j != groupByColumnNo)
                        {
                            pdfCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, 0, Color.BLACK)));
                            pdfCell.FixedHeight = 15f;
                            pdfCell.BorderWidthBottom = 0f;
                            pdfCell.BorderWidthTop = 0f;
                            pdfTable.AddCell(pdfCell);
                        }
                    }
                }

                #endregion

                // iTextSharp takes footer rows from the end of the header rows. So the group
                // heading and the column names repeat at the top of each page, and the spacer is
                // drawn at the bottom of each page instead.
                pdfTable.HeaderRows = 3;//Table Header is repeated at every page 
                pdfTable.FooterRows = 1;//Space after last row
                pdfDoc.Add(pdfTable);

                //Each group should start at new page
                if (i != myEquipNames.Rows.Count-1)
                {
                    // Every group but the last is followed by a page break. The rows are then
                    // cleared so the same PdfPTable, with its column widths, is refilled for the
                    // next group.
                    pdfDoc.NewPage();
                    pdfTable.Rows.Clear();
                }

                
            }
        }
        catch
        {
            throw;
        }
    }

    /// <summary>
    /// Draws the whole first table as one flat table: the column names, a spacer, then every row in
    /// order. It leaves out the last column and adds no row numbering.
    /// </summary>
    private void ReportContent(Document pdfDoc, DataSet myDataset)
    {
        //for summary header content
        PdfPTable header = new PdfPTable(2);        
        header.WidthPercentage = 100;
        header.SetTotalWidth(new float[] { 20f, 80f });

        PdfPCell headerCell;
             

        //create a new table for detail
        PdfPTable detailTable = new PdfPTable(myDataset.Tables[0].Columns.Count-1);
        // Ten widths from getCellWidth mean the first table must have eleven columns. The
        // percentages add up to 117, but since the width is not locked they act as proportions,
        // giving the first column 762 × 4 / 117 ≈ 26 points.
        detailTable.WidthPercentage = 100;
        detailTable.SetTotalWidth(new float[] { 
        getCellWidth(4,pdfDoc),
        getCellWidth(9, pdfDoc),
        getCellWidth(8,pdfDoc),
        getCellWidth(14,pdfDoc),
        getCellWidth(20, pdfDoc),
        getCellWidth(9, pdfDoc), 
        getCellWidth(8, pdfDoc), 
        getCellWidth(15, pdfDoc), 
        getCellWidth(20, pdfDoc), 
        getCellWidth(10, pdfDoc)});

        PdfPCell detailCell;

        // An empty table gets a blank row, so the loop below still draws one empty line under the
        // headings. This changes the caller's data set.
        if (myDataset.Tables[0].Rows.Count == 0)
        {
            DataRow AATRow2 = myDataset.Tables[0].NewRow();            
            myDataset.Tables[0].Rows.Add(AATRow2);

            AATRow2 = null;
        }

        // Heading cells use a literal size 11 and a height of 20 rather than pdfTableFont.
        for (int i = 0; i < myDataset.Tables[0].Columns.Count-1; i++)
        {
            detailCell = new PdfPCell(new Phrase(myDataset.Tables[0].Columns[i].ToString(), new Font(bfFonts1, 11, 0, Color.BLACK)));
            detailCell.FixedHeight = 20f;
            detailCell.HorizontalAlignment = Element.ALIGN_CENTER;            
            detailTable.AddCell(detailCell);
        }
        
        // A zero-height spacer that forms the second header row. Through FooterRows = 1 it is the
        // row drawn at the bottom of each page, closing the content cells, which have no top or
        // bottom borders.
        for (int i = 0; i < myDataset.Tables[0].Columns.Count-1; i++)
        {
            detailCell = new PdfPCell(new Phrase("", new Font(bfFonts, 11, 0, Color.BLACK)));
            detailCell.FixedHeight = 0f;
            detailCell.BorderWidthTop = 0f;
            detailTable.AddCell(detailCell);
        }

        if (myDataset.Tables[0].Rows.Count > 0)
        {
            for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
            {
                for (int j = 0; j < myDataset.Tables[0].Columns.Count-1; j++)
                {
                    detailCell = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[i][j].ToString(), new Font(bfFonts, 11, 0, Color.BLACK)));
                    detailCell.BorderWidthBottom = 0f;
                    detailCell.BorderWidthTop = 0f;

                    // Columns 0, 1, 2 and 6 are centred; the rest stay left-aligned.
                    if (j == 0 || j == 1 || j == 2 || j == 6)
                    {
                        detailCell.HorizontalAlignment = Element.ALIGN_CENTER;
                    }

                    detailTable.AddCell(detailCell);
                }
            }

            pdfDoc.Add(header);
        }
        else
        {
            for (int i = 0; i < myDataset.Tables[0].Columns.Count - 1; i++)
            {
                detailCell = new PdfPCell(new Phrase("", new Font(bfFonts, 11, 0, Color.BLACK)));
                detailCell.FixedHeight = 15f;
                detailCell.BorderWidthBottom=0f;
                detailCell.BorderWidthTop=50f;
                detailTable.AddCell(detailCell);
            }

        }

        // The column names repeat at the top of every page, and the spacer row serves as the
        // footer.
        detailTable.HeaderRows = 2;//Table Header is repeated at every page
        detailTable.FooterRows = 1;

        pdfDoc.Add(header);
        pdfDoc.Add(detailTable);
        
    }

    /// <summary>
    /// Returns a share of the usable width. With the 842-point landscape page and 40-point margins,
    /// 20 percent gives 762 × 20 / 100 = 152.4 points.
    /// </summary>
    private float getCellWidth(int widthPercent, Document pdfDoc)
    {
        return (pdfDoc.PageSize.Width - (pdfDoc.LeftMargin+ pdfDoc.RightMargin)) * widthPercent / 100;
    }
}
}
