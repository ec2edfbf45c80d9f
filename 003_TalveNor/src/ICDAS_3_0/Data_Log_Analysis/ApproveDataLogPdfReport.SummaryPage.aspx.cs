/*
 * Builds the summary section of a data-log approval PDF from a DataSet whose first table holds
 * sensor readings and equipment details and whose second table holds record and review entries.
 * CreateSummaryPage first writes a record/review table from the second table and starts a new
 * page. It then computes the minimum, maximum and average of each SensorValue column with
 * DataTable.Compute and lays the results out in one or two side-by-side blocks. Which block each
 * sensor lands in, and which headings appear, depends on the Equipment Type text in the first
 * reading row and on the AVDLParameterType value held in session state.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Drawing;
using System.Data.OleDb;
using System.Web.Configuration;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System.Net.Mail;
using System.Web.Services;
using System.Web.Script;
using System.Web.UI.DataVisualization.Charting;
using System.Web.Script.Serialization;
using System.Drawing.Printing;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ApproveDataLogPdfReport : System.Web.UI.Page
    {
        /// <summary>
        /// Writes two parts into pdfDoc in a fixed order: the record/review table, then, after a
        /// page break, the per-channel statistics. Tables[0] must have at least one row with
        /// ParameterNo and Equipment Type columns plus SensorValue1..SensorValueN columns, and
        /// Tables[1] must exist. Because the Equipment Type lookup further down sits outside any
        /// try, an empty Tables[0] throws there rather than producing an empty page.
        /// </summary>
        private void CreateSummaryPage(iTextSharp.text.Document pdfDoc, DataSet myDataset)
        {
            // The FontBold pair uses the UNDERLINE style, so headings set with it are underlined
            // rather than bold. The bfFonts1 pair is used for the record table headings and the
            // first set of Minimum/Maximum/Average headings. The bfFonts pair is used for data
            // values, blank cells and the humidity headings.
            iTextSharp.text.Font FontBold = new iTextSharp.text.Font(bfFonts, 12, iTextSharp.text.Font.UNDERLINE, iTextSharp.text.Color.BLACK);
            iTextSharp.text.Font FontNormal = new iTextSharp.text.Font(bfFonts, 12, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK);

            iTextSharp.text.Font FontBold2 = new iTextSharp.text.Font(bfFonts1, 12, iTextSharp.text.Font.UNDERLINE, iTextSharp.text.Color.BLACK);
            iTextSharp.text.Font FontNormal2 = new iTextSharp.text.Font(bfFonts1, 12, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK);

            // ParameterNo in the first reading row gives the channel count N. Every statistics
            // loop runs over sensor indices 1..N, so the table must contain columns SensorValue1
            // through SensorValueN.
            int ParameterNumber = 0;
            try
            {
                ParameterNumber = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());                
            }
            catch (Exception)
            {
                // A missing row or column, or a non-numeric value, leaves the count at 0, so every
                // channel loop below runs zero times and only headings are written.
                ParameterNumber = 0;
            }

            // table is the left statistics block and table1 the right one. Each has four columns,
            // so every row is complete only after exactly four cells: label, Minimum, Maximum and
            // Average.
            iTextSharp.text.pdf.PdfPTable table = new PdfPTable(4);
            PdfPCell cell = null;
            table = new PdfPTable(4);
            cell = new PdfPCell();
            table.WidthPercentage = 80;
            // The label column gets getCellWidth(8) and each value column getCellWidth(6); the
            // left block is aligned left.
            table.SetTotalWidth(new float[] { getCellWidth(8, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc) });
            table.HorizontalAlignment = Element.ALIGN_LEFT;

            iTextSharp.text.pdf.PdfPTable table1 = new PdfPTable(4);
            PdfPCell cell1 = new PdfPCell();
            // The right block uses the same column sizes as the left one but is aligned right.
            table1.WidthPercentage = 80;
            table1.SetTotalWidth(new float[] { getCellWidth(8, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc) });
            table1.HorizontalAlignment = Element.ALIGN_RIGHT;

            // tbl is the record/review table, with five columns whose first, narrower column
            // (getCellWidth(3)) holds the running number. Its header has two rows. The first row
            // is Record, then Record spanning two columns, then Review spanning two columns, which
            // fills 1+2+2 = 5 columns. The second row is No, From, To, Reviewer and Date.
            iTextSharp.text.pdf.PdfPTable tbl = new iTextSharp.text.pdf.PdfPTable(5);
            tbl.WidthPercentage = 100;
            tbl.SetTotalWidth(new float[] { getCellWidth(3, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc) });

            PdfPCell tblCell = new PdfPCell(new Phrase("Record", FontNormal2));
            // This Record cell has only top and left borders, and the No cell below it has only a
            // left border, so the two read as one merged cell with no line between them.
            tblCell.Border = iTextSharp.text.Rectangle.TOP_BORDER | iTextSharp.text.Rectangle.LEFT_BORDER;
            tblCell.FixedHeight = 22;
            tblCell.HorizontalAlignment = Element.ALIGN_CENTER;
            tbl.AddCell(tblCell);

            tblCell = new PdfPCell(new Phrase("Record", FontNormal2));
            tblCell.Colspan = 2;
            tblCell.Border = iTextSharp.text.Rectangle.BOX;
            tblCell.FixedHeight = 22;
            tblCell.HorizontalAlignment = Element.ALIGN_CENTER;
            tbl.AddCell(tblCell);

            tblCell = new PdfPCell(new Phrase("Review", FontNormal2));
            tblCell.Colspan = 2;
            tblCell.Border = iTextSharp.text.Rectangle.BOX;
            tblCell.FixedHeight = 22;
            tblCell.HorizontalAlignment = Element.ALIGN_CENTER;
            tbl.AddCell(tblCell);

            tblCell = new PdfPCell(new Phrase("No", FontNormal2));
            tblCell.Border = iTextSharp.text.Rectangle.LEFT_BORDER;
            tblCell.HorizontalAlignment = Element.ALIGN_CENTER;
            tblCell.FixedHeight = 22;
            tbl.AddCell(tblCell);

            tblCell = new PdfPCell(new Phrase("From", FontNormal2));
            tblCell.Border = iTextSharp.text.Rectangle.BOX;
            tblCell.FixedHeight = 22;
            tblCell.HorizontalAlignment = Element.ALIGN_CENTER;
            tbl.AddCell(tblCell);

            tblCell = new PdfPCell(new Phrase("To", FontNormal2));
            tblCell.HorizontalAlignment = Element.ALIGN_CENTER;
            tblCell.Border = iTextSharp.text.Rectangle.BOX;
            tblCell.FixedHeight = 22;
            tbl.AddCell(tblCell);

            tblCell = new PdfPCell(new Phrase("Reviewer", FontNormal2));
            tblCell.Border = iTextSharp.text.Rectangle.BOX;
            tblCell.FixedHeight = 22;
            tblCell.HorizontalAlignment = Element.ALIGN_CENTER;
            tbl.AddCell(tblCell);

            tblCell = new PdfPCell(new Phrase("Date", FontNormal2));
            tblCell.Border = iTextSharp.text.Rectangle.BOX;
            tblCell.FixedHeight = 22;
            tblCell.HorizontalAlignment = Element.ALIGN_CENTER;
            tbl.AddCell(tblCell);

            // With no review entries, one row of five blank boxed cells is added (NumberOfColumns
            // is 5), so the table still shows an empty data line.
            if (myDataset.Tables[1].Rows.Count == 0)
            {
                for (int ii = 0; ii < tbl.NumberOfColumns; ii++)
                {
                    tblCell = new PdfPCell(new Phrase("", FontNormal));
                    tblCell.HorizontalAlignment = Element.ALIGN_CENTER;
                    tblCell.Border = iTextSharp.text.Rectangle.BOX;
                    tblCell.FixedHeight = 22;
                    tbl.AddCell(tblCell);
                }
            }
            else
            {
                // Count1 numbers only the rows whose column 3 equals "R". With markers R, X, R the
                // printed numbers are 1 and 2. Rows with any other marker are skipped, and if none
                // match, no data row is written at all.
                int Count1 = 1;
                for (int ii = 0; ii < myDataset.Tables[1].Rows.Count; ii++)
                {
                    if (myDataset.Tables[1].Rows[ii][3].ToString() == "R")
                    {
                        tblCell = new PdfPCell(new Phrase(Count1.ToString(), FontNormal));
                        tblCell.Border = iTextSharp.text.Rectangle.BOX;
                        tblCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        tblCell.FixedHeight = 22;
                        tbl.AddCell(tblCell);

                        // Columns 5 and 6 are printed under From and To, column 4 under Reviewer
                        // and column 7 under Date. Each date text goes through Convert.ToDateTime
                        // and is printed as day-month-year with 24-hour time. Empty or unparsable
                        // text throws and ends the method before anything is added to pdfDoc.
                        tblCell = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[1].Rows[ii][5].ToString()).ToString("dd-MM-yyyy HH:mm"), FontNormal));
                        tblCell.Border = iTextSharp.text.Rectangle.BOX;
                        tblCell.FixedHeight = 22;
                        tblCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        tbl.AddCell(tblCell);

                        tblCell = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[1].Rows[ii][6].ToString()).ToString("dd-MM-yyyy HH:mm"), FontNormal));
                        tblCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        tblCell.Border = iTextSharp.text.Rectangle.BOX;
                        tblCell.FixedHeight = 22;
                        tbl.AddCell(tblCell);

                        tblCell = new PdfPCell(new Phrase(myDataset.Tables[1].Rows[ii][4].ToString(), FontNormal));
                        tblCell.Border = iTextSharp.text.Rectangle.BOX;
                        tblCell.FixedHeight = 22;
                        tblCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        tbl.AddCell(tblCell);

                        tblCell = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[1].Rows[ii][7].ToString()).ToString("dd-MM-yyyy HH:mm"), FontNormal));
                        tblCell.Border = iTextSharp.text.Rectangle.BOX;
                        tblCell.FixedHeight = 22;
                        tblCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        tbl.AddCell(tblCell);

                        Count1 = Count1 + 1;
                    }
                }
            }

            // The record table is added before the page break, so the statistics that follow start
            // on a fresh page.
            pdfDoc.Add(tbl);
            pdfDoc.NewPage();

            // Parameter types 0 and 2 get a label for the left block: Upper Chamber when the
            // equipment type text contains DC, otherwise Temperature. For type 1 nothing is built
            // here, so cell is still the empty PdfPCell created earlier and the left block's first
            // label cell is blank.
            if (Session["AVDLParameterType"].ToString() == "0" || Session["AVDLParameterType"].ToString() == "2")
            {
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                    cell = new PdfPCell(new Phrase("Upper Chamber ", setFont(bfFonts1, 11, iTextSharp.text.Font.NORMAL)));
                else
                    cell = new PdfPCell(new Phrase("Temperature (ºC)", setFont(bfFonts1, 11, iTextSharp.text.Font.NORMAL)));
            }
            cell.FixedHeight = 22;
            cell.Border = 0;
            table.AddCell(cell);

            // These Minimum, Maximum and Average headings plus the label cell above make up the
            // left block's first four-cell row.
            cell = new PdfPCell(new Phrase("Minimum", FontBold2));
            cell.FixedHeight = 22;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            cell.Border = 0;
            table.AddCell(cell);

            cell = new PdfPCell(new Phrase("Maximum", FontBold2));
            cell.FixedHeight = 22;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            cell.Border = 0;
            table.AddCell(cell);

            cell = new PdfPCell(new Phrase("Average", FontBold2));
            cell.FixedHeight = 22;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            cell.Border = 0;
            table.AddCell(cell);

            // count1 and count2 number the Ch- labels of the left and right blocks separately.
            // When sensors alternate between the blocks, each block's channels therefore start
            // from Ch-1.
            int count1 = 1;
            int count2 = 1;

            // Taken only for parameter types 1 and 2 when the equipment type text contains CI, PS,
            // TC, SHC, DC, VO or LO. Contains is a substring test, so PSH also matches PS. Every
            // other combination, including every type 0 case, goes to the else branch further
            // down.
            if ((myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CI")
                   || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PS")
                   || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("TC")
                   || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("SHC")
                   || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC")
                   || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("VO")
                   || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("LO"))
                   && (Session["AVDLParameterType"].ToString() == "1" || Session["AVDLParameterType"].ToString() == "2"))
            {
                // Equipment whose type text contains DC, PSH or CO splits its sensors between the
                // two blocks. Any other matching equipment puts every sensor in the left block and
                // gives the right block one blank row.
                if ((myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC")
                    || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH")
                    || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO")))
                {
                    // The right block is headed Lower Chamber for DC equipment and Humidity
                    // otherwise. The four heading cells fill its first row.
                    if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                        cell = new PdfPCell(new Phrase("Lower Chamber", setFont(bfFonts1, 11, iTextSharp.text.Font.NORMAL)));
                    else
                        cell = new PdfPCell(new Phrase("Humidity(%RH)", setFont(bfFonts1, 11, iTextSharp.text.Font.NORMAL)));
                    cell.FixedHeight = 22;
                    cell.Border = 0;
                    table1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Minimum", FontBold2));
                    cell.FixedHeight = 22;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = 0;
                    table1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Maximum", FontBold2));
                    cell.FixedHeight = 22;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = 0;
                    table1.AddCell(cell);

                    cell = new PdfPCell(new Phrase("Average", FontBold2));
                    cell.FixedHeight = 22;
                    cell.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell.Border = 0;
                    table1.AddCell(cell);

                    // Odd sensor indices go to the left block and even ones to the right. With
                    // ParameterNumber 4, SensorValue1 is left Ch-1, SensorValue2 is right Ch-1,
                    // SensorValue3 is left Ch-2 and SensorValue4 is right Ch-2. An odd count
                    // leaves the left block one row longer.
                    for (int ii = 1; ii <= ParameterNumber; ii++)
                    {
                        if (ii % 2 != 0)
                        {
                            cell = new PdfPCell(new Phrase("Ch-" + count1, FontNormal));
                            cell.FixedHeight = 22;
                            cell.Border = 0;
                            table.AddCell(cell);

                            // Compute evaluates the aggregate over every row of Tables[0], since
                            // the filter is empty. When the column has no non-null values the
                            // result is DBNull, whose text is empty, so 0 is used instead.
                            // Otherwise the value is rounded to one decimal and printed with one
                            // decimal place: 23.46 becomes 23.5 and 20 becomes 20.0. Compute runs
                            // twice per cell, once for the test and once for the value.
                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + ii + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + ii + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = 0;
                            table.AddCell(cell);

                            // Same pattern as the minimum, using MAX over the same SensorValue
                            // column.
                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + ii + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + ii + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = 0;
                            table.AddCell(cell);

                            // AVG over all rows of the column, rounded and formatted the same way
                            // as the minimum and maximum.
                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + ii + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + ii + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = 0;
                            table.AddCell(cell);

                            // count1 advances only when a sensor is placed in the left block.
                            count1 = count1 + 1;
                        }
                        else
                        {
                            // Even sensor indices are written to the right block, labelled from
                            // count2.
                            cell = new PdfPCell(new Phrase("Ch-" + count2, FontNormal));
                            cell.FixedHeight = 22;
                            cell.Border = 0;
                            table1.AddCell(cell);

                            // Same null-to-zero and one-decimal handling as the left block,
                            // applied to the even-indexed column.
                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + ii + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + ii + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = 0;
                            table1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + ii + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + ii + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = 0;
                            table1.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + ii + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + ii + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = 0;
                            table1.AddCell(cell);

                            // count2 advances only when a sensor is placed in the right block.
                            count2 = count2 + 1;
                        }
                    }
                }
                else
                {
                    // Every sensor goes to the left block in order. count1 rises in step with ii,
                    // so SensorValue + count1 and SensorValue + ii name the same column.
                    for (int ii = 1; ii <= ParameterNumber; ii++)
                    {
                        cell = new PdfPCell(new Phrase("Ch-" + count1, FontNormal));
                        cell.FixedHeight = 22;
                        cell.Border = 0;
                        table.AddCell(cell);

                        cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + count1 + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + count1 + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                        cell.FixedHeight = 22;
                        cell.HorizontalAlignment = Element.ALIGN_CENTER;
                        cell.Border = 0;
                        table.AddCell(cell);

                        cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + count1 + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + count1 + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                        cell.FixedHeight = 22;
                        cell.HorizontalAlignment = Element.ALIGN_CENTER;
                        cell.Border = 0;
                        table.AddCell(cell);

                        cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + ii + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + ii + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                        cell.FixedHeight = 22;
                        cell.HorizontalAlignment = Element.ALIGN_CENTER;
                        cell.Border = 0;
                        table.AddCell(cell);

                        count1 = count1 + 1;
                    }

                    // Four empty cells give the right block a single complete blank row in this
                    // case.
                    cell1 = new PdfPCell(new Phrase("", setFont(bfFonts, 11, iTextSharp.text.Font.BOLD)));
                    cell1.FixedHeight = 22;
                    cell1.Border = 0;
                    table1.AddCell(cell1);

                    cell1 = new PdfPCell(new Phrase("", FontBold));
                    cell1.FixedHeight = 22;
                    cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell1.Border = 0;
                    table1.AddCell(cell1);

                    cell1 = new PdfPCell(new Phrase("", FontBold));
                    cell1.FixedHeight = 22;
                    cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell1.Border = 0;
                    table1.AddCell(cell1);

                    cell1 = new PdfPCell(new Phrase("", FontBold));
                    cell1.FixedHeight = 22;
                    cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell1.Border = 0;
                    table1.AddCell(cell1);
                }
            }
            else
            {
                // Reached for parameter type 0 with any equipment, or for types 1 and 2 when the
                // equipment type matches none of the names tested above. For CO2 (an exact match)
                // or type text containing PSH, HC or DC, only odd sensor indices are listed in the
                // left block; otherwise every sensor is listed.
                for (int ii = 1; ii <= ParameterNumber; ii++)
                {
                    // HC is also a substring of SHC, so SHC equipment takes this odd-index path.
                    if (((myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "CO2") ||
                   (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH")) ||
                   (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("HC"))) ||
                   (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC")))
                    {
                        // count1 advances only on odd indices. With four sensors, the left block
                        // shows Ch-1 for SensorValue1 and Ch-2 for SensorValue3, while
                        // SensorValue2 and SensorValue4 are left for the right block.
                        if (ii % 2 != 0)
                        {
                            cell = new PdfPCell(new Phrase("Ch-" + count1, FontNormal));
                            cell.FixedHeight = 22;
                            cell.Border = 0;
                            table.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + ii + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + ii + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = 0;
                            table.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + ii + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + ii + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = 0;
                            table.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + ii + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + ii + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell.Border = 0;
                            table.AddCell(cell);

                            count1 = count1 + 1;
                        }
                    }
                    else
                    {
                        // Lists every sensor in order. count1 equals ii on this path, so each
                        // label matches the sensor's own index.
                        cell = new PdfPCell(new Phrase("Ch-" + count1, FontNormal));
                        cell.FixedHeight = 22;
                        cell.Border = 0;
                        table.AddCell(cell);

                        cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + ii + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + ii + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                        cell.FixedHeight = 22;
                        cell.HorizontalAlignment = Element.ALIGN_CENTER;
                        cell.Border = 0;
                        table.AddCell(cell);

                        cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + ii + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + ii + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                        cell.FixedHeight = 22;
                        cell.HorizontalAlignment = Element.ALIGN_CENTER;
                        cell.Border = 0;
                        table.AddCell(cell);

                        cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + ii + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + ii + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                        cell.FixedHeight = 22;
                        cell.HorizontalAlignment = Element.ALIGN_CENTER;
                        cell.Border = 0;
                        table.AddCell(cell);

                        count1 = count1 + 1;
                    }
                }

                // For types 1 and 2 the right block gets a Humidity heading and every even-indexed
                // sensor, whatever the equipment type. For type 0, table1 receives no cells on
                // this path.
                if (Session["AVDLParameterType"].ToString() == "1" || Session["AVDLParameterType"].ToString() == "2")
                {
                    cell1 = new PdfPCell(new Phrase("Humidity (%RH)", setFont(bfFonts, 11, iTextSharp.text.Font.NORMAL)));
                    cell1.FixedHeight = 22;
                    cell1.Border = 0;
                    table1.AddCell(cell1);

                    cell1 = new PdfPCell(new Phrase("Minimum", FontBold));
                    cell1.FixedHeight = 22;
                    cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell1.Border = 0;
                    table1.AddCell(cell1);

                    cell1 = new PdfPCell(new Phrase("Maximum", FontBold));
                    cell1.FixedHeight = 22;
                    cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell1.Border = 0;
                    table1.AddCell(cell1);

                    cell1 = new PdfPCell(new Phrase("Average", FontBold));
                    cell1.FixedHeight = 22;
                    cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                    cell1.Border = 0;
                    table1.AddCell(cell1);

                    // With four sensors, SensorValue2 and SensorValue4 appear in the right block
                    // as Ch-1 and Ch-2.
                    count2 = 1;

                    for (int ii = 1; ii <= ParameterNumber; ii++)
                    {
                        // Only even indices are taken here, mirroring the odd-index filter used
                        // for the left block.
                        if (ii % 2 == 0)
                        {
                            cell1 = new PdfPCell(new Phrase("Ch-" + count2, FontNormal));
                            cell1.FixedHeight = 22;
                            cell1.Border = 0;
                            table1.AddCell(cell1);

                            cell1 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + ii + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + ii + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                            cell1.FixedHeight = 22;
                            cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell1.Border = 0;
                            table1.AddCell(cell1);

                            cell1 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + ii + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + ii + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                            cell1.FixedHeight = 22;
                            cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell1.Border = 0;
                            table1.AddCell(cell1);

                            cell1 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + ii + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + ii + "])", string.Empty)), 1).ToString("0.0"), FontNormal));
                            cell1.FixedHeight = 22;
                            cell1.HorizontalAlignment = Element.ALIGN_CENTER;
                            cell1.Border = 0;
                            table1.AddCell(cell1);

                            count2 = count2 + 1;
                        }
                    }
                }
            }

            // table2 is a two-column frame with equal getCellWidth(100) columns and borderless
            // cells. It places the two blocks side by side, and which block goes in which column
            // depends on the parameter type.
            iTextSharp.text.pdf.PdfPTable table2 = new iTextSharp.text.pdf.PdfPTable(2);
            table2.WidthPercentage = 100;
            iTextSharp.text.pdf.PdfPCell cell2 = new PdfPCell();
            iTextSharp.text.pdf.PdfPCell cell3 = new PdfPCell();
            table2.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc), getCellWidth(100, pdfDoc) });
            // Type 0 with DC equipment puts both blocks side by side, although table1 has no cells
            // for type 0. Type 0 with other equipment shows the left block beside a one-cell blank
            // table.
            if (Session["AVDLParameterType"].ToString() == "0")
            {
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                {
                    cell2.Border = 0;
                    cell2.AddElement(table);
                    table2.AddCell(cell2);

                    cell3.Border = 0;
                    cell3.AddElement(table1);
                    table2.AddCell(cell3);

                    iTextSharp.text.Paragraph paragraph = new iTextSharp.text.Paragraph();
                    paragraph.Add(table2);
                    pdfDoc.Add(paragraph);
                }
                else
                {
                    cell2.Border = 0;
                    cell2.AddElement(table);
                    table2.AddCell(cell2);

                    // table1 is replaced by a single-column table holding one empty cell, so the
                    // right column of table2 holds a blank cell.
                    table1 = new PdfPTable(1);

                    cell2 = new PdfPCell(new Phrase("", FontNormal));
                    cell2.Border = 0;
                    table1.AddCell(cell2);

                    cell3.Border = 0;
                    cell3.AddElement(table1);
                    table2.AddCell(cell3);

                    iTextSharp.text.Paragraph paragraph = new iTextSharp.text.Paragraph();
                    paragraph.Add(table2);
                    pdfDoc.Add(paragraph);
                }
            }
            else if (Session["AVDLParameterType"].ToString() == "1")
            {
                // Type 1 places table1 in the left column and a one-cell blank table in the right
                // column. table is replaced here, so the left statistics built above are not
                // printed for this type.
                cell2.Border = 0;
                cell2.AddElement(table1);
                table2.AddCell(cell2);

                table = new PdfPTable(1);

                cell = new PdfPCell(new Phrase("", FontNormal));
                cell.Border = 0;
                table.AddCell(cell);

                cell3.Border = 0;
                cell3.AddElement(table);
                table2.AddCell(cell3);

                iTextSharp.text.Paragraph paragraph = new iTextSharp.text.Paragraph();
                paragraph.Add(table2);
                pdfDoc.Add(paragraph);
            }
            else
            {
                // Any other value, including 2, shows the left block first and the right block
                // beside it.
                cell2.Border = 0;
                cell2.AddElement(table);
                table2.AddCell(cell2);

                cell3.Border = 0;
                cell3.AddElement(table1);
                table2.AddCell(cell3);

                iTextSharp.text.Paragraph paragraph = new iTextSharp.text.Paragraph();
                paragraph.Add(table2);
                pdfDoc.Add(paragraph);
            }
        }
    }
}
