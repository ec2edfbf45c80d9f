using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data.SqlClient;
using System.Web.Security;
using System.Web.UI.HtmlControls;
using iTextSharp.text;
using iTextSharp.text.pdf;
using iTextSharp.text.html.simpleparser;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewDataLogPdfReport : System.Web.UI.Page
    {
        public partial class UserAuditTrailEventHelper : PdfPageEventHelper
        {
            /// <summary>
            /// iTextSharp calls this once for every page as that page is completed, so all of this
            /// is redrawn on each page; coordinates are in points with the origin at the lower left
            /// of the page and Y growing upward, which is why rows further down the page use larger
            /// GetTop offsets.
            /// </summary>
            public override void OnEndPage(PdfWriter writer, Document document)
            {
                // A new instance is made on every page end and used only once, near the footer, to
                // read the application setting that decides whether the "Printed By - " label is
                // shown.
                GeneralFunction objDataFetch = new GeneralFunction();
                base.OnEndPage(writer, document);
                // text is a shared field that serves as the current string for every draw in this
                // method; each step assigns it before ShowText and before any width measurement
                // that reads it.
                text = companyName;
                // The company name is centred: X is half of what is left after taking its width in
                // bfFonts1 at intFontSize + 3 from the page width. For a 595-point page and a name
                // 200 points wide, X = (595 - 200) / 2 = 197.5.
                currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(text, (intFontSize + 3))) / 2f;
                // GetTop(40) is the page top minus 40 points, so on an 842-point-tall page the
                // baseline sits at 802; every header row below is a larger offset from the same
                // top.
                currentLine_Y_Size = document.PageSize.GetTop(40f);
                // Each string gets its own BeginText/EndText pair with font, size and text matrix
                // set inside it; SetTextMatrix puts the start of the string's baseline at the
                // given X and Y.
                headerPdfCB.BeginText();
                // The name is drawn with the same font and size used to measure it, so the
                // centring above matches what is drawn.
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 3);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                // The logo is read from the server path that logoURL maps to, on every page end,
                // so HttpContext.Current must be non-null while the PDF is being written.
                imghead = iTextSharp.text.Image.GetInstance(HttpContext.Current.Server.MapPath(logoURL));
                // The image is right-aligned: its left edge is the page width minus its own width
                // minus the right margin, and its bottom is 69 points below the top. For a
                // 595-point page, a 100-point-wide logo and a 36-point margin, X = 595 - 100 - 36
                // = 459.
                imghead.SetAbsolutePosition(document.PageSize.Width - imghead.Width - document.RightMargin, document.PageSize.GetTop(69f));
                // The text object is closed before AddImage because PDF image operators cannot
                // appear inside a text object.
                headerPdfCB.EndText();
                headerPdfCB.AddImage(imghead);
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);
                // The header note is centred the same way as the company name, measured in bfFonts
                // at intFontSize + 1, the size it is drawn at.
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(headerNote, intFontSize + 1)) / 2f;
                // 55 points below the top puts the note 15 points under the company name and 15
                // points above the rule that follows.
                currentLine_Y_Size = document.PageSize.GetTop(55f);
                text = headerNote;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 1);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                headerPdfCB.SetColorStroke(Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // A 0.5-point black rule 70 points below the top separates the title area from the
                // report details; it runs from the left margin to 4 points past the right margin.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70f));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4f, document.PageSize.GetTop(70f));
                headerPdfCB.Stroke();
                // The report details start here, left-aligned; each following row steps 20 points
                // further down from the top: 85, 105, 125, 145, 165 and 185.
                currentLine_X_Size = document.LeftMargin; 
                currentLine_Y_Size = document.PageSize.GetTop(85f);
                text = reportType;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size = 0f;
                currentLine_Y_Size = document.PageSize.GetTop(105f);
                currentLine_X_Size = document.LeftMargin;
                // Labels are drawn in bfFonts1 and values in bfFonts; the trailing spaces in this
                // label are drawn and also counted in its measured width.
                text = "Filter From         ";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                // The value's X is the label's width measured in bfFonts at intFontSize plus a
                // fixed 25-point gap, so the colon's position follows the font metrics rather than
                // a fixed column.
                currentLine_X_Size += (bfFonts.GetWidthPoint(text, intFontSize));
                currentLine_X_Size = currentLine_X_Size + 25f;

                headerPdfCB.BeginText();
                // Each value carries its own ": " prefix, so the colon is drawn in the value font
                // right where the value starts.
                text = ": " + filterFrom;
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += (bfFonts.GetWidthPoint(text, intFontSize));



                // The second field on a row starts at the fixed column LeftMargin + 240; its X
                // does not depend on how wide the first value was.
                currentLine_X_Size = document.LeftMargin + 240f;
                headerPdfCB.BeginText();
                text = "Filter To   ";
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += (bfFonts.GetWidthPoint(text, intFontSize));
               
                // "Filter To" gets a 38-point gap after its measured width, more than the 25 used
                // after "Filter From", whose label carries more trailing spaces.
                currentLine_X_Size = currentLine_X_Size + 38f;
                headerPdfCB.BeginText();
                text = ": " + filterTo;
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size += (bfFonts.GetWidthPoint(text, intFontSize));
                currentLine_X_Size = document.LeftMargin; 
                currentLine_Y_Size = document.PageSize.GetTop(85f);
                text = reportType;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);  
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                currentLine_X_Size = 0f;
                // The records row sits 125 points below the top and mirrors the filter row: label
                // at the left margin, value after it, and "Records To" at LeftMargin + 240.
                currentLine_Y_Size = document.PageSize.GetTop(125f);
                currentLine_X_Size = document.LeftMargin;
                text = "Records From     ";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                // Here the label is measured at intFontSize + 2, the size it is drawn at, so the
                // value starts the label's drawn width plus 10 points from the left margin.
                currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize + 2);
                currentLine_X_Size = currentLine_X_Size + 10f;
                text = ": " + recordsFrom;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                // "Records To" returns to the LeftMargin + 240 column and uses a 25-point gap
                // after its measured width.
                currentLine_X_Size = document.LeftMargin + 240f;
                text = "Records To";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                currentLine_X_Size = currentLine_X_Size + 25f;
                text = ": " + recordsTo;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                currentLine_X_Size = 0f;
                currentLine_Y_Size = document.PageSize.GetTop(145f);
                currentLine_X_Size = document.LeftMargin;
                text = "Equipment Name";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                // "Equipment Name" has no trailing spaces, so its value starts exactly the label's
                // width at intFontSize + 2 plus 10 points from the left margin.
                currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize + 2);
                currentLine_X_Size = currentLine_X_Size + 10f;
                text = ": " + EquipmentName;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                // The temperature alarm row is drawn when ParameterType is "0" or "2"; the
                // humidity row further down needs "1" or "2", so "2" can show both rows.
                if (ParameterType == "0" || ParameterType == "2")  
                {
                    currentLine_X_Size = 0f;
                    // The temperature row is 165 points below the top; the humidity row, when
                    // drawn, is 20 points lower at 185, just above the closing rule at 195.
                    currentLine_Y_Size = document.PageSize.GetTop(165f);
                    currentLine_X_Size = document.LeftMargin;
                    // Contains("DC") switches the row label to Upper Chamber; the alarm fields
                    // after it are the same for both labels.
                    if (EquipmentType.Contains("DC"))
                        text = "Upper Chamber";
                    else 
                        text = "Temperature (ºC)";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize + 2);
                    // The alarm fields start at the fixed column LeftMargin + 240, lined up with
                    // "Filter To" and "Records To" above.
                    currentLine_X_Size = document.LeftMargin + 240f;
                    text = "Low Alarm";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                    // The low alarm value follows the label's width at intFontSize + 2 plus 10
                    // points, so where it ends depends on the length of TemperatureLowAlarm.
                    currentLine_X_Size = currentLine_X_Size + 10f;
                    text = ": " + TemperatureLowAlarm;
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);

                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);

                    // Alert limits are drawn only when Version, converted to an integer, is above
                    // 400. Convert.ToInt32 turns a null string into 0, which hides the alerts, but
                    // throws FormatException on text that is not a whole number, and that
                    // exception leaves this page event.
                    if (Convert.ToInt32(Version) > 400)
                    {
                        // The alert label and value use fixed columns, LeftMargin + 350 and
                        // LeftMargin + 405, rather than measured widths.
                        currentLine_X_Size = document.LeftMargin + 350f;
                        text = "Low Alert";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        // X is set straight to LeftMargin + 405 and stays there after the value is
                        // drawn; the High Alarm step below builds on that X.
                        currentLine_X_Size = document.LeftMargin + 405f;

                        text = ": " + TemperatureLowAlert;
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);

                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                    }
                    // High Alarm is placed 100 points after whatever X the previous step left:
                    // LeftMargin + 405 when alerts were drawn, otherwise the end of the low alarm
                    // value. With a 36-point margin and alerts on, it starts at 36 + 405 + 100 =
                    // 541.
                    currentLine_X_Size = currentLine_X_Size + 100f;
                    text = "High Alarm";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                    // X now points at the start of ": " + TemperatureHighAlarm and is not moved
                    // past that value once it is drawn.
                    currentLine_X_Size = currentLine_X_Size + 10f;
                    text = ": " + TemperatureHighAlarm;
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2); 
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.Rectangle(new iTextSharp.text.Rectangle(36f, 36f, 559f, 806f));
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    if (Convert.ToInt32(Version) > 400)
                    {
                        // Because X was left at the start of the high alarm value, High Alert
                        // begins 48 points after that colon whatever the value's length.
                        currentLine_X_Size = currentLine_X_Size + 48f;
                        text = "High Alert";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                        currentLine_X_Size = currentLine_X_Size + 10f;
                        text = ": " + TemperatureHighAlert;
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }
                }
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                // The humidity row needs an exact EquipmentType match on one of four codes plus
                // ParameterType "1" or "2". The single | operators evaluate every comparison,
                // which gives the same result as || here because each operand is only a string
                // comparison.
                if ((EquipmentType == "PSH" | EquipmentType == "CO2" | EquipmentType == "HC" | EquipmentType == "DC") && (ParameterType == "1" || ParameterType == "2"))  
                {

                    currentLine_X_Size = 0f;
                    currentLine_Y_Size = document.PageSize.GetTop(185f);
                    currentLine_X_Size = document.LeftMargin; 


                    // For DC types this row is the Lower Chamber, paired with the Upper Chamber
                    // row above.
                    if (EquipmentType.Contains("DC"))
                        text = "Lower Chamber";
                    else
                        text = "Humidity (%RH)";    
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize);
                    currentLine_X_Size = document.LeftMargin + 240f;
                    text = "Low Alarm"; 
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                    // This row measures labels at intFontSize and uses gaps of 19 and 20 points,
                    // where the temperature row measures at intFontSize + 2 with 10-point gaps, so
                    // values in the two rows need not line up.
                    currentLine_X_Size = currentLine_X_Size + 19f;
                    text = ": " + HumidityLowAlarm;  
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);


                    // The alert fields use the same fixed columns as the temperature row,
                    // LeftMargin + 350 and LeftMargin + 405, so alert values in both rows line up.
                    if (Convert.ToInt32(Version) > 400)
                    {
                        currentLine_X_Size = document.LeftMargin + 350f;
                        text = "Low Alert";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = document.LeftMargin + 405f;
                        text = ": " + HumidityLowAlert;
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }
                    // The 104-point step matches the 100-point step of the temperature row; when
                    // alerts are on it starts from LeftMargin + 405, set just above.
                    currentLine_X_Size = currentLine_X_Size + 104f;
                    text = "High Alarm";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                    currentLine_X_Size = currentLine_X_Size + 20f;
                    text = ": " + HumidityHighAlarm;
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    if (Convert.ToInt32(Version) > 400)
                    {
                        // As in the temperature row, X still marks the start of the high alarm
                        // value, so High Alert sits 50 points after it.
                        currentLine_X_Size = currentLine_X_Size + 50f;
                        text = "High Alert";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                        currentLine_X_Size = currentLine_X_Size + 10f;

                        text = ": " + HumidityHighAlert;
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }
                }
                headerPdfCB.SetColorStroke(Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // A second rule, 195 points below the top, closes the report details; it has the
                // same width and the same 4-point extension as the upper rule.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(195f));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4f, document.PageSize.GetTop(195f));
                headerPdfCB.Stroke();

                // Column headings are drawn only on pages whose number is greater than
                // HeaderStartFrom. PageNumber counts from 1, so with HeaderStartFrom = 1 page 1
                // gets none and every later page gets both heading rows.
                if (writer.PageNumber > HeaderStartFrom)
                {
                    currentLine_X_Size = 0f;
                    // The first heading row, 215 points below the top, names column groups; the
                    // second row, at 235, names single columns. Both use bfFonts1 at fixed sizes
                    // from 9 to 12 instead of intFontSize.
                    currentLine_Y_Size = document.PageSize.GetTop(215f);
                    currentLine_X_Size = document.LeftMargin + 52f;

                    // Every position in this row is a fixed offset chained from LeftMargin + 52,
                    // not a measured width, so changing any one offset shifts every label after
                    // it.
                    text = "Date";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = currentLine_X_Size + 50f;

                    text = "Time";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    // The tests run in order: a type containing PSH, CO or SH gets 55, one
                    // containing PS but none of those, such as "PS", gets 56, and anything else
                    // gets 45. For "CO2" the Set label lands at LeftMargin + 52 + 50 + 55 =
                    // LeftMargin + 157.
                    if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                    {
                        currentLine_X_Size = currentLine_X_Size + 55f;
                    }
                    else if (EquipmentType.Contains("PS"))
                    {
                        currentLine_X_Size = currentLine_X_Size + 56f;
                    }
                    else
                        currentLine_X_Size = currentLine_X_Size + 45f;
                    text = "Set";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    // After Set the 25-point step applies only to PSH, CO or SH types; a plain
                    // "PS" type takes 35 here even though it took the 56-point branch above.
                    if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                    {
                        currentLine_X_Size = currentLine_X_Size + 25f;
                    }
                    else
                        currentLine_X_Size = currentLine_X_Size + 35f;
                    // ParameterType "0" draws a temperature group and "1" a humidity group; any
                    // other value, "2" included, falls to the final else, which draws both groups
                    // with a second Set label between them.
                    if (ParameterType == "0")
                    {
                        // Dash strings frame each group name; they are drawn at size 12 while the
                        // names use size 10.
                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // This width test includes "PS", so a plain "PS" type uses the 45-point
                        // step here, unlike the Set step above.
                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 45f;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 90f;
                        // DC types name this group Upper Chamber and all others Temperature (ºC),
                        // matching the alarm row label above.
                        if (EquipmentType.Contains("DC"))
                        {
                            text = "Upper Chamber";
                        }
                        else
                        {
                            text = "Temperature (ºC)";
                        }
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        // The step after the group name is 75 for PS, CO or SH types and 120
                        // otherwise, so together with the 45 or 90 before it the group spans 120
                        // or 210 points from its opening dashes.
                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 75f;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 120f;

                        text = " - - - - - -";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // The equipment blocks that follow are separate if statements, so one type
                        // string can match several; "PSH" contains both "PS" and "SH", so it gets
                        // the KLuxHrs block and then the RPM block, each starting from the X the
                        // previous one left.
                        if (EquipmentType.Contains("PS"))
                        {
                            // The 267-point jump carries X from the temperature group's closing
                            // dashes to the KLuxHrs group.
                            currentLine_X_Size = currentLine_X_Size + 267f;
                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 22f;
                            text = "KLuxHrs";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 45f;
                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 25f;
                            text = " Watt Hrs/Sq Mtr ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }
                        // Types containing TC or LO get Soak Time and Elapsed Time group labels
                        // framed by dashes; the second heading row draws two HH : MM pairs for the
                        // same types.
                        if (EquipmentType.Contains("TC") || EquipmentType.Contains("LO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 95f;
                            text = "   - - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 35f;
                            text = "Soak Time";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 55f;
                            text = " - - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 25f;
                            text = " - - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 35f;
                            text = "Elapsed Time";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 75f;
                            text = "- - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }
                        // The VO labels are 85 points apart, the same step the second row uses for
                        // Set value, Actual value and the two HH : MM captions.
                        if (EquipmentType.Contains("VO"))
                        {
                            // The VO group starts 55 points after the closing dashes, with X
                            // advanced after each label, including the last.
                            currentLine_X_Size = currentLine_X_Size + 55f;
                            text = "Set Mm/Hg";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 85f;
                            text = "Actual Mm/Hg";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 85f;
                            text = "Soak Time";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 85f;
                            text = "Elapsed Time";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 85f;
                        }
                        // Types containing CO, such as "CO2", jump 285 points to a CO2 group; "DC"
                        // does not contain "CO", so it never reaches this block.
                        if (EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 285f;
                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 20f;
                            text = " CO2 ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 30f;
                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 45f;
                            // When intCO2HidePanel is not 1 the oxygen strings are empty, so
                            // nothing shows, but X still advances by the same amounts and every
                            // later position stays where it would be.
                            if (intCO2HidePanel == 1)
                                text = "- - ";
                            else
                                text = "";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 10f;
                            if (intCO2HidePanel == 1)
                                text = " OXYGEN ";
                            else
                                text = "";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 45f;
                            if (intCO2HidePanel == 1)
                                text = " - -";
                            else
                                text = "";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 70f;
                        }
                        // "SH" matches both "SH" and "PSH"; the RPM and TIME(Min) groups start 290
                        // points past the current X.
                        if (EquipmentType.Contains("SH"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 290f;
                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 20f;
                            text = " RPM ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 30f;
                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 35f;
                            text = "- - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 10f;
                            text = " TIME(Min) ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 45f;
                            text = "    - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }
                    }
                    else if (ParameterType == "1")
                    { 
                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        // Here the shorter steps apply only to PSH or CO, so a type containing
                        // only "SH" or only "PS" takes the 90 and 120 point steps.
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 45f;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 90f;
                        // DC types name this group Lower Chamber and all others Humidity (%RH).
                        if (EquipmentType.Contains("DC"))
                        {
                            text = "Lower Chamber";
                        }
                        else
                        {
                            text = "Humidity (%RH)";
                        }
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 75f;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 120f;

                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // The KLuxHrs group starts 280 points on in this branch, 13 more than in
                        // the temperature-only branch.
                        if (EquipmentType.Contains("PS"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 280f;
                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 25f;
                            text = "KLuxHrs";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 45f;
                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 25f;
                            text = " Watt Hrs/Sq Mtr ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }
                        // The CO block repeats the temperature-only layout and the same
                        // intCO2HidePanel rule, starting 285 points after the current X; this
                        // branch has no TC, LO, VO or SH blocks.
                        if (EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 285f;
                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 20f;
                            text = " CO2 ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 30f;
                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 45f;
                            if (intCO2HidePanel == 1)
                                text = "- - ";
                            else
                                text = "";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 10f;

                            if (intCO2HidePanel == 1)
                                text = " OXYGEN ";
                            else
                                text = "";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 45f;

                            if (intCO2HidePanel == 1)
                                text = " - -";
                            else
                                text = "";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 70f;
                        }
                    }
                    else
                    { 
                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 45f;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 90f;
                        if (EquipmentType.Contains("DC"))
                            text = "Upper Chamber";
                        else
                            text = "Temperature (ºC)";   
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 75f;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 120f;

                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        // Before the second Set label the step is 75 for PSH or CO types and 65
                        // for others.
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 75f;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 65f;
                        text = "Set";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 25f;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 35f;
                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        // The humidity group here steps 45 then 75 points around its name for PSH
                        // or CO, 95 and 95 otherwise, against 45 and 75 or 90 and 120 for the
                        // temperature group.
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 45f;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 95f;
                        if (EquipmentType.Contains("DC"))
                            text = "Lower Chamber";
                        else
                            text = "Humidity (%RH)";   
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 75f;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 95f;

                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        // With both groups already laid out, the KLuxHrs group moves only 60
                        // points on, against 267 and 280 in the single-group branches.
                        if (EquipmentType.Contains("PS"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 60f;
                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 25f;
                            text = "KLuxHrs";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 45f;
                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 25f;
                            text = " Watt Hrs/Sq Mtr ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }
                        // CO gets only a 70-point lead-in here, against 285 in the single-group
                        // branches.
                        if (EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 70f;
                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 20f;
                            text = " CO2 ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 30f;
                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 45f;
                            if (intCO2HidePanel == 1)
                                text = "- - ";
                            else
                                text = "";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 10f;

                            if (intCO2HidePanel == 1)
                                text = " OXYGEN ";
                            else
                                text = "";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 45f;

                            if (intCO2HidePanel == 1)
                                text = " - -";
                            else
                                text = "";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 70f;
                        }
                    }
                    // The second heading row, 235 points below the top, begins 4 points inside the
                    // left margin with the record number caption.
                    currentLine_X_Size = 0f;
                    currentLine_Y_Size = document.PageSize.GetTop(235f); 
                    currentLine_X_Size = document.LeftMargin + 4f;
                    text = "Rec. No";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = currentLine_X_Size + 35f;
                    // "dd-MM-yyyy" and "HH:MM" are literal captions drawn as text to show how the
                    // date and time columns read; they are not applied as format strings here.
                    text = "dd-MM-yyyy";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                   
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    // HH:MM follows 60 points after the date caption and is drawn one size
                    // smaller, at 9.
                    currentLine_X_Size = currentLine_X_Size + 60f;
                    text = "HH:MM";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 9);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    // After HH:MM, X moves 55 for any type containing PS, CO or SH and 45
                    // otherwise; this test uses "PS", so "PS" and "PSH" are treated alike.
                    if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                        currentLine_X_Size = currentLine_X_Size + 55f;
                    else
                        currentLine_X_Size = currentLine_X_Size + 45f;

                    // The caption before the channels is "Temp" when ParameterType is "0" or "2";
                    // for "1" it is " Temp " for DC types and " RH " for the rest.
                    if (ParameterType == "0" || ParameterType == "2")
                        text = "Temp";
                    else if (EquipmentType.Contains("DC"))
                        text = " Temp "; 
                    else
                        text = " RH "; 

                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 9);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    // After that caption X moves 45 for PS, CO or SH types and 25 otherwise; the
                    // channel captions begin there.
                    if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                        currentLine_X_Size = currentLine_X_Size + 45f;
                    else
                        currentLine_X_Size = currentLine_X_Size + 25f;
                    // intParaCount is the ParameterNo of the first data row. Any exception while
                    // reading it, such as an empty table or a value that is not a whole number,
                    // leaves it at 0, and then no channels are counted.
                    int intParaCount;
                    try
                    {
                        intParaCount = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());      
                    }
                    catch (Exception)
                    {
                        intParaCount = 0;
                    }

                    // Both counts stay 0 when the table has no rows, so the heading row then holds
                    // only blank padding slots.
                    int intTempCount = 0;
                    int intHumidityCount = 0;

                    // This row check sits outside the try above, so it is what keeps the loop from
                    // reading Rows[0] of an empty table.
                    if (myDataset.Tables[0].Rows.Count > 0)
                    {   
                        // Sensor columns are named SensorType1 to SensorTypeN with N =
                        // intParaCount; "T" counts a temperature channel, "H" a humidity channel,
                        // and any other value neither. With ParameterNo 4 and types T, T, H, T,
                        // intTempCount is 3 and intHumidityCount is 1. A SensorType column missing
                        // from the table throws from the row indexer, and no catch surrounds this
                        // loop.
                        for (int i = 0; i <= intParaCount - 1; i++)
                        {
                            if (myDataset.Tables[0].Rows[0]["SensorType" + (i + 1)].ToString() == "T")
                                intTempCount = intTempCount + 1;
                            if (myDataset.Tables[0].Rows[0]["SensorType" + (i + 1)].ToString() == "H")
                                intHumidityCount = intHumidityCount + 1;
                        }
                    }

                    int intCount = 0;
                    // intCount7value is the slot count for one channel group: 5 for types
                    // containing PS, CO or SH and 11 otherwise; when a group has fewer channels,
                    // the padding loops fill it out to intCount7value - 1 slots.
                    int intCount7value;
                    if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                        intCount7value = 5;
                    else
                        intCount7value = 11;
                    // One "Ch-n" caption per temperature channel, numbered from 1; the step is 41
                    // points for PS, CO or SH types and 28 otherwise.
                    for (int i = 1; i <= intTempCount; i++)
                    {
                        text = "Ch-" + i.ToString();
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                            currentLine_X_Size = currentLine_X_Size + 41f;
                        else
                            currentLine_X_Size = currentLine_X_Size + 28f;
                        intCount = intCount + 1;
                    }
                    // Padding draws empty strings only to advance X. With 11 slots and 3
                    // temperature channels, i runs from 4 to 10, seven pads, so the group spans 10
                    // steps of 28 = 280 points; with 5 slots and 2 channels, i runs from 3 to 4
                    // and the group spans 4 × 41 = 164 points. At intCount7value - 1 channels or
                    // more, nothing is padded.
                    if (intCount < intCount7value)
                    {
                        for (int i = intCount + 1; i <= intCount7value - 1; i++)
                        {
                            text = string.Empty;
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                                currentLine_X_Size = currentLine_X_Size + 41f;
                            else
                                currentLine_X_Size = currentLine_X_Size + 28f;
                        }
                    }
                    // Only ParameterType "2" adds the second channel group after the first. Its
                    // caption is "Temp" for DC and " RH " otherwise, and the width test here is PS
                    // or CO only, so SH types use the 5 and 28 point steps.
                    if (ParameterType =="2")  
                    {
                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO"))
                            currentLine_X_Size = currentLine_X_Size + 10f;
                        else
                            currentLine_X_Size = currentLine_X_Size + 5f;

                        if (EquipmentType.Contains("DC"))
                             text = "Temp";
                        else
                             text = " RH "; 

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        // After the group caption X moves 43 or 28 points, the same step used for
                        // each channel caption in this group.
                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO"))
                            currentLine_X_Size = currentLine_X_Size + 43f;
                        else
                            currentLine_X_Size = currentLine_X_Size + 28f;
                        int intCount1 = 0;
                        // The second group loops over intHumidityCount, one heading per humidity
                        // (DC: lower chamber) channel.
                        for (int i = 1; i <= intHumidityCount; i++)
                        {
                            // Captions in this group start again at Ch-1, so a page with two
                            // temperature and two humidity channels shows Ch-1 and Ch-2 twice.
                            text = "Ch-" + i.ToString();
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO"))
                                currentLine_X_Size = currentLine_X_Size + 43f;
                            else
                                currentLine_X_Size = currentLine_X_Size + 28f;
                            intCount1 = intCount1 + 1;
                        }
                        if (intCount1 < intCount7value)
                        {
                            // Padding here starts from intCount1, this group's count, and
                            // always steps 28 points. In the wide layout, this padding is narrower
                            // than the 43 point channel spacing used just above.
                            for (int i = intCount1 + 1; i <= intCount7value - 1; i++)
                            {
                                text = string.Empty;
                                headerPdfCB.BeginText();
                                headerPdfCB.SetFontAndSize(bfFonts1, 9);
                                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                                headerPdfCB.ShowText(text);
                                headerPdfCB.EndText();
                                currentLine_X_Size = currentLine_X_Size + 28f;
                            }
                        }
                    }
                    // The type-specific columns follow the channel groups: 220 points on after a
                    // single group, only 41 after both groups, since X has already moved across
                    // the second group.
                    if (EquipmentType.Contains("PS"))
                    {
                        if (ParameterType != "2")
                            currentLine_X_Size = currentLine_X_Size + 220f;
                        else
                            currentLine_X_Size = currentLine_X_Size + 41f;
                        // "Set Lux", "Lux", "Set UV" and "UV" follow at 55, 40 and 50 point steps;
                        // X is not advanced after "UV", so any later block that also matches
                        // starts its gap from the UV caption.
                        text = "Set Lux";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 55f;
                        text = "Lux";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 40f;
                        text = "Set UV";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 50f;
                        text = "UV";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }
                    if (EquipmentType.Contains("CO"))
                    {
                        if (ParameterType != "2")
                            currentLine_X_Size = currentLine_X_Size + 220f;
                        else
                            currentLine_X_Size = currentLine_X_Size + 41f;
                        // CO types get Set CO2 and CO2 captions with the same 220 or 41 point
                        // lead-in as the PS captions.
                        text = "Set CO2";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 55f;
                        text = "CO2";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 40f;
                        // Set O2 and O2 appear only when intCO2HidePanel is 1; otherwise empty
                        // strings keep the same 50-point step and nothing is shown.
                        if (intCO2HidePanel == 1)
                            text = "Set O2";
                        else
                            text = "";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 50f;
                        if (intCO2HidePanel == 1)
                            text = "O2";
                        else
                            text = "";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }
                    // This test needs "SHC", unlike the "SH" tests above, so a type containing
                    // "SH" but not "SHC" gets the RPM and TIME(Min) group labels in the first row
                    // but no RPM captions here.
                    if (EquipmentType.Contains("SHC"))
                    {
                        if (ParameterType != "2")
                            currentLine_X_Size = currentLine_X_Size + 220f;
                        else
                            currentLine_X_Size = currentLine_X_Size + 41f;
                        // The SHC captions step 50, 40 and 40 points; Elapsed Time is drawn at
                        // size 9, one size below the other captions.
                        text = "Set RPM";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 50f;
                        text = "RPM";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 40f;
                        text = "Set Time";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 40f;
                        text = "Elapsed Time";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }
                    // Types containing TC or LO get two HH : MM captions, the first 75 points past
                    // the current X; HH and MM use size 9 while the colon uses 11, and each piece
                    // is placed by its own small offset.
                    if (EquipmentType.Contains("TC") || EquipmentType.Contains("LO"))
                    {
                        
                        currentLine_X_Size = currentLine_X_Size + 75f;
                        text = "HH";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 17f;
                        text = ":";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 11);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 5f;
                        text = "MM";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 100f;
                        text = "HH";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 18f;
                        text = ":";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 11);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 7f;
                        text = "MM";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 25f;
                    }
                    // The VO captions start at the current X with no lead-in gap, then step 85
                    // points, matching the spacing of the VO group labels in the row above.
                    if (EquipmentType.Contains("VO"))
                    {
                        text = "Set value";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 85f;
                        text = "Actual value";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 85f;
                        text = "HH : MM";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 85f;
                        text = "HH : MM";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 85f;
                    }
                }
                // The footer is drawn on every page, whatever HeaderStartFrom is. document.Right
                // is the page width minus the right margin, so on a 595-point page with a 36-point
                // margin the label starts at 559 - 445 = 114.
                currentLine_X_Size = document.Right - 445f; 
                // GetBottom(BottomMargin) - 27 puts the baseline 27 points below the bottom margin
                // line, inside the margin itself; with a 36-point margin that is 9 points above
                // the page edge.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27f;
                string dateFormat = string.Empty;
                // The setting is read on every page end. Only the exact string "0" shows the
                // "Printed By - " label; with any other value the label is empty, but printedBy is
                // still drawn.
                dateFormat = objDataFetch.GetApplicationSetupDetails();
                if (dateFormat == "0")
                {
                    text = "Printed By - "; 
                   
                }
                else
                {
                   
                    text = "";
                }
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2); 
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                // The name begins 10 points after the label's width measured at intFontSize; with
                // no label it begins 10 points right of document.Right - 445.
                currentLine_X_Size = currentLine_X_Size + 10f;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27f;
                text = printedBy;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                // The software version starts 60 points left of document.Right on the printed-by
                // baseline; it is not right-aligned, so where it ends moves with the value's
                // length.
                currentLine_X_Size = document.Right - 60f;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27f;
                text = softwareVersion;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                currentLine_X_Size = document.LeftMargin;
                // The footer note sits 12 points above the printed-by line, 15 points below the
                // bottom margin line.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 15f;
                text = footerNote;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                headerPdfCB.SetColorStroke(Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // GetBottom(BottomMargin - 5) is 5 points below the margin line, so this rule lies
                // above both footer text lines; with a 36-point margin the rule is at 31, the note
                // at 21 and the printed-by line at 9. Unlike the header rules, it ends exactly at
                // the right margin.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin - 5f));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin - 5f));
                headerPdfCB.Stroke();
                // headerTemplate is stamped at the left margin, TopMargin points below the page
                // top, so whatever it holds appears at that spot on every page.
                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));

                
                if (opdfPTableHeader != null)
                    pdfDoc.Add(opdfPTableHeader);

                currentLine_X_Size = document.LeftMargin;

                // The page label shares the printed-by baseline, 27 points below the bottom margin
                // line, and starts at the left margin.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27f;

                // The page label is drawn through footerPdfcb, not headerPdfCB; only "Page N of "
                // is written as text, and the space after it is left for footerTemplate.
                text = "Page " + writer.PageNumber.ToString() + " of ";
                footerPdfcb.BeginText();
                footerPdfcb.SetFontAndSize(bfFonts, intFontSize + 2);
                footerPdfcb.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerPdfcb.ShowText(text);
                footerPdfcb.EndText();
            
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                // pageNo_X_Size keeps the X where "Page N of " ends, measured at intFontSize
                // although the text is drawn at intFontSize + 2.
                pageNo_X_Size = currentLine_X_Size;
                // The template goes 8 points further right than pageNo_X_Size, on the same
                // baseline; with a 36-point margin and a measured width of 40, the text ends at 76
                // and the template starts at 84. The same template is added to every page, so
                // whatever footerTemplate holds when the document is written shows on each page.
                footerPdfcb.AddTemplate(
                      footerTemplate,
                      document.LeftMargin + 8f + bfFonts.GetWidthPoint(text, intFontSize),
                      document.PageSize.GetBottom(document.BottomMargin) - 27f);
            }
        }
    }
}
