/*
 * Draws the fixed frame of every page of the approved data-log PDF after iTextSharp finishes that
 * page: a company header with logo, the filter, record, equipment and alarm-limit rows, two rows
 * of column captions, and a footer. The helper is an iTextSharp PdfPageEventHelper nested in the
 * report page. It reads its report settings from public fields (company name, equipment type,
 * parameter type, limits, dataset and so on), so those must be filled before the first page ends.
 * Every step shares one cursor in currentLine_X_Size and currentLine_Y_Size and the scratch string
 * text, each overwriting what the last left. Which limit rows and caption groups appear depends on
 * ParameterType, substring tests on EquipmentType, Version, intCO2HidePanel and the sensor types
 * in the first dataset row. The total after "Page N of " is the shared footerTemplate, which
 * OnCloseDocument fills with the final count once the document closes.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Data.OleDb;
using iTextSharp.text;
using iTextSharp.text.pdf;





namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewApprovedDataLogPdfReport : System.Web.UI.Page
    {
        public partial class UserAuditTrailEventHelper : PdfPageEventHelper
        {
            /// <summary>
            /// Runs once per finished page and draws the whole page frame on headerPdfCB and
            /// footerPdfcb: company header, logo, filter and record ranges, alarm limits, column
            /// headings and footer. Every position is an absolute coordinate in points from the
            /// page's lower-left corner, so the layout depends only on page size and margins, not
            /// on the body content.
            /// </summary>
            public override void OnEndPage(PdfWriter writer, Document document)
            {
                // A GeneralFunction instance is created on every page, though this method uses it
                // only once, in the footer, to read the setup value that decides whether the
                // printer name gets a "Printed By - " label.
                GeneralFunction objGeneral = new GeneralFunction();
                // The inherited handler runs before any drawing, so everything below is added
                // after whatever the base class does for the page.
                base.OnEndPage(writer, document);
                // The text field is scratch space shared by every drawing step: each step assigns
                // it, draws it and sometimes measures it, so after this method it simply holds the
                // last string handled.
                text = companyName;
                // PDF text operators are only valid inside a BeginText/EndText pair, which is why
                // each string in this method opens and closes its own block on the content byte
                // canvas.
                headerPdfCB.BeginText();
                // Centres the company name: x = (page width - text width) / 2. For example, a
                // 595-point-wide page and a 195-point-wide name give x = 200. The width must be
                // measured with the same font and size that SetFontAndSize uses below, or the name
                // drifts off centre.
                currentLine_X_Size = ((document.PageSize.Width) - bfFonts1.GetWidthPoint(text, (intFontSize + 3))) / 2;
                // GetTop(n) is n points below the top edge of the page, so larger numbers move
                // lines further down. The header rows step down at 40, 55, 70, 85, 105, 125, 145,
                // 165, 185 and 195.
                currentLine_Y_Size = document.PageSize.GetTop(40);
                // The company name is the only header text drawn at intFontSize + 3. It uses
                // bfFonts1, the font used for all labels, and the centring above measured it at
                // this same font and size.
                headerPdfCB.SetFontAndSize(bfFonts1, (intFontSize + 3));
                // SetTextMatrix places the start of the baseline at the computed X and Y in page
                // points, and ShowText then draws rightward from that point.
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);

                // The logo is reloaded from disk on every page. MapPath turns the site-relative
                // logoURL into a server file path, so logoURL must be relative to the web
                // application.
                imghead = iTextSharp.text.Image.GetInstance(System.Web.HttpContext.Current.Server.MapPath(logoURL));
                // Right-aligns the logo against the right margin, with its bottom edge 69 points
                // below the top. That is just above the rule at 70.
                imghead.SetAbsolutePosition(document.PageSize.Width - imghead.Width - document.RightMargin, document.PageSize.GetTop(69));
                // The text block is closed before the logo is added, because an image is a
                // graphics operation that is drawn outside a PDF text object.
                headerPdfCB.EndText();
                // AddImage uses the absolute position already set on imghead. The logo's own width
                // decides how far left of the right margin it begins, so a wider image file starts
                // further left.
                headerPdfCB.AddImage(imghead);

                currentLine_X_Size = currentLine_X_Size + (bfFonts).GetWidthPoint(text, (intFontSize + 2));

                // The header note is centred the same way as the company name, but measured at
                // intFontSize + 1 to match the size it is drawn at.
                currentLine_X_Size = ((document.PageSize.Width) - bfFonts.GetWidthPoint(headerNote, ((intFontSize + 1)))) / 2;
                // The header note baseline is 15 points below the company name's baseline at 40.
                currentLine_Y_Size = document.PageSize.GetTop(55);
                text = headerNote;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 1));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                // Draw a line on the top
                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                // Black and half a point are set again before each rule in this method, so no rule
                // depends on stroke state left by earlier drawing.
                headerPdfCB.SetLineWidth(0.5f);
                // The top rule runs from the left margin to 4 points past the right margin, 70
                // points below the top edge. It separates the company block from the report
                // details.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(70));
                // Stroke paints the MoveTo/LineTo path. Without it the path is built but nothing
                // appears on the page.
                headerPdfCB.Stroke();

                currentLine_X_Size = document.LeftMargin;
                // The report title baseline is 15 points under the top rule at 70.
                currentLine_Y_Size = document.PageSize.GetTop(85);
                text = reportType;
                headerPdfCB.BeginText();
                // The title uses bfFonts, the value font, at intFontSize + 2. That size is shared
                // by every labelled row below.
                headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                
                // Starts the "Filter From / Filter To" row. The labels use bfFonts1 and the values
                // use bfFonts. The second pair starts at a fixed left margin + 240 so both pairs
                // line up with the rows below.
                currentLine_X_Size = 0;
                // The filter row is 20 points below the report title, and the records, equipment
                // and limit rows continue in 20-point steps down to 185.
                currentLine_Y_Size = document.PageSize.GetTop(105);
                
                currentLine_X_Size = document.LeftMargin;
                 // The trailing spaces are part of the measured string, so they widen the space
                 // before the colon as well as the label itself.
                 text = "Filter From         ";
                headerPdfCB.BeginText();
                // Header labels are drawn in bfFonts1 and values in bfFonts, both at intFontSize +
                // 2, throughout these rows.
                headerPdfCB.SetFontAndSize(bfFonts1, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                // The label width is measured at intFontSize, two points smaller than the size it
                // is drawn at, so the measured width is shorter than the drawn one. The fixed gap
                // added next has to cover that difference.
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                
                // The value follows the label width plus a fixed 25-point gap. A longer label or a
                // larger font needs a new gap, or the colon will overlap the label.
                currentLine_X_Size = currentLine_X_Size + 25;

                 headerPdfCB.BeginText();
                // The value carries its own ": " prefix, so the colon is placed with the value
                // rather than at the end of the label.
                text = ": "+ filterFrom;
                headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                // The next assignment moves X to the fixed second column, so a long filterFrom
                // does not push Filter To to the right.
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                // Left margin + 240 is the second column for every header row (Filter To, Records
                // To, Low Alarm), so keep these values equal.
                currentLine_X_Size = document.LeftMargin + 240;
                headerPdfCB.BeginText();
                // "Filter To" has three trailing spaces, and they count towards the width measured
                // before the 38-point gap.
                text = "Filter To   ";
                headerPdfCB.SetFontAndSize(bfFonts1, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                
                // The gap here is 38 rather than 25. The colon lands at left margin + 240 + width
                // of "Filter To   " at intFontSize + 38, so changing either number moves where
                // filterTo appears.
                currentLine_X_Size = currentLine_X_Size + 38;
                headerPdfCB.BeginText();
                text = ": "+ filterTo;
                headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);



                 currentLine_X_Size = document.LeftMargin ;
                 currentLine_Y_Size = document.PageSize.GetTop(85);
                 text = reportType;
                 headerPdfCB.BeginText();
                 headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                 headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                 headerPdfCB.ShowText(text);
                 headerPdfCB.EndText();
                 currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize+ 2));

                 currentLine_X_Size = 0;
                // Records row, 20 points below the filter row.
                currentLine_Y_Size = document.PageSize.GetTop(125);

                currentLine_X_Size = document.LeftMargin;
                // "Records From" is padded with spaces like "Filter From", but here the width is
                // measured at intFontSize + 2, the drawn size, so only a 10-point gap follows.
                text = "Records From     ";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, (intFontSize + 2));
                // The text matrix uses document.LeftMargin directly, which is the same value X was
                // just set to.
                headerPdfCB.SetTextMatrix(document.LeftMargin, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                // X restarts from the left margin plus the label width at the drawn size. For
                // example, a label 70 points wide leaves X at left margin + 70, and the 10-point
                // gap below puts the colon at left margin + 80.
                currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, (intFontSize + 2));


                currentLine_X_Size = currentLine_X_Size+10;
                // recordsFrom is printed as given, and this row does no formatting or range check
                // on it.
                text = ": " + recordsFrom;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize + 2));

                 // Records To sits in the shared second column at left margin + 240, directly
                 // under Filter To.
                 currentLine_X_Size = document.LeftMargin + 240;
                 // Unlike "Filter To", this label has no trailing spaces and is measured at its
                 // drawn size before the 25-point gap.
                 text = "Records To";
                 headerPdfCB.BeginText();
                 headerPdfCB.SetFontAndSize(bfFonts1, (intFontSize + 2));
                 headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                 headerPdfCB.ShowText(text);
                 headerPdfCB.EndText();
                 currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize + 2));

                   
                currentLine_X_Size = currentLine_X_Size + 25;
                text = ": " + recordsTo;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize + 2));
                


                currentLine_X_Size = 0;
                // Equipment name row. It is always drawn, whatever the parameter type.
                currentLine_Y_Size = document.PageSize.GetTop(145);

                // The equipment row is 20 points under the records row and 20 points above the
                // first limits row.
                currentLine_X_Size = document.LeftMargin;
                text = "Equipment Name";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(document.LeftMargin, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                // As in the records row, the width is measured at the drawn size and a 10-point
                // gap follows, so the colon follows the label's real width.
                currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, (intFontSize + 2));

                  currentLine_X_Size = currentLine_X_Size + 10;
                // EquipmentName is the only value on this row, and nothing is drawn in the second
                // column here.
                text = ": "+ EquipmentName;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize + 2));


                // A ParameterType of "0" or "2" prints the first limits row, and "1" skips it. For
                // "DC" equipment the row is labelled as a chamber instead of a temperature.
                if (ParameterType == "0" || ParameterType == "2")
                {
                currentLine_X_Size = 0;
                // The first limits row is 20 points below the equipment row.
                currentLine_Y_Size = document.PageSize.GetTop(165);

                currentLine_X_Size = document.LeftMargin;
                // Contains matches substrings, so any EquipmentType with "DC" anywhere in it gets
                // the chamber labels.
                if (EquipmentType.Contains("DC"))
                { text = "Upper Chamber";}
                else
                { text = "Temperature (ºC)";}
                
                headerPdfCB.BeginText();
                // The row label's width does not affect the Low Alarm column, which starts at a
                // fixed offset from the margin.
                headerPdfCB.SetFontAndSize(bfFonts1, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(document.LeftMargin, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, (intFontSize + 2));

                // Low Alarm shares the left margin + 240 column with Filter To and Records To, so
                // a row label such as "Temperature (ºC)" has to stay narrower than 240 points to
                // stay clear of it.
                currentLine_X_Size = document.LeftMargin + 240;
                text = "Low Alarm";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize + 2));

                  currentLine_X_Size = currentLine_X_Size +10;
                // For DC types the row is labelled "Upper Chamber", but the value still comes from
                // TemperatureLowAlarm. Only the label changes with EquipmentType.
                text = ": "+ TemperatureLowAlarm; 
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                // X now sits just after the low-alarm value. The High Alarm step builds on this
                // position when the Version test below fails.
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize + 2));
                // Alert limits are shown only when Version parses to an integer above 400.
                // Convert.ToInt32 throws on a non-numeric string and returns 0 for null, so a null
                // Version hides the alerts.
                if (Convert.ToInt32(Version) > 400)
                {
                    // The alert label and value sit at fixed offsets of 350 and 405 from the left
                    // margin, regardless of how wide the alarm value is.
                    currentLine_X_Size = document.LeftMargin + 350;
                    text = "Low Alert";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, (intFontSize + 2));
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    // The Low Alert value starts 55 points after its label, so the label, drawn at
                    // intFontSize + 2, has to fit in those 55 points.
                    currentLine_X_Size = document.LeftMargin + 405;
                    text = ": " + TemperatureLowAlert;
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    
                }

                // High Alarm is placed 100 points after whatever X the previous branch left. With
                // alerts, that is left margin + 405. Without them, it is just past the low-alarm
                // value. So the column moves with the Version check.
                currentLine_X_Size = currentLine_X_Size + 100;
                // With alerts shown, X was left at left margin + 405 by the Low Alert value, so
                // High Alarm starts at left margin + 505. Without alerts, and with ": " +
                // TemperatureLowAlarm 50 points wide, it starts at left margin + 240 + width of
                // "Low Alarm" + 10 + 50 + 100.
                text = "High Alarm";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize + 2));

                  // The high-alarm value follows the label's drawn width plus 10 points, the same
                  // rule as the low-alarm value.
                  currentLine_X_Size = currentLine_X_Size +10;
                text = ": "+TemperatureHighAlarm;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                // The Version test is repeated for the high alert pair and parses the same string
                // again, so both alert pairs appear or neither does.
                if (Convert.ToInt32(Version) > 400)
                {
                    // X was not advanced past the high-alarm value, so the High Alert label begins
                    // 50 points after the start of ": " + TemperatureHighAlarm, not after its end.
                    currentLine_X_Size = currentLine_X_Size + 50;
                    text = "High Alert";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, (intFontSize + 2));
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    // The high alert value follows its label's drawn width plus 10 points. It is
                    // the only alert value placed by text width rather than at a fixed offset.
                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize + 2));
                    currentLine_X_Size = currentLine_X_Size + 10;
                    text = ": " + TemperatureHighAlert;
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                }
               
                }

                // Runs even when the limits row was skipped. In that case it only advances X by
                // the width of the equipment name text, and X is reset before its next use.
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize + 2));

                // The second limits row is only for PSH, CO2, HC and DC equipment with
                // ParameterType "1" or "2". These are exact matches, unlike the Contains tests
                // used elsewhere.
                if ((EquipmentType == "PSH" || EquipmentType == "CO2" || EquipmentType == "HC" || EquipmentType == "DC")  &&  (ParameterType == "1" || ParameterType == "2"))
                {
                    //Humdity
                    currentLine_X_Size = 0;
                    // The second limits row sits at 185 whether or not the first row was drawn.
                    // For ParameterType "1" the space at 165 is left empty.
                    currentLine_Y_Size = document.PageSize.GetTop(185);

                    currentLine_X_Size = document.LeftMargin;
                    // The outer condition allows only the exact types PSH, CO2, HC and DC, so
                    // within it this Contains test is true only for "DC" itself.
                    if (EquipmentType.Contains("DC"))
                    { text = "Lower Chamber"; }
                    else
                    { text = "Humidity (%RH)"; }
                     
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, (intFontSize + 2));
                    headerPdfCB.SetTextMatrix(document.LeftMargin, (currentLine_Y_Size));
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize);

                    currentLine_X_Size = document.LeftMargin + 240;
                    text = "Low Alarm   ";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, (intFontSize + 2));
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    // The padded label is measured at intFontSize, so the value starts at left
                    // margin + 240 + that width + 10.
                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                    currentLine_X_Size = currentLine_X_Size + 10;
                    // Humidity values come from HumidityLowAlarm and HumidityHighAlarm even for
                    // DC, where the label reads Lower Chamber.
                    text = ": " + HumidityLowAlarm;
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    // X is advanced past the humidity low-alarm value, measured at intFontSize
                    // rather than the drawn size. Without alerts, High Alarm starts 105 points
                    // after this point.
                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);
                    if (Convert.ToInt32(Version) > 400)
                    {
                        // The humidity alert pair uses the same fixed 350 and 405 offsets as the
                        // temperature row, so the alert labels of both rows line up.
                        currentLine_X_Size = document.LeftMargin + 350;
                        text = "Low Alert";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, (intFontSize + 2));
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        currentLine_X_Size = document.LeftMargin + 405;
                        text = ": " + HumidityLowAlert;
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }

                    // Uses a 105-point step rather than the 100 of the first row, so the high
                    // alarm columns of the two rows do not share one X.
                    currentLine_X_Size = currentLine_X_Size + 105;
                    // Here the label width is measured at intFontSize, while the first row
                    // measured it at the drawn size. The gap that follows is 21 points, not the
                    // first row's 10.
                    text = "High Alarm";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, (intFontSize + 2));
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                    currentLine_X_Size = currentLine_X_Size + 21;
                    text = ": "+HumidityHighAlarm;
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                    // As in the first row, Version is parsed once for the low alert and again here
                    // for the high alert.
                    if (Convert.ToInt32(Version) > 400)
                    {
                        // As in the first row, the High Alert label starts 50 points after the
                        // start of the high-alarm value, since X was not moved past that value.
                        currentLine_X_Size = currentLine_X_Size + 50;
                        text = "High Alert";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, (intFontSize + 2));
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        // This advance is measured at the drawn size, intFontSize + 2, and then 10
                        // points are added before the value.
                        currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize+2);
                        currentLine_X_Size = currentLine_X_Size + 10;
                        text = ": " + HumidityHighAlert;
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }
                   
                }


                // The second rule, 195 points below the top, closes the header block. The column
                // headings below it appear only on later pages.
                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // The closing rule spans the same width as the top rule and sits outside both
                // limit-row conditions, so it is drawn on every page whatever rows appeared.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(195));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(195));
                headerPdfCB.Stroke();


                // printerName is declared here but assigned only in the footer, after the column
                // headings, from the application setup value.
                string printerName;
                // Column headings are drawn only on pages numbered above HeaderStartFrom. Earlier
                // pages get the company header and footer but no table headings.
                if (writer.PageNumber > HeaderStartFrom)
                {

                    currentLine_X_Size = 0;
                    // First heading row (group captions), 215 points below the top. The second row
                    // at 235 holds the per-column captions.
                    currentLine_Y_Size = document.PageSize.GetTop(215);

                    
                    // With HeaderStartFrom left at its default of 2, pages 1 and 2 skip this block
                    // and page 3 is the first with headings. The Date caption sits 52 points right
                    // of the left margin.
                    currentLine_X_Size = document.LeftMargin + 52;
                    text = "Date";
                    headerPdfCB.BeginText();
                    // Column captions use fixed font sizes of 9, 10, 11 and 12 instead of
                    // intFontSize. Changing intFontSize resizes the header rows and footer but not
                    // these captions.
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();


                    // Time sits 50 points after Date, and both captions are placed the same way
                    // for every equipment type.
                    currentLine_X_Size = currentLine_X_Size + 50;
                    text = "Time";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    // Equipment types containing PSH, CO or SH use the wider 55/25 spacing, and
                    // all others use 45/35. The same grouping has to be repeated wherever X is
                    // advanced, or the captions stop matching the data columns.
                    if ((EquipmentType.Contains("PSH") || EquipmentType.Contains("CO")) || EquipmentType.Contains("SH"))
                    {
                        // With the wide grouping, "Set" starts 55 points after Time, and otherwise
                        // 45. With Date at left margin + 52, Time is at + 102 and Set is at + 157
                        // or + 147.
                        currentLine_X_Size = currentLine_X_Size + 55;
                    }
                    else
                        currentLine_X_Size = currentLine_X_Size + 45;

                    text = "Set";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    if ((EquipmentType.Contains("PSH") || EquipmentType.Contains("CO")) || EquipmentType.Contains("SH"))
                    {
                        // After "Set", wide types advance 25 and the others 35. The first bracket
                        // therefore starts at left margin + 182 either way (157 + 25 or 147 + 35).
                        currentLine_X_Size = currentLine_X_Size + 25;
                    }
                    else
                        currentLine_X_Size = currentLine_X_Size + 35;

                    
                    // ParameterType "0" shows a temperature group only, "1" a humidity group only,
                    // and anything else both. The dashed strings act as bracket lines around each
                    // group caption.
                    if (ParameterType == "0")
                    {
                        // The dash strings are drawn at size 12, larger than the size-10 captions
                        // they bracket.
                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // This test uses "PS" where the earlier one used "PSH", so any type
                        // containing PS takes the narrow spacing here.
                        if ((EquipmentType.Contains("PS") || EquipmentType.Contains("CO")) || EquipmentType.Contains("SH"))
                        {
                            // With X at left margin + 182 from the "Set" step, the caption lands
                            // at + 227 for PS, CO or SH types and at + 272 for the rest.
                            currentLine_X_Size = currentLine_X_Size + 45;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 90;

                        // The group caption matches the label used in the limits rows: "Upper
                        // Chamber" for DC types, "Temperature (ºC)" otherwise.
                        if (EquipmentType.Contains("DC"))
                        { text = "Upper Chamber"; }
                        else
                        { text = "Temperature (ºC)"; }
                        

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        if ((EquipmentType.Contains("PS") || EquipmentType.Contains("CO")) || EquipmentType.Contains("SH"))
                        {
                            // The closing dashes start 75 points after the caption for narrow
                            // spacing and 120 otherwise. With the numbers above, they fall at left
                            // margin + 302 or + 392.
                            currentLine_X_Size = currentLine_X_Size + 75;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 120;

                        text = " - - - - - -";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // Contains("PS") also matches "PSH", and Contains("SH") below matches
                        // "PSH" too. A PSH type can therefore draw both the light-group and the
                        // RPM-group captions on this row.
                        if (EquipmentType.Contains("PS"))
                        {
                            // The 280-point jump skips over the temperature channel columns so the
                            // light-totals caption sits above the Lux and UV columns.
                            currentLine_X_Size = currentLine_X_Size + 280;

                            // These dashes open the light-totals group. Its captions are size-10
                            // text between size-12 dash runs, like the temperature group.
                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            // KLuxHrs starts 25 points after the opening dashes, and the next dash
                            // run starts 45 points after that.
                            currentLine_X_Size = currentLine_X_Size + 25;
                            text = "KLuxHrs";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 45;
                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 25;
                            // The spaces around " Watt Hrs/Sq Mtr " are part of the drawn string,
                            // so its visible start is shifted right by one space width.
                            text = " Watt Hrs/Sq Mtr ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            
                        }

                        

                        // Types containing TC or LO get Soak Time and Elapsed Time captions, which
                        // line up with the HH:MM pairs on the next row.
                        if (EquipmentType.Contains("TC") || EquipmentType.Contains("LO"))
                        {
                            // The soak and elapsed captions start 95 points after the previous
                            // group's end. The steps of 35, 55, 25, 35 and 75 below place two
                            // captions, each framed by dash runs.
                            currentLine_X_Size = currentLine_X_Size + 95;
                            text = "   - - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 35;
                            text = "Soak Time";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();



                            currentLine_X_Size = currentLine_X_Size + 55;
                            text = " - - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            // Two dash runs sit 25 points apart: the first closes the Soak Time
                            // bracket and the second opens the Elapsed Time bracket.
                            currentLine_X_Size = currentLine_X_Size + 25;
                            text = " - - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 35;
                            text = "Elapsed Time";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 75;
                            text = "- - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }

                        if (EquipmentType.Contains("VO"))
                        {
                            // VO captions are plain text without dash brackets. The first starts
                            // 55 points after the closing temperature dashes, and each of the
                            // others is 85 points after the one before.
                            currentLine_X_Size = currentLine_X_Size + 55;
                            text = "Set Mm/Hg";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();


                            currentLine_X_Size = currentLine_X_Size + 85;
                            text = "Actual Mm/Hg";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();


                            currentLine_X_Size = currentLine_X_Size + 85;
                            text = "Soak Time";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 85;
                            text = "Elapsed Time";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 85;
                        }

                        // CO2 equipment: the caption spans CO2, and optionally oxygen. Text is
                        // blanked first because the three oxygen pieces only overwrite it when
                        // intCO2HidePanel is 1. Otherwise all three draw the empty string and only
                        // advance X.
                        if (EquipmentType.Contains("CO"))
                        {
                            // The CO2 group starts 285 points after the closing temperature dashes
                            // and spans the width of the channel columns on the row below.
                            currentLine_X_Size = currentLine_X_Size + 285;
                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 20;
                            // The caption's surrounding spaces widen the bracket, since the
                            // following dashes are placed at fixed offsets, not by the caption's
                            // width.
                            text = " CO2 ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 30;
                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 45;
                            text = "";
                            // Any value of intCO2HidePanel other than 1 hides the oxygen caption,
                            // including 0.
                            if (intCO2HidePanel == 1) text = "- - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 10;
                            if (intCO2HidePanel == 1) text = " OXYGEN ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 45;
                            if (intCO2HidePanel == 1) text = " - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            // The 70-point advance leaves X past the CO2 and oxygen bracket, and
                            // any later group on this row, such as SH, starts from there.
                            currentLine_X_Size = currentLine_X_Size + 70;
                        }
                        if (EquipmentType.Contains("SH"))
                        {
                            // For a type matching both PS and SH, such as PSH, this 290-point gap
                            // is added after the light-totals captions rather than after the
                            // temperature dashes, since the PS block has already moved X.
                            currentLine_X_Size = currentLine_X_Size + 290;
                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 20;
                            text = " RPM ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 30;
                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 35;
                            text = "- - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 10;
                            // The SH group also carries a " TIME(Min) " bracket, which opens 35
                            // points after the RPM bracket closes.
                            text = " TIME(Min) ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 45;
                            text = "    - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }
                    }
                    else if (ParameterType == "1")
                    {
                        
                        // X still holds the position after the "Set" step (left margin + 182 in
                        // the numbers above), so the humidity bracket starts where the temperature
                        // bracket does in the "0" branch.
                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // In the humidity-only branch, only PSH and CO get the narrow spacing. SH
                        // types use the wide 90/120 steps here.
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 45;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 90;

                        // DC types label this group "Lower Chamber", matching the second limits
                        // row. Other types read "Humidity (%RH)".
                        if (EquipmentType.Contains("DC"))
                        { text = "Lower Chamber"; }
                        else
                        { text = "Humidity (%RH)"; }
                        
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        if (EquipmentType.Contains("PSH") ||EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 75;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 120;

                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // The light-totals captions repeat the temperature-only layout: 280 points
                        // after the closing dashes, then steps of 25, 45 and 25.
                        if (EquipmentType.Contains("PS"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 280;

                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 25;
                            text = "KLuxHrs";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 45;
                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 25;
                            text = " Watt Hrs/Sq Mtr ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }



                        // The CO2 group repeats the temperature-only steps of 285, 20, 30, 45, 10,
                        // 45 and 70. This humidity-only branch draws no TC/LO, VO or SH caption
                        // groups.
                        if (EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 285;
                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 20;
                            text = " CO2 ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 30;
                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 45;
                            text = "";
                            if (intCO2HidePanel == 1) text = "- - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 10;
                            if (intCO2HidePanel == 1) text = " OXYGEN ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 45;
                            if (intCO2HidePanel == 1) text = " - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 70;
                        }
                    }
                    else
                    {
                        // Any ParameterType other than "0" or "1", such as "2", reaches this
                        // branch. It draws the temperature (or upper chamber) group first and then
                        // the humidity (or lower chamber) group.
                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            // Only PSH and CO types take the narrow 45/75 steps here, so a type
                            // containing PS or SH but not PSH uses 90/120.
                            currentLine_X_Size = currentLine_X_Size + 45;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 90;

                        if (EquipmentType.Contains("DC"))
                        { text = "Upper Chamber"; }
                        else
                        { text = "Temperature (ºC)"; }
                       
                        
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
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
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // In the combined branch, the "Set" caption is drawn between the
                        // temperature and humidity groups. Its spacing differs from the
                        // single-parameter branches, so those offsets cannot be shared.
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 75;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 65;


                        text = "Set";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                      if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            // In this branch the second "Set" lands at left margin + 377 for PSH
                            // or CO types and at + 457 otherwise. The humidity bracket follows 25
                            // or 35 points later, at + 402 or + 492.
                            currentLine_X_Size = currentLine_X_Size + 25;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 35;

                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            // The humidity caption steps here are 45 then 75 for narrow types and
                            // 95 then 95 for the rest, unlike the temperature group's 90 then 120.
                            currentLine_X_Size = currentLine_X_Size + 45;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 95;



                        if (EquipmentType.Contains("DC"))
                        { text = "Lower Chamber"; }
                        else
                        { text = "Humidity (%RH)"; }
                        

                        
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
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
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // This gap is only 60, not 280, because the humidity group has already
                        // consumed most of the width.
                        if (EquipmentType.Contains("PS"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 60;

                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 25;
                            text = "KLuxHrs";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 45;
                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 25;
                            text = " Watt Hrs/Sq Mtr ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }



                        // Likewise only 70 here, since both parameter groups precede the CO2
                        // caption.
                        if (EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size = currentLine_X_Size + 70;
                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 20;
                            text = " CO2 ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 30;
                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 45;
                            text = "";
                            if (intCO2HidePanel == 1) text = "- - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 10;
                            if (intCO2HidePanel == 1) text = " OXYGEN ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 45;
                            if (intCO2HidePanel == 1) text = " - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size = currentLine_X_Size + 70;
                        }
                    }




                    currentLine_X_Size = 0;
                    // Second heading row, 20 points under the first. X restarts at the left margin
                    // + 4.
                    currentLine_Y_Size = document.PageSize.GetTop(235);


                    // The record-number caption sits 4 points in from the left margin. The 35- and
                    // 60-point steps below bring X to left margin + 99 for HH:MM.
                    currentLine_X_Size = document.LeftMargin + 4;
                    text = "Rec. No";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();


                    currentLine_X_Size = currentLine_X_Size + 35;
                    // The date caption is the literal pattern text dd-MM-yyyy, not a formatted
                    // date.
                    text = "dd-MM-yyyy";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();


                    currentLine_X_Size = currentLine_X_Size + 60;
                    // HH:MM is drawn at size 9, one point smaller than the captions around it.
                    text = "HH:MM";

                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 9);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();


                    // The Temp/RH caption uses the same PS/CO/SH width grouping as the data rows.
                    if ((EquipmentType.Contains("PS") || EquipmentType.Contains("CO")) || EquipmentType.Contains("SH"))
                        currentLine_X_Size = currentLine_X_Size + 55;
                    else
                        currentLine_X_Size = currentLine_X_Size + 45;
                    
                    // Types "0" and "2" start with temperature, as does type "1" for DC equipment
                    // (upper/lower chamber). Only non-DC humidity-only reports show "RH".
                    if (ParameterType == "0" || ParameterType == "2")
                        text = "Temp";
                    else 
                        if (EquipmentType.Contains("DC"))                      
                        text = "Temp";                   
                        else
                        text = " RH ";
                    

                    // For example, a non-wide type draws this caption at left margin + 99 + 45 = +
                    // 144, and a PS, CO or SH type draws it at + 154.
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 9);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    if ((EquipmentType.Contains("PS") || EquipmentType.Contains("CO")) || EquipmentType.Contains("SH"))
                        currentLine_X_Size = currentLine_X_Size + 45;
                    else
                        if (EquipmentType.Contains("DC"))
                        currentLine_X_Size = currentLine_X_Size + 26;
                        else
                        currentLine_X_Size = currentLine_X_Size + 25;
                    // dtCount1 counts channels whose sensor type is "T", and dtCount2 counts "H"
                    // channels. Both come from the first data row only, so every row is assumed to
                    // share one sensor layout.
                    int dtCount1 = 0; int dtCount2 = 0; int dtCnt = 0, pNo = 0;
                    // pNo is the channel count read from the first data row. Reading it inside try
                    // means a bad value only suppresses the channel captions instead of aborting
                    // the page.
                    try
                    {
                        // An empty table makes Rows[0] throw. A missing or non-numeric ParameterNo
                        // does the same. Either way pNo falls back to 0, no channels are counted
                        // and no "Ch-" captions are drawn.
                        pNo = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
                    }
                    catch (Exception)
                    {
                        // With pNo at 0, the counting loop below runs zero times, so dtCount1 and
                        // dtCount2 stay 0.
                        pNo = 0;
                    }

                    // Rows.Count is checked, but myDataset and Tables[0] are used outside any try.
                    // myDataset must already hold a DataSet with at least one table when a page
                    // with headings ends.
                    if (myDataset.Tables[0].Rows.Count > 0)
                    {
                            // Columns are named SensorType1..SensorType{pNo}. For example, pNo = 3
                            // with T, H, T gives dtCount1 = 2 and dtCount2 = 1.
                            for (int i = 0; i < pNo; i++)
                            {
                                // Sensor types are compared exactly and case-sensitively with "T"
                                // and "H", and any other value counts towards neither total. Each
                                // column SensorType1..SensorType{pNo} must exist, because a
                                // missing column throws here outside the try.
                                if (myDataset.Tables[0].Rows[0]["SensorType" + (i + 1).ToString()].ToString() == "T")
                                {
                                    dtCount1++;
                                }
                                if (myDataset.Tables[0].Rows[0]["SensorType" + (i + 1).ToString()].ToString() == "H")
                                {
                                    dtCount2++;
                                }
                            }
                    }
                // k counts the temperature captions drawn, so the padding loop knows how many
                // slots remain.
                int k = 0;
                // dtCnt is the number of channel slots reserved: 5 for the wide PS/CO/SH layout
                // and 11 for the rest. The later captions (Lux, CO2, RPM, times) assume this
                // reserved width.
                if ((EquipmentType.Contains("PS") || EquipmentType.Contains("CO")) || EquipmentType.Contains("SH"))
                    dtCnt = 5;
                else
                    dtCnt = 11;

                    // Draws one "Ch-n" caption per temperature channel. Each step is 41 points on
                    // the wide layout or 28 points otherwise.
                    for (int i = 1; i <= dtCount1; i++)
                    {
                        // Captions are numbered from 1 within the temperature group, regardless of
                        // which SensorType columns the channels came from.
                        text = "Ch-" + i.ToString();
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                            // Wide example: a PS type with Ch-1 at left margin + 199 and three
                            // temperature channels ends this loop at + 322.
                            if ((EquipmentType.Contains("PS") || EquipmentType.Contains("CO")) || EquipmentType.Contains("SH"))
                                currentLine_X_Size = currentLine_X_Size + 41;
                            else
                                currentLine_X_Size = currentLine_X_Size + 28;
                        k = k + 1;
                    }
                

                    // Pads with empty captions so X moves past the unused slots. For example, 4
                    // channels on the 28-point layout pad i = 5..10, which is 6 slots or 168
                    // points. X then ends 10 slots (280 points) from the first channel.
                    if (k < dtCnt)
                    {
                        // Wide example continued: dtCnt is 5 and k is 3, so only i = 4 runs,
                        // adding one 41-point slot and leaving X at left margin + 363. When k is
                        // dtCnt - 1 or more, no padding runs.
                        for (int i = k + 1; i < dtCnt; i++)
                        {
                            text = string.Empty;
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                            if ((EquipmentType.Contains("PS") || EquipmentType.Contains("CO")) || EquipmentType.Contains("SH"))
                                currentLine_X_Size = currentLine_X_Size + 41;
                            else
                                currentLine_X_Size = currentLine_X_Size + 28;
                        }
                    }





                    // Only for combined reports. A second group of "Ch-n" captions follows the
                    // first, for humidity or, on DC, the lower chamber.
                    if (ParameterType == "2")
                    {
                        // Combined reports leave a 10-point gap before the second group for PS and
                        // CO types and 5 points otherwise. This test checks only PS and CO, not
                        // SH.
                        if ((EquipmentType.Contains("PS") || EquipmentType.Contains("CO")))
                        {
                            currentLine_X_Size = currentLine_X_Size + 10;
                        }
                        else
                            currentLine_X_Size = currentLine_X_Size + 5;

                         // DC types label the second group "Temp", the same as the first. Other
                         // types use " RH " with padding spaces.
                         if (EquipmentType.Contains("DC"))
                        {
                            text = "Temp";
                        }
                        else
                        {
                            text = " RH ";
                        }
                        
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                        // The step after this caption is 45 for PS and CO, 28 for DC and 25
                        // otherwise, compared with 45, 26 and 25 after the first group's caption.
                        if ((EquipmentType.Contains("PS") || EquipmentType.Contains("CO")))
                            currentLine_X_Size = currentLine_X_Size + 45;
                        else
                            if (EquipmentType.Contains("DC"))
                                currentLine_X_Size = currentLine_X_Size + 28;
                            else
                                currentLine_X_Size = currentLine_X_Size + 25;

                        // The second group loops up to dtCount2, so it gets one caption per
                        // humidity channel.
                        int k1 = 0;
                        // For a DC type this group is also sized by the count of "H" sensors, even
                        // though its caption reads "Temp".
                        for (int i = 1; i <= dtCount2; i++)
                        {
                            text = "Ch-" + i.ToString();
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            if ((EquipmentType.Contains("PS") || EquipmentType.Contains("CO")))
                                currentLine_X_Size = currentLine_X_Size + 41;
                            else
                                currentLine_X_Size = currentLine_X_Size + 28;

                            k1 = k1 + 1;
                        }

                        // The second group pads to the same dtCnt slot count as the first, so both
                        // groups reserve the same number of slots.
                        if (k1 < dtCnt)
                        {
                            for (int i = k1 + 1; i < dtCnt; i++)
                            {
                                text = string.Empty;
                                headerPdfCB.BeginText();
                                headerPdfCB.SetFontAndSize(bfFonts, 10);
                                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                                headerPdfCB.ShowText(text);
                                headerPdfCB.EndText();

                                if ((EquipmentType.Contains("PS") || EquipmentType.Contains("CO")) || EquipmentType.Contains("SH"))
                                    currentLine_X_Size = currentLine_X_Size + 41;
                                else
                                    currentLine_X_Size = currentLine_X_Size + 28;
                            }
                        }
                    }
                    // The Lux/UV captions get an extra 220-point gap unless the report is
                    // combined, where the second channel group already fills that space.
                    if (EquipmentType.Contains("PS"))
                    {
                        // Wide example continued: X at left margin + 363 puts "Set Lux" at + 583
                        // for a non-combined report.
                        if (ParameterType != "2")
                            currentLine_X_Size = currentLine_X_Size + 220;
                        text = "Set Lux";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // Lux, Set UV and UV follow at steps of 55, 40 and 50 points, the same
                        // steps as Set CO2, CO2, Set O2 and O2 in the next block.
                        currentLine_X_Size = currentLine_X_Size + 55;
                        text = "Lux";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 40;
                        text = "Set UV";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 50;
                        text = "UV";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }

                    // CO2 captions follow the same gap rule. Set O2 and O2 appear only when
                    // intCO2HidePanel is 1, and otherwise blanks hold their places.
                    if (EquipmentType.Contains("CO"))
                    {
                        // The 220-point gap is added separately in each of the PS, CO and SHC
                        // blocks, each time from wherever the previous block left X.
                        if (ParameterType != "2")
                            currentLine_X_Size = currentLine_X_Size + 220;
                        text = "Set CO2";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 55;
                        text = "CO2";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 40;
                        text = "";
                        if (intCO2HidePanel == 1) text = "Set O2";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 50;
                        if (intCO2HidePanel == 1) text = "O2"; 
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }

                    // Set RPM and time captions require "SHC", a narrower match than the "SH" test
                    // used for spacing.
                    if (EquipmentType.Contains("SHC"))
                    {
                        if (ParameterType != "2")
                            currentLine_X_Size = currentLine_X_Size + 220;
                        text = "Set RPM";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1,10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // RPM follows Set RPM by 50 points, and Set Time and Elapsed Time follow
                        // at 40-point steps. Elapsed Time is drawn at size 9, smaller than the
                        // other three.
                        currentLine_X_Size = currentLine_X_Size + 50;
                        text = "RPM";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 40;
                        text = "Set Time";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 40;
                        text = "Elapsed Time";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                    }

                    // TC/LO types get two HH:MM captions, for soak time and elapsed time. The
                    // colon is drawn separately at size 11 so it sits between the size-9 HH and
                    // MM.
                    if (EquipmentType.Contains("TC") || EquipmentType.Contains("LO"))
                    {
                        // The first HH:MM pair starts 75 points after whatever X the channel slots
                        // or earlier groups left. The colon is 17 points after HH, and MM is 5
                        // points after the colon.
                        currentLine_X_Size = currentLine_X_Size + 75;
                        text = "HH";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 17;
                        text = ":";
                        headerPdfCB.BeginText();                        
                        headerPdfCB.SetFontAndSize(bfFonts1, 11);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 5;
                        text = "MM";
                        headerPdfCB.BeginText();                       
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // The second pair starts 100 points further on, with steps of 18 and 7
                        // around its colon.
                        currentLine_X_Size = currentLine_X_Size + 100;
                        text = "HH";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 18;
                        text = ":";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 11);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 7;
                        text = "MM";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 25;

                    }

                    // VO captions start at the current X with no gap, directly after the channel
                    // slots.
                    if (EquipmentType.Contains("VO"))
                    {
                        // VO captions step 85 points each, the same step used by the VO captions
                        // on the first heading row.
                        text = "Set value";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 85;
                        text = "Actual value";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 85;
                        text = "HH : MM";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 85;
                        text = "HH : MM";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size = currentLine_X_Size + 85;

                    }


                }


                // Footer line 1 sits 27 points below the bottom margin, starting 445 points left
                // of the right content edge.
                currentLine_X_Size = (document.Right) - 445;
                // GetBottom(BottomMargin) is the bottom margin line measured up from the page's
                // lower edge. Subtracting 27 puts this footer baseline 27 points below that line,
                // inside the margin.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27;
                printerName = string.Empty;
                // A setup value of "0" prefixes "Printed By - ". Any other value prints the name
                // without a label.
                printerName = objGeneral.GetApplicationSetupDetails();
                // Only the exact string "0" selects the label. Any other result, including null,
                // falls to the else branch and prints no label.
                if (printerName == "0")
                {
                    text = "Printed By - ";
                }
                else
                {
                    text = "";
                }
                // The printer label and name go on headerPdfCB, the same canvas as the header.
                // Only the page number text uses footerPdfcb.
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                // The width here is measured at intFontSize while the text is drawn at intFontSize
                // + 2. The 10-point gap that follows absorbs the difference.
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size = currentLine_X_Size + 10;


                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27;
                // printedBy is drawn as given after the label, in the value font bfFonts at
                // intFontSize + 2.
                text = printedBy;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();


                
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize + 2));


                // The software version is pinned 60 points left of the right content edge. A long
                // version string runs past the margin.
                currentLine_X_Size = (document.Right)  - 60;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27;
                // softwareVersion shares the 27-point footer baseline with the printer name and
                // the page number.
                text = softwareVersion;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize + 2));

                currentLine_X_Size = document.LeftMargin;
                // The footer note is 15 points below the bottom margin, which is above the printer
                // and page line at 27.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 15;
                // footerNote is left-aligned at the left margin on its own line, above the printer
                // and page line.
                text = footerNote;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, (intFontSize + 2));
                headerPdfCB.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize + 2));
                // Draw a line on the bottom
                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // GetBottom(BottomMargin - 5) puts the bottom rule 5 points below the bottom
                // margin, between the body and the footer text.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin - 5f));
                // Unlike the two header rules, the bottom rule stops exactly at the right margin
                // instead of running 4 points past it.
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin - 5f));
                headerPdfCB.Stroke();

                // Adds headerTemplate at the top-left content corner on every page. Anything
                // written into the template, even after this page ends, shows on all pages that
                // reference it.
                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));
 
                // The page text starts at the left margin, on the same baseline as the printer
                // label, which starts 445 points left of the right content edge.
                currentLine_X_Size = document.LeftMargin;
                 currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27;
                 // Only "Page N of " is written here. The total comes from footerTemplate, which
                 // can be filled once the page count is known, so every page shows the same final
                 // total.
                 text = "Page " + writer.PageNumber.ToString()  +" of " ;
                 // The page text goes on footerPdfcb, the same canvas that receives footerTemplate
                 // below.
                 footerPdfcb.BeginText();
                 footerPdfcb.SetFontAndSize(bfFonts, (intFontSize + 2));
                 footerPdfcb.SetTextMatrix(currentLine_X_Size, (currentLine_Y_Size));
                 footerPdfcb.ShowText(text);
                 footerPdfcb.EndText();
                 // For example, if "Page 3 of " measures 40 points at intFontSize, X and
                 // pageNo_X_Size become left margin + 40, and the template below is placed at left
                 // margin + 48.
                 currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, (intFontSize));
                 pageNo_X_Size = currentLine_X_Size;
                 // The template is placed 8 points plus the width of "Page N of " (measured at
                 // intFontSize) right of the left margin. This measure changes with the digit
                 // count of N, so the total follows the page number closely.
                 footerPdfcb.AddTemplate(footerTemplate, document.LeftMargin + 8 + bfFonts.GetWidthPoint(text, intFontSize), document.PageSize.GetBottom(document.BottomMargin) - 27);

            }
        }

    }
}
