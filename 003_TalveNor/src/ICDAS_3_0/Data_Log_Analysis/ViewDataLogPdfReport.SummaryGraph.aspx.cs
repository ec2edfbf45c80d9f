/*
 * Builds the summary page of a data-log PDF report and sends it to the browser as an inline PDF.
 * The channel count and the equipment type are read from the first row of the dataset's first
 * table, and they choose one of three layouts: all channels together, chambers split by odd and
 * even SensorValue columns, or temperature and humidity split the same way. In the last two
 * layouts ParameterType picks one half or both. Each block is an outer two-cell table, with
 * per-channel Min/Max/Avg from DataTable.Compute on the left and, on the right, a BindGraph chart
 * rendered to PNG in memory and also saved under ~/Image. Along the way the page's minTemp and
 * maxTemp arrays are filled for every channel, and at the end the locally created document is
 * closed and the dataset disposed.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using System.Web;
using System.Web.UI.WebControls;
using iTextSharp.text.pdf;
using iTextSharp.text;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using iTextSharp.text.html.simpleparser;
using System.IO;
using System.Data.Common;
using System.Web.UI.DataVisualization.Charting;
using System.Web.UI;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewDataLogPdfReport : System.Web.UI.Page
    {
        /// <summary>
        /// Tables[0] of myDataset must have at least one row and the columns ParameterNo and
        /// Equipment Type. It also needs SensorValue1 through SensorValueN, where N is the
        /// ParameterNo value, because every loop below computes aggregates over those names. The
        /// pdfDoc argument is overwritten at once, so the document the caller passes is never
        /// written to. ParameterType matters only in the DC and final layouts. The six codes of the
        /// first layout ignore it.
        /// </summary>
        private void CreateSummaryGraph(iTextSharp.text.Document pdfDoc,DataSet myDataset,string ParameterType)
        {
            // The page is built on a new Document whose top margin is 200 points. The other
            // margins and the page size come from pageSize, marginLeft, marginRight and
            // marginBottom. Every table below is added to this instance, and this is the instance
            // closed at the end.
            pdfDoc = new iTextSharp.text.Document(pageSize, marginLeft, marginRight, 200, marginBottom);
            // These headers must be set before anything is written to the response. "inline" asks
            // the browser to display the PDF rather than save it. NoCache makes each request
            // produce the report afresh.
            Response.ContentType = "application/pdf";
            // Every report gets this one suggested file name, whatever equipment type or parameter
            // it shows, if the viewer saves it from the browser.
            Response.AddHeader("content-disposition", "inline;filename=ViewDataLogReport.pdf");
            Response.Cache.SetCacheability(HttpCacheability.NoCache);
            // The header and footer are set up on the new document before any content is added to
            // it.
            CreateHeaderFooter(pdfDoc, myDataset);
            // In iTextSharp font style 4 is underline and 0 is normal. The Min/Max/Avg headings in
            // heavy are therefore underlined, while channel rows use light1 without underline.
            iTextSharp.text.Font light = new iTextSharp.text.Font(bfFonts, 12, 4, iTextSharp.text.Color.BLACK);
            // heavy differs from light only in its base font, bfFonts1 rather than bfFonts. Size,
            // style and colour are the same, so both underline their text.
            iTextSharp.text.Font heavy = new iTextSharp.text.Font(bfFonts1, 12, 4, iTextSharp.text.Color.BLACK);
            // light1 is the font of every channel label and every Min/Max/Avg value cell in all
            // layouts. The label-column headings instead use a font from setFont(bfFonts1, 11, 0).
            iTextSharp.text.Font light1 = new iTextSharp.text.Font(bfFonts, 12, 0, iTextSharp.text.Color.BLACK);
            // NoOfCh is the upper bound of every channel loop below, and those loops write minTemp
            // and maxTemp at indexes 0 to NoOfCh - 1. Both arrays must therefore hold at least
            // NoOfCh entries.
            int NoOfCh = 0;
            try
            {
                // ParameterNo is the number of SensorValue columns to summarise. Any exception
                // falls back to 0, including a missing row, a null value (DBNull.ToString() gives
                // an empty string) or non-numeric text. With 0 the channel loops are skipped and
                // each statistics table holds only its heading row.
                NoOfCh = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            }
            catch (Exception)
            {
                NoOfCh = 0;
            }
            // Only the first row's Equipment Type chooses the layout. The codes are compared
            // exactly and case-sensitively, so any other value, including lower case or trailing
            // spaces, goes to the final temperature/humidity layout. Rows[0] is read outside the
            // try above, so an empty first table throws here.
            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "CI"
                || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "PS"
                || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "TC"
                || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "SHC"
                || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "VO"
                || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "LO")
            {
                PdfPTable T1;
                PdfPCell cell = null;
                // There are four columns: label, Min, Max and Avg. Cells fill the table left to
                // right, so each row must add exactly four cells or later values shift into the
                // wrong columns.
                T1 = new PdfPTable(4);
                cell = new PdfPCell();

                // At 100 percent, T1 fills the left cell of mainTable. Its real width therefore
                // follows the split set on mainTable further down, and the four getCellWidth
                // results only fix the ratios between T1's own columns.
                T1.WidthPercentage = 100;
                // LockedWidth is not set, so these widths act as proportions within the 100
                // percent set above, not as absolute sizes.
                T1.SetTotalWidth(new float[] { getCellWidth(11,pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                // 0 is Element.ALIGN_LEFT; the table sits at the left of its enclosing cell.
                T1.HorizontalAlignment = 0;

                // This label cell and the Min, Max and Avg cells after it make up the heading row
                // of four. The label heading has a different font from the three heavy headings
                // beside it.
                cell = new PdfPCell(new Phrase("Temperature (ºC)", setFont(bfFonts1, 11, 0)));
                // The fixed 22-point height keeps every row the same height. Text taller than that
                // is clipped; the row does not grow.
                cell.FixedHeight = 22f;
                // Every stats cell is borderless, so the table shows as aligned text without grid
                // lines. Only the column widths and the fixed row height keep the values lined up.
                cell.Border = Rectangle.NO_BORDER;
                T1.AddCell(cell);

                cell = new PdfPCell(new Phrase("Min", heavy));
                cell.FixedHeight = 22f;
                // Only the Min, Max and Avg cells are centred; the label column stays
                // left-aligned.
                cell.HorizontalAlignment = Element.ALIGN_CENTER;
                cell.Border = Rectangle.NO_BORDER;
                T1.AddCell(cell);

                cell = new PdfPCell(new Phrase("Max", heavy));
                cell.FixedHeight = 22f;
                cell.HorizontalAlignment = Element.ALIGN_CENTER;
                cell.Border = Rectangle.NO_BORDER;
                T1.AddCell(cell);

                cell = new PdfPCell(new Phrase("Avg", heavy));
                cell.FixedHeight = 22f;
                cell.HorizontalAlignment = Element.ALIGN_CENTER;
                cell.Border = Rectangle.NO_BORDER;
                T1.AddCell(cell);

                // chno is the number printed after "Ch-" and advances only when a row is added.
                // This keeps the labels consecutive even in the layouts that skip columns.
                int chno = 1;
                // SensorValue columns are numbered from 1, so i runs from 1 to NoOfCh inclusive
                // while the arrays are indexed from 0 with i - 1. With NoOfCh = 3 the loop reads
                // SensorValue1, SensorValue2 and SensorValue3 and writes indexes 0, 1 and 2.
                for (int i = 1; i <= NoOfCh; i++)
                {
                    // Compute with an empty filter aggregates over every row and skips null cells.
                    // With no rows, or only nulls, MIN returns DBNull, whose ToString is empty, so
                    // the ternary substitutes "0" and the stored value is 0. A SensorValue name
                    // missing from the table makes Compute throw, and nothing in this method
                    // catches it. Each aggregate is evaluated twice, once for the empty test and
                    // once for the value.
                    minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty));
                    // For example, SensorValue1 holding 21.5, null and 24.0 stores 21.5 in
                    // minTemp[0] and 24.0 in maxTemp[0]. The null row is ignored, and AVG over the
                    // same cells is 22.75, which prints as "22.8".
                    maxTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty));
                    // In this layout every channel is listed, so chno always equals i.
                    cell = new PdfPCell(new Phrase("Ch-" + (chno).ToString(), light1));
                    cell.FixedHeight = 22f;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    // In this layout Min and Max are printed unrounded, using the default double
                    // format of the current culture, so 23.456 prints as "23.456". The chamber and
                    // temperature/humidity layouts round them like Avg.
                    cell = new PdfPCell(new Phrase(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)).ToString(), light1));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    // Max is shown in the same unrounded form, so 24.0 prints as "24" with no
                    // decimal, while the Avg cell beside it always shows one decimal place.
                    cell = new PdfPCell(new Phrase(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)).ToString(), light1));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    // Avg is rounded to one decimal and always shows one digit after the
                    // separator: 23.456 becomes "23.5" and 20 becomes "20.0". Math.Round rounds
                    // halves to even, so 2.25 becomes "2.2", not "2.3". The decimal separator
                    // follows the current culture.
                    cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);
                    // In this layout every pass adds a row, so chno ends at NoOfCh + 1. With
                    // NoOfCh = 0 it stays 1 and no channel row exists.
                    chno = chno + 1;
                }
                // Create Temperature Grid
                PdfPTable T2;
                // T2 has a single column whose only cell holds the chart image. T2 is then nested
                // in the right-hand cell of mainTable.
                T2 = new PdfPTable(1);
                T2.WidthPercentage = 100;
                T2.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                PdfPCell cell1 = new PdfPCell();

                // Each chart gets a fresh MemoryStream, so the PNG starts at offset 0 of the
                // buffer that GetInstance reads below.
                MemoryStream memStream = new MemoryStream();
                // BindGraph receives the document, the dataset and a mode string, and this layout
                // passes OnlyTemperature. The DC layouts pass Chamber1 or Chamber2, and the final
                // layouts pass Temperature or Humidity. The returned Chart is only rendered to
                // images here.
                Chart chart1 = BindGraph(pdfDoc, myDataset, "OnlyTemperature");
                // On every request, any file in the Image folder that has not been accessed for
                // more than two days is deleted, whatever created it. GetFiles lists only the top
                // level, so subfolders and their contents are left alone.
                strimagePath = Server.MapPath("~/Image/");
                // The folder is created when missing, so that the pruning loop and the file save
                // below have a directory to work in on first use.
                bool folderExists = Directory.Exists(strimagePath);
                if (!folderExists)
                {
                    System.IO.Directory.CreateDirectory(strimagePath);
                }
                DirectoryInfo info = new DirectoryInfo(strimagePath);
                foreach (var fileInfo in info.GetFiles())
                {
                    // The cutoff is recomputed from local DateTime.Now for each file. A file last
                    // accessed 49 hours ago is deleted, and one accessed 47 hours ago stays. An
                    // old imgTemperature.png may be removed here and then written again straight
                    // after.
                    if (fileInfo.LastAccessTime < DateTime.Now.AddDays(-2))
                        fileInfo.Delete();
                }

                // The same fixed file name is written on every request, so a later report replaces
                // it. The PDF takes its image from memStream below, not from this file.
                chart1.SaveImage(Server.MapPath("~/Image/imgTemperature.png"));
                // SaveImage leaves the stream positioned at its end. GetBuffer reads the backing
                // array regardless of position, so no rewind is needed before it.
                chart1.SaveImage(memStream, ChartImageFormat.Png);
                
                // GetInstance works out the image format from the leading bytes of the array, here
                // the PNG written just above.
                iTextSharp.text.Image img = iTextSharp.text.Image.GetInstance(memStream.GetBuffer());
                img.ScaleAbsoluteHeight(390);
                img.ScalePercent(80f);


                // The cell is built around the image itself. In this layout the image cell keeps
                // the default PdfPCell border, while the chamber and temperature/humidity layouts
                // set NO_BORDER on theirs.
                cell1 = new PdfPCell(img);
                cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                cell1.VerticalAlignment = Element.ALIGN_TOP;
                T2.AddCell(cell1);

                // Add temperature grid and graph
                PdfPTable mainTable = new PdfPTable(2);
                mainTable.WidthPercentage = 100;
                PdfPCell MainCell1 = new PdfPCell();
                PdfPCell MainCell2 = new PdfPCell();
                mainTable.SetTotalWidth(new float[] { getCellWidth(30, pdfDoc), getCellWidth(70, pdfDoc) });
                MainCell1.Border = Rectangle.NO_BORDER;
                // AddElement puts the cell in composite mode, so the nested table keeps its own
                // alignment and widths.
                MainCell1.AddElement(T1);
                // Both cells are added so that the single row is complete. iTextSharp leaves out a
                // row that has fewer cells than the table has columns.
                mainTable.AddCell(MainCell1);
                MainCell2.Border = Rectangle.NO_BORDER;
                MainCell2.AddElement(T2);
                mainTable.AddCell(MainCell2);

                Paragraph paragraph = new Paragraph();
                // The outer table is wrapped in a Paragraph, and the Paragraph is what gets added
                // to the document.
                paragraph.Add(mainTable); //Chart 
                // The document is never opened in this method. It must already be open when this
                // first Add runs, after CreateHeaderFooter, or iTextSharp rejects the content.
                pdfDoc.Add(paragraph);
            }
            else if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "DC")
            {
                
                // ParameterType "0" shows chamber 1 only and "1" shows chamber 2 only. Any other
                // value, null included, reaches the last branch, which adds a chamber 1 block
                // followed by a chamber 2 block.
                if (ParameterType == "0")
                {
                    PdfPTable T1;
                    PdfPCell cell = null;
                    // The chamber 1 stats table has the same four columns, widths and heading
                    // style as the all-channel table. Only the label heading and the columns it
                    // lists differ.
                    T1 = new PdfPTable(4);
                    cell = new PdfPCell();

                    T1.WidthPercentage = 100;
                    T1.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    T1.HorizontalAlignment = 0;

                    // This heading sits over the odd-numbered SensorValue columns, which this
                    // branch treats as chamber 1.
                    cell = new PdfPCell(new Phrase("Chamber 1 (ºC)", setFont(bfFonts1, 11, 0)));
                    cell.FixedHeight = 22f;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Min", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Max", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Avg", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    int chno = 1;
                    for (int i = 1; i <= NoOfCh; i++)
                    {
                        // Every channel fills minTemp and maxTemp, even those the parity test
                        // below leaves out of the table. Both arrays therefore cover all channels
                        // whichever chamber is shown.
                        minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty));
                        maxTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty));
                        // Chamber 1 takes the odd SensorValue columns. chno counts only listed
                        // rows, so labels are renumbered: with NoOfCh = 4, SensorValue1 and
                        // SensorValue3 appear as Ch-1 and Ch-2.
                        if(i % 2 != 0)
                        {
                            cell = new PdfPCell(new Phrase("Ch-" + (chno).ToString(), light1));
                            cell.FixedHeight = 22f;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            // In the chamber layouts Min, Max and Avg are all rounded to one
                            // decimal and shown as "0.0", so 18 prints as "18.0".
                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            // With NoOfCh = 5, rows are added for i = 1, 3 and 5 only. They are
                            // labelled Ch-1 to Ch-3, and chno ends at 4.
                            chno = chno + 1;
                        }
                    }
                    // Create Temperature Grid
                    PdfPTable T2;
                    // This single-column table holds only the chamber 1 chart and sits in the
                    // wider right cell of the outer table.
                    T2 = new PdfPTable(1);
                    T2.WidthPercentage = 100;
                    T2.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                    PdfPCell cell1;

                    // A new stream keeps this chart's PNG at the start of the buffer handed to
                    // GetInstance.
                    MemoryStream memStream = new MemoryStream();
                    // The Chamber1 chart is drawn from the same dataset. It is saved under the
                    // same file name as the temperature charts of the other layouts.
                    Chart chart1 = BindGraph(pdfDoc, myDataset, "Chamber1");
                    // As in every first chart block, the Image folder is created if needed and
                    // pruned of files not accessed for more than two days.
                    strimagePath = Server.MapPath("~/Image/");
                    bool folderExists = Directory.Exists(strimagePath);
                    if (!folderExists)
                    {
                        System.IO.Directory.CreateDirectory(strimagePath);
                    }
                    DirectoryInfo info = new DirectoryInfo(strimagePath);
                    foreach (var fileInfo in info.GetFiles())
                    {
                        if (fileInfo.LastAccessTime < DateTime.Now.AddDays(-2))
                            fileInfo.Delete();
                    }

                    chart1.SaveImage(Server.MapPath("~/Image/imgTemperature.png"));
                    // The PDF embeds this in-memory copy. The file saved just above is a separate
                    // copy and is not read back here.
                    chart1.SaveImage(memStream, ChartImageFormat.Png);

                    iTextSharp.text.Image img = iTextSharp.text.Image.GetInstance(memStream.GetBuffer());
                    // The chamber charts are passed 590 here, while the all-channel and humidity
                    // charts are passed 390.
                    img.ScaleAbsoluteHeight(590);
                    img.ScalePercent(80f);

                    cell1 = new PdfPCell(img);
                    // In the chamber layouts the image cell is borderless, like the stats cells.
                    cell1.Border = Rectangle.NO_BORDER;
                    cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell1.VerticalAlignment = Element.ALIGN_TOP;
                    T2.AddCell(cell1);

                    // Add temperature grid and graph
                    PdfPTable mainTable = new PdfPTable(2);
                    mainTable.WidthPercentage = 100;
                    PdfPCell MainCell1 = new PdfPCell();
                    PdfPCell MainCell2 = new PdfPCell();
                    // A 25/75 split gives the chamber chart a wider share of the page than the
                    // 30/70 all-channel layout.
                    mainTable.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc) });
                    MainCell1.Border = Rectangle.NO_BORDER;
                    MainCell1.AddElement(T1);
                    mainTable.AddCell(MainCell1);
                    MainCell2.Border = Rectangle.NO_BORDER;
                    MainCell2.AddElement(T2);
                    mainTable.AddCell(MainCell2);

                    Paragraph paragraph = new Paragraph();
                    paragraph.Add(mainTable); //Chart 
                    // Only this one block is added in the chamber 1 case, so the report shows
                    // chamber 1 and nothing else before the close.
                    pdfDoc.Add(paragraph);

                }
                else if (ParameterType == "1")
                {
                    PdfPCell cell = null;
                    PdfPTable T1;
                    T1 = new PdfPTable(4);
                    cell = new PdfPCell();

                    T1.WidthPercentage = 100;
                    T1.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    T1.HorizontalAlignment = 0;

                    // The chamber 2 heading sits over the even-numbered SensorValue columns. Its
                    // rows are numbered from Ch-1.
                    cell = new PdfPCell(new Phrase("Chamber 2 (ºC)", setFont(bfFonts1, 11, 0)));
                    cell.FixedHeight = 22f;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Min", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Max", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Avg", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    int chno = 1;
                    // All NoOfCh columns are still aggregated into minTemp and maxTemp, even
                    // though only even ones add table rows. The arrays end up the same whichever
                    // chamber is chosen.
                    for (int i = 1; i <= NoOfCh; i++)
                    {
                        minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty));
                        maxTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty));
                        // Chamber 2 takes the even SensorValue columns, renumbered from Ch-1. With
                        // NoOfCh = 4, SensorValue2 and SensorValue4 appear as Ch-1 and Ch-2. With
                        // NoOfCh = 1 the table has only its heading row.
                        if (i % 2 == 0)
                        {
                            cell = new PdfPCell(new Phrase("Ch-" + (chno).ToString(), light1));
                            cell.FixedHeight = 22f;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);
                            // With NoOfCh = 5, rows come only from i = 2 and 4, labelled Ch-1 and
                            // Ch-2. SensorValue5 is aggregated into the arrays but not listed.
                            chno = chno + 1;
                        }
                    }
                    // Create Temperature Grid
                    PdfPTable T2;
                    // This chart table is built exactly like chamber 1's, but it will hold the
                    // Chamber2 chart.
                    T2 = new PdfPTable(1);
                    T2.WidthPercentage = 100;
                    T2.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                    PdfPCell cell1;

                    MemoryStream memStream = new MemoryStream();
                    // The Chamber2 mode string makes this block's chart differ from the chamber 1
                    // one. Its image is written to a file separate from chamber 1's.
                    Chart chart1 = BindGraph(pdfDoc, myDataset, "Chamber2");
                    strimagePath = Server.MapPath("~/Image/");
                    bool folderExists = Directory.Exists(strimagePath);
                    if (!folderExists)
                    {
                        System.IO.Directory.CreateDirectory(strimagePath);
                    }
                    DirectoryInfo info = new DirectoryInfo(strimagePath);
                    foreach (var fileInfo in info.GetFiles())
                    {
                        if (fileInfo.LastAccessTime < DateTime.Now.AddDays(-2))
                            fileInfo.Delete();
                    }

                    // The chamber 2 chart is saved under its own file name, separate from
                    // imgTemperature.png.
                    chart1.SaveImage(Server.MapPath("~/Image/imgT.png"));
                    chart1.SaveImage(memStream, ChartImageFormat.Png);

                    iTextSharp.text.Image img = iTextSharp.text.Image.GetInstance(memStream.GetBuffer());
                    img.ScaleAbsoluteHeight(590);
                    img.ScalePercent(80f);

                    cell1 = new PdfPCell(img);
                    cell1.Border = Rectangle.NO_BORDER;
                    cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell1.VerticalAlignment = Element.ALIGN_TOP;
                    T2.AddCell(cell1);

                    // Add temperature grid and graph
                    PdfPTable mainTable = new PdfPTable(2);
                    mainTable.WidthPercentage = 100;
                    PdfPCell MainCell1 = new PdfPCell();
                    PdfPCell MainCell2 = new PdfPCell();

                    // The chamber 2 block uses the same 25/75 split as chamber 1, so the two look
                    // alike when shown in separate reports.
                    mainTable.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc) });
                    MainCell1.Border = Rectangle.NO_BORDER;
                    MainCell1.AddElement(T1);
                    mainTable.AddCell(MainCell1);
                    MainCell2.Border = Rectangle.NO_BORDER;
                    MainCell2.AddElement(T2);
                    mainTable.AddCell(MainCell2);

                    Paragraph paragraph = new Paragraph();
                    paragraph.Add(mainTable); //Chart 
                    // Only the chamber 2 block is added in this case.
                    pdfDoc.Add(paragraph);
                }
                else
                {
                    // Here ParameterType is neither "0" nor "1". This branch builds and adds two
                    // complete blocks, chamber 1 first and then chamber 2, each with its own stats
                    // table, chart and outer table.
                    PdfPTable T1;
                    PdfPCell cell = null;
                    T1 = new PdfPTable(4);
                    cell = new PdfPCell();

                    T1.WidthPercentage = 100;
                    T1.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    T1.HorizontalAlignment = 0;

                    cell = new PdfPCell(new Phrase("Chamber 1 (ºC)", setFont(bfFonts1, 11, 0)));
                    cell.FixedHeight = 22f;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Min", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Max", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Avg", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    int chno = 1;
                    // The chamber 1 pass fills minTemp and maxTemp for every column. The chamber 2
                    // pass below writes the same values into them again, since both read the same
                    // table.
                    for (int i = 1; i <= NoOfCh; i++)
                    {
                        minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty));
                        maxTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty));
                        if (i % 2 != 0)
                        {
                            cell = new PdfPCell(new Phrase("Ch-" + (chno).ToString(), light1));
                            cell.FixedHeight = 22f;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            chno = chno + 1;
                        }
                    }
                    // Create Temperature Grid
                    PdfPTable T2;
                    T2 = new PdfPTable(1);
                    T2.WidthPercentage = 100;
                    T2.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                    PdfPCell cell1;

                    MemoryStream memStream = new MemoryStream();
                    // This is the first of two BindGraph calls in this branch. The Chamber1 chart
                    // is rendered before any chamber 2 work starts.
                    Chart chart1 = BindGraph(pdfDoc, myDataset, "Chamber1");
                    strimagePath = Server.MapPath("~/Image/");
                    bool folderExists = Directory.Exists(strimagePath);
                    if (!folderExists)
                    {
                        System.IO.Directory.CreateDirectory(strimagePath);
                    }
                    DirectoryInfo info = new DirectoryInfo(strimagePath);
                    foreach (var fileInfo in info.GetFiles())
                    {
                        if (fileInfo.LastAccessTime < DateTime.Now.AddDays(-2))
                            fileInfo.Delete();
                    }

                    // The chamber 1 chart in this branch goes to imgTemperature.png, the same file
                    // as the chamber 1 only case.
                    chart1.SaveImage(Server.MapPath("~/Image/imgTemperature.png"));
                    chart1.SaveImage(memStream, ChartImageFormat.Png);

                    iTextSharp.text.Image img = iTextSharp.text.Image.GetInstance(memStream.GetBuffer());
                    img.ScaleAbsoluteHeight(590);
                    img.ScalePercent(80f);

                    cell1 = new PdfPCell(img);
                    cell1.Border = Rectangle.NO_BORDER;
                    cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell1.VerticalAlignment = Element.ALIGN_TOP;
                    T2.AddCell(cell1);

                    // Add temperature grid and graph
                    PdfPTable mainTable = new PdfPTable(2);
                    mainTable.WidthPercentage = 100;
                    PdfPCell MainCell1 = new PdfPCell();
                    PdfPCell MainCell2 = new PdfPCell();
                    mainTable.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc) });
                    MainCell1.Border = Rectangle.NO_BORDER;
                    MainCell1.AddElement(T1);
                    mainTable.AddCell(MainCell1);
                    MainCell2.Border = Rectangle.NO_BORDER;
                    MainCell2.AddElement(T2);
                    mainTable.AddCell(MainCell2);

                    Paragraph paragraph = new Paragraph();
                    paragraph.Add(mainTable); //Chart 
                    // The chamber 1 block is placed before the chamber 2 tables are even built.
                    // Whether chamber 2 shares its page depends on the space left after this Add.
                    pdfDoc.Add(paragraph);




                    // Second block of the both-chambers case. The Image folder was already created
                    // and pruned for chamber 1 in this branch, so that step is not repeated.
                    cell = null;
                    // T1 and the other locals declared above get new objects for chamber 2. The
                    // chamber 1 objects already sit inside the added paragraph and must not be
                    // changed or reused.
                    T1 = new PdfPTable(4);
                    cell = new PdfPCell();

                    T1.WidthPercentage = 100;
                    T1.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    T1.HorizontalAlignment = 0;

                    cell = new PdfPCell(new Phrase("Chamber 2 (ºC)", setFont(bfFonts1, 11, 0)));
                    cell.FixedHeight = 22f;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Min", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Max", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Avg", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                     // Restarting at 1 makes the chamber 2 labels begin at Ch-1 again, not
                     // continue from chamber 1.
                     chno = 1;
                    // This is a second full pass over all columns, with rows added for even i
                    // only. With NoOfCh = 4, SensorValue2 and SensorValue4 become Ch-1 and Ch-2.
                    for (int i = 1; i <= NoOfCh; i++)
                    {
                        minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty));
                        maxTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty));
                        if (i % 2 == 0)
                        {
                            cell = new PdfPCell(new Phrase("Ch-" + (chno).ToString(), light1));
                            cell.FixedHeight = 22f;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);
                            chno = chno + 1;
                        }
                    }
                    // Create Temperature Grid
                     T2 = new PdfPTable(1);
                    T2.WidthPercentage = 100;
                    T2.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc)});

                    // A new stream is needed. Writing the second PNG into the old one would append
                    // it after chamber 1's bytes, and GetBuffer would then give GetInstance the
                    // chamber 1 image from the start of the buffer.
                    memStream = new MemoryStream();
                    // chart1 now refers to the Chamber2 chart. The chamber 1 chart has already
                    // been rendered and embedded.
                    chart1 = BindGraph(pdfDoc, myDataset, "Chamber2");
                    // The chamber 2 chart is saved as imgT.png, so it does not replace the
                    // imgTemperature.png written for chamber 1 earlier in the same request.
                    chart1.SaveImage(Server.MapPath("~/Image/imgT.png"));
                    chart1.SaveImage(memStream, ChartImageFormat.Png);

                     img = iTextSharp.text.Image.GetInstance(memStream.GetBuffer());
                    img.ScaleAbsoluteHeight(590);
                    img.ScalePercent(80f);

                    cell1 = new PdfPCell(img);
                    cell1.Border = Rectangle.NO_BORDER;
                    cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell1.VerticalAlignment = Element.ALIGN_TOP;
                    T2.AddCell(cell1);

                    // Add temperature grid and graph
                     mainTable = new PdfPTable(2);
                    mainTable.WidthPercentage = 100;
                    
                     MainCell1 = new PdfPCell();
                     MainCell2 = new PdfPCell();

                    mainTable.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc)});
                    MainCell1.Border = Rectangle.NO_BORDER;
                    MainCell1.AddElement(T1);
                    mainTable.AddCell(MainCell1);
                    MainCell2.Border = Rectangle.NO_BORDER;
                    MainCell2.AddElement(T2);
                    mainTable.AddCell(MainCell2);

                     paragraph = new Paragraph();
                    paragraph.Add(mainTable); //Chart 
                    // This second Add ends the both-chambers branch. Close follows at the end of
                    // the method.
                    pdfDoc.Add(paragraph);
                }
                
            }
            else
            {
                // For all remaining equipment types, odd SensorValue columns are listed as
                // temperature and even ones as humidity. "0" shows temperature only, "1" shows
                // humidity only, and any other value shows both blocks in turn.
                if (ParameterType == "0")
                {
                    // This is the temperature-only case of the final layout. Its stats table is
                    // built like the chamber ones, but under a temperature heading.
                    PdfPTable T1;
                    PdfPCell cell = null;
                    T1 = new PdfPTable(4);
                    cell = new PdfPCell();

                    T1.WidthPercentage = 100;
                    T1.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    T1.HorizontalAlignment = 0;

                    // The heading sits over the odd-numbered SensorValue columns, which this
                    // layout treats as temperature.
                    cell = new PdfPCell(new Phrase("Temp(ºC)", setFont(bfFonts1, 11, 0)));
                    cell.FixedHeight = 22f;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Min", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Max", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Avg", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    int chno = 1;
                    for (int i = 1; i <= NoOfCh; i++)
                    {
                        // minTemp and maxTemp receive every column here as well, so the even,
                        // humidity columns are stored in them next to the temperature ones,
                        // despite the array names.
                        minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty));
                        maxTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty));
                        // Odd columns are the temperature channels; SensorValue1 and SensorValue3
                        // become Ch-1 and Ch-2.
                        if (i % 2 != 0)
                        {
                            cell = new PdfPCell(new Phrase("Ch-" + (chno).ToString(), light1));
                            cell.FixedHeight = 22f;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);
                            // With NoOfCh = 3, rows come from SensorValue1 and SensorValue3, and
                            // chno ends at 3.
                            chno = chno + 1;
                        }
                    }
                    // Create Temperature Grid
                    PdfPTable T2;
                    T2 = new PdfPTable(1);
                    T2.WidthPercentage = 100;
                    T2.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                    PdfPCell cell1;

                    MemoryStream memStream = new MemoryStream();
                    // This layout asks BindGraph for its Temperature mode. The chart is saved to
                    // imgTemperature.png, the same name used by the other layouts' first charts.
                    Chart chart1 = BindGraph(pdfDoc, myDataset, "Temperature");
                    strimagePath = Server.MapPath("~/Image/");
                    bool folderExists = Directory.Exists(strimagePath);
                    if (!folderExists)
                    {
                        System.IO.Directory.CreateDirectory(strimagePath);
                    }
                    DirectoryInfo info = new DirectoryInfo(strimagePath);
                    foreach (var fileInfo in info.GetFiles())
                    {
                        if (fileInfo.LastAccessTime < DateTime.Now.AddDays(-2))
                            fileInfo.Delete();
                    }

                    chart1.SaveImage(Server.MapPath("~/Image/imgTemperature.png"));
                    chart1.SaveImage(memStream, ChartImageFormat.Png);

                    iTextSharp.text.Image img = iTextSharp.text.Image.GetInstance(memStream.GetBuffer());
                    // The temperature chart is passed 590, the same as the chamber charts.
                    img.ScaleAbsoluteHeight(590);
                    img.ScalePercent(80f);

                    cell1 = new PdfPCell(img);
                    cell1.Border = Rectangle.NO_BORDER;
                    cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell1.VerticalAlignment = Element.ALIGN_TOP;
                    T2.AddCell(cell1);

                    // Add temperature grid and graph
                    PdfPTable mainTable = new PdfPTable(2);
                    mainTable.WidthPercentage = 100;
                    PdfPCell MainCell1 = new PdfPCell();
                    PdfPCell MainCell2 = new PdfPCell();
                    // A 25/75 split is used for the temperature block. The humidity blocks use
                    // 29/71, so their stats columns come out slightly wider.
                    mainTable.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc) });
                    MainCell1.Border = Rectangle.NO_BORDER;
                    MainCell1.AddElement(T1);
                    mainTable.AddCell(MainCell1);
                    MainCell2.Border = Rectangle.NO_BORDER;
                    MainCell2.AddElement(T2);
                    mainTable.AddCell(MainCell2);

                    Paragraph paragraph = new Paragraph();
                    paragraph.Add(mainTable); //Chart 
                    // Only the temperature block is added in this case.
                    pdfDoc.Add(paragraph);
                }
                else if (ParameterType == "1")
                {
                    // In the humidity-only case, the cells are built the same way as in the
                    // temperature block but from the even columns.
                    PdfPCell cell = null;
                        PdfPTable T1;
                        T1 = new PdfPTable(4);
                        cell = new PdfPCell();

                        T1.WidthPercentage = 100;
                        T1.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                        T1.HorizontalAlignment = 0;

                        // The label heading reads Humid(%RH). Its rows hold the even-numbered
                        // SensorValue columns.
                        cell = new PdfPCell(new Phrase("Humid(%RH)", setFont(bfFonts1, 11, 0)));
                        cell.FixedHeight = 22f;
                        cell.Border = Rectangle.NO_BORDER;
                        T1.AddCell(cell);

                        cell = new PdfPCell(new Phrase("Min", heavy));
                        cell.FixedHeight = 22f;
                        cell.HorizontalAlignment = Element.ALIGN_CENTER;
                        cell.Border = Rectangle.NO_BORDER;
                        T1.AddCell(cell);

                        cell = new PdfPCell(new Phrase("Max", heavy));
                        cell.FixedHeight = 22f;
                        cell.HorizontalAlignment = Element.ALIGN_CENTER;
                        cell.Border = Rectangle.NO_BORDER;
                        T1.AddCell(cell);

                        cell = new PdfPCell(new Phrase("Avg", heavy));
                        cell.FixedHeight = 22f;
                        cell.HorizontalAlignment = Element.ALIGN_CENTER;
                        cell.Border = Rectangle.NO_BORDER;
                        T1.AddCell(cell);

                        int chno = 1;
                        // Every column is still aggregated into minTemp and maxTemp. Only even i
                        // adds a humidity row.
                        for (int i = 1; i <= NoOfCh; i++)
                        {
                            minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty));
                            maxTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty));
                            // Even columns are the humidity channels, numbered from Ch-1
                            // independently of the temperature channels.
                            if (i % 2 == 0)
                            {
                                cell = new PdfPCell(new Phrase("Ch-" + (chno).ToString(), light1));
                                cell.FixedHeight = 22f;
                                cell.Border = Rectangle.NO_BORDER;
                                T1.AddCell(cell);

                                cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                                cell.FixedHeight = 22f;
                                cell.HorizontalAlignment = Element.ALIGN_CENTER;
                                cell.Border = Rectangle.NO_BORDER;
                                T1.AddCell(cell);

                                cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                                cell.FixedHeight = 22f;
                                cell.HorizontalAlignment = Element.ALIGN_CENTER;
                                cell.Border = Rectangle.NO_BORDER;
                                T1.AddCell(cell);

                                cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                                cell.FixedHeight = 22f;
                                cell.HorizontalAlignment = Element.ALIGN_CENTER;
                                cell.Border = Rectangle.NO_BORDER;
                                T1.AddCell(cell);
                                // With NoOfCh = 4, humidity rows come from SensorValue2 and
                                // SensorValue4, shown as Ch-1 and Ch-2.
                                chno = chno + 1;
                            }
                        }
                        // Create Temperature Grid
                        PdfPTable T2;
                        T2 = new PdfPTable(1);
                        T2.WidthPercentage = 100;
                        T2.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                        PdfPCell cell1 = new PdfPCell();

                        MemoryStream memStream = new MemoryStream();
                        // The Humidity mode for BindGraph selects the humidity chart for this
                        // block.
                        Chart chart1 = BindGraph(pdfDoc, myDataset, "Humidity");
                        strimagePath = Server.MapPath("~/Image/");
                        bool folderExists = Directory.Exists(strimagePath);
                        if (!folderExists)
                        {
                            System.IO.Directory.CreateDirectory(strimagePath);
                        }
                        DirectoryInfo info = new DirectoryInfo(strimagePath);
                        foreach (var fileInfo in info.GetFiles())
                        {
                            if (fileInfo.LastAccessTime < DateTime.Now.AddDays(-2))
                                fileInfo.Delete();
                        }

                        // The humidity chart is saved as imgHumidity.png, so it does not replace
                        // the temperature chart file.
                        chart1.SaveImage(Server.MapPath("~/Image/imgHumidity.png"));
                        chart1.SaveImage(memStream, ChartImageFormat.Png);

                        iTextSharp.text.Image img = iTextSharp.text.Image.GetInstance(memStream.GetBuffer());
                        // The humidity chart is given 390 as its absolute height, against 590 for
                        // the chamber and temperature charts.
                        img.ScaleAbsoluteHeight(390);
                        img.ScalePercent(80f);
                    

                        cell1 = new PdfPCell(img);
                        cell1.Border = Rectangle.NO_BORDER;
                        cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                        cell1.VerticalAlignment = Element.ALIGN_TOP;
                        T2.AddCell(cell1);

                        // Add temperature grid and graph
                        PdfPTable mainTable = new PdfPTable(2);
                        mainTable.WidthPercentage = 100;
                        PdfPCell MainCell1 = new PdfPCell();
                        PdfPCell MainCell2 = new PdfPCell();
                        // The 29/71 split matches the humidity block in the both-parameters case.
                        mainTable.SetTotalWidth(new float[] { getCellWidth(29, pdfDoc), getCellWidth(71, pdfDoc) });
                        MainCell1.Border = Rectangle.NO_BORDER;
                        MainCell1.AddElement(T1);
                        mainTable.AddCell(MainCell1);
                        MainCell2.Border = Rectangle.NO_BORDER;
                        MainCell2.AddElement(T2);
                        mainTable.AddCell(MainCell2);

                        Paragraph paragraph = new Paragraph();
                        paragraph.Add(mainTable); //Chart 
                        // Only the humidity block is added in this case.
                        pdfDoc.Add(paragraph);



                    
                }
                else
                {
                    // With both parameters, the temperature block is built and added first and the
                    // humidity block second. Each becomes its own paragraph in the document.
                    PdfPCell cell = null;
                    PdfPTable T1;
                    T1 = new PdfPTable(4);
                    cell = new PdfPCell();

                    T1.WidthPercentage = 100;
                    T1.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    T1.HorizontalAlignment = 0;

                    cell = new PdfPCell(new Phrase("Temp(ºC)", setFont(bfFonts1, 11, 0)));
                    cell.FixedHeight = 22f;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Min", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Max", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Avg", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    int chno = 1;
                    // The temperature pass lists odd columns and fills minTemp and maxTemp for all
                    // of them.
                    for (int i = 1; i <= NoOfCh; i++)
                    {
                        minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty));
                        maxTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty));
                        if (i % 2 != 0)
                        {
                            cell = new PdfPCell(new Phrase("Ch-" + (chno).ToString(), light1));
                            cell.FixedHeight = 22f;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);
                            chno = chno + 1;
                        }
                    }
                    // Create Temperature Grid
                    PdfPTable T2;
                    T2 = new PdfPTable(1);
                    T2.WidthPercentage = 100;
                    T2.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                    PdfPCell cell1;

                    MemoryStream memStream = new MemoryStream();
                    // The Temperature chart comes first in this branch, and its file name is
                    // shared with the temperature-only case.
                    Chart chart1 = BindGraph(pdfDoc, myDataset, "Temperature");
                    strimagePath = Server.MapPath("~/Image/");
                    bool folderExists = Directory.Exists(strimagePath);
                    if (!folderExists)
                    {
                        System.IO.Directory.CreateDirectory(strimagePath);
                    }
                    DirectoryInfo info = new DirectoryInfo(strimagePath);
                    foreach (var fileInfo in info.GetFiles())
                    {
                        if (fileInfo.LastAccessTime < DateTime.Now.AddDays(-2))
                            fileInfo.Delete();
                    }

                    chart1.SaveImage(Server.MapPath("~/Image/imgTemperature.png"));
                    chart1.SaveImage(memStream, ChartImageFormat.Png);

                    iTextSharp.text.Image img = iTextSharp.text.Image.GetInstance(memStream.GetBuffer());
                    img.ScaleAbsoluteHeight(590);
                    img.ScalePercent(80f);
                    

                    cell1 = new PdfPCell(img);
                    cell1.Border = Rectangle.NO_BORDER;
                    cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell1.VerticalAlignment = Element.ALIGN_TOP;
                    T2.AddCell(cell1);

                    // Add temperature grid and graph
                    PdfPTable mainTable = new PdfPTable(2);
                    mainTable.WidthPercentage = 100;
                    PdfPCell MainCell1 = new PdfPCell();
                    PdfPCell MainCell2 = new PdfPCell();
                    // The temperature block gets 25/75 and the humidity block below gets 29/71.
                    // The two stats tables on the page therefore have slightly different widths.
                    mainTable.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(75, pdfDoc) });
                    MainCell1.Border = Rectangle.NO_BORDER;
                    MainCell1.AddElement(T1);
                    mainTable.AddCell(MainCell1);
                    MainCell2.Border = Rectangle.NO_BORDER;
                    MainCell2.AddElement(T2);
                    mainTable.AddCell(MainCell2);

                    Paragraph paragraph = new Paragraph();
                    paragraph.Add(mainTable); //Chart 
                    // The temperature block is placed before any humidity table is built, so it
                    // comes first in the PDF.
                    pdfDoc.Add(paragraph);




                    // Second block of the both-parameters case: humidity follows temperature. The
                    // Image folder was created and pruned for the temperature block above, so that
                    // step is not repeated.
                    cell = null;
                     // New tables replace the ones held in T1, T2 and mainTable. Those earlier
                     // objects are already part of the added temperature paragraph.
                     T1 = new PdfPTable(4);
                    cell = new PdfPCell();

                    T1.WidthPercentage = 100;
                    T1.SetTotalWidth(new float[] { getCellWidth(11, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                    T1.HorizontalAlignment = 0;

                    cell = new PdfPCell(new Phrase("Humid(%RH)", setFont(bfFonts1, 11, 0)));
                    cell.FixedHeight = 22f;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Min", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Max", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Avg", heavy));
                    cell.FixedHeight = 22f;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = Rectangle.NO_BORDER;
                    T1.AddCell(cell);

                    // Restarting at 1 makes the humidity labels begin at Ch-1 again.
                    chno = 1;
                    // This second pass over all columns adds rows for even i only. minTemp and
                    // maxTemp receive the same values as in the temperature pass.
                    for (int i = 1; i <= NoOfCh; i++)
                    {
                        minTemp[i - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty));
                        maxTemp[i - 1]= Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty));
                        if (i % 2 == 0)
                        {
                            cell = new PdfPCell(new Phrase("Ch-" + (chno).ToString(), light1));
                            cell.FixedHeight = 22f;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + i + "])", string.Empty)), 1).ToString("0.0"), light1));
                            cell.FixedHeight = 22f;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            T1.AddCell(cell);
                            chno = chno + 1;
                        }
                    }
                    // Create Temperature Grid
                     T2 = new PdfPTable(1);
                    T2.WidthPercentage = 100;
                    T2.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc) });
                     cell1 = new PdfPCell();

                     // A new stream makes the humidity PNG start at offset 0. If the temperature
                     // stream were reused, GetBuffer would still begin with the temperature image.
                     memStream = new MemoryStream();
                     // chart1 now holds the Humidity chart. The temperature chart has already been
                     // saved and embedded above.
                     chart1 = BindGraph(pdfDoc, myDataset, "Humidity");
                    
                    // The humidity chart goes to its own file name, so it does not replace the
                    // temperature chart saved earlier in this request.
                    chart1.SaveImage(Server.MapPath("~/Image/imgHumidity.png"));
                    chart1.SaveImage(memStream, ChartImageFormat.Png);

                     img = iTextSharp.text.Image.GetInstance(memStream.GetBuffer());
                    // The humidity chart in this branch is passed 390, the same as in the
                    // humidity-only case.
                    img.ScaleAbsoluteHeight(390);
                    img.ScalePercent(80f);
                    
                    cell1 = new PdfPCell(img);
                    cell1.Border = Rectangle.NO_BORDER;
                    cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell1.VerticalAlignment = Element.ALIGN_TOP;
                    T2.AddCell(cell1);

                    // Add temperature grid and graph
                     mainTable = new PdfPTable(2);
                    mainTable.WidthPercentage = 100;
                     MainCell1 = new PdfPCell();
                     MainCell2 = new PdfPCell();
                    // Same 29/71 split as the humidity-only layout, so the humidity block looks
                    // the same in both cases.
                    mainTable.SetTotalWidth(new float[] { getCellWidth(29, pdfDoc), getCellWidth(71, pdfDoc) });
                    MainCell1.Border = Rectangle.NO_BORDER;
                    MainCell1.AddElement(T1);
                    mainTable.AddCell(MainCell1);
                    MainCell2.Border = Rectangle.NO_BORDER;
                    MainCell2.AddElement(T2);
                    mainTable.AddCell(MainCell2);

                     paragraph = new Paragraph();
                    paragraph.Add(mainTable); //Chart 
                    // This is the last Add before the document is closed, and the humidity block
                    // ends the page content.
                    pdfDoc.Add(paragraph);
                }
                            
              
            }

            // Closing ends the document, and any later Add on it throws. All content must
            // therefore be added before this point.
            pdfDoc.Close();
            // The dataset is disposed here, so callers must not use it after this method returns.
            myDataset.Dispose();
        }
    }
}
