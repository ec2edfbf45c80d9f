/*
 * Builds a PDF list of user groups and streams it into the HTTP response in place of the page's
 * own markup. The button handler calls GeneratePDF, which reads encrypted query-string values,
 * runs the search, then calls CreateHeaderFooter before ReportContent. CreateHeaderFooter binds a
 * PdfWriter to Response.OutputStream, hooks up the nested page-event helper and opens the
 * document; only after that can ReportContent add the table. The helper draws the company header,
 * rules, printed-by line, notes and "Page N of" on each page, and writes the total page count once
 * the document closes. Any exception clears the response and swaps the process image for the error
 * image.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Configuration;
using System.Data.SqlClient;
using iTextSharp.text;
using Image = iTextSharp.text.Image;
using iTextSharp.text.pdf;


namespace TalveNor.ICDAS_3_0.App_Reports
{
    public partial class UserGroupPdfReport : System.Web.UI.Page
    {
        /// <summary>
        /// A4 in iTextSharp is 595 x 842 points. The 100-point top margin keeps the table below the
        /// header drawn by the event helper, which reaches 85 points down from the top.
        /// </summary>
        Rectangle pageSize = PageSize.A4;
        float marginLeft = 40;
        float marginRight = 40;
        float marginTop = 100;
        float marginBottom = 60;
        float pdfTableFont = 11;
        int intFontSize = 11;
        /// <summary>
        /// These are regular and bold Times base fonts in CP1252, not embedded. Both go to the
        /// event helper, while the table cells use only the regular one.
        /// </summary>
        BaseFont bfFonts = BaseFont.CreateFont(BaseFont.TIMES_ROMAN, BaseFont.CP1252, false);
        BaseFont bfFonts1 = BaseFont.CreateFont(BaseFont.TIMES_BOLD, BaseFont.CP1252, false);
        string recordsFrom = string.Empty;
        string recordsTo = string.Empty;
        string reportdate = string.Empty;
        string ReportDisplayDateTime = string.Empty;
        string ReportDisplayHeaderFooterNote = string.Empty;
        GeneralFunction objGeneralFunction = new GeneralFunction();
        protected void Page_Load(object sender, EventArgs e)
        {

        }
        /// <summary>
        /// Wraps a base font in a black Font. Bold is passed as the iTextSharp style flags, so 1
        /// gives bold and 0 gives normal.
        /// </summary>
        protected Font setFont(BaseFont bfFonts, float fontSize, int Bold)
        {
            Font font = new Font(bfFonts, fontSize, Bold, Color.BLACK);
            return font;

        }
        /// <summary>
        /// Produces the whole report in one request. Headers must be set and the writer attached
        /// before any bytes are written, and Close must run before Flush so the page-count template
        /// is filled in.
        /// </summary>
        protected void GeneratePDF()
        {
            try
            {
                CALVIVIO_DataLayer objDb = new CALVIVIO_DataLayer();
                List<SqlParameter> objSqlParameter = new List<SqlParameter>();
                DataSet myDataset = new DataSet();
                // Always passes page index 1, with the page size taken from the query string.
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@PageIndex", 1, SqlDbType.Int, 0, ParameterDirection.Input));
                // Each query-string value is decrypted and then URL-decoded. A missing key makes
                // ToString throw, which ends in the catch block below.
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@PageSize", Server.UrlDecode(clsCryptography.Decrypt(Request.QueryString["PageSize"].ToString())), SqlDbType.BigInt, 0, ParameterDirection.Input));
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@SearchText", Server.UrlDecode(clsCryptography.Decrypt(Request.QueryString["Searchtext"].ToString())), SqlDbType.NVarChar, 50, ParameterDirection.Input));
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@SelectedRecord", Server.UrlDecode(clsCryptography.Decrypt(Request.QueryString["SelectedRecord"].ToString())), SqlDbType.NVarChar, 100, ParameterDirection.Input));

                myDataset = objDb.GetDataSet("App_UserGroup_Search", objSqlParameter.ToArray(), "");
                // With a null DataSet no PDF is started, and the error image replaces the process
                // image.
                if (myDataset == null)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }
                Document pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);


                // The PDF is sent inline with caching off, so the browser displays it instead of
                // offering a download and does not reuse an earlier copy.
                Response.ContentType = "application/pdf";
                Response.AddHeader("content-disposition", "inline;filename=UserGroupReport.pdf");
                Response.Cache.SetCacheability(HttpCacheability.NoCache);


                // This call must come before ReportContent because it creates the writer and opens
                // the document. Adding content to an unopened Document throws.
                CreateHeaderFooter(pdfDoc, myDataset);
                ReportContent(pdfDoc, myDataset);

                // Closing raises OnCloseDocument, which writes the final page count into the
                // footer template, and then finishes the PDF on the output stream.
                pdfDoc.Close();

                Response.Flush();
                // Without SuppressContent and CompleteRequest, the page's own HTML would be
                // rendered after the PDF bytes and corrupt the file.
                Response.SuppressContent = true;
                HttpContext.Current.ApplicationInstance.CompleteRequest();
                myDataset.Dispose();
            }
            catch (Exception)
            {
                // Clearing headers and content drops the PDF content type and any buffered bytes,
                // so the page renders normally with the error image.
                Response.ClearHeaders();
                Response.ClearContent();
                imgProcess.Visible = false;
                imgDataSet.Visible = true;
                return;
            }
        }
        /// <summary>
        /// Binds the writer to the response, copies the report settings onto a new
        /// UserGroupEventHelper and opens the document. The page event is set before Open, so the
        /// first page already gets its header and footer.
        /// </summary>
        protected void CreateHeaderFooter(Document pdfDoc, DataSet myDataset)
        {

            PdfWriter writer = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);
            UserGroupEventHelper headerFooter = new UserGroupEventHelper();
            // Session["CompanyName"], and further down BranchId and UserName, must be present. A
            // missing entry throws and lands in GeneratePDF's catch.
            writer.PageEvent = headerFooter; headerFooter.companyName = Session["CompanyName"].ToString();
            headerFooter.logoURL = @"~/CompanyLogo/1_Logo_Small.png";

            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();
            reportdate = System.DateTime.Now.ToString("dd-MM-yyyy HH:mm");
            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));
            // The branch note is split on '@': the first part becomes the header note and the
            // second the footer note. If there is no '@', splitData has only one element, and
            // reading splitData[1] throws into the catch.
            string[] splitData = ReportDisplayHeaderFooterNote.Split('@');
            headerFooter.reportType = "Group Master List";

            // A setup value of "1" leaves printedBy empty and passes the flag on, so the footer
            // line is blank. Any other value gives "user on dd-MM-yyyy HH:mm".
            if (ReportDisplayDateTime == "1")
            { headerFooter.printedBy = string.Empty; headerFooter.ReportDisplaDateTimeVal = ReportDisplayDateTime; }
            else
            { headerFooter.printedBy = Session["UserName"].ToString() + " on " + reportdate; }

            headerFooter.softwareVersion = System.Configuration.ConfigurationManager.AppSettings["ApplicationTitle"];
            headerFooter.headerNote = splitData[0].ToString();
            headerFooter.footerNote = splitData[1].ToString();
            headerFooter.pdfTableFont = pdfTableFont;
            headerFooter.bfFonts = bfFonts;
            headerFooter.bfFonts1 = bfFonts1;
            headerFooter.pdfTableFont = pdfTableFont;
            headerFooter.intFontSize = intFontSize;
            // Opening starts the first page, which raises OnStartPage before any table is added.
            pdfDoc.Open();

            headerFooter.OnOpenDocument(writer, pdfDoc);
        }

        /// <summary>
        /// Lays out a two-column table of serial number and group name for each row of the first
        /// result table, and adds it to the open document. iTextSharp splits the table across pages
        /// as needed.
        /// </summary>
        private void ReportContent(Document pdfDoc, DataSet myDataset)
        {

            PdfPTable outertable = new PdfPTable(2);
            outertable.WidthPercentage = 100;
            // With WidthPercentage 100 and no locked width, these act as relative widths. The 515
            // points between the margins (595 minus 40 and 40) split into about 51.5 and 463.5.
            outertable.SetTotalWidth(new float[] { 10, 90 });
            PdfPCell cell;

            // An empty result gets one blank row, so the report shows a single line numbered "1"
            // with an empty group name.
            if (myDataset.Tables[0].Rows.Count == 0)
            {
                DataRow dtrow = myDataset.Tables[0].NewRow();
                myDataset.Tables[0].Rows.Add(dtrow);
                dtrow = null;
            }
            cell = new PdfPCell(new Phrase("Sr. No.", setFont(bfFonts, 11, 1)));
            cell.FixedHeight = 20;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            outertable.AddCell(cell);

            cell = new PdfPCell(new Phrase("Group Name", setFont(bfFonts, 11, 1)));
            cell.FixedHeight = 20;
            cell.HorizontalAlignment = Element.ALIGN_LEFT;
            outertable.AddCell(cell);

            // This adds a second, borderless empty row. With HeaderRows = 2 and FooterRows = 1
            // below, iTextSharp treats the last header row as the footer. The title row then
            // repeats at the top of each page and this blank row at the bottom.
            for (int i = 0; i < 2; i++)
            {
                cell = new PdfPCell(new Phrase("", new Font(bfFonts, 11, 0, Color.BLACK)));
                cell.Border = 0;
                outertable.AddCell(cell);
            }

            if (myDataset.Tables[0].Rows.Count > 0)
            {
                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                {

                    // Serial numbers are the row index plus one, so they start at 1 on every
                    // report.
                    cell = new PdfPCell(new Phrase((i + 1).ToString(), new Font(bfFonts, 11, 0, Color.BLACK)));
                    cell.FixedHeight = 20;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    outertable.AddCell(cell);

                    // A DBNull group name becomes an empty string through ToString.
                    cell = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[i]["UserGroupName"].ToString(), new Font(bfFonts, 11, 0, Color.BLACK)));
                    cell.FixedHeight = 20;
                    cell.HorizontalAlignment = Element.ALIGN_LEFT;
                    outertable.AddCell(cell);

                }
            }

            else
            {
                for (int i = 0; i < 2; i++)
                {
                    cell = new PdfPCell(new Phrase("", new Font(bfFonts, 11, 0, Color.BLACK)));
                    cell.FixedHeight = 15;
                    outertable.AddCell(cell);
                }
            }

            outertable.HeaderRows = 2;
            outertable.FooterRows = 1;

            pdfDoc.Add(outertable);
        }

        /// <summary>
        /// Page-event handler that draws the header and footer directly on each page. It places a
        /// 50 x 50 template in the footer for the total page count, which is only known when the
        /// document closes.
        /// </summary>
        public class UserGroupEventHelper : PdfPageEventHelper
        {

            PdfContentByte headerPdfCB;
            PdfContentByte footerPdfcb;
            PdfTemplate headerTemplate, footerTemplate;
            public int intFontSize;
            public float pdfTableFont;
            #region Properties
            public String companyName = string.Empty;
            public String logoURL = string.Empty;
            public String reportType = string.Empty;

            public String filterFrom = string.Empty;
            public String filterTo = string.Empty;
            public String recordsFrom = string.Empty;
            public String recordsTo = string.Empty;
            public String printedBy = string.Empty;
            public String softwareVersion = string.Empty;
            public String footerNote = string.Empty;
            public String headerNote = string.Empty;
            #endregion
            string text;
            public String ReportDisplaDateTimeVal;
            public BaseFont bfFonts;
            public BaseFont bfFonts1;
            Image imghead;
            float currentLine_X_Size, currentLine_Y_Size, pageNo_X_Size;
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
                text = companyName;
                // Centres the company name with x = (page width - text width) / 2. A
                // 200-point-wide name starts at (595 - 200) / 2 = 197.5; y is 40 points below the
                // top, 802.
                currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(text, intFontSize + 2)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(40);


                #region Header Content
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                // The logo is loaded from disk through MapPath on every page, so it needs a
                // current HttpContext. It is right-aligned at x = 595 - image width - 40, with its
                // bottom edge 69 points below the top.
                imghead = Image.GetInstance(HttpContext.Current.Server.MapPath(logoURL));
                imghead.SetAbsolutePosition(document.PageSize.Width - imghead.Width - document.RightMargin, document.PageSize.GetTop(69));
                headerPdfCB.AddImage(imghead);

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);


                text = headerNote;
                // The header note is centred the same way, in the regular font at the base size,
                // 55 points below the top.
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(55);

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);


                headerPdfCB.SetColorStroke(Color.BLACK);
                headerPdfCB.SetLineWidth(.5f);
                // A half-point rule 70 points below the top runs from the left margin to 4 points
                // past the right margin. The report title then sits left-aligned under it, 85
                // points down.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(70));
                headerPdfCB.Stroke();
                currentLine_X_Size = document.LeftMargin; currentLine_Y_Size = document.PageSize.GetTop(85);
                text = reportType;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                #endregion

                #region  footer content
                // The footer text is drawn here in OnStartPage because it does not depend on page
                // content; only the page number waits for OnEndPage.
                if (ReportDisplaDateTimeVal == "1")
                    text = string.Empty;
                else
                    text = "Printed By - " + printedBy;
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize)) / 2;
                // Footer heights are measured up from the bottom margin. With the 60-point margin,
                // the printed-by line sits at 15, the version and page number at 25, the footer
                // note at 37 and the rule at 48.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 45;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);


                // document.Right is the page width minus the right margin, 555 on A4, so the
                // version text starts at 495.
                currentLine_X_Size = document.Right - 60; currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
                text = softwareVersion;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size = document.LeftMargin; currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 23;
                text = footerNote;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);



                headerPdfCB.SetColorStroke(Color.BLACK);
                headerPdfCB.SetLineWidth(.5f);
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.Stroke();

                #endregion

                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));
            }
            /// <summary>
            /// Writes "Page N of " at the left margin and places the footer template right after
            /// that text. The total, written later, therefore appears beside it on every page.
            /// </summary>
            public override void OnEndPage(PdfWriter writer, Document document)
            {
                base.OnEndPage(writer, document);

                //Footer
                currentLine_X_Size = document.LeftMargin; currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
                text = "Page " + writer.PageNumber.ToString() + " of ";

                footerPdfcb.BeginText();
                footerPdfcb.SetFontAndSize(bfFonts, intFontSize);
                footerPdfcb.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerPdfcb.ShowText(text);
                footerPdfcb.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                pageNo_X_Size = currentLine_X_Size;


                footerPdfcb.AddTemplate(footerTemplate, document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize), document.PageSize.GetBottom(document.BottomMargin) - 35);


            }
            public override void OnCloseDocument(PdfWriter writer, Document document)
            {
                base.OnCloseDocument(writer, document);

                currentLine_X_Size = 0; currentLine_Y_Size = 0;

                footerTemplate.BeginText();
                // When the document closes, the writer's page number is one past the last page,
                // hence the minus one. For a three-page report PageNumber is 4 and "3" is written.
                // Every page shows this value because they all reference the same template.
                text = (writer.PageNumber - 1).ToString();
                footerTemplate.SetFontAndSize(bfFonts, intFontSize);
                footerTemplate.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerTemplate.ShowText(text);
                footerTemplate.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
            }


        }
        /// <summary>
        /// Builds and sends the report; on failure the page comes back with the error image
        /// showing.
        /// </summary>
        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            GeneratePDF();
        }
    }
}
