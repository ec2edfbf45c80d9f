/*
 * Streams an equipment list from the database to the browser as a landscape A4 PDF when the
 * display button is clicked. GeneratePDF chooses the database from session flags and runs the
 * "EquipmentMaster_Search" procedure with session paging and search values. It then binds a
 * PdfWriter to the response, configures and opens the document through CreateHeaderFooter, and
 * fills it in ReportContent. The nested page-event helper draws the header and footer bands on
 * each page, and it fills in the "Page N of" total when the document closes. Any exception or a
 * null dataset swaps the progress image for the dataset image instead of sending a PDF.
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
    public partial class EmailSMSAlertPdfReport : System.Web.UI.Page
    {
        /// <summary>
        /// Landscape A4 is 842 by 595 points, so every header and footer coordinate below is
        /// measured against a 595-point height.
        /// </summary>
        private iTextSharp.text.Rectangle pageSize = PageSize.A4.Rotate();
        private float marginLeft = 40f;
        private float marginRight = 40f;
        /// <summary>
        /// The 100-point top margin keeps the table body below y = 495, clear of the header band
        /// that OnStartPage draws down to y = 510.
        /// </summary>
        private float marginTop = 100f;
        /// <summary>
        /// The 60-point bottom margin leaves room for the footer rule at y = 48 and the footer
        /// texts at y = 37, 25 and 15.
        /// </summary>
        private float marginBottom = 60f;
        private float pdfTableFont = 11f;
        private int intFontSize = 11;
        /// <summary>
        /// Regular and bold Times faces in Cp1252 without embedding; these are handed to the
        /// page-event helper, and the table text also uses the regular face.
        /// </summary>
        private BaseFont bfFonts = BaseFont.CreateFont("Times-Roman", "Cp1252", false);
        private BaseFont bfFonts1 = BaseFont.CreateFont("Times-Bold", "Cp1252", false);
        private string recordsFrom = string.Empty;
        private string recordsTo = string.Empty;
        private string reportdate = string.Empty;
        /// <summary>
        /// Holds the application setup flag; a value of "1" suppresses the "printed by" text.
        /// </summary>
        private string ReportDisplayDateTime = string.Empty;
        private string ReportDisplayHeaderFooterNote = string.Empty;
        private GeneralFunction objGeneralFunction = new GeneralFunction();

        protected void Page_Load(object sender, EventArgs e)
        {
            // Defaults the page size to 25 rows when the session has none, because GeneratePDF
            // reads this value unguarded as @PageSize.
            if (Session["EquipGridrowscount"] == null || Session["EquipGridrowscount"].ToString() == string.Empty)
            {
                Session["EquipGridrowscount"] = 25;
            }
            // The search text falls back to empty so that @SearchText always receives a value.
            if (Session["EquipConfigSearchText"] == null || Session["EquipConfigSearchText"].ToString() == string.Empty)
            {
                Session["EquipConfigSearchText"] = string.Empty;
            }
        }

        /// <summary>
        /// Style 1 is iTextSharp's bold flag, which the header cells pass; 0 gives normal weight.
        /// </summary>
        protected iTextSharp.text.Font setFont(BaseFont bfFonts, float fontSize, int Bold)
        {
            iTextSharp.text.Font font = new iTextSharp.text.Font(bfFonts, fontSize, Bold, iTextSharp.text.Color.BLACK);
            return font;
        }

        protected void GeneratePDF()
        {
            try
            {
                CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
                List<SqlParameter> sqlParameters = new List<SqlParameter>();
                DataSet myDataset = new DataSet();

                // Only the first session flag found is used, in the order main, archive, history;
                // if none is set, the data layer keeps its own database name.
                if (Session["IsMainDatabase"] != null)
                    objDataLayer.strDBDatabaseName = Session["IsMainDatabase"].ToString();
                else if (Session["IsArchiveDatabase"] != null)
                    objDataLayer.strDBDatabaseName = Session["IsArchiveDatabase"].ToString();
                else if (Session["IsHistoryDatabase"] != null)
                    objDataLayer.strDBDatabaseName = Session["IsHistoryDatabase"].ToString();

                // Page index 1 with the page size from the session means that only the first page
                // is reported; with the default of 25, rows 1 to 25 of the matching equipment
                // appear.
                sqlParameters.Add(objGeneralFunction.GetSqlParameter("@PageIndex", 1, SqlDbType.Int, 0, ParameterDirection.Input));
                sqlParameters.Add(objGeneralFunction.GetSqlParameter("@PageSize", Session["EquipGridrowscount"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                sqlParameters.Add(objGeneralFunction.GetSqlParameter("@SearchText", Session["EquipConfigSearchText"], SqlDbType.NVarChar, 50, ParameterDirection.Input));
                sqlParameters.Add(objGeneralFunction.GetSqlParameter("@DoorAccessType", "", SqlDbType.NVarChar, 50, ParameterDirection.Input));
                sqlParameters.Add(objGeneralFunction.GetSqlParameter("@EquipmentStatus", 0, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                sqlParameters.Add(objGeneralFunction.GetSqlParameter("@EquipmentType", "", SqlDbType.NVarChar, 20, ParameterDirection.Input));
                // BranchId must be present in the session, since ToString on a missing value
                // throws and sends control to the catch block.
                sqlParameters.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));

                myDataset = objDataLayer.GetDataSet("EquipmentMaster_Search", sqlParameters.ToArray(), "");
                // A null dataset stops the request before any PDF headers are written, and the
                // dataset image is shown instead.
                if (myDataset == null)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }

                Document pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);
                // Content type and disposition are set before the writer starts writing to
                // Response.OutputStream, so the browser shows the PDF inline.
                Response.ContentType = "application/pdf";
                Response.AddHeader("content-disposition", "inline;filename=EquipmentConfigReport.pdf");
                Response.Cache.SetCacheability(HttpCacheability.NoCache);
                // CreateHeaderFooter must run first because it attaches the writer and opens the
                // document; ReportContent can only add the table to an open document.
                CreateHeaderFooter(pdfDoc, myDataset);
                ReportContent(pdfDoc, myDataset);
                // Closing the document fires OnCloseDocument, which writes the total page count
                // into the footer template used on every page.
                pdfDoc.Close();
                Response.Flush();
                myDataset.Dispose();
                // Suppressing content and completing the request keep the page's own markup from
                // being appended after the PDF bytes.
                Response.SuppressContent = true;
                HttpContext.Current.ApplicationInstance.CompleteRequest();
            }
            catch (Exception)
            {
                // Cleared headers and content drop whatever PDF output is still buffered, so the
                // normal page renders with the dataset image visible.
                Response.ClearHeaders();
                Response.ClearContent();
                imgProcess.Visible = false;
                imgDataSet.Visible = true;
            }
        }

        protected void CreateHeaderFooter(Document pdfDoc, DataSet myDataset)
        {
            // The writer streams straight into the HTTP response, so nothing is written to disk.
            PdfWriter pdfw = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);

            UserMasterEventHelper UserMasterPageEvent = new UserMasterEventHelper();

            pdfw.PageEvent = UserMasterPageEvent;
            // CompanyName must be in the session; it is centred in bold at the top of each page.
            UserMasterPageEvent.companyName = Session["CompanyName"].ToString();
            UserMasterPageEvent.logoURL = "~/CompanyLogo/1_Logo_Small.png";
            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();
            reportdate = DateTime.Now.ToString("dd-MM-yyyy HH:mm");

            // The branch note is expected in the form "header@footer"; for example, "Head@Foot"
            // gives the header note "Head" and the footer note "Foot".
            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));
            string[] strHeaderFooterNote = ReportDisplayHeaderFooterNote.Split('@');
            UserMasterPageEvent.reportType = "Equipment List";
            
                // With the flag at "1", printedBy stays empty and the flag is passed on, so the
                // helper draws nothing at the printed-by position; otherwise the text reads as the
                // user name followed by " on " and the day-first, 24-hour timestamp.
                if (ReportDisplayDateTime == "1")
                {
                   
                    UserMasterPageEvent.printedBy = string.Empty;
                    UserMasterPageEvent.ReportDisplaDateTimeVal = ReportDisplayDateTime;
                }
                else
                {
                    UserMasterPageEvent.printedBy = Session["UserName"].ToString() +" on " + reportdate;
                }
            
            UserMasterPageEvent.softwareVersion = ConfigurationManager.AppSettings["ApplicationTitle"];
            UserMasterPageEvent.headerNote = strHeaderFooterNote[0].ToString();
            UserMasterPageEvent.footerNote = strHeaderFooterNote[1].ToString();
            UserMasterPageEvent.pdfTableFont = pdfTableFont;
            UserMasterPageEvent.bfFonts = bfFonts;
            UserMasterPageEvent.bfFonts1 = bfFonts1;
            UserMasterPageEvent.pdfTableFont = pdfTableFont;
            UserMasterPageEvent.intFontSize = intFontSize;
            // The document must be opened before content is added. The helper's OnOpenDocument
            // then creates the 50-by-50 templates that OnEndPage and OnCloseDocument use.
            pdfDoc.Open();
            UserMasterPageEvent.OnOpenDocument(pdfw, pdfDoc);

        }

        private void ReportContent(Document pdfDoc, DataSet myDataset)
        {


            // With WidthPercentage 100 the array acts as relative widths: the 762 points between
            // the 40-point margins split into 76.2 for Sr. No., 228.6 for Equipment Name and 114.3
            // for each of the other four columns.
            PdfPTable table = new PdfPTable(6);
            table.WidthPercentage = 100;
            table.SetTotalWidth(new float[] { 10f, 30f, 15f, 15f, 15f, 15f});
          
            // For Header Row
            PdfPCell pdfPCell;

            

            // A blank row is added to an empty result so that the table always has one data row;
            // that row shows "1" followed by empty cells, because DBNull.ToString returns an empty
            // string.
            if (myDataset.Tables[0].Rows.Count == 0)
            {
                DataRow dr = myDataset.Tables[0].NewRow();
                myDataset.Tables[0].Rows.Add(dr);
                dr = null;
            }

            pdfPCell = new PdfPCell(new Phrase("Sr. No.", setFont(bfFonts, 11, 1)));
            pdfPCell.FixedHeight = 20;
            pdfPCell.HorizontalAlignment = Element.ALIGN_CENTER;
            table.AddCell(pdfPCell);

            pdfPCell = new PdfPCell(new Phrase("Equipment Name", setFont(bfFonts, 11, 1)));
            pdfPCell.FixedHeight = 20;
            pdfPCell.HorizontalAlignment = Element.ALIGN_CENTER;
            table.AddCell(pdfPCell);

            pdfPCell = new PdfPCell(new Phrase("IP Address", setFont(bfFonts, 11, 1)));
            pdfPCell.FixedHeight = 20;
            pdfPCell.HorizontalAlignment = Element.ALIGN_CENTER;
            table.AddCell(pdfPCell);

            pdfPCell = new PdfPCell(new Phrase("Log Interval", setFont(bfFonts, 11, 1)));
            pdfPCell.FixedHeight = 20;
            pdfPCell.HorizontalAlignment = Element.ALIGN_CENTER;
            table.AddCell(pdfPCell);

            pdfPCell = new PdfPCell(new Phrase("No. of Channel", setFont(bfFonts, 11, 1)));
            pdfPCell.FixedHeight = 20;
            pdfPCell.HorizontalAlignment = Element.ALIGN_CENTER;
            table.AddCell(pdfPCell);

            pdfPCell = new PdfPCell(new Phrase("Status", setFont(bfFonts, 11, 1)));
            pdfPCell.FixedHeight = 20;
            pdfPCell.HorizontalAlignment = Element.ALIGN_CENTER;
            table.AddCell(pdfPCell);

            // Six borderless empty cells form a second row; because HeaderRows is 2 and FooterRows
            // is 1, iText treats this row as a footer and repeats it at the foot of each page.
            for (int i = 0; i < 6; i++)
            {
                pdfPCell = new PdfPCell(new Phrase("", new iTextSharp.text.Font(bfFonts, 11, 0, iTextSharp.text.Color.BLACK)));
                pdfPCell.Border = 0;
                table.AddCell(pdfPCell);
            }



            if (myDataset.Tables[0].Rows.Count > 0)
            {
                for (int row = 0; row < myDataset.Tables[0].Rows.Count; row++)
                {

                        // The serial number is the zero-based loop index plus one, so it restarts
                        // at 1 in every report.
                        pdfPCell = new PdfPCell(new Phrase((row + 1).ToString(), new iTextSharp.text.Font(bfFonts, 11, 0, iTextSharp.text.Color.BLACK)));
                        pdfPCell.FixedHeight = 20;
                        pdfPCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        table.AddCell(pdfPCell);
                        
                        // Column names must match the procedure's result set exactly, including
                        // "EquipmnetLogRate"; a mismatched name throws and ends in GeneratePDF's
                        // catch block.
                        pdfPCell = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[row]["Equipment Name"].ToString(), new iTextSharp.text.Font(bfFonts, 11, 0, iTextSharp.text.Color.BLACK)));
                        pdfPCell.FixedHeight = 20;
                        pdfPCell.HorizontalAlignment = Element.ALIGN_LEFT;
                        table.AddCell(pdfPCell);

                        pdfPCell = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[row]["IP Address"].ToString(), new iTextSharp.text.Font(bfFonts, 11, 0, iTextSharp.text.Color.BLACK)));
                        pdfPCell.FixedHeight = 20;
                        pdfPCell.HorizontalAlignment = Element.ALIGN_LEFT;
                        table.AddCell(pdfPCell);

                        pdfPCell = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[row]["EquipmnetLogRate"].ToString(), new iTextSharp.text.Font(bfFonts, 11, 0, iTextSharp.text.Color.BLACK)));
                        pdfPCell.FixedHeight = 20;
                        pdfPCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        table.AddCell(pdfPCell);

                        pdfPCell = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[row]["ActiveChannel"].ToString(), new iTextSharp.text.Font(bfFonts, 11, 0, iTextSharp.text.Color.BLACK)));
                        pdfPCell.FixedHeight = 20;
                        pdfPCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        table.AddCell(pdfPCell);

                        pdfPCell = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[row]["RecordStatus"].ToString(), new iTextSharp.text.Font(bfFonts, 11, 0, iTextSharp.text.Color.BLACK)));
                        pdfPCell.FixedHeight = 20;
                        pdfPCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        table.AddCell(pdfPCell);

                }
            }
            else
            {
                for (int rows = 0; rows < 6; rows++)
                {
                        pdfPCell = new PdfPCell(new Phrase("", new iTextSharp.text.Font(bfFonts, 11, 0, iTextSharp.text.Color.BLACK)));
                        pdfPCell.FixedHeight = 15;
                        table.AddCell(pdfPCell);
                }
            }

            // Of the two header rows, the first (the column titles) repeats at the top of each
            // page when the table breaks across pages.
            table.HeaderRows = 2;

            table.FooterRows = 1;

            pdfDoc.Add(table);
        }



        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            GeneratePDF();
        }

       

        /// <summary>
        /// Page-event helper whose public fields must be filled in by CreateHeaderFooter before
        /// pages start, because every drawing method reads them.
        /// </summary>
        public class UserMasterEventHelper : PdfPageEventHelper
        {
            public int intFontSize;
            public float pdfTableFont;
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
            public string ReportDisplaDateTimeVal = string.Empty;
            public BaseFont bfFonts;
            public BaseFont bfFonts1;
            
            private string text;
            /// <summary>
            /// Both content handles are the writer's direct content, so header and footer drawing
            /// share the same page layer.
            /// </summary>
            private PdfContentByte headerPdfCB;
            private PdfContentByte footerPdfcb;
            private iTextSharp.text.Image imghead;
           
            /// <summary>
            /// The footer template is a placeholder for the total page count; it is drawn on each
            /// page and its content is written only at close.
            /// </summary>
            private PdfTemplate headerTemplate;
            private PdfTemplate footerTemplate;
            private float currentLine_X_Size;
            private float currentLine_Y_Size;
            private float pageNo_X_Size;

            public override void OnOpenDocument(PdfWriter writer, Document document)
            {
                headerPdfCB = writer.DirectContent;
                // Templates are created here because OnEndPage and OnCloseDocument assume
                // footerTemplate exists.
                headerTemplate = headerPdfCB.CreateTemplate(50, 50);
                footerPdfcb = writer.DirectContent;
                footerTemplate = footerPdfcb.CreateTemplate(50, 50);
            }

            public override void OnStartPage(PdfWriter writer, Document document)
            {
                base.OnStartPage(writer, document);
                text = companyName;

                // Centres the company name: for example, a name 200 points wide at size 13 starts
                // at (842 − 200) / 2 = 321, with the baseline at 595 − 40 = 555.
                currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(text, intFontSize + 2)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(40);
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                // The logo path is resolved through the current HTTP context, so the helper only
                // works inside a web request; the image is right-aligned at the right margin with
                // its bottom at y = 526.
                imghead = iTextSharp.text.Image.GetInstance(HttpContext.Current.Server.MapPath(logoURL));
                imghead.SetAbsolutePosition((document.PageSize.Width - imghead.Width - document.RightMargin), document.PageSize.GetTop(69));
                headerPdfCB.EndText();
                headerPdfCB.AddImage(imghead);
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);


                text = headerNote;

               // The header note is centred in regular type at y = 540, between the company name
               // and the rule.
               currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize)) / 2;
               currentLine_Y_Size = document.PageSize.GetTop(55);
               headerPdfCB.BeginText();
               headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
               headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
               headerPdfCB.ShowText(text);
               headerPdfCB.EndText();
               currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);


               // Setting Line

                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // The rule at y = 525 runs from the left margin to 806, which is 4 points past the
                // right margin.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(70));
                headerPdfCB.Stroke();

                
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(85);
                // The report title is set in bold at the left margin, at y = 510.
                text = reportType;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                if (ReportDisplaDateTimeVal == "1")
                    text = string.Empty;
                else
                    text = "Printed By - " + printedBy;


                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize)) / 2;
                // Footer texts are placed relative to the bottom margin: with 60 points, the
                // printed-by line sits at y = 15, the version at y = 25 and the footer note at y =
                // 37.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 45;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                // The version text starts 60 points before the right margin, at 802 − 60 = 742.
                currentLine_X_Size = document.Right - 60;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
                text = softwareVersion;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 23;
                text = footerNote;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);


                // Setting Line

                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // The footer rule sits at y = 48, above the footer note.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.Stroke();

                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));
            }

           public override void OnEndPage(PdfWriter writer, Document document)
            {
                base.OnEndPage(writer, document);

                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;


                // Writes "Page N of " at the left margin, y = 25; the total is added later through
                // the template.
                text = "Page " + writer.PageNumber + " of ";
                footerPdfcb.BeginText();
                footerPdfcb.SetFontAndSize(bfFonts, intFontSize);
                footerPdfcb.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerPdfcb.ShowText(text);
                footerPdfcb.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
              
                pageNo_X_Size = currentLine_X_Size;

                // The shared template is placed right after the "of " text on every page, so all
                // pages show the same total once OnCloseDocument fills it in.
                footerPdfcb.AddTemplate(footerTemplate, document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize), document.PageSize.GetBottom(document.BottomMargin) - 35);
            }

            public override void OnCloseDocument(PdfWriter writer, Document document)
            {
                base.OnCloseDocument(writer, document);


                currentLine_X_Size = 0;
                currentLine_Y_Size = 0;
                footerTemplate.BeginText();
                // The total drawn is the writer's page number minus one, because at close time
                // that number has moved past the last page; for a three-page report the writer
                // reports 4 and the template shows "3".
                text = (writer.PageNumber - 1).ToString();
                footerTemplate.SetFontAndSize(bfFonts, intFontSize);
                // Coordinates here are relative to the template's origin, which OnEndPage has
                // already placed after "Page N of ".
                footerTemplate.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerTemplate.ShowText(text);
                footerTemplate.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
            }
        }
    }
}
