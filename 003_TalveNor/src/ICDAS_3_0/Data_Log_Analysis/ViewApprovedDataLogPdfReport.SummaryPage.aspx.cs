/*
 * Renders the summary part of an approved data-log PDF from a DataSet. First it builds a boxed
 * sign-off grid from table 1. Then, on a new page, it lists per-channel minimum, maximum and
 * average figures computed from table 0's SensorValue columns. Session["VADLParameterType"] ("0",
 * "1" or "2") and the "Equipment Type" text in table 0's first row decide which sensor columns go
 * into the left table, which go into the right one, and which headings appear. The two channel
 * tables are filled independently and only placed side by side at the end, where one of them may
 * be swapped for an empty placeholder.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewApprovedDataLogPdfReport : System.Web.UI.Page
    {
        /// <summary>
        /// Writes straight into pdfDoc, which must already be open, since iText's Document.Add
        /// refuses content otherwise. Tables 0 and 1 must both exist, and table 0 needs a first
        /// row, because Rows[0] is read throughout. Session["VADLParameterType"] must be set, since
        /// calling ToString on a missing entry throws. The steps run in a fixed order: sign-off
        /// grid, page break, then the channel tables.
        /// </summary>
        private void CreateSummaryPage(Document pdfDoc, DataSet myDataset)
        {
            // Holds the rows matched for the approval columns of the current sign-off row; it is
            // reassigned on each qualifying pass.
            DataRow[] rw;
            // The four fonts differ only in base font (bfFonts or bfFonts1) and underline. The
            // underlined bfFonts1 font marks the Minimum/Maximum/Average headings. The plain
            // bfFonts1 font marks the sign-off headings. Plain bfFonts is used for data cells. The
            // underlined bfFonts font appears only in the empty placeholder row of table1.
            Font arialNormal2 = new Font(bfFonts, 12, Font.UNDERLINE, Color.BLACK);
            Font arialNormal = new Font(bfFonts, 12, Font.NORMAL, Color.BLACK);
            Font arialNormal1 = new Font(bfFonts1, 12, Font.NORMAL, Color.BLACK);
            Font arialNormal21 = new Font(bfFonts1, 12, Font.UNDERLINE, Color.BLACK);

            // parameterNo is the number of sensor columns. If it is missing or non-numeric, it
            // falls back to 0, and then no channel rows are written. The page stops before this
            // when table 0 has no rows.
            int parameterNo = 0;
            try
            {
                // Table 0's first row supplies both ParameterNo and Equipment Type. For example, a
                // value of "6" means sensor columns SensorValue1 to SensorValue6 are looked up
                // below.
                parameterNo = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            }
            catch (Exception)
            {
                parameterNo = 0;
            }

            // table becomes the left-hand channel table (temperature or upper chamber) and table1,
            // built below, the right-hand one (humidity or lower chamber). Both use four columns:
            // label, minimum, maximum and average.
            PdfPTable table = null;
            PdfPCell cell = null;

            table = new PdfPTable(4);
            cell = new PdfPCell();
            // With a percentage width and no locked width, the widths given to SetTotalWidth act
            // only as column proportions within 80% of the width available to the table. Here
            // those proportions are the four getCellWidth results.
            table.WidthPercentage = 80f;
            table.SetTotalWidth(new float[] { getCellWidth(8, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc) });
            table.HorizontalAlignment = Element.ALIGN_LEFT;

            PdfPTable table1 = new PdfPTable(4);
            PdfPCell cell1 = new PdfPCell();
            table1.WidthPercentage = 80f;
            // table1 gets the same width settings as table, so rows in the two halves have
            // matching column shapes.
            table1.SetTotalWidth(new float[] { getCellWidth(8, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc) });
            // For types 0 and 2, table1 can sit in the right half of the final layout, so right
            // alignment pushes it to the outer edge of that half. For type 1 it ends up in the
            // left half and is aligned left.
            if (Session["VADLParameterType"].ToString() == "0" || Session["VADLParameterType"].ToString() == "2")
            {
                table1.HorizontalAlignment = Element.ALIGN_RIGHT;
            }
            else
            {
                table1.HorizontalAlignment = Element.ALIGN_LEFT;
            }

            // The sign-off grid has seven columns: record number, record from and to, reviewer and
            // review date, and approver and approval date. The first column gets the
            // getCellWidth(3) share and the others getCellWidth(6) each.
            PdfPTable outerBox = new PdfPTable(7);
            outerBox.WidthPercentage = 100f;
            outerBox.SetTotalWidth(new float[] { getCellWidth(3, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc) });

            // The first column's two heading cells ("Record" over "No") draw only outer sides:
            // left and top here, left only below. Together they read as one tall cell beside the
            // boxed group headings. Border flags are separate bits, so adding them combines the
            // sides.
            cell = new PdfPCell(new Phrase("Record", arialNormal1));
            cell.Border = Rectangle.LEFT_BORDER + Rectangle.TOP_BORDER;
            cell.FixedHeight = 22;
            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            outerBox.AddCell(cell);

            // This cell, plus the Review and Approve group headings of colspan 2 each, fills 1 + 2
            // + 2 + 2 = 7 columns. Cells flow into the next free column, so a different total
            // would shift every later cell out of place.
            cell = new PdfPCell(new Phrase("Record", arialNormal1));
            cell.Colspan = 2;
            cell.Border = Rectangle.BOX;
            cell.FixedHeight = 22;
            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            outerBox.AddCell(cell);

            cell = new PdfPCell(new Phrase("Review", arialNormal1));
            cell.Colspan = 2;
            cell.Border = Rectangle.BOX;
            cell.FixedHeight = 22;
            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            outerBox.AddCell(cell);

            cell = new PdfPCell(new Phrase("Approve", arialNormal1));
            cell.Colspan = 2;
            cell.Border = Rectangle.BOX;
            cell.FixedHeight = 22;
            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            outerBox.AddCell(cell);

            // The second heading row has seven single cells under the groups. They are in the same
            // order as the data cells added for each record below.
            cell = new PdfPCell(new Phrase("No", arialNormal1));
            cell.Border = Rectangle.LEFT_BORDER;
            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            cell.FixedHeight = 22;
            outerBox.AddCell(cell);


            cell = new PdfPCell(new Phrase("From", arialNormal1));
            cell.Border = Rectangle.BOX;
            cell.FixedHeight = 22;
            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            outerBox.AddCell(cell);

            cell = new PdfPCell(new Phrase("To", arialNormal1));
            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            cell.Border = Rectangle.BOX;
            cell.FixedHeight = 22;
            outerBox.AddCell(cell);

            cell = new PdfPCell(new Phrase("Reviewer", arialNormal1));
            cell.Border = Rectangle.BOX;
            cell.FixedHeight = 22;
            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            outerBox.AddCell(cell);

            cell = new PdfPCell(new Phrase("Date", arialNormal1));
            cell.Border = Rectangle.BOX;
            cell.FixedHeight = 22;
            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            outerBox.AddCell(cell);

            cell = new PdfPCell(new Phrase("Approver", arialNormal1));
            cell.Border = Rectangle.BOX;
            cell.FixedHeight = 22;
            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            outerBox.AddCell(cell);

            cell = new PdfPCell(new Phrase("Date", arialNormal1));
            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            cell.Border = Rectangle.BOX;
            cell.FixedHeight = 22;
            outerBox.AddCell(cell);

            // With no sign-off rows, one row of empty boxed cells still appears under the
            // headings.
            if (myDataset.Tables[1].Rows.Count == 0)
            {
                // NumberOfColumns is 7 here, so this adds exactly one complete row.
                for (int l = 0; l < outerBox.NumberOfColumns; l++)
                {
                    cell = new PdfPCell(new Phrase("", arialNormal));
                    cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    cell.Border = Rectangle.BOX;
                    cell.FixedHeight = 22;
                    outerBox.AddCell(cell);
                }
            }
            else
            {
                // Each row whose column 3 is exactly "A" (case matters) adds seven cells: the
                // number, two record dates, two review cells and two approval cells. This keeps
                // rows aligned. Rows with any other value add nothing, so a table 1 with no "A"
                // rows leaves only the headings.
                for (int l = 0; l < myDataset.Tables[1].Rows.Count; l++)
                {
                    if (myDataset.Tables[1].Rows[l][3].ToString() == "A")
                    {
                        // The number shown is the row's position in table 1 plus one, not a count
                        // of printed rows. If row 0 is skipped and row 1 qualifies, the first
                        // printed row shows "2".
                        cell = new PdfPCell(new Phrase((l + 1).ToString(), arialNormal));
                        cell.Border = Rectangle.BOX;
                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        cell.FixedHeight = 22;
                        outerBox.AddCell(cell);

                        // Columns 5 and 6 are parsed and rewritten as day-month-year with 24-hour
                        // time, so 2:05 PM prints as 14:05. Unlike the review cells, these have no
                        // fallback: an empty or non-date value throws out of the whole method.
                        cell = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[1].Rows[l][5].ToString()).ToString("dd-MM-yyyy HH:mm"), arialNormal));
                        cell.Border = Rectangle.BOX;
                        cell.FixedHeight = 22;
                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        outerBox.AddCell(cell);

                        cell = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[1].Rows[l][6].ToString()).ToString("dd-MM-yyyy HH:mm"), arialNormal));
                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        cell.Border = Rectangle.BOX;
                        cell.FixedHeight = 22;
                        outerBox.AddCell(cell);
                        // A missing or non-date ReviewOn, or a missing ReviewBy column, throws
                        // here. The catch then writes two blank cells instead, so the row keeps
                        // its seven columns. ReviewOn is read before any cell is added, so a
                        // failure never leaves an extra cell.
                        try
                        {
                            string reviewOn = Convert.ToDateTime(myDataset.Tables[1].Rows[l]["ReviewOn"].ToString()).ToString("dd-MM-yyyy HH:mm");
                            // ReviewBy is printed as stored. An empty value still counts as
                            // success and gives a blank cell beside a real date.
                            cell = new PdfPCell(new Phrase(myDataset.Tables[1].Rows[l]["ReviewBy"].ToString(), arialNormal));
                            cell.Border = Rectangle.BOX;
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            outerBox.AddCell(cell);

                            cell = new PdfPCell(new Phrase(reviewOn, arialNormal));
                            cell.Border = Rectangle.BOX;
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            outerBox.AddCell(cell);
                        }
                        catch (Exception)
                        {
                            cell = new PdfPCell(new Phrase("", arialNormal));
                            cell.Border = Rectangle.BOX;
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            outerBox.AddCell(cell);

                            cell = new PdfPCell(new Phrase("", arialNormal));
                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            cell.Border = Rectangle.BOX;
                            cell.FixedHeight = 22;
                            outerBox.AddCell(cell);
                        }

                        // The filter takes FromDateTime and ToDateTime from the current row, so it
                        // finds the 'A' rows for the same period. When several rows match, the
                        // first one in table order supplies both approval cells.
                        rw = myDataset.Tables[1].Select("FromDateTime='" + myDataset.Tables[1].Rows[l]["FromDateTime"].ToString() + "' and ToDateTime='" + myDataset.Tables[1].Rows[l]["ToDateTime"].ToString() + "' and ReviewedApproved='A'");
                        if (rw.Count() > 0)
                        {
                            // Column 4 of the matched row is printed as the approver. Column 7 is
                            // reformatted like the record dates as the approval date, with no
                            // fallback, so a non-date value there throws.
                            cell = new PdfPCell(new Phrase(rw[0][4].ToString(), arialNormal));
                            cell.Border = Rectangle.BOX;
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            outerBox.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Convert.ToDateTime(rw[0][7].ToString()).ToString("dd-MM-yyyy HH:mm"), arialNormal));
                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            cell.Border = Rectangle.BOX;
                            cell.FixedHeight = 22;
                            outerBox.AddCell(cell);
                        }
                        else
                        {
                            // When no row matches, two blank cells keep the seven-cell row
                            // complete.
                            cell = new PdfPCell(new Phrase("", arialNormal));
                            cell.Border = Rectangle.BOX;
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            outerBox.AddCell(cell);

                            cell = new PdfPCell(new Phrase("", arialNormal));
                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            cell.Border = Rectangle.BOX;
                            cell.FixedHeight = 22;
                            outerBox.AddCell(cell);
                        }
                    }
                }
            }
            pdfDoc.Add(outerBox);

            // The sign-off grid is added before this page break, so the channel statistics always
            // begin on a fresh page.
            pdfDoc.NewPage();
            // The left table gets a heading row only for types 0 and 2. In type 1 it has none, and
            // at the layout step it is replaced by an empty table. Equipment types containing "DC"
            // label it "Upper Chamber"; all others use "Temperature (ºC)".
            if (Session["VADLParameterType"].ToString() == "0" || Session["VADLParameterType"].ToString() == "2")
            {
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                    cell = new PdfPCell(new Phrase("Upper Chamber", setFont(bfFonts1, 11, Font.NORMAL)));
                else
                    cell = new PdfPCell(new Phrase("Temperature (ºC)", setFont(bfFonts1, 11, Font.NORMAL)));
                // Every heading and data cell uses a fixed height of 22, so the rows in both
                // halves stay the same height and line up across the page.
                cell.FixedHeight = 22;
                cell.Border = Rectangle.NO_BORDER;
                table.AddCell(cell);

                cell = new PdfPCell(new Phrase("Minimum", arialNormal21));
                cell.FixedHeight = 22;
                cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                cell.Border = Rectangle.NO_BORDER;
                table.AddCell(cell);

                cell = new PdfPCell(new Phrase("Maximum", arialNormal21));
                cell.FixedHeight = 22;
                cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                cell.Border = Rectangle.NO_BORDER;
                table.AddCell(cell);

                cell = new PdfPCell(new Phrase("Average", arialNormal21));
                cell.FixedHeight = 22;
                cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                cell.Border = Rectangle.NO_BORDER;
                table.AddCell(cell);
            }
            // ch numbers the rows of the left table and ch1 those of the right one, each starting
            // from 1. Labels therefore count per table, not per sensor column: SensorValue3 can
            // appear as "Ch-2".
            int ch = 1, ch1 = 1;
            // Contains is a substring test, so a type such as "PSH" also passes the "PS" check.
            // This branch needs one of the listed codes and type 1 or 2. Everything else,
            // including every type 0 report, takes the else branch.
            if ((myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CI") ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PS") ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("TC") ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("SHC") ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC") ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("VO") ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("LO")) && (Session["VADLParameterType"].ToString() == "1" || Session["VADLParameterType"].ToString() == "2"))
            {
                // Equipment containing "DC", "PSH" or "CO" splits the sensor columns between the
                // two tables: odd columns go left and even columns go right.
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO"))
                {
                    // The right table's heading reads "Lower Chamber" for types containing "DC"
                    // and "Humidity(%RH)" otherwise.
                    if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                        cell1 = new PdfPCell(new Phrase("Lower Chamber", setFont(bfFonts1, 11, Font.NORMAL)));
                    else
                        cell1 = new PdfPCell(new Phrase("Humidity(%RH)", setFont(bfFonts1, 11, Font.NORMAL)));
                    cell1.FixedHeight = 22;
                    cell1.Border = Rectangle.NO_BORDER;
                    table1.AddCell(cell1);

                    cell1 = new PdfPCell(new Phrase("Minimum", arialNormal21));
                    cell1.FixedHeight = 22;
                    cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    cell1.Border = Rectangle.NO_BORDER;
                    table1.AddCell(cell1);

                    cell1 = new PdfPCell(new Phrase("Maximum", arialNormal21));
                    cell1.FixedHeight = 22;
                    cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    cell1.Border = Rectangle.NO_BORDER;
                    table1.AddCell(cell1);

                    cell1 = new PdfPCell(new Phrase("Average", arialNormal21));
                    cell1.FixedHeight = 22;
                    cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    cell1.Border = Rectangle.NO_BORDER;
                    table1.AddCell(cell1);

                    // Worked case with parameterNo 4: SensorValue1 goes to left Ch-1, SensorValue2
                    // to right Ch-1, SensorValue3 to left Ch-2, and SensorValue4 to right Ch-2. An
                    // odd count leaves the left table one row longer.
                    for (int f = 1; f <= parameterNo; f++)
                    {
                        if (f % 2 != 0)
                        {
                            // The label cell sets no alignment, so it keeps the cell default and
                            // sits at the left, while the figures are centred.
                            cell = new PdfPCell(new Phrase("Ch-" + ch.ToString(), arialNormal));
                            cell.FixedHeight = 22;
                            cell.Border = Rectangle.NO_BORDER;
                            table.AddCell(cell);

                            // DataTable.Compute with an empty filter aggregates over all rows of
                            // table 0. When the column has no values, the result is DBNull, whose
                            // string form is "", so "0" is used and prints as "0.0". Compute runs
                            // a second time to get the value itself. Math.Round to one place
                            // rounds halves to even by default (0.25 becomes 0.2). The "0.0"
                            // format then keeps one decimal, so 23 prints as "23.0". A missing
                            // SensorValue column makes Compute throw.
                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("MIN([SensorValue" + f.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + f.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            table.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("MAX([SensorValue" + f.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + f.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            table.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("AVG([SensorValue" + f.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + f.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            table.AddCell(cell);
                            // ch advances only when a left row is written, so left labels run 1,
                            // 2, 3 while the sensor columns behind them run 1, 3, 5.
                            ch++;
                        }
                        else
                        {
                            cell1 = new PdfPCell(new Phrase("Ch-" + ch1.ToString(), arialNormal));
                            cell1.FixedHeight = 22;
                            cell1.Border = Rectangle.NO_BORDER;
                            table1.AddCell(cell1);

                            // Even sensor columns get the same three statistics, written to the
                            // right table under ch1.
                            cell1 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("MIN([SensorValue" + f.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + f.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                            cell1.FixedHeight = 22;
                            cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            cell1.Border = Rectangle.NO_BORDER;
                            table1.AddCell(cell1);

                            cell1 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("MAX([SensorValue" + f.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + f.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                            cell1.FixedHeight = 22;
                            cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            cell1.Border = Rectangle.NO_BORDER;
                            table1.AddCell(cell1);

                            cell1 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("AVG([SensorValue" + f.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + f.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                            cell1.FixedHeight = 22;
                            cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            cell1.Border = Rectangle.NO_BORDER;
                            table1.AddCell(cell1);
                            ch1++;
                        }
                    }
                }
                else
                {
                    // Other equipment on this path puts every sensor column in the left table.
                    for (int f = 1; f <= parameterNo; f++)
                    {
                        cell = new PdfPCell(new Phrase("Ch-" + ch.ToString(), arialNormal));
                        cell.FixedHeight = 22;
                        cell.Border = Rectangle.NO_BORDER;
                        table.AddCell(cell);

                        // ch and f both start at 1 and step together in this loop. So the MIN and
                        // MAX lookups here name the same SensorValue column as the AVG lookup.
                        cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("MIN([SensorValue" + ch.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + ch.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                        cell.FixedHeight = 22;
                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        cell.Border = Rectangle.NO_BORDER;
                        table.AddCell(cell);

                        cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("MAX([SensorValue" + ch.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + ch.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                        cell.FixedHeight = 22;
                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        cell.Border = Rectangle.NO_BORDER;
                        table.AddCell(cell);

                        cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("AVG([SensorValue" + f.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + f.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                        cell.FixedHeight = 22;
                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        cell.Border = Rectangle.NO_BORDER;
                        table.AddCell(cell);
                        ch++;
                    }

                    // The right table gets one row of four empty cells and no heading. With type 2
                    // the right half is therefore blank beside the full left list. With type 1
                    // this blank row is all that shows.
                    cell1 = new PdfPCell(new Phrase("", setFont(bfFonts, 11, Font.BOLD)));
                    cell1.FixedHeight = 22;
                    cell1.Border = Rectangle.NO_BORDER;
                    table1.AddCell(cell1);

                    cell1 = new PdfPCell(new Phrase("", arialNormal2));
                    cell1.FixedHeight = 22;
                    cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    cell1.Border = Rectangle.NO_BORDER;
                    table1.AddCell(cell1);

                    cell1 = new PdfPCell(new Phrase("", arialNormal2));
                    cell1.FixedHeight = 22;
                    cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    cell1.Border = Rectangle.NO_BORDER;
                    table1.AddCell(cell1);

                    cell1 = new PdfPCell(new Phrase("", arialNormal2));
                    cell1.FixedHeight = 22;
                    cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    cell1.Border = Rectangle.NO_BORDER;
                    table1.AddCell(cell1);
                }
            }
            else
            {
                // Reached for every type other than 1 and 2, and for types 1 and 2 when the
                // equipment type contains none of the codes tested above.
                for (int f = 1; f <= parameterNo; f++)
                {
                    // The equipment test does not depend on f, so every pass takes the same
                    // branch. "CO2" must match exactly, while "PSH", "HC" and "DC" are substring
                    // tests, so "SHC" qualifies through "HC".
                    if ((myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "CO2") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("HC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                    {
                        // Only odd sensor columns are listed, numbered by ch. With parameterNo 4
                        // the left table shows Ch-1 (SensorValue1) and Ch-2 (SensorValue3). Even
                        // columns reach a table only through the type 1 or 2 block below.
                        if (f % 2 != 0)
                        {
                            cell = new PdfPCell(new Phrase("Ch-" + ch.ToString(), arialNormal));
                            cell.FixedHeight = 22;
                            cell.Border = Rectangle.NO_BORDER;
                            table.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("MIN([SensorValue" + f.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + f.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            table.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("MAX([SensorValue" + f.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + f.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            table.AddCell(cell);

                            cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("AVG([SensorValue" + f.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + f.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                            cell.FixedHeight = 22;
                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            cell.Border = Rectangle.NO_BORDER;
                            table.AddCell(cell);
                            ch++;
                        }
                    }
                    else
                    {
                        // Otherwise every sensor column gets a left row, labelled Ch-n for
                        // SensorValuen.
                        cell = new PdfPCell(new Phrase("Ch-" + ch.ToString(), arialNormal));
                        cell.FixedHeight = 22;
                        cell.Border = Rectangle.NO_BORDER;
                        table.AddCell(cell);

                        cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("MIN([SensorValue" + f.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + f.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                        cell.FixedHeight = 22;
                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        cell.Border = Rectangle.NO_BORDER;
                        table.AddCell(cell);

                        cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("MAX([SensorValue" + f.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + f.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                        cell.FixedHeight = 22;
                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        cell.Border = Rectangle.NO_BORDER;
                        table.AddCell(cell);

                        cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("AVG([SensorValue" + f.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + f.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                        cell.FixedHeight = 22;
                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        cell.Border = Rectangle.NO_BORDER;
                        table.AddCell(cell);
                        ch++;
                    }
                }
                // table1 gets cells here only for types 1 and 2. For type 0, no step in the method
                // adds cells to table1, so it stays without rows.
                if (Session["VADLParameterType"].ToString() == "1" || Session["VADLParameterType"].ToString() == "2")
                {
                    // The right table gets the same heading set as the left one, under a humidity
                    // title.
                    cell1 = new PdfPCell(new Phrase("Humidity (%RH)", setFont(bfFonts1, 11, Font.NORMAL)));
                    cell1.FixedHeight = 22;
                    cell1.Border = Rectangle.NO_BORDER;
                    table1.AddCell(cell1);

                    cell1 = new PdfPCell(new Phrase("Minimum", arialNormal21));
                    cell1.FixedHeight = 22;
                    cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    cell1.Border = Rectangle.NO_BORDER;
                    table1.AddCell(cell1);

                    cell1 = new PdfPCell(new Phrase("Maximum", arialNormal21));
                    cell1.FixedHeight = 22;
                    cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    cell1.Border = Rectangle.NO_BORDER;
                    table1.AddCell(cell1);

                    cell1 = new PdfPCell(new Phrase("Average", arialNormal21));
                    cell1.FixedHeight = 22;
                    cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    cell1.Border = Rectangle.NO_BORDER;
                    table1.AddCell(cell1);

                    // Nothing earlier on this path advances ch1, so the reset only confirms that
                    // right-hand numbering starts at 1.
                    ch1 = 1;
                    for (int f = 1; f <= parameterNo; f++)
                    {
                        // Even sensor columns go right, numbered by ch1: SensorValue2 becomes Ch-1
                        // and SensorValue4 becomes Ch-2.
                        if (f % 2 == 0)
                        {
                            cell1 = new PdfPCell(new Phrase("Ch-" + ch1.ToString(), arialNormal));
                            cell1.FixedHeight = 22;
                            cell1.Border = Rectangle.NO_BORDER;
                            table1.AddCell(cell1);
                            cell1 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("MIN([SensorValue" + f.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + f.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                            cell1.FixedHeight = 22;
                            cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            cell1.Border = Rectangle.NO_BORDER;
                            table1.AddCell(cell1);
                            cell1 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("MAX([SensorValue" + f.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + f.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                            cell1.FixedHeight = 22;
                            cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            cell1.Border = Rectangle.NO_BORDER;
                            table1.AddCell(cell1);
                            cell1 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble((Convert.ToString(myDataset.Tables[0].Compute("AVG([SensorValue" + f.ToString() + "])", string.Empty))) == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + f.ToString() + "])", string.Empty)), 1).ToString("0.0"), arialNormal));
                            cell1.FixedHeight = 22;
                            cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            cell1.Border = Rectangle.NO_BORDER;
                            table1.AddCell(cell1);
                            ch1++;
                        }
                    }
                }
            }
            // The final layout splits the page into two halves of equal width, since both widths
            // use the same getCellWidth argument. Each half is a borderless cell holding one
            // channel table.
            PdfPTable mainTable = new PdfPTable(2);
            mainTable.WidthPercentage = 100f;
            PdfPCell container, container1;
            mainTable.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc), getCellWidth(100, pdfDoc) });
            // Type 0 keeps the left table on the left. With "DC" the right cell holds table1,
            // which has no rows for type 0, so that half is empty. Otherwise table1 is swapped for
            // a one-cell empty table.
            if (Session["VADLParameterType"].ToString() == "0")
            {
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                {
                    container = new PdfPCell();
                    container.Border = Rectangle.NO_BORDER;
                    container.AddElement(table);
                    mainTable.AddCell(container);
                    container1 = new PdfPCell();
                    container1.Border = Rectangle.NO_BORDER;
                    container1.AddElement(table1);
                    mainTable.AddCell(container1);
                    Paragraph p = new Paragraph();
                    p.Add(mainTable);
                    pdfDoc.Add(p);
                }
                else
                {
                    container = new PdfPCell();
                    container.Border = Rectangle.NO_BORDER;
                    container.AddElement(table);
                    mainTable.AddCell(container);
                    // The replacement discards table1's earlier settings, including its width
                    // proportions and right alignment.
                    table1 = new PdfPTable(1);
                    cell1 = new PdfPCell(new Phrase("", arialNormal));
                    cell1.Border = Rectangle.NO_BORDER;
                    table1.AddCell(cell1);
                    container1 = new PdfPCell();
                    container1.Border = Rectangle.NO_BORDER;
                    container1.AddElement(table1);
                    mainTable.AddCell(container1);
                    Paragraph p = new Paragraph();
                    p.Add(mainTable);
                    pdfDoc.Add(p);
                }
            }
            else if (Session["VADLParameterType"].ToString() == "1")
            {
                // Type 1 shows table1 in the left half, and both branches below do the same
                // whatever the equipment type. Rows written earlier into table are dropped when
                // table is replaced with an empty one-cell table.
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                {
                    container = new PdfPCell();
                    container.Border = Rectangle.NO_BORDER;
                    container.AddElement(table1);
                    mainTable.AddCell(container);
                    // mainTable needs a second cell in its row. iText does not render a final row
                    // that is left incomplete, so this placeholder keeps the row, and with it
                    // table1, visible.
                    table = new PdfPTable(1);
                    cell = new PdfPCell(new Phrase("", arialNormal));
                    cell.Border = Rectangle.NO_BORDER;
                    table.AddCell(cell);
                    container1 = new PdfPCell();
                    container1.Border = Rectangle.NO_BORDER;
                    container1.AddElement(table);
                    mainTable.AddCell(container1);
                    Paragraph p = new Paragraph();
                    p.Add(mainTable);
                    pdfDoc.Add(p);
                }
                else
                {
                    container = new PdfPCell();
                    container.Border = Rectangle.NO_BORDER;
                    container.AddElement(table1);
                    mainTable.AddCell(container);
                    table = new PdfPTable(1);
                    cell = new PdfPCell(new Phrase("", arialNormal));
                    cell.Border = Rectangle.NO_BORDER;
                    table.AddCell(cell);
                    container1 = new PdfPCell();
                    container1.Border = Rectangle.NO_BORDER;
                    container1.AddElement(table);
                    mainTable.AddCell(container1);
                    Paragraph p = new Paragraph();
                    p.Add(mainTable);
                    pdfDoc.Add(p);
                }
            }
            else
            {
                // Type 2, and any other value, shows table on the left and table1 on the right,
                // exactly as filled above.
                container = new PdfPCell();
                container.Border = Rectangle.NO_BORDER;
                container.AddElement(table);
                mainTable.AddCell(container);
                container1 = new PdfPCell();
                container1.Border = Rectangle.NO_BORDER;
                container1.AddElement(table1);
                mainTable.AddCell(container1);
                Paragraph p = new Paragraph();
                p.Add(mainTable);
                pdfDoc.Add(p);
            }
        }
    }
}
