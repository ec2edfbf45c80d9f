/*
 * Fills in the report's total page count when the PDF document closes, writing it into the footer
 * template after the base close handling runs. The public fields hold report details, alarm and
 * alert limits, filter and record ranges, the data set and PDF objects, defaulting to empty
 * strings or null.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using iTextSharp.text.pdf;
using iTextSharp.text;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Web.Security;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
	public partial class ApproveDataLogPdfReport : System.Web.UI.Page
	{
		public partial class UserAuditTrailEventHelper : PdfPageEventHelper
		{
			/// <summary>
			/// iTextSharp calls this after the last page is finished, so the page count is final
			/// here.
			/// </summary>
			public override void OnCloseDocument(PdfWriter writer, Document document)
			{
				base.OnCloseDocument(writer, document);
				// Resets the position so the number is drawn at the template's own origin.
				currentLine_X_Size = 0;
				currentLine_Y_Size = 0;
				footerTemplate.BeginText();
				// At close, PageNumber is one past the last page: a 5-page report gives 6, so "5"
				// is written.
				text = (writer.PageNumber - 1).ToString();
				footerTemplate.SetFontAndSize(bfFonts, intFontSize + 2);
				footerTemplate.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
				footerTemplate.ShowText(text);
				footerTemplate.EndText();
				// Moves the x position past the written number, using its width at intFontSize.
				currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
			}
			public string companyName = string.Empty;
			public string logoURL = string.Empty;
			public string reportType = string.Empty;
			public string Version = string.Empty;
			public string EquipmentName = string.Empty;
			public int HeaderStartFrom = 2;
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
