/*
 * Builds a landscape A4 PDF of equipment audit-trail records that are marked reviewed or approved,
 * and streams it straight into the HTTP response. Page_Load fills in defaults for the RAAT*
 * session filters and turns the status into "R" or "A". The button click runs GeneratePDF, which
 * reads those session values into stored-procedure parameters and fills a DataSet. It then calls
 * CreateHeaderFooter to attach a PdfWriter and the page-event helper, and after that ReportContent
 * to add the table. UserAuditTrailEventHelper draws the header and footer on every page and writes
 * the "Page N of" total into a shared template when the document closes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System.Data;
using System.Data.SqlClient;
using System.Configuration;
using System.Web.UI.HtmlControls;
using System.Threading;

namespace TalveNor.ICDAS_3_0.App_Reports
{
    public partial class ReviewedApprovedAuditTrailPdfReport : System.Web.UI.Page
    {
        # region Globals User Defined

        /// <summary>
        /// A4 rotated to landscape is 842 by 595 points, and every header and footer coordinate
        /// below is measured from these edges.
        /// </summary>
        private iTextSharp.text.Rectangle pageSize = iTextSharp.text.PageSize.A4.Rotate();

        /// <summary>
        /// The 135-point top margin keeps the table clear of the header band, which is drawn
        /// between GetTop(40) and GetTop(125). The 60-point bottom margin leaves room for the
        /// footer lines drawn below it.
        /// </summary>
        private float marginLeft = 40;
        private float marginRight = 40;
        private float marginTop = 135;
        private float marginBottom = 60;
        /// <summary>
        /// pdfTableFont sizes the table cells, and intFontSize sizes the header and footer text.
        /// The company name uses intFontSize + 2, which is 13.
        /// </summary>
        private float pdfTableFont = 11;
        int intFontSize = 11;
        /// <summary>
        /// Times Roman is the regular font and Times Bold is bfFonts1, both in CP1252 and neither
        /// embedded. The same instances are handed to the event helper.
        /// </summary>
        iTextSharp.text.pdf.BaseFont bfFonts = iTextSharp.text.pdf.BaseFont.CreateFont(BaseFont.TIMES_ROMAN, BaseFont.CP1252, false);
        iTextSharp.text.pdf.BaseFont bfFonts1 = iTextSharp.text.pdf.BaseFont.CreateFont(BaseFont.TIMES_BOLD, BaseFont.CP1252, false);
        private string recordsFrom = string.Empty;
        private string recordsTo = string.Empty;

        string reportdate = string.Empty;
        private string ReportDisplayDateTime = string.Empty;
        private string ReportDisplayHeaderFooterNote = string.Empty;

        GeneralFunction objGeneralFunction = new GeneralFunction();

        #endregion
     
        /// <summary>
        /// With no BranchId in session, the page only shows imgSession and stops. Otherwise, on the
        /// first load, it gives each filter key a default so that GeneratePDF's ToString calls do
        /// not fail on a missing value.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            if (Session["BranchId"] == null)
            {
                imgSession.Visible = true;
                return;
            }
            else
            {
                if (!IsPostBack)
                {
                    // "0" is the default order and is sent to the procedure as a TinyInt.
                    if (Session["RAATOrderBy"] == null)
                        Session["RAATOrderBy"] = "0";
                    if (Session["RAATFilterParameter"] == null)
                        Session["RAATFilterParameter"] = string.Empty;
                    if (Session["RAATUserList"] == null)
                        Session["RAATUserList"] = string.Empty;
                    if (Session["RAATEquipmentList"] == null)
                        Session["RAATEquipmentList"] = string.Empty;
                    if (Session["RAATEquipmentName"] == null)
                        Session["RAATEquipmentName"] = string.Empty;

                    if (Session["RAATReportFromDate"] == null)
                        Session["RAATReportFromDate"] = string.Empty;
                    if (Session["RAATReportToDate"] == null)
                        Session["RAATReportToDate"] = string.Empty;

                    // Session["RAATStatus"] must already be set by the calling page. "0" or "R"
                    // selects the reviewed report ("R"); any other value selects the approved report
                    // ("A"). The value is rewritten only on the first load, so postbacks keep "R"
                    // or "A".
                    if (Session["RAATStatus"].ToString() == "0" || Session["RAATStatus"].ToString() == "R")
                    {
                        Session["RAATStatus"] = "R";
                        Session["RAATReportName"] = "Equipment Audit Trail Reviewed Report";
                    }
                    else
                    {
                        Session["RAATStatus"] = "A";
                        Session["RAATReportName"] = "Equipment Audit Trail Approved Report";
                    }
                }
            }
        }
        protected void Page_LoadComplete(object sender, EventArgs e)
        {           
        }
       
        #region PDF Custom Functions
        /// <summary>
        /// Returns a black font from the given base font, size and style flags.
        /// </summary>
        protected iTextSharp.text.Font setFont(iTextSharp.text.pdf.BaseFont bfFonts, float fontSize, int Bold)
        {
            iTextSharp.text.Font PdfTableHeaderFont = new iTextSharp.text.Font(bfFonts, fontSize, Bold, Color.BLACK);
            return PdfTableHeaderFont;
        }

        #endregion

        #region Generate PDF
        /// <summary>
        /// Any exception after the data call clears the response and shows imgDataSet instead of a
        /// PDF. On success the request ends right after the PDF bytes, so no page markup follows
        /// them.
        /// </summary>
        protected void GeneratePDF()
        {
            System.Threading.Thread.Sleep(5000);

            try
            {
                DSIT_DataLayer objDSITDL = new DSIT_DataLayer();
                List<SqlParameter> arlParameters = new List<SqlParameter>();

                DataSet dsReport = new DataSet();

                // The first of the main, archive and history session keys that is present picks
                // the database. If none is present, the data layer keeps its own default.
                if (Session["IsMainDatabase"] != null)
                    objDSITDL.strDBDatabaseName = Session["IsMainDatabase"].ToString();
                else if (Session["IsArchiveDatabase"] != null)
                    objDSITDL.strDBDatabaseName = Session["IsArchiveDatabase"].ToString();
                else if (Session["IsHistoryDatabase"] != null)
                    objDSITDL.strDBDatabaseName = Session["IsHistoryDatabase"].ToString();

                // Every value goes in as a session string and the parameter helper types it. The
                // from and to dates must parse as DateTime, because CreateHeaderFooter converts
                // them again for display.
                arlParameters.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                arlParameters.Add(objGeneralFunction.GetSqlParameter("@ReportFromDate", Session["RAATReportFromDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
                arlParameters.Add(objGeneralFunction.GetSqlParameter("@ReportToDate", Session["RAATReportToDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
                arlParameters.Add(objGeneralFunction.GetSqlParameter("@UserList", Session["RAATUserList"].ToString(), SqlDbType.VarChar, 4000, ParameterDirection.Input));
                arlParameters.Add(objGeneralFunction.GetSqlParameter("@EquipmentList", Session["RAATEquipmentName"].ToString(), SqlDbType.VarChar, 4000, ParameterDirection.Input));
                arlParameters.Add(objGeneralFunction.GetSqlParameter("@FilterParameter", Session["RAATFilterParameter"].ToString(), SqlDbType.VarChar, 100, ParameterDirection.Input));
                arlParameters.Add(objGeneralFunction.GetSqlParameter("@ReviewedApproved", Session["RAATStatus"].ToString(), SqlDbType.VarChar, 100, ParameterDirection.Input));            
                arlParameters.Add(objGeneralFunction.GetSqlParameter("@OrderBy", Session["RAATOrderBy"].ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));


                // A null DataSet is treated as "no data": the progress image is hidden and
                // imgDataSet is shown.
                dsReport = objDSITDL.GetDataSet("EquipmentMasterLogReviewApproveAuditTrail_rpt", arlParameters.ToArray(), "");
                if (dsReport == null)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }
                // CreateHeaderFooter must run before ReportContent, because it creates the writer
                // on the response stream and opens the document that ReportContent adds to.
                Document pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);
                Response.ContentType = "application/pdf";
                Response.AddHeader("content-disposition", "inline;" + "filename=ReviewedApprovedAuditTrailReport.pdf");
                Response.Cache.SetCacheability(HttpCacheability.NoCache);
                this.CreateHeaderFooter(pdfDoc, dsReport);
                this.ReportContent(pdfDoc, dsReport);
                // Closing the document fires OnCloseDocument, which writes the total page count
                // into the footer template before the bytes are flushed.
                pdfDoc.Close();
                Response.Flush();
                dsReport.Dispose();
                // SuppressContent and CompleteRequest stop the normal page rendering, so no HTML
                // is appended after the PDF already flushed to the client.
                Response.SuppressContent = true;
                HttpContext.Current.ApplicationInstance.CompleteRequest();
            }
            catch (Exception)
            {
                // Clearing the headers and content drops the PDF content type and any partial
                // output, so the page renders normally with the error image.
                Response.ClearHeaders();
                Response.ClearContent();
                imgProcess.Visible = false;
                imgDataSet.Visible = true;
            }
        }

        #region Create Header and Footer of the PDF
        /// <summary>
        /// Binds a PdfWriter to the response, copies report labels, filters, notes and fonts into a
        /// new event helper, then opens the document. The helper's fields must all be set before
        /// Open, because the page events read them when pages are drawn.
        /// </summary>
        protected void CreateHeaderFooter(iTextSharp.text.Document pdfDoc, DataSet myDataset)
        {
            // The page event is set before pdfDoc.Open, so the header and footer drawing also
            // applies to the first page.
            PdfWriter wri = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);
            UserAuditTrailEventHelper eventHelper = new UserAuditTrailEventHelper();
            wri.PageEvent = eventHelper;

            eventHelper.companyName = Session["CompanyName"].ToString();
            eventHelper.logoURL = "~/CompanyLogo/1_Logo_Small.png";
            eventHelper.reportType = Session["RAATReportName"].ToString();
            // Shown in dd-MM-yyyy HH:mm form. A session value that Convert.ToDateTime cannot parse
            // throws here, and GeneratePDF's catch handles it.
            eventHelper.filterFrom = Convert.ToDateTime(Session["RAATReportFromDate"].ToString()).ToString("dd-MM-yyyy HH:mm");
            eventHelper.filterTo = Convert.ToDateTime(Session["RAATReportToDate"].ToString()).ToString("dd-MM-yyyy HH:mm");

            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();
            reportdate = System.DateTime.Now.ToString("dd-MM-yyyy HH:mm");
            // Returns the branch header and footer notes as one string with the two parts
            // separated by '@'.
            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));

            // Index 0 becomes the header note and index 1 the footer note. A note with no '@'
            // makes index 1 out of range, and GeneratePDF's catch then replaces the PDF with the
            // error image.
            string[] ReportDisplayHeaderFooterNoteArr = ReportDisplayHeaderFooterNote.Split('@');

            // This runs before ReportContent adds its placeholder row, so an empty result still
            // leaves the Records From and Records To values blank.
            if (myDataset.Tables[0].Rows.Count == 0)
            {
                eventHelper.recordsFrom = string.Empty;
                eventHelper.recordsTo = string.Empty;
            }
            else
            {
                // Records From joins columns 1 and 2 of the first row with a space, and Records To
                // does the same for the last row. With a single row, both show the same text.
                eventHelper.recordsFrom = myDataset.Tables[0].Rows[0][1].ToString() + ' ' + myDataset.Tables[0].Rows[0][2].ToString() ;
                eventHelper.recordsTo = myDataset.Tables[0].Rows[myDataset.Tables[0].Rows.Count - 1][1].ToString() + ' ' + myDataset.Tables[0].Rows[myDataset.Tables[0].Rows.Count - 1][2].ToString();
            }
            // Setting value "1" hides the printed-by line, because the helper then draws an empty
            // footer string. Any other value gives text such as "Printed By - <user> on
            // <dd-MM-yyyy HH:mm>".
            if (ReportDisplayDateTime == "1")
            {
                eventHelper.printedBy = string.Empty;
                eventHelper.ReportDisplaDateTimeVal = ReportDisplayDateTime;
            }
            else
            {
                eventHelper.printedBy = Session["UserName"].ToString() + " on " + reportdate;
            }
           
            eventHelper.softwareVersion = ConfigurationManager.AppSettings["ApplicationTitle"];
            eventHelper.headerNote = ReportDisplayHeaderFooterNoteArr[0].ToString();
            eventHelper.footerNote = ReportDisplayHeaderFooterNoteArr[1].ToString();
            eventHelper.pdfTableFont = pdfTableFont;
            eventHelper.bfFonts = bfFonts;
            eventHelper.bfFonts1 = bfFonts1;
            eventHelper.intFontSize = intFontSize;
            pdfDoc.Open();
            // Creates the direct-content handles and the 50x50 templates that the page events draw
            // through, including the one that later receives the page total.
            eventHelper.OnOpenDocument(wri, pdfDoc);
        }
        #endregion

        /// <summary>
        /// Adds a 10-column table. Its first two rows are the column captions and a zero-height
        /// row, and these repeat on each page. The data rows follow.
        /// </summary>
        private void ReportContent(iTextSharp.text.Document pdfDoc, DataSet myDataset)
        {
            PdfPTable table = new PdfPTable(10);
            table.WidthPercentage = 100;
            // With WidthPercentage 100, these widths act as proportions of the 762-point text
            // width, which is 842 minus two 40-point margins. For example, column 0 gets 30/610 of
            // it, about 37 points.
            table.SetTotalWidth(new float[] { 30, 50, 50, 100, 100, 50, 50, 50, 50, 80 });

            PdfPCell cell;

            /*if Print Last Record of report-Start*/
             if (myDataset.Tables[0].Rows.Count == 0)
            {
                // An empty result gets one blank row, so the table still prints a body row under
                // the captions instead of only a header.
                DataRow drow = myDataset.Tables[0].NewRow();
                myDataset.Tables[0].Rows.Add(drow);
                drow = null;
            }
            /*if Print Last Record of report-End*/

            /*FOR PDF REPORT HEADER START*/
            for (int col = 0; col < myDataset.Tables[0].Columns.Count; col++)
            {
                // The captions are the DataTable column names in bold, centred, on a fixed
                // 20-point row.
                cell = new PdfPCell(new Phrase(myDataset.Tables[0].Columns[col].ToString(), new iTextSharp.text.Font(bfFonts1, pdfTableFont, 0, Color.BLACK)));
                    cell.FixedHeight = 20f;                      
                cell.HorizontalAlignment = 1;
                table.AddCell(cell);
            }
            // This zero-height row keeps only its bottom border. It is the row FooterRows takes as
            // the footer, so its border closes the table at the foot of every page.
            for (int col = 0; col < myDataset.Tables[0].Columns.Count; col++)
            {
                cell = new PdfPCell(new Phrase("", new iTextSharp.text.Font(bfFonts, pdfTableFont, 0, Color.BLACK)));                
                cell.FixedHeight = 0f;
                cell.BorderWidthTop = 0;
                table.AddCell(cell);

            }
            /*FOR PDF REPORT HEADER END*/
            if (myDataset.Tables[0].Rows.Count > 0)
            {
                /*Bind Rows-Start*/
                for (int rows = 0; rows < myDataset.Tables[0].Rows.Count; rows++)
                {
                    for (int col = 0; col < myDataset.Tables[0].Columns.Count; col++)
                    {
                        cell = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[rows][col].ToString(), new iTextSharp.text.Font(bfFonts, pdfTableFont, 0, Color.BLACK)));
                        // Data cells have no top or bottom border, so rows run together with only
                        // vertical lines between columns. The horizontal line at the bottom comes
                        // from the footer row.
                        cell.BorderWidthBottom = 0;
                        cell.BorderWidthTop = 0;
                        // Columns 0, 1, 2, 6 and 8 are centred, and the rest keep the default left
                        // alignment.
                        if (col == 0 || col == 1 || col == 2 || col == 6 || col == 8)
                            cell.HorizontalAlignment = 1;

                        table.AddCell(cell);
                    }
                }
                /*Bind Rows-End*/
            }
            else
            {
                for (int col = 0; col < myDataset.Tables[0].Columns.Count; col++)
                {
                    cell = new PdfPCell(new Phrase("", new iTextSharp.text.Font(bfFonts, pdfTableFont, 0, Color.BLACK)));                    
                    cell.FixedHeight = 15f;
                    cell.BorderWidthBottom = 0;
                    cell.BorderWidthTop = 50f;
                    table.AddCell(cell);
                }

            }
            

            // The caption row and the zero-height row repeat at the top of each page.
            table.HeaderRows = 2; // this is the end of the table header
            
            // FooterRows counts back from the end of the header rows. The zero-height second row
            // is therefore repeated at the bottom of each page rather than the top.
            table.FooterRows = 1;
            pdfDoc.Add(table);
        }

        #endregion

        #region Button Event
        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            GeneratePDF();
        }
        #endregion

        #region User Defined PdfPageEventHelper class for header and footer creation
        /// <summary>
        /// Draws the header and footer text directly on each page. Its public fields are set by
        /// CreateHeaderFooter before the document opens. The page count goes into a template that
        /// is placed on every page and filled once when the document closes.
        /// </summary>
        public class UserAuditTrailEventHelper : PdfPageEventHelper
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
            /// Both handles come from writer.DirectContent, so header and footer drawing share the
            /// same page layer.
            /// </summary>
            private PdfContentByte headerPdfCB;
            private PdfContentByte footerPdfcb;
            private PdfTemplate headerTemplate;
            private PdfTemplate footerTemplate;

            public int intFontSize;
            public float pdfTableFont;
            /// <summary>
            /// text and the currentLine_* fields are scratch values reused by each drawing step.
            /// Every step sets the position it needs before drawing.
            /// </summary>
            string text = string.Empty;

            public string ReportDisplaDateTimeVal;
       
            #region Global User Defined

            public BaseFont bfFonts;
            public BaseFont bfFonts1;

            iTextSharp.text.Image imghead;
            float currentLine_X_Size;
            float currentLine_Y_Size;
            float pageNo_X_Size;

            #endregion
            #region Overload- PdfPageEventHelper
            /// <summary>
            /// Templates are 50 by 50 points, which is enough for the page-count digits drawn at
            /// their origin.
            /// </summary>
            public override void OnOpenDocument(PdfWriter writer, Document document)
            {
                headerPdfCB = writer.DirectContent;
                headerTemplate = headerPdfCB.CreateTemplate(50, 50);
                footerPdfcb = writer.DirectContent;
                footerTemplate = footerPdfcb.CreateTemplate(50, 50);
            }
            /// <summary>
            /// Runs as each page starts and draws all fixed header and footer text for that page,
            /// outside the margins the table uses.
            /// </summary>
            public override void OnStartPage(PdfWriter writer, Document document)
            {
                base.OnStartPage(writer, document);

                //Text Part Start
                text = companyName;

                // Centres the company name. For example, a name 200 points wide at size 13 gives x
                // = (842 - 200) / 2 = 321, on the baseline GetTop(40) = 555.
                currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(companyName, intFontSize + 2)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(40);

                headerPdfCB.BeginText();

                // Specify Font Type/Style and Font Size
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);

                // Place Text At Specified Coordinate
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);

                // Display Text At Specified Coordinate
                headerPdfCB.ShowText(text);

                // Company Logo
                imghead = iTextSharp.text.Image.GetInstance(System.Web.HttpContext.Current.Server.MapPath(logoURL));

                // Right-aligns the logo inside the right margin, with its lower edge at GetTop(69)
                // = 526, just above the separator line. The image is loaded again for each page.
                imghead.SetAbsolutePosition(document.PageSize.Width - imghead.Width - document.RightMargin, document.PageSize.GetTop(69));
                headerPdfCB.EndText();
                headerPdfCB.AddImage(imghead);


                //Text Part End

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);


                //Header Notes Start
                text = headerNote;
                // The header note is centred in the regular font at GetTop(55) = 540.
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(headerNote, intFontSize)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(55);

                headerPdfCB.BeginText();

                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);

                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);

                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                //Header Notes End

                headerPdfCB.SetColorStroke(Color.BLACK);
                // A 0.5-point rule at GetTop(70) = 525 runs from x = 40 to 806, which is 4 points
                // past the right margin.
                headerPdfCB.SetLineWidth(0.5f);
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(70));
                headerPdfCB.Stroke();

                currentLine_X_Size = document.LeftMargin;
                // The report title is left-aligned at GetTop(85) = 510.
                currentLine_Y_Size = document.PageSize.GetTop(85);

                text = reportType;

                headerPdfCB.BeginText();

                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);

                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);

                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size = 0;
                // The filter row sits at GetTop(105) = 490.
                currentLine_Y_Size = document.PageSize.GetTop(105);

                //============================================

                currentLine_X_Size = document.LeftMargin;

                text = "Filter From";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);               
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);              
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                // The value starts 25 points after the end of the "Filter From" label.
                currentLine_X_Size += 25;
                
                headerPdfCB.BeginText();              
                
                text = ": " + filterFrom;
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);                
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);                
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                // The second pair starts at x = 280, which is the left margin plus 240, so that it
                // lines up with "Records To" on the row below.
                currentLine_X_Size = document.LeftMargin + 240;

                //============================================


                headerPdfCB.BeginText();
                
              
                text = "Filter To";
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);               
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);               
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                currentLine_X_Size += 38;
                

                headerPdfCB.BeginText();
             
                text = ": " + filterTo;
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);               
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);               
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

               //============================================

                currentLine_X_Size = 0;
                // The records row sits at GetTop(125) = 470, 10 points above the 460-point top of
                // the text area.
                currentLine_Y_Size = document.PageSize.GetTop(125);

                //============================================
                currentLine_X_Size = document.LeftMargin;

                text = "Records From";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);                
                headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);              
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                // The value starts 10 points after the "Records From" label, while "Records To"
                // below uses a 25-point gap.
                currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize);
                
                currentLine_X_Size += 10;
             
                headerPdfCB.BeginText();
                
                text = ": " + recordsFrom;
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);               
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);              
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size = document.LeftMargin + 240;

                //============================================

                headerPdfCB.BeginText();                
              
                text = "Records To";
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);                
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);               
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size += 25;

                headerPdfCB.BeginText();
                
                text = ": " + recordsTo;
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);                
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);               
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                //=================================


                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(85);

                text = reportType;

                headerPdfCB.BeginText();

                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);

                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);

                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                #region Footer Part

                //Footer-1			
                if (ReportDisplaDateTimeVal == "1")
                    text = string.Empty;
                else
                    text = "Printed By - " + printedBy;
                // The printed-by line is centred on the baseline GetBottom(60) - 35 = 25, the same
                // line as the page number and the version text.
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize)) / 2;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                //Footer-2
                currentLine_X_Size = document.Right - 60;
                // The version text starts at document.Right - 60, which is 802 - 60 = 742.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
                text = softwareVersion;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                //Footer-3
                currentLine_X_Size = document.LeftMargin;
                // The footer note is left-aligned at y = 37, between the footer rule and the
                // page-number line.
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
                // The footer rule is at GetBottom(60 - 12) = 48 and runs from x = 40 to 802.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.Stroke();


                #endregion

                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));
            }
            /// <summary>
            /// Draws "Page N of " at the end of each page. It then places the shared footer
            /// template right after that text, so the total written at close appears on every page.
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
                // The template's origin goes at x = 40 plus the width of "Page N of ", on the same
                // 25-point baseline, so the total follows the text directly.
                footerPdfcb.AddTemplate(footerTemplate, document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize),
                document.PageSize.GetBottom(document.BottomMargin) - 35);
            }
            /// <summary>
            /// Writes the page total once into the shared footer template. Every page that placed
            /// the template shows this number.
            /// </summary>
            public override void OnCloseDocument(PdfWriter writer, Document document)
            {
                base.OnCloseDocument(writer, document);
                currentLine_X_Size = 0;
                currentLine_Y_Size = 0;

                footerTemplate.BeginText();

                // At close, PageNumber has already moved one past the last page, so subtracting
                // one gives the total. For example, after three pages it reads 4 and "3" is
                // written.
                text = ((writer.PageNumber - 1).ToString());

                footerTemplate.SetFontAndSize(bfFonts, intFontSize);               
                footerTemplate.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);              
                footerTemplate.ShowText(text);

                footerTemplate.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
            }

            #endregion
        }
        #endregion
    }
}
