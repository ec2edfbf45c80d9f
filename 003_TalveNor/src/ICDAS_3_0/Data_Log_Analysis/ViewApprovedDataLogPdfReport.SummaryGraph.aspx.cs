/*
 * Builds the approved data-log report as an inline PDF response. The first page holds an
 * approval-history table built from Tables[1]. The pages after it hold per-channel Min, Max and
 * Avg summaries from Tables[0], each paired with a chart image. CreateSummaryGraph sets the
 * response headers, calls CreateHeaderFooter, and reads the channel count and equipment type from
 * the first row of Tables[0]. The equipment type and ParameterType then decide which SensorValue
 * columns are summarised and which graph name is passed to BindGraph. Along the way the method
 * reads page members such as the base fonts, margins and page size, and writes minTemp, maxTemp
 * and strimagePath. It closes the document and disposes the dataset at the end, so the document
 * and dataset cannot be used after it returns.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System.IO;
using System.Web.UI.DataVisualization.Charting;
using System.Data;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewApprovedDataLogPdfReport : System.Web.UI.Page
    {
        /// <summary>
        /// Expects the readings in Tables[0] and the approval rows in Tables[1]. Tables[0] needs
        /// ParameterNo, Equipment Type and SensorValue1 to SensorValueN columns. ParameterType is
        /// only compared with "0" and "1". Any other value, null included, prints both sections for
        /// DC and for unlisted equipment types, and the single-temperature types ignore it. The
        /// pdfDoc argument is reassigned on the first line of the body, so all content goes into
        /// the newly built Document, not into the object the caller passed in.
        /// </summary>
        private void CreateSummaryGraph(Document pdfDoc,DataSet myDataset,string ParameterType)
        {
            // The document is built here with a fixed top margin of 200 points; the other margins
            // come from the page's fields.
            pdfDoc = new Document(pageSize, marginLeft, marginRight, 200, marginBottom);
            // The response is sent as a PDF shown inline in the browser. Caching is turned off so
            // each request gets a freshly built report.
            Response.ContentType = "application/pdf";
            // Content-Disposition "inline" makes the browser display the PDF in place rather than
            // offering a download, and the filename is the one proposed if the user saves it.
            // Response headers can only be set before any of the body has been sent to the client,
            // so these lines stay ahead of the document content.
            Response.AddHeader("content-disposition","inline;filename=ViewApprovedDataLogReport.pdf");
            Response.Cache.SetCacheability(HttpCacheability.NoCache);

            // Header and footer setup runs before any content is added, so whatever it sets on the
            // document applies from the first page.
            CreateHeaderFooter(pdfDoc, myDataset);

            // All four fonts are 12 point and black. testFont and testFont1 are underlined;
            // testFont2 and testFont3 use style 0, the normal style. In the code below, testFont1
            // prints the Min, Max and Avg column headings, testFont2 prints every data value,
            // channel label and blank cell, and testFont3 prints the approval table headings.
            // bfFonts and bfFonts1 are the two base fonts held by the page.
            Font testFont = new Font(bfFonts, 12, Font.UNDERLINE, Color.BLACK);
            Font testFont1 = new Font(bfFonts1, 12, Font.UNDERLINE, Color.BLACK);
            Font testFont2 = new Font(bfFonts, 12, 0, Color.BLACK);
            Font testFont3 = new Font(bfFonts1, 12, 0, Color.BLACK);
            // paraNo is the number of sensor columns, SensorValue1 to SensorValueN, that each
            // summary loop walks. It starts at 0 so the catch below leaves a defined value.
            int paraNo = 0;
            // Converting through ToString first accepts either a stored integer or its text form.
            // A value of 8 or "8" gives 8. A value of "8.0", or a DBNull whose text is "", makes
            // Convert.ToInt32 throw, and the catch takes over.
            try
            {
                // The channel count comes from the first data row. If the table or row is missing,
                // or the value is not an integer, the count falls back to 0. Every summary loop
                // then runs zero times, so only the heading rows are printed.
                paraNo = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            }
            catch (Exception)
            {
                // Any exception is swallowed here, including a missing table or an empty Rows
                // collection. The Equipment Type test further down reads the same first row with
                // no catch, so an empty Tables[0] still ends the method with an exception at that
                // point.
                paraNo = 0;
            }

            // Seven columns: record number, From, To, Reviewer, Date, Approver, Date.
            PdfPTable recordTable = new PdfPTable(7);

            // WidthPercentage 100 stretches the table across the whole width between the left and
            // right margins. The array passed to SetTotalWidth next only decides how that width is
            // shared out among the seven columns.
            recordTable.WidthPercentage = 100;
            // The widths are in the proportion 3:6:6:6:6:6:6, so the number column is half the
            // width of each of the others.
            recordTable.SetTotalWidth(new float[] { getCellWidth(3, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc) });

            // The heading takes two rows. The first row holds "Record" over the number column,
            // then three headings spanning two columns each (1 + 2 + 2 + 2 = 7 cells). The second
            // row holds seven single headings. The cell counts must stay at seven per row or later
            // cells shift into the wrong columns.
            PdfPCell noborder = new PdfPCell(new Phrase("Record", testFont3));
            // This cell has only top and left borders. Its bottom edge stays open so that the "No"
            // cell added in the second heading row appears joined to it.
            noborder.Border = PdfPCell.TOP_BORDER | PdfPCell.LEFT_BORDER;
            // Every cell in this table uses a fixed height of 22 points, so each line is the same
            // height. Text that does not fit in the cell is cut off rather than making the row
            // taller, so long reviewer names or other long text may be clipped.
            noborder.FixedHeight = 22F;
            noborder.HorizontalAlignment = Element.ALIGN_CENTER;
            recordTable.AddCell(noborder);

            // This two-column span sits over the From and To columns of the second heading row.
            noborder = new PdfPCell(new Phrase("Record", testFont3));
            noborder.Colspan = 2;
            // BOX draws all four sides, unlike the open-bottomed cell in the first column.
            noborder.Border = PdfPCell.BOX;
            noborder.FixedHeight = 22F;
            noborder.HorizontalAlignment = Element.ALIGN_CENTER;
            recordTable.AddCell(noborder);

            // "Review" spans the Reviewer column and the first Date column below it.
            noborder = new PdfPCell(new Phrase("Review", testFont3));
            noborder.Colspan = 2;
            noborder.Border = PdfPCell.BOX;
            noborder.FixedHeight = 22F;
            noborder.HorizontalAlignment = Element.ALIGN_CENTER;
            recordTable.AddCell(noborder);

            // "Approve" spans the Approver column and the second Date column. After it, the first
            // heading row has used 1 + 2 + 2 + 2 = 7 columns, so the next AddCell starts the
            // second row.
            noborder = new PdfPCell(new Phrase("Approve", testFont3));
            noborder.Colspan = 2;
            noborder.Border = PdfPCell.BOX;
            noborder.FixedHeight = 22F;
            noborder.HorizontalAlignment = Element.ALIGN_CENTER;
            recordTable.AddCell(noborder);

            // The number column's lower heading cell has only a left border. Together with the top
            // and left border above it, the two cells read as one merged box.
            noborder = new PdfPCell(new Phrase("No", testFont3));
            noborder.Border = PdfPCell.LEFT_BORDER;
            noborder.HorizontalAlignment = Element.ALIGN_CENTER;
            noborder.FixedHeight = 22F;
            recordTable.AddCell(noborder);

            // From and To label the period columns. Each data line fills them from columns 5 and 6
            // of its approval row.
            noborder = new PdfPCell(new Phrase("From", testFont3));
            noborder.Border = PdfPCell.BOX;
            noborder.FixedHeight = 22F;
            noborder.HorizontalAlignment = Element.ALIGN_CENTER;
            recordTable.AddCell(noborder);

            noborder = new PdfPCell(new Phrase("To", testFont3));
            noborder.HorizontalAlignment = Element.ALIGN_CENTER;
            noborder.Border = PdfPCell.BOX;
            noborder.FixedHeight = 22F;
            recordTable.AddCell(noborder);

            // Reviewer and the Date beside it are filled from columns 9 and 10 of the same
            // approval row.
            noborder = new PdfPCell(new Phrase("Reviewer", testFont3));
            noborder.Border = PdfPCell.BOX;
            noborder.FixedHeight = 22F;
            noborder.HorizontalAlignment = Element.ALIGN_CENTER;
            recordTable.AddCell(noborder);

            noborder = new PdfPCell(new Phrase("Date", testFont3));
            noborder.Border = PdfPCell.BOX;
            noborder.FixedHeight = 22F;
            noborder.HorizontalAlignment = Element.ALIGN_CENTER;
            recordTable.AddCell(noborder);

            // Approver and the last Date are filled from columns 4 and 7 of the first row returned
            // by the Select further down. They stay blank when that Select finds nothing.
            noborder = new PdfPCell(new Phrase("Approver", testFont3));
            noborder.Border = PdfPCell.BOX;
            noborder.FixedHeight = 22F;
            noborder.HorizontalAlignment = Element.ALIGN_CENTER;
            recordTable.AddCell(noborder);

            noborder = new PdfPCell(new Phrase("Date", testFont3));
            noborder.HorizontalAlignment = Element.ALIGN_CENTER;
            noborder.Border = PdfPCell.BOX;
            noborder.FixedHeight = 22F;
            recordTable.AddCell(noborder);

            // With no approval rows, one line of seven blank bordered cells is added so the table
            // still shows an empty row under its headings.
            if (myDataset.Tables[1].Rows.Count == 0)
            {
                // NumberOfColumns is 7 here, so the loop completes exactly one row. iText does not
                // draw a table row that is left with fewer cells than the table has columns, so
                // all seven cells are needed for the empty line to show.
                for (int i = 0; i < recordTable.NumberOfColumns; i++)
                {
                    // An empty Phrase still produces a full bordered cell at the fixed 22-point
                    // height, so the blank line matches the height of a real data line.
                    noborder = new PdfPCell(new Phrase("", testFont2));
                    noborder.HorizontalAlignment = Element.ALIGN_CENTER;
                    noborder.Border = PdfPCell.BOX;
                    noborder.FixedHeight = 22F;
                    recordTable.AddCell(noborder);
                }
            }
            else
            {
                // Rows are visited in the order Tables[1] holds them, and nothing here sorts them.
                // The printed order is therefore the order in which the data layer returned them.
                for (int i = 0; i < myDataset.Tables[1].Rows.Count; i++)
                {
                    // Only rows whose fourth column is "A" get a line. The record number is i + 1,
                    // so it follows the row's position in the whole table, not the count of
                    // printed lines. If rows 0 and 2 pass and row 1 does not, the numbers shown
                    // are 1 and 3.
                    if (myDataset.Tables[1].Rows[i][3].ToString() == "A")
                    {
                        // The test on column 3 just above is an exact, case-sensitive string
                        // match. Values such as "a" or "A " with a trailing space are skipped. A
                        // DBNull turns into "" through ToString, so it is skipped as well.
                        noborder = new PdfPCell(new Phrase((i + 1).ToString(), testFont2));
                        noborder.Border = PdfPCell.BOX;
                        noborder.HorizontalAlignment = Element.ALIGN_CENTER;
                        noborder.FixedHeight = 22F;
                        recordTable.AddCell(noborder);

                        // The period start and end, and the review date, are parsed from their
                        // text form. An empty or non-date value throws. Output uses day-month-year
                        // with 24-hour time, for example "05-03-2024 14:30".
                        noborder = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[1].Rows[i][5].ToString()).ToString("dd-MM-yyyy HH:mm"), testFont2));
                        // Each date cell goes through three steps: ToString, Convert.ToDateTime,
                        // then the fixed output pattern. The result always prints in the same
                        // form, whatever form the stored text had.
                        noborder.Border = PdfPCell.BOX;
                        noborder.FixedHeight = 22F;
                        noborder.HorizontalAlignment = Element.ALIGN_CENTER;
                        recordTable.AddCell(noborder);

                        // Column 6 supplies the To value in the same way as From.
                        // Convert.ToDateTime on a string uses the server's current culture. A
                        // stored text value whose day and month are both 12 or below is read in
                        // that culture's order before it is reprinted as day-month-year.
                        noborder = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[1].Rows[i][6].ToString()).ToString("dd-MM-yyyy HH:mm"), testFont2));
                        noborder.HorizontalAlignment = Element.ALIGN_CENTER;
                        noborder.Border = PdfPCell.BOX;
                        noborder.FixedHeight = 22F;
                        recordTable.AddCell(noborder);

                        // Column 9 is printed as plain text with no parsing, under the Reviewer
                        // heading. A DBNull value prints as an empty cell rather than failing.
                        noborder = new PdfPCell(new Phrase(myDataset.Tables[1].Rows[i][9].ToString(), testFont2));
                        noborder.Border = PdfPCell.BOX;
                        noborder.FixedHeight = 22F;
                        noborder.HorizontalAlignment = Element.ALIGN_CENTER;
                        recordTable.AddCell(noborder);

                        // Column 10 goes under the first Date heading. Unlike column 9, it must
                        // parse as a date, so an empty value here throws and stops the whole
                        // report.
                        noborder = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[1].Rows[i][10].ToString()).ToString("dd-MM-yyyy HH:mm"), testFont2));
                        noborder.Border = PdfPCell.BOX;
                        noborder.FixedHeight = 22F;
                        noborder.HorizontalAlignment = Element.ALIGN_CENTER;
                        recordTable.AddCell(noborder);

                        // The reviewer name and date come from the first row with the same
                        // FromDateTime and ToDateTime and ReviewedApproved 'A'. The filter
                        // compares the text form of both dates. If no row matches, two empty cells
                        // go in their place so every line still has seven cells.
                        DataRow[] drsParameter = myDataset.Tables[1].Select("FromDateTime='" + myDataset.Tables[1].Rows[i]["FromDateTime"].ToString() + "' and ToDateTime='" + myDataset.Tables[1].Rows[i]["ToDateTime"].ToString() + "' and ReviewedApproved='A'");

                        // The filter string is built by inserting the current row's FromDateTime
                        // and ToDateTime text into the expression, so whether rows match depends
                        // on that text form. Count() is the LINQ extension over the returned
                        // DataRow array. An empty array gives 0 and takes the blank-cell path.
                        if (drsParameter.Count() > 0)
                        {
                            // When several rows match, only the first one Select returns is used.
                            // Its column 4 fills the Approver cell, and the next cell takes its
                            // column 7 for the second Date.
                            noborder = new PdfPCell(new Phrase(drsParameter[0][4].ToString(), testFont2));
                            noborder.Border = PdfPCell.BOX;
                            noborder.FixedHeight = 22F;
                            noborder.HorizontalAlignment = Element.ALIGN_CENTER;
                            recordTable.AddCell(noborder);

                            // Column 7 of the matched row must parse as a date. An empty value
                            // throws even though the row itself matched the filter.
                            noborder = new PdfPCell(new Phrase(Convert.ToDateTime(drsParameter[0][7].ToString()).ToString("dd-MM-yyyy HH:mm"), testFont2));
                            noborder.HorizontalAlignment = Element.ALIGN_CENTER;
                            noborder.Border = PdfPCell.BOX;
                            noborder.FixedHeight = 22F;
                            recordTable.AddCell(noborder);
                        }
                        else
                        {
                            noborder = new PdfPCell(new Phrase("", testFont2));
                            noborder.Border = PdfPCell.BOX;
                            noborder.FixedHeight = 22F;
                            noborder.HorizontalAlignment = Element.ALIGN_CENTER;
                            recordTable.AddCell(noborder);

                            noborder = new PdfPCell(new Phrase("", testFont2));
                            noborder.HorizontalAlignment = Element.ALIGN_CENTER;
                            noborder.Border = PdfPCell.BOX;
                            noborder.FixedHeight = 22F;
                            recordTable.AddCell(noborder);
                        }
                    }
                }
            }

            // HeaderRows is not set on this table. If the approval table runs past one page, its
            // two heading rows print only once, at the top of the first part.
            pdfDoc.Add(recordTable);
            // The sensor summary and graphs always start on a fresh page after the approval table.
            pdfDoc.NewPage();

            // For these equipment types, every sensor is listed under a single temperature
            // heading, and one "OnlyTemperature" graph is drawn.
            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "CI" || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "PS" || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "TC" || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "SHC" || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "VO" || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "LO")
            {
                // The Equipment Type text is taken from row 0 only and compared exactly, so every
                // row is treated as sharing that one type. Each branch builds the same summary
                // shape: a heading row with a label followed by Min, Max and Avg, then one row of
                // four cells for each printed channel.
                PdfPTable timeTable1 = null;
                PdfPCell table1 = null;
                // The table has four columns: label, Min, Max and Avg. Every channel adds exactly
                // four cells, so rows stay aligned. If a cell were dropped, the later figures
                // would shift one column to the left.
                timeTable1 = new PdfPTable(4);
                table1 = new PdfPCell();

                timeTable1.WidthPercentage = 100;
                // The summary table's columns are in the proportion 11:5:5:5, giving the channel
                // label about twice the width of each figure.
                timeTable1.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                // Alignment 0 places the summary table at the left of its cell.
                timeTable1.HorizontalAlignment = 0;

                // The section heading uses a font from setFont rather than one of the four fonts
                // created above. It sits in the label column of the heading row.
                table1 = new PdfPCell(new Phrase("Temperature (ºC)", setFont(bfFonts1, 11, 0)));
                table1.FixedHeight = 22F;
                // Border 0 removes every border, so the summary reads as a plain list, unlike the
                // boxed approval table.
                table1.Border = 0;
                timeTable1.AddCell(table1);

                table1 = new PdfPCell(new Phrase("Min", testFont1));
                table1.FixedHeight = 22F;
                // HorizontalAlignment 1 is Element.ALIGN_CENTER, so each heading centres over the
                // figures below it.
                table1.HorizontalAlignment = 1;
                table1.Border = 0;
                timeTable1.AddCell(table1);

                table1 = new PdfPCell(new Phrase("Max", testFont1));
                table1.FixedHeight = 22F;
                table1.HorizontalAlignment = 1;
                table1.Border = 0;
                timeTable1.AddCell(table1);

                table1 = new PdfPCell(new Phrase("Avg", testFont1));
                table1.FixedHeight = 22F;
                table1.HorizontalAlignment = 1;
                table1.Border = 0;
                timeTable1.AddCell(table1);

                // ch counts printed channels and i counts sensor columns. In this branch every
                // sensor is printed, so the two stay equal.
                int ch = 1;
                // The loop runs from 1 to paraNo inclusive because the sensor columns are numbered
                // from SensorValue1. When paraNo is 0 the loop does not run, and only the heading
                // row appears.
                for (int i = 1; i <= paraNo; i++)
                {
                    minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty));
                    // Each Compute expression is evaluated twice: once to test for an empty result
                    // and once to get the value. For example, with readings 20.1, 22.4 and 21.0,
                    // MAX gives 22.4 here.
                    maxTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty));

                    // Channel labels use ch, not i. In this branch the two are always equal,
                    // because every sensor prints.
                    table1 = new PdfPCell(new Phrase("Ch-" + ch.ToString(), testFont2));
                    table1.FixedHeight = 22F;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);
                    // In this branch Min and Max are printed with the default double format,
                    // without rounding, so 23.456 shows as "23.456". Only Avg is rounded to one
                    // decimal.
                    table1 = new PdfPCell(new Phrase(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty)).ToString(), testFont2));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);
                    // Max uses the same default double format as Min. A column whose largest
                    // reading is 21 prints "21" with no decimal point, while the Avg cell beside
                    // it prints "21.0".
                    table1 = new PdfPCell(new Phrase(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty)).ToString(), testFont2));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);
                    // With readings 20.1, 22.4 and 21.0, AVG is 21.1666…. Math.Round to one place
                    // gives 21.2, and the "0.0" format prints "21.2". The format also forces a
                    // trailing zero, so 20 prints "20.0".
                    table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);
                    // ch advances only after the full four-cell row for a channel has been added.
                    ch = ch + 1;
                }

                // A one-column table wraps the chart image so that the image can be placed as one
                // element in the right-hand layout cell.
                PdfPTable table = new PdfPTable(1);

                table.WidthPercentage = 100;
                // The single width value gives the single column the table's whole width.
                table.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });

                PdfPCell cell = new PdfPCell();

                MemoryStream mem = new MemoryStream();
                // BindGraph receives the document, the dataset and the graph name
                // "OnlyTemperature". The other branches pass "Chamber1", "Chamber2", "Temperature"
                // or "Humidity". The call comes after the loop, so minTemp and maxTemp already
                // hold values for every sensor when it runs.
                Chart chartCellDetails = BindGraph(pdfDoc, myDataset, "OnlyTemperature");

                // Before the chart is saved, the image folder is created if missing. Files in it
                // that were last accessed more than two days ago are deleted, which keeps the
                // folder from growing with every report.
                strimagePath = Server.MapPath("~/Image/");
                // strimagePath is not declared in this method, so the mapped folder path is stored
                // on the page instance, and each branch sets it again before using it.
                bool exists = System.IO.Directory.Exists(strimagePath);
                // CreateDirectory is only reached when the folder is missing. CreateDirectory also
                // succeeds on a folder that already exists, so the check only avoids an extra
                // call.
                if (!exists)
                    System.IO.Directory.CreateDirectory(strimagePath);

                DirectoryInfo di = new DirectoryInfo(strimagePath);
                // GetFiles lists only the files directly inside the folder, not those in
                // subfolders. Every file there is a candidate for deletion, not only chart images.
                foreach (FileInfo file in di.GetFiles())
                {
                    // The cutoff is local time minus two days, the same clock LastAccessTime uses.
                    // A file last accessed 49 hours ago is deleted, while one accessed 47 hours
                    // ago stays. The charts for this request are saved after this loop, so the
                    // loop never removes them.
                    if (file.LastAccessTime < DateTime.Now.AddDays(-2))
                        file.Delete();
                }

                // The chart is written both to a fixed file name on disk and to the memory stream.
                // Only the memory copy is placed in the PDF.
                chartCellDetails.SaveImage(Server.MapPath("~/Image/imgTemperature.png"));
                // Saving to the stream writes the PNG bytes and leaves the stream's position at
                // the end. That is why the whole buffer is read below rather than reading onward
                // from the current position.
                chartCellDetails.SaveImage(mem, ChartImageFormat.Png);


                // GetBuffer returns the stream's whole backing array without rewinding, so the
                // stream position does not matter here.
                iTextSharp.text.Image itextImage = iTextSharp.text.Image.GetInstance(mem.GetBuffer());
                // ScalePercent is applied after ScaleAbsoluteHeight, so the later percent call
                // sets the final image size.
                itextImage.ScaleAbsoluteHeight(390);
                // ScalePercent works from the image's own width and height, not from the height
                // requested just above. For example, a chart 800 wide and 400 high ends up 640 by
                // 320 on the page.
                itextImage.ScalePercent(80f);

                cell = new PdfPCell(itextImage);
                // Alignment 1 centres the image horizontally inside its cell.
                cell.HorizontalAlignment = 1;
                // Alignment 1 is horizontal centre and 4 is vertical top in iText's Element
                // constants.
                cell.VerticalAlignment = 4;
                // This graph cell keeps the default PdfPCell border. The chamber, temperature and
                // humidity graph cells in the other branches set Border to 0.
                table.AddCell(cell);


               // The summary table and the graph sit side by side in a two-column table, here
               // split 30 to 70. DC and temperature layouts use 25 to 75, and humidity uses 29 to
               // 71.
               PdfPTable myTable3 = new PdfPTable(2);
                // Both layout cells set Border to 0, so the summary and the graph sit side by side
                // without a frame around either.
                myTable3.WidthPercentage = 100;
                PdfPCell cell11 = new PdfPCell();
                PdfPCell cell12 = new PdfPCell();

                // The two widths share the page width 30:70 between the summary column and the
                // graph column.
                myTable3.SetTotalWidth(new float[] { getCellWidth(30, pdfDoc), getCellWidth(70, pdfDoc) });
                cell11.Border = 0;
                // AddElement places the nested table inside the cell's own content, so the nested
                // table's WidthPercentage of 100 now means the full width of this cell, not of the
                // page.
                cell11.AddElement(timeTable1);
                myTable3.AddCell(cell11);
                cell12.Border = 0;
                cell12.AddElement(table);
                myTable3.AddCell(cell12);

                // The layout table is wrapped in a paragraph before it is added to the document.
                Paragraph para3 = new Paragraph();
                para3.Add(myTable3);

                // This paragraph comes after the page break that follows the approval table, so
                // this layout begins on the second page.
                pdfDoc.Add(para3);
            }
            else if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "DC")
            {
                // ParameterType "0" prints only the upper chamber and "1" only the lower chamber.
                // Any other value prints both, upper first.
                if (ParameterType == "0")
                {
                    // Upper chamber only: the summary lists the odd-numbered sensors, and the
                    // graph is requested from BindGraph under the name "Chamber1".
                    PdfPTable timeTable1 = null;
                    PdfPCell table1 = null;

                    timeTable1 = new PdfPTable(4);
                    table1 =new PdfPCell();

                    timeTable1.WidthPercentage = 100;
                    timeTable1.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    timeTable1.HorizontalAlignment = 0;
                    // The "Upper Chamber" heading sits in the label column, above the odd-numbered
                    // channel rows.
                    table1 = new PdfPCell(new Phrase("Upper Chamber", setFont(bfFonts1, 11, 0)));
                    table1.FixedHeight = 22F;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Min", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Max", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Avg", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);


                    int ch = 1;

                    // Every sensor is still visited, so minTemp and maxTemp get a value at each
                    // index; only the printing is filtered by parity. For example, with paraNo 6,
                    // sensors 1, 3 and 5 print and sensors 2, 4 and 6 are read but not shown.
                    for (int i = 1; i <= paraNo; i++)
                    {
                        minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty));
                        maxTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty));

                        // For DC equipment the sensors alternate between chambers. Odd-numbered
                        // sensors belong to the upper chamber, so sensors 1, 3 and 5 print as
                        // Ch-1, Ch-2 and Ch-3.
                        if (i % 2 != 0)
                        {
                            // ch counts printed rows only, so it advances on odd sensors alone.
                            // Sensor 5 is the third row printed and shows as Ch-3.
                            table1 = new PdfPCell(new Phrase("Ch-" + ch.ToString(), testFont2));
                            table1.FixedHeight = 22F;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            // Each figure is rounded to one decimal and formatted "0.0", so 23.456
                            // becomes "23.5" and 20 becomes "20.0". Math.Round rounds exact
                            // midpoints to the even digit by default.
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            // Max goes through the same round-and-format step as Min, so a maximum
                            // of 30 prints as "30.0".
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            // AVG is the mean of the column's non-null values, because DataTable
                            // aggregates skip DBNull. For example, a column holding 20.0, 22.0 and
                            // one null averages 21.0, not 14.0.
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            ch = ch + 1;
                        }
                    }

                    // The graph table is built as in the first branch. Only the chart name, the
                    // saved file name, the requested height and the cell border differ.
                    PdfPTable table = new PdfPTable(1);
                    table.WidthPercentage = 100;
                    table.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });

                    MemoryStream mem = new MemoryStream();
                    // The name "Chamber1" is passed to BindGraph together with the upper-chamber
                    // summary built above.
                    Chart chartCellDetails = BindGraph(pdfDoc, myDataset, "Chamber1");

                    strimagePath = Server.MapPath("~/Image/");
                    bool exists = System.IO.Directory.Exists(strimagePath);
                    if (!exists)
                        System.IO.Directory.CreateDirectory(strimagePath);

                    DirectoryInfo di = new DirectoryInfo(strimagePath);
                    foreach (FileInfo file in di.GetFiles())
                    {
                        if (file.LastAccessTime < DateTime.Now.AddDays(-2))
                            file.Delete();
                    }

                    // The upper-chamber chart writes the same imgTemperature.png file that the
                    // temperature layouts use, while the lower chamber writes imgT.png. A later
                    // save to the same name replaces the earlier file.
                    chartCellDetails.SaveImage(Server.MapPath("~/Image/imgTemperature.png"));
                    chartCellDetails.SaveImage(mem, ChartImageFormat.Png);

                    iTextSharp.text.Image itextImage = iTextSharp.text.Image.GetInstance(mem.GetBuffer());
                    // DC chamber and temperature graphs request a height of 590, while humidity
                    // and the single-temperature graph request 390.
                    itextImage.ScaleAbsoluteHeight(590);
                    itextImage.ScalePercent(80f);


                    PdfPCell cell = new PdfPCell(itextImage);
                    // Border 0 leaves the chart without a frame inside its cell.
                    cell.Border = 0;
                    cell.HorizontalAlignment = 1;
                    cell.VerticalAlignment = 4;
                    table.AddCell(cell);


                    PdfPTable myTable3 = new PdfPTable(2);
                    myTable3.WidthPercentage = 100;
                    PdfPCell cell11 = new PdfPCell();
                    PdfPCell cell12 = new PdfPCell();

                    // The 25:75 split gives the graph a larger share of the width than the 30:70
                    // single-temperature layout does.
                    myTable3.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc) });
                    cell11.Border = 0;
                    cell11.AddElement(timeTable1);
                    myTable3.AddCell(cell11);
                    cell12.Border = 0;
                    cell12.AddElement(table);
                    myTable3.AddCell(cell12);

                    Paragraph para3 = new Paragraph();
                    para3.Add(myTable3);

                    // Only this one section is added in this case. The method then goes straight
                    // on to close the document.
                    pdfDoc.Add(para3);
                }
                else if (ParameterType == "1")
                {
                    // Lower chamber only: the summary lists the even-numbered sensors, and the
                    // graph is requested as "Chamber2". For example, with paraNo 5, sensors 2 and
                    // 4 print as Ch-1 and Ch-2, so an odd sensor count gives one fewer lower
                    // channel than upper.
                    PdfPCell table1 = null;
                    PdfPTable timeTable1 = new PdfPTable(4);
                    table1 = new PdfPCell();
                    timeTable1.WidthPercentage = 100;
                    timeTable1.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    timeTable1.HorizontalAlignment = 0;
                    table1 = new PdfPCell(new Phrase("Lower Chamber", setFont(bfFonts1, 11, 0)));
                    table1.FixedHeight = 22F;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Min", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Max", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Avg", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    int ch = 1;

                    // Odd sensors are still read into minTemp and maxTemp even though they are not
                    // printed in this section.
                    for (int i = 1; i <= paraNo; i++)
                    {
                        minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty));
                        maxTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty));

                        // Even-numbered sensors belong to the lower chamber, and ch restarts at 1.
                        // Sensors 2, 4 and 6 print as Ch-1, Ch-2 and Ch-3.
                        if (i % 2 == 0)
                        {

                            table1 = new PdfPCell(new Phrase("Ch-" + ch.ToString(), testFont2));
                            table1.FixedHeight = 22F;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            ch = ch + 1;
                        }
                    }

                    PdfPTable table = new PdfPTable(1);
                    table.WidthPercentage = 100;
                    table.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });


                    MemoryStream mem = new MemoryStream();
                    // "Chamber2" is the name passed to BindGraph together with the even-sensor
                    // summary.
                    Chart chartCellDetails = BindGraph(pdfDoc, myDataset, "Chamber2");

                    strimagePath = Server.MapPath("~/Image/");
                    bool exists = System.IO.Directory.Exists(strimagePath);
                    if (!exists)
                        System.IO.Directory.CreateDirectory(strimagePath);

                    DirectoryInfo di = new DirectoryInfo(strimagePath);
                    foreach (FileInfo file in di.GetFiles())
                    {
                        if (file.LastAccessTime < DateTime.Now.AddDays(-2))
                            file.Delete();
                    }


                    // This chart is saved as imgT.png rather than imgTemperature.png, so it is
                    // kept apart from the upper-chamber file.
                    chartCellDetails.SaveImage(Server.MapPath("~/Image/imgT.png"));
                    chartCellDetails.SaveImage(mem, ChartImageFormat.Png);

                    iTextSharp.text.Image itextImage = iTextSharp.text.Image.GetInstance(mem.GetBuffer());
                    // The lower-chamber graph requests the same 590 height as the upper one. As
                    // before, the 80 percent scale below decides the size that reaches the page.
                    itextImage.ScaleAbsoluteHeight(590);
                    itextImage.ScalePercent(80f);

                    PdfPCell cell = new PdfPCell(itextImage);
                    cell.Border = 0;
                    cell.HorizontalAlignment = 1;
                    cell.VerticalAlignment = 4;
                    table.AddCell(cell);


                    PdfPTable myTable3 = new PdfPTable(2);
                    myTable3.WidthPercentage = 100;
                    PdfPCell cell11 = new PdfPCell();
                    PdfPCell cell12 = new PdfPCell();

                    // The widths use the same 25:75 split as the upper-chamber layout.
                    myTable3.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc) });
                    cell11.Border = 0;
                    cell11.AddElement(timeTable1);
                    myTable3.AddCell(cell11);
                    cell12.Border = 0;
                    cell12.AddElement(table);
                    myTable3.AddCell(cell12);

                    Paragraph para3 = new Paragraph();
                    para3.Add(myTable3);
                    // The section is added straight after the earlier content. No NewPage call
                    // comes before it, so it continues on the page where the page break above left
                    // off.
                    pdfDoc.Add(para3);
                }
                else
                {
                    // Both chambers: the upper section is built and added in full, then the lower
                    // section is built with the same variables. For example, with paraNo 4, the
                    // upper list shows sensors 1 and 3 and the lower list shows sensors 2 and 4,
                    // each numbered Ch-1 and Ch-2.
                    PdfPTable timeTable1 = null;
                    PdfPCell table1 = null;
                    timeTable1 = new PdfPTable(4);
                    table1 = new PdfPCell();
                    timeTable1.WidthPercentage = 100;
                    timeTable1.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    timeTable1.HorizontalAlignment = 0;
                    table1 = new PdfPCell(new Phrase("Upper Chamber", setFont(bfFonts1, 11, 0)));
                    table1.FixedHeight = 22F;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Min", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Max", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Avg", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    int ch = 1;

                    for (int i = 1; i <= paraNo; i++)
                    {
                        minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty));
                        maxTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty));

                        if (i % 2 != 0)
                        {
                            table1 = new PdfPCell(new Phrase("Ch-" + ch.ToString(), testFont2));
                            table1.FixedHeight = 22F;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            ch = ch + 1;
                        }
                    }
                    PdfPTable table = new PdfPTable(1);
                    table.WidthPercentage = 100;
                    table.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });


                    MemoryStream mem = new MemoryStream();
                    // "Chamber1" is built first, so the upper chamber's graph comes before the
                    // lower one in the document.
                    Chart chartCellDetails = BindGraph(pdfDoc, myDataset, "Chamber1");
                    strimagePath = Server.MapPath("~/Image/");
                    bool exists = System.IO.Directory.Exists(strimagePath);
                    if (!exists)
                        System.IO.Directory.CreateDirectory(strimagePath);

                    DirectoryInfo di = new DirectoryInfo(strimagePath);
                    foreach (FileInfo file in di.GetFiles())
                    {
                        // In this branch the cleanup runs once, before either chart file is
                        // written. Neither of this request's two images can be removed by it.
                        if (file.LastAccessTime < DateTime.Now.AddDays(-2))
                            file.Delete();
                    }

                    chartCellDetails.SaveImage(Server.MapPath("~/Image/imgTemperature.png"));
                    chartCellDetails.SaveImage(mem, ChartImageFormat.Png);

                    iTextSharp.text.Image itextImage = iTextSharp.text.Image.GetInstance(mem.GetBuffer());
                    itextImage.ScaleAbsoluteHeight(590);
                    itextImage.ScalePercent(80f);

                    PdfPCell cell = new PdfPCell(itextImage);
                    cell.Border = 0;
                    cell.HorizontalAlignment = 1;
                    cell.VerticalAlignment = 4;
                    table.AddCell(cell);

                    PdfPTable myTable3 = new PdfPTable(2);
                    myTable3.WidthPercentage = 100;
                    PdfPCell cell11 = new PdfPCell();
                    PdfPCell cell12 = new PdfPCell();

                    myTable3.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc) });
                    cell11.Border = 0;
                    cell11.AddElement(timeTable1);
                    myTable3.AddCell(cell11);
                    cell12.Border = 0;
                    cell12.AddElement(table);
                    myTable3.AddCell(cell12);

                    Paragraph para3 = new Paragraph();
                    para3.Add(myTable3);

                    // No NewPage call separates the two sections, so the lower-chamber layout
                    // follows the upper one directly in the document flow.
                    pdfDoc.Add(para3);

                    // The second section reuses the variables of the first. The first section has
                    // already been added to the document, so rebuilding the tables here does not
                    // change it.
                    table1 = null;
                    timeTable1 = new PdfPTable(4);
                    table1 = new PdfPCell();
                    timeTable1.WidthPercentage = 100;
                    timeTable1.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    timeTable1.HorizontalAlignment = 0;
                    table1 = new PdfPCell(new Phrase("Lower Chamber", setFont(bfFonts1, 11, 0)));
                    table1.FixedHeight = 22F;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Min", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Max", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Avg", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    // ch is reset to 1 here. Without the reset, the lower list would carry on from
                    // where the upper list stopped; with paraNo 4 it would start at Ch-3.
                    ch = 1;

                    for (int i = 1; i <= paraNo; i++)
                    {
                        // This second pass writes into minTemp and maxTemp again. Because it reads
                        // the same columns, it stores the same values as the first pass.
                        minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty));
                        maxTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty));

                        if (i % 2 == 0)
                        {

                            table1 = new PdfPCell(new Phrase("Ch-" + ch.ToString(), testFont2));
                            table1.FixedHeight = 22F;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            ch = ch + 1;
                        }
                    }

                    // New table, stream and chart objects take the place of the first section's
                    // objects, which are already part of the document.
                    table = new PdfPTable(1);
                    table.WidthPercentage = 100;
                    table.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });


                    mem = new MemoryStream();
                    // BindGraph is called a second time, now for "Chamber2". The upper chamber's
                    // image was already taken from its own stream and added above.
                    chartCellDetails = BindGraph(pdfDoc, myDataset, "Chamber2");

                    // No folder check or cleanup is done here because the first section of this
                    // branch already did both.
                    chartCellDetails.SaveImage(Server.MapPath("~/Image/imgT.png"));
                    chartCellDetails.SaveImage(mem, ChartImageFormat.Png);

                    // GetBuffer is called on the new stream, so this image holds only the
                    // lower-chamber chart.
                    itextImage = iTextSharp.text.Image.GetInstance(mem.GetBuffer());
                    itextImage.ScaleAbsoluteHeight(590);
                    itextImage.ScalePercent(80f);


                    cell = new PdfPCell(itextImage);
                    cell.Border = 0;
                    cell.HorizontalAlignment = 1;
                    cell.VerticalAlignment = 4;
                    table.AddCell(cell);

                    myTable3 = new PdfPTable(2);
                    myTable3.WidthPercentage = 100;
                    cell11 = new PdfPCell();
                    cell12 = new PdfPCell();

                    // The widths use the same 25:75 split as the upper section.
                    myTable3.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc) });
                    cell11.Border = 0;
                    cell11.AddElement(timeTable1);
                    myTable3.AddCell(cell11);
                    cell12.Border = 0;
                    cell12.AddElement(table);
                    myTable3.AddCell(cell12);

                    para3 = new Paragraph();
                    para3.Add(myTable3);

                    // The lower-chamber layout is the last content added in the DC branch.
                    pdfDoc.Add(para3);
                }
            }
            else
            {
                // ParameterType "0" prints only temperature and "1" only humidity. Any other value
                // prints both, temperature first.
                if (ParameterType == "0")
                {
                    // Temperature only: the summary lists the odd sensors under "Temp(ºC)", and
                    // the graph is requested as "Temperature". Any equipment type that is neither
                    // "DC" nor in the single-temperature list ends up in this branch, including an
                    // empty value.
                    PdfPCell table1 = null;
                    PdfPTable timeTable1 = new PdfPTable(4);
                    table1 = new PdfPCell();

                    timeTable1.WidthPercentage = 100;
                    timeTable1.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    timeTable1.HorizontalAlignment = 0;
                    table1 = new PdfPCell(new Phrase("Temp(ºC)", setFont(bfFonts1, 11, 0)));
                    table1.FixedHeight = 22F;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Min", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Max", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Avg", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    int ch = 1;

                    for (int i = 1; i <= paraNo; i++)
                    {
                        minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty));
                        maxTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty));

                        // The same odd/even split applies to other equipment: odd sensors are
                        // temperature, even sensors are humidity. Each group is numbered from
                        // Ch-1.
                        if (i % 2 != 0)
                        {
                            // For example, with paraNo 8, sensors 1, 3, 5 and 7 print as Ch-1 to
                            // Ch-4.
                            table1 = new PdfPCell(new Phrase("Ch-" + ch.ToString(), testFont2));
                            table1.FixedHeight = 22F;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            ch = ch + 1;
                        }
                    }

                    PdfPTable table = new PdfPTable(1);
                    table.WidthPercentage = 100;
                    table.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });


                    MemoryStream mem = new MemoryStream();
                    // The "Temperature" chart is saved below as imgTemperature.png, the same file
                    // name the other temperature-style charts use.
                    Chart chartCellDetails = BindGraph(pdfDoc, myDataset, "Temperature");

                    strimagePath = Server.MapPath("~/Image/");
                    bool exists = System.IO.Directory.Exists(strimagePath);
                    if (!exists)
                        System.IO.Directory.CreateDirectory(strimagePath);

                    DirectoryInfo di = new DirectoryInfo(strimagePath);
                    foreach (FileInfo file in di.GetFiles())
                    {
                        if (file.LastAccessTime < DateTime.Now.AddDays(-2))
                            file.Delete();
                    }

                    chartCellDetails.SaveImage(Server.MapPath("~/Image/imgTemperature.png"));
                    chartCellDetails.SaveImage(mem, ChartImageFormat.Png);


                    iTextSharp.text.Image itextImage = iTextSharp.text.Image.GetInstance(mem.GetBuffer());
                    // Temperature graphs request a height of 590, humidity graphs 390. In both
                    // cases the 80 percent scale that follows sets the final size.
                    itextImage.ScaleAbsoluteHeight(590);
                    itextImage.ScalePercent(80f);

                    PdfPCell cell = new PdfPCell(itextImage);
                    cell.Border = 0;
                    cell.HorizontalAlignment = 1;
                    cell.VerticalAlignment = 4;
                    table.AddCell(cell);

                    PdfPTable myTable3 = new PdfPTable(2);
                    myTable3.WidthPercentage = 100;
                    PdfPCell cell11 = new PdfPCell();
                    PdfPCell cell12 = new PdfPCell();

                    // The temperature layout uses 25:75; the humidity layout uses 29:71.
                    myTable3.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc) });
                    cell11.Border = 0;
                    cell11.AddElement(timeTable1);
                    myTable3.AddCell(cell11);
                    cell12.Border = 0;
                    cell12.AddElement(table);
                    myTable3.AddCell(cell12);

                    Paragraph para3 = new Paragraph();
                    para3.Add(myTable3);
                    // Only the temperature section is added before the document is closed.
                    pdfDoc.Add(para3);
                }
                else if (ParameterType == "1")
                {
                    // Humidity only: the summary lists the even sensors under "Humid(%RH)", and
                    // the graph is requested as "Humidity".
                    PdfPCell table1 = null;
                    PdfPTable timeTable1 = new PdfPTable(4);
                    table1 = new PdfPCell();
                    timeTable1.WidthPercentage = 100;
                    timeTable1.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    timeTable1.HorizontalAlignment = 0;
                    table1 = new PdfPCell(new Phrase("Humid(%RH)", setFont(bfFonts1, 11, 0)));
                    table1.FixedHeight = 22F;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Min", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Max", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Avg", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    int ch = 1;

                    for (int i = 1; i <= paraNo; i++)
                    {
                        minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty));
                        maxTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty));

                        // Even-numbered sensors are the humidity channels here, matching the
                        // "Humid(%RH)" heading and the Humidity graph.
                        if (i % 2 == 0)
                        {
                            table1 = new PdfPCell(new Phrase("Ch-" + ch.ToString(), testFont2));
                            table1.FixedHeight = 22F;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            ch = ch + 1;
                        }
                    }

                    PdfPTable table = new PdfPTable(1);
                    table.WidthPercentage = 100;
                    table.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });


                    MemoryStream mem = new MemoryStream();
                    Chart chartCellDetails = BindGraph(pdfDoc, myDataset, "Humidity");

                    // The folder check and cleanup run here too, because no earlier section in
                    // this case has done them.
                    strimagePath = Server.MapPath("~/Image/");
                    bool exists = System.IO.Directory.Exists(strimagePath);
                    if (!exists)
                        System.IO.Directory.CreateDirectory(strimagePath);

                    DirectoryInfo di = new DirectoryInfo(strimagePath);
                    foreach (FileInfo file in di.GetFiles())
                    {
                        if (file.LastAccessTime < DateTime.Now.AddDays(-2))
                            file.Delete();
                    }

                    // The humidity chart is written to imgHumidity.png, a file of its own in
                    // ~/Image/.
                    chartCellDetails.SaveImage(Server.MapPath("~/Image/imgHumidity.png"));
                    chartCellDetails.SaveImage(mem, ChartImageFormat.Png);


                    iTextSharp.text.Image itextImage = iTextSharp.text.Image.GetInstance(mem.GetBuffer());
                    itextImage.ScaleAbsoluteHeight(390);
                    itextImage.ScalePercent(80f);

                    PdfPCell cell = new PdfPCell(itextImage);
                    cell.Border = 0;
                    cell.HorizontalAlignment = 1;
                    cell.VerticalAlignment = 4;
                    table.AddCell(cell);

                    PdfPTable myTable3 = new PdfPTable(2);
                    myTable3.WidthPercentage = 100;
                    PdfPCell cell11 = new PdfPCell();
                    PdfPCell cell12 = new PdfPCell();

                    // The 29:71 split gives the summary column a little more room than the 25:75
                    // temperature layout does.
                    myTable3.SetTotalWidth(new float[] { getCellWidth(29, pdfDoc), getCellWidth(71, pdfDoc) });
                    cell11.Border = 0;
                    cell11.AddElement(timeTable1);
                    myTable3.AddCell(cell11);
                    cell12.Border = 0;
                    cell12.AddElement(table);
                    myTable3.AddCell(cell12);

                    Paragraph para3 = new Paragraph();
                    para3.Add(myTable3);

                    pdfDoc.Add(para3);
                }
                else
                {
                    // Both sections: temperature is built and added first, then humidity is built
                    // with reused variables, the same way as in the DC case.
                    PdfPCell table1 = null;
                    PdfPTable timeTable1 = new PdfPTable(4);
                    table1 = new PdfPCell();
                    timeTable1.WidthPercentage = 100;
                    timeTable1.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    timeTable1.HorizontalAlignment = 0;
                    table1 = new PdfPCell(new Phrase("Temp(ºC)", setFont(bfFonts1, 11, 0)));
                    table1.FixedHeight = 22F;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Min", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Max", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Avg", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    int ch = 1;

                    for (int i = 1; i <= paraNo; i++)
                    {
                        minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty));
                        maxTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty));

                        if (i % 2 != 0)
                        {
                            table1 = new PdfPCell(new Phrase("Ch-" + ch.ToString(), testFont2));
                            table1.FixedHeight = 22F;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            ch = ch + 1;
                        }
                    }

                    PdfPTable table = new PdfPTable(1);
                    table.WidthPercentage = 100;
                    table.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });


                    MemoryStream mem = new MemoryStream();
                    Chart chartCellDetails = BindGraph(pdfDoc, myDataset, "Temperature");

                    strimagePath = Server.MapPath("~/Image/");
                    bool exists = System.IO.Directory.Exists(strimagePath);
                    if (!exists)
                        System.IO.Directory.CreateDirectory(strimagePath);

                    DirectoryInfo di = new DirectoryInfo(strimagePath);
                    foreach (FileInfo file in di.GetFiles())
                    {
                        if (file.LastAccessTime < DateTime.Now.AddDays(-2))
                            file.Delete();
                    }

                    chartCellDetails.SaveImage(Server.MapPath("~/Image/imgTemperature.png"));
                    chartCellDetails.SaveImage(mem, ChartImageFormat.Png);

                    iTextSharp.text.Image itextImage = iTextSharp.text.Image.GetInstance(mem.GetBuffer());
                    itextImage.ScaleAbsoluteHeight(590);
                    itextImage.ScalePercent(80f);

                    PdfPCell cell = new PdfPCell(itextImage);
                    cell.Border = 0;
                    cell.HorizontalAlignment = 1;
                    cell.VerticalAlignment = 4;
                    table.AddCell(cell);


                    PdfPTable myTable3 = new PdfPTable(2);
                    myTable3.WidthPercentage = 100;
                    PdfPCell cell11 = new PdfPCell();
                    PdfPCell cell12 = new PdfPCell();

                    myTable3.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc) });
                    cell11.Border = 0;
                    cell11.AddElement(timeTable1);
                    myTable3.AddCell(cell11);
                    cell12.Border = 0;
                    cell12.AddElement(table);
                    myTable3.AddCell(cell12);

                    Paragraph para3 = new Paragraph();
                    para3.Add(myTable3);

                    // The temperature layout is now in the document. The code below builds the
                    // humidity section.
                    pdfDoc.Add(para3);

                    table1 = null;
                    timeTable1 = new PdfPTable(4);
                    table1 = new PdfPCell();
                    timeTable1.WidthPercentage = 100;
                    timeTable1.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    timeTable1.HorizontalAlignment = 0;
                    table1 = new PdfPCell(new Phrase("Humid(%RH)", setFont(bfFonts1, 11, 0)));
                    table1.FixedHeight = 22F;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Min", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Max", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    table1 = new PdfPCell(new Phrase("Avg", testFont1));
                    table1.FixedHeight = 22F;
                    table1.HorizontalAlignment = 1;
                    table1.Border = 0;
                    timeTable1.AddCell(table1);

                    // ch restarts at 1, so the humidity channels are numbered from Ch-1.
                    ch = 1;

                    for (int i = 1; i <= paraNo; i++)
                    {
                        minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty));
                        maxTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty));

                        if (i % 2 == 0)
                        {
                            table1 = new PdfPCell(new Phrase("Ch-" + ch.ToString(), testFont2));
                            table1.FixedHeight = 22F;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            table1 = new PdfPCell(new Phrase((Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i.ToString() + "])", string.Empty)), 1)).ToString("0.0"), testFont2));
                            table1.FixedHeight = 22F;
                            table1.HorizontalAlignment = 1;
                            table1.Border = 0;
                            timeTable1.AddCell(table1);
                            ch = ch + 1;
                        }
                    }

                    table = new PdfPTable(1);
                    table.WidthPercentage = 100;
                    table.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                    // This empty cell is replaced by the image cell a few lines below.
                    cell = new PdfPCell();

                    // The image folder already exists and was cleaned by the temperature section
                    // above, so the humidity chart is saved directly.
                    mem = new MemoryStream();
                    // The humidity graph is built second, so it follows the temperature graph in
                    // the document.
                    chartCellDetails = BindGraph(pdfDoc, myDataset, "Humidity");
                    chartCellDetails.SaveImage(Server.MapPath("~/Image/imgHumidity.png"));
                    chartCellDetails.SaveImage(mem, ChartImageFormat.Png);

                    itextImage = iTextSharp.text.Image.GetInstance(mem.GetBuffer());
                    // The humidity graph requests a height of 390, the same as in the
                    // humidity-only case.
                    itextImage.ScaleAbsoluteHeight(390);
                    itextImage.ScalePercent(80f);

                    cell = new PdfPCell(itextImage);
                    cell.Border = 0;
                    cell.HorizontalAlignment = 1;
                    cell.VerticalAlignment = 4;
                    table.AddCell(cell);

                    myTable3 = new PdfPTable(2);
                    myTable3.WidthPercentage = 100;
                    cell11 = new PdfPCell();
                    cell12 = new PdfPCell();

                    // The widths use the same 29:71 split as the humidity-only layout.
                    myTable3.SetTotalWidth(new float[] { getCellWidth(29, pdfDoc), getCellWidth(71, pdfDoc) });
                    cell11.Border = 0;
                    cell11.AddElement(timeTable1);
                    myTable3.AddCell(cell11);
                    cell12.Border = 0;
                    cell12.AddElement(table);
                    myTable3.AddCell(cell12);

                    para3 = new Paragraph();
                    para3.Add(myTable3);

                    // This is the last content added. Everything after it only finishes the
                    // document and releases the dataset.
                    pdfDoc.Add(para3);
                }
            }

            // Closing the document finishes the PDF. Nothing can be added to it after this point.
            pdfDoc.Close();
            // The dataset is disposed only after all tables and graphs have read from it.
            myDataset.Dispose();
        }


    }
}
