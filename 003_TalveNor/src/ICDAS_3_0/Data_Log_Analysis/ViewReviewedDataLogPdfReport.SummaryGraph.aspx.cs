/*
 * Builds the reviewed data log report as a PDF and sends it straight to the HTTP response.
 * CreateSummaryGraph first lists the review records from the dataset's second table. It then
 * starts a new page and writes Min, Max and Avg for each sensor channel from the first table,
 * beside a chart returned by BindGraph. The Equipment Type in the first row chooses the layout:
 * six types show every channel as temperature, DC splits odd and even channels into upper and
 * lower chambers, and every other type splits them into temperature and humidity, with
 * ParameterType choosing one half or both. Page size, margins, base fonts, the minTemp and maxTemp
 * arrays and the image folder path are members of the partial class, and the method ends by
 * closing the document and disposing the dataset.
 */
#pragma warning disable 1591

using System;
using System.Web;
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{

    public partial class ViewReviewedDataLogPdfReport
    {
        
        #region CreateSummaryGraph Method
        /// <summary>
        /// Builds the whole report in one pass from two tables. Tables[0] holds the log rows, and
        /// its first row also supplies ParameterNo and Equipment Type; the SensorValue1 to
        /// SensorValueN columns are aggregated over all its rows. Tables[1] holds the review rows,
        /// read by column position: 3 is the status, 4 the reviewer and 5 to 7 the dates. If
        /// Tables[0] has no rows, ParameterNo falls back to 0, but the Equipment Type read after
        /// the review table throws. ParameterType only matters for the DC branch and for the
        /// temperature and humidity branch.
        /// </summary>
        private void CreateSummaryGraph(iTextSharp.text.Document pdfDoc, System.Data.DataSet myDataset, string ParameterType)
        {
          
            // The document passed in is replaced here, so the caller's instance is never written
            // to by this method. The 200-point top margin leaves room on every page for the header
            // that CreateHeaderFooter adds.
            pdfDoc = new iTextSharp.text.Document(pageSize, marginLeft, marginRight, 200f, marginBottom);
            // The response is marked as an inline PDF that is not cached, so the browser opens it
            // in place and a repeat request builds a new report instead of showing a stored copy.
            Response.ContentType = "application/pdf";
            // Inline, rather than attachment, asks the browser to show the PDF in the window. The
            // name ViewReviewedDataLogReport.pdf is only the name offered when the user saves it,
            // so every report is offered under the same name whatever log it shows.
            Response.AddHeader("content-disposition", "inline;filename=ViewReviewedDataLogReport.pdf");
            Response.Cache.SetCacheability(HttpCacheability.NoCache);
            // The header and footer are attached before any content is added, so they also appear
            // on the first page.
            CreateHeaderFooter(pdfDoc, myDataset);

            // The underlined fonts are for the Min/Max/Avg column captions. The plain fonts are
            // for the data cells and the review-table captions.
            Font font = new Font(bfFonts, 12, Font.UNDERLINE, Color.BLACK);
            Font font1 = new Font(bfFonts1, 12, Font.UNDERLINE, Color.BLACK);
            Font font2 = new Font(bfFonts, 12, Font.NORMAL, Color.BLACK);
            Font Font3 = new Font(bfFonts1, 12, Font.NORMAL, Color.BLACK);

            // Starts at 0 and changes only if the parse below succeeds. Every statistics loop in
            // the method runs from 1 up to this value, so it fixes how many Ch-n rows can appear
            // and how many slots of minTemp and maxTemp are written.
            int numberOfChannel = 0;

            #region Cell For Review Summary

            // ParameterNo is read from the first data row only, and it sets how many SensorValue
            // columns the channel loops below visit.
            try
            {
                // Any failure here gives 0: no rows, a null value, or text that is not a number.
                // With 0 the channel loops never run and only the captions and charts are written.
                numberOfChannel = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            }
            catch (Exception)
            {
                numberOfChannel = 0;
            }

            // The review table has five columns with relative widths 3:6:6:6:6, so the narrow
            // first column holds the record number. The two caption rows below must each fill
            // exactly five columns: 1 + 2 + 2 in the first row and 1 + 1 + 1 + 1 + 1 in the
            // second.
            PdfPTable tableReview = new PdfPTable(5);
            // A width percentage of 100 makes the table span the whole width between the left and
            // right margins of the page, not a fixed number of points.
            tableReview.WidthPercentage = 100;

            // LockedWidth is left at its default, so the percentage width rules the final size.
            // The five values then act only as proportions: the record column gets 3 of 27 parts,
            // about 11%, and each of the other four columns gets 6 of 27, about 22%.
            tableReview.SetTotalWidth(new float[] { getCellWidth(3, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc) });

            // Border 5 is top plus left, and the "No" cell below it has a left border only (4).
            // With no line between them, "Record" and "No" read as one two-line caption over the
            // first column.
            PdfPCell cellHTT1 = new PdfPCell(new Phrase("Record", Font3));
            cellHTT1.Border = 5;
            // Every cell in the review table has a fixed height of 22 points. A row therefore
            // never grows taller, whatever the length of the reviewer name or caption placed in
            // it.
            cellHTT1.FixedHeight = 22f;
            // In iTextSharp, horizontal alignment 0 is left, 1 is centre and 2 is right. Every
            // caption and data cell in this table uses 1, so all review values are centred in
            // their columns.
            cellHTT1.HorizontalAlignment = 1;
            tableReview.AddCell(cellHTT1);

            // This "Record" spans From and To, and "Review" below spans Reviewer and Date. This
            // gives the second caption row its grouping.
            cellHTT1 = new PdfPCell(new Phrase("Record", Font3));
            cellHTT1.Colspan = 2;
            // Border values add up the side flags top 1, bottom 2, left 4 and right 8. So 15 is a
            // full box, 5 is top and left, and 4 is left only, which is how the first column's
            // caption stays open between its two lines.
            cellHTT1.Border =15;
            cellHTT1.FixedHeight = 22f;
            cellHTT1.HorizontalAlignment = 1;
            tableReview.AddCell(cellHTT1);

            cellHTT1 = new PdfPCell(new Phrase("Review", Font3));
            cellHTT1.Colspan = 2;
            cellHTT1.Border = 15;
            cellHTT1.FixedHeight = 22f;
            cellHTT1.HorizontalAlignment = 1;
            tableReview.AddCell(cellHTT1);

            // This cell completes the first caption row's partner in the narrow record column.
            // Because it has no bottom border, the top border of the first body row below draws
            // the line that closes the caption.
            cellHTT1 = new PdfPCell(new Phrase("No", Font3));
            cellHTT1.Border = 4;
            cellHTT1.HorizontalAlignment = 1;
            cellHTT1.FixedHeight = 22f;
            tableReview.AddCell(cellHTT1);

            // From and To sit under the Record group. They are filled from review columns 5 and 6,
            // and the Reviewer and Date captions that follow take columns 4 and 7.
            cellHTT1 = new PdfPCell(new Phrase("From", Font3));
            cellHTT1.Border = 15;
            cellHTT1.FixedHeight = 22f;
            cellHTT1.HorizontalAlignment = 1;
            tableReview.AddCell(cellHTT1);

            cellHTT1 = new PdfPCell(new Phrase("To", Font3));
            cellHTT1.HorizontalAlignment = 1;
            cellHTT1.Border = 15;
            cellHTT1.FixedHeight = 22f;
            tableReview.AddCell(cellHTT1);

            cellHTT1 = new PdfPCell(new Phrase("Reviewer", Font3));
            cellHTT1.Border = 15;
            cellHTT1.FixedHeight = 22f;
            cellHTT1.HorizontalAlignment = 1;
            tableReview.AddCell(cellHTT1);

            cellHTT1 = new PdfPCell(new Phrase("Date", Font3));
            cellHTT1.Border = 15;
            cellHTT1.FixedHeight = 22f;
            cellHTT1.HorizontalAlignment = 1;
            tableReview.AddCell(cellHTT1);

            // When there are no review rows, one blank bordered row of five cells is written so
            // the table still shows an empty body under its captions.
            if (myDataset.Tables[1].Rows.Count == 0)
            {
                // NumberOfColumns is 5 here, so the loop adds exactly one full row. iTextSharp
                // only draws rows that are complete, so adding fewer cells would leave the table
                // with captions and no visible body.
                for (int j = 0; j < tableReview.NumberOfColumns; j++)
                {
                    // The text is empty, but the cell still gets the fixed 22-point height and all
                    // four borders. These two settings are what make the placeholder row visible
                    // as a blank boxed row.
                    cellHTT1 = new PdfPCell(new Phrase("", font2));
                    cellHTT1.HorizontalAlignment = 1;
                    cellHTT1.Border = 15;
                    cellHTT1.FixedHeight = 22f;
                    tableReview.AddCell(cellHTT1);
                }
            }
            else
            {
                // Record numbers count only the rows that are printed. For example, if column 3
                // holds "R", "X", "R", the printed rows are numbered 1 and 2, not 1 and 3.
                int Temprec = 1;
                // Each pass looks at one review row. Columns are taken by index rather than by
                // name, so the second table must keep its column order and have at least eight
                // columns, 0 through 7, for a row marked R to print.
                for (int k = 0; k < myDataset.Tables[1].Rows.Count; k++)
                {
                    // Only rows whose column 3 is exactly "R" are listed. Any other value,
                    // including a different case or added spaces, is skipped.
                    if (myDataset.Tables[1].Rows[k][3].ToString() == "R")
                    {
                        // The number printed in the first column is the running count Temprec, not
                        // the row index k. The index includes skipped rows, so the two can differ
                        // as soon as a row that is not R appears.
                        cellHTT1 = new PdfPCell(new Phrase(Temprec.ToString(), font2));
                        cellHTT1.Border = 15;
                        cellHTT1.HorizontalAlignment = 1;
                        cellHTT1.FixedHeight = 22f;
                        tableReview.AddCell(cellHTT1);

                        // Columns 5 and 6 fill From and To. Column 4 fills Reviewer and column 7
                        // fills Date. Each date is parsed from its string form with the current
                        // culture and printed as dd-MM-yyyy HH:mm. A value that cannot be parsed
                        // throws and stops the report.
                        cellHTT1 = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[1].Rows[k][5].ToString()).ToString("dd-MM-yyyy HH:mm"), font2));
                        cellHTT1.Border = 15;
                        cellHTT1.FixedHeight = 22f;
                        cellHTT1.HorizontalAlignment = 1;
                        tableReview.AddCell(cellHTT1);

                        // A null date in the data turns into an empty string through ToString, and
                        // Convert.ToDateTime rejects an empty string. So a row marked R needs all
                        // three of its date columns set, or the report stops at that row.
                        cellHTT1 = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[1].Rows[k][6].ToString()).ToString("dd-MM-yyyy HH:mm"), font2));
                        cellHTT1.HorizontalAlignment = 1;
                        cellHTT1.Border = 15;
                        cellHTT1.FixedHeight = 22f;
                        tableReview.AddCell(cellHTT1);

                        // The reviewer is printed exactly as stored, with no trimming or
                        // formatting. A null value prints as an empty cell instead of failing,
                        // unlike the three date columns around it.
                        cellHTT1 = new PdfPCell(new Phrase(myDataset.Tables[1].Rows[k][4].ToString(), font2));
                        cellHTT1.Border = 15;
                        cellHTT1.FixedHeight = 22f;
                        cellHTT1.HorizontalAlignment = 1;
                        tableReview.AddCell(cellHTT1);

                        cellHTT1 = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[1].Rows[k][7].ToString()).ToString("dd-MM-yyyy HH:mm"), font2));
                        cellHTT1.Border = 15;
                        cellHTT1.FixedHeight = 22f;
                        cellHTT1.HorizontalAlignment = 1;
                        tableReview.AddCell(cellHTT1);
                        // The counter is raised only inside the R branch. This is what keeps the
                        // printed record numbers consecutive when rows of other statuses sit
                        // between the R rows.
                        Temprec += 1;
                    }
                }
            }
            #endregion

            // The review table goes on the first page. NewPage then starts the channel summaries
            // on a fresh page.
            pdfDoc.Add(tableReview);

            pdfDoc.NewPage();

            // Cell For Temperature Summary

            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "CI" ||
               myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "PS" ||
               myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "TC" ||
               myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "SHC" ||
               myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "VO" ||
               myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "LO")
            {
                // For these equipment types every channel is a temperature channel. They are all
                // listed in one table next to a single chart.
                PdfPTable tableHeader = null;
                PdfPCell cellHT = null;

                // The statistics table has four columns. It holds a caption row first, then one
                // row of exactly four cells for each printed channel, so every row it contains is
                // complete.
                tableHeader = new PdfPTable(4);
                cellHT = new PdfPCell();
                tableHeader.WidthPercentage = 100;
                // The relative widths 11:5:5:5 give the channel label 11 of 26 parts, about 42% of
                // the statistics table, and give each of Min, Max and Avg about 19%.
                tableHeader.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                // Horizontal alignment 0 places the table against the left edge of the cell that
                // later contains it.
                tableHeader.HorizontalAlignment = 0;

                // The section caption's font comes from setFont, called with bfFonts1, size 11 and
                // NORMAL. The Min, Max and Avg captions beside it use the underlined font1
                // instead.
                cellHT = new PdfPCell(new Phrase("Temperature (ºC)", setFont(bfFonts1, 11, Font.NORMAL)));
                cellHT.FixedHeight = 22f;
                // Border 0 turns off all four sides of the cell. Every cell in the statistics
                // tables uses it, so the figures show as plain aligned text with no grid.
                cellHT.Border = 0;
                tableHeader.AddCell(cellHT);

                cellHT = new PdfPCell(new Phrase("Min", font1));
                cellHT.FixedHeight = 22f;
                cellHT.HorizontalAlignment = 1;
                cellHT.Border = 0;
                tableHeader.AddCell(cellHT);

                cellHT = new PdfPCell(new Phrase("Max", font1));
                cellHT.FixedHeight = 22f;
                cellHT.HorizontalAlignment = 1;
                cellHT.Border = 0;
                tableHeader.AddCell(cellHT);

                cellHT = new PdfPCell(new Phrase("Avg", font1));
                cellHT.FixedHeight = 22f;
                cellHT.HorizontalAlignment = 1;
                cellHT.Border = 0;
                tableHeader.AddCell(cellHT);

                // ctemp numbers the printed rows. In this layout every channel is printed, so
                // ctemp always equals tmp, and channel 3 is labelled Ch-3.
                int ctemp = 1;

                // Channel n is read from the column named "SensorValue" + n, so the data must
                // contain SensorValue1 through SensorValueN for N = ParameterNo.
                for (int tmp = 1; tmp <= numberOfChannel; tmp++)
                {

                    // Channel tmp, which counts from 1, is stored at index tmp - 1, so channel 1
                    // lands in slot 0. The arrays therefore need at least ParameterNo elements.
                    // When a column has no values, Compute returns DBNull, whose string form is
                    // empty; the ternary then passes "0", so the stored minimum is 0.
                    minTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty));
                    // The maximum is found the same way, including the fallback to 0 when the
                    // column has no values. When the column does have values, Compute runs twice:
                    // once for the empty test and once to supply the value that is converted.
                    maxTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty));

                    // The label joins "Ch-" and the row counter, so the first printed row reads
                    // Ch-1 and the fourth reads Ch-4.
                    cellHT = new PdfPCell(new Phrase("Ch-" + ctemp, font2));
                    cellHT.FixedHeight = 22f;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    // Here Min and Max are printed with the default double formatting. Only Avg is
                    // fixed to one decimal.
                    cellHT = new PdfPCell(new Phrase(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty)).ToString(), font2));
                    // This cell shows the minimum again, computed a second time rather than read
                    // from minTemp. As an example, a minimum of 20 prints as "20" and 19.75 prints
                    // as "19.75". The decimal separator follows the current culture.
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty)).ToString(), font2));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    // Math.Round to one decimal uses round-half-to-even. For example, an average
                    // of exactly 21.25 prints as "21.2". "0.0" keeps a trailing zero, so 21 prints
                    // as "21.0".
                    cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    // ctemp moves forward once for each printed row, so the labels stay in step
                    // with the rows of the table.
                    ctemp += 1;

                }

                // This one-column table only holds the chart image. The image sits in a table so
                // that it can be nested in the right-hand cell of the outer layout table.
                PdfPTable tableHeader1 = new PdfPTable(1);
                tableHeader1.WidthPercentage = 100;
                // A single relative width of 100 gives the one column the full width of whatever
                // cell contains the table.
                tableHeader1.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                PdfPCell cellH = new PdfPCell();
                // This stream receives the PNG bytes of the rendered chart. Those bytes, and not
                // the file written to disk, are what end up inside the PDF.
                System.IO.MemoryStream chart_stream = new System.IO.MemoryStream();

                // The chart kind chosen here is "OnlyTemperature". The image height and outer
                // column split below are sized for it.
                System.Web.UI.DataVisualization.Charting.Chart chtReport = BindGraph(pdfDoc, myDataset, "OnlyTemperature");
                // strimagePath is a field. It is set here to the physical folder behind ~/Image/,
                // and each branch sets it again before it creates or cleans that folder.
                strimagePath = Server.MapPath("~/Image/");
                // The folder is created when missing so that SaveImage below has somewhere to
                // write.
                bool exists = System.IO.Directory.Exists(strimagePath);

                if (!exists)
                {
                    System.IO.Directory.CreateDirectory(strimagePath);
                }

                // The DirectoryInfo is used only to list the files in the folder for the age check
                // that follows.
                var webDir = new System.IO.DirectoryInfo(strimagePath);

                // Each report build deletes every file in the image folder that has not been
                // accessed for more than two days. The folder does not grow without limit, but any
                // file placed there is subject to the same rule.
                foreach (System.IO.FileInfo file in webDir.GetFiles())
                {
                    // The test compares each file's last access time with the current local time
                    // minus two days, not its last write time. A file that was read recently is
                    // kept even if it was written long ago.
                    if (file.LastAccessTime < DateTime.Now.AddDays(-2))
                    {
                        // Delete runs with no error handling around it. A file that cannot be
                        // removed throws, and the exception ends the report before the chart is
                        // added.
                        file.Delete();
                    }
                }
                // The PNG file has a fixed name, so each build overwrites the previous one. The
                // PDF does not read this file. It embeds the copy written to the memory stream on
                // the next line.
                chtReport.SaveImage(Server.MapPath("~/Image/imgTemperature.png"));

                // This second render writes the same chart into the memory stream as PNG. It runs
                // after the file save, and the stream is what GetInstance reads just below.
                chtReport.SaveImage(chart_stream, System.Web.UI.DataVisualization.Charting.ChartImageFormat.Png);

                // GetBuffer hands over the stream's underlying array without copying it.
                iTextSharp.text.Image chtImage = iTextSharp.text.Image.GetInstance(chart_stream.GetBuffer());
                // ScalePercent works from the image's own size, so after this pair of calls the
                // chart ends up at 80% of its rendered size, and the absolute height set first
                // does not carry through.
                chtImage.ScaleAbsoluteHeight(390f);
                chtImage.ScalePercent(80f);

                // Horizontal alignment 1 centres the chart. Vertical alignment 4 places it at the
                // top of its cell.
                cellH = new PdfPCell(chtImage);
                cellH.HorizontalAlignment = 1;
                cellH.VerticalAlignment = 4;

                tableHeader1.AddCell(cellH);

                // The outer two-column table puts the statistics on the left (30%) and the chart
                // on the right (70%).
                PdfPTable MaintableHeader = new PdfPTable(2);
                // The outer table has two columns and receives exactly two cells, the statistics
                // and then the chart. Together they fill one row.
                MaintableHeader.WidthPercentage = 100;
                PdfPCell Maincell = new PdfPCell();
                PdfPCell Maincell2 = new PdfPCell();

                MaintableHeader.SetTotalWidth(new float[] { getCellWidth(30, pdfDoc), getCellWidth(70, pdfDoc) });
                // Maincell has no border, so the layout grid stays invisible. AddElement puts the
                // nested table into the cell's composite content, so the table keeps its own
                // column widths inside the cell.
                Maincell.Border = 0;
                Maincell.AddElement(tableHeader);
                MaintableHeader.AddCell(Maincell);
                Maincell2.Border = 0;
                Maincell2.AddElement(tableHeader1);
                MaintableHeader.AddCell(Maincell2);

                // Wrapping the table in a Paragraph adds it to the document as a single element.
                Paragraph cellPara1 = new Paragraph();
                cellPara1.Add(MaintableHeader);

                // This paragraph is the last content of the temperature-only branch. After it,
                // control goes straight to closing the document.
                pdfDoc.Add(cellPara1);
            }
            else if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "DC")
            {

                // For DC equipment, odd-numbered channels belong to the upper chamber and
                // even-numbered channels to the lower chamber. ParameterType "0" prints the upper
                // chamber only, "1" prints the lower chamber only, and any other value prints
                // both.
                if (ParameterType == "0")
                {
                    // Each chamber layout rebuilds the same four-column statistics table as the
                    // temperature-only branch. Only the caption, the odd or even channel filter,
                    // the chart kind and the image file name differ.
                    PdfPTable tableHeader = null;
                    PdfPCell cellHT = null;

                    tableHeader = new PdfPTable(4);
                    cellHT = new PdfPCell();
                    tableHeader.WidthPercentage = 100;
                    tableHeader.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    tableHeader.HorizontalAlignment = 0;
                    // This caption labels the table that lists the odd-numbered channels.
                    cellHT = new PdfPCell(new Phrase("Upper Chamber", setFont(bfFonts1, 11, Font.NORMAL)));
                    cellHT.FixedHeight = 22f;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Min", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Max", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Avg", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    // ctemp renumbers the chamber's channels from 1. For example, with six
                    // channels, the upper chamber shows channels 1, 3 and 5 as Ch-1, Ch-2 and
                    // Ch-3.
                    int ctemp = 1;

                    // With an odd channel count such as 5, the upper chamber gets three rows, from
                    // channels 1, 3 and 5, and the lower chamber gets two, from channels 2 and 4.
                    for (int tmp = 1; tmp <= numberOfChannel; tmp++)
                    {
                        // minTemp and maxTemp are filled for every channel, not only the ones
                        // printed, so the arrays are complete whichever chamber is shown.
                        minTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty));
                        maxTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty));

                        // Only odd channels are printed in this table.
                        if ((tmp % 2) != 0)
                        {

                            cellHT = new PdfPCell(new Phrase("Ch-" + ctemp, font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            // Unlike the temperature-only layout, chamber Min and Max are also
                            // rounded and fixed to one decimal.
                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            // As an example, a minimum of 19.96 rounds to 20 and prints as "20.0",
                            // and 18.04 prints as "18.0". The string shows one decimal even when
                            // that decimal is zero.
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            ctemp += 1;
                        }
                    }

                    // tableHeader2 plays the same role as tableHeader1 in the other branches: a
                    // one-column holder that puts the chart image in the right-hand cell.
                    PdfPTable tableHeader2 = new PdfPTable(1);
                    tableHeader2.WidthPercentage = 100;
                    tableHeader2.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                    PdfPCell cellH = new PdfPCell();
                    System.IO.MemoryStream chart_stream = new System.IO.MemoryStream();

                    // "Chamber1" selects the upper-chamber chart, matching the odd-channel table
                    // beside it.
                    System.Web.UI.DataVisualization.Charting.Chart chtReport = BindGraph(pdfDoc, myDataset, "Chamber1");

                    // The same folder creation and two-day clean-up as the temperature-only branch
                    // run here before the chamber chart is saved.
                    strimagePath = Server.MapPath("~/Image/");
                    bool exists = System.IO.Directory.Exists(strimagePath);

                    if (!exists)
                    {
                        System.IO.Directory.CreateDirectory(strimagePath);
                    }

                    var webDir = new System.IO.DirectoryInfo(strimagePath);

                    foreach (System.IO.FileInfo file in webDir.GetFiles())
                    {
                        if (file.LastAccessTime < DateTime.Now.AddDays(-2))
                        {
                            file.Delete();
                        }
                    }
                    // The upper-chamber chart is saved as imgTemperature.png, the same file name
                    // the temperature charts use. A later build of either kind replaces this file.
                    chtReport.SaveImage(Server.MapPath("~/Image/imgTemperature.png"));

                    chtReport.SaveImage(chart_stream, System.Web.UI.DataVisualization.Charting.ChartImageFormat.Png);

                    iTextSharp.text.Image chtImage = iTextSharp.text.Image.GetInstance(chart_stream.GetBuffer());
                    // The chamber charts use a taller 590 set height. It is still replaced by the
                    // 80% scaling on the next line.
                    chtImage.ScaleAbsoluteHeight(590f);
                    chtImage.ScalePercent(80f);
                    cellH = new PdfPCell(chtImage);
                    // Unlike the temperature-only branch, which leaves the cell's default box
                    // border, this chart cell has border 0, so no frame is drawn around the chart.
                    cellH.Border = 0;
                    cellH.HorizontalAlignment = 1;
                    cellH.VerticalAlignment = 4;

                    tableHeader2.AddCell(cellH);

                    PdfPTable maintableHeader = new PdfPTable(2);
                    maintableHeader.WidthPercentage = 100;
                    PdfPCell Maincell = new PdfPCell();
                    PdfPCell Maincell2 = new PdfPCell();

                    // Chamber and temperature layouts split the page 25% statistics to 75% chart.
                    maintableHeader.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc) });
                    Maincell.Border = 0;
                    Maincell.AddElement(tableHeader);
                    maintableHeader.AddCell(Maincell);
                    Maincell2.Border = 0;
                    Maincell2.AddElement(tableHeader2);
                    maintableHeader.AddCell(Maincell2);

                    Paragraph mainPara1 = new Paragraph();
                    mainPara1.Add(maintableHeader);

                    // In this branch only the upper chamber is written. After this paragraph,
                    // control goes straight to closing the document.
                    pdfDoc.Add(mainPara1);
                }
                else if (ParameterType == "1")
                {
                    // This lower-chamber-only layout mirrors the upper-chamber branch. It filters
                    // for even channels, asks BindGraph for "Chamber2" and saves the chart under
                    // its own file name.
                    PdfPCell cellHT = null;
                    PdfPTable tableHeader = new PdfPTable(4);

                    cellHT = new PdfPCell();
                    tableHeader.WidthPercentage = 100;
                    tableHeader.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    tableHeader.HorizontalAlignment = 0;
                    // This caption labels the table that lists the even-numbered channels.
                    cellHT = new PdfPCell(new Phrase("Lower Chamber", setFont(bfFonts1, 11, Font.NORMAL)));
                    cellHT.FixedHeight = 22f;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Min", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Max", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Avg", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    // With six channels, the lower chamber shows channels 2, 4 and 6 as Ch-1, Ch-2
                    // and Ch-3.
                    int ctemp = 1;

                    for (int tmp = 1; tmp <= numberOfChannel; tmp++)
                    {
                        // The arrays are filled for every channel in this branch too. After any
                        // branch runs, minTemp and maxTemp hold the extremes of all ParameterNo
                        // channels, with 0 for any channel that has no values.
                        minTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty));
                        maxTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty));

                        // Only even channels are printed in this table.
                        if ((tmp % 2) == 0)
                        {

                            cellHT = new PdfPCell(new Phrase("Ch-" + ctemp, font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            ctemp += 1;
                        }
                    }

                    // This table is the one-cell holder for the lower-chamber chart image.
                    PdfPTable tableHeader1 = new PdfPTable(1);
                    tableHeader1.WidthPercentage = 100;
                    tableHeader1.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                    PdfPCell cellH = new PdfPCell();
                    System.IO.MemoryStream chart_stream = new System.IO.MemoryStream();

                    // "Chamber2" selects the lower-chamber chart, matching the even-channel table.
                    System.Web.UI.DataVisualization.Charting.Chart chtReport = BindGraph(pdfDoc, myDataset, "Chamber2");

                    // The image folder path is set and cleaned here the same way as in the
                    // upper-chamber branch.
                    strimagePath = Server.MapPath("~/Image/");
                    bool exists = System.IO.Directory.Exists(strimagePath);

                    if (!exists)
                    {
                        System.IO.Directory.CreateDirectory(strimagePath);
                    }

                    var webDir = new System.IO.DirectoryInfo(strimagePath);

                    foreach (System.IO.FileInfo file in webDir.GetFiles())
                    {
                        if (file.LastAccessTime < DateTime.Now.AddDays(-2))
                        {
                            file.Delete();
                        }
                    }
                    // The lower-chamber image is saved under its own file name, so it does not
                    // overwrite the upper-chamber image from the same build.
                    chtReport.SaveImage(Server.MapPath("~/Image/imgT.png"));

                    chtReport.SaveImage(chart_stream, System.Web.UI.DataVisualization.Charting.ChartImageFormat.Png);

                    iTextSharp.text.Image chtImage = iTextSharp.text.Image.GetInstance(chart_stream.GetBuffer());
                    chtImage.ScaleAbsoluteHeight(590f);
                    chtImage.ScalePercent(80f);

                    cellH = new PdfPCell(chtImage);
                    cellH.Border = 0;
                    cellH.HorizontalAlignment = 1;
                    cellH.VerticalAlignment = 4;

                    tableHeader1.AddCell(cellH);

                    PdfPTable maintableHeader = new PdfPTable(2);
                    maintableHeader.WidthPercentage = 100;
                    PdfPCell Maincell = new PdfPCell();
                    PdfPCell Maincell2 = new PdfPCell();

                    // The same 25:75 split as the upper chamber means both chamber layouts have
                    // matching column widths.
                    maintableHeader.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc) });
                    Maincell.Border = 0;
                    Maincell.AddElement(tableHeader);
                    maintableHeader.AddCell(Maincell);
                    Maincell2.Border = 0;
                    Maincell2.AddElement(tableHeader1);
                    maintableHeader.AddCell(Maincell2);

                    Paragraph mainPara1 = new Paragraph();
                    mainPara1.Add(maintableHeader);

                    // In this branch only the lower chamber is written. After this paragraph,
                    // control goes straight to closing the document.
                    pdfDoc.Add(mainPara1);
                }
                else
                {
                    // With neither "0" nor "1", both chambers are written one after the other:
                    // upper first (odd channels, Chamber1), then lower (even channels, Chamber2).
                    PdfPTable tableHeader = null;
                    PdfPCell cellHT = null;

                    tableHeader = new PdfPTable(4);
                    cellHT = new PdfPCell();
                    tableHeader.WidthPercentage = 100;
                    tableHeader.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    tableHeader.HorizontalAlignment = 0;
                    cellHT = new PdfPCell(new Phrase("Upper Chamber", setFont(bfFonts1, 11, Font.NORMAL)));
                    cellHT.FixedHeight = 22f;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Min", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Max", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Avg", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    int ctemp = 1;

                    for (int tmp = 1; tmp <= numberOfChannel; tmp++)
                    {
                        minTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty));
                        maxTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty));

                        if ((tmp % 2) != 0)
                        {

                            cellHT = new PdfPCell(new Phrase("Ch-" + ctemp, font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.Border = 0;
                            cellHT.HorizontalAlignment = 1;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.Border = 0;
                            cellHT.HorizontalAlignment = 1;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.Border = 0;
                            cellHT.HorizontalAlignment = 1;
                            tableHeader.AddCell(cellHT);

                            ctemp += 1;
                        }
                    }

                    PdfPTable tableHeader2 = new PdfPTable(1);
                    tableHeader2.WidthPercentage = 100;
                    tableHeader2.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                    PdfPCell cellH = new PdfPCell();
                    System.IO.MemoryStream chart_stream = new System.IO.MemoryStream();

                    // The Chamber1 chart fills imgTemperature.png and the first memory stream. The
                    // second pass below uses different objects for both.
                    System.Web.UI.DataVisualization.Charting.Chart chtReport = BindGraph(pdfDoc, myDataset, "Chamber1");

                    strimagePath = Server.MapPath("~/Image/");
                    bool exists = System.IO.Directory.Exists(strimagePath);

                    if (!exists)
                    {
                        System.IO.Directory.CreateDirectory(strimagePath);
                    }

                    var webDir = new System.IO.DirectoryInfo(strimagePath);

                    foreach (System.IO.FileInfo file in webDir.GetFiles())
                    {
                        if (file.LastAccessTime < DateTime.Now.AddDays(-2))
                        {
                            file.Delete();
                        }
                    }
                    chtReport.SaveImage(Server.MapPath("~/Image/imgTemperature.png"));

                    chtReport.SaveImage(chart_stream, System.Web.UI.DataVisualization.Charting.ChartImageFormat.Png);

                    iTextSharp.text.Image chtImage = iTextSharp.text.Image.GetInstance(chart_stream.GetBuffer());
                    chtImage.ScaleAbsoluteHeight(590f);
                    chtImage.ScalePercent(80f);
                    cellH = new PdfPCell(chtImage);
                    cellH.Border = 0;
                    cellH.HorizontalAlignment = 1;
                    cellH.VerticalAlignment = 4;

                    tableHeader2.AddCell(cellH);

                    PdfPTable maintableHeader = new PdfPTable(2);
                    maintableHeader.WidthPercentage = 100;
                    PdfPCell Maincell = new PdfPCell();
                    PdfPCell Maincell2 = new PdfPCell();

                    // Both passes use the 25:75 split, so the upper and lower layouts line up on
                    // the page.
                    maintableHeader.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc) });
                    Maincell.Border = 0;
                    Maincell.AddElement(tableHeader);
                    maintableHeader.AddCell(Maincell);
                    Maincell2.Border = 0;
                    Maincell2.AddElement(tableHeader2);
                    maintableHeader.AddCell(Maincell2);

                    Paragraph mainPara1 = new Paragraph();
                    mainPara1.Add(maintableHeader);

                    // No NewPage is called between the two chambers. The lower block follows
                    // directly, and it lands on the same page or the next one depending on how
                    // much space is left.
                    pdfDoc.Add(mainPara1);

                    // The table, cell and chart variables are replaced with new objects here. The
                    // first chamber's objects are already in the document, so reusing the names
                    // does not change what was added.
                    cellHT = null;
                    tableHeader = new PdfPTable(4);
                    cellHT = new PdfPCell();
                    tableHeader.WidthPercentage = 100;
                    tableHeader.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    tableHeader.HorizontalAlignment = 0;
                    cellHT = new PdfPCell(new Phrase("Lower Chamber", setFont(bfFonts1, 11, Font.NORMAL)));
                    cellHT.FixedHeight = 22f;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Min", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Max", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Avg", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    // ctemp restarts so the lower chamber's channels are numbered from Ch-1 again.
                    ctemp = 1;

                    // This second loop computes minTemp and maxTemp for every channel again. It
                    // writes the same values the first pass already stored.
                    for (int tmp = 1; tmp <= numberOfChannel; tmp++)
                    {
                        minTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty));
                        maxTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty));

                        // The even filter selects the lower chamber. For example, channels 2, 4
                        // and 6 print as Ch-1, Ch-2 and Ch-3.
                        if ((tmp % 2) == 0)
                        {
                            cellHT = new PdfPCell(new Phrase("Ch-" + ctemp, font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            ctemp += 1;
                        }
                    }

                    // The image folder was already cleaned for this build, so only the second
                    // chart is rendered and saved here.
                    tableHeader2 = new PdfPTable(1);
                    tableHeader2.WidthPercentage = 100;
                    tableHeader2.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                    cellH = new PdfPCell();
                    // A new memory stream is made so that the second chart's bytes do not land in
                    // the first chart's buffer. The first image was built from that earlier
                    // buffer.
                    chart_stream = new System.IO.MemoryStream();

                    // chtReport now points to a new chart built for the lower chamber. The upper
                    // chart's image was already embedded when the first paragraph was added.
                    chtReport = BindGraph(pdfDoc, myDataset, "Chamber2");

                    // The lower-chamber chart is saved as imgT.png. This keeps it from replacing
                    // the upper-chamber file written earlier in the same build.
                    chtReport.SaveImage(Server.MapPath("~/Image/imgT.png"));

                    chtReport.SaveImage(chart_stream, System.Web.UI.DataVisualization.Charting.ChartImageFormat.Png);

                    chtImage = iTextSharp.text.Image.GetInstance(chart_stream.GetBuffer());
                    chtImage.ScaleAbsoluteHeight(590f);
                    chtImage.ScalePercent(80f);
                    cellH = new PdfPCell(chtImage);
                    cellH.Border = 0;
                    cellH.HorizontalAlignment = 1;
                    cellH.VerticalAlignment = 4;

                    tableHeader2.AddCell(cellH);

                    maintableHeader = new PdfPTable(2);
                    maintableHeader.WidthPercentage = 100;
                    Maincell = new PdfPCell();
                    Maincell2 = new PdfPCell();

                    maintableHeader.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc) });
                    Maincell.Border = 0;
                    Maincell.AddElement(tableHeader);
                    maintableHeader.AddCell(Maincell);
                    Maincell2.Border = 0;
                    Maincell2.AddElement(tableHeader2);
                    maintableHeader.AddCell(Maincell2);

                    mainPara1 = new Paragraph();
                    mainPara1.Add(maintableHeader);

                    // With this second paragraph, the DC branch has added both chambers, upper
                    // first and lower second.
                    pdfDoc.Add(mainPara1);
                }
            }
            else
            {

                // For all remaining equipment types, odd channels are temperature and even
                // channels are humidity. ParameterType "0" prints temperature only, "1" prints
                // humidity only, and any other value prints both.
                if (ParameterType == "0")
                {
                    // This is the layout for every other equipment type with ParameterType "0". It
                    // uses the same four-column table, captioned Temp(ºC), and prints only the
                    // odd-numbered channels.
                    PdfPTable tableHeader = null;
                    PdfPCell cellHT = null;

                    tableHeader = new PdfPTable(4);
                    cellHT = new PdfPCell();
                    tableHeader.WidthPercentage = 100;
                    tableHeader.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    tableHeader.HorizontalAlignment = 0;

                    cellHT = new PdfPCell(new Phrase("Temp(ºC)", setFont(bfFonts1, 11, Font.NORMAL)));
                    cellHT.FixedHeight = 22f;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Min", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Max", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Avg", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    int ctemp = 1;

                    // For example, with four channels, temperature rows come from channels 1 and 3
                    // and are labelled Ch-1 and Ch-2.
                    for (int tmp = 1; tmp <= numberOfChannel; tmp++)
                    {

                        minTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty));
                        maxTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty));

                        // Only odd channels are printed here. They are renumbered from Ch-1 the
                        // same way as the chambers.
                        if ((tmp % 2) != 0)
                        {

                            cellHT = new PdfPCell(new Phrase("Ch-" + ctemp, font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            ctemp += 1;
                        }
                    }

                    PdfPTable tableHeader1 = new PdfPTable(1);
                    tableHeader1.WidthPercentage = 100;
                    tableHeader1.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                    PdfPCell cellH = new PdfPCell();
                    System.IO.MemoryStream chart_stream = new System.IO.MemoryStream();

                    // "Temperature" selects the temperature chart for the odd channels listed
                    // beside it.
                    System.Web.UI.DataVisualization.Charting.Chart chtReport = BindGraph(pdfDoc, myDataset, "Temperature");
                    // The folder path is set again here because strimagePath is shared. The
                    // clean-up that follows runs before the temperature chart is saved.
                    strimagePath = Server.MapPath("~/Image/");

                    bool exists = System.IO.Directory.Exists(strimagePath);

                    if (!exists)
                    {
                        System.IO.Directory.CreateDirectory(strimagePath);
                    }

                    var webDir = new System.IO.DirectoryInfo(strimagePath);

                    foreach (System.IO.FileInfo file in webDir.GetFiles())
                    {
                        if (file.LastAccessTime < DateTime.Now.AddDays(-2))
                        {
                            file.Delete();
                        }
                    }

                    // The temperature chart is saved as imgTemperature.png. This replaces any
                    // earlier chart saved under that name, including a chamber chart.
                    chtReport.SaveImage(Server.MapPath("~/Image/imgTemperature.png"));

                    chtReport.SaveImage(chart_stream, System.Web.UI.DataVisualization.Charting.ChartImageFormat.Png);

                    iTextSharp.text.Image chtImage = iTextSharp.text.Image.GetInstance(chart_stream.GetBuffer());
                    // The temperature chart in this layout uses the same 590 set height as the
                    // chamber charts. The 80% scaling that follows then sets its final size.
                    chtImage.ScaleAbsoluteHeight(590f);
                    chtImage.ScalePercent(80f);
                    cellH = new PdfPCell(chtImage);
                    cellH.Border = 0;
                    cellH.HorizontalAlignment = 1;
                    cellH.VerticalAlignment = 4;

                    tableHeader1.AddCell(cellH);

                    PdfPTable maintableHeader = new PdfPTable(2);
                    maintableHeader.WidthPercentage = 100;
                    PdfPCell Maincell = new PdfPCell();
                    PdfPCell Maincell2 = new PdfPCell();

                    // The temperature statistics and chart are split 25:75, the same as the
                    // chamber layouts.
                    maintableHeader.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc) });
                    Maincell.Border = 0;
                    Maincell.AddElement(tableHeader);
                    maintableHeader.AddCell(Maincell);
                    Maincell2.Border = 0;
                    Maincell2.AddElement(tableHeader1);
                    maintableHeader.AddCell(Maincell2);

                    Paragraph mainPara1 = new Paragraph();
                    mainPara1.Add(maintableHeader);

                    // Only the temperature half is written in this branch. After this paragraph,
                    // control goes straight to closing the document.
                    pdfDoc.Add(mainPara1);
                }
                else if (ParameterType == "1")
                {
                    // This humidity-only layout mirrors the temperature one. It uses the
                    // Humid(%RH) caption, the even-channel filter, the Humidity chart and its own
                    // image file.
                    PdfPTable tableHeader = null;
                    PdfPCell cellHT = null;

                    tableHeader = new PdfPTable(4);
                    cellHT = new PdfPCell();
                    tableHeader.WidthPercentage = 100;
                    tableHeader.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    tableHeader.HorizontalAlignment = 0;

                    // This caption labels the table that lists the even-numbered channels as
                    // relative humidity.
                    cellHT = new PdfPCell(new Phrase("Humid(%RH)", setFont(bfFonts1, 11, Font.NORMAL)));
                    cellHT.FixedHeight = 22f;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Min", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Max", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Avg", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    int ctemp = 1;

                    // The loop visits every channel so that minTemp and maxTemp get filled, even
                    // though only half the channels are printed in this layout.
                    for (int tmp = 1; tmp <= numberOfChannel; tmp++)
                    {
                        minTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty));
                        maxTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty));

                        // Only even channels are printed here. For example, channels 2 and 4 show
                        // as Ch-1 and Ch-2 under Humid(%RH).
                        if ((tmp % 2) == 0)
                        {
                            cellHT = new PdfPCell(new Phrase("Ch-" + ctemp, font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            ctemp += 1;
                        }
                    }

                    PdfPTable tableHeader1 = new PdfPTable(1);
                    tableHeader1.WidthPercentage = 100;
                    tableHeader1.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                    PdfPCell cellH = new PdfPCell();
                    System.IO.MemoryStream chart_stream = new System.IO.MemoryStream();

                    // "Humidity" selects the humidity chart for the even channels.
                    System.Web.UI.DataVisualization.Charting.Chart chtReport = BindGraph(pdfDoc, myDataset, "Humidity");

                    // The same folder setup and two-day clean-up run here before the humidity
                    // image is saved.
                    strimagePath = Server.MapPath("~/Image/");
                    bool exists = System.IO.Directory.Exists(strimagePath);

                    if (!exists)
                    {
                        System.IO.Directory.CreateDirectory(strimagePath);
                    }

                    var webDir = new System.IO.DirectoryInfo(strimagePath);

                    foreach (System.IO.FileInfo file in webDir.GetFiles())
                    {
                        if (file.LastAccessTime < DateTime.Now.AddDays(-2))
                        {
                            file.Delete();
                        }
                    }

                    // The humidity image has its own file name, so it does not overwrite the
                    // temperature image.
                    chtReport.SaveImage(Server.MapPath("~/Image/imgHumidity.png"));

                    // The humidity chart goes into the memory stream, and the PDF is built from
                    // those bytes rather than from imgHumidity.png.
                    chtReport.SaveImage(chart_stream, System.Web.UI.DataVisualization.Charting.ChartImageFormat.Png);

                    iTextSharp.text.Image chtImage = iTextSharp.text.Image.GetInstance(chart_stream.GetBuffer());
                    // The humidity chart is given a 390 set height, like the temperature-only
                    // layout. The 80% scaling that follows still sets the final size.
                    chtImage.ScaleAbsoluteHeight(390f);
                    chtImage.ScalePercent(80f);

                    cellH = new PdfPCell(chtImage);
                    cellH.Border = 0;
                    cellH.HorizontalAlignment = 1;
                    cellH.VerticalAlignment = 4;

                    tableHeader1.AddCell(cellH);

                    PdfPTable maintableHeader = new PdfPTable(2);
                    maintableHeader.WidthPercentage = 100;
                    PdfPCell Maincell = new PdfPCell();
                    PdfPCell Maincell2 = new PdfPCell();

                    // Humidity layouts split the page 29% to 71%, slightly wider on the statistics
                    // side than the 25/75 temperature split.
                    maintableHeader.SetTotalWidth(new float[] { getCellWidth(29, pdfDoc), getCellWidth(71, pdfDoc) });
                    Maincell.Border = 0;
                    Maincell.AddElement(tableHeader);
                    maintableHeader.AddCell(Maincell);
                    Maincell2.Border = 0;
                    Maincell2.AddElement(tableHeader1);
                    maintableHeader.AddCell(Maincell2);

                    Paragraph mainPara1 = new Paragraph();
                    mainPara1.Add(maintableHeader);

                    // Only the humidity half is written in this branch. After this paragraph,
                    // control goes straight to closing the document.
                    pdfDoc.Add(mainPara1);
                }
                else
                {
                    // Both tables are written one after the other: temperature first (odd
                    // channels), then humidity (even channels).
                    PdfPTable tableHeader = null;
                    PdfPCell cellHT = null;

                    tableHeader = new PdfPTable(4);
                    cellHT = new PdfPCell();
                    tableHeader.WidthPercentage = 100;
                    tableHeader.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    tableHeader.HorizontalAlignment = 0;

                    cellHT = new PdfPCell(new Phrase("Temp(ºC)", setFont(bfFonts1, 11, Font.NORMAL)));
                    cellHT.FixedHeight = 22f;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Min", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Max", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Avg", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    int ctemp = 1;

                    for (int tmp = 1; tmp <= numberOfChannel; tmp++)
                    {
                        minTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty));
                        maxTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty));

                        if ((tmp % 2) != 0)
                        {
                            cellHT = new PdfPCell(new Phrase("Ch-" + ctemp, font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.Border = 0;
                            cellHT.HorizontalAlignment = 1;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.Border = 0;
                            cellHT.HorizontalAlignment = 1;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.Border = 0;
                            cellHT.HorizontalAlignment = 1;
                            tableHeader.AddCell(cellHT);

                            ctemp += 1;
                        }
                    }

                    PdfPTable tableHeader1 = new PdfPTable(1);
                    tableHeader1.WidthPercentage = 100;
                    tableHeader1.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                    PdfPCell cellH = new PdfPCell();
                    System.IO.MemoryStream chart_stream = new System.IO.MemoryStream();

                    // The temperature chart is requested first. Its image folder clean-up runs
                    // once here, and that one clean-up serves both charts of this build.
                    System.Web.UI.DataVisualization.Charting.Chart chtReport = BindGraph(pdfDoc, myDataset, "Temperature");
                    strimagePath = Server.MapPath("~/Image/");

                    bool exists = System.IO.Directory.Exists(strimagePath);

                    if (!exists)
                    {
                        System.IO.Directory.CreateDirectory(strimagePath);
                    }

                    var webDir = new System.IO.DirectoryInfo(strimagePath);

                    foreach (System.IO.FileInfo file in webDir.GetFiles())
                    {
                        if (file.LastAccessTime < DateTime.Now.AddDays(-2))
                        {
                            file.Delete();
                        }
                    }

                    chtReport.SaveImage(Server.MapPath("~/Image/imgTemperature.png"));

                    chtReport.SaveImage(chart_stream, System.Web.UI.DataVisualization.Charting.ChartImageFormat.Png);

                    iTextSharp.text.Image chtImage = iTextSharp.text.Image.GetInstance(chart_stream.GetBuffer());
                    chtImage.ScaleAbsoluteHeight(590f);
                    chtImage.ScalePercent(80f);
                    cellH = new PdfPCell(chtImage);
                    cellH.Border = 0;
                    cellH.HorizontalAlignment = 1;
                    cellH.VerticalAlignment = 4;

                    tableHeader1.AddCell(cellH);

                    PdfPTable maintableHeader = new PdfPTable(2);
                    maintableHeader.WidthPercentage = 100;
                    PdfPCell Maincell = new PdfPCell();
                    PdfPCell Maincell2 = new PdfPCell();

                    // The temperature half keeps the 25:75 split, and the humidity half below uses
                    // 29:71. So the two blocks in the same report have different column widths.
                    maintableHeader.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc) });
                    Maincell.Border = 0;
                    Maincell.AddElement(tableHeader);
                    maintableHeader.AddCell(Maincell);
                    Maincell2.Border = 0;
                    Maincell2.AddElement(tableHeader1);
                    maintableHeader.AddCell(Maincell2);

                    Paragraph mainPara1 = new Paragraph();
                    mainPara1.Add(maintableHeader);

                    // No NewPage is called before the humidity block. It follows directly on the
                    // same page if there is room.
                    pdfDoc.Add(mainPara1);

                    // The variables are reset and rebuilt for the humidity section. The
                    // temperature section already added to the document is not affected.
                    cellHT = null;
                    tableHeader = null;
                    tableHeader = new PdfPTable(4);
                    cellHT = new PdfPCell();
                    tableHeader.WidthPercentage = 100;
                    tableHeader.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    tableHeader.HorizontalAlignment = 0;

                    cellHT = new PdfPCell(new Phrase("Humid(%RH)", setFont(bfFonts1, 11, Font.NORMAL)));
                    cellHT.FixedHeight = 22f;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Min", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Max", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    cellHT = new PdfPCell(new Phrase("Avg", font1));
                    cellHT.FixedHeight = 22f;
                    cellHT.HorizontalAlignment = 1;
                    cellHT.Border = 0;
                    tableHeader.AddCell(cellHT);

                    // ctemp restarts so the humidity channels are numbered from Ch-1 again.
                    ctemp = 1;

                    // The second loop writes every channel's minimum and maximum into the arrays
                    // again. It produces the same values as the temperature pass.
                    for (int tmp = 1; tmp <= numberOfChannel; tmp++)
                    {
                        minTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty));
                        maxTemp[tmp - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty));

                        if ((tmp % 2) == 0)
                        {
                            cellHT = new PdfPCell(new Phrase("Ch-" + ctemp, font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            cellHT = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + tmp + "])", string.Empty)), 1).ToString("0.0"), font2));
                            cellHT.FixedHeight = 22f;
                            cellHT.HorizontalAlignment = 1;
                            cellHT.Border = 0;
                            tableHeader.AddCell(cellHT);

                            ctemp += 1;
                        }
                    }

                    tableHeader1 = new PdfPTable(1);
                    tableHeader1.WidthPercentage = 100;
                    tableHeader1.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                    cellH = new PdfPCell();
                    // A new stream keeps the humidity PNG bytes apart from the temperature chart's
                    // buffer, which is already embedded in the document.
                    chart_stream = new System.IO.MemoryStream();

                    // The image folder was cleaned earlier in this build, so only the humidity
                    // chart is rendered and saved here.
                    chtReport = BindGraph(pdfDoc, myDataset, "Humidity");

                    // The humidity chart is saved as imgHumidity.png, so both images of this build
                    // remain in the folder side by side.
                    chtReport.SaveImage(Server.MapPath("~/Image/imgHumidity.png"));

                    chtReport.SaveImage(chart_stream, System.Web.UI.DataVisualization.Charting.ChartImageFormat.Png);

                    chtImage = iTextSharp.text.Image.GetInstance(chart_stream.GetBuffer());
                    // Like the humidity-only layout, this chart gets the 390 set height before the
                    // 80% scaling.
                    chtImage.ScaleAbsoluteHeight(390f);
                    chtImage.ScalePercent(80f);
                    cellH = new PdfPCell(chtImage);
                    cellH.Border = 0;
                    cellH.HorizontalAlignment = 1;
                    cellH.VerticalAlignment = 4;

                    tableHeader1.AddCell(cellH);

                    maintableHeader = new PdfPTable(2);
                    maintableHeader.WidthPercentage = 100;
                    Maincell = new PdfPCell();
                    Maincell2 = new PdfPCell();

                    // The humidity half uses the 29:71 split, matching the humidity-only layout.
                    maintableHeader.SetTotalWidth(new float[] { getCellWidth(29, pdfDoc), getCellWidth(71, pdfDoc) });
                    Maincell.Border = 0;
                    Maincell.AddElement(tableHeader);
                    maintableHeader.AddCell(Maincell);
                    Maincell2.Border = 0;
                    Maincell2.AddElement(tableHeader1);
                    maintableHeader.AddCell(Maincell2);

                    mainPara1 = new Paragraph();
                    mainPara1.Add(maintableHeader);

                    // This humidity paragraph is the last content of the method. Nothing further
                    // can be added after the document is closed next.
                    pdfDoc.Add(mainPara1);
                }
            }
            // Close finishes the PDF. Nothing can be added to the document after this line.
            pdfDoc.Close();
            // The dataset is disposed here, so the caller must not use it after this method
            // returns.
            myDataset.Dispose();
        }
        #endregion
    }
}
#pragma warning restore 1591
