/*
 * Builds the column-heading and closing rows of a landscape PDF data-log table, and prepares the
 * page-event helper that carries report details for each page of a PDF written to the HTTP
 * response. CreateHeaderFooter binds a PdfWriter to Response.OutputStream and copies alert limits,
 * session filters, the logged time span and header/footer notes from the dataset and session into
 * a UserAuditTrailEventHelper. It then opens the document, so it must run before any content is
 * added. CreateDatatableHeader and CreateDatatableFooter both size their rows from ParameterNo in
 * the first row of table 0, then pad with empty cells up to the table's column count.
 */
using System;
using System.Data;
using System.Drawing;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data.SqlClient;
using iTextSharp.text;
using Font = iTextSharp.text.Font;
using Rectangle = iTextSharp.text.Rectangle;
using iTextSharp.text.pdf;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewDataLogPdfReport : System.Web.UI.Page
    {
        GeneralFunction objGeneralFunction = new GeneralFunction();
        /// <summary>
        /// Rotating A4 gives a landscape page of 842 by 595 points, which is the width getCellWidth
        /// divides up.
        /// </summary>
        Rectangle pageSize = PageSize.A4.Rotate();
        /// <summary>
        /// Margins are in points; the 240-point top margin is far larger than the others and leaves
        /// room above the table body.
        /// </summary>
        float marginLeft = 40, marginRight = 40, marginTop = 240, marginBottom = 50;
        
        float pdfTableFont = 10;        
        /// <summary>
        /// TempChannel is overwritten by CreateDatatableHeader with the dataset's ParameterNo.
        /// </summary>
        int intFontSize = 10, TempChannel = 0;
        public int intCO2HidePanel = 0;
        UserAuditTrailEventHelper auditPageEventHelper = new UserAuditTrailEventHelper();
        double[] minTemp = new Double[20];
        double[] maxTemp = new Double[20];
        double[] minHumid = new Double[20];
        double[] maxHumid = new Double[20];
        /// <summary>
        /// Times Roman with the CP1252 encoding and embedding turned off; bfFonts1 below is the
        /// bold face, and both are handed to the page helper.
        /// </summary>
        BaseFont bfFonts = BaseFont.CreateFont(BaseFont.TIMES_ROMAN, BaseFont.CP1252, false);
        BaseFont bfFonts1 = BaseFont.CreateFont(BaseFont.TIMES_BOLD, BaseFont.CP1252, false);
        String recordsFrom = string.Empty;
        String recordsTo = string.Empty;
        String reportdate = string.Empty;
        String ReportDisplayDateTime = string.Empty;
        String ReportDisplayHeaderFooterNote = string.Empty;
        string strimagePath = string.Empty;
        
        private void CreateDatatableFooter(Document pdfDoc, PdfPTable pdfPTable, PdfPCell cell, DataSet myDataset, Font oFont)
        {            
            // Reads the channel count from the first data row, so an empty table 0 throws here
            // before any cell is added.
            int NumberOfChannels = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            // j counts the cells added to this row so the padding loop can complete the row.
            int j = 0;

            // The three blank cells sit under the Rec No., Log Date and Time columns of the
            // heading row.
            cell = new PdfPCell(new Phrase("", oFont));            
            cell.FixedHeight = 0;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell); j++;

            cell = new PdfPCell(new Phrase("", oFont));            
            cell.FixedHeight = 0;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell); j++;

            cell = new PdfPCell(new Phrase("", oFont));            
            cell.FixedHeight = 0;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell); j++;

            // Integer division splits the channels evenly between the temperature and humidity
            // blocks; ParameterNo 5 gives two cells per block and drops the odd channel.
            for (int i = 0; i < (NumberOfChannels / 2); i++)
            {                
                cell = new PdfPCell(new Phrase("", oFont));                
                cell.FixedHeight = 0;
                pdfPTable.AddCell(cell); j++;
            }

            for (int i = 0; i < (NumberOfChannels / 2); i++)
            {
                cell = new PdfPCell(new Phrase("", oFont));                
                cell.FixedHeight = 0;
                pdfPTable.AddCell(cell); j++;
            }
            // Pads the row to the table width, e.g. 23 columns with ParameterNo 8 gives 3 + 4 + 4
            // = 11 cells, so 12 blanks are added and iText sees a complete row.
            if (j < pdfPTable.NumberOfColumns)
            {
                for (int x = j; x < pdfPTable.NumberOfColumns; x++)
                {
                    cell = new PdfPCell(new Phrase("", oFont));                
                    cell.FixedHeight = 0;
                    pdfPTable.AddCell(cell); j++;
                }
            }
            
        }

        /// <summary>
        /// Emits two rows: a banner row whose colspans of 3, 10 and 10 cover 23 columns, then one
        /// label per column.
        /// </summary>
        private void CreateDatatableHeader(Document pdfDoc, PdfPTable pdfPTable, PdfPCell cell, DataSet myDataset, Font oFont)
        {

            Font sFont = new Font(bfFonts, 15, Font.NORMAL, iTextSharp.text.Color.BLACK);
            Font sFont1 = new Font(bfFonts1, 15, Font.NORMAL, iTextSharp.text.Color.BLACK);
            Font sFontBase = new Font(bfFonts, 12, Font.NORMAL, iTextSharp.text.Color.BLACK);
            Font sFont2 = new Font(bfFonts, 12, Font.UNDERLINE, iTextSharp.text.Color.BLACK);
            Font oFont1 = new Font(bfFonts, pdfTableFont, Font.BOLD, iTextSharp.text.Color.BLACK);

            // An empty, borderless cell spanning the three leading columns keeps the banners
            // aligned over the channel columns.
            cell = new PdfPCell(new Phrase("", sFont));            
            cell.FixedHeight = 22;
            cell.Border = 0;
            cell.Colspan = 3;
            pdfPTable.AddCell(cell);

            cell = new PdfPCell(new Phrase("- - - - - - - - -Temperature (ºC)- - - - - - - - - -", sFont1));            
            cell.FixedHeight = 22;
            cell.Border = 0;
            cell.Colspan = 10;
            pdfPTable.AddCell(cell);

            // Unlike the temperature banner, this cell keeps its top border while its bottom, left
            // and right widths are zeroed.
            cell = new PdfPCell(new Phrase("- - - - - - - - - -Humidity (%RH)- - - - - - - - - - -", sFont1));
            cell.FixedHeight = 22;
            cell.Colspan = 10;
            cell.BorderWidthBottom = 0;
            cell.BorderWidthLeft = 0;
            cell.BorderWidthRight = 0;
            pdfPTable.AddCell(cell);

            // Stores the channel count in the TempChannel field as a side effect, using the same
            // first-row ParameterNo read as the footer.
            TempChannel = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            int j = 0;
            cell = new PdfPCell(new Phrase("Rec No.", oFont));
            cell.FixedHeight = 15;
            cell.Border = 0;            
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            j++;
            cell = new PdfPCell(new Phrase("Log Date" , oFont));
            cell.FixedHeight = 15;
            cell.Border = 0;            
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            j++;
            cell = new PdfPCell(new Phrase("Time", oFont));
            cell.FixedHeight = 15;
            cell.Border = 0;            
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            j++;
            // Temperature labels run Ch-1 to Ch-n, where n is half of ParameterNo.
            for (int i = 0; i < (TempChannel / 2); i++)
            {
                cell = new PdfPCell(new Phrase("Ch-" + (i + 1) , oFont));
                cell.FixedHeight = 15;
                cell.Border = 0;                
                pdfPTable.AddCell(cell);
                j++;
            }

            // Humidity labels restart at Ch-1, so each block numbers its channels independently.
            for (int i = 0; i < (TempChannel / 2); i++)
            {
                cell = new PdfPCell(new Phrase("Ch-" + (i + 1), oFont));
                cell.FixedHeight = 15;
                cell.Border = 0;                
                pdfPTable.AddCell(cell);
                j++;
            }
            
            // Same padding rule as the footer, with 15-point borderless cells so the label row
            // matches the table width.
            if(j < pdfPTable.NumberOfColumns)
            {
                for (int i = j; i < pdfPTable.NumberOfColumns; i++)
                {
                    cell = new PdfPCell(new Phrase("" , oFont));
                    cell.FixedHeight = 15;
                    cell.Border = 0;
                    pdfPTable.AddCell(cell);
                    j++;
                }
            }            

        }
        /// <summary>
        /// Converts a percentage into points of printable width: 842 minus 80 points of margins is
        /// 762, so 25 percent gives 190.5.
        /// </summary>
        private float getCellWidth(int widthPercent, Document pdfDoc)
        {
            return (pdfDoc.PageSize.Width - (pdfDoc.LeftMargin + pdfDoc.RightMargin)) * widthPercent / 100;
        }

        private void CreateHeaderFooter(Document pdfDoc, DataSet myDataset)
        {
            // The writer streams the PDF straight into the HTTP response body.
            PdfWriter writer = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);
            // This local helper shadows the field of the same name; only this instance is
            // registered with the writer and filled below.
            UserAuditTrailEventHelper auditPageEventHelper = new UserAuditTrailEventHelper();
            writer.PageEvent = auditPageEventHelper;
            auditPageEventHelper.ParameterType = Session["VDLParameterType"].ToString();
            auditPageEventHelper.Version = myDataset.Tables[0].Rows[0]["Version"].ToString();
            // Limits are rounded to one decimal and printed with a fixed decimal, e.g. 8.04
            // becomes "8.0" and 8 becomes "8.0".
            auditPageEventHelper.TemperatureHighAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperUpperValue1"].ToString()),1).ToString("0.0");
            auditPageEventHelper.TemperatureLowAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerLowerValue1"].ToString()),1).ToString("0.0");
            auditPageEventHelper.HumidityHighAlert =  Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperUpperValue2"].ToString()) , 1).ToString("0.0");
            auditPageEventHelper.HumidityLowAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerLowerValue2"].ToString()) , 1).ToString("0.0");
            auditPageEventHelper.companyName = Session["CompanyName"].ToString();
            auditPageEventHelper.logoURL = "~/CompanyLogo/1_Logo_Small.png";
            auditPageEventHelper.reportType = Session["VDLReportType"].ToString();
            // Session dates are parsed and reformatted as day-month-year hours:minutes, e.g.
            // "05-03-2024 14:30" style output.
            auditPageEventHelper.filterFrom = Convert.ToDateTime(Session["VDLReportFromDate"].ToString()).ToString("dd-MM-yyyy HH:mm");
            auditPageEventHelper.filterTo = Convert.ToDateTime(Session["VDLReportToDate"].ToString()).ToString("dd-MM-yyyy HH:mm");
            reportdate = System.DateTime.Now.ToString("dd-MM-yyyy HH:mm");            
            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();            
            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));
            auditPageEventHelper.EquipmentName = Session["VDLEquipmentName"].ToString();
            // If table 3 or its CO2HidePanel column is absent or unparsable, the exception is
            // swallowed and the helper keeps its default of 0.
            try
            {
                auditPageEventHelper.intCO2HidePanel = int.Parse(myDataset.Tables[3].Rows[0]["CO2HidePanel"].ToString());
            }
            catch (Exception ex)
            {
                
            }
            // Any log type other than "0" sets HeaderStartFrom to 3.
            if (Session["VDLLogType"].ToString() != "0")
                auditPageEventHelper.HeaderStartFrom = 3;
            try
            {                
                auditPageEventHelper.EquipmentType = myDataset.Tables[0].Rows[0]["Equipment Type"].ToString();
                auditPageEventHelper.TemperatureLowAlarm = myDataset.Tables[0].Rows[0]["SensorLowerValue1"].ToString();
                auditPageEventHelper.TemperatureHighAlarm = myDataset.Tables[0].Rows[0]["SensorUpperValue1"].ToString();
                // Equipment types containing "DC" take their humidity alarm limits from the second
                // sensor columns.
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                {
                    auditPageEventHelper.HumidityLowAlarm = myDataset.Tables[0].Rows[0]["SensorLowerValue2"].ToString();
                    auditPageEventHelper.HumidityHighAlarm = myDataset.Tables[0].Rows[0]["SensorUpperValue2"].ToString();
                }
            }
            catch (Exception ex)
            {
                auditPageEventHelper.TemperatureLowAlarm = string.Empty;
                auditPageEventHelper.TemperatureHighAlarm = string.Empty;
                auditPageEventHelper.EquipmentType = string.Empty;
            }
            try
            {
                // A second check copies the same humidity alarm columns for types containing "HC",
                // "PSH" or "CO2"; if this lookup fails both values become "0.0".
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("HC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO2"))
                {
                    auditPageEventHelper.HumidityLowAlarm = myDataset.Tables[0].Rows[0]["SensorLowerValue2"].ToString();
                    auditPageEventHelper.HumidityHighAlarm = myDataset.Tables[0].Rows[0]["SensorUpperValue2"].ToString();
                }
            }
            catch (Exception ex)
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
                    // Column 2 of the first and last rows gives the span of the logged records; a
                    // value that cannot be parsed as a date blanks both ends.
                    auditPageEventHelper.recordsFrom = Convert.ToDateTime(myDataset.Tables[0].Rows[0][2].ToString()).ToString("dd-MM-yyyy HH:mm");
                    auditPageEventHelper.recordsTo = Convert.ToDateTime(myDataset.Tables[0].Rows[(myDataset.Tables[0].Rows.Count - 1)][2].ToString()).ToString("dd-MM-yyyy HH:mm");
                }
                catch (Exception ex)
                {
                    auditPageEventHelper.recordsFrom = "";
                    auditPageEventHelper.recordsTo = "";
                }
            }
            // A setup value of "1" suppresses the "printed by" line and passes the setting on to
            // the helper instead.
            if (ReportDisplayDateTime == "1")
            {
                auditPageEventHelper.printedBy = string.Empty;
                auditPageEventHelper.ReportDisplaDateTimeVal = ReportDisplayDateTime;
            }
            else
            {
                // Otherwise the line combines the session user name with the time this report was
                // generated.
                auditPageEventHelper.printedBy = Session["UserName"].ToString() + " on " + reportdate;
            }            
            auditPageEventHelper.softwareVersion = "ICDAS 3.0";            
            // The branch note must contain an '@': the text before it becomes the header note and
            // the text after it the footer note, and without one the [1] index throws.
            auditPageEventHelper.headerNote = ReportDisplayHeaderFooterNote.Split('@')[0].ToString();
            auditPageEventHelper.footerNote = ReportDisplayHeaderFooterNote.Split('@')[1].ToString();

            auditPageEventHelper.pdfTableFont = pdfTableFont;
            auditPageEventHelper.bfFonts = bfFonts;
            auditPageEventHelper.bfFonts1 = bfFonts1;
            auditPageEventHelper.pdfTableFont = pdfTableFont;
            auditPageEventHelper.intFontSize = intFontSize;
            auditPageEventHelper.myDataset = myDataset;
            // Opening the document after the helper is registered and filled ensures the page
            // events see these values; OnOpenDocument is then called explicitly to create its
            // templates.
            pdfDoc.Open();
            auditPageEventHelper.OnOpenDocument(writer, pdfDoc);
        }

        public partial class UserAuditTrailEventHelper : PdfPageEventHelper
        {
            /// <summary>
            /// Both content-byte fields are assigned the same writer.DirectContent in
            /// OnOpenDocument.
            /// </summary>
            PdfContentByte headerPdfCB, footerPdfcb;
            PdfTemplate headerTemplate, footerTemplate;               
            public int intFontSize;
            public string ReportDisplaDateTimeVal;
            public float pdfTableFont;
            string text;            
            public BaseFont bfFonts;
            public BaseFont bfFonts1;
            iTextSharp.text.Image imghead;            
            float currentLine_X_Size;
            float currentLine_Y_Size;
            float pageNo_X_Size;
            public int intCO2HidePanel = 0;

            /// <summary>
            /// Creates two 50 by 50 point templates, one for the header and one for the footer,
            /// from the writer's direct content.
            /// </summary>
            public override void OnOpenDocument(PdfWriter writer, Document document)
            {               
                headerPdfCB = writer.DirectContent;
                headerTemplate = headerPdfCB.CreateTemplate(50, 50);

                footerPdfcb = writer.DirectContent;
                footerTemplate = footerPdfcb.CreateTemplate(50, 50);
            }

            /// <summary>
            /// Only defers to the base implementation; no drawing happens when a page starts.
            /// </summary>
            public override void OnStartPage(PdfWriter writer, Document document)
            {
                base.OnStartPage(writer, document);
                }
            }
        }
    }
