/*
 * Builds a landscape A4 PDF report of per-channel max, min and mean readings for one piece of
 * equipment and streams it straight into the HTTP response. A button click calls GeneratePDF,
 * which reads filter values from session and runs a stored procedure. When the procedure returns
 * nothing it stops and only toggles a status image. Otherwise CreateHeaderFooter binds a PdfWriter
 * to the response stream, loads the nested page-event helper with header and footer text, and
 * opens the document. The helper redraws the header, the footer and a "Page n of" line on every
 * page, and writes the page total when the document closes. ReportContent then lays out the
 * readings table and a summary table whose values getFooterValue derives from each channel's
 * MeanValue column.
 */
using iTextSharp.text;
using iTextSharp.text.pdf;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    /// <summary>
    /// Web page whose button produces the PDF; it also holds the status images that GeneratePDF and
    /// Page_Load show or hide instead of producing output.
    /// </summary>
    public class MKTAnalysisPdfReport : System.Web.UI.Page
    {
        #region Global Variables....
        /// <summary>
        /// Shared by GeneratePDF, CreateHeaderFooter and getCellWidth but assigned only in
        /// GeneratePDF, so the other two must run after that assignment.
        /// </summary>
        Document pdfDoc;

        protected HtmlForm form1;
        protected System.Web.UI.WebControls.HiddenField hdnPostBack;
        protected System.Web.UI.WebControls.Button btnDisplayReport;
        /// <summary>
        /// Status indicators: imgSession is shown when no branch is in session, and imgDataSet
        /// replaces imgProcess when the query returns no data.
        /// </summary>
        protected HtmlImage imgProcess;
        protected HtmlImage imgSession;
        protected HtmlImage imgDataSet;

        /// <summary>
        /// Page-event handler attached to the writer. Its fonts and date strings are read on every
        /// page, so CreateHeaderFooter must set them before the document opens.
        /// </summary>
        public class UserAuditTrailEventHelper : PdfPageEventHelper
        {
            #region Global Variables...
            // we will put the final number of pages in a template
            PdfContentByte headerPdfCB;
            PdfContentByte footerPdfcb;
            PdfTemplate headerTemplate;
            /// <summary>
            /// Placed on each page by OnEndPage while still empty and drawn into once in
            /// OnCloseDocument, so every page's "Page n of" shows the same final total.
            /// </summary>
            PdfTemplate footerTemplate;
            /// <summary>
            /// Base size for header and footer text. Text is drawn at intFontSize + 2 (company name
            /// at + 4), while x advances are measured at intFontSize itself.
            /// </summary>
            public int intFontSize;
            public float pdfTableFont;
            string text;
            public BaseFont bfFonts, bfFonts1;

            /// <summary>
            /// Header and footer strings, all filled by CreateHeaderFooter before pdfDoc.Open so
            /// that the first page's header already sees them.
            /// </summary>
            public string companyName = string.Empty;
            public string logoURL = string.Empty;
            public string reportType = string.Empty;
            public string EquipmentName=string.Empty;
            /// <summary>
            /// These four go through Convert.ToDateTime on every page, so they must hold parseable
            /// date text; an empty string makes that call throw FormatException.
            /// </summary>
            public string filterFrom = string.Empty;
            public string filterTo = string.Empty;
            public string recordsFrom = string.Empty;
            public string recordsTo = string.Empty;
            public string printedBy = string.Empty;
            public string softwareVersion = string.Empty;
            public string headerNote = string.Empty;
            public string footerNote = string.Empty;

            Image imghead;
            /// <summary>
            /// Scratch pen position reused by all three drawing callbacks; each callback resets it
            /// before drawing, so nothing carries over between them.
            /// </summary>
            float currentLine_X_Size, currentLine_Y_Size;
            float pageNo_X_Size;
            #endregion
            /// <summary>
            /// Both content-byte fields point at the same writer.DirectContent, so header and
            /// footer drawing land in one layer over the page body; each template is a 50 x 50
            /// point box.
            /// </summary>
            public override void OnOpenDocument(PdfWriter writer, Document document)
            {
                headerPdfCB = writer.DirectContent;
                headerTemplate = headerPdfCB.CreateTemplate(50, 50);

                footerPdfcb = writer.DirectContent;
                footerTemplate = footerPdfcb.CreateTemplate(50, 50);
            }

            /// <summary>
            /// Draws the whole header band, plus the printed-by, version and footer-note lines of
            /// the footer band, at fixed offsets from the page edges. On the 842 x 595 landscape
            /// page the header rows land at y = 555, 540, 525 (rule), 510, 490, 470 and 450, all
            /// above the body top at 595 - 155 = 440.
            /// </summary>
            public override void OnStartPage(PdfWriter writer, Document document)
            {
                // Created on each page only to read the application setup flag further down.
                GeneralFunction objGeneralFunction = new GeneralFunction();
                base.OnStartPage(writer, document);

                // A bold font is built locally on each page for the company name; this local
                // shadows the public bfFonts1 field.
                BaseFont bfFonts1 = BaseFont.CreateFont(BaseFont.TIMES_BOLD, BaseFont.CP1252, BaseFont.NOT_EMBEDDED); // Company Name

                #region Insert Header Data...

                // Centres the company name with x = (page width - text width) / 2; for example, a
                // 200-point-wide name on the 842-point page starts at x = 321.
                currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(companyName, intFontSize + 4)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(40);
                text = companyName;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 4);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                // The logo is loaded from disk on every page through HttpContext.Current, so this
                // callback depends on a live web request and on the file existing at logoURL.
                imghead = Image.GetInstance(HttpContext.Current.Server.MapPath(logoURL));
                // Right-aligns the logo against the right margin, with its lower edge at 595 - 69
                // = 526, one point above the separator rule.
                imghead.SetAbsolutePosition(document.PageSize.Width - imghead.Width - document.RightMargin, document.PageSize.GetTop(69));
                headerPdfCB.EndText();
                headerPdfCB.AddImage(imghead);
                currentLine_X_Size += (bfFonts.GetWidthPoint(text, intFontSize + 2));

                // The header note is centred the same way on the second line at y = 540, in the
                // regular font at intFontSize + 2.
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(headerNote, intFontSize + 2)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(55);
                text = headerNote;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                ////Separator Line
                headerPdfCB.SetColorStroke(Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // Horizontal rule at y = 525 across the text width, running 4 points past the
                // right margin.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(70));
                headerPdfCB.Stroke();

                // The report title sits left-aligned at y = 510.
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(85);
                text = reportType;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);


                currentLine_X_Size = 0;
                // Filter row at y = 490 with two label/value pairs; the second pair starts at
                // LeftMargin + 240, that is x = 280.
                currentLine_Y_Size = document.PageSize.GetTop(105);
                currentLine_X_Size = document.LeftMargin;
                text = "Filter From";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                // The value's x is the label's measured width plus a fixed 40-point gap, so a
                // longer label pushes its value further right.
                currentLine_X_Size += 40;
                headerPdfCB.BeginText();
                // Parses the session date text with the current culture and redraws it as
                // day-month-year with 24-hour time.
                text = ": " + Convert.ToDateTime(filterFrom).ToString("dd-MM-yyyy HH:mm");
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size = document.LeftMargin + 240;
                headerPdfCB.BeginText();
                text = "Filter To";
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                // The gap after "Filter To" is 38 points, and the gap after "Records To" below is
                // 27. These are hand-set offsets, so changing a label's text or font size means
                // rechecking where its value lands.
                currentLine_X_Size += 38;
                headerPdfCB.BeginText();
                text = ": " + Convert.ToDateTime(filterTo).ToString("dd-MM-yyyy HH:mm");
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize+2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);


                /////////////////////////// Records From-To.....
                currentLine_X_Size = 0;
                // Records row at y = 470, holding the first and last record times that
                // CreateHeaderFooter took from the data.
                currentLine_Y_Size = document.PageSize.GetTop(125);
                currentLine_X_Size = document.LeftMargin;
                text = "Records From";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                // Unlike the filter row, this value's x is a fixed 69 + 12 = 81 points right of
                // the margin (x = 121) and is not measured from the label.
                currentLine_X_Size += 69;
                currentLine_X_Size += 12;                
                // recordsFrom and recordsTo stay empty when MKTAction is not D, W or M, and
                // Convert.ToDateTime throws on that empty string.
                text = ": " + Convert.ToDateTime(recordsFrom).ToString("dd-MM-yyyy HH:mm");
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size = document.LeftMargin + 240;
                headerPdfCB.BeginText();
                text = "Records To";
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                currentLine_X_Size += 27;
                headerPdfCB.BeginText();
                text = ": " + Convert.ToDateTime(recordsTo).ToString("dd-MM-yyyy HH:mm");
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                //// Equipment Name....
                currentLine_X_Size = document.LeftMargin;
                // Equipment row at y = 450, the lowest header line, ten points above where the
                // body begins.
                currentLine_Y_Size = document.PageSize.GetTop(145);
                text = "Equipment Name";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                // Fixed 80-point offset for the equipment value.
                currentLine_X_Size += 80;
                text = ": " + EquipmentName;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                ////Print Setting Status.....
                currentLine_X_Size = document.Right - 445;
                // Footer baseline: GetBottom(33) is 33, so 33 - 27 puts it 6 points above the page
                // edge; this text starts at Right - 445 = 802 - 445 = 357.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27;
                string strSettingStatus = string.Empty;
                strSettingStatus = objGeneralFunction.GetApplicationSetupDetails();
                // Only a setup value of "0" shows the "Printed By - " label. Any other value gives
                // an empty label, but the user name and print time from printedBy are still drawn.
                if (strSettingStatus == "0")
                {
                    text = "Printed By - ";
                }
                else
                    text = "";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                // printedBy starts 10 points after the label's measured width, which is zero when
                // the label is empty.
                currentLine_X_Size += 10;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27;
                text = printedBy;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);


                // The application title goes at x = Right - 60 = 742 on the same footer baseline.
                currentLine_X_Size = document.Right - 60;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27;
                text = softwareVersion;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size = document.LeftMargin;
                // The footer note is left-aligned at y = 33 - 15 = 18, above the other footer
                // lines.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 15;
                text = footerNote;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                headerPdfCB.EndText();
                //Separator Line
                headerPdfCB.SetColorStroke(Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // Bottom rule at GetBottom(28) = 28, between the footer note and the body's
                // 33-point bottom edge.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin - 5));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin - 5));
                headerPdfCB.Stroke();

                #endregion

                // Stamps headerTemplate at (40, 440), the top-left corner of the body area.
                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));
            }

            /// <summary>
            /// Runs after a page's body is laid out, while writer.PageNumber still names this page.
            /// It writes "Page n of " and places the still-empty footer template where the total
            /// will appear.
            /// </summary>
            public override void OnEndPage(PdfWriter writer, Document document)
            {
                base.OnEndPage(writer, document);
                #region Insert Footer Data...

                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27;
                // For example, on page 3 this reads "Page 3 of ".
                text = "Page " + writer.PageNumber.ToString() + " of ";
                footerPdfcb.BeginText();
                footerPdfcb.SetFontAndSize(bfFonts, intFontSize + 2);
                footerPdfcb.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerPdfcb.ShowText(text);
                footerPdfcb.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                pageNo_X_Size = currentLine_X_Size;

                // The template goes at LeftMargin + 8 + the measured text width, and
                // OnCloseDocument draws the total 10 points further right inside it.
                footerPdfcb.AddTemplate(footerTemplate, document.LeftMargin + 8 + bfFonts.GetWidthPoint(text, intFontSize), document.PageSize.GetBottom(document.BottomMargin) - 27);
                #endregion

            }
            /// <summary>
            /// Fires once when the document closes, after every page has been finished, so drawing
            /// into footerTemplate now sets the total on all pages at once.
            /// </summary>
            public override void OnCloseDocument(PdfWriter writer, Document document)
            {
                base.OnCloseDocument(writer, document);
                currentLine_X_Size = 0;
                currentLine_Y_Size = 0;

                footerTemplate.BeginText();
                // At close the writer's page counter is one past the last finished page, so
                // subtracting one gives the total; for example, a 5-page report shows "5".
                text = (writer.PageNumber - 1).ToString();
                footerTemplate.SetFontAndSize(bfFonts, intFontSize + 2);
                // Coordinates here are local to the template, so (10, 0) puts the number 10 points
                // right of where OnEndPage placed the template, on the footer baseline.
                footerTemplate.SetTextMatrix(currentLine_X_Size + 10, currentLine_Y_Size);
                footerTemplate.ShowText(text);
                footerTemplate.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
            }
        }

        /// <summary>
        /// Landscape A4, 842 points wide by 595 high; the header and footer offsets are measured
        /// against these dimensions.
        /// </summary>
        Rectangle pageSize = PageSize.A4.Rotate();
        /// <summary>
        /// The 155-point top margin leaves room for header lines drawn down to y = 450, and the
        /// 33-point bottom margin leaves room for footer lines at y = 6 to 28.
        /// </summary>
        float marginLeft = 40.0f, marginRight = 40.0f, marginTop = 155.0f, marginBottom = 33.0f;
        /// <summary>
        /// pdfTableFont sizes table text, often with + 1; intFontSize is handed to the page-event
        /// helper.
        /// </summary>
        float pdfTableFont = 9.0f;
        int intFontSize = 9;

        /// <summary>
        /// The regular font is shared with the page-event helper through crEvent.bfFonts; bfFonts1
        /// is the bold variant.
        /// </summary>
        BaseFont bfFonts = BaseFont.CreateFont(BaseFont.TIMES_ROMAN, BaseFont.CP1252, BaseFont.NOT_EMBEDDED);
        BaseFont bfFonts1 = BaseFont.CreateFont(BaseFont.TIMES_BOLD, BaseFont.CP1252, BaseFont.NOT_EMBEDDED);

        String recordsFrom = String.Empty;
        String recordsTo = String.Empty;

        /// <summary>
        /// Holds the branch header note and footer note as one string, split on '@' in
        /// CreateHeaderFooter.
        /// </summary>
        string ReportDisplayHeaderFooterNote = string.Empty;
        #endregion Global Variables....

        GeneralFunction objGeneralFunction = new GeneralFunction();

        #region Page Load...

        /// <summary>
        /// Without BranchId in session it only shows the session image. Otherwise it gives four MKT
        /// session keys a default when they are absent and keeps any existing values.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {            
            if (Session["BranchId"] == null)
            {
                imgSession.Visible = true;
            }
            else
            {
                if (Session["MKTOrderBy"] == null)
                    Session["MKTOrderBy"] = "0";
                if (Session["MKTFilterParameter"] == null)
                    Session["MKTFilterParameter"] = String.Empty;
                if (Session["MKTUserList"] == null)
                    Session["MKTUserList"] = String.Empty;
                if (Session["MKTEquipmentList"] == null)
                    Session["MKTEquipmentList"] = String.Empty;
            }            
        }
        #endregion


        /// <summary>
        /// Builds the PDF only when a branch is in session; without one the click returns after
        /// setting the hidden field.
        /// </summary>
        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            // Set before the branch check, so the postback is marked even when no report is
            // produced.
            hdnPostBack.Value = "1";
            if (Session["BranchId"] == null)
                return;
            GeneratePDF();
        }

        #region     GeneratePDF...        
        /// <summary>
        /// Fetches the report rows and, when there are any, writes a PDF straight to the response
        /// and ends the request. The order matters: headers are set before CreateHeaderFooter opens
        /// the writer on the output stream, content is added after Open, and Close must run before
        /// Flush because it writes the page total and finishes the file.
        /// </summary>
        protected void GeneratePDF()
        {
            try
            {
                CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
                List<SqlParameter> arrParam = new List<SqlParameter>();

                DataSet Dset = new DataSet();

                // Picks the database by precedence: main, then archive, then history. With none of
                // these keys set, objDAL keeps its own default.
                if (Session["IsMainDatabase"] != null)
                    objDAL.strDBDatabaseName = Session["IsMainDatabase"].ToString();
                else if (Session["IsArchiveDatabase"] != null)
                    objDAL.strDBDatabaseName = Session["IsArchiveDatabase"].ToString();
                else if (Session["IsHistoryDatabase"] != null)
                    objDAL.strDBDatabaseName = Session["IsHistoryDatabase"].ToString();
                
                
                // Each session value is read through ToString, so a missing key throws
                // NullReferenceException, which the catch below rewraps. The dates are passed as
                // text with SqlDbType.DateTime.
                arrParam.Add(objGeneralFunction.GetSqlParameter("@ReportFromDate", Session["MKTReportFromDate"].ToString(), System.Data.SqlDbType.DateTime, 0, System.Data.ParameterDirection.Input));
                arrParam.Add(objGeneralFunction.GetSqlParameter("@ReportToDate", Session["MKTReportToDate"].ToString(), System.Data.SqlDbType.DateTime, 0, System.Data.ParameterDirection.Input));
                arrParam.Add(objGeneralFunction.GetSqlParameter("@EquipmentName", Session["MKTEquipment"].ToString(), System.Data.SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
                arrParam.Add(objGeneralFunction.GetSqlParameter("@Parameter", Session["MKTParameter"].ToString(), System.Data.SqlDbType.VarChar, 1000, System.Data.ParameterDirection.Input));
                arrParam.Add(objGeneralFunction.GetSqlParameter("@ParameterName", Session["MKTParameterName"].ToString(), System.Data.SqlDbType.VarChar, 4000, System.Data.ParameterDirection.Input));
                arrParam.Add(objGeneralFunction.GetSqlParameter("@ActionMode", Session["MKTAction"].ToString(), System.Data.SqlDbType.VarChar, 3, System.Data.ParameterDirection.Input));

                // Runs the named stored procedure with the six parameters; the third argument is
                // an empty string.
                Dset = objDAL.GetDataSet("EquipmentMasterLogMKT_rpt", arrParam.ToArray(), "");

                // With no data set, or no rows below, the processing image is hidden, the no-data
                // image is shown, and no PDF is written.
                if (Dset == null)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }

                // Only the first table of the result is used.
                DataTable myDataTable = Dset.Tables[0];

                if (myDataTable.Rows.Count == 0)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }


                // Uses the landscape page and the margin fields; getCellWidth later reads these
                // margins back from pdfDoc.
                pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);

                // the pdf content will be written using this
                Response.ContentType = "application/pdf";
                // "inline" asks the browser to display the PDF in place, with
                // MKTAnalysisReport.pdf as the suggested file name.
                Response.AddHeader("content-disposition", "inline;filename=MKTAnalysisReport.pdf");
                Response.Cache.SetCacheability(HttpCacheability.NoCache);


                // The Header with Report Title and the footer with page number & details will be printed using the code below.
                CreateHeaderFooter(myDataTable);
                                
                // The Report Contents will be printed using the code below.
                ReportContent(pdfDoc, myDataTable);

                // Closing fires OnCloseDocument, which writes the page total, and completes the
                // PDF in the output stream.
                pdfDoc.Close();

                // After the PDF bytes are flushed, SuppressContent keeps the page's own markup out
                // of the response and CompleteRequest skips the rest of the pipeline, so the
                // client receives only the PDF.
                Response.Flush();
                Response.SuppressContent = true;
                Context.ApplicationInstance.CompleteRequest();
                Dset.Dispose();

            }
            catch (Exception ex)
            {
                // Any failure, from session reads to PDF building, is rethrown as
                // InvalidOperationException carrying the method name and the original message.
                throw new InvalidOperationException("MKTAnalysisReport GeneratePDF" + "\n" + ex.Message);
            }
        }

        #endregion  GeneratePDF


        #region Create Header & Footer..

        /// <summary>
        /// Binds the writer and the event helper, fills the helper's fields, then opens the
        /// document. The helper must be attached and filled before Open, because the page callbacks
        /// read these fields.
        /// </summary>
        protected void CreateHeaderFooter(DataTable myDataTable)
        {
            // The writer streams straight into Response.OutputStream, so the content type and
            // disposition headers must already be set.
            PdfWriter writer = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);

            UserAuditTrailEventHelper crEvent = new UserAuditTrailEventHelper();
            writer.PageEvent = crEvent;

            crEvent.companyName = Session["CompanyName"].ToString();
            // App-relative path, resolved with Server.MapPath on each page.
            crEvent.logoURL = "~/CompanyLogo/1_Logo_Small.png";
            crEvent.reportType = Session["MKTReportName"].ToString();
            crEvent.filterFrom = Session["MKTReportFromDate"].ToString();
            crEvent.filterTo = Session["MKTReportToDate"].ToString();
            crEvent.EquipmentName = Session["MKTEquipmentName"].ToString();

            // Fetches the branch notes by BranchId; Convert.ToInt64 throws if the session value is
            // not numeric.
            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));

            if (myDataTable.Rows.Count == 0)
            {
                crEvent.recordsFrom = string.Empty;
                crEvent.recordsTo = string.Empty;
            }
            else if (Session["MKTAction"].ToString() == "D")
            {
                // For action D the records range runs from column 1 of the first row to column 1
                // of the last. Columns are read by position, so the procedure's column order
                // matters.
                crEvent.recordsFrom = myDataTable.Rows[0][1].ToString();
                crEvent.recordsTo = myDataTable.Rows[myDataTable.Rows.Count -1][1].ToString();
            }
            else if (Session["MKTAction"].ToString() == "W" || Session["MKTAction"].ToString() == "M")
            {
                // For W and M the range starts at column 2 of the first row and ends at column 3
                // of the last; any other action leaves both empty.
                crEvent.recordsFrom = myDataTable.Rows[0][2].ToString();
                crEvent.recordsTo = myDataTable.Rows[myDataTable.Rows.Count - 1][3].ToString();
            }

            // The print time is captured once here, so every page shows the same time.
            crEvent.printedBy = Session["UserName"].ToString() + " on " + DateTime.Now.ToString("dd-MM-yyyy HH:mm");
            crEvent.softwareVersion = ConfigurationManager.AppSettings["ApplicationTitle"];
            // The note string must contain '@'. Index 0 becomes the header note and index 1 the
            // footer note; without '@', index 1 throws IndexOutOfRangeException, and any text
            // after a second '@' is dropped.
            crEvent.headerNote = ReportDisplayHeaderFooterNote.Split('@')[0].ToString();
            crEvent.footerNote = ReportDisplayHeaderFooterNote.Split('@')[1].ToString();
            crEvent.pdfTableFont = pdfTableFont;
            crEvent.bfFonts = bfFonts;
            crEvent.pdfTableFont = pdfTableFont;
            crEvent.intFontSize = intFontSize;
            // Opening must follow PdfWriter.GetInstance and the PageEvent assignment so the helper
            // is in place for the first page.
            pdfDoc.Open();
            // Called directly after Open to create the header and footer templates on the writer's
            // direct content.
            crEvent.OnOpenDocument(writer, pdfDoc);
        }

        #endregion Create Header & Footer..

        #region Report Content.. 

        /// <summary>
        /// Builds the readings table, with 11 columns: record number, start date, end date and
        /// eight channel columns per band. It then builds a summary table of MKT, average and
        /// deviation per channel. The channel count comes from the MKTParameterName session string
        /// rather than from the data, and the loops stop at 16 channels.
        /// </summary>
        private void ReportContent(Document pdfDoc, DataTable myDataTable)
        {
            PdfPTable myTable = new PdfPTable(11);
            myTable.WidthPercentage = 100;
            // Widths are percentages of the text width (3 + 7 + 7 + 8 x 10 = 94) turned into
            // points by getCellWidth. With WidthPercentage 100 and no locked width they act as
            // proportions stretched over the full 762 points.
            myTable.SetTotalWidth(new float[] { getCellWidth(3), getCellWidth(7), getCellWidth(7), getCellWidth(10), getCellWidth(10), getCellWidth(10), getCellWidth(10), getCellWidth(10), getCellWidth(10), getCellWidth(10), getCellWidth(10) });
            

            PdfPCell myCell;

            #region 1st line Header..

            // Spans the first three columns so the channel names line up over the eight channel
            // columns.
            myCell = new PdfPCell(new Phrase("Parameter Name : ", new Font(bfFonts, pdfTableFont + 1, Font.NORMAL, Color.BLACK)));
            myCell.Border = 0; myCell.Colspan = 3;
            myTable.AddCell(myCell);

            for (int col = 0; col < 8; col++)
            {
                // The channel count is the comma-split length minus 2, and names are read from
                // index col + 1, so the list carries one extra element before the first name and
                // one after the last. For example, ",T1,T2,T3," splits into 5 parts, giving 3
                // named channels and 5 blank fillers.
                if (col < Session["MKTParameterName"].ToString().Split(',').Length - 2)
                {
                    myCell = new PdfPCell(new Phrase(Session["MKTParameterName"].ToString().Split(',')[col + 1].ToString(), new Font(bfFonts, pdfTableFont + 1, Font.NORMAL, Color.BLACK)));
                    // Only the left border is kept, giving a divider in front of each channel
                    // name.
                    myCell.BorderWidthTop = 0; myCell.BorderWidthRight = 0;myCell.BorderWidthBottom = 0;
                    myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                    myTable.AddCell(myCell);
                }
                else
                {
                    myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                    myCell.Border = 0;
                    myTable.AddCell(myCell);
                }
            }

            // More than 8 channels adds a second band: a 3-column blank, then channels 9 to 16,
            // padded to 8 cells so the row stays 11 columns wide.
            if (8 < Session["MKTParameterName"].ToString().Split(',').Length - 2)
            {
                myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                myCell.Border = 0;myCell.Colspan = 3;
                myTable.AddCell(myCell);

                for (int col = 8; col < 16; col++)
                {
                    if (col < Session["MKTParameterName"].ToString().Split(',').Length - 2)
                    {
                        myCell = new PdfPCell(new Phrase(Session["MKTParameterName"].ToString().Split(',')[col + 1].ToString(), new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.BorderWidthTop = 0; myCell.BorderWidthRight = 0; myCell.BorderWidthBottom = 0;
                        myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        myTable.AddCell(myCell);
                    }
                    else
                    {
                        myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0;
                        myTable.AddCell(myCell);
                    }
                }
            }

            #endregion 1st line Header..

            #region 2nd line Header.. 

            /// Line Spacing Start

            for (int col = 0; col < myTable.NumberOfColumns;col++ )
            {
                // A 5-point blank row across all 11 columns separates the names from the column
                // headings.
                myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                myCell.Border = 0; myCell.FixedHeight = 5;
                myTable.AddCell(myCell);
            }

            /// Line Spacing End

            myCell = new PdfPCell(new Phrase("Rec. No.", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
            myCell.Border = 0;myCell.HorizontalAlignment = Element.ALIGN_CENTER;
            myTable.AddCell(myCell);
            
            myCell = new PdfPCell(new Phrase("Start Date", new Font(bfFonts, pdfTableFont + 1, Font.NORMAL, Color.BLACK)));
            myCell.Border = 0;myCell.HorizontalAlignment = Element.ALIGN_CENTER;
            myTable.AddCell(myCell);

            myCell = new PdfPCell(new Phrase("End Date", new Font(bfFonts, pdfTableFont + 1, Font.NORMAL, Color.BLACK)));
            myCell.Border = 0;myCell.HorizontalAlignment = Element.ALIGN_CENTER;
            myTable.AddCell(myCell);

            // Each used channel column holds a nested 3-column table with Max, Min and Mean over a
            // "Ch-n" label; unused columns get a blank cell so the row still fills 11 columns.
            for (int col = 0; col < 8; col++)
            {
                if (col < Session["MKTParameterName"].ToString().Split(',').Length - 2)
                {
                    PdfPTable nesttable = new PdfPTable(3);
                    nesttable.WidthPercentage = 100;
                    // The nested widths 32/32/35 act as proportions of the nested table's own cell
                    // width, not of the page.
                    nesttable.SetTotalWidth(new float[] { getCellWidth(32), getCellWidth(32), getCellWidth(35) });
                    
                    myCell = new PdfPCell(new Phrase("Max", new Font(bfFonts, pdfTableFont + 1, Font.NORMAL, Color.BLACK)));
                    myCell.BorderWidthRight = 0;myCell.BorderWidthTop = 0; myCell.HorizontalAlignment = Element.ALIGN_CENTER;myCell.FixedHeight = 17;
                    nesttable.AddCell(myCell);
                    
                    myCell = new PdfPCell(new Phrase("Min", new Font(bfFonts, pdfTableFont + 1, Font.NORMAL, Color.BLACK)));
                    myCell.BorderWidthLeft = 0; myCell.BorderWidthRight = 0; myCell.BorderWidthTop = 0; myCell.HorizontalAlignment = Element.ALIGN_CENTER; myCell.FixedHeight = 17;
                    nesttable.AddCell(myCell);
                    
                    myCell = new PdfPCell(new Phrase("Mean", new Font(bfFonts, pdfTableFont + 1, Font.NORMAL, Color.BLACK)));
                    myCell.BorderWidthLeft = 0; myCell.BorderWidthRight = 0; myCell.BorderWidthTop = 0; myCell.HorizontalAlignment = Element.ALIGN_CENTER; myCell.FixedHeight = 17;
                    nesttable.AddCell(myCell);
                    
                    // Channel labels are numbered by position (Ch-1, Ch-2, ...), not taken from
                    // the names shown in the first row.
                    myCell = new PdfPCell(new Phrase("Ch-" + (col + 1), new Font(bfFonts, pdfTableFont + 1, Font.NORMAL, Color.BLACK)));
                    myCell.Border = 0;myCell.HorizontalAlignment = Element.ALIGN_CENTER; myCell.FixedHeight = 17;
                    myCell.Colspan = 3;
                    nesttable.AddCell(myCell);

                    myCell = new PdfPCell(nesttable);
                    myCell.Border = 0;
                    myTable.AddCell(myCell);

                    nesttable = null;
                }
                else
                {
                    myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                    myCell.Border = 0;
                    myTable.AddCell(myCell);
                }
            }

            // Second heading band for channels 9 to 16, added only when more than 8 channels are
            // present.
            if (8 < Session["MKTParameterName"].ToString().Split(',').Length - 2)
            {
                myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                myCell.Border = 0;myCell.Colspan = 3;
                myTable.AddCell(myCell);
                for (int col = 8; col < 16; col++)
                {
                    if (col < Session["MKTParameterName"].ToString().Split(',').Length - 2)
                    {
                        PdfPTable nesttable = new PdfPTable(3);
                        nesttable.WidthPercentage = 10.4f;
                        nesttable.SetTotalWidth(new float[] { getCellWidth(32), getCellWidth(32), getCellWidth(35) });

                        myCell = new PdfPCell(new Phrase("Max", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.BorderWidthRight = 0; myCell.BorderWidthTop = 0; myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        nesttable.AddCell(myCell);

                        myCell = new PdfPCell(new Phrase("Min", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.BorderWidthLeft = 0; myCell.BorderWidthRight = 0; myCell.BorderWidthTop = 0; myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        nesttable.AddCell(myCell);

                        myCell = new PdfPCell(new Phrase("Mean", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.BorderWidthLeft = 0; myCell.BorderWidthRight = 0; myCell.BorderWidthTop = 0; myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        nesttable.AddCell(myCell);

                        myCell = new PdfPCell(new Phrase("Ch-" + (col + 1), new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0; myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        myCell.Colspan = 3;
                        nesttable.AddCell(myCell);

                        myCell = new PdfPCell(nesttable);
                        myCell.Border = 0;
                        myTable.AddCell(myCell);

                        nesttable = null;
                    }
                    else
                    {
                        myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0;
                        myTable.AddCell(myCell);
                    }
                }
            }

            #endregion 2nd line Header..

            #region Time Line...

            // A 2-point spacer across the full width; it is the last of the rows counted by
            // HeaderRows below.
            myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
            myCell.FixedHeight = 2;
            myCell.Border = 0; myCell.Colspan = myTable.NumberOfColumns;
            myTable.AddCell(myCell);

            #endregion Time Line...

            #region Data Rows..

            // Each record takes two 11-column rows (channels 1 to 8, then 9 to 16) and a 4-point
            // spacer; with 8 or fewer channels the second row is blank.
            for (int i = 0; i < myDataTable.Rows.Count; i++)
            {
                // Record numbers count from 1 in result order.
                myCell = new PdfPCell(new Phrase((i + 1).ToString(), new Font(bfFonts, pdfTableFont+1, Font.NORMAL, Color.BLACK)));
                myCell.Border = 0; myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                myTable.AddCell(myCell);

                // StartDate and EndDate are read by column name and shown as date only; a DBNull
                // value makes Convert.ToDateTime throw.
                myCell = new PdfPCell(new Phrase(Convert.ToDateTime(myDataTable.Rows[i]["StartDate"]).ToString("dd-MM-yyyy"), new Font(bfFonts, pdfTableFont+1, Font.NORMAL, Color.BLACK)));
                myCell.Border = 0; myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                myTable.AddCell(myCell);

                myCell = new PdfPCell(new Phrase(Convert.ToDateTime(myDataTable.Rows[i]["EndDate"]).ToString("dd-MM-yyyy"), new Font(bfFonts, pdfTableFont+1, Font.NORMAL, Color.BLACK)));
                myCell.Border = 0; myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                myTable.AddCell(myCell);

                for (int col = 0; col < 8; col++)
                {
                    if (col < Session["MKTParameterName"].ToString().Split(',').Length - 2)
                    {
                        // Max, Min, Mean

                        PdfPTable nesttable = new PdfPTable(3);
                        nesttable.WidthPercentage = 100;
                        nesttable.SetTotalWidth(new float[] { getCellWidth(33), getCellWidth(33), getCellWidth(33) });

                        // The value text goes through decimal and is rounded to one place with
                        // Math.Round's default to-even rule, so 21.45 shows as 21.4 and 21.46 as
                        // 21.5. An empty value throws FormatException.
                        myCell = new PdfPCell(new Phrase(Math.Round(Convert.ToDecimal(myDataTable.Rows[i]["MaxValue" + (col + 1).ToString()].ToString()), 1).ToString("0.0"), new Font(bfFonts, pdfTableFont+1, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0; myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        nesttable.AddCell(myCell);

                        myCell = new PdfPCell(new Phrase(Math.Round(Convert.ToDecimal(myDataTable.Rows[i]["MinValue" + (col + 1).ToString()].ToString()), 1).ToString("0.0"), new Font(bfFonts, pdfTableFont+1, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0; myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        nesttable.AddCell(myCell);

                        myCell = new PdfPCell(new Phrase(Math.Round(Convert.ToDecimal(myDataTable.Rows[i]["MeanValue" + (col + 1).ToString()].ToString()), 1).ToString("0.0"), new Font(bfFonts, pdfTableFont+1, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0; myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        nesttable.AddCell(myCell);

                        myCell = new PdfPCell(nesttable);
                        // The outer cell keeps only its left border, as a column divider.
                        myCell.BorderWidthRight = 0; myCell.BorderWidthTop = 0; myCell.BorderWidthBottom = 0;
                        myTable.DefaultCell.Border = 0;
                        myTable.AddCell(myCell);

                        nesttable = null;
                    }
                    else
                    {
                        myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0;
                        myTable.AddCell(myCell);
                    }
                }

                // This blank lead-in and the loop below run for every record, whatever the channel
                // count.
                myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                myCell.Border = 0; myCell.Colspan = 3;
                myTable.AddCell(myCell);
                for (int col = 8; col < 16; col++)
                {
                    if (col < Session["MKTParameterName"].ToString().Split(',').Length - 2)
                    {
                        // Max, Min, Mean

                        PdfPTable nesttable = new PdfPTable(3);
                        nesttable.WidthPercentage = 100;
                        nesttable.SetTotalWidth(new float[] { getCellWidth(33), getCellWidth(33), getCellWidth(33) });

                        // Channels 9 to 16 print the stored text as is, without the one-decimal
                        // rounding used for channels 1 to 8.
                        myCell = new PdfPCell(new Phrase(myDataTable.Rows[i]["MaxValue" + (col + 1).ToString()].ToString(), new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0; myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        nesttable.AddCell(myCell);

                        myCell = new PdfPCell(new Phrase(myDataTable.Rows[i]["MinValue" + (col + 1).ToString()].ToString(), new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0; myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        nesttable.AddCell(myCell);

                        myCell = new PdfPCell(new Phrase(myDataTable.Rows[i]["MeanValue" + (col + 1).ToString()].ToString(), new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0; myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        nesttable.AddCell(myCell);

                        myCell = new PdfPCell(nesttable);
                        myCell.Border = 0;
                        myTable.AddCell(myCell);

                        nesttable = null;
                    }
                    else
                    {
                        myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0;
                        myTable.AddCell(myCell);
                    }
                }

                // A 4-point gap after each record.
                myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                myCell.Border = 0;myCell.FixedHeight = 4;   myCell.Colspan = myTable.NumberOfColumns;
                myTable.AddCell(myCell);
            }

            // With no records, one band of 15-point blank cells follows the headings, keeping the
            // same column layout as a data row.
            if (myDataTable.Rows.Count == 0)
            {
                myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                myCell.Border = 0;myCell.FixedHeight = 15;
                myTable.AddCell(myCell);

                myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                myCell.Border = 0; myCell.FixedHeight = 15;
                myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                myTable.AddCell(myCell);

                myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                myCell.Border = 0;myCell.FixedHeight = 15;
                myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                myTable.AddCell(myCell);

                for (int col = 0; col < 8; col++)
                {
                    if (col < Session["MKTParameterName"].ToString().Split(',').Length - 2)
                    {
                        // Max, Min, Mean

                        PdfPTable nesttable = new PdfPTable(3);
                        nesttable.WidthPercentage = 10.4f;
                        nesttable.SetTotalWidth(new float[] { getCellWidth(33), getCellWidth(33), getCellWidth(33) });

                        myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0; myCell.FixedHeight = 15;
                        myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        nesttable.AddCell(myCell);

                        myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0; myCell.FixedHeight = 15;
                        myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        nesttable.AddCell(myCell);

                        myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0; myCell.FixedHeight = 15;
                        myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        nesttable.AddCell(myCell);

                        myCell = new PdfPCell(nesttable);
                        myCell.BorderWidthRight = 0; myCell.BorderWidthTop = 0; myCell.BorderWidthBottom = 0;
                        myTable.AddCell(myCell);

                        nesttable = null;
                    }
                    else
                    {
                        myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0;myCell.FixedHeight = 15;
                        myTable.AddCell(myCell);
                    }
                }

                myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                myCell.Border = 0;myCell.FixedHeight = 15;myCell.Colspan = 3;
                myTable.AddCell(myCell);
                for (int col = 8; col < 16; col++)
                {
                    if (col < Session["MKTParameterName"].ToString().Split(',').Length - 2)
                    {
                        // Max, Min, Mean

                        PdfPTable nesttable = new PdfPTable(3);
                        nesttable.WidthPercentage = 10.4f;
                        nesttable.SetTotalWidth(new float[] { getCellWidth(33), getCellWidth(33), getCellWidth(33) });

                        myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0;
                        myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        nesttable.AddCell(myCell);

                        myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0;
                        myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        nesttable.AddCell(myCell);

                        myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0;
                        myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        nesttable.AddCell(myCell);

                        myCell = new PdfPCell(nesttable);
                        myCell.BorderWidthRight = 0; myCell.BorderWidthTop = 0; myCell.BorderWidthBottom = 0;
                        myTable.AddCell(myCell);

                        nesttable = null;
                    }
                    else
                    {
                        myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0;
                        myTable.AddCell(myCell);
                    }
                }

                myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                myCell.BorderWidthLeft = 0; myCell.BorderWidthRight = 0; myCell.BorderWidthTop = 0; myCell.FixedHeight = 4;myCell.Colspan = myTable.NumberOfColumns;
                myTable.AddCell(myCell);
            }

            // HeaderRows makes the leading rows repeat at the top of each page; it is set only
            // when there are records.
            if (myDataTable.Rows.Count > 0)
            {
                if (8 < Session["MKTParameterName"].ToString().Split(',').Length - 2)
                {
                    // Six rows with two bands: names 1 to 8, names 9 to 16, the spacer, headings 1
                    // to 8, headings 9 to 16, and the 2-point line.
                    myTable.HeaderRows = 6;
                }
                else
                {
                    // Four rows with one band: channel names, spacer, headings and the 2-point
                    // line.
                    myTable.HeaderRows = 4;
                }
            }

            // The table is added whole; iTextSharp splits it across pages and fires OnEndPage and
            // OnStartPage between them.
            pdfDoc.Add(myTable);

            #endregion Data Rows..

            #region Average

            // Summary table with three labelled rows (MKT, average, deviation), each holding up to
            // 8 channel values, plus a continuation row per label when there are more than 8
            // channels.
            double dblMktValue = 0, dblAvgValue = 0, dblDeviation = 0;
            // Nine columns, a label plus eight channels; the widths 17 + 8 x 10 = 97 percent again
            // act as proportions.
            myTable = new PdfPTable(9);
            myTable.WidthPercentage = 100;
            myTable.SetTotalWidth(new float[] { getCellWidth(17), getCellWidth(10), getCellWidth(10), getCellWidth(10), getCellWidth(10), getCellWidth(10), getCellWidth(10), getCellWidth(10), getCellWidth(10) });
            
            myCell = new PdfPCell(new Phrase("MKT ( º C ) :", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
            // Border value 1 is the top edge only, which draws a rule above the MKT label.
            myCell.Border = 1; myCell.HorizontalAlignment = Element.ALIGN_RIGHT;
            myTable.AddCell(myCell);
            for (int col = 0; col < 8; col++)
            {
                if (col < Session["MKTParameterName"].ToString().Split(',').Length - 2)
                {
                    // getFooterValue computes all three results for a channel and this row keeps
                    // only the MKT; the average and deviation rows call it again for the same
                    // channel.
                    getFooterValue(myDataTable, col + 1, out dblMktValue, out dblAvgValue, out dblDeviation);
                    // Values print with double.ToString after two-place rounding, so 26.26 prints
                    // as "26.26" but 25.00 prints as "25".
                    myCell = new PdfPCell(new Phrase(dblMktValue.ToString(), new Font(bfFonts, pdfTableFont+1, Font.NORMAL, Color.BLACK)));
                    myCell.BorderWidthRight = 0; myCell.BorderWidthBottom = 0;
                    myCell.HorizontalAlignment = Element.ALIGN_RIGHT;
                    myTable.AddCell(myCell);
                }
                else
                {
                    myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                    myCell.Border = 0;
                    myTable.AddCell(myCell);
                }
            }

            // More than 8 channels wrap onto a second row: a blank label cell, then channels 9 to
            // 16.
            if (8 < Session["MKTParameterName"].ToString().Split(',').Length - 2)
            {
                myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                myCell.Border = 0;
                myTable.AddCell(myCell);
                for (int col = 8; col < 16; col++)
                {
                    if (col < Session["MKTParameterName"].ToString().Split(',').Length - 2)
                    {
                        getFooterValue(myDataTable, col + 1, out dblMktValue, out dblAvgValue, out dblDeviation);
                        myCell = new PdfPCell(new Phrase(dblMktValue.ToString(), new Font(bfFonts, pdfTableFont+1, Font.NORMAL, Color.BLACK)));
                        myCell.BorderWidthRight = 0; myCell.BorderWidthBottom = 0;myCell.BorderWidthTop = 0;
                        myCell.HorizontalAlignment = Element.ALIGN_RIGHT;
                        myTable.AddCell(myCell);
                    }
                    else
                    {
                        myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0;
                        myTable.AddCell(myCell);
                    }
                }
            }
            // Second summary row: the arithmetic mean of each channel's MeanValue column.
            myCell = new PdfPCell(new Phrase("AVE. TEMP ( º C ) :", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
            myCell.Border = 0; myCell.HorizontalAlignment = Element.ALIGN_RIGHT;
            myTable.AddCell(myCell);
            for (int col = 0; col < 8; col++)
            {
                if (col < Session["MKTParameterName"].ToString().Split(',').Length - 2)
                {
                    getFooterValue(myDataTable, col + 1, out dblMktValue, out dblAvgValue, out dblDeviation);
                    myCell = new PdfPCell(new Phrase(dblAvgValue.ToString(), new Font(bfFonts, pdfTableFont+1, Font.NORMAL, Color.BLACK)));
                    myCell.BorderWidthRight = 0; myCell.BorderWidthBottom = 0;myCell.BorderWidthTop = 0;
                    myCell.HorizontalAlignment = Element.ALIGN_RIGHT;
                    myTable.AddCell(myCell);
                }
                else
                {
                    myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                    myCell.Border = 0;
                    myTable.AddCell(myCell);
                }
            }

            if (8 < Session["MKTParameterName"].ToString().Split(',').Length - 2)
            {
                myCell = new PdfPCell(new Phrase("", new Font(bfFonts,pdfTableFont, Font.NORMAL, Color.BLACK)));
                myCell.Border = 0;
                myTable.AddCell(myCell);
                for (int col = 8; col < 16; col++)
                {
                    if (col < Session["MKTParameterName"].ToString().Split(',').Length - 2)
                    {
                        getFooterValue(myDataTable, col + 1, out dblMktValue, out dblAvgValue, out dblDeviation);
                        myCell = new PdfPCell(new Phrase(dblAvgValue.ToString(), new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.BorderWidthRight = 0; myCell.BorderWidthBottom = 0; myCell.BorderWidthTop = 0;
                        myCell.HorizontalAlignment = Element.ALIGN_RIGHT;
                        myTable.AddCell(myCell);
                    }
                    else
                    {
                        myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0;
                        myTable.AddCell(myCell);
                    }
                }
            }
            // Third summary row: MKT minus that mean.
            myCell = new PdfPCell(new Phrase("DEV. AVE. TEMP ( º C ) :", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
            myCell.Border = 0; myCell.HorizontalAlignment = Element.ALIGN_RIGHT;
            myTable.AddCell(myCell);
            for (int col = 0; col < 8; col++)
            {
                if (col < Session["MKTParameterName"].ToString().Split(',').Length - 2)
                {
                    getFooterValue(myDataTable, col + 1, out dblMktValue, out dblAvgValue, out dblDeviation);
                    myCell = new PdfPCell(new Phrase(dblDeviation.ToString(), new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                    myCell.BorderWidthRight = 0; myCell.BorderWidthBottom = 0; myCell.BorderWidthTop = 0;
                    myCell.HorizontalAlignment = Element.ALIGN_RIGHT;
                    myTable.AddCell(myCell);
                }
                else
                {
                    myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                    myCell.Border = 0;
                    myTable.AddCell(myCell);
                }
            }

            if (8 < Session["MKTParameterName"].ToString().Split(',').Length - 2)
            {
                myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                myCell.Border = 0;
                myTable.AddCell(myCell);
                for (int col = 8; col < 16; col++)
                {
                    if (col < Session["MKTParameterName"].ToString().Split(',').Length - 2)
                    {
                        getFooterValue(myDataTable, col + 1, out dblMktValue, out dblAvgValue, out dblDeviation);
                        myCell = new PdfPCell(new Phrase(dblDeviation.ToString(), new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.BorderWidthRight = 0; myCell.BorderWidthBottom = 0; myCell.BorderWidthTop = 0;
                        myCell.HorizontalAlignment = Element.ALIGN_RIGHT;
                        myTable.AddCell(myCell);
                    }
                    else
                    {
                        myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.Border = 0;
                        myTable.AddCell(myCell);
                    }
                }
            }


            #endregion Average

            // The summary table follows the readings table in the document flow, after the last
            // data row.
            pdfDoc.Add(myTable);
        }

        /// <summary>
        /// Converts a percentage of the text width into points: (page width - left margin - right
        /// margin) x percent / 100. pdfDoc must already be constructed.
        /// </summary>
        private float getCellWidth(int widthPercent)
        {
            float width_Cell = 0.0f;
            // Example: (842 - 40 - 40) x 10 = 7620, and 7620 / 100 = 76.2 points.
            width_Cell = (pdfDoc.PageSize.Width - (pdfDoc.LeftMargin + pdfDoc.RightMargin)) * widthPercent;
            return (width_Cell / 100);
        }

        /// <summary>
        /// For channel objNo, reads MeanValue{objNo} from every row and returns the MKT, the plain
        /// mean, and MKT minus mean, each rounded to two places; all three are zero for an empty
        /// table. Worked case with means 20 and 30: offsets give 293 and 303, exponents -34.130 and
        /// -33.003, and their averaged exponentials equal e^-33.416. That yields 10000 / 33.416 -
        /// 273 = 26.26, a mean of 25.00 and a deviation of 1.26.
        /// </summary>
        private void getFooterValue(DataTable dt,int objNo,out double oDblMktValue, out double oDblAvgValue, out double oDblDeviation)
        {
            double MaxRes = 0, AvgRes = 0, DeviationRes = 0;
            if (dt.Rows.Count > 0)
            {
                MaxRes = 0;
                double dblMKT = 0.0, dblMean = 0.0, dblAReaction = 0.0, dblSum = 0.0, dblSum2 = 0.0, dblrnd = 0.0;
                double dblMax = 0, dblMin = 0;

                // dblMax starts at 10000 as a fallback; when the exponential sum is not positive
                // it is left unchanged, giving an MKT of 10000 - 273 = 9727.
                dblMax = 10000;
                dblMin = 0;
                for (int i = 0; i < dt.Rows.Count; i++)
                {
                    // Each mean is offset by 273, from Celsius to Kelvin; a value of exactly -273
                    // divides by zero, which gives -Infinity and a zero term.
                    dblrnd = Convert.ToDouble(dt.Rows[i]["MeanValue" + objNo.ToString()]) + 273;
                    // Example: 25 becomes 298, and -10000 / 298 = -33.557.
                    dblrnd = (-1 * 10000) / dblrnd;
                    // dblMin holds a running sum of e^(-10000/T), not a minimum; each term is
                    // tiny, about 2.67e-15 for a 25-degree row.
                    dblMin = dblMin + (Math.Exp(dblrnd));
                    // The plain sum feeds the arithmetic mean.
                    dblSum = dblSum + Convert.ToDouble(dt.Rows[i]["MeanValue" + objNo.ToString()]);
                }
                // Rows.Count is above zero inside this branch, so the division is defined.
                dblMean = dblSum / (dt.Rows.Count);

                if (dblMin > 0)
                {
                    // The negative log of the averaged exponentials recovers the temperature term;
                    // for a single 25-degree row, -ln(2.67e-15) = 33.557, and 10000 / 33.557 =
                    // 298.0.
                    dblMin = -(Math.Log(dblMin / (dt.Rows.Count)));
                    dblMax = 10000 / dblMin;
                }
                else
                    dblMin = 0;

                // Removing the 273 offset gives 298.0 - 273 = 25.0, so for a single reading the
                // MKT equals the reading.
                MaxRes = (dblMax - 273);
                
                // The deviation is MKT minus the arithmetic mean, computed before any rounding.
                DeviationRes = (Convert.ToDouble(dblMax - 273) - Convert.ToDouble(dblMean));

                // All three values round to two places with midpoints going away from zero; for
                // example, 26.2612 becomes 26.26.
                oDblMktValue = Math.Round(MaxRes, 2, MidpointRounding.AwayFromZero);
                oDblAvgValue = Math.Round(dblMean, 2, MidpointRounding.AwayFromZero);
                oDblDeviation = Math.Round(DeviationRes, 2, MidpointRounding.AwayFromZero);
            }
            else
            {
                // An empty table yields zeros for all three outputs, so the summary shows 0 for
                // every channel.
                oDblMktValue = 0;
                oDblAvgValue = 0;
                oDblDeviation = 0;
            }
        }
        #endregion Report Content..
    }
}
