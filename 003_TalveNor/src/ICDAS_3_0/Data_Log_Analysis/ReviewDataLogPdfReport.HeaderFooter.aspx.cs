/*
 * Sets up a landscape A4 PDF report of temperature and humidity log readings, written straight to
 * the HTTP response, and builds the rows above and below its data table. CreateHeaderFooter ties a
 * PdfWriter to the response stream and registers a new UserAuditTrailEventHelper as the page
 * event. It fills the helper from session values and the first data row, opens the document and
 * has the helper create its templates. CreateDatatableHeader and CreateDatatableFooter append rows
 * of three leading columns plus two equal channel groups, padded with blank cells to the table's
 * column count. The fonts and font sizes held on the page are handed to the helper so both draw
 * with the same faces.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Drawing;
using System.Data.SqlClient;
using iTextSharp.text;
using Font = iTextSharp.text.Font;
using Rectangle = iTextSharp.text.Rectangle;
using Color = iTextSharp.text.Color;
using iTextSharp.text.pdf;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ReviewDataLogPdfReport : System.Web.UI.Page
    {
        GeneralFunction objGeneralFunction = new GeneralFunction();
        /// <summary>
        /// Rotating A4 swaps width and height, giving a landscape page of 842 by 595 points.
        /// </summary>
        Rectangle pageSize = PageSize.A4.Rotate();
        /// <summary>
        /// Margins are in points; getCellWidth reads margins from the Document it is given rather
        /// than from these fields.
        /// </summary>
        float marginLeft = 40;
        float marginRight = 40;
        float marginTop = 240;
        float marginBottom = 33;
        /// <summary>
        /// pdfTableFont is the float size used for the bold table font and passed to the helper;
        /// intFontSize is passed to the helper separately.
        /// </summary>
        float pdfTableFont = 10;
        int intFontSize = 10;
        /// <summary>
        /// Set by CreateDatatableHeader from the ParameterNo value of the first data row.
        /// </summary>
        int TempChannel = 0;

        UserAuditTrailEventHelper auditPageEventHelper = new UserAuditTrailEventHelper();

        private double[] minTemp = new double[20];
        private double[] maxTemp = new double[20];
        private double[] minHumid = new double[20];
        private double[] maxHumid = new double[20];
        

        // create the instances of base font
        BaseFont bfFonts = BaseFont.CreateFont(BaseFont.TIMES_ROMAN, BaseFont.CP1252, false);
        /// <summary>
        /// Both faces use CP1252 encoding and are not embedded; bfFonts (regular) builds the header
        /// fonts, and both are handed to the page-event helper.
        /// </summary>
        BaseFont bfFonts1 = BaseFont.CreateFont(BaseFont.TIMES_BOLD, BaseFont.CP1252, false);

        public int intCO2HidePanel = 0;
        string recordsFrom = string.Empty;
        string recordsTo = string.Empty;
        /// <summary>
        /// Filled in CreateHeaderFooter: reportdate is the print time, and the other two hold the
        /// application setting and the branch header/footer text.
        /// </summary>
        string reportdate = string.Empty;
        string ReportDisplayDateTime = string.Empty;
        string ReportDisplayHeaderFooterNote = string.Empty;

        private void CreateDatatableFooter(Document pdfDoc, PdfPTable pdfPTable, PdfPCell cell, DataSet myDataset, Font oFont)
        {
            // Reads ParameterNo from the first row, so an empty first table throws here; the value
            // is split in half by integer division below, so 7 gives 3 cells per group.
            int chnCount = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            int cellCount = 0;

            // These three blank cells sit under the Rec No., Log Date and Time columns of the
            // header.
            cell = new PdfPCell(new Phrase("", oFont));
            // A FixedHeight of 0 sets no fixed height, so the row height comes from the blank
            // content.
            cell.FixedHeight = 0f;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            cellCount++;

            cell = new PdfPCell(new Phrase("", oFont));
            cell.FixedHeight = 0f;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            cellCount++;

            cell = new PdfPCell(new Phrase("", oFont));
            cell.FixedHeight = 0f;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            cellCount++;

            // Two groups of chnCount/2 blanks mirror the temperature and humidity channel columns;
            // for chnCount 8 this makes 3 + 4 + 4 = 11 cells.
            for (int iCnt = 0; iCnt < chnCount/2; iCnt++)
            {
                cell = new PdfPCell(new Phrase("", oFont));
                cell.FixedHeight = 0f;
                pdfPTable.AddCell(cell);
                cellCount++;
            }

            for (int iCnt = 0; iCnt < chnCount/2; iCnt++)
            {
                cell = new PdfPCell(new Phrase("", oFont));
                cell.FixedHeight = 0f;
                pdfPTable.AddCell(cell);
                cellCount++;
            }

            //+++++++++Fill the Remaining Cells in the Table+++++++++++++++

            if (cellCount < pdfPTable.NumberOfColumns)
            {
                // Pads the row to the table width so it is complete; with 23 columns and 11 cells,
                // 12 blanks are added. If cellCount already meets or exceeds the column count,
                // nothing is added and extra cells spill into a new row.
                for (int iCnt = cellCount; iCnt < pdfPTable.NumberOfColumns; iCnt++)
                {
                    cell = new PdfPCell(new Phrase("", oFont));
                    cell.FixedHeight = 0f;
                    pdfPTable.AddCell(cell);
                    cellCount++;
                }
            }



        }

        /// <summary>
        /// The first row is a 3-column blank, a 10-column temperature caption and a 10-column
        /// humidity caption, 23 columns in all whatever the channel count; the second row labels
        /// each column, then pads to the column count.
        /// </summary>
        private void CreateDatatableHeader(Document pdfDoc, PdfPTable pdfPTable, PdfPCell cell, DataSet myDataset, Font oFont)
        {
            Font boldFont = new Font(bfFonts, 15f, Font.NORMAL, Color.BLACK);
            Font boldFontc = new Font(bfFonts, 12f, Font.NORMAL, Color.BLACK);
            Font boldFontcu = new Font(bfFonts, 12f, Font.UNDERLINE, Color.BLACK);
            Font boldFontb = new Font(bfFonts, pdfTableFont, Font.BOLD, Color.BLACK);

          


            cell = new PdfPCell(new Phrase("", boldFont));
            cell.FixedHeight = 22f;
            cell.Border = 0;
            cell.Colspan = 3;
            pdfPTable.AddCell(cell);

            // Spans 10 columns with no border.
            cell = new PdfPCell(new Phrase("- - - - - - - - -Temperature (ºC)- - - - - - - - - -", boldFont));
            cell.FixedHeight = 22f;
            cell.Border = 0;
            cell.Colspan = 10;
            pdfPTable.AddCell(cell);

            // Only bottom, left and right widths are zeroed, so this caption keeps its top border.
            cell = new PdfPCell(new Phrase("- - - - - - - - - -Humidity (%RH)- - - - - - - - - - -", boldFont));
            cell.FixedHeight = 22f;
            cell.Colspan = 10;
            cell.BorderWidthBottom = 0;
            cell.BorderWidthLeft = 0;
            cell.BorderWidthRight = 0;
            pdfPTable.AddCell(cell);

         

            // Stored in the field TempChannel; each of the two groups below gets TempChannel/2
            // columns.
            TempChannel = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());

            int dataCount = 0;


            cell = new PdfPCell(new Phrase("Rec No.", oFont));
            cell.FixedHeight = 15f;
            cell.Border = 0;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            dataCount++;

            cell = new PdfPCell(new Phrase("Log Date", oFont));
            cell.FixedHeight = 15f;
            cell.Border = 0;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            dataCount++;

            cell = new PdfPCell(new Phrase("Time", oFont));
            cell.FixedHeight = 15f;
            cell.Border = 0;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            pdfPTable.AddCell(cell);
            dataCount++;

            // Channel numbering restarts at Ch-1 in the second group, so TempChannel 6 yields Ch-1
            // to Ch-3 twice.
            for (int iCnt = 0; iCnt < TempChannel/2; iCnt++)
            {
                cell = new PdfPCell(new Phrase("Ch-" + (iCnt + 1).ToString(), oFont));
                cell.FixedHeight = 15f;
                cell.Border = 0;
                pdfPTable.AddCell(cell);
                dataCount++;
            }

            for (int iCnt = 0; iCnt < TempChannel/2; iCnt++)
            {
                cell = new PdfPCell(new Phrase("Ch-" + (iCnt + 1).ToString(), oFont));
                cell.FixedHeight = 15f;
                cell.Border = 0;
                pdfPTable.AddCell(cell);
                dataCount++;
            }
           

            if (dataCount < pdfPTable.NumberOfColumns)
            {
                // Same padding as the footer, with borderless 15-point cells.
                for (int iCnt = dataCount; iCnt < pdfPTable.NumberOfColumns; iCnt++)
                {
                    cell = new PdfPCell(new Phrase("", oFont));
                    cell.FixedHeight = 15f;
                    cell.Border = 0;
                    pdfPTable.AddCell(cell);
                    dataCount++;
                }
            }
        }

        private float getCellWidth(int widthPercent, Document pdfDoc)
        {
            // Usable width between the margins times the percentage; with width 842 and margins of
            // 40 each, 25 gives 762 * 25 / 100 = 190.5.
            return ((pdfDoc.PageSize.Width - (pdfDoc.LeftMargin + pdfDoc.RightMargin)) * widthPercent) / 100;
        }

        private void CreateHeaderFooter(Document pdfDoc, DataSet myDataset)
        {
            // The writer must be bound before pdfDoc.Open below; output goes directly into the
            // response stream.
            PdfWriter writer = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);

         
            // A fresh helper is created here and registered, so all values below are set on it
            // before the document opens.
            UserAuditTrailEventHelper objUserAuditTrailEventHelper = new UserAuditTrailEventHelper();


            writer.PageEvent = objUserAuditTrailEventHelper;

            // Each Session value is read with ToString, so a missing key throws a
            // NullReferenceException.
            objUserAuditTrailEventHelper.ParameterType = Session["RVDLParameterType"].ToString();
            objUserAuditTrailEventHelper.Version = myDataset.Tables[0].Rows[0]["Version"].ToString();
            // Alert limits are rounded to one decimal and shown as "0.0", e.g. 25.46 becomes
            // "25.5".
            objUserAuditTrailEventHelper.TemperatureHighAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperUpperValue1"].ToString()), 1).ToString("0.0");
            objUserAuditTrailEventHelper.TemperatureLowAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerLowerValue1"].ToString()), 1).ToString("0.0");
            objUserAuditTrailEventHelper.HumidityHighAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperUpperValue2"].ToString()), 1).ToString("0.0");
            objUserAuditTrailEventHelper.HumidityLowAlert = Math.Round(Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerLowerValue2"].ToString()), 1).ToString("0.0");
            objUserAuditTrailEventHelper.companyName = Session["CompanyName"].ToString();
            objUserAuditTrailEventHelper.logoURL = "~/CompanyLogo/1_Logo_Small.png";
            objUserAuditTrailEventHelper.reportType = Session["RVDLReportType"].ToString();
            // Session filter dates are reparsed and shown as dd-MM-yyyy HH:mm.
            objUserAuditTrailEventHelper.filterFrom = Convert.ToDateTime(Session["RVDLReportFromDate"].ToString()).ToString("dd-MM-yyyy HH:mm");
            objUserAuditTrailEventHelper.filterTo = Convert.ToDateTime(Session["RVDLReportToDate"].ToString()).ToString("dd-MM-yyyy HH:mm");
            reportdate = DateTime.Now.ToString("dd-MM-yyyy HH:mm");

            // The setup value is compared with "1" further down to decide whether a printed-by
            // line is shown.
            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();
            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));



            objUserAuditTrailEventHelper.EquipmentName = Session["RVDLEquipmentName"].ToString();

            try
            {
                // If table 3 or its CO2HidePanel value is missing or not an integer, the exception
                // is swallowed and the helper keeps its default of 0.
                objUserAuditTrailEventHelper.intCO2HidePanel = int.Parse(myDataset.Tables[3].Rows[0]["CO2HidePanel"].ToString());
            }
            catch (Exception ex)
            { }

            try
            {
                // A failure anywhere here clears the type and temperature alarm values but leaves
                // any humidity values untouched.
                objUserAuditTrailEventHelper.EquipmentType = myDataset.Tables[0].Rows[0]["Equipment Type"].ToString();
                objUserAuditTrailEventHelper.TemperatureLowAlarm = myDataset.Tables[0].Rows[0]["SensorLowerValue1"].ToString();
                objUserAuditTrailEventHelper.TemperatureHighAlarm = myDataset.Tables[0].Rows[0]["SensorUpperValue1"].ToString();
                // A substring test, so any type containing "DC" gets humidity alarm limits.
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                {
                    objUserAuditTrailEventHelper.HumidityLowAlarm = myDataset.Tables[0].Rows[0]["SensorLowerValue2"].ToString();
                    objUserAuditTrailEventHelper.HumidityHighAlarm = myDataset.Tables[0].Rows[0]["SensorUpperValue2"].ToString();
                }
            }
            catch (Exception ex)
            {
                objUserAuditTrailEventHelper.TemperatureLowAlarm = string.Empty;
                objUserAuditTrailEventHelper.TemperatureHighAlarm = string.Empty;
                objUserAuditTrailEventHelper.EquipmentType = string.Empty;
            }

            try
            {
                // Types containing HC, PSH or CO2 also get humidity limits; a failure sets both to
                // "0.0".
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("HC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO2"))
                {
                    objUserAuditTrailEventHelper.HumidityLowAlarm = myDataset.Tables[0].Rows[0]["SensorLowerValue2"].ToString();
                    objUserAuditTrailEventHelper.HumidityHighAlarm = myDataset.Tables[0].Rows[0]["SensorUpperValue2"].ToString();
                }
            }
            catch (Exception ex)
            {
                objUserAuditTrailEventHelper.HumidityLowAlarm = "0.0";
                objUserAuditTrailEventHelper.HumidityHighAlarm = "0.0";
            }

            if (myDataset.Tables[0].Rows.Count == 0)
            {
                objUserAuditTrailEventHelper.recordsFrom = string.Empty;
                objUserAuditTrailEventHelper.recordsTo = string.Empty;
            }
            else
            {
                try
                {
                    // The third column (index 2) of the first and last rows, in table order, gives
                    // the record span; a value that does not parse as a date blanks both ends.
                    objUserAuditTrailEventHelper.recordsFrom = Convert.ToDateTime(myDataset.Tables[0].Rows[0][2].ToString()).ToString("dd-MM-yyyy HH:mm");
                    objUserAuditTrailEventHelper.recordsTo = Convert.ToDateTime(myDataset.Tables[0].Rows[myDataset.Tables[0].Rows.Count - 1][2].ToString()).ToString("dd-MM-yyyy HH:mm");
                }
                catch (Exception exe)
                {
                    objUserAuditTrailEventHelper.recordsFrom = "";
                    objUserAuditTrailEventHelper.recordsTo = "";
                }
              
                
            }

            // With the setting "1" the printed-by line is empty; otherwise it reads as the user
            // name, " on " and the current time.
            if (ReportDisplayDateTime == "1")
            {
                objUserAuditTrailEventHelper.printedBy = string.Empty;
                objUserAuditTrailEventHelper.ReportDisplaDateTimeVal = ReportDisplayDateTime;
            }
            else
            {
                objUserAuditTrailEventHelper.printedBy = Session["UserName"].ToString() + " on " + reportdate;
            }


            objUserAuditTrailEventHelper.softwareVersion = "ICDAS 3.0";
            // The branch note is split at '@': text before the first '@' is the header, text
            // between the first and second is the footer. A note with no '@' makes index 1 throw.
            objUserAuditTrailEventHelper.headerNote = ReportDisplayHeaderFooterNote.Split('@')[0].ToString();
            objUserAuditTrailEventHelper.footerNote = ReportDisplayHeaderFooterNote.Split('@')[1].ToString();


            // Copies the page's font settings so the helper draws with the same faces and sizes as
            // the table.
            objUserAuditTrailEventHelper.pdfTableFont = pdfTableFont;
            objUserAuditTrailEventHelper.bfFonts = bfFonts;
            objUserAuditTrailEventHelper.bfFonts1 = bfFonts1;
            objUserAuditTrailEventHelper.pdfTableFont = pdfTableFont;

            objUserAuditTrailEventHelper.intFontSize = intFontSize;
            // The helper receives the whole dataset, not just the first row.
            objUserAuditTrailEventHelper.myDataset = myDataset;
            

            pdfDoc.Open();
            // Called after Open so the header and footer templates exist before any page content
            // is added.
            objUserAuditTrailEventHelper.OnOpenDocument(writer, pdfDoc);
        }


        public partial class UserAuditTrailEventHelper : PdfPageEventHelper
        {
            /// <summary>
            /// Both content references point to the writer's single DirectContent layer.
            /// </summary>
            PdfContentByte headerPdfCB, footerPdfcb;
            PdfTemplate headerTemplate, footerTemplate;

            /// <summary>
            /// Public fields are set by CreateHeaderFooter before the document opens.
            /// </summary>
            public int intFontSize = 0;
            public int intCO2HidePanel = 0;
            public string ReportDisplaDateTimeVal;
            // constructor
            public UserAuditTrailEventHelper()
            {
            }

            public float pdfTableFont;
            string text;
            public BaseFont bfFonts = null;
            public BaseFont bfFonts1 = null;
            iTextSharp.text.Image imghead;
            float currentLine_X_Size;
            float currentLine_Y_Size;
            float pageNo_X_Size;

            //Fires when the PDF document is opened. The header and footer PdfTemplate objects are created with a width and height of 50 units.
            public override void OnOpenDocument(PdfWriter writer, Document document)
            {
                //Here us used PdfContentByte to add top left header to the page
                headerPdfCB = writer.DirectContent;
                headerTemplate = headerPdfCB.CreateTemplate(50, 50); //this is the name and size of the template
                // Header and footer share the same content layer but get two independent
                // templates.
                footerPdfcb = writer.DirectContent;
                footerTemplate = footerPdfcb.CreateTemplate(50, 50);
            }

            /// <summary>
            /// Adds nothing beyond the base implementation.
            /// </summary>
            public override void OnStartPage(PdfWriter writer, Document document)
            {
                base.OnStartPage(writer, document);
            }
        }

    }
}
