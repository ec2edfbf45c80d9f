/*
 * Builds a landscape A4 PDF listing equipment records and streams it inline to the browser when
 * the page's button is clicked. GeneratePDF decrypts and URL-decodes the page size, search text
 * and selected record from the query string, runs the EquipmentMaster_Search procedure for the
 * session branch, then passes the DataSet to CreateHeaderFooter and ReportContent in that order.
 * CreateHeaderFooter binds the writer to the response stream, fills a nested page-event helper and
 * opens the document, so ReportContent can only add its table afterwards. The helper draws the
 * header, footer and "Page N of" text on every page and writes the page total into a shared
 * template at close. A null DataSet or any exception hides the processing image and shows the
 * error image instead of a PDF.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Configuration;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System.Collections.Generic;
namespace TalveNor.ICDAS_3_0.App_Reports
{
    public partial class EquipConfigPdfReport : System.Web.UI.Page
    {
        /// <summary>
        /// Rotating A4 gives a landscape page of 842 by 595 points; the 100 pt top and 60 pt bottom
        /// margins leave room for the header and footer the helper draws outside the table area.
        /// </summary>
        private Rectangle pageSize = PageSize.A4.Rotate();
        private float marginLeft = 40;
        private float marginRight = 40;
        private float marginTop = 100;
        private float marginBottom = 60;
        /// <summary>
        /// Copied into the helper; intFontSize sets the header and footer text size, and the
        /// company name uses intFontSize + 2, i.e. 13 pt.
        /// </summary>
        private float pdfTableFont = 11;
        private int intFontSize = 11;
        /// <summary>
        /// Regular and bold Times fonts with CP1252 encoding, not embedded; the bold one is used
        /// for the company name and the report title.
        /// </summary>
        private BaseFont bfFonts = BaseFont.CreateFont(BaseFont.TIMES_ROMAN, BaseFont.CP1252, false);
        private BaseFont bfFonts1 = BaseFont.CreateFont(BaseFont.TIMES_BOLD, BaseFont.CP1252, false);
        private string recordsFrom = string.Empty;
        private string recordsTo = string.Empty;
        private string reportdate = string.Empty;
        private string ReportDisplayDateTime = string.Empty;
        private string ReportDisplayHeaderFooterNote = string.Empty;
        GeneralFunction objGeneralFunction = new GeneralFunction();

        protected void Page_Load(object sender, EventArgs e)
        {
            // Seeds session defaults of 25 rows and empty search text when they are missing; the
            // PDF itself is built only from the button click.
            if (Session["EquipGridrowscount"] == null || Session["EquipGridrowscount"].ToString() == "" || Session["EquipGridrowscount"].ToString() == string.Empty)
            {
                Session["EquipGridrowscount"] = 25;
            }

            if (Session["EquipConfigSearchText"] == null || Session["EquipConfigSearchText"].ToString() == "" || Session["EquipConfigSearchText"].ToString() == string.Empty)
            {
                Session["EquipConfigSearchText"] = string.Empty;
            }
           
        }

        /// <summary>
        /// The int is passed straight as the iTextSharp style, so 1 gives bold and 0 normal, always
        /// in black.
        /// </summary>
        protected Font setFont(BaseFont bfFonts, float fontSize, int Bold)
        {
            Font ft = new Font(bfFonts, fontSize, Bold, Color.BLACK);
            return ft;
        }

        protected void GeneratePDF()
        {
            try
            {
                DSIT_DataLayer objdatalayer = new DSIT_DataLayer();
                List<SqlParameter> para = new List<SqlParameter>();
                DataSet objDs = new DataSet();

                // PageIndex is fixed at 1, so only the first PageSize rows that the procedure
                // returns reach the report.
                para.Add(objGeneralFunction.GetSqlParameter("@PageIndex", 1, SqlDbType.Int, 0, ParameterDirection.Input));
                // Each query-string value is decrypted first and URL-decoded second; a missing key
                // makes ToString throw, which the catch below turns into the error image.
                para.Add(objGeneralFunction.GetSqlParameter("@PageSize", Server.UrlDecode(clsCryptography.Decrypt(Request.QueryString["PageSize"].ToString())), SqlDbType.BigInt, 0, ParameterDirection.Input));
                para.Add(objGeneralFunction.GetSqlParameter("@SearchText", Server.UrlDecode(clsCryptography.Decrypt(Request.QueryString["Searchtext"].ToString())), SqlDbType.NVarChar, 50, ParameterDirection.Input));
                para.Add(objGeneralFunction.GetSqlParameter("@DoorAccessType", "", SqlDbType.NVarChar, 50, ParameterDirection.Input));
                para.Add(objGeneralFunction.GetSqlParameter("@EquipmentStatus", 2, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                para.Add(objGeneralFunction.GetSqlParameter("@EquipmentType", "", SqlDbType.NVarChar, 20, ParameterDirection.Input));
                // A missing BranchId session value throws here and ends in the same catch block.
                para.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
              
                para.Add(objGeneralFunction.GetSqlParameter("@SelectedRecord", Server.UrlDecode(clsCryptography.Decrypt(Request.QueryString["SelectedRecord"].ToString())), SqlDbType.NVarChar, 100, ParameterDirection.Input));

                objDs = objdatalayer.GetDataSet("EquipmentMaster_Search", para.ToArray(), "");
                // Returning before any response header is set keeps the normal page output, now
                // showing the error image.
                if (objDs == null)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }
                // The document is created but not opened; the writer must be attached in
                // CreateHeaderFooter before Open is called.
                Document pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);
                Response.ContentType = "application/pdf";
                Response.AddHeader("content-disposition", "inline;filename=EquipmentConfigReport.pdf");
                Response.Cache.SetCacheability(HttpCacheability.NoCache);
                // Order matters: CreateHeaderFooter opens the document, and ReportContent fails if
                // it runs on an unopened one.
                CreateHeaderFooter(pdfDoc, objDs);
                ReportContent(pdfDoc, objDs);
                // Closing fires the helper's OnCloseDocument, which writes the page total, and
                // finishes the PDF bytes in the response stream.
                pdfDoc.Close();
                Response.Flush();
                // Suppressing content after the flush keeps the page's own HTML from being
                // appended to the PDF; CompleteRequest then skips the rest of the pipeline.
                Response.SuppressContent = true;
                HttpContext.Current.ApplicationInstance.CompleteRequest();
                objDs.Dispose();
            }
            catch (Exception)
            {
                // Clearing headers and partial content drops the PDF content type so the page can
                // render with the error image.
                Response.ClearHeaders();
                Response.ClearContent();
                imgProcess.Visible = false;
                imgDataSet.Visible = true;
            }
        }
        protected void CreateHeaderFooter(Document pdfDoc, DataSet myDataset)
        {
            // The writer writes directly into Response.OutputStream, so the PDF bytes go to the
            // client without a buffer file.
            PdfWriter osPdfWriter = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);
            UserMasterEventHelper objPageEventHelper = new UserMasterEventHelper();
            osPdfWriter.PageEvent = objPageEventHelper;
            objPageEventHelper.companyName = Session["CompanyName"].ToString();
            objPageEventHelper.logoURL = "~/CompanyLogo/1_Logo_Small.png";
            // A setup value of "1" blanks the printed-by line; any other value prints the user
            // name and the current time in dd-MM-yyyy HH:mm form.
            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();
            reportdate = DateTime.Now.ToString("dd-MM-yyyy HH:mm");
            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));
            // The branch note holds the header text before '@' and the footer text after it; a
            // note without '@' makes index 1 throw, caught in GeneratePDF.
            string[] strheaderfooter = ReportDisplayHeaderFooterNote.Split('@');
            objPageEventHelper.reportType = "Equipment List";
            if (ReportDisplayDateTime == "1")
            {
                objPageEventHelper.printedBy = string.Empty;
                objPageEventHelper.ReportDisplaDateTimeVal = ReportDisplayDateTime;
            }
            else
            {
                objPageEventHelper.printedBy = Session["UserName"].ToString() + " on " + reportdate;
            }
            objPageEventHelper.softwareVersion = ConfigurationManager.AppSettings["ApplicationTitle"];
            objPageEventHelper.headerNote = strheaderfooter[0].ToString();
            objPageEventHelper.footerNote = strheaderfooter[1].ToString();
            objPageEventHelper.pdfTableFont = pdfTableFont;
            objPageEventHelper.bfFonts = bfFonts;
            objPageEventHelper.bfFonts1 = bfFonts1;
            objPageEventHelper.pdfTableFont = pdfTableFont;
            objPageEventHelper.intFontSize = intFontSize;
            // OnOpenDocument sets the content bytes and templates that OnStartPage and OnEndPage
            // draw with, so it has to have run before any page content is written.
            pdfDoc.Open();
            objPageEventHelper.OnOpenDocument(osPdfWriter, pdfDoc);
        }
        private void ReportContent(Document pdfDoc, DataSet myDataset)
        {

            // Six columns at relative widths 10:30:15:15:15:15; with 100 percent of the 762 pt
            // content width (842 minus 2 × 40), the name column gets about 229 pt.
            PdfPTable tbl = new PdfPTable(6);
            tbl.WidthPercentage = 100;
            tbl.SetTotalWidth(new float[] { 10, 30, 15, 15, 15, 15 });

            // An empty result gets one blank row, so the table shows a single row numbered 1 with
            // empty fields (DBNull prints as "") instead of headers only.
            if (myDataset.Tables[0].Rows.Count == 0)
            {
                DataRow drnew = myDataset.Tables[0].NewRow();
                myDataset.Tables[0].Rows.Add(drnew);
                drnew = null;
            }

            PdfPCell c1;

            // Title cells are bold 11 pt, centered, with a fixed 20 pt height, the same as the
            // data cells below.
            c1 = new PdfPCell(new Phrase("Sr. No.", setFont(bfFonts, 11, 1)));
            c1.FixedHeight = 20;
            c1.HorizontalAlignment = Element.ALIGN_CENTER;
            tbl.AddCell(c1);

            c1 = new PdfPCell(new Phrase("Equipment Name", setFont(bfFonts, 11, 1)));
            c1.FixedHeight = 20;
            c1.HorizontalAlignment = Element.ALIGN_CENTER;
            tbl.AddCell(c1);

            c1 = new PdfPCell(new Phrase("IP Address", setFont(bfFonts, 11, 1)));
            c1.FixedHeight = 20;
            c1.HorizontalAlignment = Element.ALIGN_CENTER;
            tbl.AddCell(c1);

            c1 = new PdfPCell(new Phrase("Log Interval", setFont(bfFonts, 11, 1)));
            c1.FixedHeight = 20;
            c1.HorizontalAlignment = Element.ALIGN_CENTER;
            tbl.AddCell(c1);

            c1 = new PdfPCell(new Phrase("No. of Channel", setFont(bfFonts, 11, 1)));
            c1.FixedHeight = 20;
            c1.HorizontalAlignment = Element.ALIGN_CENTER;
            tbl.AddCell(c1);

            c1 = new PdfPCell(new Phrase("Status", setFont(bfFonts, 11, 1)));
            c1.FixedHeight = 20;
            c1.HorizontalAlignment = Element.ALIGN_CENTER;
            tbl.AddCell(c1);

            // A second row of six borderless empty cells follows the titles; HeaderRows and
            // FooterRows below decide how these first two rows repeat.
            for (int initCol = 0; initCol < 6; initCol++)
            {
                c1 = new PdfPCell(new Phrase("", new Font(bfFonts, 11, 0, Color.BLACK)));
                c1.Border = 0;
                tbl.AddCell(c1);
            }
            if (myDataset.Tables[0].Rows.Count > 0)
            {
                

                // One table row per data row, numbered from 1; the column names must match the
                // procedure's result exactly, or the lookup throws and GeneratePDF shows the error
                // image.
                for (int intLP = 0; intLP < myDataset.Tables[0].Rows.Count; intLP++)
                {
                    c1 = new PdfPCell(new Phrase((intLP + 1).ToString(), new Font(bfFonts, 11, 0, Color.BLACK)));
                    c1.FixedHeight = 20;
                    c1.HorizontalAlignment = Element.ALIGN_CENTER;
                    tbl.AddCell(c1);

                    c1 = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[intLP]["Equipment Name"].ToString(), new Font(bfFonts, 11, 0, Color.BLACK)));
                    c1.FixedHeight = 20;
                    c1.HorizontalAlignment = Element.ALIGN_LEFT;
                    tbl.AddCell(c1);

                    c1 = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[intLP]["IP Address"].ToString(), new Font(bfFonts, 11, 0, Color.BLACK)));
                    c1.FixedHeight = 20;
                    c1.HorizontalAlignment = Element.ALIGN_LEFT;
                    tbl.AddCell(c1);

                    c1 = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[intLP]["EquipmnetLogRate"].ToString(), new Font(bfFonts, 11, 0, Color.BLACK)));
                    c1.FixedHeight = 20;
                    c1.HorizontalAlignment = Element.ALIGN_CENTER;
                    tbl.AddCell(c1);

                    c1 = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[intLP]["ActiveChannel"].ToString(), new Font(bfFonts, 11, 0, Color.BLACK)));
                    c1.FixedHeight = 20;
                    c1.HorizontalAlignment = Element.ALIGN_CENTER;
                    tbl.AddCell(c1);

                    c1 = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[intLP]["RecordStatus"].ToString(), new Font(bfFonts, 11, 0, Color.BLACK)));
                    c1.FixedHeight = 20;
                    c1.HorizontalAlignment = Element.ALIGN_CENTER;
                    tbl.AddCell(c1);

                }
            }
            else
            {
              

                for (int initblank = 0; initblank < 6; initblank++)
                {
                    c1 = new PdfPCell(new Phrase("", new Font(bfFonts, 11, 0, Color.BLACK)));
                    c1.FixedHeight = 15;
                    tbl.AddCell(c1);

                }

            }
            // With HeaderRows 2 and FooterRows 1, iTextSharp takes the last of the two rows as
            // footer: the title row repeats at the top of each page and the blank row at the
            // bottom.
            tbl.HeaderRows = 2;
            tbl.FooterRows = 1;
            pdfDoc.Add(tbl);

        }

        /// <summary>
        /// Page-event handler whose public fields CreateHeaderFooter fills before the document
        /// opens; it keeps its drawing position in fields shared across handlers.
        /// </summary>
        public class UserMasterEventHelper : PdfPageEventHelper
        {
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

            /// <summary>
            /// Both content bytes are taken from the same writer.DirectContent; footerTemplate is
            /// the placeholder that receives the total page count at close.
            /// </summary>
            PdfContentByte headerPdfCB;
            PdfContentByte footerPdfcb;
            PdfTemplate headerTemplate;
            PdfTemplate footerTemplate;
            public int intFontSize;
            public float pdfTableFont;
            private string text;
            public string ReportDisplaDateTimeVal;
            public BaseFont bfFonts;
            public BaseFont bfFonts1;
            private iTextSharp.text.Image imghead = null;
            private float currentLine_X_Size;
            private float currentLine_Y_Size;
            private float pageNo_X_Size;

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
                //Header Company Name and Logo
                currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(text, intFontSize + 2)) / 2;
                // GetTop(40) is 40 pt below the top edge, i.e. y = 555 on the 595 pt landscape
                // page.
                currentLine_Y_Size = document.PageSize.GetTop(40);
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                // The logo is loaded from disk on every page and placed flush with the right
                // margin, its bottom 69 pt below the top; it is added after EndText because images
                // are drawn outside a text block.
                imghead = iTextSharp.text.Image.GetInstance(HttpContext.Current.Server.MapPath(logoURL));
                imghead.SetAbsolutePosition(document.PageSize.Width - imghead.Width - document.RightMargin, document.PageSize.GetTop(69));
                headerPdfCB.EndText();
                headerPdfCB.AddImage(imghead);
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);

                //Header Address
                text = headerNote;
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(55);
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                headerPdfCB.SetColorStroke(Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // A 0.5 pt rule 70 pt below the top separates the header from the body and runs 4
                // pt past the right margin.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(70));
                headerPdfCB.Stroke();
                // Report Type
                currentLine_X_Size = document.LeftMargin;
                // The report title sits 85 pt below the top at the left margin, still within the
                // 100 pt top margin.
                currentLine_Y_Size = document.PageSize.GetTop(85);
                text = reportType;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                // PrintedBy

                if (ReportDisplaDateTimeVal == "1")
                    text = string.Empty;
                else
                    text = "Printed By - " + printedBy;

                // Centered like the company name; with the flag "1" the text is empty and the
                // position is simply the page middle.
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize)) / 2;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 45;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                // Software version

                currentLine_X_Size = document.Right - 60;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
                text = softwareVersion;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                //Footer Address
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 23;
                text = footerNote;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                headerPdfCB.SetColorStroke(Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // The footer rule sits at GetBottom(48), 48 pt above the bottom edge, just above
                // the footer note.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.Stroke();
                // Template
                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));
            }

            /// <summary>
            /// Writes "Page N of " 25 pt above the bottom edge and places footerTemplate right
            /// after it; every page shares that one template, so filling it at close shows the
            /// total on all pages.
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
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                pageNo_X_Size = currentLine_X_Size;
                footerPdfcb.AddTemplate(footerTemplate, document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize), document.PageSize.GetBottom(document.BottomMargin) - 35);
            }

            public override void OnCloseDocument(PdfWriter writer, Document document)
            {
                base.OnCloseDocument(writer, document);
                // Template coordinates start at its own origin, so the count is drawn at 0,0
                // inside it.
                currentLine_X_Size = 0;
                currentLine_Y_Size = 0;
                footerTemplate.BeginText();
                // By close the writer's page number is one past the last page, so a 3-page report
                // reads 4 and prints "3".
                text = (writer.PageNumber - 1).ToString();
                footerTemplate.SetFontAndSize(bfFonts, intFontSize);
                footerTemplate.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerTemplate.ShowText(text);
                footerTemplate.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
            }
        }

        /// <summary>
        /// This button click is the only path that builds the PDF; Page_Load only seeds session
        /// values.
        /// </summary>
        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            GeneratePDF();
        }
}
}
