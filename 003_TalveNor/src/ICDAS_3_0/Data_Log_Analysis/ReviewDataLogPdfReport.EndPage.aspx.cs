/*
 * Draws the fixed top and bottom furniture of each PDF page as iText finishes it. That covers a
 * centred company name and header note with a logo, the report type, filter and record ranges, the
 * equipment name and alarm/alert limits, two rows of column headings, and a footer with the
 * printer name, software version, footer note and a "Page N of" marker. All of it happens in one
 * handler, OnEndPage, which moves a shared x/y cursor (currentLine_X_Size, currentLine_Y_Size) and
 * a shared text field across the page. Each label is emitted as its own
 * BeginText/SetFontAndSize/SetTextMatrix/ShowText/EndText sequence. Which rows and columns appear
 * depends on ParameterType, substrings of EquipmentType, Version, intCO2HidePanel, HeaderStartFrom
 * and the sensor types in the first row of myDataset, so those fields must be set before the first
 * page is closed. Two templates, headerTemplate and footerTemplate, are placed on every page, so
 * whatever is written into them appears on all pages.
 */
using iTextSharp.text;
using iTextSharp.text.pdf;
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ReviewDataLogPdfReport : System.Web.UI.Page
    {
        #region userevent class
        public partial class UserAuditTrailEventHelper : PdfPageEventHelper
        {
            /// <summary>
            /// iText calls this once for each page as that page is completed, so everything below
            /// is redrawn per page from the same fields, and per-page values such as
            /// writer.PageNumber are read at that moment. Coordinates are PDF points from the
            /// bottom-left corner: GetTop(n) means n points below the top edge, and GetBottom(n)
            /// means n points above the bottom edge. An exception thrown anywhere in here
            /// propagates out to whichever iText call ended the page.
            /// </summary>
            public override void OnEndPage(PdfWriter writer, Document document)
            {
                // A fresh instance is made for every page; its only use in this handler is the
                // GetApplicationSetupDetails lookup that decides whether the footer shows the
                // "Printed By - " label.
                GeneralFunction gf = new GeneralFunction();
                // The base PdfPageEventHelper handler does nothing, so this call keeps the
                // override chain intact without changing what is drawn.
                base.OnEndPage(writer, document);

                //Header
                currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(companyName, intFontSize + 3)) / 2;
                // Baseline 40 points below the top edge; on a 595-point-tall page GetTop(40) gives
                // 555.
                currentLine_Y_Size = document.PageSize.GetTop(40);
                text = companyName;
                // Each label is its own text object. BeginText opens it, SetFontAndSize must come
                // before ShowText because a text object has no font until one is set, and
                // SetTextMatrix puts the baseline start at the cursor.
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 3);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
             
                // The logo is loaded from the physical path that Server.MapPath gives for logoURL,
                // once per page. This needs a live HttpContext, and a missing or unreadable file
                // makes GetInstance throw out of this handler.
                imghead = iTextSharp.text.Image.GetInstance(HttpContext.Current.Server.MapPath(logoURL));
                // Places the logo's bottom-left corner so that its right edge meets the right
                // margin and its bottom sits 69 points below the top. The image extends upward by
                // its own height, ending just above the rule drawn at GetTop(70).
                imghead.SetAbsolutePosition(document.PageSize.Width - imghead.Width - document.RightMargin, document.PageSize.GetTop(69));
                // The text object is closed before AddImage, because a PDF content stream draws
                // images outside a BT/ET text block.
                headerPdfCB.EndText();
                headerPdfCB.AddImage(imghead);

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);

                // Centres headerNote the same way as the company name. It is measured and drawn
                // with bfFonts at intFontSize + 1 and sits 15 points lower, at GetTop(55).
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(headerNote, intFontSize + 1)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(55);
                text = headerNote;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 1);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                //line
                headerPdfCB.SetColorStroke(Color.BLACK);
                // Half-point black rule 70 points below the top. It separates the title and logo
                // band from the report details, running from the left margin to 4 points past the
                // right margin.
                headerPdfCB.SetLineWidth(.5f);
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(70));
                headerPdfCB.Stroke();

                // The report type starts flush with the left margin, 85 points below the top, in
                // bfFonts at intFontSize + 2.
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(85);
                text = reportType;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size = 0;
                // The filter row sits at GetTop(105). The detail rows below step down 20 points
                // each: 105, 125, 145, 165 and 185.
                currentLine_Y_Size = document.PageSize.GetTop(105);
                currentLine_X_Size = document.LeftMargin;
                // The trailing spaces are part of the drawn label. The value's x is taken from the
                // label's bfFonts width at intFontSize plus a fixed 25 points, while the label
                // itself is drawn in bfFonts1 at intFontSize + 2, so the resulting gap depends on
                // both fonts.
                text = "Filter From         ";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                currentLine_X_Size += 25;
                headerPdfCB.BeginText();                
                // The value is prefixed with ": " so the colon follows the label. String
                // concatenation turns a null filterFrom into an empty string, which leaves just ":
                // ".
                text = ": " + filterFrom;
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                // The second column of every detail row starts at the fixed x LeftMargin + 240,
                // whatever the width of the first column's value. This keeps "Filter To", "Records
                // To", "Low Alarm" and so on aligned down the block.
                currentLine_X_Size = document.LeftMargin+240;
                headerPdfCB.BeginText();
                text = "Filter To   ";
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                // The value offset here is the label's width plus 38 points. "Filter From" uses
                // 25, and its label carries more trailing spaces.
                currentLine_X_Size += 38;
                headerPdfCB.BeginText();               
                // Same ": " prefix as filterFrom; a null value prints as ": ".
                text = ": " + filterTo;
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);


                // Draws reportType again with the same font, size and coordinates as the earlier
                // call at GetTop(85), so both copies land on the same spot.
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(85);
                text = reportType;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);

                currentLine_X_Size = 0;
                // Record range row, 20 points below the filter row.
                currentLine_Y_Size = document.PageSize.GetTop(125);
                currentLine_X_Size = document.LeftMargin;

                text = "Records From     ";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                // The label is placed at document.LeftMargin directly, which equals the cursor x
                // set just above.
                headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                // This value's x comes from the label's own width rather than a fixed gap:
                // LeftMargin plus the width of "Records From     " in bfFonts at intFontSize + 2,
                // plus 10. With LeftMargin 36 and a label width of 90, the value starts at 136.
                currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize + 2);
                currentLine_X_Size += 10;
                text = ": " + recordsFrom;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);
                // "Records To" uses the shared second column at LeftMargin + 240.
                currentLine_X_Size = document.LeftMargin + 240;
                text = "Records To";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);

                // The value sits 25 points past the label's measured width.
                currentLine_X_Size += 25;
                // Same ": " prefix pattern; a null recordsTo prints as ": ".
                text = ": " + recordsTo;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);
                currentLine_X_Size = 0;

                // Equipment name row at GetTop(145). It is laid out like the "Records From" cell:
                // measured label width plus 10.
                currentLine_Y_Size = document.PageSize.GetTop(145);
                currentLine_X_Size = document.LeftMargin;

                text = "Equipment Name";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize + 2);
                currentLine_X_Size += 10;
                // EquipmentName is printed as given; only EquipmentType, not this field, drives
                // the layout branches below.
                text = ": " + EquipmentName;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);

                // The temperature limits row (upper chamber for types containing "DC") is drawn
                // only for ParameterType "0" or "2". With "1" it is skipped, GetTop(165) stays
                // blank, and only the humidity row below can appear.
                if (ParameterType == "0" || ParameterType == "2")
                {
                    currentLine_X_Size = 0;
                    currentLine_Y_Size = document.PageSize.GetTop(165);
                    currentLine_X_Size = document.LeftMargin;
                    // Contains is a substring test, so any EquipmentType containing "DC" gets the
                    // chamber label here.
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
                    // "Low Alarm" starts at the fixed second column, LeftMargin + 240.
                    currentLine_X_Size = document.LeftMargin + 240;

                    text = "Low Alarm";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);

                    // The value's x is LeftMargin + 240 + width("Low Alarm") + 10. With LeftMargin
                    // 36 and a label width of 55, that gives 341.
                    currentLine_X_Size += 10;
                    text = ": " + TemperatureLowAlarm;
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);

                    // Alert limits are added only when Version converts to an integer above 400.
                    // Convert.ToInt32 runs again on each such check, so a Version that cannot be
                    // converted throws here. When alerts are shown, "Low Alert" and its value sit
                    // at the fixed columns LeftMargin + 350 and LeftMargin + 405.
                    if (Convert.ToInt32(Version) > 400)
                    {
                        currentLine_X_Size = document.LeftMargin +350;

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

                    // The High Alarm position depends on the branch above. With alerts, x was
                    // LeftMargin + 405, so the label lands at LeftMargin + 505 (541 with a
                    // 36-point margin). Without alerts, x is the end of the Low Alarm value plus
                    // 100.
                    currentLine_X_Size += 100;
                    text = "High Alarm";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);


                    // The value starts 10 points after the label. x is not moved past the value
                    // afterwards, so the next step counts from where the value starts.
                    currentLine_X_Size += 10;
                    text = ": " + TemperatureHighAlarm;
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    if (Convert.ToInt32(Version) > 400)
                    {
                        // High Alert is placed 50 points after the start of the High Alarm value,
                        // not after its end. It uses the same Version > 400 gate as Low Alert.
                        currentLine_X_Size += 50;

                        text = "High Alert";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // The alert value follows its label's measured width plus 10.
                        currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);

                        currentLine_X_Size += 10;

                        text = ": " + TemperatureHighAlert;
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }
                }
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);
                // The humidity (or lower chamber) limits row needs two things: EquipmentType must
                // equal PSH, CO2, HC or DC exactly (equality, not substring), and ParameterType
                // must be "1" or "2". A type that only contains one of these strings gets no
                // humidity row, unlike the Contains tests used elsewhere.
                if ((EquipmentType == "PSH" || EquipmentType == "CO2" || EquipmentType == "HC" || EquipmentType == "DC") && ( ParameterType == "1" || ParameterType == "2"))
                {
                    currentLine_X_Size = 0;
                    // Humidity row at GetTop(185), 20 points below the temperature row, even when
                    // the temperature row was skipped.
                    currentLine_Y_Size = document.PageSize.GetTop(185);
                    currentLine_X_Size = document.LeftMargin;

                    // Types containing "DC" label this row as the lower chamber, pairing with the
                    // upper chamber row above.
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
                    // Same fixed second column, LeftMargin + 240, as the temperature row.
                    currentLine_X_Size = document.LeftMargin + 240;

                    text = "Low Alarm   ";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    // Unlike the temperature row, this gap is measured at intFontSize (not + 2)
                    // plus 10, from a label with three trailing spaces. The humidity value
                    // therefore starts at a slightly different x from the temperature value.
                    currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                    currentLine_X_Size += 10;
                    text = ": " + HumidityLowAlarm;
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                    // Same Version > 400 gate as the temperature row; the humidity alert sits at
                    // the same fixed columns, + 350 and + 405.
                    if (Convert.ToInt32(Version) > 400)
                    {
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

                    // High Alarm is offset by 105 here, against 100 in the temperature row, and
                    // its value by label width + 21 rather than + 10.
                    currentLine_X_Size += 105;
                    text = "High Alarm";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                    currentLine_X_Size += 21;
                    text = ": " + HumidityHighAlarm;
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();
                  
                    if (Convert.ToInt32(Version) > 400)
                    {
                        // As in the temperature row, High Alert is counted 50 points from the
                        // start of the High Alarm value.
                        currentLine_X_Size += 50;
                        text = "High Alert";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);
                        currentLine_X_Size += 10;
                        text = ": " + HumidityHighAlert;
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }
                }
                // Second rule, 195 points below the top, closing the details block. Everything
                // above it is drawn on every page; the column headings below depend on the page
                // number.
                headerPdfCB.SetColorStroke(Color.BLACK);
                headerPdfCB.SetLineWidth(.5f);
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(195));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(195));
                headerPdfCB.Stroke();

                // writer.PageNumber is the 1-based number of the page being closed. With
                // HeaderStartFrom = 1, page 1 shows only the details block and pages 2 onward also
                // get the two heading rows. With 0, every page gets them.
                if (writer.PageNumber> HeaderStartFrom)
                {
                    currentLine_X_Size = 0;
                    // The first heading row sits 20 points below the rule, at GetTop(215), and the
                    // units row follows at GetTop(235). Heading labels use fixed point sizes (9 to
                    // 12) rather than intFontSize.
                    currentLine_Y_Size = document.PageSize.GetTop(215);
                    currentLine_X_Size = document.LeftMargin + 52;

                    text = "Date";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    // "Time" starts 50 points after "Date".
                    currentLine_X_Size += 50;

                    text = "Time";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    // Every string containing "PSH" also contains "PS", so this test is
                    // effectively PS, CO or SH: those types step 55 points to "Set", and others
                    // step 45. Because all tests below use Contains, one EquipmentType can satisfy
                    // several of them; "PSH" matches PSH, PS and SH.
                    if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH") || EquipmentType.Contains("PS"))
                    {
                        currentLine_X_Size += 55;
                    }
                    else
                        currentLine_X_Size += 45;

                    text = "Set";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    // The step after "Set" is 25 for types containing PSH, CO or SH, and 35
                    // otherwise. A type containing "PS" but not "SH" took 55 above and takes 35
                    // here.
                    if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                    {
                        currentLine_X_Size += 25;
                    }
                    else
                        currentLine_X_Size += 35;

                    // The first heading row branches on ParameterType. "0" gives a Temperature (or
                    // Upper Chamber) group, "1" gives a Humidity (or Lower Chamber) group, and any
                    // other value, including "2", gives both groups with a "Set" label between
                    // them. Dash strings frame each group label, and the gaps vary by equipment
                    // type.
                    if (ParameterType == "0")
                    {
                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // Branch order matters here. A type matching PS, CO or SH takes 45 even if
                        // it also contains "CI"; only the remaining "CI" types take 68, and all
                        // others take 90.
                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                        {
                            currentLine_X_Size += 45;
                        }
                        else if(EquipmentType.Contains("CI"))
                        {
                            currentLine_X_Size += 68;
                        }
                        else
                        {
                            currentLine_X_Size += 90;
                        }

                        // Types containing "DC" show the chamber wording here as well, consistent
                        // with the limits row.
                        if (EquipmentType.Contains("DC"))
                            text = "Upper Chamber";
                        else
                            text = "Temperature (ºC)";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // Step to the right-hand dashes: 75, 95 or 120, with the same branch order
                        // as the step before the label.
                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                        {
                            currentLine_X_Size += 75;
                        }
                        else if(EquipmentType.Contains("CI"))
                        {
                            currentLine_X_Size += 95;
                        }
                        else
                        {
                            currentLine_X_Size += 120;
                        }

                        text = " - - - - - -";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // The PS extras are placed relative to the right-hand dashes: +268 to the
                        // first " - - ", +25 to "KLuxHrs", +45 to the next dashes, and +25 to "
                        // Watt Hrs/Sq Mtr ". A type such as "PSH" also matches the SH block
                        // further down, whose +290 is then counted from the end of this block.
                        if (EquipmentType.Contains("PS"))
                        {
                            currentLine_X_Size += 268;

                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 25;

                            text = "KLuxHrs";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 45;

                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 25;

                            text = " Watt Hrs/Sq Mtr ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();                                     
                        }

                        // TC or LO types get "Soak Time" and "Elapsed Time" headings, each framed
                        // by dash strings, starting 95 points after the current x.
                        if (EquipmentType.Contains("TC")|| EquipmentType.Contains("LO"))
                        {
                            currentLine_X_Size += 95;

                            text = "   - - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 35;

                            text = "Soak Time";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 55;

                            text = " - - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 25;

                            text = " - - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 35;

                            // "Elapsed Time" starts 35 points after the dashes that follow "Soak
                            // Time".
                            text = "Elapsed Time";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();


                            currentLine_X_Size += 75;

                            text = "- - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                        }

                        //Vacuum
                        if (EquipmentType.Contains("VO"))
                        {
                            currentLine_X_Size += 55;

                            text = "Set Mm/Hg";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 85;

                            text = "Actual Mm/Hg";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 85;

                            text = "Soak Time";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();


                            currentLine_X_Size += 85;

                            text = "Elapsed Time";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();


                            currentLine_X_Size += 85;
                        }						
                        // CO types get a CO2 group starting 285 past the current x. The OXYGEN
                        // group's text is filled in only when intCO2HidePanel is 1; otherwise
                        // empty strings are drawn, but the x steps (45, 10, 45) still apply, so
                        // the row's spacing is the same either way.
                        if (EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size += 285;

                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 20;

                            text = " CO2 ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 30;

                            text = "- - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 45;

                            text = "";
                            // Only the exact value 1 shows the OXYGEN dashes; any other value
                            // leaves the text empty, which draws nothing.
                            if (intCO2HidePanel == 1)
                                text = "- - ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 10;

                            text = "";
                            if (intCO2HidePanel == 1)
                                text = " OXYGEN ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();


                            currentLine_X_Size += 45;


                            text = "";
                            if (intCO2HidePanel == 1)
                                text = " - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 70;

                        }
                        //SH Model perameters
                        if (EquipmentType.Contains("SH"))
                        {
                            currentLine_X_Size += 290;
                            
                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 20;

                            text = " RPM ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 30;

                            text = "- - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 35;

                            text = "- - ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 10;

                            // "TIME(Min)" starts 10 points after its leading dashes; the closing
                            // dashes follow 45 points later.
                            text = " TIME(Min) ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 45;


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

                        // A type containing "PS" but not "PSH" takes the 90-point step here,
                        // because this test names PSH rather than PS.
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size += 45;
                        }
                        else
                            currentLine_X_Size += 90;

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
                            currentLine_X_Size += 75;
                        }
                        else
                            currentLine_X_Size += 120;

                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // The PS extras start 280 past the right-hand dashes here, against 268 in
                        // the "0" branch. This branch has no TC/LO, VO or SH heading groups.
                        if (EquipmentType.Contains("PS"))
                        {
                            currentLine_X_Size += 280;

                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 25;

                            text = "KLuxHrs";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 45;

                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 25;

                            text = " Watt Hrs/Sq Mtr ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }

                        // Same CO2/OXYGEN group as in the "0" branch, with intCO2HidePanel again
                        // deciding whether the OXYGEN text is blank.
                        if (EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size += 285;

                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 20;

                            text = " CO2 ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 30;

                            text = "- - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 45;

                            text = "";
                            if (intCO2HidePanel == 1)
                                text = "- - ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 10;

                            text = "";
                            if (intCO2HidePanel == 1)
                                text = " OXYGEN ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();


                            currentLine_X_Size += 45;


                            text = "";
                            if (intCO2HidePanel == 1)
                                text = " - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 70;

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
                            currentLine_X_Size += 45;
                        }
                        else
                            currentLine_X_Size += 90;


                        // The first group uses the temperature/upper-chamber wording and the
                        // second the humidity/lower-chamber wording, in that left-to-right order.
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
                            currentLine_X_Size += 75;
                        }
                        else
                            currentLine_X_Size += 120;


                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // The gap before "Set" is 75 for PSH/CO and 65 otherwise; after it, the
                        // gap is 25 or 35.
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size += 75;
                        }
                        else
                            currentLine_X_Size += 65;

                        text = "Set";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size += 25;
                        }
                        else
                            currentLine_X_Size += 35;


                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        // The step to the second group label is 45 for PSH/CO and 95 otherwise;
                        // its closing dashes follow after 75 or 95.
                        if (EquipmentType.Contains("PSH") || EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size += 45;
                        }
                        else
                            currentLine_X_Size += 95;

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
                            currentLine_X_Size += 75;
                        }
                        else
                            currentLine_X_Size += 95;

                        text = "- - - - - - ";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 12);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();


                        // With both groups drawn, x is already far to the right, so the PS extras
                        // start only 60 further on and the CO2 group only 70 further. No TC/LO, VO
                        // or SH groups are drawn in this branch.
                        if (EquipmentType.Contains("PS"))
                        {
                            currentLine_X_Size += 60;

                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 25;

                            text = "KLuxHrs";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 45;

                            text = " - - ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 12);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 25;

                            text = " Watt Hrs/Sq Mtr ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();
                        }
                        // Same CO2 and conditional OXYGEN layout as the other branches, starting
                        // 70 past the current x.
                        if (EquipmentType.Contains("CO"))
                        {
                            currentLine_X_Size += 70;

                            text = "- - -";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 20;

                            text = " CO2 ";
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 30;

                            text = "- - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 45;

                            text = "";
                            if (intCO2HidePanel == 1)
                                text = "- - ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 10;

                            text = "";
                            if (intCO2HidePanel == 1)
                                text = " OXYGEN ";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();


                            currentLine_X_Size += 45;


                            text = "";
                            if (intCO2HidePanel == 1)
                                text = " - -";

                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            currentLine_X_Size += 70;

                        }
                    }

                    // Units row, 20 points below the group row. It holds the record number, date
                    // and time texts, then a label and channel headers for each sensor group, then
                    // equipment-specific columns.
                    currentLine_X_Size = 0;
                    currentLine_Y_Size = document.PageSize.GetTop(235);
                    // Starts 4 points in from the margin, left of the "Date" heading above, which
                    // starts 52 in.
                    currentLine_X_Size = document.LeftMargin + 4;

                    text = "Rec. No";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    currentLine_X_Size += 35;

                    // "dd-MM-yyyy" and "HH:MM" are literal heading text here, drawn as written; no
                    // date formatting happens.
                    text = "dd-MM-yyyy";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 10);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    currentLine_X_Size += 60;

                    text = "HH:MM";
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 9);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    // Same PS/CO/SH test as the channel spacing below: 55 for those types, 45
                    // otherwise.
                    if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                        currentLine_X_Size += 55;
                    else
                        currentLine_X_Size += 45;

                    // TEmp
                    if (ParameterType == "0" || ParameterType == "2")
                        text = "Temp";
                    else if (EquipmentType.Contains("DC"))
                        text = "Temp";
                    else
                        text = " RH ";

                    // The first group label is "Temp" whenever ParameterType is "0" or "2", and
                    // also for DC types under any other ParameterType. Only non-DC types with a
                    // ParameterType other than "0" or "2" get " RH ".
                    headerPdfCB.BeginText();
                    headerPdfCB.SetFontAndSize(bfFonts1, 9);
                    headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                    headerPdfCB.ShowText(text);
                    headerPdfCB.EndText();

                    // Step from the group label to the first channel: 45 for PS/CO/SH, 31 for CI,
                    // 26 for DC, 25 otherwise. Earlier branches win when a type matches several.
                    if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                    {
                        currentLine_X_Size += 45;
                    }
                    else if(EquipmentType.Contains("CI"))
                    {
                        currentLine_X_Size += 31;
                    }
                    else if (EquipmentType.Contains("DC"))
                    {
                        currentLine_X_Size += 26;
                    }
                    else
                        currentLine_X_Size += 25;

                    // The sensor count comes from the ParameterNo column of the first row of the
                    // first table. Any failure (no dataset, no rows, a missing column, DBNull or
                    // non-numeric text) is caught and leaves 0. A count of 0 draws no channel
                    // labels, but the columns are still padded.
                    int inumberofsenosor = 0;

                    try
                    {
                        inumberofsenosor = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
                    }
                    catch (Exception)
                    {
                        inumberofsenosor = 0;
                    }

                    int inunberTSensorscnt = 0;
                    int inunberHSensorscnt = 0;

                    // The row-count check keeps the loop from indexing an empty table. This line
                    // is outside the try, so myDataset must hold at least one table by the time
                    // headings are drawn.
                    if (myDataset.Tables[0].Rows.Count > 0)
                    {
                        // Counts sensors by type across columns SensorType1 to SensorTypeN, where
                        // N is ParameterNo. Only exact "T" and "H" values are counted; anything
                        // else falls in neither count. Example: ParameterNo 4 with T, T, H and an
                        // empty value gives 2 T and 1 H. A missing SensorType column throws here,
                        // outside the try.
                        for (int j = 0; j < inumberofsenosor; j++)
                        {
                            if (myDataset.Tables[0].Rows[0]["SensorType" + (j + 1).ToString()].ToString() == "T")
                                inunberTSensorscnt++;

                            if (myDataset.Tables[0].Rows[0]["SensorType" + (j + 1).ToString()].ToString() == "H")
                                inunberHSensorscnt++;
                        }
                    }

                    // icountertemperatureset caps the channel slots: 5 for PS/CO/SH types, 11
                    // otherwise.
                    int cnt = 0, icountertemperatureset = 0;

                    if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                        icountertemperatureset = 5;
                    else
                        icountertemperatureset = 11;

                    // Draws one "Ch-n" label per T sensor, stepping 41 points for PS/CO/SH and 28
                    // otherwise; cnt ends equal to the T count.
                    for (int j = 1; j <= inunberTSensorscnt; j++)
                    {
                        text = "Ch-" + j.ToString();
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                            currentLine_X_Size += 41;
                        else
                            currentLine_X_Size += 28;

                        cnt++;
                    }

                    // Pads the remaining slots with empty text so x ends at the same place
                    // whatever the sensor count. The pad loop runs from cnt + 1 up to
                    // icountertemperatureset - 1, so labels plus pads total icountertemperatureset
                    // - 1 slots. Example: 3 T sensors with a limit of 11 give pads 4 to 10, which
                    // is 7 steps of 28, so x advances 10 × 28 = 280 in all. With as many sensors
                    // as the limit or more, no padding is added and x runs further right.
                    if (cnt < icountertemperatureset)
                    {
                        for (int j = cnt + 1; j < icountertemperatureset; j++)
                        {
                            // Empty text draws nothing; each pad iteration only advances x by one
                            // channel width.
                            text = string.Empty;
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                                currentLine_X_Size += 41;
                            else
                                currentLine_X_Size += 28;
                        }
                    }

                    
                    // For ParameterType "2", a second label and channel group follow the first,
                    // with their own set of offsets.
                    if (ParameterType == "2")
                    {
                        if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO"))
                            currentLine_X_Size += 10;
                        else
                            currentLine_X_Size += 5;

                        // This label is "Temp" for DC types, matching the Lower Chamber heading
                        // above, and " RH " otherwise.
                        if (EquipmentType.Contains("DC"))
                            text = "Temp";
                        else
                            text = " RH ";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();                       

                        // The step to the first channel is 45 for PS, 43 for CO and 28 otherwise;
                        // a type containing both PS and CO takes 45.
                        if (EquipmentType.Contains("PS"))
                            currentLine_X_Size += 45;
                        else if(EquipmentType.Contains("CO"))
                            currentLine_X_Size += 43;
                        else
                            currentLine_X_Size += 28;

                        cnt = 0;
                        // The second channel group is labelled using the H sensor count.
                        for (int j = 1; j <= inunberHSensorscnt; j++)
                        {
                            text = "Ch-" + j.ToString();
                            headerPdfCB.BeginText();
                            headerPdfCB.SetFontAndSize(bfFonts1, 10);
                            headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                            headerPdfCB.ShowText(text);
                            headerPdfCB.EndText();

                            // The channel step in this group tests only PS and CO, while the
                            // padding below also tests SH. An SH type without PS or CO therefore
                            // steps 28 per label but 41 per pad.
                            if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO"))
                                currentLine_X_Size += 41;
                            else
                                currentLine_X_Size += 28;

                            cnt++;
                        }
                        // The padding cap reuses icountertemperatureset from the first group, so
                        // both groups reserve the same number of slots.
                        if (cnt < icountertemperatureset)
                        {
                            // Starting from inunberHSensorscnt + 1 matches the cnt-based start
                            // above, because cnt was just reset and recounted to the same value.
                            for (int j = inunberHSensorscnt + 1; j < icountertemperatureset; j++)
                            {
                                text = string.Empty;
                                headerPdfCB.BeginText();
                                headerPdfCB.SetFontAndSize(bfFonts1, 10);
                                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                                headerPdfCB.ShowText(text);
                                headerPdfCB.EndText();

                                if (EquipmentType.Contains("PS") || EquipmentType.Contains("CO") || EquipmentType.Contains("SH"))
                                    currentLine_X_Size += 41;
                                else
                                    currentLine_X_Size += 28;
                            }
                        }
                    }
                    //lUX
                    if (EquipmentType.Contains("PS"))
                    {
                        // For a ParameterType other than "2", x first jumps 220. For "2", the lux
                        // columns follow the second channel group directly.
                        if (ParameterType != "2")
                            currentLine_X_Size += 220;

                        // Four columns follow: Set Lux, Lux, Set UV and UV, with steps of 55, 40
                        // and 55.
                        text = "Set Lux";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 55;

                        text = "Lux";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 40;

                        text = "Set UV";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 55;

                        text = "UV";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }
                    //CO2
                    if (EquipmentType.Contains("CO"))
                    {
                        // CO types get Set CO2 and CO2 every time, then Set O2 and O2 only when
                        // intCO2HidePanel is 1. Otherwise those two are blank but keep the same
                        // 55-point step, and the same 220-point jump rule as the lux block
                        // applies.
                        if (ParameterType != "2")
                            currentLine_X_Size += 220;

                        text = "Set CO2";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 55;

                        text = "CO2";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 40;

                        text = "";
                        if (intCO2HidePanel == 1)
                            text = "Set O2";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 55;

                        text = "";
                        if (intCO2HidePanel == 1)
                            text = "O2";

                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }

                    // This block needs the full substring "SHC", so a type that contains "SH" but
                    // not "SHC" gets the SH heading group in the first row but no RPM or time
                    // columns here.
                    if (EquipmentType.Contains("SHC"))
                    {
                        if (ParameterType != "2")
                            currentLine_X_Size += 220 ;

                        text = "Set RPM";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 50;

                        text = "RPM";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 40;

                        text = "Set Time";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 40;

                        // "Elapsed Time" is drawn at size 9, one point smaller than the other
                        // labels in this block.
                        text = "Elapsed Time";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();
                    }

                    // TC or LO types get two HH:MM time headings, the first 75 points in and the
                    // second 100 points after the first "MM". The colon is drawn separately at
                    // size 11, between "HH" and "MM" at size 9.
                    if (EquipmentType.Contains("TC") || EquipmentType.Contains("LO"))
                    {
                        currentLine_X_Size += 75;

                        text = "HH";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 17;

                        text = ":";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 11);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 5;

                        text = "MM";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();


                        currentLine_X_Size += 100;

                        text = "HH";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 18;

                        text = ":";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 11);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 7;

                        text = "MM";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 9);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 25;
                    }
                    //Vacuum
                    if (EquipmentType.Contains("VO"))
                    {
                        // VO types start "Set value" at the current x with no extra gap, then
                        // place columns every 85 points.
                        text = "Set value";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 85;

                        text = "Actual value";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 85;

                        text = "HH : MM";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 85;

                        text = "HH : MM";
                        headerPdfCB.BeginText();
                        headerPdfCB.SetFontAndSize(bfFonts1, 10);
                        headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                        headerPdfCB.ShowText(text);
                        headerPdfCB.EndText();

                        currentLine_X_Size += 85;
                    }
                }		
             // The footer runs on every page, whatever the heading condition above. y is
             // GetBottom(BottomMargin) - 27: with a zero page bottom and a 36-point margin that
             // gives 9. x starts 445 points left of document.Right, which is the page's right edge
             // less the right margin.
             currentLine_X_Size = document.Right - 445;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27;

                string printval = string.Empty;
                // The setup value decides only whether the "Printed By - " label appears. Exactly
                // the string "0" shows it; any other result, including null, leaves the label
                // empty.
                printval = gf.GetApplicationSetupDetails();
                if (printval == "0")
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

                // printedBy starts 10 points past the label's width. When the label is empty its
                // width is 0, so the name starts 10 points in.
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                currentLine_X_Size += 10;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27;
                // printedBy is drawn whether or not the label is shown.
                text = printedBy;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);

                // softwareVersion is left-aligned 60 points inside document.Right, on the same
                // baseline as the Printed By line.
                currentLine_X_Size = document.Right-60;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27;
                text = softwareVersion;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);

                //footer
                currentLine_X_Size = document.LeftMargin;
                // footerNote sits 12 points above the Printed By line: bottom margin - 15 against
                // - 27.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 15;
                text = footerNote;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);

                //footer
                headerPdfCB.SetColorStroke(Color.BLACK);
                headerPdfCB.SetLineWidth(.5f);
                // The footer rule is drawn 5 points below the bottom margin boundary, above the
                // footer note and the Printed By line. Unlike the header rules, it ends exactly at
                // the right margin.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin - 5));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin - 5));
                headerPdfCB.Stroke();

                // Places headerTemplate at the top-left corner of the text area (left margin,
                // TopMargin below the top). A PdfTemplate is one shared object, so anything
                // written into it, now or later in the document, shows on every page that
                // references it.
                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));

                //footer
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 27;
                // "Page N of " uses writer.PageNumber for the page now ending. It goes through
                // footerPdfcb rather than headerPdfCB, and shares the Printed By baseline but
                // starts at the left margin.
                text = "Page " + writer.PageNumber + " of ";
                footerPdfcb.BeginText();
                footerPdfcb.SetFontAndSize(bfFonts, intFontSize + 2);
                footerPdfcb.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerPdfcb.ShowText(text);
                footerPdfcb.EndText();

                // The width is measured at intFontSize, although the text is drawn at intFontSize
                // + 2.
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                
                // pageNo_X_Size stores the x just past "Page N of " in a field, so the value
                // persists after this call.
                pageNo_X_Size = currentLine_X_Size;

              // footerTemplate goes 8 points right of pageNo_X_Size, at LeftMargin + 8 + the same
              // width. Its content is shared by every page it is placed on, so one value written
              // into it later appears after "Page N of " on each page.
              footerPdfcb.AddTemplate(footerTemplate, document.LeftMargin + 8 + bfFonts.GetWidthPoint(text, intFontSize), document.PageSize.GetBottom(document.BottomMargin) - 27);

            }
        }
        #endregion        

    }
}
