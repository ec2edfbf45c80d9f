/*
 * Builds a landscape A4 PDF of alarm counts and streams it inline to the browser when the display
 * button is clicked. GeneratePDF runs a stored procedure using report filters held in session. If
 * rows come back, it hands the data set to CreateSummaryGraph. CreateSummaryGraph binds a
 * PdfWriter to the response through CreateHeaderFooter, then adds one column chart per distinct
 * EquipmentMasterId, each on its own page. The nested page-event helper draws the header, footer
 * rules and "Page X of" text on every page, and at close it writes the page total into a shared
 * template. Page events read the helper's public fields, so those fields must be filled before the
 * document is opened.
 */
#region USING_DIRECTIVES

using System;
using System.IO;
using System.Data;
using System.Linq;
using System.Web.UI;
using System.Drawing;
using System.Data.SqlClient;
using System.Web.UI.WebControls;
using System.Collections.Generic;
using System.Web.UI.HtmlControls;
using System.Web.UI.DataVisualization.Charting;

using iTextSharp.text;
using iTextSharp.text.pdf;
#endregion

namespace TalveNor.ICDAS_3_0.App_Reports
{
    public class AlarmLogTrendPdfReport : System.Web.UI.Page
    {
        #region GLOBAL_VARIABLES

        #region Variables

        /// <summary>
        /// Page-event handler that draws the report header and footer straight onto each page.
        /// CreateHeaderFooter copies its public fields in before the document opens. bfFonts and
        /// bfFonts1 must be set by then, because every drawing step measures and sets text with
        /// them and a null base font throws.
        /// </summary>
        public class UserAuditTrailEventHelper : PdfPageEventHelper
        {
            #region GLOBAL_VARIABLES

            #region Variables
            /// <summary>
            /// Both content handles are assigned the writer's DirectContent, so header and footer
            /// drawing share one layer that sits over the page body.
            /// </summary>
            PdfContentByte headerPdfCB;
            PdfContentByte footerPdfcb;
            /// <summary>
            /// 50 by 50 point templates placed on pages but filled later. footerTemplate gets the
            /// total page count only in OnCloseDocument, after every page already references it, so
            /// each page's "of N" shows the final total.
            /// </summary>
            PdfTemplate headerTemplate;
            PdfTemplate footerTemplate;
            public int intFontSize;
            public float pdfTableFont;
            /// <summary>
            /// Scratch string reused by every drawing block for the text being shown and measured.
            /// </summary>
            String text;
            #endregion

            #region Variables PUBLIC
            public String companyName = string.Empty;
            public String logoURL = string.Empty;
            public String reportType = string.Empty;
            public string filterFrom = string.Empty;
            public string filterTo = string.Empty;
            public string recordsFrom = string.Empty;
            public string recordsTo = string.Empty;
            public String EquipmentName = string.Empty;
            public string printedBy = string.Empty;
            public string ReportDisplaDateTimeVal;
            public string softwareVersion = string.Empty;
            public string headerNote = string.Empty;
            public string footerNote = string.Empty;

            public BaseFont bfFonts;
            public BaseFont bfFonts1;
            iTextSharp.text.Image imghead;
            #endregion

            #region Private Variables

            /// <summary>
            /// Running pen position in points, shared by all drawing blocks. Each block resets X
            /// and Y before it draws, so a value left by one block does not affect the next.
            /// </summary>
            private float currentLine_X_Size;
            private float currentLine_Y_Size;
            private float pageNo_X_Size;


            #endregion
            #endregion

            /// <summary>
            /// Creates both templates on the direct content. OnStartPage and OnEndPage add them to
            /// pages, and OnCloseDocument writes into footerTemplate, so this must run before any
            /// page event fires.
            /// </summary>
            public override void OnOpenDocument(PdfWriter writer, Document document)
            {
                headerPdfCB = writer.DirectContent;
                headerTemplate = headerPdfCB.CreateTemplate(50, 50);

                footerPdfcb = writer.DirectContent;
                footerTemplate = footerPdfcb.CreateTemplate(50, 50);
            }


            /// <summary>
            /// Draws the whole header and footer at fixed offsets from the page edges. On the
            /// rotated A4 page (842 by 595 points) with 40 point side margins and a 60 point bottom
            /// margin, it places the company name at y 555, the header note at 540 and a rule at
            /// 525. Report type is at 510, the filter row at 490 and the records row at 470. In the
            /// footer, the footer note is at 37, a rule at 48, and printed-by and version at 25.
            /// </summary>
            public override void OnStartPage(PdfWriter writer, Document document)
            {
                base.OnStartPage(writer, document);


                #region Add Company Name

                text = this.companyName;
                // Centres the name, set two points larger in the bold font: a 200 point wide name
                // gives x = (842 - 200) / 2 = 321.
                currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(this.companyName, intFontSize + 2)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(40);

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                // Resolves the app-relative logo path on the server and loads the image again for
                // every page. It right-aligns the image against the right margin: x = 842 -
                // imageWidth - 40, with its bottom edge at 595 - 69 = 526, just above the header
                // rule.
                imghead = iTextSharp.text.Image.GetInstance(System.Web.HttpContext.Current.Server.MapPath(this.logoURL));
                imghead.SetAbsolutePosition(document.PageSize.Width - imghead.Width - document.RightMargin, document.PageSize.GetTop(69));
                headerPdfCB.EndText();
                headerPdfCB.AddImage(imghead);
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);


                #endregion

                #region Add HeaderNote
                text = headerNote;
                // Centres the header note in the regular font at the base size, 15 points below
                // the company name.
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(this.headerNote, intFontSize)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(55);

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);


                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(.5f);

                // Header rule at y 525, running from the left margin (40) to 842 - 40 + 4 = 806.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(70));
                headerPdfCB.Stroke();
                #endregion

                #region Add Report Type
                // Report Type
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(85);
                text = reportType;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);


                //Report Subcontents
                currentLine_X_Size = 0;
                // Filter row baseline, 105 points below the top edge (y 490). Each label is bold
                // and each ": value" is regular.
                currentLine_Y_Size = document.PageSize.GetTop(105);

                currentLine_X_Size = document.LeftMargin;
                #region Filter From
                // Filter From
                text = "Filter From";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                // The From value starts 25 points past the label's measured width.
                currentLine_X_Size = currentLine_X_Size + 25;


                // FilterFrom Details
                headerPdfCB.BeginText();
                text = ": " + this.filterFrom;
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                #endregion

                #region Filter To
                // The To pair begins at a fixed column 240 points in from the left margin (x 280),
                // so its position does not depend on the length of the From value.
                currentLine_X_Size = document.LeftMargin + 240;
                headerPdfCB.BeginText();
                text = "Filter To";
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);


                // The To value starts 38 points past the "Filter To" label.
                currentLine_X_Size = currentLine_X_Size + 38;
                headerPdfCB.BeginText();
                text = ": " + this.filterTo;
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);


                #endregion

                #region Records From

                currentLine_X_Size = 0;
                // Records row sits 20 points below the filter row (y 470) and reuses the same two
                // columns.
                currentLine_Y_Size = document.PageSize.GetTop(125);

                currentLine_X_Size = document.LeftMargin;
                headerPdfCB.BeginText();
                text = "Records From";
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize);
                // A gap of 10 points after the "Records From" label width places the value.
                currentLine_X_Size = currentLine_X_Size + 10;
                text = ": " + recordsFrom;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                #endregion

                #region Records To
                // Second column at x 280, matching "Filter To" above.
                currentLine_X_Size = document.LeftMargin + 240;
                text = "Records To";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);


                // A gap of 25 points after the "Records To" label places the value.
                currentLine_X_Size = currentLine_X_Size + 25;
                text = ": " + recordsTo;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                #endregion

                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(85);
                text = reportType;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                #endregion

                #region Footer Part - 1
                //--Footer Code

                #region Printed By

                if (this.ReportDisplaDateTimeVal == "1")
                    text = string.Empty;
                else
                    text = "Printed By - " + printedBy;
                // Centres the printed-by text at y = 60 - 35 = 25. When ReportDisplaDateTimeVal is
                // "1", the text is empty, so x becomes 842 / 2 = 421 and nothing visible is drawn.
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize)) / 2;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);


                #endregion

                #region Software Version
                // Version text starts 60 points left of the right margin edge: document.Right =
                // 842 - 40 = 802, so x = 742, on the same baseline as printed-by.
                currentLine_X_Size = document.Right - 60;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
                text = softwareVersion;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                #endregion

                #region FooterNote
                currentLine_X_Size = document.LeftMargin;
                // Footer note sits at the left margin, 23 points below the bottom margin line (y
                // 37), under the footer rule.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 23;
                text = footerNote;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                #endregion

                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(.5f);

                // Footer rule at GetBottom(60 - 12) = 48, spanning the margins, above the footer
                // note and page-number line.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.Stroke();

                // Places the header template at the top margin line. With the 170 point top margin
                // used by CreateSummaryGraph, that is y = 595 - 170 = 425.
                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));
                #endregion
            }

            /// <summary>
            /// Writes "Page N of " at the left margin on the footer baseline (y 25). It then places
            /// footerTemplate right where that text ends, so the total written at close lands after
            /// "of ".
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
                // x = 40 + width of "Page N of ", so the template follows the text whatever the
                // page number's width.
                footerPdfcb.AddTemplate(footerTemplate, document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize), document.PageSize.GetBottom(document.BottomMargin) - 35);

            }

            /// <summary>
            /// Fills footerTemplate with writer.PageNumber minus one as the page total. If the
            /// writer reports 4 at close, every page reads "of 3". Because the single template is
            /// shared, this one write updates all pages.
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

        //Page Size 
        iTextSharp.text.Rectangle pageSize = PageSize.A4.Rotate();

        /// <summary>
        /// Side margins of 40 and a bottom margin of 60 are shared by both documents built here.
        /// The top of 135 is used only for the pdfDoc field, whose size getCellWidth measures;
        /// CreateSummaryGraph's document uses 170 to clear the header block.
        /// </summary>
        float marginLeft = 40f;
        float marginRight = 40f;
        float marginTop = 135f;
        float marginBottom = 60;


        //PDF Font Size 
        float pdfTableFont = 11f;
        /// <summary>
        /// Base text size for header and footer. The company name uses this plus 2 (13 points).
        /// </summary>
        int intFontSize = 11;
        /// <summary>
        /// Regular and bold Times in CP1252, not embedded. These are passed to the page-event
        /// helper so the page body and header measure text with the same fonts.
        /// </summary>
        BaseFont bfFonts = BaseFont.CreateFont(BaseFont.TIMES_ROMAN, BaseFont.CP1252, false);
        BaseFont bfFonts1 = BaseFont.CreateFont(BaseFont.TIMES_BOLD, BaseFont.CP1252, false);

        string recordsFrom = string.Empty;
        string recordsTo = string.Empty;

        public string strGroupFormat = string.Empty;
        public string strimage = string.Empty;
        public string strimagePath = String.Empty;
        public string strimageDirecotry = String.Empty;

        /// <summary>
        /// Document created in GeneratePDF. getCellWidth reads its page size and margins, so it
        /// must be assigned before any table width is computed.
        /// </summary>
        Document pdfDoc;

        string reportdate = string.Empty;


        /// <summary>
        /// Application setup flag. The value "1" hides the printed-by footer line.
        /// </summary>
        string ReportDisplayDateTime = string.Empty;
        string ReportDisplayHeaderFooterNote = string.Empty;

        GeneralFunction objGeneralFunction = new GeneralFunction();

        /// <summary>
        /// Shared random source for chart colours, so series and bar colours change on every
        /// generation.
        /// </summary>
        Random rnd = new Random();

        #endregion

        #endregion

        #region Variable Controls

        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::System.Web.UI.WebControls.Button btnDisplayReport;

        protected global::System.Web.UI.HtmlControls.HtmlImage imgProcess;

        protected global::System.Web.UI.HtmlControls.HtmlImage imgSession;

        protected global::System.Web.UI.HtmlControls.HtmlImage imgDataSet;

        #endregion

        #region PAGE_LOAD

        /// <summary>
        /// Shows the session-expired image when no branch is in session. Otherwise it makes sure
        /// three report session keys exist, so later ToString calls on them do not hit null.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            if (Session["BranchId"] == null)
            {
                imgSession.Visible = true;
            }
            else
            {
                // Defaults the user list, equipment list and equipment name keys to empty strings.
                // GeneratePDF later passes ATREquipmentName to the procedure with ToString.
                if (Session["ATRUserList"] == null) Session["ATRUserList"] = string.Empty;
                if (Session["ATREquipmentList"] == null) Session["ATREquipmentList"] = string.Empty;
                if (Session["ATREquipmentName"] == null) Session["ATREquipmentName"] = string.Empty;
            }

        }

        #endregion

        #region EVENTS



        /// <summary>
        /// Does nothing without a branch in session; otherwise it builds and streams the PDF.
        /// </summary>
        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            if (Session["BranchId"] == null)
                return;
            GeneratePDF();
        }

        /// <summary>
        /// Wraps a base font in a black Font of the given size. The int is passed through as the
        /// iTextSharp style value.
        /// </summary>
        protected iTextSharp.text.Font setFont(BaseFont bfFonts, float fontSize, int Bold)
        {
            iTextSharp.text.Font f8 = new iTextSharp.text.Font(bfFonts, fontSize, Bold, iTextSharp.text.Color.BLACK);
            return f8;
        }
        #endregion

        #region PDF GENERATION
        /// <summary>
        /// Runs the report query and, when data exists, writes the PDF directly to the response.
        /// Any failure is rethrown as one InvalidOperationException.
        /// </summary>
        protected void GeneratePDF()
        {
            try
            {
                CALVIVIO_DataLayer objData = new CALVIVIO_DataLayer();
                List<SqlParameter> parameterList = new List<SqlParameter>();
                DataSet myDataset = new DataSet();

                // Picks the target database by checking the main, archive and history session keys
                // in that order; the first non-null one wins. If none is set, the data layer keeps
                // its own database name.
                if (Session["IsMainDatabase"] != null)
                    objData.strDBDatabaseName = Session["IsMainDatabase"].ToString();
                else if (Session["IsArchiveDatabase"] != null)
                    objData.strDBDatabaseName = Session["IsArchiveDatabase"].ToString();
                else if (Session["IsHistoryDatabase"] != null)
                    objData.strDBDatabaseName = Session["IsHistoryDatabase"].ToString();

                // Reads filter values straight from session. A missing key other than the three
                // defaulted in Page_Load throws on ToString and ends in the catch below.
                parameterList.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["ATRReportBranchId"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                parameterList.Add(objGeneralFunction.GetSqlParameter("@ReportFromDate", Session["ATRReportFromDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
                parameterList.Add(objGeneralFunction.GetSqlParameter("@ReportToDate", Session["ATRReportToDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
                parameterList.Add(objGeneralFunction.GetSqlParameter("@EquipmentList", Session["ATREquipmentName"].ToString(), SqlDbType.VarChar, 4000, ParameterDirection.Input));
                parameterList.Add(objGeneralFunction.GetSqlParameter("@FilterParameter", Session["ATRFilterParameter"].ToString(), SqlDbType.VarChar, 100, ParameterDirection.Input));

                // Tables[0] holds the per-alarm counts used for charts. CreateHeaderFooter reads
                // Tables[1] for the first and last record times.
                myDataset = objData.GetDataSet("AlarmAuditTrail_Trend_rpt", parameterList.ToArray(), "");

                // On a null result or no rows, it hides the processing image, shows the no-data
                // image and returns before any PDF header is written.
                if (myDataset == null || myDataset.Tables[0].Rows.Count == 0)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }

                // Sets the field that getCellWidth measures. With 40 point side margins, full
                // width is 842 - 80 = 762 points.
                pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);

                // Response headers are set before any PDF bytes reach the output stream.
                Response.ContentType = "application/pdf";
                Response.AddHeader("content-disposition", "inline;filename=" + "" + "AlarmLogTrendPdfReport.pdf");
                Response.Cache.SetCacheability(System.Web.HttpCacheability.NoCache);

                //Create Header and Footer

                CreateSummaryGraph(pdfDoc, myDataset);


                //---------------------------------------      

                pdfDoc.Close();
                // The PDF bytes are already streamed; flush them and suppress any further page
                // output so nothing follows the PDF.
                Response.Flush();
                Response.SuppressContent = true;
                // Skips the remaining pipeline steps for this request once the PDF has been sent.
                Context.ApplicationInstance.CompleteRequest();

                myDataset.Dispose();
            }
            catch (Exception ex)
            {
                // Keeps only the original message, prefixed with a label naming this method.
                throw new InvalidOperationException("AlarmAuditTrailReport GeneratePDF\n" + ex.Message);
            }
        }

        /// <summary>
        /// Attaches a PdfWriter to the response stream and the page-event helper to that writer,
        /// then copies every header and footer value into the helper. It opens the document last so
        /// that page events see filled fields.
        /// </summary>
        protected void CreateHeaderFooter(Document pdfDoc, DataSet myDataSet)
        {
            // Binds the writer to Response.OutputStream, so PDF bytes go to the client as pages
            // are written.
            PdfWriter pdfWriter = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);
            AlarmLogTrendPdfReport.UserAuditTrailEventHelper pageEventHandler = new AlarmLogTrendPdfReport.UserAuditTrailEventHelper();
            pdfWriter.PageEvent = pageEventHandler;

            pageEventHandler.companyName = Session["CompanyName"].ToString();
            pageEventHandler.logoURL = "~/CompanyLogo/1_Logo_Small.png";
            pageEventHandler.reportType = Session["ATRReportName"].ToString();

            pageEventHandler.filterFrom = Convert.ToDateTime(Session["ATRReportFromDate"]).ToString("dd-MM-yyyy HH:mm");
            pageEventHandler.filterTo = Convert.ToDateTime(Session["ATRReportToDate"]).ToString("dd-MM-yyyy HH:mm");

            // Record range comes from column 1 of the first and last rows of Tables[1], so it
            // follows the row order the procedure returns. Both are formatted as "dd-MM-yyyy
            // HH:mm".
            pageEventHandler.recordsFrom = Convert.ToDateTime(myDataSet.Tables[1].Rows[0][1].ToString()).ToString("dd-MM-yyyy HH:mm");
            pageEventHandler.recordsTo = Convert.ToDateTime(myDataSet.Tables[1].Rows[(myDataSet.Tables[1].Rows.Count) - 1][1].ToString()).ToString("dd-MM-yyyy HH:mm");

            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();
            reportdate = DateTime.Now.ToString("dd-MM-yyyy HH:mm");
            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));

            // The branch note is split on '@': the text before the first '@' becomes the header
            // note, and the text after it the footer note. The note needs at least one '@', or
            // reading element 1 throws. Text after a second '@' is dropped.
            String[] arrLogo = ReportDisplayHeaderFooterNote.Split('@');

            pageEventHandler.EquipmentName = myDataSet.Tables[0].Rows[0]["EquipmentName"].ToString();
            // Setup value "1" blanks printed-by and passes the flag so OnStartPage draws nothing
            // there. Any other value prints the user name with the current time, and the flag
            // stays null.
            if (ReportDisplayDateTime == "1")
            {
                pageEventHandler.printedBy = string.Empty;
                pageEventHandler.ReportDisplaDateTimeVal = ReportDisplayDateTime;
            }
            else
            {
                pageEventHandler.printedBy = Session["UserName"].ToString() + " on " + reportdate;
            }

            pageEventHandler.softwareVersion = System.Configuration.ConfigurationManager.AppSettings["ApplicationTitle"];

            pageEventHandler.headerNote = arrLogo[0].ToString();
            pageEventHandler.footerNote = arrLogo[1].ToString();
            pageEventHandler.pdfTableFont = pdfTableFont;

            pageEventHandler.bfFonts = bfFonts;
            pageEventHandler.bfFonts1 = bfFonts1;
            pageEventHandler.pdfTableFont = pdfTableFont;
            pageEventHandler.intFontSize = intFontSize;



            // Opening must follow setting PageEvent and the helper's fields, since page events
            // read them.
            pdfDoc.Open();
            // Calls the helper's open step directly, creating the header and footer templates that
            // the page events place.
            pageEventHandler.OnOpenDocument(pdfWriter, pdfDoc);
        }

        /// <summary>
        /// Builds its own document with a 170 point top margin, so chart content starts at y 425,
        /// below the header block that ends at the records row (y 470). It then writes one chart
        /// page per equipment and closes that document.
        /// </summary>
        private void CreateSummaryGraph(Document pdfDoc, DataSet myDataset)
        {
            pdfDoc = new Document(pageSize, marginLeft, marginRight, 170, marginBottom);


            Response.ContentType = "application/pdf";
            Response.AddHeader("content-disposition", "inline;filename=" + "" + "AlarmLogTrendPdfReport.pdf");
            Response.Cache.SetCacheability(System.Web.HttpCacheability.NoCache);

            CreateHeaderFooter(pdfDoc, myDataset);

            bool firstPage = true;


            // Distinct EquipmentMasterId values, in first-seen order. Each one yields one chart.
            DataTable newDataTableMachineID = myDataset.Tables[0].DefaultView.ToTable(true, "EquipmentMasterId");

            for (int loopCnt = 0; loopCnt < newDataTableMachineID.Rows.Count; loopCnt++)
            {

                DataSet dsXauge = new DataSet();
                // Filters rows by concatenating the id into the Select expression. Every id came
                // from this same table, so at least one row matches and CopyToDataTable has rows
                // to copy.
                dsXauge.Tables.Add(myDataset.Tables[0].Select("EquipmentMasterId=" + newDataTableMachineID.Rows[loopCnt][0].ToString()).CopyToDataTable());


                PdfPTable pdfTableOuter = new PdfPTable(1);
                pdfTableOuter.WidthPercentage = 100;
                pdfTableOuter.SetTotalWidth(new float[] { getCellWidth(100) });
                PdfPCell pdfCellOuter = new PdfPCell();

                MemoryStream memStream = new MemoryStream();
                // Starts a new page before every chart except the first, so each equipment gets
                // its own page without a blank leading page.
                if (firstPage)
                    firstPage = false;
                else
                    pdfDoc.NewPage();


                // Builds the chart for this equipment's rows only.
                Chart myChart = BindGraph(pdfDoc, dsXauge);
                // Names the disk image after column 1 of the group's first row.
                strimage = "imgAlarm" + dsXauge.Tables[0].Rows[0][1].ToString() + ".png";
                strimagePath = Server.MapPath("~/Image/");
                bool IsExists = System.IO.Directory.Exists(strimagePath);
                if (!IsExists)
                {
                    System.IO.Directory.CreateDirectory(strimagePath);
                }


                DirectoryInfo dir = new DirectoryInfo(strimagePath);

                // Before saving, deletes any file in the image folder last accessed more than two
                // days ago.
                foreach (FileInfo Filee in dir.GetFiles())
                {
                    if (Filee.LastAccessTime < DateTime.Now.AddDays(-2))
                    {
                        Filee.Delete();
                    }
                }
                // One copy is saved to disk under the image folder. A second PNG copy goes to
                // memStream, and the PDF uses that copy.
                myChart.SaveImage(Server.MapPath("~/Image/" + strimage));

                myChart.SaveImage(
                    memStream, System.Web.UI.DataVisualization.Charting.ChartImageFormat.Png);
                iTextSharp.text.Image chart =
                    iTextSharp.text.Image.GetInstance(
                    memStream.GetBuffer());
                chart.ScaleAbsoluteHeight(390);
                chart.ScalePercent(80f);
                pdfCellOuter = new PdfPCell(chart);

                pdfCellOuter.VerticalAlignment = PdfPCell.ALIGN_TOP;
                pdfCellOuter.HorizontalAlignment = PdfPCell.ALIGN_CENTER;

                pdfTableOuter.AddCell(pdfCellOuter);


                // Wraps the chart table in a borderless, full-width single cell of a second table,
                // which is then added to the document.
                PdfPTable pdfTable = new PdfPTable(1);
                pdfTable.WidthPercentage = 100;


                PdfPCell pdfCell = new PdfPCell();
                pdfTable.SetTotalWidth(new float[] { getCellWidth(100) });

                pdfCell.Border = 0;

                pdfCell.AddElement(pdfTableOuter);
                pdfTable.AddCell(pdfCell);

                pdfDoc.Add(pdfTable);
            }

            // Closing runs the helper's OnCloseDocument, which writes the page total into the
            // footer template and completes the PDF stream. Flush then pushes the bytes to the
            // client.
            pdfDoc.Close();
            Response.Flush();

            myDataset.Dispose();
        }

        /// <summary>
        /// Builds a 950 by 350 column chart from one equipment's rows. Column 2 gives the x labels,
        /// column 1 the counts, and column 0 of the first row the title. For example, rows (5, "A")
        /// and (2, "B") produce two bars labelled A and B with value labels 5 and 2.
        /// </summary>
        private Chart BindGraph(Document pdfDoc, DataSet myDataset)
        {
            Chart myChart = new Chart();
            ChartArea MyChartArea = new ChartArea("MainArea");
            myChart.Height = 350;
            myChart.Width = 950;
            string[] t = new string[myDataset.Tables[0].Rows.Count];
            double[] c = new double[myDataset.Tables[0].Rows.Count];
            for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
            {

                // Adds a series named after each row's AlarmEvent. Only Series[0] is bound to data
                // below; the added series carry just a random colour.
                myChart.Series.Add(myDataset.Tables[0].Rows[i]["AlarmEvent"].ToString());
                t[i] = myDataset.Tables[0].Rows[i][2].ToString();
                c[i] = Convert.ToDouble(myDataset.Tables[0].Rows[i][1]);

                myChart.Series[myDataset.Tables[0].Rows[i]["AlarmEvent"].ToString()].Color = System.Drawing.Color.FromArgb(rnd.Next(256), rnd.Next(256), rnd.Next(256));

            }
            myChart.Titles.Add(myDataset.Tables[0].Rows[0][0].ToString());
            // All counts go into the first series, one point per row, in row order.
            myChart.Series[0].Points.DataBindXY(t, c);
            myChart.Series[0].ChartType = System.Web.UI.DataVisualization.Charting.SeriesChartType.Column;
            myChart.Series[0].YValueType = ChartValueType.Int32;
            int count = myChart.Series[0].Points.Count;
            for (int i = 0; i < count; ++i)
            {
                // Gives each bar its own random colour, overriding the series colour for that
                // point.
                myChart.Series[0].Points[i].Color = System.Drawing.Color.FromArgb(rnd.Next(256), rnd.Next(256), rnd.Next(256));

            }
            myChart.ChartAreas.Add(MyChartArea);
            myChart.ChartAreas["MainArea"].AxisX.LabelStyle.Angle = -50;
            myChart.ChartAreas["MainArea"].AxisX.TitleFont = new System.Drawing.Font("Verdana", 8, FontStyle.Bold);
            myChart.ChartAreas["MainArea"].AxisY.TitleFont = new System.Drawing.Font("Verdana", 8, FontStyle.Bold);

            myChart.ChartAreas["MainArea"].AxisX.Minimum = 0;
            // With a minimum of 0 and an interval of 1, every category gets its own label, tilted
            // at -50 degrees to fit.
            myChart.ChartAreas["MainArea"].AxisX.Interval = 1;

            myChart.ChartAreas["MainArea"].AxisX.MajorGrid.Enabled = false;
            myChart.ChartAreas["MainArea"].AxisY.MajorGrid.Enabled = false;
            myChart.Series[0].IsValueShownAsLabel = true;
            myChart.ChartAreas["MainArea"].AxisY.Title = "Count";
            myChart.ChartAreas["MainArea"].AxisX.Title = "Alarm";
            return myChart;
        }


        /// <summary>
        /// Converts a percentage of the pdfDoc field's usable width into points: (842 - (40 + 40))
        /// * 50 / 100 = 381 for 50. It throws if pdfDoc is still null.
        /// </summary>
        private float getCellWidth(int widthPercent)
        {
            return (pdfDoc.PageSize.Width - (pdfDoc.LeftMargin + pdfDoc.RightMargin)) * widthPercent / 100;
        }

        #endregion
    }
}
