/*
 * Builds a user-list PDF and streams it inline in the HTTP response when the display button is
 * pressed. GeneratePDF fetches rows through App_Users_Rpt using decrypted query-string values.
 * CreateHeaderFooter then binds a PdfWriter to the response stream, attaches UserMasterEventHelper
 * and opens the document, and only after that can ReportContent add the table. The helper paints
 * the header and footer on every page and writes the total page count when the document closes. On
 * a failure the response is reset to HTML and the error image is shown.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Data.SqlClient;
using System.Xml.XPath;
using System.Data;
using System.Configuration;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System.Web.UI.DataVisualization.Charting;
using System.Web.Services;
using System.Resources;

namespace TalveNor.ICDAS_3_0.App_Reports
{
    public partial class UserMasterPdfReport : System.Web.UI.Page
    {
        #region PDF Variables
        /// <summary>
        /// A4 portrait with a 100-point top margin and a 60-point bottom margin, leaving room for
        /// the header drawn 40 to 85 points below the top edge and for the footer lines drawn below
        /// the bottom margin.
        /// </summary>
        Rectangle pageSize = PageSize.A4;
        float marginLeft = 40;
        float marginRight = 40;
        float marginTop = 100;
        float marginBottom = 60;
        float pdfTableFont = 11;
        int intFontSize = 11;
        /// <summary>
        /// Times Roman regular and bold in the CP1252 encoding, not embedded; both are handed to
        /// the page-event helper so the header, footer and table use the same faces.
        /// </summary>
        BaseFont bfFonts = BaseFont.CreateFont(BaseFont.TIMES_ROMAN, BaseFont.CP1252, false);
        BaseFont bfFonts1 = BaseFont.CreateFont(BaseFont.TIMES_BOLD, BaseFont.CP1252, false);
        //Parameter Passed From Front End
        string recordsFrom = string.Empty;
        string recordsTo = string.Empty;
        string reportdate = string.Empty;
        string ReportDisplayDateTime = string.Empty;
        string ReportDisplayHeaderFooterNote = string.Empty;
        #endregion
        GeneralFunction objGeneralFunction = new GeneralFunction();
        #region Page Load
        protected void Page_Load(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// The int style goes straight to iTextSharp's Font, where 0 is normal and 1 is bold; the
        /// colour is always black.
        /// </summary>
        protected Font setFont(BaseFont bfFonts, float fontSize, int Bold)
        {
            Font newFont = new Font(bfFonts, fontSize, Bold, Color.BLACK);
            return newFont;
        }

        protected void GeneratePDF()
        {
            #region Get And Generate Data

            try
            {
                CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
                List<SqlParameter> ParaList = new List<SqlParameter>();
                DataSet dt = new DataSet();

                // The page index is fixed at 1, so the report holds the first PageSize rows that
                // match the search text and selection. Each query-string value is decrypted and
                // then URL-decoded; a missing key throws and ends in the catch below.
                ParaList.Add(objGeneralFunction.GetSqlParameter("@PageIndex", 1, SqlDbType.Int, 0, ParameterDirection.Input));
                ParaList.Add(objGeneralFunction.GetSqlParameter("@PageSize", Server.UrlDecode(clsCryptography.Decrypt(Request.QueryString["PageSize"].ToString())), SqlDbType.BigInt, 0, ParameterDirection.Input));
                ParaList.Add(objGeneralFunction.GetSqlParameter("@SearchText", Server.UrlDecode(clsCryptography.Decrypt(Request.QueryString["Searchtext"].ToString())), SqlDbType.NVarChar, 50, ParameterDirection.Input));
                ParaList.Add(objGeneralFunction.GetSqlParameter("@SelectedRecord", Server.UrlDecode(clsCryptography.Decrypt(Request.QueryString["SelectedRecord"].ToString())), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                dt = objDataLayer.GetDataSet("App_Users_Rpt", ParaList.ToArray(),"");
                // A null data set hides the progress image, shows the data-set image and writes no
                // PDF.
                if (dt == null)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }
                //Create Document
                Document pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);
                // The headers are set before CreateHeaderFooter because the writer it creates
                // writes straight into Response.OutputStream.
                Response.ContentType = "application/pdf";
                Response.AddHeader("content-disposition", "inline;filename=UserMasterReport.pdf");
                Response.Cache.SetCacheability(HttpCacheability.NoCache);
                CreateHeaderFooter(pdfDoc, dt);
                ReportContent(pdfDoc, dt);
                // Closing the document fires OnCloseDocument, which writes the page total, and
                // finishes writing the PDF to the response.
                pdfDoc.Close();
                Response.Flush();
                dt.Dispose();
                // Suppressing content and completing the request keep the page's own HTML from
                // being appended after the PDF bytes.
                Response.SuppressContent = true;
                Context.ApplicationInstance.CompleteRequest();
            }
            catch (Exception exc)
            {
                System.Diagnostics.Trace.TraceError(exc.ToString());
                // Clears what was buffered and switches back to HTML, so the page renders with the
                // error image in place of the PDF.
                Response.Clear();
                Response.ClearHeaders();
                Response.ContentType = "text/html";
                imgProcess.Visible = false;
                imgDataSet.Visible = true;
            }

            #endregion
        }
        #endregion

        /// <summary>
        /// Page-event helper that draws header and footer text straight onto each page. Its public
        /// fields must be set before the document opens, because OnStartPage reads them for the
        /// first page.
        /// </summary>
        public class UserMasterEventHelper : PdfPageEventHelper
        {
            #region Variables And Constructor
            public string companyName = string.Empty;
            public string logoURL = string.Empty;
            public string reportType = string.Empty;
            public string filterFrom = string.Empty;
            public string filterTo = string.Empty;
            public string recordsFrom = string.Empty;
            public string recordsTo = string.Empty;
            //Above Are The Filter Parameters
            public string printedBy = string.Empty;
            public string softwareVersion = string.Empty;
            public string headerNote = string.Empty;
            public string footerNote = string.Empty;

            /// <summary>
            /// Both content-byte fields end up pointing to the same writer.DirectContent; the
            /// footer template holds the total page count, which is known only at close.
            /// </summary>
            private PdfContentByte headerPdfCB;
            private PdfContentByte footerPdfcb;
            private PdfTemplate headerTemplate;
            public int intFontSize;
            public float pdfTableFont;
            PdfTemplate footerTemplate;
            private string text;
            
            public string ReportDisplaDateTimeVal;
            public BaseFont bfFonts;
            public BaseFont bfFonts1;
            private Image imghead;
            private float currentLine_X_Size;
            private float currentLine_Y_Size;
            float pageNo_X_Size;
            #endregion


            #region Header Footer
            public override void OnOpenDocument(PdfWriter writer, Document document)
            {
                // Each call creates new 50 by 50 point templates and replaces the stored ones;
                // CreateHeaderFooter also calls this method directly after Open.
                headerPdfCB = writer.DirectContent;
                headerTemplate = headerPdfCB.CreateTemplate(50, 50);

                footerPdfcb = writer.DirectContent;
                footerTemplate = footerPdfcb.CreateTemplate(50, 50);
            }

            public override void OnStartPage(PdfWriter writer, Document document)
            {
                base.OnStartPage(writer, document);

                #region Header Section

                text = companyName;
                // Centres the bold company name at the font size plus two. On A4 (595 points
                // wide), a name 195 points wide starts at x = (595 - 195) / 2 = 200, 40 points
                // below the top edge.
                currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(text, (intFontSize + 2))) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(40);

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                // The logo is reloaded from its mapped server path on every page and placed with
                // its right edge at the right margin and its bottom 69 points below the top edge.
                imghead = Image.GetInstance(System.Web.HttpContext.Current.Server.MapPath(logoURL));
                imghead.SetAbsolutePosition(document.PageSize.Width - imghead.Width - document.RightMargin, document.PageSize.GetTop(69));
                headerPdfCB.EndText();
                headerPdfCB.AddImage(imghead);

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);
                text = headerNote;
                // The header note is centred in the regular font 55 points below the top. A rule
                // follows 70 points down, running from the left margin to 4 points past the right
                // margin.
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize )) / 2; ;
                currentLine_Y_Size = document.PageSize.GetTop(55);
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                headerPdfCB.SetColorStroke(Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin +4, document.PageSize.GetTop(70));
                headerPdfCB.Stroke();




                #endregion

                #region Footer Section

                // The report type sits in the header area: bold, at the left margin, 85 points
                // below the top, under the header rule.
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(85);
                text = reportType;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                // When the setup value is "1" the printed-by line is blank; otherwise it reads
                // "Printed By - " plus the user and time assembled in CreateHeaderFooter.
                if (ReportDisplaDateTimeVal == "1")
                    text = string.Empty;
                else
                    text = "Printed By - " + printedBy;

                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize)) / 2;
                // Footer lines are placed relative to the bottom margin. With a 60-point margin
                // GetBottom gives 60, so printed-by sits at y = 15, the software version at 25 and
                // the footer note at 37.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 45;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                // The software version starts 60 points left of the right content edge, on the
                // same baseline as the page number.
                currentLine_X_Size = document.Right - 60;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
                text = softwareVersion;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize );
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
                headerPdfCB.SetColorStroke(Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // The footer rule is drawn at GetBottom(48), which is 48 points from the bottom
                // edge, above the footer note.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin , document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.Stroke();

                #endregion
                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));
            }

            public override void OnEndPage(PdfWriter writer, Document document)
            {
                base.OnEndPage(writer, document);

                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
                // Writes "Page N of " at the left margin, 35 points below the bottom margin, then
                // places the footer template just after that text. The number inside the template
                // is written once at close and appears on every page.
                text = "Page " + writer.PageNumber + " of ";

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

                currentLine_X_Size = 0.0f;
                currentLine_Y_Size = 0.0f;
                footerTemplate.BeginText();
                // At close the writer's page number has already moved past the last page, so one
                // is subtracted: a three-page report has PageNumber 4 and prints "3".
                text = (writer.PageNumber - 1).ToString();
                footerTemplate.SetFontAndSize(bfFonts, intFontSize);
                footerTemplate.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerTemplate.ShowText(text);
                footerTemplate.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
            }
            #endregion
        }

        protected void CreateHeaderFooter(Document pdfDoc, DataSet myDataset)
        {
            #region PDFHeader Footer
            // The writer streams the PDF directly into the response. Its page event is attached
            // before pdfDoc.Open so the events raised while opening and starting pages reach the
            // helper.
            PdfWriter PdfWriter = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);
            #endregion
            UserMasterEventHelper EventHelper = new UserMasterPdfReport.UserMasterEventHelper();
            PdfWriter.PageEvent = EventHelper;

            #region Header Footer
            EventHelper.companyName = Session["CompanyName"].ToString();
            // The logo path is fixed; OnStartPage maps it to a file on every page.
            EventHelper.logoURL = @"~/CompanyLogo/1_Logo_Small.png";
            // A setup value of "1" hides the printed-by text; any other value shows the user name
            // and the current time formatted dd-MM-yyyy HH:mm.
            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();
            reportdate = DateTime.Now.ToString("dd-MM-yyyy HH:mm");
            //Bind Report Header and Footer Details on Brach Select
            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));
            // The branch note text is split on '@': the first part is the header note and the
            // second the footer note. Text without '@' has no second part, and the resulting
            // exception ends in GeneratePDF's catch.
            String[] strHeaderFooter = ReportDisplayHeaderFooterNote.Split('@');
            EventHelper.reportType = "User Master List";
            if (ReportDisplayDateTime == "1")
            {
                EventHelper.printedBy = string.Empty;
                EventHelper.ReportDisplaDateTimeVal = ReportDisplayDateTime;
            }
            else
                EventHelper.printedBy = Session["UserName"].ToString() + " on " + reportdate;

            // The footer's version text comes from the ApplicationTitle app setting.
            EventHelper.softwareVersion = System.Configuration.ConfigurationManager.AppSettings.Get("ApplicationTitle");
            EventHelper.headerNote = strHeaderFooter[0].ToString();
            EventHelper.footerNote = strHeaderFooter[1].ToString();
            EventHelper.pdfTableFont = pdfTableFont;
            EventHelper.bfFonts = bfFonts;
             EventHelper.bfFonts1 = bfFonts1;
            EventHelper.pdfTableFont = pdfTableFont;
            EventHelper.intFontSize = intFontSize;

            // All helper fields are set before Open, since opening raises the page events that
            // read them.
            pdfDoc.Open();
            EventHelper.OnOpenDocument(PdfWriter, pdfDoc);
            #endregion
        }



        private void ReportContent(Document pdfDoc, DataSet myDataset)
        {
            #region PDFTable
            // Five columns. With WidthPercentage at 100, the widths 10, 20, 25, 25 and 20 act as
            // proportions of the content width, so on A4 with 40-point margins (515 points) the
            // serial column gets 51.5 points.
            PdfPTable table = new PdfPTable(5);
            #region Table Column Width Set for Percentage
            table.WidthPercentage = 100;
            table.SetTotalWidth(new float[] { 10, 20, 25, 25, 20 });
            #endregion


            #region Load Records
            // An empty result gets one blank row added, so the table still prints one line
            // numbered 1 with empty cells under the titles.
            if (myDataset.Tables[0].Rows.Count == 0)
            {
                DataRow newRow = myDataset.Tables[0].NewRow();
                myDataset.Tables[0].Rows.Add(newRow);
                newRow = null;
            }
            PdfPCell cell = null;
            // First row: bold column titles, each 20 points high; the serial title is centred
            // (alignment 1) and the rest are left-aligned (0).
            cell = new PdfPCell(new Phrase("Sr. No.", setFont(bfFonts, 11, 1)));
            cell.FixedHeight = 20; cell.HorizontalAlignment = 1; table.AddCell(cell);
            cell = new PdfPCell(new Phrase("User Name", setFont(bfFonts, 11, 1))); cell.FixedHeight = 20; cell.HorizontalAlignment = 0; table.AddCell(cell);
            cell = new PdfPCell(new Phrase("Comm. Group", setFont(bfFonts, 11, 1))); cell.FixedHeight = 20; cell.HorizontalAlignment = 0; table.AddCell(cell);
            cell = new PdfPCell(new Phrase("Department Name", setFont(bfFonts, 11, 1))); cell.FixedHeight = 20; cell.HorizontalAlignment = 0; table.AddCell(cell);
            cell = new PdfPCell(new Phrase("Group Name", setFont(bfFonts, 11, 1))); cell.FixedHeight = 20; cell.HorizontalAlignment = 0; table.AddCell(cell);
            // Second row: five borderless empty cells that form a spacer below the titles.
            for (int intCount = 0; intCount < 5; intCount++)
            {
                cell = new PdfPCell(new Phrase("", new Font(bfFonts, 11, 0, Color.BLACK)));
                cell.Border = 0;
                table.AddCell(cell);
            }


            if (myDataset.Tables[0].Rows.Count > 0)
            {
                for (int intSrNo = 0; intSrNo < myDataset.Tables[0].Rows.Count; intSrNo++)
                {
                    // Each data row prints the 1-based serial number, then the UserName, "Comm.
                    // Group", "Department Name" and UserGroupName values. The fixed height of 20
                    // points cuts off text that does not fit on one line.
                    cell = new PdfPCell(new Phrase((intSrNo + 1).ToString(), new Font(bfFonts, 11, 0, Color.BLACK)));
                    cell.FixedHeight = 20;
                    cell.HorizontalAlignment = 1;
                    table.AddCell(cell);
                    cell = new PdfPCell(new Phrase((myDataset.Tables[0].Rows[intSrNo]["UserName"]).ToString(), new Font(bfFonts, 11, 0, Color.BLACK))); cell.FixedHeight = 20; cell.HorizontalAlignment = 0; table.AddCell(cell);
                    cell = new PdfPCell(new Phrase((myDataset.Tables[0].Rows[intSrNo]["Comm. Group"]).ToString(), new Font(bfFonts, 11, 0, Color.BLACK))); cell.FixedHeight = 20; cell.HorizontalAlignment = 0; table.AddCell(cell);
                    cell = new PdfPCell(new Phrase((myDataset.Tables[0].Rows[intSrNo]["Department Name"]).ToString(), new Font(bfFonts, 11, 0, Color.BLACK))); cell.FixedHeight = 20; cell.HorizontalAlignment = 0; table.AddCell(cell);
                    cell = new PdfPCell(new Phrase((myDataset.Tables[0].Rows[intSrNo]["UserGroupName"]).ToString(), new Font(bfFonts, 11, 0, Color.BLACK))); cell.FixedHeight = 20; cell.HorizontalAlignment = 0; table.AddCell(cell);

                }

            }
            else
            {
                for (int intCount = 0; intCount < 5; intCount++)
                {
                    cell = new PdfPCell(new Phrase("", new Font(bfFonts, 11, 0, Color.BLACK)));
                    cell.FixedHeight = 15;
                    table.AddCell(cell);
                }
            }
            #endregion

            #region Events

            //Repeat Table Header On New PDF Page
            table.HeaderRows = 2;
            //Gives Footer For That Page

            table.FooterRows = 1;
            // With two header rows and one footer row, iText takes the last header row as the
            // footer. The title row therefore repeats at the top of each page and the blank spacer
            // row repeats at the bottom.
            pdfDoc.Add(table);
            #endregion

            #endregion
        }


        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            // This button is the only path to the PDF, since Page_Load does nothing.
            GeneratePDF();
        }
    }
}
