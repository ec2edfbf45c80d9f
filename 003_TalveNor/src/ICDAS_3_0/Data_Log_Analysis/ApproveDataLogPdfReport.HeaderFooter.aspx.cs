/*
 * Builds the landscape PDF frame for an approved data-log report and streams it to the HTTP
 * response. CreateHeaderFooter binds a PdfWriter to Response.OutputStream and attaches a new
 * UserAuditTrailEventHelper as the page event handler. It fills that helper with alert limits,
 * equipment data, filter dates, a printed-by line and header and footer notes, taken from session
 * values and the first row of the dataset, then opens the document. Because it opens the document,
 * it has to run before any content is added. CreateDatatableHeader and CreateDatatableFooter write
 * caption and blank rows into a table, using half of ParameterNo per channel group and padding up
 * to the table's column count.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using iTextSharp;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System.Security.Cryptography;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ApproveDataLogPdfReport : System.Web.UI.Page
    {
        #region declaration

        /// <summary>
        /// Supplies the application display setting and the branch header/footer note that
        /// CreateHeaderFooter reads.
        /// </summary>
        private GeneralFunction objGeneralFunction = new GeneralFunction();

        /// <summary>
        /// Rotate swaps the A4 sides, so the page is wider than it is tall.
        /// </summary>
        private Rectangle pageSize = PageSize.A4.Rotate();

        /// <summary>
        /// Margins are in PDF points; the 240-point top margin leaves a tall band above the body.
        /// </summary>
        private float marginLeft = 40;
        private float marginRight = 40;
        private float marginTop = 240;
        private float marginBottom = 33;

        private UserAuditTrailEventHelper auditPageEventHelper = new UserAuditTrailEventHelper();

        /// <summary>
        /// Point size copied to the page event helper together with intFontSize.
        /// </summary>
        float pdfTableFont = 10;
        int intFontSize = 10;
        /// <summary>
        /// Holds the ParameterNo value once CreateDatatableHeader has run; it is zero before then.
        /// </summary>
        int TempChannel = 0;

        private decimal decimalTemp = default(decimal);
        public int intCO2HidePanel = 0;

        /// <summary>
        /// Code page 1252 covers the º sign used in the temperature caption; false means the font
        /// is not embedded.
        /// </summary>
        BaseFont bfFonts = BaseFont.CreateFont(BaseFont.TIMES_ROMAN, BaseFont.CP1252, false);
        BaseFont bfFonts1 = BaseFont.CreateFont(BaseFont.TIMES_BOLD, BaseFont.CP1252, false);

        private string recordsFrom = string.Empty;
        private string recordsTo = string.Empty;
        private string reportdate = string.Empty;
        private string ReportDisplayDateTime = string.Empty;
        private string ReportDisplayHeaderFooterNote = string.Empty;

        #endregion

        #region PDF creation code

        /// <summary>
        /// Appends one row of empty cells: three for the Rec No./Log Date/Time columns, then
        /// ParameterNo/2 cells for each of two channel groups, then padding. For example,
        /// ParameterNo 20 gives 3 + 10 + 10 = 23 cells. Loopi counts the cells added, and the
        /// padding loop uses it to fill out the table's columns.
        /// </summary>
        private void CreateDatatableFooter(Document pdfDoc, PdfPTable pdfPTable, PdfPCell cell, DataSet myDataset, Font oFont)
        {
            int paraNo = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());

            int Loopi = 0;

            cell = new PdfPCell(new Phrase("", oFont));
            cell.FixedHeight = 0f;
            cell.HorizontalAlignment = 1;
            pdfPTable.AddCell(cell);
            Loopi = Loopi + 1;

            cell = new PdfPCell(new Phrase("", oFont));
            cell.FixedHeight = 0f;
            cell.HorizontalAlignment = 1;
            pdfPTable.AddCell(cell);
            Loopi = Loopi + 1;

            cell = new PdfPCell(new Phrase("", oFont));
            cell.FixedHeight = 0f;
            cell.HorizontalAlignment = 1;
            pdfPTable.AddCell(cell);
            Loopi = Loopi + 1;

            // Integer division drops a remainder, so an odd ParameterNo such as 21 still yields 10
            // cells per group.
            for (int paraLoop = 0; paraLoop < paraNo / 2; paraLoop++)
            {
                cell = new PdfPCell(new Phrase("", oFont));
                cell.FixedHeight = 0f;
                pdfPTable.AddCell(cell);
                Loopi = Loopi + 1;
            }
            for (int paraLoop = 0; paraLoop < paraNo / 2; paraLoop++)
            {
                cell = new PdfPCell(new Phrase("", oFont));
                cell.FixedHeight = 0f;
                pdfPTable.AddCell(cell);
                Loopi = Loopi + 1;
            }

            // Padding runs only when fewer cells than columns were added, so the row is complete
            // before any later row starts.
            if (Loopi < pdfPTable.NumberOfColumns)
            {
                for (int loopi = Loopi; loopi < pdfPTable.NumberOfColumns; loopi++)
                {
                    cell = new PdfPCell(new Phrase("", oFont));
                    cell.FixedHeight = 0f;
                    pdfPTable.AddCell(cell);
                    Loopi = Loopi + 1;
                }
            }
        }

        /// <summary>
        /// Writes two caption rows. The first is a banner: a blank span of 3 over the fixed
        /// columns, then Temperature and Humidity labels each spanning 10. The second is Rec No.,
        /// Log Date, Time and a Ch-n caption for each channel in each group, padded to the column
        /// count. The banner spans always total 23 columns, whatever ParameterNo is.
        /// </summary>
        private void CreateDatatableHeader(Document pdfDoc, PdfPTable pdfPTable, PdfPCell cell, DataSet myDataset, Font oFont)
        {

            Font oFont3a = new Font(bfFonts, 15, iTextSharp.text.Font.NORMAL, Color.BLACK);

            Font oFont3 = new Font(bfFonts, 12, Font.NORMAL, Color.BLACK);
            Font oFont2 = new Font(bfFonts, 12, Font.UNDERLINE, Color.BLACK);
            Font oFont4 = new Font(bfFonts, pdfTableFont, Font.BOLD, Color.BLACK);

            cell = new PdfPCell(new Phrase("", oFont3a));
            cell.FixedHeight = 22f;
            cell.Border = PdfPCell.NO_BORDER;
            cell.Colspan = 3;
            pdfPTable.AddCell(cell);

            cell = new PdfPCell(new Phrase("- - - - - - - - -Temperature (ºC)- - - - - - - - - -", oFont3a));
            cell.FixedHeight = 22f;
            cell.Border = PdfPCell.NO_BORDER;
            cell.Colspan = 10;
            pdfPTable.AddCell(cell);

            // Bottom, left and right widths are zero, so only the top border of the Humidity
            // banner is drawn.
            cell = new PdfPCell(new Phrase("- - - - - - - - - -Humidity (%RH)- - - - - - - - - - -", oFont3a));
            cell.FixedHeight = 22f;
            cell.Colspan = 10;
            cell.BorderWidthBottom = 0;
            cell.BorderWidthLeft = 0;
            cell.BorderWidthRight = 0;
            pdfPTable.AddCell(cell);

            // Stored in the field rather than a local, so TempChannel keeps the channel count
            // after this call.
            TempChannel = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());

            int Loopi = 0;
            cell = new PdfPCell(new Phrase("Rec No.", oFont));
            cell.FixedHeight = 15f;
            cell.Border = PdfPCell.NO_BORDER;
            cell.HorizontalAlignment = 1;
            pdfPTable.AddCell(cell);
            Loopi = Loopi + 1;
            
            cell = new PdfPCell(new Phrase("Log Date", oFont));
            cell.FixedHeight = 15f;
            cell.Border = PdfPCell.NO_BORDER;
            cell.HorizontalAlignment = 1;
            pdfPTable.AddCell(cell);
            Loopi = Loopi + 1;

            cell = new PdfPCell(new Phrase("Time", oFont));
            cell.FixedHeight = 15f;
            cell.Border = PdfPCell.NO_BORDER;
            cell.HorizontalAlignment = 1;
            pdfPTable.AddCell(cell); 
            Loopi = Loopi + 1;

            for (int paraLoop = 0; paraLoop < TempChannel / 2; paraLoop++)
            {
                cell = new PdfPCell(new Phrase("Ch-" + (paraLoop + 1).ToString(), oFont));
                cell.FixedHeight = 15f;
                cell.Border = PdfPCell.NO_BORDER;
                pdfPTable.AddCell(cell);
                Loopi = Loopi + 1;
            }
            // Numbering restarts at Ch-1 for the second group; with ParameterNo 4 the captions
            // read Ch-1, Ch-2, Ch-1, Ch-2.
            for (int paraLoop = 0; paraLoop < TempChannel / 2; paraLoop++)
            {
                cell = new PdfPCell(new Phrase("Ch-" + (paraLoop + 1).ToString(), oFont));
                cell.FixedHeight = 15f;
                cell.Border = PdfPCell.NO_BORDER;
                pdfPTable.AddCell(cell);
                Loopi = Loopi + 1;
            }

            // Pads the caption row to the table's column count, in the same way as the footer.
            if (Loopi < pdfPTable.NumberOfColumns)
            {
                for (int loopi = Loopi; loopi < pdfPTable.NumberOfColumns; loopi++)
                {
                    cell = new PdfPCell(new Phrase("", oFont));
                    cell.FixedHeight = 15f;
                    cell.Border = PdfPCell.NO_BORDER;
                    pdfPTable.AddCell(cell);
                    Loopi = Loopi + 1;
                }
            }
        }

        /// <summary>
        /// Returns a percentage of the width between the document margins; for a page 842 points
        /// wide with 40-point margins, 25 gives (842 - 80) * 25 / 100 = 190.5.
        /// </summary>
        private float getCellWidth(int widthPercent, Document pdfDoc)
        {
            return ((pdfDoc.PageSize.Width - (pdfDoc.LeftMargin + pdfDoc.RightMargin)) * widthPercent) / 100;
        }
        #region CreateHeaderFooter
        /// <summary>
        /// Prepares the page event helper and opens the document. It needs at least one row in
        /// table 0 and the AVDL*, CompanyName, BranchId and UserName session entries; a missing
        /// entry makes ToString throw on null.
        /// </summary>
        private void CreateHeaderFooter(Document pdfDoc, DataSet myDataset)
        {
            // The writer has to be attached to the document before Open is called, or the output
            // stream receives nothing.
            PdfWriter writer = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);

            ApproveDataLogPdfReport.UserAuditTrailEventHelper objPdfPageEvents = new ApproveDataLogPdfReport.UserAuditTrailEventHelper();

            writer.PageEvent = objPdfPageEvents;

            objPdfPageEvents.ParameterType = Session["AVDLParameterType"].ToString();

            objPdfPageEvents.Version = myDataset.Tables[0].Rows[0]["Version"].ToString();

            // Alert limits are rounded to one decimal and always shown with one digit, so 37.46
            // becomes "37.5" and 8 becomes "8.0".
            objPdfPageEvents.TemperatureHighAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperUpperValue1"].ToString()), 1).ToString("0.0");
            objPdfPageEvents.TemperatureLowAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerLowerValue1"].ToString()), 1).ToString("0.0");

            objPdfPageEvents.HumidityHighAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperUpperValue2"].ToString()), 1).ToString("0.0");
            objPdfPageEvents.HumidityLowAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerLowerValue2"].ToString()), 1).ToString("0.0");


            objPdfPageEvents.companyName = Session["CompanyName"].ToString();
            objPdfPageEvents.logoURL = "~/CompanyLogo/1_Logo_Small.png";
            objPdfPageEvents.reportType = Session["AVDLReportType"].ToString();
            // Filter dates are parsed from session text and reformatted as day-month-year with
            // 24-hour time.
            objPdfPageEvents.filterFrom = Convert.ToDateTime(Session["AVDLReportFromDate"].ToString()).ToString("dd-MM-yyyy HH:mm");
            objPdfPageEvents.filterTo = Convert.ToDateTime(Session["AVDLReportToDate"].ToString()).ToString("dd-MM-yyyy HH:mm");
            reportdate = DateTime.Now.ToString("dd-MM-yyyy HH:mm");

            // Compared with "1" further down to decide whether a printed-by line is shown.
            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();

            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));

            objPdfPageEvents.EquipmentName = Session["AVDLEquipmentName"].ToString();


            try
            {
                // A missing table 3, a missing row or unparsable text is swallowed, leaving
                // intCO2HidePanel at its default of 0.
                objPdfPageEvents.intCO2HidePanel = int.Parse(myDataset.Tables[3].Rows[0]["CO2HidePanel"].ToString());
            }
            catch (Exception ee)
            {
            }


            try
            {
                objPdfPageEvents.EquipmentType = myDataset.Tables[0].Rows[0]["Equipment Type"].ToString();

                objPdfPageEvents.TemperatureLowAlarm = myDataset.Tables[0].Rows[0]["SensorLowerValue1"].ToString();
                objPdfPageEvents.TemperatureHighAlarm = myDataset.Tables[0].Rows[0]["SensorUpperValue1"].ToString();

                // Contains is case-sensitive, so only an equipment type containing uppercase "DC"
                // sets the humidity alarms here.
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                {
                    objPdfPageEvents.HumidityLowAlarm = myDataset.Tables[0].Rows[0]["SensorLowerValue2"].ToString();
                    objPdfPageEvents.HumidityHighAlarm = myDataset.Tables[0].Rows[0]["SensorUpperValue2"].ToString();
                }

            }
            catch (Exception ee)
            {
                // Any failure in this block clears the temperature alarms and the type but leaves
                // the humidity alarms as they were.
                objPdfPageEvents.TemperatureLowAlarm = string.Empty;
                objPdfPageEvents.TemperatureHighAlarm = string.Empty;
                objPdfPageEvents.EquipmentType = string.Empty;

            }


            try
            {
                // HC, PSH and CO2 equipment also get humidity alarms. A failure here, such as a
                // missing "Equipment Type" column, sets both humidity alarms to "0.0".
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("HC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO2"))
                {
                    objPdfPageEvents.HumidityLowAlarm = myDataset.Tables[0].Rows[0]["SensorLowerValue2"].ToString();
                    objPdfPageEvents.HumidityHighAlarm = myDataset.Tables[0].Rows[0]["SensorUpperValue2"].ToString();
                }

            }
            catch (Exception ee)
            {
                objPdfPageEvents.HumidityLowAlarm = "0.0";
                objPdfPageEvents.HumidityHighAlarm = "0.0";

            }


            // An empty table leaves the records range blank instead of indexing a missing row.
            if (myDataset.Tables[0].Rows.Count == 0)
            {
                objPdfPageEvents.recordsFrom = string.Empty;
                objPdfPageEvents.recordsTo = string.Empty;
            }
            else
            {
                try
                {
                    // Column index 2 of the first and last rows, in table order, gives the range
                    // of records covered.
                    objPdfPageEvents.recordsFrom = Convert.ToDateTime(myDataset.Tables[0].Rows[0][2].ToString()).ToString("dd-MM-yyyy HH:mm");
                    objPdfPageEvents.recordsTo = Convert.ToDateTime(myDataset.Tables[0].Rows[myDataset.Tables[0].Rows.Count - 1][2].ToString()).ToString("dd-MM-yyyy HH:mm");

                }
                catch (Exception ee)
                {
                    objPdfPageEvents.recordsFrom = "";
                    objPdfPageEvents.recordsTo = "";

                }

            }

            // Setting "1" suppresses the printed-by line and passes the value to the helper; any
            // other value prints the user name and the current time, and ReportDisplaDateTimeVal
            // is left unset.
            if (ReportDisplayDateTime == "1")
            {
                objPdfPageEvents.printedBy = string.Empty;
                objPdfPageEvents.ReportDisplaDateTimeVal = ReportDisplayDateTime;
            }
            else
            {
                objPdfPageEvents.printedBy = Session["UserName"].ToString() + " on " + reportdate;
            }
            

            objPdfPageEvents.softwareVersion = "ICDAS 3.0";
            // The note is split on '@': "Head@Foot" gives header "Head" and footer "Foot". Text
            // with no '@' makes index 1 throw, and segments after a second '@' are ignored.
            objPdfPageEvents.headerNote = ReportDisplayHeaderFooterNote.Split('@')[0].ToString();
            objPdfPageEvents.footerNote = ReportDisplayHeaderFooterNote.Split('@')[1].ToString();
            objPdfPageEvents.pdfTableFont = pdfTableFont;
            objPdfPageEvents.bfFonts = bfFonts;
            objPdfPageEvents.bfFonts1 = bfFonts1;

            objPdfPageEvents.pdfTableFont = pdfTableFont;
            objPdfPageEvents.intFontSize = intFontSize;
            objPdfPageEvents.myDataset = myDataset;

            // After opening the document, OnOpenDocument is called on the helper to create its
            // header and footer templates.
            pdfDoc.Open();
            objPdfPageEvents.OnOpenDocument(writer, pdfDoc);
        }
        #endregion CreateHeaderFooter

        #endregion

        #region Nested Classes

        #region UserAuditTrailEventHelper
        public partial class UserAuditTrailEventHelper : PdfPageEventHelper
        {
            /// <summary>
            /// Both content bytes come from the same writer.DirectContent, so header and footer
            /// drawing share one layer over the page content.
            /// </summary>
            PdfContentByte headerPdfCB;
            PdfContentByte footerPdfcb;
            PdfTemplate headerTemplate;
            PdfTemplate footerTemplate;

            public int intFontSize = new int();

            public int intCO2HidePanel = 0;

            public string ReportDisplaDateTimeVal;

            public float pdfTableFont;

            private string text;

            public BaseFont bfFonts;
            public BaseFont bfFonts1;

            iTextSharp.text.Image imghead;

            private float currentLine_X_Size = 0f;
            private float currentLine_Y_Size = 0f;
            private float pageNo_X_Size = 0f;

            /// <summary>
            /// Creates 50x50 templates for the header and the footer from the direct content; this
            /// must happen before any page event draws into them.
            /// </summary>
            public override void OnOpenDocument(PdfWriter writer, Document document)
            {
                headerPdfCB = writer.DirectContent;
                headerTemplate = headerPdfCB.CreateTemplate(50, 50);

                footerPdfcb = writer.DirectContent;
                footerTemplate = footerPdfcb.CreateTemplate(50, 50);
            }

            /// <summary>
            /// Defers entirely to the base PdfPageEventHelper, which does nothing at the start of a
            /// page.
            /// </summary>
            public override void OnStartPage(PdfWriter writer, Document document)
            {
                base.OnStartPage(writer, document);
            }
        }
        #endregion

        #endregion
    }
}
