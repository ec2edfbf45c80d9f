/*
 * Writes the final page count into a footer template when an iTextSharp PDF report is closed. The
 * nested page-event helper carries report settings as public fields, such as company, equipment,
 * alarm and alert limits, filter ranges and notes. When the document closes, it draws the count
 * into the shared footer template using the shared font fields.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI;
using TalveNor;
using System.Web.UI.DataVisualization.Charting;
using System.Drawing.Imaging;
using iTextSharp;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System.Web.Configuration;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewDataLogPdfReport : System.Web.UI.Page
    {
        public partial class UserAuditTrailEventHelper : iTextSharp.text.pdf.PdfPageEventHelper
        {
            /// <summary>
            /// String settings default to empty strings rather than null.
            /// </summary>
            public string companyName = string.Empty;
            public string logoURL = string.Empty;
            public string reportType = string.Empty;
            public string Version = string.Empty;
            public string EquipmentName = String.Empty;
            public int HeaderStartFrom = 1;
            public string TemperatureLowAlarm = string.Empty;
            public string TemperatureHighAlarm = string.Empty;
            public string HumidityLowAlarm = string.Empty;
            public string HumidityHighAlarm = string.Empty;

            public string TemperatureLowAlert = string.Empty;
            public string TemperatureHighAlert = string.Empty;
            public string HumidityLowAlert = string.Empty;
            public string HumidityHighAlert = string.Empty;    
            public string EquipmentType = string.Empty;
            /// <summary>
            /// The dataset, document and header table stay null until assigned.
            /// </summary>
            public DataSet myDataset = null;
            public string filterFrom = string.Empty;
            public string filterTo = string.Empty;
            public string recordsFrom = string.Empty;
            public string recordsTo = string.Empty;
            public string printedBy = string.Empty;
            public string softwareVersion = string.Empty;

            public string headerNote = string.Empty;
            public string footerNote = string.Empty;

            public Document pdfDoc = null;
            public PdfPTable opdfPTableHeader = null;
            public string ParameterType = string.Empty;

            /// <summary>
            /// We write the total amount of pages to the previously reserved space
            /// in the footer template
            /// </summary>
            /// <param name="writer"></param>
            /// <param name="document"></param>
            public override void OnCloseDocument(PdfWriter writer, iTextSharp.text.Document document)
            {
                // The base handler runs before the footer template is drawn into.
                base.OnCloseDocument(writer, document);
                // Resetting the cursor to zero draws the count at the template's own origin, not
                // at a leftover position.
                currentLine_X_Size = 0;
                currentLine_Y_Size = 0;

                footerTemplate.BeginText();
                // The count shown is the writer's page number minus 1, so a writer page number of
                // 6 writes "5".
                text = (writer.PageNumber - 1).ToString();
                // The count is drawn two points larger than the base font size.
                footerTemplate.SetFontAndSize(bfFonts, intFontSize + 2);
                footerTemplate.SetTextMatrix((currentLine_X_Size), (currentLine_Y_Size));
                footerTemplate.ShowText(text);
                footerTemplate.EndText();
                // Moves the horizontal cursor past the drawn text.
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
            }

            /// <summary>
            /// Narrows a double to float, so precision beyond about seven significant digits is
            /// lost and values outside float range become infinity.
            /// </summary>
            public static float ToSingle(double value)
            {
                return (float)value;
            }
        }
    }
}
