/*
 * Draws the fixed header and footer onto each page of a reviewed data-log PDF as iTextSharp
 * finishes that page. OnEndPage writes straight onto page coordinates through headerPdfCB and
 * footerPdfcb. It reads fields of this helper: report strings, alarm and alert limits, fonts, font
 * size, the EquipmentType and ParameterType codes and myDataset, so these must be set before the
 * document starts emitting pages. The currentLine_X_Size and currentLine_Y_Size fields act as one
 * shared cursor, reset before each row and advanced by measured widths or fixed point offsets.
 * Which column-heading rows are drawn depends on substrings of EquipmentType, on ParameterType, on
 * the sensor columns of the first data row and on the page number, and the footer ends by placing
 * footerTemplate after "Page N of ".
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using iTextSharp.text;
using iTextSharp.text.pdf;
using iTextSharp.text.html.simpleparser;
using System.Data.SqlClient;
using System.Drawing;


namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewReviewedDataLogPdfReport : System.Web.UI.Page
    {

        public partial class UserAuditTrailEventHelper : PdfPageEventHelper
        {
           
            /// <summary>
            /// Runs once for each page iTextSharp closes. Every run of text is placed with an
            /// absolute text matrix, so a block's position comes only from the cursor values it
            /// sets, not from the block before it. Rows sit at fixed distances below the page top:
            /// 40 company, 55 note, 70 rule, 85 report type, 105 filters, 125 records, 145
            /// equipment, 165 and 185 limits, 195 rule, then 215 and 235 for the column headings.
            /// </summary>
            public override void OnEndPage(iTextSharp.text.pdf.PdfWriter writer, iTextSharp.text.Document document)
            {
                // A new instance is created on every page only to read the application setup value
                // that decides whether the footer shows the "Printed By - " label.
                GeneralFunction myFunction = new GeneralFunction();

                // Lets the base helper do its own end-of-page handling before anything is drawn
                // here.
                base.OnEndPage(writer, document);

                currentLine_X_Size = document.LeftMargin + 250;
                currentLine_Y_Size = document.PageSize.GetTop(40);

                // The company name is the first header row, drawn in bfFonts1 three points larger
                // than the base size so it stands above the rest of the header.
                text = companyName;

                headerPdfCB.BeginText();
                // Centres the company name. The width is measured in bfFonts1 at intFontSize + 3,
                // the same font and size set two lines down, so the result is exact. For a page
                // 595 points wide and a name 195 points wide, X = (595 - 195) / 2 = 200.
                currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(text, intFontSize + 3)) / 2;
                // GetTop(40) is the page top minus 40 points, so on a page whose top is 842 the
                // baseline sits at 802.
                currentLine_Y_Size = document.PageSize.GetTop(40);
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 3);
                // SetTextMatrix positions the next ShowText absolutely. Each BeginText/EndText
                // pair in this method wraps one run, so no text state carries from one block to
                // the next except the font set inside it.
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                // The logo is loaded on every page from the file that logoURL maps to on the
                // server. Reading HttpContext.Current means the PDF has to be built while a web
                // request is being handled.
                imghead = iTextSharp.text.Image.GetInstance(HttpContext.Current.Server.MapPath(logoURL));
                // Right-aligns the logo against the right margin. The absolute position is the
                // image's lower-left corner, 69 points below the page top, so the logo rises from
                // just above the rule drawn at 70.
                imghead.SetAbsolutePosition(document.PageSize.Width - imghead.Width - document.RightMargin, document.PageSize.GetTop(69));
                headerPdfCB.EndText();
                // AddImage writes image operators, and PDF does not allow those inside a BT/ET
                // text object. That is why it comes after EndText, even though the image was set
                // up inside the text block.
                headerPdfCB.AddImage(imghead);

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);


                // Centres headerNote the same way as the company name, but in bfFonts at
                // intFontSize + 1, 55 points below the top and so between the company name and the
                // first rule.
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(headerNote, intFontSize + 1)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(55);
                text = headerNote;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 1);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                // First horizontal rule, 0.5 points wide in black, 70 points below the top. It
                // separates the title rows from the report details.
                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70));
                // The rule runs from the left margin to 4 points past the right margin. On a page
                // 595 wide with 36-point margins it goes from X 36 to X 563.
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(70));
                headerPdfCB.Stroke();

                // The report type is left-aligned at the margin, 85 points below the top, in the
                // regular font two points above the base size.
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(85);
                text = reportType;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size = 0;
                // The filter row sits 105 points below the top. Its two pairs are the left column
                // at the margin and the right column at LeftMargin + 240.
                currentLine_Y_Size = document.PageSize.GetTop(105);

                currentLine_X_Size = document.LeftMargin ;
                // The trailing spaces are part of the drawn label and also count toward the width
                // that places the value after it.
                text = "Filter From         ";

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                // The value is placed after the label's measured width plus a fixed 25-point gap,
                // so a longer label pushes its value to the right.
                currentLine_X_Size = currentLine_X_Size + 25;

                headerPdfCB.BeginText();
                // Values are prefixed with ": ", so the colon travels with the value rather than
                // the label, and an empty filterFrom still prints a lone colon.
                text = ": " + filterFrom;
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                // LeftMargin + 240 is the right-hand column used by Filter To, Records To and Low
                // Alarm, so the labels of these rows line up vertically.
                currentLine_X_Size = document.LeftMargin + 240;
                headerPdfCB.BeginText();
                text = "Filter To   ";
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                // This pair uses a 38-point gap where the other label/value pairs use 25 or 10.
                // Together with the label's trailing spaces, this sets where the Filter To value
                // starts.
                currentLine_X_Size = currentLine_X_Size + 38;

                headerPdfCB.BeginText();
                text = ": " + filterTo;
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(85);
                text = reportType;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);

                currentLine_X_Size = 0;
                // The records row sits 125 points below the top, laid out like the filter row: a
                // label/value pair at the margin and another at LeftMargin + 240.
                currentLine_Y_Size = document.PageSize.GetTop(125);
                
                currentLine_X_Size = document.LeftMargin;
                text = "Records From     ";

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                // The text matrix takes document.LeftMargin directly. That equals
                // currentLine_X_Size at this point, so the cursor and the drawn label agree.
                headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                // The value X is derived from the margin rather than the running cursor:
                // LeftMargin + label width at intFontSize + 2 + 10. With a 36 margin and a
                // 70-point label, the value starts at 116.
                currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize + 2);
                currentLine_X_Size = currentLine_X_Size + 10;
                text = ": " + recordsFrom;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize+2);

                // Records To resets the cursor to the fixed right-hand column instead of
                // continuing after the Records From value, so a long first value cannot push it.
                currentLine_X_Size = document.LeftMargin + 240 ;
                text = "Records To";

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize+2);

                currentLine_X_Size = currentLine_X_Size + 25;
                text = ": " + recordsTo;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);

                currentLine_X_Size = 0;
                // The equipment row is 145 points below the top and holds a single label/value
                // pair, measured the same way as Records From.
                currentLine_Y_Size = document.PageSize.GetTop(145);

                currentLine_X_Size = document.LeftMargin;
                text = "Equipment Name";

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize + 2);
                currentLine_X_Size = currentLine_X_Size + 10;
                text = ": " + EquipmentName;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);

                // The first limits row, at 165, appears only for ParameterType "0" or "2". With
                // "1" or any other value this row stays blank, and the row at 185 below is the
                // only limits row that can appear.
                if (ParameterType == "0" || ParameterType == "2")
                {

                    currentLine_X_Size = 0;
                    currentLine_Y_Size = document.PageSize.GetTop(165);

                    currentLine_X_Size = document.LeftMargin;
                    // Contains is a substring test, so any EquipmentType holding "DC" gets "Upper
                    // Chamber" instead of the temperature label. The same test picks the column
                    // title further down.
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

                    // Low Alarm goes at the fixed right-hand column, independent of how wide the
                    // row label before it was.
                    currentLine_X_Size = document.LeftMargin + 240;
                    text = "Low Alarm";

                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                    // The value starts 10 points after the measured "Low Alarm" label. The next
                    // line moves the cursor past the value so that the High Alarm placement below
                    // can follow it when no alerts are shown.
                    currentLine_X_Size = currentLine_X_Size + 10;
                    text = ": " + TemperatureLowAlarm;

                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);

                    // Alert fields appear only when Version converts to an integer above 400.
                    // Convert.ToInt32 throws on a value it cannot convert, and nothing in this
                    // method catches that here.
                    if (Convert.ToInt32(Version) > 400)
                    {
                        // Low Alert and its value use fixed offsets, LeftMargin + 350 and
                        // LeftMargin + 405, rather than positions measured from the Low Alarm
                        // value. That keeps the temperature and humidity rows aligned.
                        currentLine_X_Size = document.LeftMargin + 350;
                        text = "Low Alert";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = document.LeftMargin + 405;
                        text = ": " + TemperatureLowAlert;


                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }

                    // High Alarm goes 100 points past the cursor, which depends on the branch.
                    // With alerts, the cursor is LeftMargin + 405, so the label is at LeftMargin +
                    // 505. Without alerts, take margin 36, a 50-point label and a 30-point value:
                    // 36 + 240 + 50 + 10 + 30 + 100 = 466.
                    currentLine_X_Size = currentLine_X_Size + 100;
                    text = "High Alarm";

                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                    // The cursor stops at the start of the High Alarm value and is not advanced
                    // past it. The High Alert offset below is counted from there.
                    currentLine_X_Size = currentLine_X_Size + 10;
                    text = ": " + TemperatureHighAlarm;

                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    if (Convert.ToInt32(Version) > 400)
                    {
                        // High Alert starts 48 points after the start of the High Alarm value, so
                        // a value wider than about 48 points in this font runs under the label.
                        currentLine_X_Size = currentLine_X_Size + 48;
                        text = "High Alert";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                        currentLine_X_Size = currentLine_X_Size + 10;
                        text = ": " + TemperatureHighAlert;

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }                   

                }

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);

                // Unlike the Contains tests elsewhere, this uses exact equality with four codes.
                // The humidity or lower-chamber limits row appears only for exactly those
                // EquipmentType values and only when ParameterType is "1" or "2".
                if ((EquipmentType == "PSH" || EquipmentType == "CO2" || EquipmentType == "HC" || EquipmentType == "DC") && (ParameterType == "1" || ParameterType == "2"))
                {
                    currentLine_X_Size = 0;
                    // The second limits row sits 185 points below the top, 20 below the first, and
                    // copies its layout so the columns line up.
                    currentLine_Y_Size = document.PageSize.GetTop(185);

                    currentLine_X_Size = document.LeftMargin;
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

                    currentLine_X_Size = document.LeftMargin + 240;
                    // This label carries trailing spaces, and its width is measured at intFontSize
                    // rather than intFontSize + 2. With the 10-point gap, that fixes where the
                    // humidity Low Alarm value starts.
                    text = "Low Alarm   ";

                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                    currentLine_X_Size = currentLine_X_Size + 10;
                    text = ": " + HumidityLowAlarm;


                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                    if (Convert.ToInt32(Version) > 400)
                    {
                        // The same fixed alert positions as the temperature row, so both rows'
                        // alert columns line up regardless of value widths.
                        currentLine_X_Size = document.LeftMargin + 350;
                        text = "Low Alert";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = document.LeftMargin + 405;
                        text = ": " + HumidityLowAlert;


                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }

                    // This uses a 105-point step where the temperature row uses 100. With alerts,
                    // the cursor is LeftMargin + 405, so High Alarm lands at LeftMargin + 510.
                    currentLine_X_Size = currentLine_X_Size + 105;
                    text = "High Alarm";

                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                    // The humidity High Alarm value is placed 21 points after the label width
                    // measured at intFontSize, where the temperature row uses 10 after a width at
                    // intFontSize + 2.
                    currentLine_X_Size = currentLine_X_Size + 21;
                    text = ": " + HumidityHighAlarm;

                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    if (Convert.ToInt32(Version) > 400)
                    {
                        // As in the temperature row, High Alert is offset from the start of the
                        // High Alarm value, here by 50 points.
                        currentLine_X_Size = currentLine_X_Size +50;
                        text = "High Alert";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                        currentLine_X_Size = currentLine_X_Size + 10;
                        text = ": " + HumidityHighAlert;

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }                   
                }

                // The second rule, 195 points below the top, closes the fixed header block on
                // every page, whether or not any limits rows were drawn.
                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(195));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(195));
                headerPdfCB.Stroke();

                // Assigned only in the footer section, from the application setup lookup.
                string printedby2;
                
                // The two column-heading rows are drawn only when the page number exceeds
                // HeaderStartFrom. With HeaderStartFrom at 1, page 1 gets only the fixed header
                // and pages 2 onward also get the headings. writer.PageNumber is the page now
                // being closed.
                if (writer.PageNumber > HeaderStartFrom)
                {
                    currentLine_X_Size = 0;
                    currentLine_Y_Size = document.PageSize.GetTop(215);

                    // The group-title row is 215 points below the top and starts with Date at
                    // LeftMargin + 52 and Time 50 points further on.
                    currentLine_X_Size = document.LeftMargin+52;
                    text = "Date";

                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    currentLine_X_Size =  currentLine_X_Size + 50;
                    text = "Time";

                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1,10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    // Substring tests overlap: "PSH" satisfies "PS", "SH" and "PSH" alike, and
                    // "CO2" satisfies "CO". So one EquipmentType can take several of the
                    // wider-spacing branches and several of the group blocks below.
                    if(EquipmentType.Contains("PSH")||EquipmentType.Contains("CO")||EquipmentType.Contains("SH"))
                        currentLine_X_Size = currentLine_X_Size +55;
                    else
                    currentLine_X_Size = currentLine_X_Size +45;

                    text = "Set";

                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1,10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO")||EquipmentType.Contains("SH"))
                        currentLine_X_Size = currentLine_X_Size + 25;
                    else
                        currentLine_X_Size = currentLine_X_Size + 35;

                    // Three layouts for the title row. "0" frames a single temperature or
                    // upper-chamber title. "1" frames a humidity or lower-chamber title. The final
                    // else handles "2", and any other value, with both titles and a second Set.
                    if (ParameterType == "0")
                    {
                        // The dash runs are drawn at size 12 and the titles at size 10. The dashes
                        // bracket each title so it reads as spanning the channel columns beneath
                        // it on the 235 row.
                        text = "- - - - - - ";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        // The wider 90-point step for types without "PS", "CO" or "SH" matches
                        // their narrower 28-point channel columns, of which there are 11 slots
                        // instead of 5.
                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO")||EquipmentType.Contains("SH"))
                            currentLine_X_Size = currentLine_X_Size + 45;
                        else
                             currentLine_X_Size = currentLine_X_Size + 90;

                        if (EquipmentType.Contains("DC"))
                            text = "Upper Chamber";
                        else
                            text = "Temperature (ºC)";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                            currentLine_X_Size = currentLine_X_Size + 75;
                        else
                             currentLine_X_Size = currentLine_X_Size + 120;
                        text = " - - - - - -";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        
                        // The "PS" group titles start 280 points past the closing dashes, so they
                        // sit over the light columns drawn on the 235 row.
                        if (EquipmentType.Contains("PS"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 280;
                            text = " - - ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 25;
                            text = "KLuxHrs";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 45;
                            text = " - - ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 25;
                            text = " Watt Hrs/Sq Mtr ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }
                        // The "TC" and "LO" group titles frame the soak and elapsed time columns,
                        // which appear on the 235 row as two HH : MM pairs.
                        if (EquipmentType.Contains("TC")||EquipmentType.Contains("LO"))
                        {                            
                            currentLine_X_Size = currentLine_X_Size + 95;
                            text = "   - - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 35;
                            text = "Soak Time";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 55;
                            text = " - - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 25;
                            text = " - - - ";                           

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 35;
                            text = "Elapsed Time";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 75;
                            text = "- - - ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }
                        // The "VO" titles use four 85-point steps, the same spacing as the "VO"
                        // columns on the next row, so each title sits above its column.
                        if (EquipmentType.Contains("VO"))
                        {                            
                            currentLine_X_Size = currentLine_X_Size + 55;
                            text = "Set Mm/Hg";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 85;
                            text = "Actual Mm/Hg";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 85;
                            text = "Soak Time";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 85;                          
                            text ="Elapsed Time";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 85;
                            
                        }
                        // The "CO" group always shows the CO2 title. The oxygen title and its
                        // dashes appear only when intCO2HidePanel is 1.
                        if (EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 285;
                            text = "- - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 20;
                            text = " CO2 ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 30;
                            text = "- - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 45;
                            // The text is cleared first. When intCO2HidePanel is not 1, the three
                            // runs below draw empty strings while the cursor still advances by 10,
                            // 45 and 70, so later positions do not depend on that flag.
                            text ="";

                            if (intCO2HidePanel == 1)
                                text="- - ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();                            
                            currentLine_X_Size = currentLine_X_Size + 10;

                            if (intCO2HidePanel == 1)
                                text = " OXYGEN ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 45;

                            if (intCO2HidePanel == 1)
                                text = " - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            
                            currentLine_X_Size = currentLine_X_Size + 70;
                        }

                        // For a type such as "PSH", this block runs after the "PS" block. Its
                        // 290-point step is added to a cursor already moved by that block, so both
                        // group titles are drawn one after the other.
                        if (EquipmentType.Contains("SH"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 290;
                            text = "- - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 20;
                            text = " RPM ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 30;
                            text = "- - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size +35;
                            text ="- - ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 10;
                            text = " TIME(Min) ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();                           

                            currentLine_X_Size = currentLine_X_Size + 45;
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

                        // For humidity only, there are no "TC", "LO", "VO" or "SH" group titles,
                        // and the step choices test only "PSH" and "CO".
                        text = "- - - - - - ";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                            currentLine_X_Size = currentLine_X_Size + 45;
                        else
                        currentLine_X_Size = currentLine_X_Size + 90;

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
                            currentLine_X_Size = currentLine_X_Size + 75;
                        else
                        currentLine_X_Size = currentLine_X_Size + 120;

                        text = "- - - - - - ";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();                        
                        
                        if (EquipmentType.Contains("PS"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 280;
                            text = " - - ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 25;
                            text = "KLuxHrs";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 45;
                            text = " - - ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 25;
                            text = " Watt Hrs/Sq Mtr ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }
                        if (EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 285;
                            text = "- - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 20;
                            text = " CO2 ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 30;
                            text = "- - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 45;
                            text = "";

                            if (intCO2HidePanel == 1)
                                text="- - ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 10;

                            if (intCO2HidePanel == 1)
                                text = " OXYGEN ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 45;

                            if (intCO2HidePanel == 1)
                                text = " - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            
                            currentLine_X_Size = currentLine_X_Size + 70;
                        }
                    }
                    else
                    {
                        // Reached for ParameterType "2" and for any value other than "0" or "1".
                        // It draws both the temperature and humidity titles, with a second Set
                        // between them, ahead of the type-specific groups.
                        text = "- - - - - - ";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        if(EquipmentType.Contains("PSH")||EquipmentType.Contains("CO"))
                        currentLine_X_Size = currentLine_X_Size + 45;
                        else
                        currentLine_X_Size = currentLine_X_Size + 90;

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
                            currentLine_X_Size = currentLine_X_Size + 75;
                        else    
                        currentLine_X_Size = currentLine_X_Size + 120;


                        text = "- - - - - - ";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        // These steps place the second Set title over the RH label of the 235 row,
                        // which begins the second channel group.
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                            currentLine_X_Size = currentLine_X_Size + 75;
                        else
                        currentLine_X_Size = currentLine_X_Size + 65;
                        text = "Set";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                            currentLine_X_Size = currentLine_X_Size + 25;
                        else
                        currentLine_X_Size = currentLine_X_Size + 35;

                        text = "- - - - - - ";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                            currentLine_X_Size = currentLine_X_Size + 45;
                        else
                        currentLine_X_Size = currentLine_X_Size + 95;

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
                            currentLine_X_Size = currentLine_X_Size + 75;
                        else
                        currentLine_X_Size = currentLine_X_Size + 95;
                        text = "- - - - - - ";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // Here the "PS" titles start only 60 points on, because the cursor has
                        // already crossed the humidity group. In the single-group branches, the
                        // same titles need a 280-point step.
                        if (EquipmentType.Contains("PS"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 60;
                            text = " - - ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 25;
                            text = "KLuxHrs";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 45;
                            text = " - - ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 25;
                            text = " Watt Hrs/Sq Mtr ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }
                        if (EquipmentType.Contains("CO"))
                        {
                            // The same logic as the "PS" case: a 70-point step, against 285 in the
                            // single-group branches, because the second title group has already
                            // moved the cursor.
                            currentLine_X_Size = currentLine_X_Size + 70;
                            text = "- - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 20;
                            text = " CO2 ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 30;
                            text = "- - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 45;
                            text ="";

                            if (intCO2HidePanel == 1)
                                text="- - ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 10;

                            if (intCO2HidePanel == 1)
                                text = " OXYGEN ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            currentLine_X_Size = currentLine_X_Size + 45;

                            if (intCO2HidePanel == 1)
                                text = " - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            
                            currentLine_X_Size = currentLine_X_Size + 70;
                        }
                    }
                    currentLine_X_Size = 0;
                    // The second heading row, 235 points below the top, holds the per-column
                    // labels under the group titles.
                    currentLine_Y_Size = document.PageSize.GetTop(235);


                    currentLine_X_Size = document.LeftMargin + 4 ;
                    text = "Rec. No";

                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    currentLine_X_Size = currentLine_X_Size + 35;
                    // "dd-MM-yyyy" and "HH:MM" are literal column labels that show the layout of
                    // the date and time values in the rows below.
                    text = "dd-MM-yyyy";

                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    currentLine_X_Size = currentLine_X_Size + 60;
                    text = "HH:MM";

                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 9);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO")||EquipmentType.Contains("SH"))
                        currentLine_X_Size = currentLine_X_Size + 55;
                    else
                        currentLine_X_Size = currentLine_X_Size + 45;

                    // The first channel group is labelled "Temp" for ParameterType "0" or "2", and
                    // also for any "DC" type. Only a non-"DC" type with another ParameterType gets
                    // " RH ".
                    if (ParameterType == "0" || ParameterType == "2")
                        text = "Temp";
                    else if (EquipmentType.Contains("DC"))
                        text = "Temp";
                    else
                        text = " RH ";

                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 9);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO")||EquipmentType.Contains("SH"))
                        currentLine_X_Size = currentLine_X_Size + 45;
                    else
                        currentLine_X_Size = currentLine_X_Size + 25;

                    // i1 holds the sensor count used to scan the SensorType columns and stays 0
                    // unless it is read successfully.
                    int i1 = 0;
                    try
                    {
                        // Any failure leaves i1 at 0, so no channel headings are drawn. That
                        // covers a DataSet with no tables, a table with no rows, a missing
                        // ParameterNo column or a value Convert.ToInt32 cannot parse.
                        i1 = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
                    }
                    catch (Exception)
                    {
                        i1 = 0;
                    }
                    int ct = 0;
                    int ch = 0;
                    if (myDataset.Tables[0].Rows.Count > 0)
                    {
                        // Checks SensorType1 through SensorType{i1} of the first row only. Exact
                        // "T" counts into ct and exact "H" into ch, and any other value counts
                        // toward neither. With i1 = 4 and T, T, H, X, ct = 2 and ch = 1. A missing
                        // SensorType column throws here, outside the try.
                        for (int i = 0; i < i1; i++)
                        {
                            if (myDataset.Tables[0].Rows[0]["SensorType" + (i + 1).ToString()].ToString() == "T")
                                ct++;
                            if (myDataset.Tables[0].Rows[0]["SensorType" + (i + 1).ToString()].ToString() == "H")
                                ch++;
                        }

                    }
                    int intFirstGroupCount = 0;
                    int intChannelSlots=0;
                    // The slot count and the per-column steps, 41 or 28 points, go together: five
                    // wide slots or eleven narrow ones make each channel group about the same
                    // total width.
                    if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO")||EquipmentType.Contains("SH"))
                        intChannelSlots = 5;
                    else
                        intChannelSlots = 11;

                    // Channel headings are numbered from Ch-1 up to ct, each one step to the right
                    // of the last.
                    for (int i = 1; i <= ct; i++)
                    {
                        text = "Ch-" + i.ToString();

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO")||EquipmentType.Contains("SH"))
                            currentLine_X_Size = currentLine_X_Size + 41;
                        else
                            currentLine_X_Size = currentLine_X_Size + 28;
                        intFirstGroupCount++;

                    }
                    // Padding runs only while fewer than intChannelSlots headings were drawn. With
                    // ct ≥ intChannelSlots no blank slots are added and X simply continues past the
                    // last heading.
                    if (intFirstGroupCount<intChannelSlots )
                    {

                        // The loop starts at count + 1 and stops before intChannelSlots, so it
                        // adds intChannelSlots - 1 - count empty steps. With 11 slots and ct = 3
                        // that is 7 steps, leaving the cursor 10 × 28 = 280 points past the first
                        // heading. An empty ShowText draws nothing, so only the cursor advance
                        // matters.
                        for (int i = intFirstGroupCount + 1; i < intChannelSlots; i++)
                        {
                            text = string.Empty;

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO")||EquipmentType.Contains("SH"))
                                currentLine_X_Size = currentLine_X_Size + 41;
                            else
                                currentLine_X_Size = currentLine_X_Size + 28;
                        }
                    }

                    // The second channel group exists only for ParameterType "2". Its channels
                    // come from ch and are again numbered from Ch-1.
                    if (ParameterType == "2")
                    {
                        // A small gap separates the second group's label from the last slot of the
                        // first group: 10 points for "PS" or "CO" types, otherwise 5.
                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO"))
                            currentLine_X_Size = currentLine_X_Size + 10;
                        else
                            currentLine_X_Size = currentLine_X_Size + 5;

                        // The second group is labelled "Temp" for "DC" types, matching the
                        // lower-chamber title above it, and " RH " for all others.
                        if (EquipmentType.Contains("DC"))
                            text = "Temp";
                        else
                            text = " RH ";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO"))
                            currentLine_X_Size = currentLine_X_Size + 45;
                        else if (EquipmentType.Contains("DC"))
                            currentLine_X_Size = currentLine_X_Size + 27;
                        else
                        currentLine_X_Size = currentLine_X_Size + 25;

                        int intSecondGroupCount = 0;
                        for (int i = 1; i <= ch; i++)
                        {
                            text = "Ch-" + i.ToString();

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO"))
                                currentLine_X_Size = currentLine_X_Size + 41;
                            else
                            currentLine_X_Size = currentLine_X_Size + 28;
                            intSecondGroupCount++;

                        }

                        // Pads the second group to the same slot width as the first, so the
                        // type-specific columns that follow start at a predictable place.
                        if (intSecondGroupCount < intChannelSlots)
                        {

                            for (int i = intSecondGroupCount + 1; i < intChannelSlots; i++)
                            {
                                text = string.Empty;

                                headerPdfCB.BeginText();
                                headerPdfCB.SetFontAndSize(bfFonts1, 10);
                                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                                headerPdfCB.ShowText(text);
                                headerPdfCB.EndText();
                                if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO")||EquipmentType.Contains("SH"))
                                    currentLine_X_Size = currentLine_X_Size + 41;
                                else
                                    currentLine_X_Size = currentLine_X_Size + 28;
                            }
                        }
                    }
                    if (EquipmentType.Contains("PS"))
                    {
                        // With ParameterType "2", the second channel group has already moved the
                        // cursor, so the extra 220 points are added only when that group was not
                        // drawn.
                        if (ParameterType != "2")
                        currentLine_X_Size = currentLine_X_Size + 220;

                        // The "PS" columns are set and measured light values followed by set and
                        // measured UV, at steps of 55, 40 and 50 points.
                        text = "Set Lux";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 55;
                        text = "Lux";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 40;
                        text = "Set UV";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 50;
                        text = "UV";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();                        

                    }
                    // The "CO" columns mirror the "PS" ones. The O2 pair is drawn only when
                    // intCO2HidePanel is 1, and otherwise empty strings keep the same spacing.
                    if (EquipmentType.Contains("CO"))
                    {
                        if (ParameterType != "2")
                        currentLine_X_Size = currentLine_X_Size + 220;

                        text = "Set CO2";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 55;
                        text = "CO2";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 40;
                        // Cleared so that both the Set O2 run and the O2 run draw nothing when
                        // intCO2HidePanel is not 1. The O2 run reuses this empty text because it
                        // is only overwritten under the same condition.
                        text = "";

                        if (intCO2HidePanel == 1)
                            text="Set O2";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 50;

                        if (intCO2HidePanel == 1)
                            text = "O2";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();



                    }

                    // This tests for "SHC", longer than the "SH" used for the group title above. A
                    // type containing "SH" but not "SHC" gets the title row group but none of
                    // these columns.
                    if (EquipmentType.Contains("SHC"))
                    {
                        if (ParameterType != "2")
                        currentLine_X_Size = currentLine_X_Size + 220;

                        text = "Set RPM";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 50;
                        text = "RPM";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size +40;
                        text = "Set Time";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 40;
                        text = "Elapsed Time";

                        headerPdfCB.BeginText();
                        // "Elapsed Time" is drawn at size 9 where its neighbours use 10, which
                        // keeps the longer label within its column.
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();                       

                    }

                    // The "TC" and "LO" types get two HH : MM time columns, starting 75 points
                    // past the channel slots. The colon is drawn separately at size 11 between the
                    // 9-point HH and MM.
                    if (EquipmentType.Contains("TC")||EquipmentType.Contains("LO"))
                    {
                        currentLine_X_Size = currentLine_X_Size + 75;                       

                        text = "HH";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 17;
                        text = ":";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 11);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 5;
                        text = "MM";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // The second HH : MM pair starts 100 points after the first MM and uses
                        // slightly wider gaps, 18 and 7 instead of 17 and 5.
                        currentLine_X_Size = currentLine_X_Size + 100;
                        text = "HH";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 18;
                        text = ":";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 11);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 7;
                        text = "MM";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 25;                        

                    }
                    // The "VO" columns start at the current cursor with no extra gap and are
                    // spaced 85 points apart, matching the "VO" titles on the row above.
                    if (EquipmentType.Contains("VO"))
                    {
                        text = "Set value";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 85;
                        text = "Actual value";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 85;
                        text = "HH : MM";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 85;                        
                        text = "HH : MM";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1,10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 85;

                    }

                }               

                // The footer is laid out from the content edges. document.Right is the right edge
                // less the right margin, so on a page 595 wide with a 36 margin this X is 595 - 36
                // - 445 = 114.
                currentLine_X_Size = document.Right - 445;
                // GetBottom(BottomMargin) is the page bottom plus the bottom margin, so with a 36
                // margin this baseline is 36 - 27 = 9 points above the page edge, below the
                // content area.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27;

                printedby2=string.Empty;

                // The setup lookup runs once per page. Only the exact string "0" turns on the
                // "Printed By - " label, and any other result leaves it empty.
                printedby2 = myFunction.GetApplicationSetupDetails();

                if (printedby2 == "0")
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

                // The printedBy value follows the label width plus 10 points. When the label is
                // empty its width is 0, so in the example above the value starts at 114 + 10 =
                // 124.
                currentLine_X_Size = currentLine_X_Size + 10;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27;

                // printedBy itself is drawn in every case. Only the label in front of it depends
                // on the setup value.
                text = printedBy;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);

                // The software version sits 60 points in from the right content edge, at X 499 in
                // the example, on the same baseline as the printed-by text.
                currentLine_X_Size = document.Right - 60;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27;
                text = softwareVersion;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);

                currentLine_X_Size = document.LeftMargin;
                // footerNote goes 12 points above the printed-by line: with a 36 margin, at 21
                // above the page bottom.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 15;
                text = footerNote;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);

                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // GetBottom(BottomMargin - 5) puts this rule 5 points below the content area's
                // bottom edge, above the footer note. It ends at the right margin, without the
                // 4-point overhang of the header rules.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin-5));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin-5));
                headerPdfCB.Stroke();

                // headerTemplate is placed with its origin at the left margin and at the top of
                // the content area, so anything written into it appears at that point on every
                // page.
                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));

                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27;



                // The page counter uses footerPdfcb rather than headerPdfCB. The text ends with
                // "of " so the template placed after it can complete the phrase.
                text = "Page " + writer.PageNumber.ToString() + " of ";

                footerPdfcb.BeginText();
                footerPdfcb.SetFontAndSize(bfFonts, intFontSize + 2);
                footerPdfcb.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerPdfcb.ShowText(text);
                footerPdfcb.EndText();

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                // Records in a shared field the X where the page text ends, measured in bfFonts at
                // intFontSize from the left margin.
                pageNo_X_Size = currentLine_X_Size;


                // The template is placed 8 points past that recorded X on the same baseline as the
                // page text. If "Page 3 of " measures 48 points with a 36 margin, the template
                // starts at 36 + 8 + 48 = 92.
                footerPdfcb.AddTemplate(footerTemplate, document.LeftMargin + 8 + bfFonts.GetWidthPoint(text, intFontSize), document.PageSize.GetBottom(document.BottomMargin) - 27);
            }
        }


    }
}
