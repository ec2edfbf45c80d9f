/*
 * Writes the document's total page count once the PDF closes, since that number is only known at
 * the end. It does this by drawing it into a shared footer template. The nested page-event helper
 * also carries public report settings set before rendering: alarm and alert limits, filter and
 * record ranges, notes, the dataset and the target document.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System.Data.SqlClient;


/*
   This class is responsible for generating Pdf reports for the Approved Data Logs 
   depending upon multiple criteria selected on the interface / before generating the Pdf
 */


namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewApprovedDataLogPdfReport : System.Web.UI.Page
    {
        public partial class UserAuditTrailEventHelper : iTextSharp.text.pdf.PdfPageEventHelper
        {
            /// <summary>
            /// Close document event
            /// </summary>
            /// <param name="writer"></param>
            /// <param name="document"></param>
            public override void OnCloseDocument(PdfWriter writer, Document document)
            {
                // Run the base close handling before drawing the count.
                base.OnCloseDocument(writer, document);


                // Reset the cursor so the count is drawn at the template's own origin rather than
                // at any earlier position.
                currentLine_X_Size = 0f;
                currentLine_Y_Size = 0f;

                footerTemplate.BeginText();


                // At close the writer's page number is one past the last page written. For
                // example, a five-page report reports 6 here, so "5" is written.
                text = (writer.PageNumber - 1).ToString();

                // Uses the report font two points larger than the base size.
                footerTemplate.SetFontAndSize(this.bfFonts, this.intFontSize + 2);
                footerTemplate.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);

                // writes the total page count into the footer template
                footerTemplate.ShowText(this.text);
                footerTemplate.EndText();
                // Moves the cursor right by the text width, measured at the base font size rather
                // than the enlarged one.
                currentLine_X_Size += this.bfFonts.GetWidthPoint(text, intFontSize);

            }

            // All variables required to construct the pdf
            #region All member variable required to construct the pdf
            public string companyName = string.Empty;
            public string logoURL = string.Empty;
            public string reportType = string.Empty;
            public string Version = string.Empty;
            public string EquipmentName = string.Empty;
            /// <summary>
            /// Starts at 2 unless the caller sets it.
            /// </summary>
            public int HeaderStartFrom = 2;

            public string TemperatureLowAlarm = string.Empty;
            public string TemperatureHighAlarm = string.Empty;
            public string HumidityLowAlarm = string.Empty;
            public string HumidityHighAlarm = string.Empty;
            /// <summary>
            /// Integer flag defaulting to 0.
            /// </summary>
            public int intCO2HidePanel = 0;

            public string TemperatureLowAlert = string.Empty;
            public string TemperatureHighAlert = string.Empty;
            public string HumidityLowAlert = string.Empty;
            public string HumidityHighAlert = string.Empty;

            public string EquipmentType = string.Empty;

            /// <summary>
            /// Stays null until the caller supplies the report data.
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

            /// <summary>
            /// Null until the caller assigns the document being built.
            /// </summary>
            public Document pdfDoc = null;
            public PdfPTable opdfPTableHeader = null;
            public string ParameterType = string.Empty;

            #endregion

            public UserAuditTrailEventHelper()
            {
            }
        }
    }
}
