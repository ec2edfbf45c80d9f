/*
 * Builds a PDF list of communication groups and streams it inline into the HTTP response when the
 * button is clicked. GeneratePDF runs the CommGroup_Search stored procedure with values taken from
 * the query string. It then calls CreateHeaderFooter, which binds a PdfWriter to the response
 * stream, registers the nested event helper and opens the document, and then ReportContent, which
 * adds a three-column table. The helper draws the header, footer lines and notes at fixed
 * positions on each page, writes "Page N of" at each page end, and fills one shared template with
 * the total page count when the document closes. If the dataset is null or anything throws, no PDF
 * is sent and the imgDataSet image is shown in place of imgProcess.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using System.Data.SqlClient;
using System.Configuration;

using iTextSharp.text;
using iTextSharp.text.pdf;

namespace TalveNor.ICDAS_3_0.App_Reports
{
    public partial class CommGroupPdfReport : System.Web.UI.Page
    {
        /// <summary>
        /// Page geometry handed to the Document constructor, in points: A4 is 595 by 842, so
        /// content runs from x 40 to 555 and from y 742 down to 60, leaving the top band for the
        /// header and the bottom band for the footer drawn by the helper.
        /// </summary>
        Rectangle pageSize = PageSize.A4;
        float marginLeft = 40f;
        float marginRight = 40f;
        float marginTop = 100f;
        float marginBottom = 60f;
        /// <summary>
        /// Both sizes are copied into the helper; intFontSize drives all header and footer text,
        /// with the company name drawn at intFontSize + 2 = 13.
        /// </summary>
        float pdfTableFont = 11;
        int intFontSize = 11;
        /// <summary>
        /// Built-in Type 1 fonts in Cp1252, not embedded; bfFonts is the regular face and bfFonts1
        /// the bold one used for the company name and report type.
        /// </summary>
        iTextSharp.text.pdf.BaseFont bfFonts = BaseFont.CreateFont("Times-Roman", "Cp1252", false);
        iTextSharp.text.pdf.BaseFont bfFonts1 = BaseFont.CreateFont("Times-Bold", "Cp1252", false);
        string recordsFrom = string.Empty;
        string recordsTo = string.Empty;
        /// <summary>
        /// Filled in CreateHeaderFooter: reportdate is the current server time in dd-MM-yyyy HH:mm
        /// form, and ReportDisplayDateTime is the setup value that decides whether a printed-by
        /// line appears.
        /// </summary>
        string reportdate = string.Empty;
        string ReportDisplayDateTime = string.Empty;
        /// <summary>
        /// Branch text holding the header note and footer note separated by '@'.
        /// </summary>
        string ReportDisplayHeaderFooterNote = string.Empty;
        GeneralFunction objGeneralFunction = new GeneralFunction();

        protected void Page_Load(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Bold is passed straight through as the iTextSharp font style, so 1 gives bold and 0
        /// normal; colour is always black.
        /// </summary>
        protected Font setFont(iTextSharp.text.pdf.BaseFont bfFonts, float fontSize, int Bold)
        {
            //Style Settings
            Font setFont = new Font(bfFonts, fontSize, Bold, Color.BLACK);

            return setFont;
        }

        /// <summary>
        /// Fetches the data and writes the whole PDF to the response; the response is flushed and
        /// completed here, so the page's own markup is never sent on success.
        /// </summary>
        protected void GeneratePDF()
        {

            try
            {
                CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
                System.Collections.Generic.List<SqlParameter> lstSQLParameters = new List<SqlParameter>();
                DataSet myDataset = new DataSet();
                // PageIndex is fixed at 1, so the report holds only the first page of results,
                // sized by the PageSize value from the query string; CompanyLevel is fixed at 2.
                lstSQLParameters.Add(objGeneralFunction.GetSqlParameter("@PageIndex", 1, SqlDbType.Int, 0, ParameterDirection.Input));
                // Each query-string value is run through clsCryptography.Decrypt and then
                // Server.UrlDecode; a missing key makes ToString throw, which the catch below
                // handles.
                lstSQLParameters.Add(objGeneralFunction.GetSqlParameter("@PageSize", Server.UrlDecode(clsCryptography.Decrypt(Request.QueryString["PageSize"].ToString())), SqlDbType.BigInt, 0, ParameterDirection.Input));
                lstSQLParameters.Add(objGeneralFunction.GetSqlParameter("@SearchText", Server.UrlDecode(clsCryptography.Decrypt(Request.QueryString["Searchtext"].ToString())), SqlDbType.NVarChar, 50, ParameterDirection.Input));
                lstSQLParameters.Add(objGeneralFunction.GetSqlParameter("@CompanyLevel", 2, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                lstSQLParameters.Add(objGeneralFunction.GetSqlParameter("@SelectedRecord", Server.UrlDecode(clsCryptography.Decrypt(Request.QueryString["SelectedRecord"].ToString())), SqlDbType.NVarChar,100,ParameterDirection.Input));
                myDataset = objCALVIVIO_DataLayer.GetDataSet("CommGroup_Search", lstSQLParameters.ToArray(), "");
                // A null dataset means nothing to print, so the progress image is hidden,
                // imgDataSet is shown, and the page renders normally.
                if (myDataset == null)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }

                Document pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);

                // Headers are set before any PDF bytes are written; inline disposition asks the
                // browser to display the file, and no-cache stops it from reusing an older report.
                Response.ContentType = "application/pdf";
                Response.AddHeader("content-disposition", "inline;filename=CommunicationGroupReport.pdf");
                Response.Cache.SetCacheability(HttpCacheability.NoCache);

                // The order is required: CreateHeaderFooter creates the writer and opens the
                // document, and content can only be added to an open document.
                CreateHeaderFooter(pdfDoc, myDataset);
                ReportContent(pdfDoc, myDataset);


                // Closing fires the helper's OnCloseDocument, which writes the total page count,
                // and finishes the PDF bytes on the response stream.
                pdfDoc.Close();

                Response.Flush();
                myDataset.Dispose();
                // SuppressContent and CompleteRequest keep the page's HTML from being appended
                // after the PDF and skip the rest of the request pipeline.
                Response.SuppressContent = true;
                HttpContext.Current.ApplicationInstance.CompleteRequest();
            }
            catch (Exception err)
            {
                // Drops headers and buffered output so a partial PDF is not sent, and falls back
                // to the page showing imgDataSet.
                Response.ClearHeaders();
                Response.ClearContent();
                imgProcess.Visible = false;
                imgDataSet.Visible = true;

            }


        }

        /// <summary>
        /// Every helper field that the page events read is assigned before pdfDoc.Open, because
        /// page drawing can only start after the document is open.
        /// </summary>
        protected void CreateHeaderFooter(iTextSharp.text.Document pdfDoc, DataSet myDataset)
        {

            // The writer streams straight into Response.OutputStream, so the PDF bytes form the
            // response body.
            PdfWriter pdfWriter = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);

            CommGroupEventHelper evenHelper = new CommGroupEventHelper();
            pdfWriter.PageEvent = evenHelper;

            // Session values CompanyName, BranchId and UserName must be present; a missing one
            // makes ToString throw, and GeneratePDF catches the exception.
            evenHelper.companyName = Session["CompanyName"].ToString();
            // Relative path resolved with MapPath in OnStartPage, once for every page.
            evenHelper.logoURL = "~/CompanyLogo/1_Logo_Small.png";

            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();
            reportdate = DateTime.Now.ToString("dd-MM-yyyy HH:mm");

            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));

            // Index 0 becomes the header note and index 1 the footer note; text without an '@'
            // throws at index 1, and anything after a second '@' is ignored.
            string[] strReportHeaderFooterNote = ReportDisplayHeaderFooterNote.Split('@');

            evenHelper.reportType = "Communication Group List";

            // A setup value of "1" clears printedBy and sets the helper's flag, so the footer
            // centre prints nothing; any other value leaves the flag null and prints "Printed By -
            // " followed by the user name, " on " and the date.
            if (ReportDisplayDateTime == "1")
            {
                evenHelper.printedBy = string.Empty;
                evenHelper.ReportDisplaDateTimeVal = ReportDisplayDateTime;
            }
            else
                evenHelper.printedBy = Session["UserName"].ToString() + " on " + reportdate;

            // The ApplicationTitle app setting is drawn at the right of the footer on every page.
            evenHelper.softwareVersion = ConfigurationManager.AppSettings["ApplicationTitle"];
            evenHelper.headerNote = strReportHeaderFooterNote[0].ToString();
            evenHelper.footerNote = strReportHeaderFooterNote[1].ToString();

            evenHelper.pdfTableFont = pdfTableFont;
            evenHelper.bfFonts = bfFonts;
            evenHelper.bfFonts1 = bfFonts1;
            evenHelper.pdfTableFont = pdfTableFont;
            evenHelper.intFontSize = intFontSize;
            pdfDoc.Open();

            // Points both helper content streams at the writer's DirectContent and creates the 50
            // by 50 templates that the page events draw into.
            evenHelper.OnOpenDocument(pdfWriter, pdfDoc); //Open Document

        }



        /// <summary>
        /// Widths 15/60/25 are relative and WidthPercentage is 100, so across the 515-point content
        /// width the columns come out at 77.25, 309 and 128.75 points.
        /// </summary>
        private void ReportContent(iTextSharp.text.Document pdfDoc, DataSet myDataset)
        {
            PdfPTable FeeDetailsTable = new PdfPTable(3);
            FeeDetailsTable.WidthPercentage = 100;
            FeeDetailsTable.SetTotalWidth(new float[] { 15f, 60f, 25f });
            PdfPCell cell;

            // With no rows, one blank row is added, so the table prints a single line with serial
            // number 1 and an empty name and code.
            if (myDataset.Tables[0].Rows.Count == 0)
            {
                DataRow NewRow = myDataset.Tables[0].NewRow();
                myDataset.Tables[0].Rows.Add(NewRow);
                NewRow = null;

            }
            // Column titles are bold 11 point in 20-point-high cells; this first row repeats at
            // the top of every page.
            cell = new PdfPCell(new Phrase("Sr. No.", setFont(bfFonts, 11, 1)));
            cell.FixedHeight = 20f;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            FeeDetailsTable.AddCell(cell);


            cell = new PdfPCell(new Phrase("Comm. Group Name", setFont(bfFonts, 11, 1)));
            cell.FixedHeight = 20f;
            cell.HorizontalAlignment = Element.ALIGN_LEFT;
            FeeDetailsTable.AddCell(cell);


            cell = new PdfPCell(new Phrase("Code", setFont(bfFonts, 11, 1)));
            cell.FixedHeight = 20f;
            cell.HorizontalAlignment = Element.ALIGN_LEFT;
            FeeDetailsTable.AddCell(cell);

            // A borderless row of zero height that serves as the table's footer row, as set up
            // below.
            for (int i = 0; i < 3; i++)
            {
                cell = new PdfPCell(new Phrase("", new Font(bfFonts, 11, 0, Color.BLACK)));
                cell.FixedHeight = 0f; cell.Border = 0;
                FeeDetailsTable.AddCell(cell);
            }

            if (myDataset.Tables[0].Rows.Count > 0)
            {
                for (int x = 0; x < myDataset.Tables[0].Rows.Count; x++)
                {

                    // The serial number is the running position x + 1; columns CompanyName and
                    // CompanyCode must exist in the first table, and a missing one throws
                    // ArgumentException inside GeneratePDF's try.
                    cell = new PdfPCell(new Phrase((x + 1).ToString(), new Font(bfFonts, 11, 0, Color.BLACK)));
                    cell.FixedHeight = 20f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    FeeDetailsTable.AddCell(cell);

                    cell = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[x]["CompanyName"].ToString(), new Font(bfFonts, 11, 0, Color.BLACK)));
                    cell.FixedHeight = 20f;
                    cell.HorizontalAlignment = Element.ALIGN_LEFT;
                    FeeDetailsTable.AddCell(cell);

                    cell = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[x]["CompanyCode"].ToString(), new Font(bfFonts, 11, 0, Color.BLACK)));
                    cell.FixedHeight = 20f;
                    cell.HorizontalAlignment = Element.ALIGN_LEFT;
                    FeeDetailsTable.AddCell(cell);
                }

            }
            else
            {
                for (int x = 0; x < 3; x++)
                {
                    cell = new PdfPCell(new Phrase("", new Font(bfFonts, 11, 0, Color.BLACK)));
                    cell.FixedHeight = 15f;
                    FeeDetailsTable.AddCell(cell);
                }

            }
            // The first two rows are the repeated header block, and with FooterRows = 1 the last
            // of them, the empty row, is repeated at the bottom of each page, so only the title
            // row shows at the top.
            FeeDetailsTable.HeaderRows = 2;
            FeeDetailsTable.FooterRows = 1;

            // Adding the table lays its rows out over as many pages as needed, and each new page
            // fires OnStartPage and OnEndPage.
            pdfDoc.Add(FeeDetailsTable);

        }

        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            GeneratePDF();
        }

        #region "Event Handlers to Create Report Header,Body & Footer"

        /// <summary>
        /// Page-event handler; its public fields are set by the page before the document opens, and
        /// the drawing methods read them on each page.
        /// </summary>
        public class CommGroupEventHelper : PdfPageEventHelper
        {

            public int intFontSize;
            public float pdfTableFont;
            /// <summary>
            /// Both streams are the same DirectContent, so header and footer drawing land on the
            /// page layer above the table.
            /// </summary>
            private PdfContentByte headerPdfCB;
            private PdfContentByte footerPdfcb;
            private PdfTemplate headerTemplate, footerTemplate;
            private string text;
            public string ReportDisplaDateTimeVal;
            public BaseFont bfFonts;
            public BaseFont bfFonts1;

            //Company Header Values
            public string companyName = string.Empty;
            public string logoURL = string.Empty;
            private iTextSharp.text.Image imghead;

            //Report Header Values
            public string reportType = string.Empty;
            public string filterFrom = string.Empty;
            public string filterTo = string.Empty;
            public string recordsFrom = string.Empty;
            public string recordsTo = string.Empty;
            public string printedBy = string.Empty;

            //Application Footer Values
            public string softwareVersion = string.Empty;

            //Header Footer Note values
            public string headerNote = string.Empty;
            public string footerNote = string.Empty;

            float currentLine_X_Size;
            float currentLine_Y_Size;
            float pageNo_X_Size;

            public override void OnOpenDocument(PdfWriter writer, Document document)
            {
                headerPdfCB = writer.DirectContent;
                headerTemplate = headerPdfCB.CreateTemplate(50, 50);

                footerPdfcb = writer.DirectContent;
                footerTemplate = footerPdfcb.CreateTemplate(50, 50);

            }

            /// <summary>
            /// Draws the header and footer decorations at absolute positions on each page; the
            /// trailing updates to currentLine_X_Size are overwritten before they are used.
            /// </summary>
            public override void OnStartPage(PdfWriter writer, Document document)
            {
                base.OnStartPage(writer, document);

                #region "Report Header Contents"

                #region "Print company name in center of document in bold"
                text = companyName;

                // Centres the text: (595 minus text width) / 2, so a 200-point-wide name starts at
                // x 197.5, on baseline 842 - 40 = 802.
                currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(text,intFontSize+2)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(40);

                headerPdfCB.BeginText();

                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                imghead = iTextSharp.text.Image.GetInstance(HttpContext.Current.Server.MapPath(logoURL));
                // Logo right-aligned at the right margin, with its bottom at 842 - 69 = 773, just
                // above the header line at 772.
                imghead.SetAbsolutePosition(document.PageSize.Width - imghead.Width - document.RightMargin, document.PageSize.GetTop(69));

                // The text block is closed before AddImage, because PDF does not allow an image to
                // be placed inside a text block.
                headerPdfCB.EndText();
                headerPdfCB.AddImage(imghead);


                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize+2);

                #endregion

                #region "Print header note"

                text = headerNote;


                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize)) / 2;
                // Baseline 842 - 55 = 787, between the company name and the header line.
                currentLine_Y_Size = document.PageSize.GetTop((int)45 + 10);

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);

                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                #endregion

                /*  Single Line Border in Horizontal direction:
                    To draw straight line in document in horizontal direction, first set its color and line width
                    Move to position from where start to draw line MoveTo(X_length, Y_length)
                    Draw line from MoveTo position to particular print area in horizontal direction LineTo(X_length, Y_length)            
                    then call Stroke()                
                */

                headerPdfCB.SetColorStroke(Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // Header rule at y 772 running from x 40 to 595 - 40 + 4 = 559.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70)); //Start point for line
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(70));
                headerPdfCB.Stroke();

                #region "Print Report Type text at left "

                currentLine_X_Size = document.LeftMargin;
                // Report title in bold at baseline 757, above where the content area starts at
                // 742.
                currentLine_Y_Size = document.PageSize.GetTop((int)85);

                text = reportType;

                headerPdfCB.BeginText();

                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                #endregion

                #region "Print printed by/on text at footer - center"

                if (ReportDisplaDateTimeVal == "1")
                    text = string.Empty;
                else
                    text = "Printed By - " + printedBy;

                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize)) / 2;
                // Baseline 60 - 45 = 15, the lowest footer line.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 45;

                headerPdfCB.BeginText();

                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                #endregion

                #region "Application Version Details at footer - right"

                // document.Right is 555 on A4 with these margins, so the title starts at x 495 on
                // baseline 25, the same line as the page counter.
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

                #region "Print footer note"

                currentLine_X_Size = document.LeftMargin;
                // Footer note on baseline 60 - 23 = 37, at the left margin.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 23;

                text = footerNote;

                headerPdfCB.BeginText();

                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                #endregion

                #region "Draw a line above the footer note - footer"

                headerPdfCB.SetColorStroke(Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // Rule at y 48, which sits above the footer note and below the content area.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.Stroke();

                #endregion

                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));

                #endregion


            }

            /// <summary>
            /// Writes "Page N of " at the left on baseline 25 and places the shared footer template
            /// just after it; the template stays empty until the document closes, and every page
            /// then shows the same total.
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
                // The x position is the left margin plus the width of the drawn text, so the total
                // appears directly after "of ".
                footerPdfcb.AddTemplate(footerTemplate, document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize), document.PageSize.GetBottom(document.BottomMargin) - 35);

            }


            /// <summary>
            /// Runs once at close and writes the total into the template that every page
            /// references, so the number shows up on all pages at once.
            /// </summary>
            public override void OnCloseDocument(PdfWriter writer, Document document)
            {
                base.OnCloseDocument(writer, document);

                currentLine_X_Size = 0;
                currentLine_Y_Size = 0;

                footerTemplate.BeginText();


                // At close the writer's page counter is one past the last page, so a 3-page report
                // has PageNumber 4 and prints "3".
                text = (writer.PageNumber - 1).ToString();

                footerTemplate.SetFontAndSize(bfFonts, intFontSize);
                // Template coordinates are local, so (0, 0) is the point where OnEndPage placed
                // the template on each page.
                footerTemplate.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerTemplate.ShowText(text);
                
                footerTemplate.EndText();

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

            }
        }

        #endregion
    }
}
