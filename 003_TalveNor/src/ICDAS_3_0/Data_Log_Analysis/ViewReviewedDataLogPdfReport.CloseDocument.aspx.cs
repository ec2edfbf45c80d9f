/*
 * Declares the public settings of the reviewed data-log report's page-event handler, covering
 * header text, alarm and alert limits, equipment details, filter and record ranges, and footer
 * notes. The caller fills these before pages are written. At document close, the handler writes
 * the total page count into the footer template that each page already references.
 */
#region USING_DIRECTIVES

using System;
using System.Data;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.DataVisualization.Charting;
using System.Data.SqlClient;

using iTextSharp.text;
using iTextSharp.text.pdf;

#endregion

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewReviewedDataLogPdfReport : System.Web.UI.Page
    {
        #region UserAuditTrailEventHelper
        public partial class UserAuditTrailEventHelper : PdfPageEventHelper
        {
            #region GLOBAL_VARIABLES

            #region Variables PUBLIC
            public String companyName = string.Empty;
            public String logoURL = string.Empty;
            public String reportType = string.Empty;
            public String Version = string.Empty;
            public String EquipmentName = string.Empty;
            /// <summary>
            /// Starts at 2 unless the caller sets another value.
            /// </summary>
            public int HeaderStartFrom = 2;
            public string TemperatureLowAlarm = string.Empty;
            public string TemperatureHighAlarm = string.Empty;
            public string HumidityLowAlarm = string.Empty;
            public string HumidityHighAlarm = string.Empty;

            public string TemperatureLowAlert = string.Empty;
            public string TemperatureHighAlert = string.Empty;
            public string HumidityLowAlert = string.Empty;
            public string HumidityHighAlert = string.Empty;

            /// <summary>
            /// Defaults to 0 unless the caller sets another value.
            /// </summary>
            public int intCO2HidePanel = 0;
            public String EquipmentType = string.Empty;
            /// <summary>
            /// Null until the caller assigns the report data.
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
            /// Document and header table references stay null until the caller sets them.
            /// </summary>
            public Document pdfDoc = null;
            public PdfPTable opdfPTableHeader = null;
           
            #endregion

            public String ParameterType = string.Empty;
            #endregion

            /// <summary>
            /// Writes writer.PageNumber minus one into footerTemplate, so a writer reporting 6 at
            /// close gives "5". Because one template is shared by all pages, every page shows that
            /// total.
            /// </summary>
            public override void OnCloseDocument(PdfWriter writer, Document document)
            {
                base.OnCloseDocument(writer, document);

                currentLine_X_Size = 0;
                currentLine_Y_Size = 0;

                footerTemplate.BeginText();
                text = (writer.PageNumber - 1).ToString();
                // The total is drawn two points above the base size, while the width advance after
                // it is measured at the base size.
                footerTemplate.SetFontAndSize(bfFonts, intFontSize + 2);
                footerTemplate.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerTemplate.ShowText(text);
                footerTemplate.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
            }
        }
        #endregion
    }
}
