/*
 * Serves a department list as a PDF streamed inline to the browser when the page's button is
 * clicked. GeneratePDF reads encrypted search options from the query string, runs the department
 * search through the data layer, and passes the resulting DataSet to CreateHeaderFooter. That
 * method binds a PdfWriter to the response stream, fills the nested DepartmentEventHelper from
 * session and settings, and opens the document. ReportContent then adds a three-column table.
 * Closing the document lets the helper write the page total into a template that every page's
 * footer shows. Any exception clears the response and swaps the page's status images instead.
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
using System.Drawing.Imaging;
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace TalveNor.ICDAS_3_0.App_Reports
{
    public partial class DepartmentPdfReport : System.Web.UI.Page
    {
       /// <summary>
       /// A4 is 595 by 842 points. The 100-point top margin leaves room for header items drawn 40
       /// to 85 points below the top. The 60-point bottom margin leaves room for footer items drawn
       /// between 15 and 48 points above the bottom.
       /// </summary>
       Rectangle pageSize = PageSize.A4;
       float marginLeft = 40, marginRight = 40, marginTop = 100, marginBottom = 60;
       float pdfTableFont = 11;
       int intFontSize = 11;
       /// <summary>
       /// Both fonts are built-in Type 1 fonts in the CP1252 encoding and are not embedded (false).
       /// The second one supplies the bold company name and report title.
       /// </summary>
       BaseFont bfFonts = BaseFont.CreateFont("Times-Roman", BaseFont.CP1252, false);
       BaseFont bfFonts1 = BaseFont.CreateFont("Times-Bold", BaseFont.CP1252, false);
       string recordsFrom = string.Empty, recordsTo = string.Empty;
       string reportdate = string.Empty;
       String ReportDisplayDateTime = String.Empty;
       String ReportDisplayHeaderFooterNote = String.Empty;
       GeneralFunction objGeneralFunction = new GeneralFunction();

      /// <summary>
      /// Nothing runs on load, so the PDF is built only when btnDisplayReport posts back.
      /// </summary>
      protected void Page_Load(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// The Bold argument is the iTextSharp style flag: 0 gives normal text and 1 gives bold, as
        /// used for the table headings.
        /// </summary>
        protected Font setFont(BaseFont bfFonts, float fontSize, int Bold)
        {
            Font font = new iTextSharp.text.Font(bfFonts, fontSize, Bold, iTextSharp.text.Color.BLACK);
            return font;
        }
        protected void GeneratePDF()
        {
            try
            {
                // datalayer
                CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
                // command parameter list
                List<SqlParameter> commandParameterList = new List<SqlParameter>();
                DataSet myDataset = new DataSet();

                // Department list parameters.
                commandParameterList.Add(objGeneralFunction.GetSqlParameter("@PageIndex", 1, SqlDbType.Int, 0, ParameterDirection.Input));
                // Each query-string value is decrypted and then URL-decoded. A missing key makes
                // ToString throw, which falls to the catch block and shows imgDataSet.
                commandParameterList.Add(objGeneralFunction.GetSqlParameter("@PageSize", Server.UrlDecode(clsCryptography.Decrypt(Request.QueryString["PageSize"].ToString())), SqlDbType.BigInt, 0, ParameterDirection.Input));
                commandParameterList.Add(objGeneralFunction.GetSqlParameter("@SearchText", Server.UrlDecode(clsCryptography.Decrypt(Request.QueryString["Searchtext"].ToString())), SqlDbType.NVarChar, 50, ParameterDirection.Input));
                commandParameterList.Add(objGeneralFunction.GetSqlParameter("@CompanyLevel", 3, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                commandParameterList.Add(objGeneralFunction.GetSqlParameter("@SelectedRecord", Server.UrlDecode(clsCryptography.Decrypt(Request.QueryString["SelectedRecord"].ToString())), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                // get the dataset for department list.
                myDataset = objDataLayer.GetDataSet("Department_Search", commandParameterList.ToArray(), String.Empty);

                // A null DataSet shows the error image instead of a PDF, and the response is left
                // as the normal page.
                if (myDataset == null)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                }
                else
                {
                    Document pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);

                    // The headers must be set before any PDF bytes reach Response.OutputStream,
                    // which CreateHeaderFooter binds the writer to.
                    Response.ContentType = "application/pdf";
                    Response.AddHeader("content-disposition", "inline;filename=DepartmentReport.pdf");
                    Response.Cache.SetCacheability(System.Web.HttpCacheability.NoCache);

                    CreateHeaderFooter(pdfDoc, myDataset);
                    ReportContent(pdfDoc, myDataset);
                    // Closing the document triggers OnCloseDocument, which writes the final page
                    // count into the footer template. That is why Close must come after all
                    // content has been added.
                    pdfDoc.Close();
                    Response.Flush();
                    myDataset.Dispose();
                    // Suppressing content and completing the request stop the page's own HTML from
                    // being appended after the PDF bytes.
                    Response.SuppressContent = true;
                    HttpContext.Current.ApplicationInstance.CompleteRequest();
                }
            }
            catch (Exception)
            {
                // Clearing headers and content drops the PDF content type and any partial output,
                // so the page renders normally with the error image.
                Response.ClearHeaders();
                Response.ClearContent();
                imgProcess.Visible = false;
                imgDataSet.Visible = true;
            }
        }

        protected void CreateHeaderFooter(Document pdfDoc, DataSet myDataset)
        {
            // The writer and its page-event handler must be attached before pdfDoc.Open, so that
            // the header and footer are drawn from the first page on.
            PdfWriter writer = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);
            DepartmentPdfReport.DepartmentEventHelper pageEventHandler = new DepartmentPdfReport.DepartmentEventHelper();
            writer.PageEvent = pageEventHandler;
            // define all headers on the event handler
            pageEventHandler.companyName = Session["CompanyName"].ToString();
            pageEventHandler.logoURL = "~/CompanyLogo/1_Logo_Small.png";
            
            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();
            reportdate = DateTime.Now.ToString("dd-MM-yyyy HH:mm");
            // The branch note is expected as "header@footer". For example, "Head
            // Office@Confidential" gives the header note "Head Office" and the footer note
            // "Confidential". Without an '@', split[1] throws and the catch block handles it.
            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));
            string[] split = ReportDisplayHeaderFooterNote.Split(new char[] { '@' });
            pageEventHandler.reportType = "Department List";
            // When the setup value is "1", the "Printed By" line comes out empty. Otherwise
            // ReportDisplaDateTimeVal stays null and OnStartPage prints "Printed By - user on
            // dd-MM-yyyy HH:mm".
            if (ReportDisplayDateTime == "1")
            {
                pageEventHandler.printedBy =  string.Empty;
                pageEventHandler.ReportDisplaDateTimeVal = ReportDisplayDateTime;
            }
            else
            {
                pageEventHandler.printedBy = Session["UserName"].ToString() + " on " + reportdate;
            }
            pageEventHandler.softwareVersion = ConfigurationManager.AppSettings["ApplicationTitle"];
            pageEventHandler.headerNote = split[0].ToString();
            pageEventHandler.footerNote = split[1].ToString();
            pageEventHandler.pdfTableFont = pdfTableFont;
            pageEventHandler.bfFonts = bfFonts;
            pageEventHandler.bfFonts1 = bfFonts1;
            pageEventHandler.pdfTableFont = pdfTableFont;
            pageEventHandler.intFontSize = intFontSize;
            pdfDoc.Open();
            // The 50-by-50 templates are created here, and OnEndPage places footerTemplate on
            // every page.
            pageEventHandler.OnOpenDocument(writer, pdfDoc);
        }

        /// <summary>
        /// Draws the fixed header and footer for each page. The page-number total is deferred into
        /// a template, because the page count is only known at close.
        /// </summary>
        public class DepartmentEventHelper : PdfPageEventHelper
        {
            // This is the contentbyte object of the writer
            PdfContentByte headerPdfCB;
            /// <summary>
            /// This refers to the same writer.DirectContent as headerPdfCB. The two names only
            /// separate header drawing from footer drawing.
            /// </summary>
            PdfContentByte footerPdfcb;

            PdfTemplate headerTemplate, footerTemplate;

            public int intFontSize;
            public float pdfTableFont;
            public String companyName = string.Empty;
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
            String text;
            public String ReportDisplaDateTimeVal;
            public BaseFont bfFonts;
            public BaseFont bfFonts1;
            iTextSharp.text.Image imghead;
            float pageNo_X_Size, currentLine_Y_Size, currentLine_X_Size;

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
                // The company name is centred at 13 points (intFontSize + 2) in the bold font. For
                // example, with a text width of 195, x = (595 - 195) / 2 = 200, and y = GetTop(40)
                // = 802.
                currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(companyName, intFontSize + 2)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(40);
                text = companyName;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                // The logo is loaded from the mapped file on every page. Its right edge sits at
                // the right margin (x = 595 - width - 40), and its bottom is at GetTop(69) = 773.
                imghead = iTextSharp.text.Image.GetInstance(System.Web.HttpContext.Current.Server.MapPath(logoURL));
                imghead.SetAbsolutePosition
                    (document.PageSize.Width - imghead.Width - document.RightMargin,
                    document.PageSize.GetTop(69));
                headerPdfCB.EndText();
                // The image is added only after EndText, because image operations cannot sit
                // inside a text block.
                headerPdfCB.AddImage(imghead);

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);

                text = headerNote;
                // We tell the ContentByte, which is an abstraction of a page, where to start drawing the line.
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(headerNote, intFontSize)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(55);
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);


                //Header Line
                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70));
                // The header rule at y = 772 runs from x = 40 to 559, four points past the right
                // margin.
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(70));
                headerPdfCB.Stroke();

                // The report title starts at the left margin, 85 points below the top (y = 757),
                // just above the table area that begins at 742.
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(85);

                text = reportType;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                if (ReportDisplaDateTimeVal == "1")
                    text = string.Empty;
                else
                    text = "Printed By - " + printedBy;

                // Printed by begins
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize)) / 2;
                // The "Printed By" line is centred at GetBottom(60) - 45 = 15, the lowest line of
                // the footer.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 45;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                

                // document.Right is 595 - 40 = 555, so the software title starts at x = 495, y =
                // 25, on the same line as the page number.
                currentLine_X_Size = document.Right - 60;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
                text = softwareVersion;
                // We tell the ContentByte, which is an abstraction of a page, where to start drawing the line.
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                

                currentLine_X_Size = document.LeftMargin;
                // The footer note sits at the left margin at y = 37, just below the footer rule at
                // GetBottom(48) = 48.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 23;
                text = footerNote;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                

                //Footer Line
                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.Stroke();

                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));


            }

            /// <summary>
            /// Writes "Page n of " at the left margin, y = 25, and places the shared footerTemplate
            /// right after that text. All pages then show whatever number is written into the
            /// template at close.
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
                // For example, if "Page 3 of " is 45 points wide, the template is drawn at x = 85,
                // y = 25.
                footerPdfcb.AddTemplate(footerTemplate, document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize), document.PageSize.GetBottom(document.BottomMargin) - 35);
            }

            public override void OnCloseDocument(PdfWriter writer, Document document)
            {
                base.OnCloseDocument(writer, document);
                currentLine_X_Size = 0;
                currentLine_Y_Size = 0;

                footerTemplate.BeginText();
                // At close, the writer's page number is one past the last written page. On a
                // 4-page report it reads 5, so the template shows 4.
                text = (writer.PageNumber - 1).ToString();
                footerTemplate.SetFontAndSize(bfFonts, intFontSize);
                // Coordinates here are relative to the template's own origin, which OnEndPage has
                // already placed after the "of " text.
                footerTemplate.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerTemplate.ShowText(text);
                footerTemplate.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                
            }
        }
        
        /// <summary>
        /// Builds a three-column table. The first header row holds the column titles, and the
        /// second holds three borderless empty cells. Then comes one row per department, with a
        /// running serial number, the CompanyName value and the part of CompanyGroup before the
        /// first '/'.
        /// </summary>
        private void ReportContent(Document pdfDoc, DataSet myDataset)
        {
            PdfPTable table = new PdfPTable(3);
            table.WidthPercentage = 100;
            // Without a locked width, these act as relative widths inside the 515-point text area:
            // 10/95, 35/95 and 50/95, about 54, 190 and 271 points.
            table.SetTotalWidth(new float[] { 10, 35, 50 });
            PdfPCell cell;
            // An empty result gets one blank row added, so the table still prints a single row,
            // numbered 1, with empty name and group cells.
            if (myDataset.Tables[0].Rows.Count == 0)
            {

                System.Data.DataRow dr = myDataset.Tables[0].NewRow();
                myDataset.Tables[0].Rows.Add(dr);
                dr = null;
            }
            cell = new PdfPCell(new Phrase("Sr. No.", setFont(bfFonts, 11, 1)));
            cell.FixedHeight = 20f;
            cell.HorizontalAlignment = 1;
            table.AddCell(cell);

            cell = new PdfPCell(new Phrase("Department Name", setFont(bfFonts, 11, 1)));
            cell.FixedHeight = 20f;
            cell.HorizontalAlignment = 0;
            table.AddCell(cell);

            cell = new PdfPCell(new Phrase("Comm. Group", setFont(bfFonts, 11, 1)));
            cell.FixedHeight = 20f;
            cell.HorizontalAlignment = 0;
            table.AddCell(cell);

            // add the 3 empty cells
            for (int i = 0; i < 3; i++)
            {
                cell = new PdfPCell(new Phrase("", new iTextSharp.text.Font(bfFonts, 11, 0, iTextSharp.text.Color.BLACK)));
                cell.Border = 0;
                table.AddCell(cell);
            }

            if (myDataset.Tables[0].Rows.Count > 0)
            {
                for (int x = 0; x < myDataset.Tables[0].Rows.Count; x++)
                {
                    cell = new PdfPCell(new Phrase((x + 1).ToString(), new iTextSharp.text.Font(bfFonts, 11, 0, iTextSharp.text.Color.BLACK)));
                    cell.FixedHeight = 20f;
                    cell.HorizontalAlignment = 1;
                    table.AddCell(cell);

                    cell = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[x]["CompanyName"].ToString(), new iTextSharp.text.Font(bfFonts, 11, 0, iTextSharp.text.Color.BLACK)));
                    cell.FixedHeight = 20f;
                    cell.HorizontalAlignment = 0;
                    table.AddCell(cell);

                    // Only the text before the first '/' is shown. For example, "Sales/North"
                    // prints as "Sales", and a value with no '/' prints whole.
                    String[] CommGroup = myDataset.Tables[0].Rows[x]["CompanyGroup"].ToString().Split(new char[] { '/' });
                    cell = new PdfPCell(new Phrase(CommGroup[0].ToString(), new iTextSharp.text.Font(bfFonts, 11, 0, iTextSharp.text.Color.BLACK)));
                    cell.FixedHeight = 20f;
                    cell.HorizontalAlignment = 0;
                    table.AddCell(cell);
                }
            }
            else
            {
                for (int dc = 0; dc < 3; dc++)
                {

                    cell = new PdfPCell(new Phrase("", new iTextSharp.text.Font(bfFonts, 11, 0, iTextSharp.text.Color.BLACK)));
                    cell.FixedHeight = 15f;
                    table.AddCell(cell);
                }

            }
            // With two header rows and one footer row, iTextSharp repeats the title row at the top
            // of each page. It treats the last header row, the blank borderless one, as a footer
            // repeated at each page break.
            table.HeaderRows = 2; //for repeating headers
            table.FooterRows = 1;

            // Adding the table may span several pages. Each new page fires OnStartPage and
            // OnEndPage on the event helper.
            pdfDoc.Add(table);
        }

        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            GeneratePDF();
        }
}
}
