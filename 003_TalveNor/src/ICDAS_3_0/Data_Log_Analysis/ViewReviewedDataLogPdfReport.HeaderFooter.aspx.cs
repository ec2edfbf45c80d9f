/*
 * Builds the landscape A4 PDF of reviewed data-log readings and streams it into the HTTP response.
 * CreateHeaderFooter binds a PdfWriter to Response.OutputStream and fills the nested page-event
 * helper from session values and the first row of the dataset's first table. It then opens the
 * document, so table content can only be added after it has run. CreateDatatableHeader and
 * CreateDatatableFooter add rows to a PdfPTable, sized from the ParameterNo value. Half of that
 * value is used for temperature channels and half for humidity, and each row is padded to the
 * table's column count.
 */
using System;
using System.Data;
using System.Linq;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Data.SqlClient;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System.Web.UI.DataVisualization.Charting;


namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewReviewedDataLogPdfReport : System.Web.UI.Page
    {
        /// <summary>
        /// Supplies the application setup flag and the branch header/footer note read in
        /// CreateHeaderFooter.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();

        // iTextSharp variable declaration
        iTextSharp.text.Rectangle pageSize = iTextSharp.text.PageSize.A4.Rotate();
        float marginLeft = 40;
        float marginRight = 40;
        float marginTop = 240;
        float marginBottom = 33;
        /// <summary>
        /// Point size for PDF table text; it is handed to the page-event helper and used for the
        /// bold channel font in CreateDatatableHeader.
        /// </summary>
        float pdfTableFont = 10;
        int intFontSize = 10;
        /// <summary>
        /// Set by CreateDatatableHeader from ParameterNo and keeps that value after the call
        /// returns.
        /// </summary>
        int TempChannel = 0;
        /// <summary>
        /// CreateHeaderFooter declares a local with the same name, so the helper attached to the
        /// writer there is a different instance from this field.
        /// </summary>
        UserAuditTrailEventHelper auditPageEventHelper = new UserAuditTrailEventHelper();

        public int intCO2HidePanel = 0;
        double[] minTemp = new double[20];
        double[] maxTemp = new double[20];
        double[] minHumid = new double[20];
        double[] maxHumid = new double[20];

        /// <summary>
        /// Times Roman and Times Bold use the CP1252 encoding and are not embedded, so the PDF
        /// viewer supplies the glyphs. The bold face is used for the Temperature and Humidity
        /// titles, and both fonts are passed to the helper.
        /// </summary>
        BaseFont bfFonts = BaseFont.CreateFont(BaseFont.TIMES_ROMAN, BaseFont.CP1252, BaseFont.NOT_EMBEDDED);
        BaseFont bfFonts1 = BaseFont.CreateFont(BaseFont.TIMES_BOLD, BaseFont.CP1252, BaseFont.NOT_EMBEDDED);
        string recordsFrom = string.Empty;
        string recordsTo = string.Empty;
        /// <summary>
        /// Filled in CreateHeaderFooter with the current local time as dd-MM-yyyy HH:mm, for the
        /// printed-by text.
        /// </summary>
        string reportdate = string.Empty;
        
        /// <summary>
        /// Holds the setup flag; the value "1" suppresses the printed-by text.
        /// </summary>
        string ReportDisplayDateTime = string.Empty;
        /// <summary>
        /// Holds the header and footer notes in one string, separated by '@'.
        /// </summary>
        string ReportDisplayHeaderFooterNote = string.Empty;

        string strimagePath = string.Empty;

        /// <summary>
        /// Adds one row of empty cells under the data. It adds three cells for record number, date
        /// and time, then ParameterNo/2 cells for temperature and ParameterNo/2 for humidity, then
        /// pads up to NumberOfColumns. For example, ParameterNo 8 gives 3+4+4 = 11 cells, and a
        /// 23-column table gets 12 padding cells. ParameterNo 7 gives 3+3+3 because of integer
        /// division.
        /// </summary>
        private void CreateDatatableFooter(Document pdfDoc, PdfPTable pdfPTable, PdfPCell cell, DataSet myDataset, Font oFont)
        {
            // Create Datatable Footer

            int RowCount = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString()); ;

            // Counts every cell added so far, so padding can start where the channel cells stop.
            int incr = 0;

            //Add Three Blank cell
            cell = new PdfPCell(new Phrase("", oFont));
            cell.FixedHeight = 0f;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            incr++;

            cell = new PdfPCell(new Phrase("", oFont));
            cell.FixedHeight = 0f;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            incr++;

            cell = new PdfPCell(new Phrase("", oFont));
            cell.FixedHeight = 0f;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            incr++;
           // Add tenperature blank cell
            for (int inttemp = 0; inttemp < RowCount / 2; inttemp++)
            {

                // One empty cell per temperature channel; there are no borders or alignment
                // overrides here, unlike the first three cells.
                cell = new PdfPCell(new Phrase("", oFont));
                cell.FixedHeight = 0f;
                pdfPTable.AddCell(cell);
               
                incr++;
            }

            // Add Humidity blank cell
            for (int intHumid = 0; intHumid < RowCount / 2; intHumid++)
            {

                // Humidity gets the same count as temperature, because both loops use RowCount /
                // 2.
                cell = new PdfPCell(new Phrase("", oFont));
                cell.FixedHeight = 0f;
                pdfPTable.AddCell(cell);
             
                incr++;
            }
           
            // If incr less that pdftable coumn number the add blank cell 
            if (incr < pdfPTable.NumberOfColumns)
            {

                // Padding runs only when the cells so far fall short of the column count. If
                // ParameterNo/2 is large enough for incr to exceed the count, no cells are added
                // here.
                for (int i = incr; i < pdfPTable.NumberOfColumns; i++)
                {

                    cell = new PdfPCell(new Phrase("", oFont));
                    cell.FixedHeight = 0f;
                    pdfPTable.AddCell(cell);
                    
                    incr++;
                }
            }
        }

        /// <summary>
        /// Writes two header rows. The first is a blank span of 3, then a "Temperature" title
        /// spanning 10 columns and a "Humidity" title spanning 10, which fill a 23-column table.
        /// The second row holds Rec No., Log Date, Time and then Ch-1 to Ch-n twice, once for
        /// temperature and once for humidity, with n = ParameterNo/2. For ParameterNo 8 that is 3 +
        /// 4 + 4 = 11 labels, followed by blank padding. The title spans stay at 10 whatever n is.
        /// </summary>
        private void CreateDatatableHeader(Document pdfDoc, PdfPTable pdfPTable, PdfPCell cell, DataSet myDataset, Font oFont)
        {
            //Create fonts

            Font headerfont = new iTextSharp.text.Font(bfFonts, 15, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK);
            Font widfont = new iTextSharp.text.Font(bfFonts1, 15, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK);
            Font doneBygfont = new iTextSharp.text.Font(bfFonts, 12, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK);
            Font donebyfont = new iTextSharp.text.Font(bfFonts, 12, iTextSharp.text.Font.UNDERLINE, iTextSharp.text.Color.BLACK);
            Font chFont = new iTextSharp.text.Font(bfFonts, pdfTableFont, iTextSharp.text.Font.BOLD, iTextSharp.text.Color.BLACK);

            // Create datatable header
            cell = new PdfPCell(new Phrase("", headerfont));
            // Title cells are 22 points tall, and the label cells below are 15.
            cell.FixedHeight = 22f;
            cell.Border = 0;
            cell.Colspan = 3;
            pdfPTable.AddCell(cell);

            cell = new PdfPCell(new Phrase("- - - - - - - - -Temperature (ºC)- - - - - - - - - -", widfont));
           
            cell.FixedHeight = 22f;
            cell.Border = 0;
            cell.Colspan = 10;
            pdfPTable.AddCell(cell);

            cell = new PdfPCell(new Phrase("- - - - - - - - - -Humidity (%RH)- - - - - - - - - - -", widfont));
                    

            cell.FixedHeight = 22f;

            cell.Colspan = 10;
            // Only the top border is left on the Humidity title, while the other title cells have
            // Border = 0.
            cell.BorderWidthBottom = 0;
            cell.BorderWidthLeft = 0;
            cell.BorderWidthRight = 0;
                   
            pdfPTable.AddCell(cell);

            // Read from the first data row, so an empty first table throws here.
            TempChannel = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());

            int incr = 0;

            // Add three header column
            cell = new PdfPCell(new Phrase("Rec No.", oFont));
             
            cell.FixedHeight = 15f;
            cell.Border = 0;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            incr++;

            cell = new PdfPCell(new Phrase("Log Date", oFont));
          
            cell.FixedHeight = 15f;
            cell.Border = 0;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            incr++;

            cell = new PdfPCell(new Phrase("Time", oFont));
           
            cell.FixedHeight = 15f;
            cell.Border = 0;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            incr++;

            //Add temperature Channel
            for (int inttemp = 0; inttemp < TempChannel / 2; inttemp++)
            {

                cell = new PdfPCell(new Phrase("Ch-" + (inttemp + 1).ToString(), oFont));
             
                cell.FixedHeight = 15f;
                cell.Border = 0;
                pdfPTable.AddCell(cell);
                
                incr++;
            }

            //Add Humidity Channel
            for (int intHumid = 0; intHumid < TempChannel / 2; intHumid++)
            {

                // Humidity labels restart at Ch-1, so the same label appears once under each
                // title.
                cell = new PdfPCell(new Phrase("Ch-" + (intHumid + 1).ToString(), oFont));
             
                cell.FixedHeight = 15f;
                  cell.Border = 0;
                pdfPTable.AddCell(cell);
                incr++;
            }

            // Add Blank cell if header cell is less than max no of column
            if (incr < pdfPTable.NumberOfColumns)
            {

                for (int i = incr; i < pdfPTable.NumberOfColumns; i++)
                {

                    // Blank label cells complete the second row so it lines up with the table's
                    // column count.
                    cell = new PdfPCell(new Phrase("", oFont));
                    
                    cell.FixedHeight = 15f;
                    cell.Border = 0;
                    pdfPTable.AddCell(cell);
                    incr++;
                }
            }
        }

        /// <summary>
        /// Gives a percentage of the usable page width, which is the page width minus the left and
        /// right margins. For example, a width of 842 with margins of 40 and 40 leaves 762, and 25
        /// percent of that is 190.5.
        /// </summary>
        private float getCellWidth(int widthPercent, Document pdfDoc)
        {
            return (pdfDoc.PageSize.Width - (pdfDoc.LeftMargin + pdfDoc.RightMargin)) * widthPercent / 100;
        }

        /// <summary>
        /// Fills the page-event helper with report metadata, then opens the document. The PdfWriter
        /// must be created before Open is called, and setting PageEvent beforehand lets the helper
        /// receive the document's page events.
        /// </summary>
        private void CreateHeaderFooter(Document pdfDoc, DataSet myDataset)
        {
           
            //Create Header and footer
            PdfWriter writer = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);
            UserAuditTrailEventHelper auditPageEventHelper = new UserAuditTrailEventHelper();
            writer.PageEvent = auditPageEventHelper;

            // Each session key read with ToString() must be present, because a missing entry is
            // null and throws NullReferenceException.
            auditPageEventHelper.ParameterType = Session["VRDLParameterType"].ToString();
            auditPageEventHelper.Version = myDataset.Tables[0].Rows[0]["Version"].ToString();
            // Alert limits are rounded to one decimal and formatted with "0.0", so 8.04 becomes
            // "8.0". The parse uses the current culture.
            auditPageEventHelper.TemperatureHighAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperUpperValue1"].ToString()), 1).ToString("0.0");
            auditPageEventHelper.TemperatureLowAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerLowerValue1"].ToString()), 1).ToString("0.0");
            auditPageEventHelper.HumidityHighAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperUpperValue2"].ToString()), 1).ToString("0.0");
            auditPageEventHelper.HumidityLowAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerLowerValue2"].ToString()), 1).ToString("0.0");
            auditPageEventHelper.companyName = Session["CompanyName"].ToString();

            auditPageEventHelper.logoURL = "~/CompanyLogo/1_Logo_Small.png";
            auditPageEventHelper.reportType = Session["VRDLReportType"].ToString();

            // Any log type other than "0" makes the header start from 3. Otherwise the helper
            // keeps its own default.
            if (Session["VRDLLogType"].ToString() != "0")
                auditPageEventHelper.HeaderStartFrom = 3;

            // Session dates are re-rendered as dd-MM-yyyy HH:mm and must be parseable by
            // Convert.ToDateTime.
            auditPageEventHelper.filterFrom = Convert.ToDateTime(Session["VRDLReportFromDate"].ToString()).ToString("dd-MM-yyyy HH:mm");
            auditPageEventHelper.filterTo = Convert.ToDateTime(Session["VRDLReportToDate"].ToString()).ToString("dd-MM-yyyy HH:mm");

            reportdate = System.DateTime.Now.ToString("dd-MM-yyyy HH:mm");

            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();

            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));

            auditPageEventHelper.EquipmentName = Session["VRDLEquipmentName"].ToString();

            try
            {
                // CO2HidePanel comes from the fourth table. A missing table, row or column, or a
                // non-integer value, leaves the helper's value as it was.
                auditPageEventHelper.intCO2HidePanel = Int32.Parse(myDataset.Tables[3].Rows[0]["CO2HidePanel"].ToString());
            }
            catch (Exception) { }
            
            try
            {
                // Humidity alarms are copied here when the equipment type contains "DC". Any
                // failure in this block blanks the type and both temperature alarms.
                auditPageEventHelper.EquipmentType = myDataset.Tables[0].Rows[0]["Equipment Type"].ToString();
                auditPageEventHelper.TemperatureLowAlarm = myDataset.Tables[0].Rows[0]["SensorLowerValue1"].ToString();
                auditPageEventHelper.TemperatureHighAlarm = myDataset.Tables[0].Rows[0]["SensorUpperValue1"].ToString();
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                {
                    auditPageEventHelper.HumidityLowAlarm = myDataset.Tables[0].Rows[0]["SensorLowerValue2"].ToString();
                    auditPageEventHelper.HumidityHighAlarm = myDataset.Tables[0].Rows[0]["SensorUpperValue2"].ToString();
                }
            }
            catch (Exception)
            {
                auditPageEventHelper.TemperatureLowAlarm = string.Empty;
                auditPageEventHelper.TemperatureHighAlarm = string.Empty;
                auditPageEventHelper.EquipmentType = string.Empty;
            }
            try
            {
                // "HC", "PSH" and "CO2" also take humidity alarms; Contains is case-sensitive. A
                // failure here sets both humidity alarms to "0.0".
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("HC") ||
                    myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO2"))
                {
                    auditPageEventHelper.HumidityLowAlarm = myDataset.Tables[0].Rows[0]["SensorLowerValue2"].ToString();
                    auditPageEventHelper.HumidityHighAlarm =myDataset.Tables[0].Rows[0]["SensorUpperValue2"].ToString();
                }
            }
            catch (Exception)
            {
                auditPageEventHelper.HumidityLowAlarm = "0.0";
                auditPageEventHelper.HumidityHighAlarm = "0.0";
            }

            if (myDataset.Tables[0].Rows.Count == 0)
            {
                auditPageEventHelper.recordsFrom = string.Empty;
                auditPageEventHelper.recordsTo = string.Empty;
            }
            else
            {
                try
                {
                    // Column index 2 of the first and last rows supplies the record range. This
                    // assumes the rows are in time order. If either value cannot be parsed, both
                    // ends are set to empty.
                    auditPageEventHelper.recordsFrom = Convert.ToDateTime(myDataset.Tables[0].Rows[0][2].ToString()).ToString("dd-MM-yyyy HH:mm");
                    auditPageEventHelper.recordsTo = Convert.ToDateTime(myDataset.Tables[0].Rows[myDataset.Tables[0].Rows.Count - 1][2].ToString()).ToString("dd-MM-yyyy HH:mm");
                }
                catch (Exception) 
                { 
                    auditPageEventHelper.recordsFrom = "";
                    auditPageEventHelper.recordsTo = "";
                }
            }

            // With the flag "1", no printed-by text is set and the flag itself is passed on.
            // Otherwise the text reads "<user> on <dd-MM-yyyy HH:mm>".
            if (ReportDisplayDateTime == "1")
            {
                auditPageEventHelper.printedBy = string.Empty;
                auditPageEventHelper.ReportDisplaDateTimeVal = ReportDisplayDateTime;
            }
            else
            {
                auditPageEventHelper.printedBy = Session["UserName"].ToString() + " on " + reportdate; 
            }


            auditPageEventHelper.softwareVersion = "ICDAS 3.0";

            // A note without '@' has only one part after Split, so reading index 1 for the footer
            // throws IndexOutOfRangeException.
            auditPageEventHelper.headerNote = ReportDisplayHeaderFooterNote.Split('@')[0].ToString();

            auditPageEventHelper.footerNote = ReportDisplayHeaderFooterNote.Split('@')[1].ToString();

            // The page geometry is not passed here, only fonts, sizes and the dataset for the
            // helper's own drawing.
            auditPageEventHelper.pdfTableFont = pdfTableFont;
            auditPageEventHelper.bfFonts = bfFonts;
            auditPageEventHelper.bfFonts1 = bfFonts1;
            auditPageEventHelper.pdfTableFont = pdfTableFont;
            auditPageEventHelper.intFontSize = intFontSize;
            // set the data to datatble
            auditPageEventHelper.myDataset = myDataset;

            // Open the document
            pdfDoc.Open();

            // Create header and footer
            auditPageEventHelper.OnOpenDocument(writer, pdfDoc);
        }

        public partial class UserAuditTrailEventHelper : PdfPageEventHelper
        {
            /// <summary>
            /// Both content-byte fields refer to the writer's DirectContent; the header and footer
            /// differ only in their templates.
            /// </summary>
            private PdfContentByte headerPdfCB, footerPdfcb;
            private PdfTemplate headerTemplate, footerTemplate;
            public int intFontSize;
            /// <summary>
            /// Set only when the setup flag is "1"; otherwise it stays null.
            /// </summary>
            public string ReportDisplaDateTimeVal;
            public float pdfTableFont;
            string text;
            public BaseFont bfFonts;
            public BaseFont bfFonts1;
            private iTextSharp.text.Image imghead;

            private float currentLine_X_Size;
            private float currentLine_Y_Size;
            private float pageNo_X_Size;

            public override void OnOpenDocument(PdfWriter writer, Document document)
            {
                // Each call creates new 50 by 50 templates and replaces the ones these fields held
                // before.
                headerPdfCB = writer.DirectContent;
                headerTemplate = headerPdfCB.CreateTemplate(50, 50);

                footerPdfcb = writer.DirectContent;
                footerTemplate = footerPdfcb.CreateTemplate(50, 50);
            }

     

            /// <summary>
            /// Adds nothing per page beyond the base class behaviour.
            /// </summary>
            public override void OnStartPage(PdfWriter writer, Document document)
            {
                base.OnStartPage(writer, document);
            }
        }
    }
}
