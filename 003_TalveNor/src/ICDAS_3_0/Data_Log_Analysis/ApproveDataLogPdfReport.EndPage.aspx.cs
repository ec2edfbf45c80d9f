/*
 * Draws the header, the column titles and the footer of the approved data log PDF each time
 * iTextSharp closes a page. OnEndPage works top to bottom by offsets from GetTop: company and
 * header note, then the filter, record and equipment lines, then one or two limit lines. Past page
 * HeaderStartFrom it also draws a band line and a title line, whose columns depend on
 * EquipmentType, ParameterType and the sensor types in myDataset. Each column position is reached
 * by adding fixed steps to the shared currentLine_X_Size, so changing one step moves every later
 * title on that line. The values, fonts, content bytes and templates it reads must be set before
 * the first page closes, the logo and setup lookup need a current HTTP request, and the footer
 * leaves footerTemplate after "Page N of " for the total page count.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

using iTextSharp.text;
using iTextSharp.text.pdf;
using System.Drawing;
using System.Drawing.Imaging;


namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ApproveDataLogPdfReport : System.Web.UI.Page
    {
        #region UserAuditTrail PDF events
        public partial class UserAuditTrailEventHelper : PdfPageEventHelper
        {
            /// <summary>
            /// iTextSharp calls this once for each page as that page is finished, so the header and
            /// footer are drawn over the page's laid-out body. Everything goes into headerPdfCB and
            /// footerPdfcb. An exception thrown here propagates out of the document call that
            /// closed the page, so one bad value stops the whole report.
            /// </summary>
            public override void OnEndPage(PdfWriter writer, Document document)
            {
                // A new GeneralFunction is created for each page because the setup lookup below is
                // repeated for every page.
                GeneralFunction myGF = new GeneralFunction();

                // The base handler runs before any drawing. All output is then added on top of the
                // page content, through the shared header and footer content bytes.
                base.OnEndPage(writer, document);
                //to print header

                currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(companyName, intFontSize + 3)) / 2;
                // Header rows are placed by distance from the top of the page (GetTop). They stay
                // fixed when the page size changes, but they may overlap the body if the top
                // margin is smaller than the header's depth.
                currentLine_Y_Size = document.PageSize.GetTop(30+10);
                // Worked example: on a 595-point-wide page, a company name 195 points wide at
                // intFontSize + 3 starts at x = (595 - 195) / 2 = 200, on a baseline 40 points
                // below the top edge.
                text = companyName;

                // Each run of text sits in its own BeginText/EndText pair, with SetTextMatrix
                // giving an absolute baseline start. ShowText does not wrap, so text longer than
                // the space runs on past the margin.
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 3);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                // The logo is loaded from disk on every page, resolved through the current HTTP
                // request. HttpContext.Current must therefore be set on the thread that closes the
                // page.
                imghead = iTextSharp.text.Image.GetInstance(HttpContext.Current.Server.MapPath(logoURL));
                // The logo is right-aligned against the right margin, with its top band 69 points
                // below the page top.
                imghead.SetAbsolutePosition(document.PageSize.Width - imghead.Width - document.RightMargin, document.PageSize.GetTop(69));
                // The text object is closed before AddImage because PDF does not allow an image to
                // be drawn inside a text object.
                headerPdfCB.EndText();
                headerPdfCB.AddImage(imghead);
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);

                // The header note is centred with bfFonts at intFontSize + 1, which matches the
                // size used to draw it.
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(headerNote, intFontSize + 1)) / 2;
                // The header note's baseline is 55 points below the top, 15 below the company
                // name.
                currentLine_Y_Size =document.PageSize.GetTop(45+10);
                text = headerNote;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 1);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);



                // Stroke colour and line width stay in the content's graphics state, so later
                // strokes in this method would also use them; each rule still sets them again just
                // before drawing.
                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(.5f);
                // This rule lies 70 points below the top and spans from the left margin to 4
                // points past the right margin.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(30+40));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4f, document.PageSize.GetTop(30+40));
                headerPdfCB.Stroke();

                // The report type starts at the left margin, 85 points below the top, just under
                // the rule at 70.
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(30+55);
                text = reportType;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                // The filter line sits 105 points below the top, and each line after it is 20
                // points lower: 125, 145, 165 and 185. Labels here are drawn in bfFonts1 and
                // values in bfFonts, the pattern used on every labelled line.
                currentLine_X_Size = 0;
                currentLine_Y_Size = document.PageSize.GetTop(30+75);
                currentLine_X_Size = document.LeftMargin;
                text = "Filter From         ";

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                // This advance measures the label at intFontSize, one step smaller than the size
                // it was drawn at. The 25 points added next and the label's trailing spaces make
                // the gap before the colon.
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size = currentLine_X_Size + 25;
                headerPdfCB.BeginText();
                text = ": " + filterFrom;
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                // The second column starts at a fixed LeftMargin + 240, so "Filter To" lines up
                // with "Records To" and "Low Alarm" below, whatever the length of the first value.
                currentLine_X_Size = document.LeftMargin+240;
                headerPdfCB.BeginText();
                text = "Filter To   ";
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                // The value goes 38 points past the measured label width here, against 25 for the
                // "Filter From" pair on the left.
                currentLine_X_Size = currentLine_X_Size + 38;
                headerPdfCB.BeginText();
                text = ": " + filterTo;
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(30+55);

                // The report type is drawn again at the same position and size as above, so the
                // text is printed twice over itself.
                text = reportType; 
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize + 2));
                // The records line sits 125 points below the top.
                currentLine_X_Size = 0;
                currentLine_Y_Size = document.PageSize.GetTop(30+95);

                currentLine_X_Size = document.LeftMargin;
                // Trailing spaces in the label count toward the measured width, so they push the
                // value further right.
                text = "Records From     ";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                // The label is placed at document.LeftMargin directly, which is the same value
                // currentLine_X_Size was just given.
                headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                // Here the label is measured at intFontSize + 2, the size it is drawn at, so the
                // value starts 10 points after the label's actual end.
                currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize + 2);

                currentLine_X_Size = currentLine_X_Size + 10;
                text = ": " + recordsFrom;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);

                // Records To uses the same fixed 240-point column as Filter To.
                currentLine_X_Size = document.LeftMargin + 240;
                text = "Records To" ;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);

                // After the shorter "Records To" label, the value is placed 25 points on.
                currentLine_X_Size = currentLine_X_Size + 25;
                text = ": " + recordsTo;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);


                currentLine_X_Size = 0;
                // The equipment line sits 145 points below the top and has no second column.
                currentLine_Y_Size = document.PageSize.GetTop(30+115);

                currentLine_X_Size = document.LeftMargin;
                text = "Equipment Name";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize + 2);

                currentLine_X_Size = currentLine_X_Size + 10;
                // A null EquipmentName concatenates as empty, leaving only ": ".
                text = ": " + EquipmentName;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);

                // The temperature (or upper chamber) limit line is drawn for ParameterType "0" and
                // "2". The humidity line further down is drawn for "1" and "2", and only for the
                // listed equipment types.
                if (ParameterType == "0" || ParameterType == "2")
                {
                    currentLine_X_Size = 0;
                    // The temperature limit row sits 165 points below the top. The humidity row,
                    // when drawn, sits at 185, and the closing rule at 195 is 10 points under it.
                    currentLine_Y_Size = document.PageSize.GetTop(30+135);

                    currentLine_X_Size = document.LeftMargin;
                    // Contains("DC") turns the first limit row into "Upper Chamber"; the second
                    // row uses "Lower Chamber" under the same test.
                    if (EquipmentType.Contains("DC"))
                        text = "Upper Chamber ";
                    else
                        text = "Temperature (ºC)";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize + 2);

                    // Low Alarm shares the 240-point column used by Filter To and Records To.
                    currentLine_X_Size = document.LeftMargin + 240;
                    text = "Low Alarm";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1,intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text,  intFontSize + 2);

                    // The value starts 10 points after the label, measured at the label's drawn
                    // size.
                    currentLine_X_Size = currentLine_X_Size + 10;
                    text = ": " + TemperatureLowAlarm;
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    // This advance, past the Low Alarm value, is where the +100 step for High
                    // Alarm starts whenever the alerts are not drawn.
                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);
                    
                    // Version is parsed on every page, and the alert limits are shown only when it
                    // is above 400. A value that is not numeric makes Convert.ToInt32 throw, and
                    // the page fails.
                    if(Convert.ToInt32(Version)>400)
                    {
                        // The alert columns sit at fixed offsets (350 and 405 from the left
                        // margin), so they do not move with the width of the alarm value.
                        currentLine_X_Size = document.LeftMargin + 350;
                        text = "Low Alert";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // Example with a 36-point left margin: Low Alert at 386 and its value at
                        // 441. High Alarm then lands at 541, because x is still 441 when the +100
                        // step runs.
                        currentLine_X_Size = document.LeftMargin + 405;
                        text = ": " + TemperatureLowAlert;
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }

                    // High Alarm is placed relative to the last x. Without alerts, that is just
                    // past the low alarm value. With alerts, it is 100 points past the fixed alert
                    // value start.
                    currentLine_X_Size = currentLine_X_Size + 100;
                    text = "High Alarm";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize + 2);

                    currentLine_X_Size = currentLine_X_Size + 10;
                    // The value is placed 10 points past the label, but its own width is not added
                    // to x afterwards.
                    text = ": " + TemperatureHighAlarm;
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    if (Convert.ToInt32(Version) > 400)
                    {
                        // High Alert is placed 50 points after the start of the High Alarm value,
                        // since x was not moved past that value.
                        currentLine_X_Size = currentLine_X_Size + 50;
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
                // When neither limit line is drawn, text still holds the equipment line's text.
                // The x set here is overwritten later, so it affects nothing.
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize + 2));
                //...............................Second Line...............
                if ((EquipmentType == "PSH" || EquipmentType == "CO2" || EquipmentType == "HC" || EquipmentType == "DC") && (ParameterType == "1" || ParameterType == "2"))
                {
                    // The second limit row is 20 points below the first. The outer test compares
                    // the type for exact equality, while the label choice inside uses Contains.
                    currentLine_X_Size = 0;
                    currentLine_Y_Size = document.PageSize.GetTop(30+155);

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
                    // This advance, measured at intFontSize, is replaced at once by the fixed 240
                    // column.
                    currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize);

                    currentLine_X_Size = document.LeftMargin + 240;
                    text = "Low Alarm   ";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1 , intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    // This Low Alarm label carries trailing spaces and is measured at intFontSize.
                    // The humidity value can therefore start at a different x from the temperature
                    // value above it.
                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                    currentLine_X_Size = currentLine_X_Size + 10;
                    text = ": " + HumidityLowAlarm;
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                    // This is the same Version test as in the temperature row, and the alert
                    // columns use the same fixed 350 and 405 offsets, so they line up with those
                    // above.
                    if (Convert.ToInt32(Version) > 400)
                    {
                        currentLine_X_Size = document.LeftMargin + 350;
                        text = "Low Alert";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = document.LeftMargin+405;
                        text = ": " + HumidityLowAlert;
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }

                    // The step is 105 here against 100 in the temperature row. With alerts shown,
                    // the humidity High Alarm therefore sits 5 points further right.
                    currentLine_X_Size = currentLine_X_Size + 105;
                    text = "High Alarm";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                    // The value follows the label by 21 points here, against 10 in the temperature
                    // row.
                    currentLine_X_Size = currentLine_X_Size + 21;
                    text = ": " + HumidityHighAlarm;
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    if (Convert.ToInt32(Version) > 400)
                    {
                        // As in the row above, High Alert is measured from the start of the High
                        // Alarm value.
                        currentLine_X_Size = currentLine_X_Size + 50;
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

                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(.5f);
                // This lower rule, 195 points below the top, closes the limits section. The column
                // titles that follow start 215 points below the top.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(30+165));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4f, document.PageSize.GetTop(30+165));
                headerPdfCB.Stroke();


                #region
                // The column titles are drawn only for pages whose number is greater than
                // HeaderStartFrom. Earlier pages get the company, filter, equipment and limit
                // lines but no column titles.
                if (writer.PageNumber > HeaderStartFrom)
                {
                    currentLine_X_Size = 0;
                    currentLine_Y_Size = document.PageSize.GetTop(30+185);
                    currentLine_X_Size = document.LeftMargin + 52;

                    // Titles on these two lines use fixed sizes of 9, 10 and 12 rather than
                    // intFontSize, so they do not follow the header font size.
                    text = "Date";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1 , 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    // Time sits 50 points after Date; Set then follows at a step chosen by type.
                    currentLine_X_Size = currentLine_X_Size + 50;


                    text = "Time";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    // EquipmentType is matched by substring, so one value can meet several tests.
                    // For example, "PSH" contains "PS", "SH" and "PSH". Several column blocks can
                    // then be drawn for a single type, and the order of these tests decides the
                    // final x.
                    if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH") || EquipmentType.Contains("PS"))
                    {
                        // Example with a 36-point left margin: Date at 88 and Time at 138. Set
                        // then goes at 193 for a type such as "PSH", or at 183 for a type such as
                        // "TC".
                        currentLine_X_Size = currentLine_X_Size + 55;

                    }
                    else
                        currentLine_X_Size = currentLine_X_Size + 45;

                    text = "Set";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    // This test leaves out "PS", so a type containing "PS" but not "PSH" takes the
                    // 35-point step, while "PSH" takes 25.
                    if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                    {
                        currentLine_X_Size = currentLine_X_Size + 25;

                    }
                    else
                        currentLine_X_Size = currentLine_X_Size + 35;

                    // ParameterType "0" draws one banner: dashes around the temperature or
                    // upper-chamber title. Banners for the extra columns of each matching type
                    // follow, each starting where the previous one left x.
                    if (ParameterType == "0")
                    {
                        // Dashes are drawn at size 12 and titles at 10.
                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1 , 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        // This test includes "PS", unlike the Set step above. PS, CO and SH types
                        // take the narrower 45 and 75 steps around the title; the rest take 90 and
                        // 120.
                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 45;

                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 90;

                        if (EquipmentType.Contains("DC"))
                            text = "Upper Chamber";
                        else
                            text = "Temperature (ºC)";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1 , 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 75;

                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 120;

                        // Worked example for "TC" with a 36-point margin: Set at 183, dashes at
                        // 218, title at 308, these dashes at 428. The TC block then draws dashes
                        // at 523, Soak Time at 558, dashes at 613 and 638, Elapsed Time at 673 and
                        // the last dashes at 748.
                        text = " - - - - - -";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1 , 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // Worked example for "PSH" with a 36-point margin: Set at 193, dashes at
                        // 218, title at 263, dashes at 338. The PS block then draws dashes at 606,
                        // KLuxHrs at 631, dashes at 676 and Watt Hrs/Sq Mtr at 701, with no step
                        // after it.
                        if (EquipmentType.Contains("PS"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 268;
                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1 , 12);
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
                            headerPdfCB.SetFontAndSize(bfFonts1 , 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 25;
                            text = " Watt Hrs/Sq Mtr ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1 , 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }
                        // "TC" or "LO" anywhere in the type adds the soak and elapsed banner. The
                        // block ends with x past its last dashes, ready for any later block.
                        if (EquipmentType.Contains("TC") || EquipmentType.Contains("LO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 95;
                            text = "   - - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1 , 12);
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
                            headerPdfCB.SetFontAndSize(bfFonts1 , 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 25;
                            text = " - - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1 , 12);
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
                            headerPdfCB.SetFontAndSize(bfFonts1 , 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }
                        // The VO block draws plain titles 85 points apart with no dashes, and ends
                        // with one more 85-point step.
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
                            text = "Elapsed Time";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 85;
                        }
                        // A type containing "CO" also matches the "CO2" equality check in the
                        // limits section, so both sections treat CO2 equipment the same way.
                        if (EquipmentType.Contains("CO"))
                        {
                            // The CO banner starts 285 points past the previous x. The oxygen
                            // pieces that follow keep their spacing even when drawn blank.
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
                            // The oxygen banner is drawn only when intCO2HidePanel is 1. Otherwise
                            // ShowText is given an empty string. The x position still moves on, so
                            // the later columns do not shift.
                            if(intCO2HidePanel==1)
                                text = "- - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 10;

                            // text is not reset before this point. When intCO2HidePanel is not 1,
                            // it still holds the empty string set above, so nothing is drawn.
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
                            // The last step leaves x 70 points past the closing dashes, where the
                            // SH test below starts.
                            currentLine_X_Size = currentLine_X_Size + 70;
                        }
                        // A type that also matched an earlier block, such as "PSH", runs this
                        // block too, 290 points past wherever that block left x. For "PSH" with a
                        // 36-point margin that is 701 + 290 = 991.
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

                            currentLine_X_Size = currentLine_X_Size + 35;
                            text = "- - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            // TIME(Min) sits 10 points after the dashes before it.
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
                        // ParameterType "1" draws one humidity or lower-chamber banner. Its width
                        // tests name only "PSH" and "CO", so "PS" or "SH" alone take the wide 90
                        // and 120 steps here, unlike in the "0" branch.
                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1 , 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 45;

                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 90;

                        if (EquipmentType.Contains("DC"))
                            text = "Lower Chamber";
                        else
                            text = "Humidity (%RH)";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1 , 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 75;

                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 120;

                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1 , 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        // The PS banner starts 280 points past the dashes here, against 268 in the
                        // "0" branch.
                        if (EquipmentType.Contains("PS") )
                        {
                            currentLine_X_Size = currentLine_X_Size + 280;
                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1 , 12);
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
                            headerPdfCB.SetFontAndSize(bfFonts1 , 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 25;
                            text = " Watt Hrs/Sq Mtr ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1 , 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }
                        // This is the same CO and oxygen banner as in the "0" branch, starting 285
                        // points on.
                        if ( EquipmentType.Contains("CO") )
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
                                text = "- - ";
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
                        // Every ParameterType other than "0" and "1", "2" included, comes here. It
                        // gets two banners, temperature and humidity, with a "Set" title between
                        // them.
                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1 , 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 45;

                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 90;

                        if (EquipmentType.Contains("DC"))
                            text = "Upper Chamber ";
                        else
                            text = "Temperature (ºC)";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1 , 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 75;

                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 120;

                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1 , 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // Worked example for "DC" with a 36-point margin: Set at 183, dashes at
                        // 218, Upper Chamber at 308, dashes at 428, Set at 493, dashes at 528,
                        // Lower Chamber at 623 and dashes at 718.
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 75;

                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 65;
                        text = "Set";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 25;

                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 35;
                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1 , 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 45;

                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 95;

                        if (EquipmentType.Contains("DC"))
                            text = "Lower Chamber";
                        else
                            text = "Humidity (%RH)";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1 , 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 75;

                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 95;
                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1 , 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // With two banners already across the line, the PS block starts only 60
                        // points on here.
                        if (EquipmentType.Contains("PS"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 60;
                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1 , 12);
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
                            headerPdfCB.SetFontAndSize(bfFonts1 , 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 25;
                            text = " Watt Hrs/Sq Mtr ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1 , 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }

                        // Likewise, the CO block starts 70 points on here instead of 285.
                        if (EquipmentType.Contains("CO") )
                        {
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
                            text = "";
                            if (intCO2HidePanel == 1)
                                text = "- - ";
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

                    //.......................Third Line.........................
                    currentLine_X_Size = 0;
                    // The title line is 235 points below the top, 20 under the band line.
                    currentLine_Y_Size = document.PageSize.GetTop(30+205);
                    // Rec. No sits at LeftMargin + 4, the date format title 35 points on, and
                    // HH:MM 60 points further.
                    currentLine_X_Size = document.LeftMargin + 4;
                    text = "Rec. No";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1 , 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = currentLine_X_Size + 35;

                    text = "dd-MM-yyyy";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = currentLine_X_Size + 60;

                    // HH:MM is drawn at size 9, the record number and date title at 10.
                    text = "HH:MM";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 9);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH") || EquipmentType.Contains("PS"))
                        currentLine_X_Size = currentLine_X_Size + 55;
                    else
                        currentLine_X_Size = currentLine_X_Size + 45;

                    // The first group title depends on the parameter type. It is "Temp" for "0"
                    // and "2", also "Temp" for DC equipment, and " RH " for the rest.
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
                    // The first channel title sits 45 points past the group title for PS, CO or SH
                    // types, and 25 for the rest.
                    if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH") || EquipmentType.Contains("PS"))
                        currentLine_X_Size = currentLine_X_Size + 45;
                    else
                        currentLine_X_Size = currentLine_X_Size + 25;

                    // ParameterNo sets how many SensorTypeN columns are read from the first row.
                    int parameterNo = 0;
                    //adding try catch becoz error in data record and taken as 0 and not going through forloop
                    try
                    {
                        // ParameterNo is read from the first row of the first table. Any failure
                        // here is caught and the count falls back to 0. That covers an empty
                        // table, a value that will not convert, and a missing column.
                        parameterNo = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
                    }
                    catch(System.Exception)
                    {
                        parameterNo = 0;
                    }
                    //adding code to show amount of Temp and Humisensors
                    int tempsensors = 0;
                    // Example: ParameterNo 4 with SensorType1 to SensorType4 as T, T, H, H gives 2
                    // temperature and 2 humidity sensors. Each group then gets Ch-1 and Ch-2.
                    int humiditysensors = 0;
                    // With no rows, both sensor counts stay 0, so no "Ch-n" titles are drawn and
                    // only the blank padding steps move x.
                    if (myDataset.Tables[0].Rows.Count > 0)
                    {
                        // This loop reads the columns SensorType1 up to SensorType{parameterNo}. A
                        // parameterNo above the number of SensorType columns in the row makes the
                        // column lookup throw, and this loop has no try/catch around it.
                        for (int i = 0; i < parameterNo; i++)
                        {

                            // Only the exact strings "T" and "H" are counted. Any other sensor
                            // type code adds to neither column group.
                            if (myDataset.Tables[0].Rows[0]["SensorType" + (i + 1).ToString()].ToString() == "T")
                            {
                                tempsensors = tempsensors + 1;
                            }

                            // Each column is tested for both codes separately, and a value can
                            // match only one of them.
                            if (myDataset.Tables[0].Rows[0]["SensorType" + (i + 1).ToString()].ToString() == "H")
                            {
                                humiditysensors = humiditysensors + 1;
                            }
                        }
                    }
                    //adding code to show amount of Temp and Humisensors
                    int Loop_Counter = 0;
                    int Loop_Counter_Ref = 0;
                    // Loop_Counter_Ref is the number of channel slots each group reserves. It is 5
                    // for PS/CO/SH types and 11 for the rest.
                    if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                        Loop_Counter_Ref = 5;
                    else
                        Loop_Counter_Ref = 11;

                    // Channel titles are numbered from 1 within each group, one for each counted
                    // sensor, and are spaced by the fixed step for the type.
                    for (int i = 1; i <= tempsensors; i++)
                    {
                        text = "Ch-" + i.ToString();
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        // The width of each channel column depends on the equipment type: 41
                        // points for PS/CO/SH and 28 for the others. The padding loop below has to
                        // use the same widths, or the columns will drift.
                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                            currentLine_X_Size = currentLine_X_Size + 41;
                        else
                            currentLine_X_Size = currentLine_X_Size + 28;
                        // Loop_Counter ends equal to tempsensors, and the padding continues from
                        // there.
                        Loop_Counter = Loop_Counter + 1;
                    }

                    // Unused slots are filled with empty text so that x moves on as if every slot
                    // held a title. This keeps the next column group at a fixed place whatever the
                    // sensor count. For example, with 3 temperature sensors on a non-PS type and
                    // Loop_Counter_Ref 11, the padding runs i = 4..10, which is 7 more steps of
                    // 28. The padding starts at Loop_Counter+1 with a strict < test, so the total
                    // is Loop_Counter_Ref - 1 steps (10 here), not Loop_Counter_Ref.
                    if (Loop_Counter < Loop_Counter_Ref)
                    {
                        // When the sensor count is already at or above Loop_Counter_Ref, no
                        // padding is added. The titles then keep moving right and can run into the
                        // next group.
                        for (int i = Loop_Counter+1; i < Loop_Counter_Ref; i++)
                        {
                            // The padding draws an empty string, so only its x steps have any
                            // effect.
                            text = string.Empty;
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                                currentLine_X_Size = currentLine_X_Size + 41;
                            else
                                currentLine_X_Size = currentLine_X_Size + 28;
                        }
                    }
                    // The second channel group is added only when ParameterType is "2". With "0"
                    // or "1", a single group follows the date and time.
                    if (ParameterType == "2")
                    {
                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO"))//for only CO and PS Machine... "Temp" and "RH" word is setted closer because of 12 Parameter... and SH Parameter
                            currentLine_X_Size = currentLine_X_Size + 10;
                        else
                            currentLine_X_Size = currentLine_X_Size + 5;

                        // For ParameterType "2", the second group is titled "Temp" on DC
                        // equipment, because both DC groups are temperatures, and " RH " on all
                        // other types.
                        if (EquipmentType.Contains("DC"))
                            text = "Temp";
                        else
                            text = " RH ";
                        // The second group title is drawn at size 9, like the first.
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // The step from the group title to the first channel is 45 for PS or CO,
                        // 26 for DC, and 25 for the rest.
                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO"))
                            currentLine_X_Size = currentLine_X_Size + 45;
                        else if (EquipmentType.Contains("DC"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 26;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 25;

                        // The humidity group has its own counter but the same Loop_Counter_Ref, so
                        // both groups reserve the same number of slots. For "DC" with 2 humidity
                        // sensors: two 28-point title steps, then padding for i = 3 to 10, eight
                        // more steps.
                        int Loop_Counter1 = 0;
                        for (int i = 1; i <= humiditysensors; i++)
                        {
                            text = "Ch-" + i.ToString();
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            // This width test leaves out SH, so an SH type gets 28-point humidity
                            // channel steps here. Its padding loop below still uses 41.
                            if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO"))
                                currentLine_X_Size = currentLine_X_Size + 41;
                            else
                                currentLine_X_Size = currentLine_X_Size + 28;
                            Loop_Counter1 = Loop_Counter1 + 1;
                        }
                        if (Loop_Counter1 < Loop_Counter_Ref)
                        {
                            for (int i = Loop_Counter1 + 1; i < Loop_Counter_Ref; i++)
                            {
                                text = string.Empty;
                                headerPdfCB.BeginText();
                                headerPdfCB.SetFontAndSize(bfFonts1, 10);
                                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                                headerPdfCB.ShowText(text);
                                headerPdfCB.EndText();
                                if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                                    currentLine_X_Size = currentLine_X_Size + 41;
                                else
                                    currentLine_X_Size = currentLine_X_Size + 28;
                            }
                        }
                    }
                    if (EquipmentType.Contains("PS"))
                    {
                        // When there is no second group (ParameterType is not "2"), an extra 220
                        // points is added. This puts the extra columns where they would sit if a
                        // second group were present.
                        if (ParameterType != "2")
                            currentLine_X_Size = currentLine_X_Size + 220;
                        // Set Lux, Lux, Set UV and UV follow at 55, 40 and 50-point steps. There
                        // is no step after UV.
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

                    if (EquipmentType.Contains("CO"))
                    {
                        // The CO2 and O2 titles follow the same pattern: 220 points skipped when
                        // there is no second group, then steps of 55, 40 and 50.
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

                        // text is reset so the O2 titles stay blank unless intCO2HidePanel is 1.
                        // Their steps are still taken.
                        text = "";
                        if (intCO2HidePanel == 1)
                            text = "Set O2";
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
                    // The test here is for "SHC", so an SH type without the C gets the RPM dashes
                    // on the band line but no RPM column titles.
                    if (EquipmentType.Contains("SHC"))
                    {
                        if (ParameterType != "2")
                            currentLine_X_Size = currentLine_X_Size + 220;
                        // Set RPM, RPM, Set Time and Elapsed Time follow at 50, 40 and 40-point
                        // steps, with Elapsed Time drawn at size 9.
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
                        currentLine_X_Size = currentLine_X_Size + 40;

                        text = "Set Time";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 40;

                        text = "Elapsed Time";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }

                    // TC and LO types get two HH : MM titles, with the second pair starting 100
                    // points after the first MM. There is no 220-point skip here, so they start 75
                    // points past wherever the channel groups ended.
                    if (EquipmentType.Contains("TC") || EquipmentType.Contains("LO"))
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
                    // VO titles start where the channel groups ended, with no added step or skip,
                    // and go on in 85-point steps.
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
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = currentLine_X_Size + 85;
                    }
                    #endregion
                }

                // The printed-by block is placed relative to document.Right. A narrower page moves
                // it left and can make it overlap the page number.
                currentLine_X_Size = document.Right - 445;
                // GetBottom(BottomMargin) is BottomMargin above the page's lower edge. With a
                // 36-point bottom margin this baseline is at 36 - 27 = 9.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin)-27;
                string applicationSetup = string.Empty;
                // The setup value is fetched on every page. Only "0" shows the "Printed By - "
                // label. Any other value leaves the label empty, but the printer name is still
                // drawn.
                applicationSetup = myGF.GetApplicationSetupDetails();
                // GetApplicationSetupDetails reads ReportDisplayDateTime from the first row of
                // App_ApplicationSetup_List through a new CALVIVIO_DataLayer. Each page therefore
                // costs one database round trip against the session's database. With no row the
                // value is "", which takes the else branch.
                if (applicationSetup == "0")
                {
                    text = "Printed By - ";
                }
                else
                {
                    text = "";
                }
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                // The label is measured at intFontSize but drawn at intFontSize + 2. The printer
                // name then starts 10 points past that width, which is Right - 435 when the label
                // is empty.
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);


                currentLine_X_Size = currentLine_X_Size +10;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin)-27;
                // printedBy is drawn whatever the setup value is.
                text = printedBy;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize + 2));

                // The software version starts 60 points left of the right edge. A longer string
                // can run past the margin.
                currentLine_X_Size = document.Right-60;
                // This is the same baseline as the printed-by text and the page number:
                // BottomMargin - 27.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin)-27;
                text = softwareVersion;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize + 2));

                // The footer note sits at the left margin on a baseline 12 points above the
                // printed-by line. With a 36-point bottom margin that is y = 21.
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin)-15;
                text = footerNote;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize + 2));

                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(.5f);
                // The footer rule sits 5 points above the bottom margin line. The footer text
                // lines are 15 and 27 points below the margin line.
                headerPdfCB.MoveTo(document.LeftMargin,document.PageSize.GetBottom( document.BottomMargin - 5));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin - 5));
                headerPdfCB.Stroke();

                // The header template is stamped on every page at the top margin, so anything
                // drawn into it once shows on all pages.
                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));

                //Printing footer
                currentLine_X_Size = document.LeftMargin;
                // The page number starts at the left margin on the same BottomMargin - 27 baseline
                // as the printed-by text and the version.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin)-27;
                // The page number comes from writer.PageNumber, which counts from 1 for the page
                // being closed.
                text = "Page " + writer.PageNumber + " of ";
                // The page number is drawn into footerPdfcb; everything above went into
                // headerPdfCB.
                footerPdfcb.BeginText();
                footerPdfcb.SetFontAndSize(bfFonts, (intFontSize + 2));
                footerPdfcb.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerPdfcb.ShowText(text);
                footerPdfcb.EndText();
                currentLine_X_Size = currentLine_X_Size +  bfFonts.GetWidthPoint(text, intFontSize);
                // The x position after "Page N of " is kept so the page total written later lines
                // up with this page's text.
                pageNo_X_Size = currentLine_X_Size;

                // The total page count is not known while pages are still being written, so the
                // footer template is placed just after the "Page N of " text and is filled in
                // later. The x offset adds 8 points to the width measured at intFontSize, but the
                // text is drawn at intFontSize + 2, so the gap depends on both numbers.
                footerPdfcb.AddTemplate(footerTemplate, document.LeftMargin + 8 + bfFonts.GetWidthPoint(text, intFontSize), document.PageSize.GetBottom(document.BottomMargin)-27);
            }
        }

        #endregion
    }
}
