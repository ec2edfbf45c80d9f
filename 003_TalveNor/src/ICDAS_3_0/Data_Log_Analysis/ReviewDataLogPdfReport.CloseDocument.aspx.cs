/*
 * Stamps the total page count into a shared footer template when the PDF document closes, once
 * every page has been written. The class also carries the public report details (company,
 * equipment, alarm and alert limits, filters, notes) for its header and footer work.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web.UI;
using System.Web.UI.WebControls;
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ReviewDataLogPdfReport : System.Web.UI.Page
    {
        public partial class UserAuditTrailEventHelper : PdfPageEventHelper
        {
            public override void OnCloseDocument(PdfWriter writer, Document document)
            {
                // Lets the base event helper finish its own close handling before the template is
                // filled.
                base.OnCloseDocument(writer, document);

                // Draws at the template's origin (0,0), which is in the template's own coordinate
                // space.
                currentLine_X_Size = 0;
                currentLine_Y_Size = 0;

                footerTemplate.BeginText();
                // At close the writer's page number is one past the last written page, so after
                // five pages it reads 6 and the text becomes "5".
                text = (writer.PageNumber - 1).ToString();
                footerTemplate.SetFontAndSize(this.bfFonts, intFontSize + 2);
                footerTemplate.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerTemplate.ShowText(text);
                footerTemplate.EndText();
                currentLine_X_Size = currentLine_X_Size + this.bfFonts.GetWidthPoint(text, intFontSize);
            }

            /// <summary>
            /// Text fields start as empty strings rather than null, and the object fields start as
            /// null until a caller assigns them.
            /// </summary>
            public string companyName = string.Empty;
            public string logoURL = string.Empty;
            public string reportType = string.Empty;
            public string Version = string.Empty;
            public string EquipmentName = string.Empty;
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
        }
    }
}
