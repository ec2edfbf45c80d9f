/*
 * Streams an alarm audit-trail report as an inline PDF in the HTTP response, built from a stored
 * procedure whose filter values come from session entries. Page_Load seeds defaults for the
 * optional filters, and the button handler runs GeneratePDF. GeneratePDF queries the data, calls
 * CreateHeaderFooter to bind a PdfWriter to the response stream, attach the nested page-event
 * helper and open the document, and only then calls bindPdfTable to add the five-column log table.
 * The helper keeps the header, footer and page-number values it receives in public fields and
 * paints them on every page through the writer's direct content. When the document closes it
 * writes the total page count into a template that every page shares. The page fields below
 * (document, size, margins, fonts) are shared by all these steps, so pdfDoc must exist before any
 * table width is computed.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Configuration;
using System.Web;
using System.Security.Principal;
using System.Web.SessionState;
using System.Web.Security;
using System.Web.Services;
using System.Web.Caching;
using System.Web.Profile;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;
using iTextSharp.text.pdf;
using iTextSharp.text;


namespace TalveNor.ICDAS_3_0.App_Reports
{
    public partial class AlarmLogPdfReport : System.Web.UI.Page
    {
        /// <summary>
        /// Shared helper used to build the SqlParameters and to read both the application display
        /// setting and the branch header/footer note.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();
        #region Declaration
        /// <summary>
        /// Created in GeneratePDF and then used by CreateHeaderFooter, bindPdfTable and
        /// getCellWidth, so those must run only after it is assigned.
        /// </summary>
        private Document pdfDoc;
        /// <summary>
        /// A4 turned to landscape, so the page is 842 points wide and 595 high; every horizontal
        /// position in the helper and in getCellWidth works from that width.
        /// </summary>
        private Rectangle pageSize = PageSize.A4.Rotate();
        private float marginLeft = 40;
        private float marginRight = 40;
        /// <summary>
        /// The top margin of 135 keeps the table below the header block, whose lowest text line is
        /// drawn 125 points below the top of the page.
        /// </summary>
        private float marginTop = 135;
        /// <summary>
        /// The bottom margin of 60 leaves room for the footer, which the helper draws between 25
        /// and 48 points above the bottom of the page.
        /// </summary>
        private float marginBottom = 60;
        /// <summary>
        /// Size used for every table cell; intFontSize is the base size for header and footer text,
        /// and the company name is drawn two points larger.
        /// </summary>
        private float pdfTableFont = 11;
        private int intFontSize = 11;


        /*System Defined Fonts Initializing*/
        BaseFont bfFonts = BaseFont.CreateFont(BaseFont.TIMES_ROMAN, "Cp1252", false);
        /// <summary>
        /// Regular and bold Times in the Cp1252 encoding, not embedded; both are handed to the
        /// page-event helper, which draws titles with the bold one.
        /// </summary>
        BaseFont bfFonts1 = BaseFont.CreateFont(BaseFont.TIMES_BOLD, "Cp1252", false);
        /*End - System Defined Fonts Initializing*/

        /*Report Record Starts Initialization*/
        private string recordsFrom = string.Empty;
        private string recordsTo = string.Empty;
        /// <summary>
        /// Set to the current time as dd-MM-yyyy HH:mm in CreateHeaderFooter and appended to the
        /// printed-by text.
        /// </summary>
        private string reportdate = string.Empty;
        /*End - Report Record Starts Initialization*/

        /*Report Header Footer Settings*/
        private string ReportDisplayDateTime = string.Empty;
        /// <summary>
        /// Holds the whole branch note as one string, which CreateHeaderFooter splits at '@';
        /// ReportDisplayDateTime just above holds the application setting where "1" suppresses the
        /// printed-by text.
        /// </summary>
        private string ReportDisplayHeaderFooterNote = string.Empty;
        /*End - Report Header Footer Settings*/

        public string strGroupFormat = string.Empty;

        /// <summary>
        /// Page-event handler that draws the report header and footer straight onto each page.
        /// CreateHeaderFooter must set every public field before the first page is drawn.
        /// OnOpenDocument must run before OnStartPage, because both drawing methods use the content
        /// bytes and templates that it creates.
        /// </summary>
        public class UserAuditTrailEventHelper : PdfPageEventHelper
        {
            public UserAuditTrailEventHelper()
            {
            }
            /*Header and Footer Properties Initialization*/
            public String companyName = string.Empty;
            /// <summary>
            /// Application-relative path resolved with Server.MapPath on every page, so a live
            /// HttpContext is needed for as long as pages are being produced.
            /// </summary>
            public String logoURL = string.Empty;
            public String reportType = string.Empty;
            public String filterFrom = string.Empty;
            public String filterTo = string.Empty;
            public String recordsFrom = string.Empty;
            public String recordsTo = string.Empty;
            public String printedBy = string.Empty;
            public String softwareVersion = string.Empty;
            public String headerNote = string.Empty;
            public String footerNote = string.Empty;
            public int intFontSize;
            public float pdfTableFont;
            /// <summary>
            /// When this equals "1" the printed-by footer text is replaced by an empty string; any
            /// other value, including null, prints it.
            /// </summary>
            public string ReportDisplaDateTimeVal;
            public BaseFont bfFonts;
            public BaseFont bfFonts1;
            /*End - Header and Footer Properties Initialization*/

            private string text;
            private iTextSharp.text.Image imghead;
            /// <summary>
            /// Running pen position shared by every drawing block; each block resets it before
            /// drawing, so a value only carries over from a title to its own value.
            /// </summary>
            private float currentLine_X_Size;
            private float currentLine_Y_Size;
            /// <summary>
            /// Set in OnEndPage to the x position just after the "Page N of " text.
            /// </summary>
            private float pageNo_X_Size;

            /*Template Holding Page Count For Footer*/
            /* we will put the final number of pages in a template */
            /*The PdfWriter class has a DirectContent property, where we can add direct content to a PDF.
             All the methods that will be used are methods from the PdfContentByte class. what we want to do is:
             1)To Print the footer text manually on a PDF (-> with BeginText() and SetTextMatrix())
             2)Draw the template that we'll create (-> AddTemplate())
             We need a rectangle 50 units wide and 50 units high, and we can create the template with the following snippet:
             "PdfTemplate tpl = cb.CreateTemplate(50, 50);"*/

            private PdfContentByte headerPdfCB;
            /// <summary>
            /// footerPdfcb and headerPdfCB both end up as the writer's direct content, so header
            /// and footer are drawn on the same layer above the page's normal content.
            /// </summary>
            private PdfContentByte footerPdfcb;

            private PdfTemplate headerTemplate;
            /// <summary>
            /// A 50 by 50 point placeholder that is placed in every page footer while still empty
            /// and written only once in OnCloseDocument, so all pages show the same total.
            /// </summary>
            private PdfTemplate footerTemplate;

            /// <summary>
            /// Creates both templates from the direct content; CreateHeaderFooter also calls this
            /// directly after opening the document, and each call replaces both templates in the
            /// fields.
            /// </summary>
            public override void OnOpenDocument(PdfWriter writer, Document document)
            {
                headerPdfCB = writer.DirectContent;
                headerTemplate = headerPdfCB.CreateTemplate(50, 50);

                footerPdfcb = writer.DirectContent;
                footerTemplate = footerPdfcb.CreateTemplate(50, 50);
            }


            #region Header Row - OnStartPage with PdfContentByte
            /* Header Method
             * ++++++++++++++
             * 1)On Start of Page - The operation such as
             * 2)Create the Header Row - includes Text Alignment, Printing Values on Working Cursors with Font Style and Color
            */

            public override void OnStartPage(PdfWriter writer, Document document)
            {
                // Runs at the start of each page and draws the whole static frame: the centred
                // company name and logo, the header note, report type, filter and record ranges,
                // the printed-by and version line, the footer note and both rules. Only the page
                // number is left to OnEndPage.
                base.OnStartPage(writer, document);
                #region Compony Name
                text = companyName;
                // Centres the company name in bold at intFontSize + 2; a name 200 points wide
                // starts at (842 - 200) / 2 = 321.
                currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(companyName, intFontSize + 2)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(40);
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                // The logo is reloaded from disk on every page and placed flush with the right
                // margin, with its bottom edge 69 points below the top; a logo 100 points wide
                // lands at x = 842 - 100 - 40 = 702.
                imghead = iTextSharp.text.Image.GetInstance(HttpContext.Current.Server.MapPath(logoURL));
                imghead.SetAbsolutePosition(document.PageSize.Width - imghead.Width - document.RightMargin, document.PageSize.GetTop(69));
                // The text block is closed before AddImage because an image cannot be drawn inside
                // a BeginText/EndText block.
                headerPdfCB.EndText();
                headerPdfCB.AddImage(imghead);
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);
                #endregion


                #region Header Note
                text = headerNote;

                // Header note centred in the regular font, 15 points below the company-name
                // baseline.
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(headerNote, intFontSize)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(55);
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                #endregion


                #region Line Below Header
                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // Rule 70 points below the top, just under the logo's bottom edge at 69; it runs
                // from x 40 to 4 points past the right margin, x 806.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(70));
                headerPdfCB.Stroke();
                #endregion

                #region  Report Type & Station Footer Side Line
                currentLine_X_Size = document.LeftMargin;
                // Report type, left-aligned at the margin, 85 points below the top.
                currentLine_Y_Size = document.PageSize.GetTop(85);

                #region Report Type
                text = reportType;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                #endregion
                currentLine_X_Size = 0;
                // Filter line, 105 points below the top.
                currentLine_Y_Size = document.PageSize.GetTop(105);
                #endregion

                #region Filter From
                currentLine_X_Size = document.LeftMargin;

                #region Filter From Header Title

                // The bold title starts at the left margin; the value's x is the margin plus the
                // title's width measured in the regular font, plus a 25-point gap.
                text = "Filter From";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                #endregion

                currentLine_X_Size += 25;

                #region Filter From Header Value
                headerPdfCB.BeginText();
                text = ": " + filterFrom;
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                #endregion
                #endregion

                #region Filter To
                // The second column of the header grid starts at a fixed x of 280, whatever the
                // width of the first value.
                currentLine_X_Size = document.LeftMargin + 240;

                #region Filter To Header Title

                headerPdfCB.BeginText();
                text = "Filter To";
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                #endregion

                // Gap of 38 points between the "Filter To" title and its value.
                currentLine_X_Size += 38;

                #region Filter To Header Value
                headerPdfCB.BeginText();
                text = ": " + filterTo;
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                #endregion
                #endregion
                currentLine_X_Size = 0;
                // Records line, 125 points below the top; its values are the first and last rows'
                // date and time strings set by CreateHeaderFooter, empty when no rows came back.
                currentLine_Y_Size = document.PageSize.GetTop(125);
                #region Record From
                currentLine_X_Size = document.LeftMargin;

                #region Record From Title
                text = "Records From";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                // The title is placed at the margin directly; the value's x is then recomputed
                // from the margin as the title's width plus a 10-point gap.
                headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize);
                #endregion
                currentLine_X_Size += 10;
                #region Record From Value
                text = ": " + recordsFrom;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                #endregion
                #endregion

                #region Record To
                // Same x of 280 as "Filter To", with a 25-point gap before the value.
                currentLine_X_Size = document.LeftMargin + 240;
                #region Record To Title
                text = "Records To";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                #endregion

                currentLine_X_Size += 25;
                #region Record To Value
                text = ": " + recordsTo;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                #endregion

                #endregion
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(85);

                #region Report Type
                text = reportType;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                #endregion

                #region Report Footer
                // Flag "1" turns the centred footer text into an empty string.
                if (ReportDisplaDateTimeVal == "1")
                    text = string.Empty;
                else
                    text = "Printed By - " + printedBy;


                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize)) / 2;
                // The centred footer line sits 35 points below the bottom-margin line: with a
                // 60-point margin that is y = 25, the same baseline as the page number and the
                // version text.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                // document.Right is the page width minus the right margin (802), so the version
                // text starts at x 742 and longer titles run toward the page edge.
                currentLine_X_Size = document.Right - 60;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
                text = softwareVersion;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);

                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                #endregion

                #region Footer Note
                currentLine_X_Size = document.LeftMargin;
                // Footer note, left-aligned at y = 60 - 23 = 37, above the page-number line.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 23;

                text = footerNote;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size,
                    currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                #endregion

                #region Footer Line
                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // Footer rule at GetBottom(60 - 12) = 48, between the footer note at 37 and the
                // table area, which ends at 60.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.Stroke();
                #endregion

                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));
            }
            #endregion

            #region Footer Row - OnEndPage with PdfContentByte

            /// <summary>
            /// Draws "Page N of " at the left margin on the footer baseline (y = 25). It then
            /// places the shared total-pages template right after the measured text, so the total
            /// appears there once it is filled in at close.
            /// </summary>
            public override void OnEndPage(PdfWriter writer, Document document)
            {
                base.OnEndPage(writer, document);
                #region Page Number
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;


                // On page 2 the text is "Page 2 of " and the template sits at x 40 plus that
                // text's width.
                text = "Page " + writer.PageNumber.ToString() + " of ";
                footerPdfcb.BeginText();
                footerPdfcb.SetFontAndSize(bfFonts, intFontSize);
                footerPdfcb.SetTextMatrix(currentLine_X_Size,
                    currentLine_Y_Size);
                footerPdfcb.ShowText(text);
                footerPdfcb.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                pageNo_X_Size = currentLine_X_Size;
                footerPdfcb.AddTemplate(footerTemplate, document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize),
                    document.PageSize.GetBottom(document.BottomMargin) - 35);
                #endregion
            }
            #endregion

            /// <summary>
            /// Writes the total page count into footerTemplate at the template's own origin, which
            /// every page footer already references. The font is set on the template itself because
            /// it is a separate content stream. The count is the writer's page number minus one, so
            /// a writer reporting 4 at this point prints "3".
            /// </summary>
            public override void OnCloseDocument(PdfWriter writer, Document document)
            {
                base.OnCloseDocument(writer, document);
                currentLine_X_Size = 0;
                currentLine_Y_Size = 0;
                footerTemplate.BeginText();
                text = (writer.PageNumber - 1).ToString();
                footerTemplate.SetFontAndSize(bfFonts, intFontSize);
                footerTemplate.SetTextMatrix(currentLine_X_Size,
                    currentLine_Y_Size);
                footerTemplate.ShowText(text);
                footerTemplate.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
            }
        }
        #endregion


        /// <summary>
        /// Without a BranchId in session only the imgSession image is made visible. Otherwise each
        /// optional filter key that is still null gets a default, and existing values are left as
        /// they are. The report dates, report name, company name and user name get no default here
        /// and must already be in session before GeneratePDF runs.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
                if (Session["BranchId"] == null)
                {
                    imgSession.Visible = true;
                }
                else
                {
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
                    // Defaults are "A" for alarm type, "D" for report type, "0" for order, group
                    // and review type, and empty strings for the lists and the filter.
                    if (Session["AATAlarmType"] == null)
                        Session["AATAlarmType"] = "A";
                    if (Session["AATReviewApproveType"] == null)
                        Session["AATReviewApproveType"] = "0";
                    if (Session["AATReportType"] == null)
                        Session["AATReportType"] = "D";
                }
        }

        /// <summary>
        /// BranchId is checked again at click time; without it the click writes nothing and the
        /// page renders normally.
        /// </summary>
        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            if (Session["BranchId"] == null)
                return;
            GeneratePDF();
        }

        /// <summary>
        /// Builds a black font from a base font, a size and a style, passing Bold on as the iText
        /// style value.
        /// </summary>
        protected Font setFont(BaseFont bfFonts, float fontSize, int Bold)
        {
            iTextSharp.text.Font fontVal = new iTextSharp.text.Font(bfFonts, fontSize, Bold, iTextSharp.text.Color.BLACK);
            return fontVal;
        }

        /// <summary>
        /// Queries AlarmAuditTrail_rpt with the session filters, writes the PDF straight into the
        /// response and ends the request. Any exception raised inside, including one from a missing
        /// session value or a failed query, is rethrown as InvalidOperationException whose message
        /// is the method label plus the original message only.
        /// </summary>
        protected void GeneratePDF()
        {
            try
            {
                CALVIVIO_DataLayer objDLayer = new CALVIVIO_DataLayer();
                List<SqlParameter> lstSqlParameters = new List<SqlParameter>();
                DataSet ds = new DataSet();

                // The database name comes from the first of the main, archive and history session
                // keys that is set; if none is set, strDBDatabaseName is not assigned here.
                if (Session["IsMainDatabase"] != null)
                    objDLayer.strDBDatabaseName = Session["IsMainDatabase"].ToString();
                else if (Session["IsArchiveDatabase"] != null)
                    objDLayer.strDBDatabaseName = Session["IsArchiveDatabase"].ToString();
                else if (Session["IsHistoryDatabase"] != null)
                    objDLayer.strDBDatabaseName = Session["IsHistoryDatabase"].ToString();

                // Session values go in as strings and are typed through SqlDbType; BranchId and
                // the two report dates have no default, so ToString on a missing one throws here.
                lstSqlParameters.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                lstSqlParameters.Add(objGeneralFunction.GetSqlParameter("@ReportFromDate", Session["AATReportFromDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
                lstSqlParameters.Add(objGeneralFunction.GetSqlParameter("@ReportToDate", Session["AATReportToDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
                lstSqlParameters.Add(objGeneralFunction.GetSqlParameter("@UserList", Session["AATUserList"].ToString(), SqlDbType.VarChar, 4000, ParameterDirection.Input));
                lstSqlParameters.Add(objGeneralFunction.GetSqlParameter("@EquipmentList", Session["AATEquipmentName"].ToString(), SqlDbType.VarChar, 4000, ParameterDirection.Input));
                lstSqlParameters.Add(objGeneralFunction.GetSqlParameter("@FilterParameter", Session["AATFilterParameter"].ToString(), SqlDbType.VarChar, 100, ParameterDirection.Input));
                lstSqlParameters.Add(objGeneralFunction.GetSqlParameter("@ReviewApproveType", Session["AATReviewApproveType"], SqlDbType.Int, 0, ParameterDirection.Input));

                // Report type maps to @GroupBy: "D" and "E" send 2, "U" sends 1, and any other
                // value adds no @GroupBy parameter at all.
                if (Session["AATReportType"].ToString() == "D")
                {
                    lstSqlParameters.Add(objGeneralFunction.GetSqlParameter("@GroupBy", 2, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                }
                else if (Session["AATReportType"].ToString() == "U")
                {
                    lstSqlParameters.Add(objGeneralFunction.GetSqlParameter("@GroupBy", 1, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                }
                else if (Session["AATReportType"].ToString() == "E")
                {
                    lstSqlParameters.Add(objGeneralFunction.GetSqlParameter("@GroupBy", 2, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                }

                lstSqlParameters.Add(objGeneralFunction.GetSqlParameter("@OrderBy", Session["AATOrderBy"].ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
                lstSqlParameters.Add(objGeneralFunction.GetSqlParameter("@AlarrmType", Session["AATAlarmType"].ToString(), SqlDbType.NVarChar, 10, ParameterDirection.Input));

                // The first table of the result feeds both the record range in the header and the
                // table body.
                ds = objDLayer.GetDataSet("AlarmAuditTrail_rpt", lstSqlParameters.ToArray(), "");

                // A null data set hides the progress image, shows the no-data image and returns
                // before any PDF header is set, so the normal page is rendered instead.
                if (ds == null)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }
                DataTable myDataTable = ds.Tables[0];

                #region PageFormationCreateHeaderFooter 

                // Landscape A4 with the margins above, which leaves 842 - 40 - 40 = 762 points of
                // printable width.
                pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);

                // The response headers are set before CreateHeaderFooter starts writing PDF bytes
                // to Response.OutputStream; "inline" asks the browser to display the file rather
                // than save it.
                Response.ContentType = "application/pdf";
                Response.AddHeader("content-disposition", "inline;filename=AlarmAuditTrailReport.pdf");
                Response.Cache.SetCacheability(HttpCacheability.NoCache);

                // Order matters: CreateHeaderFooter creates the writer and opens the document, and
                // bindPdfTable cannot add its table until that has happened.
                CreateHeaderFooter(myDataTable);
                bindPdfTable(myDataTable);

                // Closing the document fires OnCloseDocument, which fills in the page total, and
                // finishes writing the PDF into the response.
                pdfDoc.Close();
                Response.Flush();
                // SuppressContent stops the page's own markup from being appended after the PDF,
                // and CompleteRequest skips the rest of the request pipeline.
                Response.SuppressContent = true;
                HttpContext.Current.ApplicationInstance.CompleteRequest();

                ds.Dispose();
                #endregion

            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("AlarmAuditTrailReport GeneratePDF\n" + ex.Message);
            }
        }

        /// <summary>
        /// Binds a PdfWriter to the response stream, fills the page-event helper with every header
        /// and footer value, and opens the document. It then calls the helper's OnOpenDocument
        /// directly so that its content bytes and templates exist. All values must be assigned
        /// before the document opens, because the helper reads them whenever it draws a page.
        /// </summary>
        protected void CreateHeaderFooter(DataTable myDataTable)
        {
            PdfWriter writer = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);

            UserAuditTrailEventHelper eventHelper = new UserAuditTrailEventHelper();
            writer.PageEvent = eventHelper;

            #region Initializing Properties in UserAuditTrailEventHelper with Variable

            eventHelper.companyName = Session["CompanyName"].ToString();

            // Fixed logo path, resolved against the application root by the helper.
            eventHelper.logoURL = "~/CompanyLogo/1_Logo_Small.png";
            eventHelper.reportType = Session["AATReportName"].ToString();
            // The filter range is shown as day-month-year with 24-hour time.
            eventHelper.filterFrom = Convert.ToDateTime(Session["AATReportFromDate"]).ToString("dd-MM-yyyy HH:mm");
            eventHelper.filterTo = Convert.ToDateTime(Session["AATReportToDate"]).ToString("dd-MM-yyyy HH:mm");
            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();
            reportdate = DateTime.Now.ToString("dd-MM-yyyy HH:mm");
            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));
            // Both separator characters are '@', so the string splits at each '@'. "Head@Foot"
            // gives header "Head" and footer "Foot". "Head@@Foot" gives "Head", "" and "Foot", so
            // the footer note is empty. A note with no '@' yields a one-element array, and
            // Split[1] then throws.
            string[] Split = ReportDisplayHeaderFooterNote.Split(new Char[2] { '@', '@' });

            if (myDataTable.Rows.Count == 0)
            {
                eventHelper.recordsFrom = string.Empty;
                eventHelper.recordsTo = string.Empty;
            }
            else
            {
                // Record range built from the second and third columns of the first and last rows,
                // joined by a space, in whatever order the procedure returned the rows.
                eventHelper.recordsFrom = myDataTable.Rows[0][1].ToString() + " " + myDataTable.Rows[0][2].ToString();
                eventHelper.recordsTo = myDataTable.Rows[myDataTable.Rows.Count - 1][1].ToString() + " " + myDataTable.Rows[myDataTable.Rows.Count - 1][2].ToString();
            }

            // "1" blanks printedBy and passes the flag on, so the helper draws an empty centred
            // footer line. Otherwise the helper's flag stays null and the text is the user name, "
            // on " and the current time.
            if (ReportDisplayDateTime == "1")
            {
                eventHelper.printedBy = string.Empty;
                eventHelper.ReportDisplaDateTimeVal = ReportDisplayDateTime;
            }
            else
            {
                eventHelper.printedBy = Session["UserName"].ToString() + " on " + reportdate;
            }

            // Read from the ApplicationTitle app setting and drawn at the right of the footer
            // line.
            eventHelper.softwareVersion = ConfigurationManager.AppSettings["ApplicationTitle"];
            eventHelper.headerNote = Split[0].ToString();
            eventHelper.footerNote = Split[1].ToString();

            /*Setting Font Properties in PdfPageEvent*/
            eventHelper.pdfTableFont = pdfTableFont;
            // The helper draws with the same base fonts and sizes as the table, so header, footer
            // and body match.
            eventHelper.bfFonts = bfFonts;
            eventHelper.bfFonts1 = bfFonts1;
            eventHelper.pdfTableFont = pdfTableFont;
            eventHelper.intFontSize = intFontSize;
            /*End Setting Font Properties in PdfPageEvent*/
            #endregion



            #region PageEvent Initialising & Executing

            pdfDoc.Open();
            /*Below code calls the method - OnOpenDocument(PdfWriter writer, Document document) irrespective of the header visibility*/
            eventHelper.OnOpenDocument(writer, pdfDoc);
            #endregion
        }

        /// <summary>
        /// Builds one five-column table. A borderless equipment-name line, a headings row and an
        /// empty closing row form the three header rows, followed by one row per data row. Data
        /// rows keep only their side borders; the closing row, declared as the single footer row,
        /// supplies the bottom rule on each page.
        /// </summary>
        private void bindPdfTable(DataTable ds)
        {

            try
            {
                PdfPTable table = new PdfPTable(5);
                table.WidthPercentage = 100;

                // The equipment name is taken from the first row only, so every row appears under
                // that one name; with no rows the line reads just the label.
                PdfPCell header = new PdfPCell(new Phrase("Equipment Name : " + (ds.Rows.Count > 0 ? ds.Rows[0]["Equipment Name"].ToString() : string.Empty), new iTextSharp.text.Font(bfFonts, pdfTableFont, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                header.FixedHeight = 15;
                header.Colspan = 5;
                header.Border = iTextSharp.text.Rectangle.NO_BORDER;
                table.AddCell(header);

                // Columns take 6, 10, 7, 60 and 17 percent of the printable width; the description
                // column, for example, gets 762 × 60 / 100 = 457.2 points. With WidthPercentage at
                // 100 these act as relative widths.
                table.SetTotalWidth(new float[] { getCellWidth(6), getCellWidth(10), getCellWidth(7), getCellWidth(60), getCellWidth(17) });

                header = new PdfPCell(new Phrase("Sr No", new iTextSharp.text.Font(bfFonts, pdfTableFont, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                header.FixedHeight = 18;
                header.HorizontalAlignment = Element.ALIGN_CENTER;
                table.AddCell(header);

                header = new PdfPCell(new Phrase("Log Date", new iTextSharp.text.Font(bfFonts, pdfTableFont, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                header.FixedHeight = 18;
                header.HorizontalAlignment = Element.ALIGN_CENTER;
                table.AddCell(header);

                header = new PdfPCell(new Phrase("Log Time", new iTextSharp.text.Font(bfFonts, pdfTableFont, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                header.FixedHeight = 18;
                header.HorizontalAlignment = Element.ALIGN_CENTER;
                table.AddCell(header);

                header = new PdfPCell(new Phrase("Alarm Description", new iTextSharp.text.Font(bfFonts, pdfTableFont, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                header.FixedHeight = 18;
                header.HorizontalAlignment = Element.ALIGN_LEFT;
                table.AddCell(header);

                header = new PdfPCell(new Phrase("Alarm Type", new iTextSharp.text.Font(bfFonts, pdfTableFont, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                header.FixedHeight = 18;
                header.HorizontalAlignment = Element.ALIGN_LEFT;
                table.AddCell(header);

                // Empty row with zero fixed height and no top border; as the last header row and
                // the single footer row, it draws a closing line under the table on every page.
                for (int index = 0; index < table.NumberOfColumns; index++)
                {
                    header = new PdfPCell(new Phrase("", new iTextSharp.text.Font(bfFonts, pdfTableFont, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                    header.FixedHeight = 0;
                    header.BorderWidthTop = 0;
                    table.AddCell(header);
                } 

                if (ds.Rows.Count > 0)
                {
                    for (int i = 0; i < ds.Rows.Count; i++)
                    {
                        // Serial numbers start at 1 and follow the row order the procedure
                        // returned.
                        header = new PdfPCell(new Phrase((i + 1).ToString(), new iTextSharp.text.Font(bfFonts, pdfTableFont, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                        // Top and bottom borders are cleared so that consecutive data rows run
                        // together between the vertical lines.
                        header.BorderWidthBottom = 0;
                        header.BorderWidthTop =0;
                        header.HorizontalAlignment = Element.ALIGN_CENTER;
                        table.AddCell(header);

                        header = new PdfPCell(new Phrase(ds.Rows[i]["Log Date"].ToString(), new iTextSharp.text.Font(bfFonts, pdfTableFont, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                        header.BorderWidthBottom = 0;
                        header.BorderWidthTop = 0;
                        header.HorizontalAlignment = Element.ALIGN_CENTER;
                        table.AddCell(header);

                        header = new PdfPCell(new Phrase(ds.Rows[i]["Log Time"].ToString(), new iTextSharp.text.Font(bfFonts, pdfTableFont, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                        header.BorderWidthBottom = 0;
                        header.BorderWidthTop =0;
                        header.HorizontalAlignment = Element.ALIGN_CENTER;
                        table.AddCell(header);

                        header = new PdfPCell(new Phrase(ds.Rows[i]["Alarm Description"].ToString(), new iTextSharp.text.Font(bfFonts, pdfTableFont, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                        header.BorderWidthBottom = 0;
                        header.BorderWidthTop = 0;
                        header.HorizontalAlignment = Element.ALIGN_LEFT;
                        table.AddCell(header);

                        header = new PdfPCell(new Phrase(ds.Rows[i]["AlarmType"].ToString(), new iTextSharp.text.Font(bfFonts, pdfTableFont, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                        header.BorderWidthBottom = 0;
                        header.BorderWidthTop = 0;
                        header.HorizontalAlignment = Element.ALIGN_LEFT;
                        table.AddCell(header);
                    }
                }
                else
                {
                    // With no data one blank row, 15 points high, spans all five columns, so the
                    // frame still shows under the headings.
                    header = new PdfPCell(new Phrase("", new iTextSharp.text.Font(bfFonts, pdfTableFont, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                    header.FixedHeight = 15;
                    header.BorderWidthBottom = 0;
                    header.BorderWidthTop = 0;
                    header.Colspan = table.NumberOfColumns;
                    table.AddCell(header);
                }

                // Three header rows with one footer row makes the first two rows repeat at the top
                // of each page and the third, empty row repeat at its bottom.
                table.HeaderRows = 3;
                table.FooterRows = 1;

                // iText splits the table across pages as needed, which fires the helper's page
                // events for each new page.
                pdfDoc.Add(table);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Converts a percentage of the printable width into points: 10 percent gives (842 - 80) ×
        /// 10 / 100 = 76.2. The width is a float, so the result is not rounded to whole points.
        /// </summary>
        private float getCellWidth(int widthPercent)
        {
            return (pdfDoc.PageSize.Width
            - (pdfDoc.LeftMargin + pdfDoc.RightMargin)) * widthPercent / 100;

        }

    }
}
