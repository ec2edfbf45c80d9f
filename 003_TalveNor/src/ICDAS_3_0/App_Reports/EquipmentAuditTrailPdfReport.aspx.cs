/*
 * Builds an equipment audit trail report as a landscape A4 PDF with iTextSharp and writes it
 * straight into the HTTP response. A button click runs GeneratePDF, which reads filter values held
 * in session state and fetches rows through a stored procedure. CreateHeaderFooter then attaches
 * the nested page-event helper and opens the document, and ReportContent lays the rows out as
 * tables. The helper draws a fixed header and footer on every page from fields filled in before
 * the document opens. When the document closes, it fills the total page count into a shared
 * template. ReportContent prints either one flat table or one table per distinct value of a
 * grouping column, with each group on its own page.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.Security;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System.Configuration;

namespace TalveNor.ICDAS_3_0.App_Reports
{
    public partial class EquipmentAuditTrailPdfReport : System.Web.UI.Page
    {
        /// <summary>
        /// Created in GeneratePDF. CreateHeaderFooter, ReportContent and getCellWidth all read it,
        /// so they must run after it exists.
        /// </summary>
        private Document pdfDoc;
        /// <summary>
        /// A4 turned to landscape, so width and height swap: A4 is 595 by 842 points, which gives a
        /// page 842 wide and 595 high.
        /// </summary>
        private Rectangle pageSize = PageSize.A4.Rotate();
        float marginLeft = 40;
        float marginRight = 40;
        /// <summary>
        /// The deep top margin of 135 points keeps table content below the header block, which the
        /// helper draws 40 to 125 points below the top edge.
        /// </summary>
        float marginTop = 135;
        /// <summary>
        /// The footer lives inside this 60-point band: its lines sit at y = 25, y = 37 and a rule
        /// at y = 48.
        /// </summary>
        float marginBottom = 60;
        /// <summary>
        /// Both sizes are 11 points. Table text uses pdfTableFont and the header and footer use
        /// intFontSize, with the company name drawn two points larger.
        /// </summary>
        private float pdfTableFont = 11;
        private int intFontSize = 11;
        /// <summary>
        /// Times Roman in CP1252 encoding, not embedded, used for plain text. The next field is the
        /// bold Times face used for labels, titles and column headings.
        /// </summary>
        private BaseFont bfFonts = BaseFont.CreateFont(BaseFont.TIMES_ROMAN, BaseFont.CP1252, false);
        private BaseFont bfFonts1 = BaseFont.CreateFont(BaseFont.TIMES_BOLD, BaseFont.CP1252, false);

        private string recordsFrom = string.Empty;
        private string recordsTo = string.Empty;

        /// <summary>
        /// reportdate holds the print time as dd-MM-yyyy HH:mm. ReportDisplayDateTime holds the
        /// setup value that decides whether the printed-by line appears.
        /// ReportDisplayHeaderFooterNote holds the branch header and footer notes joined by '@'.
        /// </summary>
        private string reportdate = string.Empty;
        private string ReportDisplayDateTime = string.Empty;
        private string ReportDisplayHeaderFooterNote = string.Empty;

        private GeneralFunction objGeneralFunction = new GeneralFunction();

        /// <summary>
        /// Page-event handler that iTextSharp calls as pages start and end and as the document
        /// closes. Its public fields must be set before the document opens, because OnStartPage
        /// reads them for every page.
        /// </summary>
        public class UserAuditTrailEventHelper : PdfPageEventHelper
        {
            /// <summary>
            /// Both content bytes are the writer's direct content, so header and footer drawing
            /// land on the same layer, over the page content.
            /// </summary>
            PdfContentByte headerPdfCB;
            PdfContentByte footerPdfcb;
            /// <summary>
            /// footerTemplate is a 50 by 50 placeholder placed on every page. It stays blank until
            /// OnCloseDocument writes the total page count into it, and the total then shows on all
            /// pages at once.
            /// </summary>
            PdfTemplate headerTemplate;
            PdfTemplate footerTemplate;
            public int intFontSize;
            public float pdfTableFont;
            string text;
            /// <summary>
            /// Set only by CreateHeaderFooter, and only when the setup value is "1". That value
            /// blanks the printed-by line in the footer.
            /// </summary>
            public string ReportDisplaDateTimeVal;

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

            public BaseFont bfFonts;
            public BaseFont bfFonts1;

            iTextSharp.text.Image imghead;
            /// <summary>
            /// Scratch cursor reused by every drawing step. Each step sets it again before drawing,
            /// so nothing carries over between pages.
            /// </summary>
            float currentLine_X_Size;
            float currentLine_Y_Size;
            float pageNo_X_Size;

            /// <summary>
            /// Creates the two 50-point templates from the direct content. OnStartPage and
            /// OnEndPage add them to each page, so this must run before either.
            /// </summary>
            public override void OnOpenDocument(PdfWriter writer, Document document)
            {
                headerPdfCB = writer.DirectContent;
                headerTemplate = headerPdfCB.CreateTemplate(50, 50);

                footerPdfcb = writer.DirectContent;
                footerTemplate = footerPdfcb.CreateTemplate(50, 50);
            }

            /// <summary>
            /// Draws the whole fixed page frame, footer text included, at the start of each page.
            /// Positions are measured from the page edges: GetTop(n) is the page height minus n, so
            /// on the 595-point-high page the company name baseline sits at 555 and the records
            /// line at 470.
            /// </summary>
            public override void OnStartPage(PdfWriter writer, Document document)
            {
                base.OnStartPage(writer, document);
                
                text = companyName;
                // Centres the name in the bold face at size 13. For example, with a text width of
                // 200 points, x = (842 - 200) / 2 = 321.
                currentLine_X_Size = (float)((document.PageSize.Width - bfFonts1.GetWidthPoint(text, intFontSize + 2)) / 2);
                currentLine_Y_Size = (float)document.PageSize.GetTop(40);

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                // The logo path is resolved through the current request, so this only works while
                // an HTTP context exists. The image's right edge meets the right margin and its
                // bottom sits 69 points below the top edge, at y = 526.
                imghead = iTextSharp.text.Image.GetInstance(System.Web.HttpContext.Current.Server.MapPath(logoURL));
                imghead.SetAbsolutePosition(document.PageSize.Width - imghead.Width - document.RightMargin, (float)document.PageSize.GetTop(69));
                headerPdfCB.EndText();
                // The image is added after EndText because an image cannot be drawn inside a
                // BeginText/EndText block.
                headerPdfCB.AddImage(imghead);


               
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);

                text = headerNote;
                // The branch header note is centred with the regular face, 55 points below the top
                // edge, between the company name and the rule.
                currentLine_X_Size = (float)((document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize)) / 2);
                currentLine_Y_Size = (float)document.PageSize.GetTop(55);
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                headerPdfCB.SetColorStroke(Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // Rule under the title block, 70 points from the top. It runs from the left margin
                // to 4 points past the right margin.
                headerPdfCB.MoveTo(document.LeftMargin, (float)document.PageSize.GetTop(70));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, (float)document.PageSize.GetTop(70));
                headerPdfCB.Stroke();

                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = (float)document.PageSize.GetTop(85);

                // The report name from session is drawn bold at the left margin, 85 points below
                // the top.
                text = reportType;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                currentLine_X_Size = 0;

                currentLine_Y_Size = (float)document.PageSize.GetTop(105);
                currentLine_X_Size = document.LeftMargin;
                // Each value starts after the width of its label, measured in the regular face,
                // plus a fixed gap: 25 points after "Filter From" and 38 after "Filter To". The
                // second pair always starts 240 points right of the left margin, at x = 280 on
                // this page.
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

                currentLine_X_Size = (float)document.LeftMargin + 240;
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
                currentLine_X_Size = 0;

                // The records row uses the same two-column layout with gaps of 10 and 25 points.
                // It shows the first and last record stamps that CreateHeaderFooter took from the
                // data.
                currentLine_Y_Size = (float)document.PageSize.GetTop(125);
                currentLine_X_Size = document.LeftMargin;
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

                currentLine_X_Size = (float)document.LeftMargin + 240;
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

                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = (float)document.PageSize.GetTop(85);

                text = reportType;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                // A setup value of "1" draws an empty string here. Any other value centres
                // "Printed By - " plus the user and print time on the footer baseline, y = 60 - 35
                // = 25.
                if (ReportDisplaDateTimeVal == "1")
                    text = string.Empty;
                else
                    text = "Printed By - " + printedBy;

                currentLine_X_Size = (float)((document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize)) / 2);
                currentLine_Y_Size = (float)document.PageSize.GetBottom(document.BottomMargin) - 35;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                // The application title starts 60 points left of the right margin, at x = 802 - 60
                // = 742, whatever its length.
                currentLine_X_Size = document.Right - 60;
                currentLine_Y_Size = (float)document.PageSize.GetBottom(document.BottomMargin) - 35;
                text = softwareVersion;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                // The branch footer note is drawn at the left margin, 12 points above the
                // page-number line, at y = 37.
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = (float)document.PageSize.GetBottom(document.BottomMargin) - 23;
                text = footerNote;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                headerPdfCB.SetColorStroke(Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // The footer rule is at GetBottom(48), which is y = 48, above both footer text
                // lines.
                headerPdfCB.MoveTo(document.LeftMargin, (float)document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, (float)document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.Stroke();

                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, (float)document.PageSize.GetTop(document.TopMargin));
            }
            
            /// <summary>
            /// Writes "Page N of " at the left end of the footer baseline, then places the shared
            /// template right after that text. The page total is not known yet, so the template
            /// stays blank until OnCloseDocument fills it.
            /// </summary>
            public override void OnEndPage(PdfWriter writer, Document document)
            {
                base.OnEndPage(writer, document);
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = (float)document.PageSize.GetBottom(document.BottomMargin) - 35;
                text = "Page " + writer.PageNumber.ToString() + " of ";

                footerPdfcb.BeginText();
                footerPdfcb.SetFontAndSize(bfFonts, intFontSize);
                footerPdfcb.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerPdfcb.ShowText(text);
                footerPdfcb.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                pageNo_X_Size = currentLine_X_Size;
                footerPdfcb.AddTemplate(footerTemplate, document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize), (float)document.PageSize.GetBottom(document.BottomMargin) - 35);
            }

            /// <summary>
            /// Runs once as the document closes, after every page has ended. It writes the total
            /// page count at the template's origin, so the number appears after "Page N of " on
            /// every page already written. The code takes the writer's page number at this point as
            /// one past the last page and subtracts one.
            /// </summary>
            public override void OnCloseDocument(PdfWriter writer, Document document)
            {
                base.OnCloseDocument(writer, document);
                currentLine_X_Size = 0;
                currentLine_Y_Size = 0;
                footerTemplate.BeginText();
                text = (writer.PageNumber - 1).ToString();
                footerTemplate.SetFontAndSize(bfFonts, intFontSize);
                footerTemplate.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerTemplate.ShowText(text);
                footerTemplate.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
            }
        }

        /// <summary>
        /// Without a BranchId in session, only the session image is shown. Otherwise the four
        /// optional filter keys get defaults, so the ToString calls in GeneratePDF find a value for
        /// them.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            if (Session["BranchId"] == null)
            {
                imgSession.Visible = true;
            }
            else
            {
                if (Session["EATOrderBy"] == null)
                    Session["EATOrderBy"] = "0";

                if (Session["EATFilterParameter"] == null)
                    Session["EATFilterParameter"] = string.Empty;

                if (Session["EATUserList"] == null)
                    Session["EATUserList"] = string.Empty;

                if (Session["EATEquipmentName"] == null)
                    Session["EATEquipmentName"] = string.Empty;
            }
        }

        /// <summary>
        /// The whole PDF is built on this postback. GeneratePDF ends the request once the PDF is
        /// written.
        /// </summary>
        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            GeneratePDF();
        }

        /// <summary>
        /// Builds a black font from the given face, size and style flag. Bold carries an iTextSharp
        /// style value such as Font.NORMAL or Font.BOLD.
        /// </summary>
        protected Font setFont(BaseFont bfFonts, float fontSize, int Bold)
        {
            Font cellFont = new Font(bfFonts, fontSize, Bold, Color.BLACK);
            return cellFont;
        }

        /// <summary>
        /// Fetches the report rows, sets the response up for PDF, opens the document with its page
        /// events, writes the tables and ends the request. Any exception clears the response and
        /// shows the dataset image instead.
        /// </summary>
        protected void GeneratePDF()
        {
            try
            {
                //get report data from stored procedure as Dataset
                CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
                List<SqlParameter> arlSQLParameters = new List<SqlParameter>();
                DataSet myDataSet = new DataSet();

                // Picks the database by the first session flag present, in the order main,
                // archive, history. With none set, the data layer keeps its own default.
                if (Session["IsMainDatabase"] != null)
                    objDataLayer.strDBDatabaseName = Session["IsMainDatabase"].ToString();
                else if (Session["IsArchiveDatabase"] != null)
                    objDataLayer.strDBDatabaseName = Session["IsArchiveDatabase"].ToString();
                else if (Session["IsHistoryDatabase"] != null)
                    objDataLayer.strDBDatabaseName = Session["IsHistoryDatabase"].ToString();

                // The company parameter comes from EATReportBranchId, not the BranchId checked at
                // load. The two dates go as DateTime parameters built from their session values,
                // and OrderBy falls back to "0" from Page_Load. If a key such as
                // EATReportBranchId, a date or EATReportType is missing, ToString on null throws,
                // and the catch below handles it.
                arlSQLParameters.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["EATReportBranchId"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                arlSQLParameters.Add(objGeneralFunction.GetSqlParameter("@ReportFromDate", Session["EATReportFromDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
                arlSQLParameters.Add(objGeneralFunction.GetSqlParameter("@ReportToDate", Session["EATReportToDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
                arlSQLParameters.Add(objGeneralFunction.GetSqlParameter("@UserList", Session["EATUserList"].ToString(), SqlDbType.VarChar, 4000, ParameterDirection.Input));
                arlSQLParameters.Add(objGeneralFunction.GetSqlParameter("@EquipmentList", Session["EATEquipmentName"].ToString(), SqlDbType.VarChar, 4000, ParameterDirection.Input));
                arlSQLParameters.Add(objGeneralFunction.GetSqlParameter("@FilterParameter", Session["EATFilterParameter"].ToString(), SqlDbType.VarChar, 4000, ParameterDirection.Input));
                arlSQLParameters.Add(objGeneralFunction.GetSqlParameter("@OrderBy", Session["EATOrderBy"].ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));

                // Only the first table of the result set is used.
                myDataSet = objDataLayer.GetDataSet("EquipmentMasterAuditTrail_Rpt", arlSQLParameters.ToArray(), "");

                DataTable myDataTable = myDataSet.Tables[0];

                if (myDataSet == null)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }

                pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);

                // Served inline under a fixed file name and marked not cacheable, so each click
                // fetches fresh data.
                Response.ContentType = "application/pdf";
                Response.AddHeader("content-disposition", "inline;filename=EquipmentAuditTrailReport.pdf");
                Response.Cache.SetCacheability(HttpCacheability.NoCache);

                // Must come before ReportContent, because it binds the writer to the response
                // stream, sets up the page events and opens the document.
                CreateHeaderFooter(myDataTable);

                // "D" gives the flat table. "U" groups by column 4 and "E" by column 3, and each
                // group is titled with the given label followed by its key.
                if (Session["EATReportType"].ToString() == "D")
                {
                    ReportContent(myDataTable, pdfDoc, -1, "");
                }
                else if (Session["EATReportType"].ToString() == "U")
                {
                    ReportContent(myDataTable, pdfDoc, 4, "Login Name : ");
                }
                else if (Session["EATReportType"].ToString() == "E")
                {
                    ReportContent(myDataTable, pdfDoc, 3, "Equipment Name : ");
                }

                // Closing the document finishes the PDF in the response stream and fires
                // OnCloseDocument. SuppressContent and CompleteRequest then keep the page's own
                // markup from being appended after the PDF bytes.
                pdfDoc.Close();
                myDataSet.Dispose();
                Response.Flush();
                Response.SuppressContent = true;
                HttpContext.Current.ApplicationInstance.CompleteRequest();

            }
            catch (Exception)
            {
                // Clearing the headers drops the PDF content type, so the browser gets the normal
                // page with the dataset image instead.
                Response.ClearHeaders();
                Response.ClearContent();
                imgProcess.Visible = false;
                imgDataSet.Visible = true;
            }
        }

        /// <summary>
        /// Binds a PdfWriter to the response, attaches the page-event helper and fills every value
        /// the header and footer draw, then opens the document. A table with no rows still works;
        /// the records range is then left empty.
        /// </summary>
        protected void CreateHeaderFooter(DataTable myDataTable)
        {
            // The writer must exist before Open, or the document has nowhere to write and no page
            // events fire.
            PdfWriter writer = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);

            UserAuditTrailEventHelper pageEventHelper = new UserAuditTrailEventHelper();
            writer.PageEvent = pageEventHelper;

            pageEventHelper.companyName = Session["CompanyName"].ToString();
            pageEventHelper.logoURL = "~/CompanyLogo/1_Logo_Small.png";

            pageEventHelper.reportType = Session["EATReportName"].ToString();

            // Both filter dates are shown as dd-MM-yyyy HH:mm. For example, a midnight start on
            // the 5th of March prints as 05-03-yyyy 00:00 with its year.
            pageEventHelper.filterFrom = Convert.ToDateTime(Session["EATReportFromDate"]).ToString("dd-MM-yyyy HH:mm");
            pageEventHelper.filterTo = Convert.ToDateTime(Session["EATReportToDate"]).ToString("dd-MM-yyyy HH:mm");

            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();

            reportdate = DateTime.Now.ToString("dd-MM-yyyy HH:mm");

            // The branch note must contain at least one '@', because index 1 is read below. For
            // example, "Head@Foot" gives the header note "Head" and the footer note "Foot".
            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));
            string[] strReportDisplayNote = ReportDisplayHeaderFooterNote.Split('@');

            if (myDataTable.Rows.Count == 0)
            {
                pageEventHelper.recordsFrom = string.Empty;
                pageEventHelper.recordsTo = string.Empty;
            }
            else
            {
                // The range is columns 1 and 2 of the first and last rows joined by a space, so it
                // follows the row order the stored procedure returns.
                pageEventHelper.recordsFrom = myDataTable.Rows[0][1].ToString() + " " + myDataTable.Rows[0][2].ToString();
                pageEventHelper.recordsTo = myDataTable.Rows[myDataTable.Rows.Count - 1][1].ToString() + " " + myDataTable.Rows[myDataTable.Rows.Count - 1][2].ToString();
            }

            // Only the value "1" passes the flag to the helper. For any other value the flag stays
            // empty and the footer shows the user name and print time.
            if (ReportDisplayDateTime == "1")
            {
                pageEventHelper.printedBy = string.Empty;
                pageEventHelper.ReportDisplaDateTimeVal = ReportDisplayDateTime;
            }
            else
            {
                pageEventHelper.printedBy = Session["UserName"].ToString() + " on " + reportdate;
            }

            pageEventHelper.softwareVersion = ConfigurationManager.AppSettings["ApplicationTitle"];

            pageEventHelper.headerNote = strReportDisplayNote[0].ToString();

            pageEventHelper.footerNote = strReportDisplayNote[1].ToString();

            pageEventHelper.pdfTableFont = pdfTableFont;

            pageEventHelper.bfFonts = bfFonts;
            pageEventHelper.bfFonts1 = bfFonts1;

            pageEventHelper.pdfTableFont = pdfTableFont;
            pageEventHelper.intFontSize = intFontSize;

            // Open starts the writer's page events, so every helper field above is set first. The
            // explicit OnOpenDocument call then builds the helper's templates again.
            pdfDoc.Open();
            pageEventHelper.OnOpenDocument(writer, pdfDoc);
        }

        /// <summary>
        /// Writes the rows as PdfPTables. A groupByColumnNo of -1 gives one flat table; any other
        /// value gives one table per distinct value of that column, titled with strGroupFormat plus
        /// the value. Data cells have no top or bottom border, so rows run together inside one box.
        /// </summary>
        private void ReportContent(DataTable myDataTable, Document pdfDoc, int groupByColumnNo,string strGroupFormat)
        {
            PdfPTable myTable;
            PdfPCell myCell;
            DataTable CopyDataTable;
            bool blnRowGroup = false;

            if (groupByColumnNo == -1)
            {
                try
                {
                    myTable = new PdfPTable(myDataTable.Columns.Count);
                    myTable.WidthPercentage = 100f;

                    // Nine relative widths summing to 98, so the flat report expects exactly nine
                    // data columns. Each width is a percentage of the 762-point text width; for
                    // example, 20 gives 152.4.
                    myTable.SetTotalWidth(new float[] { getCellWidth(4), getCellWidth(8), getCellWidth(7), getCellWidth(14), getCellWidth(10), getCellWidth(15), getCellWidth(10), getCellWidth(10), getCellWidth(20) });

                    // First header row: the column names, bold, centred, 15 points high.
                    for (int j = 0; j < myDataTable.Columns.Count; j++)
                    {
                        myCell = new PdfPCell(new Phrase(myDataTable.Columns[j].ToString(), new Font(bfFonts1, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.FixedHeight = 15f;
                        myCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        myTable.AddCell(myCell);
                    }

                    // A zero-height row of empty cells with no top border. As the second header
                    // row, it draws a line under the column names; as the footer row, it closes
                    // the borderless data rows at the foot of each page.
                    for (int j = 0; j < myDataTable.Columns.Count; j++)
                    {
                        myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.FixedHeight = 0f;
                        myCell.BorderWidthTop = 0f;
                        myTable.AddCell(myCell);
                    }

                    if (myDataTable.Rows.Count > 0)
                    {
                        for (int i = 0; i < myDataTable.Rows.Count; i++)
                        {
                            for (int j = 0; j < myDataTable.Columns.Count; j++)
                            {
                                myCell = new PdfPCell(new Phrase(myDataTable.Rows[i][j].ToString(), new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                                myCell.BorderWidthBottom = 0f;
                                myCell.BorderWidthTop = 0f;
                                // The first three columns are centred; the rest keep the default
                                // left alignment.
                                switch (j)
                                {
                                    case 0:
                                    case 1:
                                    case 2:
                                        myCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        break;
                                }
                                myTable.AddCell(myCell);
                            }
                        }
                    }
                    else
                    {
                        // With no rows, one blank 15-point row keeps an empty body between the
                        // header and the closing line.
                        for (int j = 0; j < myDataTable.Columns.Count; j++)
                        {
                            myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                            myCell.FixedHeight = 15f;
                            myCell.BorderWidthBottom = 0f;
                            myCell.BorderWidthTop = 0f;
                            myTable.AddCell(myCell);
                        }
                    }

                    // Two header rows repeat on every page. The last of them is also the single
                    // footer row, repeated at each page break.
                    myTable.HeaderRows = 2;
                    myTable.FooterRows = 1;
                    pdfDoc.Add(myTable);
                }
                catch
                {
                    throw;
                }
            }
            else
            {
                DataTable DistTable = null;

                // An empty result still gets one titled group. A blank row is added, and
                // blnRowGroup leaves its serial cell empty instead of numbering it.
                if (myDataTable.Rows.Count == 0)
                {
                    DataRow dr = myDataTable.NewRow();
                    myDataTable.Rows.Add(dr);
                    blnRowGroup = true;
                    dr = null;
                }

                try
                {
                    // Sorting the default view makes the distinct list below come out in ascending
                    // key order. It does not change the order Select returns.
                    myDataTable.DefaultView.Sort = "[" + myDataTable.Columns[groupByColumnNo].ColumnName + "] ASC";

                    CopyDataTable = new DataTable();
                    for (int i = 0; i < myDataTable.Columns.Count; i++)
                    {
                        CopyDataTable.Columns.Add(myDataTable.Columns[i].ColumnName, myDataTable.Columns[i].GetType());
                    }

                    // One row per distinct key of the grouping column, in sorted order. Each key
                    // drives one table and one page.
                    DistTable = myDataTable.DefaultView.ToTable(myDataTable.TableName, true, new string[] { myDataTable.Columns[groupByColumnNo].ColumnName });

                    // The grouping column moves into the title row, so the table has one column
                    // fewer. Its eight widths also sum to 98.
                    myTable = new PdfPTable(myDataTable.Columns.Count - 1);
                    myTable.WidthPercentage = 100f;

                    myTable.SetTotalWidth(new float[] { getCellWidth(4), getCellWidth(9), getCellWidth(8), getCellWidth(18), getCellWidth(19), getCellWidth(10), getCellWidth(10), getCellWidth(20) });
                    for (int n = 0; n < DistTable.Rows.Count; n++)
                    {
                        // An empty key, which is what DBNull and the blank placeholder row give,
                        // selects every row of the table. Other keys are matched with single
                        // quotes doubled, so O'Neil becomes 'O''Neil' in the filter.
                        if (DistTable.Rows[n][0].ToString() == "")
                            CopyDataTable = myDataTable.Select().CopyToDataTable();
                        else
                            CopyDataTable = myDataTable.Select("[" + myDataTable.Columns[groupByColumnNo].ColumnName + "]='" + DistTable.Rows[n][0].ToString().Replace("'", "''") + "'").CopyToDataTable();

                        // Title row: the label plus the key, bold and without border. It spans
                        // Columns.Count - 1 cells, which is the full width; for example, 8 with
                        // nine data columns.
                        myCell = new PdfPCell(new Phrase(strGroupFormat + CopyDataTable.Rows[0][groupByColumnNo].ToString(), new Font(bfFonts1, pdfTableFont, Font.NORMAL, Color.BLACK)));
                        myCell.FixedHeight = 15f;
                        myCell.Colspan = CopyDataTable.Columns.Count - 1;
                        myCell.Border = Rectangle.NO_BORDER;
                        myTable.AddCell(myCell);

                        // Column names for every column except the grouping one.
                        for (int j = 0; j < CopyDataTable.Columns.Count; j++)
                        {
                            if (j != groupByColumnNo)
                            {
                                myCell = new PdfPCell(new Phrase(CopyDataTable.Columns[j].ToString(), new Font(bfFonts1, pdfTableFont, Font.NORMAL, Color.BLACK)));
                                myCell.FixedHeight = 15f;
                                myCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                myTable.AddCell(myCell);
                            }
                        }

                        // Zero-height spacer row, as in the flat table. It closes the borders as a
                        // header and as a footer.
                        for (int j = 0; j < CopyDataTable.Columns.Count; j++)
                        {
                            if (j != groupByColumnNo)
                            {
                                myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                                myCell.FixedHeight = 0f;
                                myCell.BorderWidthTop = 0f;
                                myTable.AddCell(myCell);
                            }
                        }

                        if (CopyDataTable.Rows.Count > 0)
                        {
                            for (int i = 0; i < CopyDataTable.Rows.Count; i++)
                            {
                                for (int j = 0; j < CopyDataTable.Columns.Count; j++)
                                {
                                    if (j != groupByColumnNo)
                                    {
                                        // Column 0 is replaced by a serial number that restarts at
                                        // 1 for each group. For the blank placeholder row it is
                                        // left empty at 15 points so the row keeps its height.
                                        if (j == 0)
                                        {
                                            if (blnRowGroup == false)
                                                myCell = new PdfPCell(new Phrase((i + 1).ToString(), new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                                            else
                                            {
                                                myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                                                myCell.FixedHeight = 15f;
                                            }
                                        }
                                        else
                                            myCell = new PdfPCell(new Phrase(CopyDataTable.Rows[i][j].ToString(), new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));

                                        myCell.BorderWidthBottom = 0f;
                                        myCell.BorderWidthTop = 0f;
                                        // Columns 0 to 2 of the data are centred. Because the
                                        // grouping column is 3 or 4, all three of them are
                                        // printed.
                                        switch (j)
                                        {
                                            case 0:
                                            case 1:
                                            case 2:
                                                myCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                                break;
                                        }

                                        myTable.AddCell(myCell);
                                    }
                                }
                            }
                        }
                        else
                        {
                            for (int j = 0; j < CopyDataTable.Columns.Count; j++)
                            {
                                if (j != groupByColumnNo)
                                {
                                    myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK)));
                                    myCell.FixedHeight = 15f;
                                    myCell.BorderWidthBottom = 0f;
                                    myCell.BorderWidthTop = 0f;
                                    myTable.AddCell(myCell);
                                }
                            }
                        }

                        // The title, column names and spacer repeat on each page the group spans,
                        // and the spacer also closes each page as the footer.
                        myTable.HeaderRows = 3;
                        myTable.FooterRows = 1;
                        pdfDoc.Add(myTable);

                        // Each group after the first starts on a new page. The same table object
                        // is emptied and refilled for the next key; its header and footer row
                        // counts are set again on each pass.
                        if (n != DistTable.Rows.Count - 1)
                        {
                            pdfDoc.NewPage();
                            myTable.Rows.Clear();
                        }
                    }
                }
                catch
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Turns a percentage into points of the text width between the margins. For example, (842
        /// - 40 - 40) * 15 / 100 = 114.3. It needs pdfDoc to exist.
        /// </summary>
        private float getCellWidth(int widthPercent)
        {
            return (pdfDoc.PageSize.Width - (pdfDoc.LeftMargin + pdfDoc.RightMargin)) * widthPercent / 100;
        }
    }
}
