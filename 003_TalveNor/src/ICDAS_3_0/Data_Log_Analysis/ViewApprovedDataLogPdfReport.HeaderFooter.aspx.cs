/*
 * Builds the table rows and the page-event setup for a landscape A4 PDF of approved data-log
 * readings, written straight into the HTTP response. The column-header and blank-footer methods
 * read the channel count from "ParameterNo" in the first row of table 0. They give half of those
 * channels to temperature columns and half to humidity columns, then pad with blank cells up to
 * the table's column count. CreateHeaderFooter attaches a PdfWriter and a
 * UserAuditTrailEventHelper to the document, fills the helper from Session and the dataset, then
 * opens the document. It has to run before any content is added. Fonts, margins and print-setting
 * strings are shared page fields.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

using System.Data;
using System.Data.SqlClient;

// iTextSharp
using iTextSharp.text;
using iTextSharp.text.pdf;


namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewApprovedDataLogPdfReport : System.Web.UI.Page
    {
        #region "Private Variables & Global Declaration"

        /// <summary>
        /// Used by CreateHeaderFooter to look up the application setup flag and the branch
        /// header/footer note.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();

        /* PDF Page Alignment */
        iTextSharp.text.Rectangle pageSize = iTextSharp.text.PageSize.A4.Rotate();
        /// <summary>
        /// Measured in points. A rotated A4 page is 842 by 595 points, so 40-point side margins
        /// leave 842 - 80 = 762 points of width between them.
        /// </summary>
        float marginLeft = 40; // Left Margin
        float marginRight = 40; // Right Margin
        float marginTop = 240;// Top Margin
        float marginBottom = 33; // Bottom Margin

        /// <summary>
        /// Sets the size of the bold table-header font and is copied to the page-event helper along
        /// with intFontSize.
        /// </summary>
        float pdfTableFont = 10;
        int intFontSize = 10;

        /// <summary>
        /// Set from "ParameterNo" each time CreateDatatableHeader runs, so it holds the last
        /// channel count read.
        /// </summary>
        int TempChannel = 0;
        public int intCO2HidePanel = 0;

        UserAuditTrailEventHelper auditPageEventHelper = new UserAuditTrailEventHelper();

        #endregion

        #region "Bottom Data Table Creation - Footer"

        /// <summary>
        /// Appends one row of empty cells: three for Rec No, Log Date and Time, then ParameterNo/2
        /// temperature and ParameterNo/2 humidity cells, then blanks up to NumberOfColumns. For
        /// example, ParameterNo 8 gives 3 + 4 + 4 = 11 cells, and a 23-column table then gets 12
        /// padding cells.
        /// </summary>
        private void CreateDatatableFooter(Document pdfDoc, PdfPTable pdfPTable, PdfPCell cell, DataSet myDataset, Font oFont)
        {
            // Rows[0] on an empty table throws IndexOutOfRangeException, so this method needs at
            // least one data row.
            int intTemp = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            int total = 0;
            // 1st Row
            cell = new PdfPCell(new Phrase("", oFont));// REC NO                 
            cell.FixedHeight = 0f; // setting row height            
            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            total++;

            cell = new PdfPCell(new Phrase("", oFont)); // LOGDATE
            cell.FixedHeight = 0f; // setting row height
            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            total++;

            cell = new PdfPCell(new Phrase("", oFont)); // TIME
            cell.FixedHeight = 0f; // setting row height
            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            total++;

            // Integer division drops an odd channel: ParameterNo 7 gives three temperature and
            // three humidity cells.
            for (int i = 0; i < (intTemp / 2); i++)
            {
                cell = new PdfPCell(new Phrase("", oFont)); // TEMP
                cell.FixedHeight = 0f; // setting row height                
                pdfPTable.AddCell(cell);
                total++;
            }
            for (int i = 0; i < (intTemp / 2); i++)
            {
                cell = new PdfPCell(new Phrase("", oFont)); // HUMIDITY
                cell.FixedHeight = 0f; // setting row height                
                pdfPTable.AddCell(cell);
                total++;
            }
            // Padding runs only when the channel cells fall short. If they exceed NumberOfColumns,
            // the extra cells spill into a further table row.
            if (total < pdfPTable.NumberOfColumns)
            {
                for (int intI = total; intI < pdfPTable.NumberOfColumns; intI++)
                {                    
                    cell = new PdfPCell(new Phrase("", oFont)); // empty values
                    cell.FixedHeight = 0f; // setting row height                    
                    pdfPTable.AddCell(cell);
                    total++;
                }
            }
        }

        #endregion

        #region "Datatable Creation Column Header"

        /// <summary>
        /// Appends two rows. The first is a group-title row: a 3-column blank, a 10-column
        /// temperature title and a 10-column humidity title, 23 columns in all. The second is the
        /// column-label row, whose channel labels restart at Ch-1 for humidity. With ParameterNo 20
        /// there are 3 + 10 + 10 = 23 labels, which line up exactly with the titles.
        /// </summary>
        private void CreateDatatableHeader(Document pdfDoc, PdfPTable pdfPTable, PdfPCell cell, DataSet myDataset, Font oFont)
        {           
            // bfFonts and bfFonts1 are page fields set by their initialisers (Times Roman and
            // Times Bold), so they are ready before this method runs.
            Font bfFontsHead3 = new Font(bfFonts, 15, Font.NORMAL, Color.BLACK);
            Font bfFontHead4 = new Font(bfFonts1, 15, Font.NORMAL, Color.BLACK);
            Font bfFontHead2 = new Font(bfFonts, 12, Font.NORMAL, Color.BLACK);
            Font bfFontHead1 = new Font(bfFonts1, 12, Font.NORMAL, Color.BLACK);
            Font bfFontHead5 = new Font(bfFonts, 12, Font.UNDERLINE, Color.BLACK);
            Font bfFontHead6 = new Font(bfFonts, pdfTableFont, Font.BOLD, Color.BLACK);

            // 1st Row
            cell = new PdfPCell(new Phrase("", bfFontsHead3));
            cell.FixedHeight = 22f; // setting row height                         
            cell.Border = PdfPCell.NO_BORDER;
            cell.Colspan = 3;
            pdfPTable.AddCell(cell);

            // A span of 10 covers up to ten temperature channels, that is, ParameterNo 20.
            cell = new PdfPCell(new Phrase("- - - - - - - - -Temperature (ºC)- - - - - - - - - -", bfFontHead4));
            cell.FixedHeight = 22f; // setting row height      
            cell.Border = PdfPCell.NO_BORDER;
            cell.Colspan = 10;
            pdfPTable.AddCell(cell);

            // Only the bottom, left and right widths are zeroed here, so this cell keeps its top
            // border line.
            cell = new PdfPCell(new Phrase("- - - - - - - - - -Humidity (%RH)- - - - - - - - - - -", bfFontHead4));
            cell.FixedHeight = 22f;
            cell.Colspan = 10;
            cell.BorderWidthBottom = 0f;
            cell.BorderWidthLeft = 0f;
            cell.BorderWidthRight = 0f;
            pdfPTable.AddCell(cell);

            // Column Header
            TempChannel = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            // Counts the cells added so far, so that the padding loop knows how many blanks
            // complete the row.
            int total = 0;
            cell = new PdfPCell(new Phrase("Rec No.", bfFontHead1)); // REC No             
            cell.FixedHeight = 15f; // setting row height
            cell.Border = PdfPCell.NO_BORDER;
            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            total++;

            cell = new PdfPCell(new Phrase("Log Date", bfFontHead1)); // log DATE
            cell.FixedHeight = 15f; // setting row height
            cell.Border = PdfPCell.NO_BORDER;
            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            total++;

            cell = new PdfPCell(new Phrase("Time", bfFontHead1)); // TIME
            cell.FixedHeight = 15f; // setting row height
            cell.Border = PdfPCell.NO_BORDER;
            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            total++;

            // Labels run Ch-1 to Ch-(ParameterNo/2). For ParameterNo 8 that is Ch-1 to Ch-4.
            for (int i = 0; i < (TempChannel / (2)); i++)
            {
                cell = new PdfPCell(new Phrase("Ch-" + (i + 1).ToString(), oFont)); // TEMP
                cell.FixedHeight = 15f; // setting row height                
                cell.Border = PdfPCell.NO_BORDER;
                pdfPTable.AddCell(cell);
                total++;
            }
            for (int i = 0; i < (TempChannel / (2)); i++)
            {
                cell = new PdfPCell(new Phrase("Ch-" + (i + 1).ToString(), oFont)); // HUMIDITY
                cell.FixedHeight = 15f; // setting row height                
                cell.Border = PdfPCell.NO_BORDER;
                pdfPTable.AddCell(cell);
                total++;
            }

            // Pads the label row to the table width with borderless blanks 15 points high, so the
            // next row starts at column one.
            if (total < pdfPTable.NumberOfColumns)
            {
                for (int intI = total; intI < pdfPTable.NumberOfColumns; intI++)
                {
                    // empty values
                    cell = new PdfPCell(new Phrase("", oFont));
                    cell.FixedHeight = 15f; // setting row height                    
                    cell.Border = PdfPCell.NO_BORDER;
                    pdfPTable.AddCell(cell);
                    total++;
                }
            }
        }

        #endregion

        /// <summary>
        /// Returns a percentage of the width between the document's left and right margins. For
        /// example, with an 842-point page and 40-point margins, 25 percent gives (842 - 80) * 25 /
        /// 100 = 190.5 points.
        /// </summary>
        private float getCellWidth(int widthPercent, Document pdfDoc)
        {
            float currentWidth = (((pdfDoc.PageSize.Width - (pdfDoc.LeftMargin + pdfDoc.RightMargin))) * widthPercent) / 100;
            return (currentWidth);
        }

        #region "Header and Footer - Creation"

        /// <summary>
        /// Binds a PdfWriter to Response.OutputStream, so the PDF bytes go straight to the HTTP
        /// response. It sets a new helper as the writer's page event and copies report values into
        /// it. The writer and page event must be in place before pdfDoc.Open, and Open must come
        /// before any table is added.
        /// </summary>
        private void CreateHeaderFooter(Document pdfDoc, DataSet myDataset)
        {

            PdfWriter writer = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);
            UserAuditTrailEventHelper auditPageEventHelper = new UserAuditTrailEventHelper();
            writer.PageEvent = auditPageEventHelper;

            /* Creating Digitally signed report Headers & Footers */

            auditPageEventHelper.ParameterType = Session["VADLParameterType"].ToString();
            auditPageEventHelper.Version = myDataset.Tables[0].Rows[0]["Version"].ToString();

            // Limits are rounded to one decimal with Math.Round's default to-even rule, then
            // formatted with one decimal. "37.46" gives "37.5", "37.25" gives "37.2", and "2"
            // gives "2.0".
            auditPageEventHelper.TemperatureHighAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperUpperValue1"].ToString()), 1).ToString("0.0");
            auditPageEventHelper.TemperatureLowAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerLowerValue1"].ToString()), 1).ToString("0.0");
            auditPageEventHelper.HumidityHighAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperUpperValue2"].ToString()), 1).ToString("0.0");
            auditPageEventHelper.HumidityLowAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerLowerValue2"].ToString()), 1).ToString("0.0");

            auditPageEventHelper.companyName = Session["CompanyName"].ToString();
            auditPageEventHelper.logoURL = "~/CompanyLogo/1_Logo_Small.png";
            auditPageEventHelper.reportType = Session["VADLReportType"].ToString();

            // Any log type other than "0" sets HeaderStartFrom to 3. Type "0" leaves the helper's
            // own value.
            if (Session["VADLLogType"].ToString() != "0")
                auditPageEventHelper.HeaderStartFrom = 3;

            // The date is parsed with the current culture and rewritten as day-month-year with a
            // 24-hour time, for example "05-03-2024 14:30".
            auditPageEventHelper.filterFrom = Convert.ToDateTime(Session["VADLReportFromDate"].ToString()).ToString("dd-MM-yyyy HH:mm");//ViewStatus Date time alert          

            auditPageEventHelper.filterTo = Convert.ToDateTime(Session["VADLReportToDate"].ToString()).ToString("dd-MM-yyyy HH:mm");//ViewStatus Date time alert         

            // Taken from the server clock when the PDF is built, and used in printedBy below.
            reportdate = DateTime.Now.ToString("dd-MM-yyyy HH:mm"); //Report Generated Date, Time // calendar time

            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();
            // The branch note comes back as one string; it is split on '@' further down.
            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));

            auditPageEventHelper.EquipmentName = Session["VADLEquipmentName"].ToString();
            // CO2
            try
            {
                // Comes from table 3. A missing table, row or column, or a value that is not a
                // number, is swallowed, and the helper keeps its current value.
                auditPageEventHelper.intCO2HidePanel = int.Parse(myDataset.Tables[3].Rows[0]["CO2HidePanel"].ToString());
            }
            catch (Exception ex)
            {

            }

            try
            {
                auditPageEventHelper.EquipmentType = myDataset.Tables[0].Rows[0]["Equipment Type"].ToString(); // equipment type
                auditPageEventHelper.TemperatureLowAlarm = myDataset.Tables[0].Rows[0]["SensorLowerValue1"].ToString(); // TEMPERATURE
                auditPageEventHelper.TemperatureHighAlarm = myDataset.Tables[0].Rows[0]["SensorUpperValue1"].ToString(); // TEMPERATURE
                
                // Only equipment types containing "DC" get humidity limits here. The HC, PSH and
                // CO2 types are handled in the next block.
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                {
                    auditPageEventHelper.HumidityLowAlarm = myDataset.Tables[0].Rows[0]["SensorLowerValue2"].ToString(); // HUMIDITY
                    auditPageEventHelper.HumidityHighAlarm = myDataset.Tables[0].Rows[0]["SensorUpperValue2"].ToString(); // HUMIDITY
                }

            }
            catch (Exception ex)
            {
                // A failure anywhere in the block above clears the equipment type and temperature
                // alarms. Any humidity limits already set stay as they are.
                auditPageEventHelper.TemperatureLowAlarm = string.Empty;
                auditPageEventHelper.TemperatureHighAlarm = string.Empty;
                auditPageEventHelper.EquipmentType = string.Empty;
            }

            try
            {
                // Contains is a case-sensitive substring test, so any type text that includes
                // "HC", "PSH" or "CO2" takes humidity limits from sensor 2. On a failure both
                // limits become "0.0".
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("HC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO2"))
                {
                    auditPageEventHelper.HumidityLowAlarm = myDataset.Tables[0].Rows[0]["SensorLowerValue2"].ToString(); // HUMIDITY
                    auditPageEventHelper.HumidityHighAlarm = myDataset.Tables[0].Rows[0]["SensorUpperValue2"].ToString(); // HUMIDITY
                }
            }
            catch (Exception ex)
            {
                auditPageEventHelper.HumidityLowAlarm = "0.0";
                auditPageEventHelper.HumidityHighAlarm = "0.0";
            }

            if (myDataset.Tables[0].Rows.Count == 0)
            {
                auditPageEventHelper.recordsFrom = string.Empty; //ViewStatus Date time alert           
                auditPageEventHelper.recordsTo = string.Empty; //ViewStatus Date time alert
            }
            else
            {
                try
                {
                    // The range uses column index 2 of the first and last rows, so it spans the
                    // log only when the rows are in time order. A value that will not parse blanks
                    // both ends.
                    auditPageEventHelper.recordsFrom = Convert.ToDateTime(myDataset.Tables[0].Rows[0][2].ToString()).ToString("dd-MM-yyyy HH:mm");

                    auditPageEventHelper.recordsTo = Convert.ToDateTime(myDataset.Tables[0].Rows[myDataset.Tables[0].Rows.Count - 1][2].ToString()).ToString("dd-MM-yyyy HH:mm");
                }
                catch (Exception ex)
                {
                    auditPageEventHelper.recordsFrom = "";
                    auditPageEventHelper.recordsTo = "";
                }               
            }

            // When the setup flag is "1", the printed-by text stays empty and the flag is passed
            // on. Otherwise it reads, for example, "admin on 05-03-2024 14:30".
            if (ReportDisplayDateTime == "1")
            {
                auditPageEventHelper.printedBy = string.Empty;
                auditPageEventHelper.ReportDisplaDateTimeVal = (string)ReportDisplayDateTime;
            }
            else
            {
                auditPageEventHelper.printedBy = Session["UserName"].ToString() + " on " + reportdate;
            }

            auditPageEventHelper.softwareVersion = "ICDAS 3.0";
            // The note is split on '@': "Top@Bottom" gives header "Top" and footer "Bottom". A
            // note with no '@' has no element 1, so the footer line throws
            // IndexOutOfRangeException.
            auditPageEventHelper.headerNote = ((string)ReportDisplayHeaderFooterNote.Split('@')[0]).ToString();
            auditPageEventHelper.footerNote = ((string)ReportDisplayHeaderFooterNote.Split('@')[1]).ToString();
            auditPageEventHelper.pdfTableFont = pdfTableFont;

            auditPageEventHelper.bfFonts = bfFonts;
            auditPageEventHelper.bfFonts1 = bfFonts1; //pdfFont-1;
            auditPageEventHelper.pdfTableFont = pdfTableFont; //pdfFont;
            auditPageEventHelper.intFontSize = intFontSize;
            // The helper keeps a reference to the same dataset, not a separate copy.
            auditPageEventHelper.myDataset = myDataset;

            /* Creating Digitally signed report Headers & Footers */

            pdfDoc.Open();
            // Called right after Open so the helper's header and footer templates exist before
            // pages are written.
            auditPageEventHelper.OnOpenDocument(writer, pdfDoc);
        }
        
        #endregion

        #region "Digitally Signed Class - PdfPageEventHelper"

        public partial class UserAuditTrailEventHelper : PdfPageEventHelper
        {

            /// <summary>
            /// Both handles are set to the writer's DirectContent in OnOpenDocument.
            /// </summary>
            PdfContentByte headerPdfCB, footerPdfcb;
            PdfTemplate headerTemplate, footerTemplate;

            public int intFontSize;
            public string ReportDisplaDateTimeVal;
            public float  pdfTableFont;
            String text;
            public BaseFont bfFonts;
            public BaseFont bfFonts1;

            iTextSharp.text.Image imghead;

            float currentLine_X_Size = 0f;
            float currentLine_Y_Size = 0f;
            float pageNo_X_Size = 0f;

            // we override the onOpenDoc method
            public override void OnOpenDocument(PdfWriter writer, Document document)
            {
                // initialization of the header template
                headerPdfCB = writer.DirectContent;
                // Creates a 50 by 50 point template on the direct content. The footer template
                // below is made the same way.
                headerTemplate = headerPdfCB.CreateTemplate(50, 50);

                // initialization of the footer template
                footerPdfcb = writer.DirectContent;
                footerTemplate = footerPdfcb.CreateTemplate(50, 50);
            }
           

            /// <summary>
            /// Adds nothing beyond the base PdfPageEventHelper behaviour.
            /// </summary>
            public override void OnStartPage(PdfWriter writer, Document document)
            {
                base.OnStartPage(writer, document);
            }
        }

        #endregion

        #region "Private variables & Charts"
        /* Temperature Max & Min Holding Values" */

        double[] minTemp = new double[20];
        /// <summary>
        /// Each array has 20 slots, so channel indexes 0 to 19 fit.
        /// </summary>
        double[] maxTemp = new double[20];

        /* Humidity Max & Min Holding Values" */
        double[] minHumid = new double[20];
        /// <summary>
        /// Humidity counterpart of the temperature arrays, with the same 20 slots per channel.
        /// </summary>
        double[] maxHumid = new double[20];

        /// <summary>
        /// Standard Times fonts with the CP1252 encoding and the embedded flag set to false. They
        /// are shared by the table fonts and the page-event helper.
        /// </summary>
        BaseFont bfFonts = BaseFont.CreateFont(BaseFont.TIMES_ROMAN, BaseFont.CP1252, false);
        BaseFont bfFonts1 = BaseFont.CreateFont(BaseFont.TIMES_BOLD, BaseFont.CP1252, false);

        string recordsFrom = string.Empty; //ViewStatus Date time alert
        string recordsTo = string.Empty; //ViewStatus Date time alert
        /// <summary>
        /// Set in CreateHeaderFooter to the generation time.
        /// </summary>
        string reportdate = string.Empty;

        /* Print Report Settings*/

        string ReportDisplayDateTime = string.Empty;
        /// <summary>
        /// Holds the branch note as "header@footer" once CreateHeaderFooter has loaded it.
        /// </summary>
        string ReportDisplayHeaderFooterNote = string.Empty;

        /* Print Report Settings*/

        string strimagePath = string.Empty;

        #endregion

    }
}
