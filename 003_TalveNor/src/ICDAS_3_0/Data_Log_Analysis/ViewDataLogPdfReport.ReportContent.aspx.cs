/*
 * Builds the body of a data-log PDF report with iTextSharp, one printed line per reading in the
 * DataSet's first table. A row-number/date/time table and up to three value tables are filled
 * separately. Each of them then goes into one cell of an outer table so they print side by side,
 * and that outer table is added to the document inside a Paragraph. The first row's Equipment Type
 * and Session["VDLParameterType"] pick the layout, which decides which SensorValueN columns feed
 * which block and which limit columns judge them. Out-of-limit sensor readings are set bold, and
 * for rows whose Version exceeds 400, readings past the outer limits are also underlined.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Resources;
using System.Drawing;
using iTextSharp.text;
using iTextSharp.text.pdf;
using iTextSharp.text.html.simpleparser;


namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewDataLogPdfReport : System.Web.UI.Page
    {
        /// <summary>
        /// Writes the per-reading data table for the report. It places several narrow inner tables
        /// side by side in one outer table: row number, date and time on the left, then set-point
        /// and sensor columns. The equipment type of the first row and Session["VDLParameterType"]
        /// choose which inner tables are filled and in what order. Every inner table must get
        /// exactly one 15pt row per data row, or the side-by-side columns drift out of line with
        /// the date/time column.
        /// </summary>
        internal void ReportContent(iTextSharp.text.Document pdfDoc, DataSet myDataset)
        {
            // font8 is used for values within limits. font8R is the bold variant at the same size
            // and marks out-of-limit values. Both use pdfTableFont so the marked and unmarked
            // values keep the same row height.
            iTextSharp.text.Font font8 = new iTextSharp.text.Font(bfFonts, pdfTableFont, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK);
            iTextSharp.text.Font fontTitle = new iTextSharp.text.Font(bfFonts, 15, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK);
            iTextSharp.text.Font fontHeader = new iTextSharp.text.Font(bfFonts, 12, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK);
            iTextSharp.text.Font fontUnderline = new iTextSharp.text.Font(bfFonts, 12, iTextSharp.text.Font.UNDERLINE, iTextSharp.text.Color.BLACK);

            iTextSharp.text.Font font8R = new iTextSharp.text.Font(bfFonts, pdfTableFont, iTextSharp.text.Font.BOLD, iTextSharp.text.Color.BLACK);
            string tempstr = string.Empty;
            // This is the number of SensorValueN columns read per row. It is taken from the first
            // row's ParameterNo and applies to every row.
            int total_num_panel = 0;
            try
            {
                // An empty table (Rows[0] throws) or a non-integer ParameterNo such as "8.0" ends
                // in the catch. The count then stays 0, so each data row shows only its set point
                // followed by blank padding.
                total_num_panel = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            }
            catch (Exception)
            {
                // Falling back to 0 matters to every panel loop below, each of which runs j from 1
                // to total_num_panel. With 0, no SensorValueN column and no limit or Version
                // column is read inside those loops, so a missing or malformed ParameterNo cannot
                // by itself make the later lookups throw. SetTemp, SetRH and the extra readings of
                // the PS, SH and CO layouts sit outside those loops and are still read and parsed.
                total_num_panel = 0;
            }
            // This starts the data on a fresh page. iText ignores NewPage when the current page
            // has nothing on it yet, so no blank page is produced.
            pdfDoc.NewPage();
            // All the layout work sits in this one try, whose catch passes the exception on and
            // whose finally forces a collection. Each layout adds its outer table to pdfDoc only
            // as its very last step. A failure partway through a layout therefore leaves nothing
            // of that layout in the document, and only the page break requested above has already
            // been made.
            try
            {
                // The left-hand table has three columns: running row number, date and time. Its
                // three cells per row are added in that order, so any reordering here must also
                // change the widths passed below.
                PdfPTable table = new PdfPTable(3);
                // The values passed to SetTotalWidth act as proportions. LockedWidth is never set,
                // so WidthPercentage 100 still makes the table fill its enclosing cell.
                table.WidthPercentage = 100;
                // The three weights follow the order in which the cells are added per row: 5 for
                // the row number, 8 for the date and 5 for the time. The date, written as
                // dd-MM-yyyy, is the longest of the three texts and is the only one given the
                // larger weight. Whatever getCellWidth returns, the two columns passed 5 come out
                // equally wide.
                table.SetTotalWidth(new float[] { getCellWidth(5, pdfDoc), getCellWidth(8, pdfDoc), getCellWidth(5, pdfDoc) });
                // cell is a scratch variable shared by the date/time table and several value
                // blocks further down. Each use assigns a new PdfPCell before setting its height,
                // border and alignment and adding it, so the settings of one cell never carry over
                // to the next.
                PdfPCell cell = null;
                // With no data rows, each inner table gets a single row of empty cells. Nothing in
                // this case reaches pdfDoc, because every pdfDoc.Add call below is inside the
                // non-empty branch.
                if (myDataset.Tables[0].Rows.Count == 0)
                {
                    // The loop bound is table.NumberOfColumns rather than a literal 3, so this
                    // blank row stays exactly one row long if the column count set above is
                    // changed.
                    for (int i = 0; i < table.NumberOfColumns; i++)
                    {
                        cell = new PdfPCell(new Phrase(String.Empty, font8));
                        // Every cell in every inner table uses the same 15pt fixed height. That
                        // keeps row i of the date/time table level with row i of the value tables
                        // beside it. Changing the height in one place and not the others misaligns
                        // the columns.
                        cell.FixedHeight = 15f;
                        cell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                        cell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                        table.AddCell(cell);
                    }
                }
                else
                {
                    // Each pass adds exactly three cells, which closes one full row of the
                    // 3-column table, so table row i always belongs to data row i. The value
                    // blocks below walk the rows with the same index starting from 0. That shared
                    // index is what keeps row i of each block level with row i here.
                    for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                    {
                        // The row number is 1-based, so the first reading is shown as 1.
                        cell = new PdfPCell(new Phrase((i + 1).ToString(), font8));
                        cell.FixedHeight = 15f;
                        cell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                        cell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                        table.AddCell(cell);
                        // LogDateTime is shown as day-month-year with literal hyphens, for example
                        // 05-03-2021. A DBNull value makes Convert.ToDateTime throw, and the
                        // exception leaves the method.
                        cell = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[0].Rows[i]["LogDateTime"]).ToString("dd-MM-yyyy"), font8));
                        // The date cell sets no HorizontalAlignment, unlike the row-number and
                        // time cells, so it keeps the PdfPCell default of left alignment. The same
                        // LogDateTime value is converted twice, once for the date here and once
                        // for the time below, and both conversions must succeed for the row to be
                        // drawn.
                        cell.FixedHeight = 15f;
                        cell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                        table.AddCell(cell);
                        // HH is the 24-hour clock, so 14:05 rather than 2:05. The ':' is the
                        // culture's time separator, not a literal.
                        cell = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[0].Rows[i]["LogDateTime"]).ToString("HH:mm"), font8));
                        cell.FixedHeight = 15f;
                        cell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                        table.AddCell(cell);
                    }
                }
                // This is the temperature block: set point first, then the selected SensorValue
                // columns, padded with blanks to 11 cells per row. Ten columns have weight 5 and
                // the last has weight 6. Several branches below replace it with a 5-column table.
                PdfPTable table2 = new PdfPTable(11);
                // DefaultCell shapes only the cells that AddCell builds itself from a Phrase,
                // which is how the sensor values are added below. Set points and padding are added
                // as ready-made PdfPCell objects, so each of those sets its own Border; this line
                // covers only the Phrase path.
                table2.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                table2.WidthPercentage = 100;
                // Eleven columns fit one set point plus up to ten values. In the odd-only layouts,
                // ten values means panels 1, 3, ..., 19, which total_num_panel 19 or 20 produces:
                // 1 + 10 = 11 cells and no padding. The final weight of 6 is the only one that
                // differs from the rest.
                table2.SetTotalWidth(new float[] { getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(6, pdfDoc) });
                // This is the humidity block. It has the same 11-column shape as table2 so the two
                // sit symmetrically. The TC, LO, VO and CO branches replace it with a 5-column
                // table.
                PdfPTable ptContent21a = new PdfPTable(11);
                ptContent21a.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                ptContent21a.WidthPercentage = 100;
                // These are the same eleven weights as table2, so when the two blocks sit in outer
                // columns of equal weight, their columns come out equally wide, column for column.
                ptContent21a.SetTotalWidth(new float[] { getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(6, pdfDoc) });
                // This placeholder is only replaced and filled in the CO branches. In every other
                // layout it is never attached to the document.
                PdfPTable table3 = new PdfPTable(4);
                // cell3 and cell3a are two more scratch cell variables used throughout the
                // branches below. Like cell, each is given a new PdfPCell before every add, and
                // which of the three a branch uses has no effect on the output.
                PdfPCell cell3 = null;
                PdfPCell cell3a = null;
                // n counts the cells added to the current row of the table being filled. It is
                // reset per data row so the padding loop knows how many blanks complete that row.
                int n = 0;
                if (myDataset.Tables[0].Rows.Count == 0)
                {
                    // With no data rows, this single loop gives table2 and ptContent21a one row
                    // each of 11 blank cells. One loop serves both because both tables have 11
                    // columns at this point, and the bound is taken from table2 alone.
                    for (int i = 0; i < table2.NumberOfColumns; i++)
                    {
                        cell3a = new PdfPCell(new Phrase("", font8));
                        cell3a.FixedHeight = 15f;
                        cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                        cell3a.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                        table2.AddCell(cell3a);

                        cell3 = new PdfPCell(new Phrase("", font8));
                        cell3.FixedHeight = 15f;
                        cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                        cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                        ptContent21a.AddCell(cell3);
                    }
                }
                else
                {

                    // The equipment type is read from the first row only, and it decides the
                    // layout for all rows. Contains is a substring match, so for example "PSH"
                    // satisfies both the "PS" and "SH" tests. The order of the branches below
                    // therefore decides which layout wins.
                    if ((myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CI"))
                        || (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PS"))
                        || (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("TC"))
                        || (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                        || (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("SH"))
                        || (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("VO"))
                        || (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("LO")))
                    {
                        // DC is tested first, so a type containing "DC" uses this layout even if
                        // it also contains one of the other codes.
                        if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                        {
                            // Parameter type "0" fills only the SetTemp block, "1" only the SetRH
                            // block, and "2" both. Session["VDLParameterType"] must be set before
                            // this runs, or ToString throws a NullReferenceException.
                            if ((Session["VDLParameterType"].ToString() == "0") || (Session["VDLParameterType"].ToString() == "2"))
                            {
                                // i walks the same rows, in the same order, as the loop that
                                // filled the date/time table. The row this pass closes in table2
                                // therefore matches the row of the same reading on the left.
                                // Skipping a reading in only one of the two loops would shift
                                // every later row.
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    n = 0;
                                    // The set point is parsed as decimal and shown with one
                                    // decimal place, for example 23.46 becomes "23.5".
                                    // Convert.ToDecimal parses using the server's current culture,
                                    // so the stored decimal separator must match it.
                                    cell3a = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SetTemp"].ToString()).ToString("0.0"), font8)); cell3a.FixedHeight = 15f; cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER; cell3a.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER; table2.AddCell(cell3a);
                                    n++;
                                    // For odd j this reads SensorValue1, SensorValue3 and so on by
                                    // name, up to total_num_panel. Each of those columns must
                                    // exist, along with SensorLowerValue1, SensorUpperValue1 and
                                    // Version, and for Version above 400 also the suffix-1 outer
                                    // limits. A missing name makes the DataRow indexer throw
                                    // ArgumentException, which ends the report.
                                    for (int j = 1; j <= total_num_panel; j++)
                                    {
                                        // Odd-numbered panels (SensorValue1, 3, 5, ...) go in the
                                        // temperature block and even-numbered ones in the humidity
                                        // block. With total_num_panel 8, this row gets 1 set point
                                        // plus 4 values.
                                        if (j % 2 != 0)
                                        {
                                            // The sensor value is shown exactly as stored. Unlike
                                            // the set point, it is not reformatted to one decimal
                                            // place.
                                            Chunk c = new Chunk(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString());
                                            // The limits are inclusive. With SensorLowerValue1
                                            // 20.0 and SensorUpperValue1 30.0, a value of 30.0
                                            // stays in the normal font and 30.1 turns bold. All
                                            // odd panels are checked against the same limit pair
                                            // (suffix 1). A non-numeric or empty value makes
                                            // Convert.ToDecimal throw, and the exception leaves
                                            // the method.
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerValue1"].ToString()) <= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))) && (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperValue1"].ToString()) >= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))))
                                            { c.Font = font8; }
                                            else { c.Font = font8R; }
                                            // The second-level check applies only when the row's
                                            // Version is above 400. For lower versions the
                                            // bold/normal choice above is final.
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[i]["Version"].ToString()) > 400)
                                            {
                                                // These comparisons are strict: a reading below
                                                // SensorLowerLowerValue1 or above
                                                // SensorUpperUpperValue1 is marked. With those
                                                // limits at 15.0 and 35.0, a reading of 35.0 keeps
                                                // the font chosen above, while 35.1 becomes bold and
                                                // underlined. The font is set to bold here as well,
                                                // so the underline never appears without bold,
                                                // whatever the inner limits are.
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerLowerValue1"].ToString()) > (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))) || (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperUpperValue1"].ToString()) < (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))))
                                                {
                                                    c.Font = font8R;
                                                    // This underlines the bold text with a 0.5pt line
                                                    // drawn 1.5pt below the baseline.
                                                    c.SetUnderline(.5f, -1.5f);
                                                }
                                            }
                                            // AddCell(Phrase) builds its cell from DefaultCell as
                                            // it is at the moment of the call. The alignment must
                                            // therefore be set before the add.
                                            table2.DefaultCell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                            // new Phrase(c) wraps the chunk, so the font and
                                            // underline set on c above are what print. Only the
                                            // cell around the phrase comes from DefaultCell.
                                            table2.AddCell(new Phrase(c));
                                            n++;
                                        }
                                    }
                                    // The padding completes the row to table2's 11 columns. Cells
                                    // fill tables row by row, so a short row would pull the next
                                    // reading's set point into this line. Example: 1 set point + 4
                                    // odd panels = 5 cells, so 6 blanks are added.
                                    if (n < table2.NumberOfColumns)
                                    {
                                        // The padding adds NumberOfColumns - n blank cells,
                                        // counting from j = n. With total_num_panel 20, panels 1
                                        // to 19 give 10 values, n becomes 11, the guard above is
                                        // false and nothing is added. With total_num_panel 0, n is
                                        // 1 and ten blanks follow the set point.
                                        for (int j = n; j < table2.NumberOfColumns; j++)
                                        {
                                            cell3a = new PdfPCell();
                                            cell3a.Phrase = new Phrase(string.Empty, font8);
                                            cell3a.FixedHeight = 15f;
                                            cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            table2.AddCell(cell3a);
                                        }
                                    }
                                }
                            }
                            // This block does not depend on the one above: type "2" runs both
                            // loops and type "1" only this one.
                            if ((Session["VDLParameterType"].ToString() == "1") || (Session["VDLParameterType"].ToString() == "2"))
                            {
                                // This pass runs after the SetTemp pass has finished all of
                                // table2, and it fills ptContent21a from row 0 again. Each table
                                // receives its rows in reading order on its own, so filling them
                                // one after the other, rather than interleaved, still gives
                                // matching rows.
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    n = 0;
                                    // An empty SetRH, which includes DBNull after ToString,
                                    // reaches Convert.ToDecimal as an empty string and throws
                                    // FormatException, ending the report. Only the both-parameter
                                    // non-CO layout further down puts 0 in place of an empty
                                    // SetTemp; no SetRH read has such a fallback.
                                    cell = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SetRH"].ToString()).ToString("0.0"), font8)); cell.FixedHeight = 15f; cell.Border = iTextSharp.text.Rectangle.NO_BORDER; cell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER; ptContent21a.AddCell(cell);
                                    n++;
                                    // With total_num_panel 8, j takes 2, 4, 6 and 8 here. SetRH
                                    // plus 4 values makes 5 cells, and the padding below adds 6
                                    // blanks. With total_num_panel 1 there is no even j, so the
                                    // row is SetRH followed by 10 blanks.
                                    for (int j = 1; j <= total_num_panel; j++)
                                    {
                                        // Even-numbered panels (SensorValue2, 4, ...) feed the
                                        // humidity block and are checked against the suffix-2
                                        // limit pair.
                                        if (j % 2 == 0)
                                        {
                                            Chunk c = new Chunk(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString());
                                            // These are the same inclusive bounds as the
                                            // temperature block, but SensorLowerValue2 and
                                            // SensorUpperValue2 apply to every even panel.
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerValue2"].ToString()) <= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))) && (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperValue2"].ToString()) >= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))))
                                            { c.Font = font8; }
                                            else { c.Font = font8R; }
                                            // Version is read and parsed for every value, not once
                                            // per row. It must hold an integer string: a stored
                                            // "401.0" or an empty value makes Convert.ToInt32
                                            // throw FormatException and ends the report. Version
                                            // 400 itself fails the test, so only 401 and above get
                                            // the underline check.
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[i]["Version"].ToString()) > 400)
                                            {
                                                // These comparisons are strict, so a reading exactly
                                                // equal to SensorLowerLowerValue2 or
                                                // SensorUpperUpperValue2 is not underlined. It keeps
                                                // the bold or normal font chosen by the inclusive
                                                // check just above.
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerLowerValue2"].ToString()) > (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))) || (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperUpperValue2"].ToString()) < (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))))
                                                {
                                                    c.Font = font8R;
                                                    c.SetUnderline(.5f, -1.5f);
                                                }
                                            }
                                            // The alignment is written into the shared DefaultCell
                                            // before each AddCell(Phrase), so every sensor cell in
                                            // this block is centred. The set point and the padding
                                            // here are separate PdfPCell objects, and this setting
                                            // does not reach them.
                                            ptContent21a.DefaultCell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                            ptContent21a.AddCell(new Phrase(c));
                                            n++;
                                        }
                                    }
                                    // The padding target is table2's column count, not
                                    // ptContent21a's. Both have 11 columns at this point, so the
                                    // row comes out complete.
                                    if (n < table2.NumberOfColumns)
                                    {
                                        for (int j = n; j < table2.NumberOfColumns; j++)
                                        {
                                            cell3a = new PdfPCell();
                                            cell3a.Phrase = new Phrase(string.Empty, font8);
                                            cell3a.FixedHeight = 15f;
                                            cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            ptContent21a.AddCell(cell3a);
                                        }
                                    }
                                }
                            }

                            // This outer table uses the weights 18/41/41: the date/time table,
                            // then the two value blocks.
                            PdfPTable ptContent21ba = new PdfPTable(3);
                            // This border setting reaches only cells that AddCell would build
                            // itself. The three cells below are ready-made PdfPCell objects whose
                            // own Border is set to NO_BORDER, so they carry no border either way.
                            ptContent21ba.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                            ptContent21ba.WidthPercentage = 100;
                            // Each of these cells receives a whole inner table through AddElement.
                            // The inner table is then laid out inside the cell, and with its
                            // WidthPercentage of 100 it spans the cell's width. All three cells
                            // are created up front, but only those added below reach the outer
                            // table.
                            PdfPCell cell21a0 = new PdfPCell();
                            PdfPCell cell21b0 = new PdfPCell();
                            PdfPCell cell21c0 = new PdfPCell();
                            // The widths follow the order in which cells are added below. The
                            // first column always holds the date/time table.
                            ptContent21ba.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(41, pdfDoc), getCellWidth(41, pdfDoc) });
                            cell21a0.AddElement(table);
                            cell21a0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                            ptContent21ba.AddCell(cell21a0);
                            // For types "0" and "2" the temperature block comes before humidity.
                            // For type "1" the order is swapped so the filled humidity block sits
                            // next to the dates. table2 then has no rows.
                            if ((Session["VDLParameterType"].ToString() == "0") || (Session["VDLParameterType"].ToString() == "2"))
                            {
                                cell21b0.AddElement(table2);
                                cell21b0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21ba.AddCell(cell21b0);
                                // For type "0" the humidity loop above never ran, so ptContent21a
                                // has no rows and this third column prints empty. For type "2" it
                                // holds SetRH and the even panels.
                                cell21c0.AddElement(ptContent21a);
                                cell21c0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21ba.AddCell(cell21c0);
                            }
                            else if (Session["VDLParameterType"].ToString() == "1")
                            {
                                cell21b0.AddElement(ptContent21a);
                                cell21b0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21ba.AddCell(cell21b0);
                                cell21c0.AddElement(table2);
                                cell21c0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21ba.AddCell(cell21c0);
                            }

                            // Every layout reaches the document this same way. Its outer table is
                            // put in a Paragraph, and adding that Paragraph is the layout's single
                            // pdfDoc.Add call. Nothing else in the branch writes to pdfDoc.
                            Paragraph paragraph21a0 = new Paragraph();
                            paragraph21a0.Add(ptContent21ba);
                            pdfDoc.Add(paragraph21a0);
                        }
                        else if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PS"))
                        {
                            // This inner table holds four extra readings per row: SensorValue9,
                            // 10, 19 and 20, in that order.
                            PdfPTable ptContent21ba = new PdfPTable(4);
                            ptContent21ba.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                            ptContent21ba.WidthPercentage = 100;
                            // Four equal weights of 25 make the four extra-readings columns
                            // equally wide. The same table shape is used again in the SH layout
                            // and, as table3, in the CO layouts.
                            ptContent21ba.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc) });
                            PdfPCell cell21d0 = new PdfPCell();
                            // This is the temperature block for PS types: set point plus up to
                            // four panel values.
                            PdfPTable ptSetContent21 = new PdfPTable(5);
                            ptSetContent21.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                            ptSetContent21.WidthPercentage = 100;
                            ptSetContent21.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });
                            // This is the humidity block for PS types, with the same 5-column
                            // shape as the temperature block.
                            PdfPTable ptContent21 = new PdfPTable(5);
                            ptContent21.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                            ptContent21.WidthPercentage = 100;
                            ptContent21.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });
                            // Only parameter types "0" and "2" fill ptSetContent21. For type "1"
                            // it keeps no rows, yet it is still placed in the outer table further
                            // down, where it prints as an empty column.
                            if ((Session["VDLParameterType"].ToString() == "0") || (Session["VDLParameterType"].ToString() == "2"))
                            {
                                // Only the exact type "PS" shows every panel (odd and even) in the
                                // temperature block. Longer types containing "PS" take the
                                // odd-only loop in the else branch.
                                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "PS")
                                {
                                    // The equality test compares the whole string. A value with
                                    // trailing spaces such as "PS " passes the Contains check that
                                    // led here but fails this one, and so takes the odd-only loop
                                    // instead. i1 indexes rows exactly as i does in the other
                                    // loops.
                                    for (int i1 = 0; i1 < myDataset.Tables[0].Rows.Count; i1++)
                                    {
                                        n = 0;
                                        cell3a = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i1]["SetTemp"].ToString()).ToString("0.0"), font8));
                                        cell3a.FixedHeight = 15f;
                                        cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                        cell3a.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                        ptSetContent21.AddCell(cell3a);
                                        n++;
                                        // Every panel here is checked against the suffix-1 limits,
                                        // because no panels are set aside for humidity. With
                                        // total_num_panel 4, the row is 1 set point + 4 values = 5
                                        // cells, exactly filling the row.
                                        for (int j = 1; j <= total_num_panel; j++)
                                        {
                                            Chunk c = new Chunk(myDataset.Tables[0].Rows[i1]["SensorValue" + j].ToString());
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i1]["SensorLowerValue1"].ToString()) <= (Convert.ToDecimal(myDataset.Tables[0].Rows[i1]["SensorValue" + j].ToString()))) && (Convert.ToDecimal(myDataset.Tables[0].Rows[i1]["SensorUpperValue1"].ToString()) >= (Convert.ToDecimal(myDataset.Tables[0].Rows[i1]["SensorValue" + j].ToString()))))
                                            { c.Font = font8; }
                                            else { c.Font = font8R; }
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[i1]["Version"].ToString()) > 400)
                                            {
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i1]["SensorLowerLowerValue1"].ToString()) > (Convert.ToDecimal(myDataset.Tables[0].Rows[i1]["SensorValue" + j].ToString()))) || (Convert.ToDecimal(myDataset.Tables[0].Rows[i1]["SensorUpperUpperValue1"].ToString()) < (Convert.ToDecimal(myDataset.Tables[0].Rows[i1]["SensorValue" + j].ToString()))))
                                                {
                                                    c.Font = font8R;
                                                    c.SetUnderline(.5f, -1.5f);
                                                }
                                            }
                                            ptSetContent21.DefaultCell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                            ptSetContent21.AddCell(new Phrase(c));
                                            n++;
                                        }
                                        // Blanks are added only when the row is short of 5 cells.
                                        if (n < ptSetContent21.NumberOfColumns)
                                        {
                                            // With total_num_panel 3, the exact-PS row is SetTemp
                                            // plus 3 values, so 1 blank completes the 5 columns.
                                            // With total_num_panel 4 the row is already full and
                                            // this loop does not run.
                                            for (int j = n; j < ptSetContent21.NumberOfColumns; j++)
                                            {
                                                cell3a = new PdfPCell();
                                                cell3a.Phrase = new Phrase(string.Empty, font8);
                                                cell3a.FixedHeight = 15f;
                                                cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                                ptSetContent21.AddCell(cell3a);
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    // Any type that contains "PS" but is not exactly "PS", such as
                                    // "PSH", puts only odd panels here. With total_num_panel 8
                                    // that is panels 1, 3, 5 and 7, which with SetTemp fill all 5
                                    // columns. With total_num_panel 4 it is panels 1 and 3,
                                    // followed by 2 blanks.
                                    for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                    {
                                        n = 0;
                                        cell = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SetTemp"].ToString()).ToString("0.0"), font8));
                                        cell.FixedHeight = 15f;
                                        cell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                        cell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                        ptSetContent21.AddCell(cell);
                                        n++;
                                        for (int j = 1; j <= total_num_panel; j++)
                                        {
                                            // This is the same odd/even split as the DC layout:
                                            // odd panels are temperature readings.
                                            if (j % 2 != 0)
                                            {
                                                Chunk c = new Chunk(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString());
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerValue1"].ToString()) <= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))) && (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperValue1"].ToString()) >= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))))
                                                { c.Font = font8; }
                                                else { c.Font = font8R; }
                                                if (Convert.ToInt32(myDataset.Tables[0].Rows[i]["Version"].ToString()) > 400)
                                                {
                                                    if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerLowerValue1"].ToString()) > (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))) || (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperUpperValue1"].ToString()) < (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))))
                                                    {
                                                        c.Font = font8R;
                                                        c.SetUnderline(.5f, -1.5f);
                                                    }
                                                }
                                                ptSetContent21.DefaultCell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                                ptSetContent21.AddCell(new Phrase(c));
                                                n++;
                                            }
                                        }
                                        if (n < ptSetContent21.NumberOfColumns)
                                        {
                                            for (int j = n; j < ptSetContent21.NumberOfColumns; j++)
                                            {
                                                cell3a = new PdfPCell();
                                                cell3a.Phrase = new Phrase(string.Empty, font8);
                                                cell3a.FixedHeight = 15f;
                                                cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                                ptSetContent21.AddCell(cell3a);
                                            }
                                        }
                                    }
                                }
                            }

                            // This loop runs for every parameter type. The extra-readings column
                            // is always filled.
                            for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                            {
                                // SensorValue9 and 10 are not guarded. A missing column or a
                                // non-numeric value throws, and the exception leaves the method.
                                cell3 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue9"].ToString()).ToString("0.0"), font8));
                                cell3.FixedHeight = 15f;
                                cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                ptContent21ba.AddCell(cell3);
                                cell3 = new PdfPCell();
                                // SensorValue10 gets the same one-decimal formatting as
                                // SensorValue9, so 12.34 prints as "12.3" and 7 prints as "7.0".
                                // Together with the two guarded reads below, each reading adds
                                // exactly four cells to ptContent21ba, one full row, so this table
                                // stays level with the dates.
                                cell3 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue10"].ToString()).ToString("0.0"), font8));
                                cell3.FixedHeight = 15f;
                                cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                ptContent21ba.AddCell(cell3);
                                cell3 = new PdfPCell();
                                // SensorValue19 and 20 are guarded. A missing column
                                // (ArgumentException) or a non-numeric value gives a blank cell
                                // instead. The cell count per row stays at 4 either way, so rows
                                // stay aligned.
                                try
                                {
                                    cell3 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue19"].ToString()).ToString("0.0"), font8));
                                }
                                catch (Exception)
                                {
                                    cell3 = new PdfPCell(new Phrase(string.Empty, font8));
                                }
                                cell3.FixedHeight = 15f;
                                cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                ptContent21ba.AddCell(cell3);

                                cell3 = new PdfPCell();
                                try
                                {
                                    // SensorValue20 is handled like SensorValue19. Any failure to
                                    // read or parse it leaves an empty phrase instead, and the
                                    // height, border and alignment below are applied to whichever
                                    // cell the try or the catch produced.
                                    cell3 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue20"].ToString()).ToString("0.0"), font8));
                                }
                                catch (Exception)
                                {
                                    cell3 = new PdfPCell(new Phrase(string.Empty, font8));
                                }
                                cell3.FixedHeight = 15f;
                                cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                ptContent21ba.AddCell(cell3);

                            }

                            // humid
                            if ((myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH")) && (Session["VDLParameterType"].ToString() == "1") || (Session["VDLParameterType"].ToString() == "2"))
                            {
                                // The condition above groups as (type contains "PSH" and parameter
                                // type is "1") or parameter type is "2". So for "2" any PS type
                                // fills the humidity block, and for "1" only a type containing
                                // "PSH" does. For "0" the else branch always adds the blank row.
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    n = 0;
                                    cell = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SetRH"].ToString()).ToString("0.0"), font8));
                                    cell.FixedHeight = 15f;
                                    cell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    ptContent21.AddCell(cell);
                                    n++;
                                    // Only even panels go in, and they are checked against the
                                    // suffix-2 limits. With total_num_panel 8 that is panels 2, 4,
                                    // 6 and 8: SetRH plus 4 values fills all 5 columns and no
                                    // padding is added. With total_num_panel 3 only panel 2
                                    // qualifies, and 3 blanks follow.
                                    for (int j = 1; j <= total_num_panel; j++)
                                    {
                                        if (j % 2 == 0)
                                        {
                                            Chunk c = new Chunk(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString());
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerValue2"].ToString()) <= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))) && (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperValue2"].ToString()) >= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))))
                                            { c.Font = font8; }
                                            else { c.Font = font8R; }
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[i]["Version"].ToString()) > 400)
                                            {
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerLowerValue2"].ToString()) > (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))) || (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperUpperValue2"].ToString()) < (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))))
                                                {
                                                    c.Font = font8R;
                                                    c.SetUnderline(.5f, -1.5f);
                                                }
                                            }
                                            ptContent21.DefaultCell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                            ptContent21.AddCell(new Phrase(c));
                                            n++;
                                        }
                                    }
                                    if (n < ptContent21.NumberOfColumns)
                                    {
                                        for (int j = n; j < ptContent21.NumberOfColumns; j++)
                                        {
                                            cell3a = new PdfPCell();
                                            cell3a.Phrase = new Phrase(string.Empty, font8);
                                            cell3a.FixedHeight = 15f;
                                            cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            ptContent21.AddCell(cell3a);
                                        }
                                    }
                                }
                            }
                            else
                            {
                                // When the humidity block is not built, it gets one row of blanks
                                // so its column in the outer table still has content.
                                for (int i = 0; i < ptContent21.NumberOfColumns; i++)
                                {
                                    cell = new PdfPCell(new Phrase("", font8));
                                    cell.FixedHeight = 15f;
                                    cell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    ptContent21.AddCell(cell);

                                }
                            }

                            // This outer table has four columns with weights 18/28/28/24: dates,
                            // two value blocks, then the extra-readings table. The weights sum to
                            // 98, but they act as proportions and the table still spans the full
                            // width.
                            PdfPTable ptContent21b = new PdfPTable(4);
                            ptContent21b.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                            ptContent21b.WidthPercentage = 100;
                            PdfPCell cell21a0 = new PdfPCell();
                            PdfPCell cell21b0 = new PdfPCell();
                            PdfPCell cell21c0 = new PdfPCell();
                            PdfPCell cell21d0a = new PdfPCell();
                            ptContent21b.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc) });
                            cell21a0.AddElement(table);
                            cell21a0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                            ptContent21b.AddCell(cell21a0);
                            // Types "2" and "0" place the blocks in the same order, temperature
                            // then humidity.
                            if (Session["VDLParameterType"].ToString() == "2")
                            {
                                // For type "2" both blocks are filled, because the humidity
                                // condition above is true for "2" whatever the equipment type. The
                                // temperature readings therefore sit next to the dates, with the
                                // humidity readings to their right.
                                cell21b0.AddElement(ptSetContent21);
                                cell21b0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21b0);
                                cell21c0.AddElement(ptContent21);
                                cell21c0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21c0);
                            }
                            else if (Session["VDLParameterType"].ToString() == "0")
                            {
                                // For type "0" the humidity block holds only the single blank row
                                // built above. It is still placed third, so the extra-readings
                                // table keeps the fourth column.
                                cell21b0.AddElement(ptSetContent21);
                                cell21b0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21b0);
                                cell21c0.AddElement(ptContent21);
                                cell21c0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21c0);
                            }
                            else
                            {
                                // Any other parameter type value puts the humidity block first and
                                // the temperature block second.
                                cell21b0.AddElement(ptContent21);
                                cell21b0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21b0);
                                // For type "1" ptSetContent21 was never filled, so this third
                                // column prints empty. The humidity block beside the dates holds
                                // readings only when the type contains "PSH"; for other PS types
                                // it is the one blank row.
                                cell21c0.AddElement(ptSetContent21);
                                cell21c0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21c0);
                            }
                            // The extra-readings table always goes in the last column.
                            cell21d0a.AddElement(ptContent21ba);
                            cell21d0a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                            ptContent21b.AddCell(cell21d0a);

                            Paragraph paragraph21a = new Paragraph();
                            paragraph21a.Add(ptContent21b);
                            pdfDoc.Add(paragraph21a);
                        }
                        else if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("SH"))
                        {
                            // The SH layout builds the same three inner tables as the PS layout: a
                            // 4-column extra-readings table and two 5-column value blocks of equal
                            // weights. Unlike PS, it never fills the humidity block with readings.
                            PdfPTable ptContent21ba = new PdfPTable(4);
                            ptContent21ba.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                            ptContent21ba.WidthPercentage = 100;
                            ptContent21ba.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc) });
                            PdfPCell cell21d0 = new PdfPCell();
                            PdfPTable ptSetContent21 = new PdfPTable(5);
                            ptSetContent21.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                            ptSetContent21.WidthPercentage = 100;
                            ptSetContent21.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });
                            PdfPTable ptContent21 = new PdfPTable(5);
                            ptContent21.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                            ptContent21.WidthPercentage = 100;
                            ptContent21.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });
                            // For parameter type "1", neither this block nor the matching one
                            // below runs. An SH report of that type therefore adds no table to
                            // pdfDoc, and only the page break made at the start remains.
                            if ((Session["VDLParameterType"].ToString() == "0") || (Session["VDLParameterType"].ToString() == "2"))
                            {
                                // With total_num_panel 4, every row is SetTemp plus SensorValue1
                                // to 4, exactly 5 cells and no padding. With total_num_panel 2 it
                                // is 3 cells followed by 2 blanks.
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    n = 0;
                                    cell3a = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SetTemp"].ToString()).ToString("0.0"), font8));
                                    cell3a.FixedHeight = 15f;
                                    cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell3a.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    ptSetContent21.AddCell(cell3a);
                                    n++;
                                    // SH takes every panel into the temperature block, checked
                                    // against the suffix-1 limits, with no odd/even split.
                                    for (int j = 1; j <= total_num_panel; j++)
                                    {
                                        Chunk c = new Chunk(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString());
                                        if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerValue1"].ToString()) <= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))) && (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperValue1"].ToString()) >= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))))
                                        { c.Font = font8; }
                                        else { c.Font = font8R; }
                                        if (Convert.ToInt32(myDataset.Tables[0].Rows[i]["Version"].ToString()) > 400)
                                        {
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerLowerValue1"].ToString()) > (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))) || (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperUpperValue1"].ToString()) < (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))))
                                            {
                                                c.Font = font8R;
                                                c.SetUnderline(.5f, -1.5f);
                                            }
                                        }
                                        ptSetContent21.DefaultCell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                        ptSetContent21.AddCell(new Phrase(c));
                                        n++;
                                    }
                                    if (n < ptSetContent21.NumberOfColumns)
                                    {
                                        for (int j = n; j < ptSetContent21.NumberOfColumns; j++)
                                        {
                                            cell3a = new PdfPCell();
                                            cell3a.Phrase = new Phrase(string.Empty, font8);
                                            cell3a.FixedHeight = 15f;
                                            cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            ptSetContent21.AddCell(cell3a);
                                        }
                                    }
                                }
                            }
                            // This uses the same condition as the block above. The humidity column
                            // gets one blank row, and the extra readings plus the outer table are
                            // built only inside it.
                            if ((Session["VDLParameterType"].ToString() == "0") || (Session["VDLParameterType"].ToString() == "2"))
                            {
                                // The humidity block gets its single blank row before the readings
                                // loop. ptContent21 is not changed again in this branch, so its
                                // column shows one empty line.
                                for (int i = 0; i < ptContent21.NumberOfColumns; i++)
                                {
                                    cell3 = new PdfPCell(new Phrase("", font8));
                                    cell3.FixedHeight = 15f;
                                    cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    ptContent21.AddCell(cell3);
                                }
                                // Each reading adds exactly four cells to ptContent21ba, so its
                                // rows stay level with the dates. As in PS, SensorValue9 and 10
                                // are read and parsed without a guard, so an empty or missing
                                // value ends the report.
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    // The SH layout shows the extra readings as whole numbers, for
                                    // example 23.6 as "24". The PS layout uses one decimal place.
                                    cell3 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue9"].ToString()).ToString("0"), font8));
                                    cell3.FixedHeight = 15f;
                                    cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    ptContent21ba.AddCell(cell3);
                                    cell3 = new PdfPCell();
                                    // The "0" format rounds to a whole number, so 23.4 prints as
                                    // "23". This format applies to all four extra readings in the
                                    // SH layout.
                                    cell3 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue10"].ToString()).ToString("0"), font8));
                                    cell3.FixedHeight = 15f;
                                    cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    ptContent21ba.AddCell(cell3);
                                    cell3 = new PdfPCell();
                                    try
                                    {
                                        // As in PS, SensorValue19 and 20 are guarded and fall back
                                        // to an empty cell, but here they use this layout's
                                        // whole-number format.
                                        cell3 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue19"].ToString()).ToString("0"), font8));
                                    }
                                    catch (Exception)
                                    {
                                        cell3 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    cell3.FixedHeight = 15f;
                                    cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    ptContent21ba.AddCell(cell3);

                                    cell3 = new PdfPCell();
                                    try
                                    {
                                        cell3 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue20"].ToString()).ToString("0"), font8));
                                    }
                                    catch (Exception)
                                    {
                                        cell3 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    cell3.FixedHeight = 15f;
                                    cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    ptContent21ba.AddCell(cell3);

                                }

                                // The SH outer table uses the same 18/28/28/24 split as PS, with
                                // the humidity block left blank.
                                PdfPTable ptContent21b = new PdfPTable(4);
                                ptContent21b.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.WidthPercentage = 100;
                                PdfPCell cell21a0 = new PdfPCell();
                                PdfPCell cell21b0 = new PdfPCell();
                                PdfPCell cell21c0 = new PdfPCell();
                                PdfPCell cell21d0a = new PdfPCell();

                                ptContent21b.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc) });
                                cell21a0.AddElement(table);
                                cell21a0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21a0);

                                // The SH outer table has no parameter-type switch. The temperature
                                // block is always second, the blank humidity block third and the
                                // extra readings fourth.
                                cell21b0.AddElement(ptSetContent21);
                                cell21b0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21b0);
                                cell21c0.AddElement(ptContent21);
                                cell21c0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21c0);
                                cell21d0a.AddElement(ptContent21ba);
                                cell21d0a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21d0a);
                                Paragraph paragraph21a = new Paragraph();
                                paragraph21a.Add(ptContent21b);
                                pdfDoc.Add(paragraph21a);
                            }
                        }
                        else
                        {
                            // This fallback serves types that matched CI, TC, VO or LO but none of
                            // DC, PS or SH. It does not look at VDLParameterType. Every panel from
                            // 1 to total_num_panel goes into table2 and is checked against the
                            // suffix-1 limits, with no odd/even split, and no SetRH or humidity
                            // readings are shown.
                            for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                            {
                                n = 0;
                                // SetTemp is parsed for each row without an empty check, so an
                                // empty value throws FormatException and ends the report.
                                cell3a = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SetTemp"].ToString()).ToString("0.0"), font8));
                                cell3a.FixedHeight = 15f;
                                cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                cell3a.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                table2.AddCell(cell3a);
                                n++;
                                for (int j = 1; j <= total_num_panel; j++)
                                {
                                    Chunk c = new Chunk(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString());
                                    if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerValue1"].ToString()) <= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))) && (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperValue1"].ToString()) >= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))))
                                    { c.Font = font8; }
                                    else { c.Font = font8R; }
                                    if (Convert.ToInt32(myDataset.Tables[0].Rows[i]["Version"].ToString()) > 400)
                                    {
                                        if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerLowerValue1"].ToString()) > (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))) || (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperUpperValue1"].ToString()) < (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))))
                                        {
                                            c.Font = font8R;
                                            c.SetUnderline(.5f, -1.5f);
                                        }
                                    }
                                    table2.DefaultCell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table2.AddCell(new Phrase(c));
                                    n++;
                                }
                                // Padding to 11 columns keeps one table row per reading. Example:
                                // total_num_panel 4 gives 5 cells, so 6 blanks are added.
                                if (n < table2.NumberOfColumns)
                                {
                                    for (int j = n; j < table2.NumberOfColumns; j++)
                                    {
                                        cell3a = new PdfPCell();
                                        cell3a.Phrase = new Phrase(string.Empty, font8);
                                        cell3a.FixedHeight = 15f;
                                        cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                        table2.AddCell(cell3a);
                                    }
                                }
                            }
                            // For TC and LO, the 11-column humidity block is replaced by a
                            // 5-column table. SoakTime goes at index 1 and ElaspsedTime at index
                            // 3, with blanks at 0, 2 and 4 to space them.
                            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("TC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("LO"))
                            {
                                // Replacing ptContent21a discards the 11-column table created at
                                // the start. The new 5-column table has no rows until the loop
                                // below adds one per reading.
                                ptContent21a = new PdfPTable(5);
                                ptContent21a.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21a.WidthPercentage = 100;
                                // Five equal weights give five equally wide columns whatever
                                // getCellWidth returns for 5, so SoakTime and ElaspsedTime sit in
                                // the second and fourth fifths of the block.
                                ptContent21a.SetTotalWidth(new float[] { getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });
                                // Each reading adds exactly five cells, j from 0 to 4, one full
                                // row, so this table stays level with the dates and with table2.
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    for (int j = 0; j < ptContent21a.NumberOfColumns; j++)
                                    {
                                        if (j == 1)
                                        {
                                            // SoakTime and ElaspsedTime are shown exactly as
                                            // stored, with no parsing, so DBNull shows as an empty
                                            // cell rather than throwing.
                                            cell3 = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[i]["SoakTime"].ToString(), font8));
                                            cell3.FixedHeight = 15f;
                                            cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                            ptContent21a.AddCell(cell3);
                                        }
                                        else if (j == 3)
                                        {
                                            // ElaspsedTime is read by that exact column name. A
                                            // table without it makes the DataRow indexer throw
                                            // ArgumentException and ends the report.
                                            cell3 = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[i]["ElaspsedTime"].ToString(), font8));
                                            cell3.FixedHeight = 15f;
                                            cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                            ptContent21a.AddCell(cell3);
                                        }
                                        else
                                        {
                                            cell3 = new PdfPCell(new Phrase(string.Empty, font8));
                                            cell3.FixedHeight = 15f;
                                            cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                            ptContent21a.AddCell(cell3);
                                        }
                                    }
                                }
                            }
                            // This is not an else of the TC/LO test. A type containing both codes
                            // would end up with the VO table, because it is built last.
                            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("VO"))
                            {
                                ptContent21a = new PdfPTable(5);
                                ptContent21a.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21a.WidthPercentage = 100;
                                // The VO column weights are 7/6/4/3/4 for SetMMgh, ActualMMgh,
                                // SoakTime, a spacer and ElaspsedTime.
                                ptContent21a.SetTotalWidth(new float[] { getCellWidth(7, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(4, pdfDoc), getCellWidth(3, pdfDoc), getCellWidth(4, pdfDoc) });
                                // SetMMgh, ActualMMgh, SoakTime and ElaspsedTime are shown as
                                // stored text with no parsing. DBNull prints as an empty cell, and
                                // nothing in this loop depends on the culture's decimal separator.
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    for (int j = 0; j < ptContent21a.NumberOfColumns; j++)
                                    {
                                        if (j == 0)
                                        {
                                            cell3 = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[i]["SetMMgh"].ToString(), font8));
                                            cell3.FixedHeight = 15f;
                                            cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_MIDDLE;
                                            ptContent21a.AddCell(cell3);
                                        }
                                        else if (j == 1)
                                        {
                                            cell3 = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[i]["ActualMMgh"].ToString(), font8));
                                            cell3.FixedHeight = 15f;
                                            cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_MIDDLE;
                                            ptContent21a.AddCell(cell3);
                                        }
                                        else if (j == 2)
                                        {
                                            cell3 = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[i]["SoakTime"].ToString(), font8));
                                            cell3.FixedHeight = 15f;
                                            cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_MIDDLE;
                                            ptContent21a.AddCell(cell3);
                                        }
                                        else if (j == 4)
                                        {
                                            // The leading space nudges the elapsed time off the
                                            // cell's left edge.
                                            cell3 = new PdfPCell(new Phrase(" " + myDataset.Tables[0].Rows[i]["ElaspsedTime"].ToString(), font8));
                                            cell3.FixedHeight = 15f;
                                            cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_MIDDLE;
                                            ptContent21a.AddCell(cell3);
                                        }
                                        else
                                        {
                                            // Index 3 is the only blank in the VO row. It is the
                                            // column with weight 3 that separates SoakTime from
                                            // ElaspsedTime.
                                            cell3 = new PdfPCell(new Phrase(string.Empty, font8));
                                            cell3.FixedHeight = 15f;
                                            cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                            ptContent21a.AddCell(cell3);
                                        }
                                    }
                                }
                            }
                            // Whichever ptContent21a was built last goes in the third column, next
                            // to the temperature block.
                            PdfPTable ptContent21ba = new PdfPTable(3);
                            ptContent21ba.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                            ptContent21ba.WidthPercentage = 100;
                            PdfPCell cell21a0 = new PdfPCell();
                            PdfPCell cell21b0 = new PdfPCell();
                            PdfPCell cell21c0 = new PdfPCell();
                            ptContent21ba.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(41, pdfDoc), getCellWidth(41, pdfDoc) });
                            cell21a0.AddElement(table);
                            cell21a0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                            ptContent21ba.AddCell(cell21a0);
                            cell21b0.AddElement(table2);
                            cell21b0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                            ptContent21ba.AddCell(cell21b0);
                            // For a type that matched only "CI", neither replacement above ran.
                            // This third column then holds the original 11-column ptContent21a,
                            // which has no rows and prints empty.
                            cell21c0.AddElement(ptContent21a);
                            cell21c0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                            ptContent21ba.AddCell(cell21c0);
                            Paragraph paragraph21a = new Paragraph();
                            paragraph21a.Add(ptContent21ba);
                            pdfDoc.Add(paragraph21a);
                        }
                    }
                    else
                    {
                        // These are types matched by none of the codes above. Parameter type "0"
                        // fills only the temperature side.
                        if (Session["VDLParameterType"].ToString() == "0")
                        {
                            // CO types get 5-column value blocks and the extra-readings column.
                            // Types without "CO" get the 3-column layout further down.
                            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO"))
                            {
                                // table2 is replaced with a 5-column version. Only odd panels go
                                // in, so a set point plus 4 odd panels fills it exactly.
                                table2 = new PdfPTable(5);
                                table2.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                table2.WidthPercentage = 100;
                                table2.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });
                                // Only odd panels go in. With total_num_panel 8 this adds SetTemp
                                // plus panels 1, 3, 5 and 7, exactly 5 cells. With total_num_panel
                                // 4 it adds SetTemp plus panels 1 and 3, then 2 blanks.
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    n = 0;
                                    cell3a = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SetTemp"].ToString()).ToString("0.0"), font8));
                                    cell3a.FixedHeight = 15f;
                                    cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell3a.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table2.AddCell(cell3a);
                                    n++;
                                    for (int j = 1; j <= total_num_panel; j++)
                                    {
                                        if (j % 2 != 0)
                                        {
                                            Chunk c = new Chunk(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString());
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerValue1"].ToString()) <= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))) && (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperValue1"].ToString()) >= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))))
                                            { c.Font = font8; }
                                            else { c.Font = font8R; }
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[i]["Version"].ToString()) > 400)
                                            {
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerLowerValue1"].ToString()) > (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))) || (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperUpperValue1"].ToString()) < (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))))
                                                {
                                                    c.Font = font8R;
                                                    c.SetUnderline(.5f, -1.5f);
                                                }
                                            }
                                            table2.DefaultCell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                            table2.AddCell(new Phrase(c));
                                            n++;
                                        }
                                    }
                                    if (n < table2.NumberOfColumns)
                                    {
                                        for (int j = n; j < table2.NumberOfColumns; j++)
                                        {
                                            cell3a = new PdfPCell();
                                            cell3a.Phrase = new Phrase(string.Empty, font8);
                                            cell3a.FixedHeight = 15f;
                                            cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            table2.AddCell(cell3a);
                                        }
                                    }
                                }
                                // The humidity block is blank for type "0" but keeps a 5-column
                                // row so the outer layout has the same shape in every CO case.
                                ptContent21a = new PdfPTable(5);
                                ptContent21a.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21a.WidthPercentage = 100;
                                ptContent21a.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });
                                // The bound is the new table's 5 columns, so exactly one row of
                                // five blanks is added.
                                for (int i = 0; i < ptContent21a.NumberOfColumns; i++)
                                {
                                    cell3 = new PdfPCell(new Phrase("", font8));
                                    cell3.FixedHeight = 15f;
                                    cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    ptContent21a.AddCell(cell3);
                                }
                                table3 = new PdfPTable(4);
                                table3.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                table3.WidthPercentage = 100;
                                table3.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc) });
                                // In the CO layouts all four extra readings are guarded. A missing
                                // or non-numeric value leaves that cell blank instead of ending
                                // the report.
                                PdfPCell cell21d0 = new PdfPCell();
                                // Each reading adds exactly four cells to table3, blank or filled,
                                // closing one row per reading so that table3 stays level with the
                                // dates.
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    try
                                    {
                                        // The extra readings here use one decimal place, as in PS,
                                        // not the whole numbers of SH. Unlike PS, SensorValue9 is
                                        // guarded, so an empty or missing value prints as a blank
                                        // cell.
                                        cell21d0 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue9"].ToString()).ToString("0.0"), font8));
                                    }
                                    catch (Exception)
                                    {
                                        cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    cell21d0.FixedHeight = 15f;
                                    cell21d0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell21d0.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table3.AddCell(cell21d0);
                                    try
                                    {
                                        cell21d0 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue10"].ToString()).ToString("0.0"), font8));
                                    }
                                    catch (Exception)
                                    {
                                        cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    cell21d0.FixedHeight = 15f;
                                    cell21d0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell21d0.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table3.AddCell(cell21d0);
                                    try
                                    {
                                        // SensorValue19 and 20 are shown only when intCO2HidePanel
                                        // is 1. Otherwise the cells are still added, but empty, so
                                        // each row keeps its 4 cells.
                                        if (intCO2HidePanel == 1)
                                            cell21d0 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue19"].ToString()).ToString("0.0"), font8));
                                        else
                                            cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    catch (Exception)
                                    {
                                        cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    cell21d0.FixedHeight = 15f;
                                    cell21d0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell21d0.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table3.AddCell(cell21d0);
                                    try
                                    {
                                        // When intCO2HidePanel is not 1, the else arm adds an
                                        // empty cell without touching SensorValue20, so that
                                        // column need not exist in the table.
                                        if (intCO2HidePanel == 1)
                                            cell21d0 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue20"].ToString()).ToString("0.0"), font8));
                                        else
                                            cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    catch (Exception)
                                    {
                                        cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    cell21d0.FixedHeight = 15f;
                                    cell21d0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell21d0.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table3.AddCell(cell21d0);
                                }

                                // This outer table has four columns, and exactly four cells are
                                // added below, so it prints as one complete row holding the whole
                                // data block.
                                PdfPTable ptContent21b = new PdfPTable(4);
                                ptContent21b.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.WidthPercentage = 100;
                                PdfPCell cell21a0 = new PdfPCell();
                                PdfPCell cell21b0 = new PdfPCell();
                                PdfPCell cell21c0 = new PdfPCell();
                                PdfPCell cell21d0a = new PdfPCell();

                                // The CO outer table uses the 18/28/28/24 split: dates,
                                // temperature, blank humidity, extra readings.
                                ptContent21b.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc) });
                                cell21a0.AddElement(table);
                                cell21a0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21a0);
                                cell21b0.AddElement(table2);
                                cell21b0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21b0);
                                cell21c0.AddElement(ptContent21a);
                                cell21c0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21c0);
                                cell21d0a.AddElement(table3);
                                cell21d0a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21d0a);

                                Paragraph paragraph21a = new Paragraph();
                                paragraph21a.Add(ptContent21b);
                                pdfDoc.Add(paragraph21a);
                            }
                            else
                            {
                                // This is the non-CO, temperature-only layout. It uses the
                                // original 11-column table2 and ptContent21a.
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    n = 0;
                                    // SetTemp is parsed with no empty-string fallback here, so an
                                    // empty value throws FormatException. Only the both-parameter
                                    // non-CO layout further down puts 0 in its place.
                                    cell = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SetTemp"].ToString()).ToString("0.0"), font8)); cell.FixedHeight = 15f; cell.Border = iTextSharp.text.Rectangle.NO_BORDER; cell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER; table2.AddCell(cell);
                                    n++;
                                    // With total_num_panel 8, odd j gives 1, 3, 5 and 7: SetTemp
                                    // plus 4 values, then 6 blanks to reach table2's 11 columns.
                                    for (int j = 1; j <= total_num_panel; j++)
                                    {
                                        cell = new PdfPCell();
                                        if (j % 2 != 0)
                                        {
                                            // This branch checks each panel against its own limit
                                            // pair (SensorLowerValue1 for panel 1,
                                            // SensorLowerValue3 for panel 3, and so on), so those
                                            // columns must exist for every odd j up to
                                            // total_num_panel. It has no Version-based underline
                                            // step.
                                            Chunk c = new Chunk(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString());
                                            // Worked case: with SensorLowerValue3 18.0 and
                                            // SensorUpperValue3 22.0, a SensorValue3 of 22.0 stays
                                            // normal and 22.1 turns bold. Panel 1 meanwhile is
                                            // judged only by SensorLowerValue1 and
                                            // SensorUpperValue1.
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerValue" + j.ToString()].ToString()) <= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))) && (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperValue" + j.ToString()].ToString()) >= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))))
                                            { c.Font = font8; }
                                            else { c.Font = font8R; }
                                            // The value is wrapped in a full PdfPCell rather than
                                            // added through DefaultCell, so this cell gets the
                                            // same 15pt fixed height as the set-point cell beside
                                            // it.
                                            cell.Phrase = new Phrase(c);
                                            cell.FixedHeight = 15f;
                                            cell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            cell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                            table2.AddCell(cell);
                                            n++;
                                        }
                                    }
                                    if (n < table2.NumberOfColumns)
                                    {
                                        for (int j = n; j < table2.NumberOfColumns; j++)
                                        {
                                            cell3a = new PdfPCell();
                                            cell3a.Phrase = new Phrase(string.Empty, font8);
                                            cell3a.FixedHeight = 15f;
                                            cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            table2.AddCell(cell3a);
                                        }
                                    }
                                }

                                // The humidity side gets one row of 11 blanks.
                                for (int i = 0; i < ptContent21a.NumberOfColumns; i++)
                                {
                                    // The bound is the 11 columns of the original ptContent21a, so
                                    // exactly one blank row is added whatever the number of
                                    // readings.
                                    cell3 = new PdfPCell(new Phrase(string.Empty, font8));
                                    cell3.FixedHeight = 15f;
                                    cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    ptContent21a.AddCell(cell3);
                                }

                                PdfPTable ptContent21ba = new PdfPTable(3);
                                ptContent21ba.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21ba.WidthPercentage = 100;
                                PdfPCell cell21a0 = new PdfPCell();
                                PdfPCell cell21b0 = new PdfPCell();
                                PdfPCell cell21c0 = new PdfPCell();
                                // The value blocks here have weights 40/40 rather than 41/41.
                                ptContent21ba.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(40, pdfDoc), getCellWidth(40, pdfDoc) });
                                cell21a0.AddElement(table);
                                cell21a0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21ba.AddCell(cell21a0);
                                cell21b0.AddElement(table2);
                                cell21b0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21ba.AddCell(cell21b0);
                                cell21c0.AddElement(ptContent21a);
                                cell21c0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21ba.AddCell(cell21c0);
                                Paragraph paragraph21a = new Paragraph();
                                paragraph21a.Add(ptContent21ba);
                                pdfDoc.Add(paragraph21a);
                            }
                        }
                        else if (Session["VDLParameterType"].ToString() == "1")
                        {
                            // For humidity-only CO reports, ptContent21a is rebuilt with 5 columns
                            // for SetRH and the even panels, table2 becomes a 5-column blank row,
                            // and table3 holds the extra readings. This gives the same four-column
                            // shape as the other CO layouts.
                            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO"))
                            {
                                ptContent21a = new PdfPTable(5);
                                ptContent21a.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21a.WidthPercentage = 100;
                                ptContent21a.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    n = 0;
                                    // SetRH is shown to one decimal place, like SetTemp.
                                    cell3 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SetRH"].ToString()).ToString("0.0"), font8));
                                    cell3.FixedHeight = 15f;
                                    cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    ptContent21a.AddCell(cell3);
                                    n++;
                                    // Only even panels go in. With total_num_panel 6 that is
                                    // panels 2, 4 and 6: SetRH plus 3 values, then 1 blank to fill
                                    // the 5 columns.
                                    for (int j = 1; j <= total_num_panel; j++)
                                    {
                                        // Even panels are checked against the suffix-2 limits, as
                                        // in the other humidity blocks.
                                        if (j % 2 == 0)
                                        {
                                            Chunk c = new Chunk(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString());
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerValue2"].ToString()) <= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))) && (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperValue2"].ToString()) >= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))))
                                            { c.Font = font8; }
                                            else { c.Font = font8R; }
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[i]["Version"].ToString()) > 400)
                                            {
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerLowerValue2"].ToString()) > (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))) || (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperUpperValue2"].ToString()) < (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j].ToString()))))
                                                {
                                                    c.Font = font8R;
                                                    c.SetUnderline(.5f, -1.5f);
                                                }
                                            }
                                            ptContent21a.DefaultCell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                            ptContent21a.AddCell(new Phrase(c));
                                            n++;
                                        }
                                    }
                                    if (n < ptContent21a.NumberOfColumns)
                                    {
                                        for (int j = n; j < ptContent21a.NumberOfColumns; j++)
                                        {
                                            cell3 = new PdfPCell();
                                            cell3.Phrase = new Phrase(string.Empty, font8);
                                            cell3.FixedHeight = 15f;
                                            cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            ptContent21a.AddCell(cell3);
                                        }
                                    }
                                }
                                // The temperature block is replaced by a 5-column blank row to
                                // match the CO humidity block's shape.
                                table2 = new PdfPTable(5);
                                table2.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                table2.WidthPercentage = 100;
                                table2.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });
                                // table2 gets a single row of five blanks, whatever the number of
                                // readings.
                                for (int i = 0; i < table2.NumberOfColumns; i++)
                                {
                                    cell3a = new PdfPCell(new Phrase("", font8));
                                    cell3a.FixedHeight = 15f;
                                    cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell3a.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table2.AddCell(cell3a);
                                }
                                // table3 is built exactly as in the temperature-only CO layout.
                                // All four reads are guarded, and SensorValue19 and 20 are shown
                                // only when intCO2HidePanel is 1.
                                table3 = new PdfPTable(4);
                                table3.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                table3.WidthPercentage = 100;
                                table3.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc) });
                                PdfPCell cell21d0 = new PdfPCell();
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    try
                                    {
                                        cell21d0 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue9"].ToString()).ToString("0.0"), font8));
                                    }
                                    catch (Exception)
                                    {
                                        cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    cell21d0.FixedHeight = 15f;
                                    cell21d0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell21d0.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table3.AddCell(cell21d0);
                                    try
                                    {
                                        cell21d0 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue10"].ToString()).ToString("0.0"), font8));
                                    }
                                    catch (Exception)
                                    {
                                        cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    cell21d0.FixedHeight = 15f;
                                    cell21d0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell21d0.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table3.AddCell(cell21d0);
                                    try
                                    {
                                        if (intCO2HidePanel == 1)
                                            cell21d0 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue19"].ToString()).ToString("0.0"), font8));
                                        else
                                            cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    catch (Exception)
                                    {
                                        cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    cell21d0.FixedHeight = 15f;
                                    cell21d0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell21d0.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table3.AddCell(cell21d0);
                                    try
                                    {
                                        if (intCO2HidePanel == 1)
                                            cell21d0 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue20"].ToString()).ToString("0.0"), font8));
                                        else
                                            cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    catch (Exception)
                                    {
                                        cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    cell21d0.FixedHeight = 15f;
                                    cell21d0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell21d0.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table3.AddCell(cell21d0);
                                }

                                PdfPTable ptContent21b = new PdfPTable(4);
                                ptContent21b.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.WidthPercentage = 100;
                                PdfPCell cell21a0 = new PdfPCell();
                                PdfPCell cell21b0 = new PdfPCell();
                                PdfPCell cell21c0 = new PdfPCell();
                                PdfPCell cell21d0a = new PdfPCell();

                                ptContent21b.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc) });
                                cell21a0.AddElement(table);
                                cell21a0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21a0);
                                // For humidity-only CO reports, the filled humidity block goes in
                                // the second column and the blank temperature block in the third.
                                cell21b0.AddElement(ptContent21a);
                                cell21b0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21b0);
                                cell21c0.AddElement(table2);
                                cell21c0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21c0);
                                cell21d0a.AddElement(table3);
                                cell21d0a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21d0a);

                                Paragraph paragraph21a = new Paragraph();
                                paragraph21a.Add(ptContent21b);
                                pdfDoc.Add(paragraph21a);

                            }
                            else
                            {
                                // This is the non-CO, humidity-only layout. It uses the 11-column
                                // ptContent21a, padded to 11 cells per reading.
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    n = 0;
                                    // This SetRH cell sets no HorizontalAlignment, so it keeps the
                                    // PdfPCell default of left alignment, while the sensor values
                                    // beside it are centred.
                                    cell = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SetRH"].ToString()).ToString("0.0"), font8)); cell.FixedHeight = 15f; cell.Border = iTextSharp.text.Rectangle.NO_BORDER; ptContent21a.AddCell(cell);
                                    n++;
                                    // With total_num_panel 8, even j gives 2, 4, 6 and 8: SetRH
                                    // plus 4 values, then 6 blanks to reach 11.
                                    for (int j = 1; j <= total_num_panel; j++)
                                    {
                                        if (j % 2 == 0)
                                        {
                                            Chunk c = new Chunk(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString());
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerValue2"].ToString()) <= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))) && (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperValue2"].ToString()) >= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))))
                                            { c.Font = font8; }
                                            else { c.Font = font8R; }
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[i]["Version"].ToString()) > 400)
                                            {
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerLowerValue2"].ToString()) > (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))) || (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperUpperValue2"].ToString()) < (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))))
                                                {
                                                    c.Font = font8R;
                                                    c.SetUnderline(.5f, -1.5f);
                                                }
                                            }
                                            ptContent21a.DefaultCell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                            ptContent21a.AddCell(new Phrase(c));
                                            n++;
                                        }
                                    }
                                    if (n < ptContent21a.NumberOfColumns)
                                    {
                                        for (int j = n; j < ptContent21a.NumberOfColumns; j++)
                                        {
                                            cell3 = new PdfPCell();
                                            cell3.Phrase = new Phrase(string.Empty, font8);
                                            cell3.FixedHeight = 15f;
                                            cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            ptContent21a.AddCell(cell3);
                                        }
                                    }
                                }
                                // The temperature side gets one row of 11 blanks.
                                for (int i = 0; i < table2.NumberOfColumns; i++)
                                {
                                    cell3a = new PdfPCell(new Phrase("", font8));
                                    cell3a.FixedHeight = 15f;
                                    cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell3a.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table2.AddCell(cell3a);
                                }
                                PdfPTable ptContent21ba = new PdfPTable(3);
                                ptContent21ba.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21ba.WidthPercentage = 100;
                                PdfPCell cell21a0 = new PdfPCell();
                                PdfPCell cell21b0 = new PdfPCell();
                                PdfPCell cell21c0 = new PdfPCell();
                                ptContent21ba.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(40, pdfDoc), getCellWidth(40, pdfDoc) });
                                cell21a0.AddElement(table);
                                cell21a0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21ba.AddCell(cell21a0);
                                // The cells are added in the order c, then b. The filled humidity
                                // block therefore lands in the second column and the blank
                                // temperature block in the third, despite the variable names.
                                cell21c0.AddElement(ptContent21a);
                                cell21c0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21ba.AddCell(cell21c0);
                                cell21b0.AddElement(table2);
                                cell21b0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21ba.AddCell(cell21b0);
                                Paragraph paragraph21a = new Paragraph();
                                paragraph21a.Add(ptContent21ba);
                                pdfDoc.Add(paragraph21a);
                            }
                        }
                        else
                        {
                            // Parameter type "2", and any value that is neither "0" nor "1", lands
                            // in this branch. Contains is an ordinal, case-sensitive match, so
                            // only an upper-case "CO" in the type selects the CO layout.
                            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO"))
                            {
                                // This CO case builds both 5-column blocks and the extra-readings
                                // column.
                                table2 = new PdfPTable(5);
                                table2.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                table2.WidthPercentage = 100;
                                table2.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });

                                // This first pass fills the 5-column table2 with SetTemp and the
                                // odd panels, exactly as the temperature-only CO layout does. The
                                // humidity pass follows once every row is in.
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    n = 0;
                                    cell3a = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SetTemp"].ToString()).ToString("0.0"), font8));
                                    cell3a.FixedHeight = 15f;
                                    cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell3a.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table2.AddCell(cell3a);
                                    n++;
                                    for (int j = 1; j <= total_num_panel; j++)
                                    {
                                        if (j % 2 != 0)
                                        {
                                            Chunk c = new Chunk(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString());
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerValue1"].ToString()) <= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))) && (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperValue1"].ToString()) >= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))))
                                            { c.Font = font8; }
                                            else { c.Font = font8R; }
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[i]["Version"].ToString()) > 400)
                                            {
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerLowerValue1"].ToString()) > (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))) || (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperUpperValue1"].ToString()) < (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))))
                                                {
                                                    c.Font = font8R;
                                                    c.SetUnderline(.5f, -1.5f);
                                                }
                                            }
                                            table2.DefaultCell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                            table2.AddCell(new Phrase(c));
                                            n++;
                                        }
                                    }
                                    if (n < table2.NumberOfColumns)
                                    {
                                        for (int j = n; j < table2.NumberOfColumns; j++)
                                        {
                                            cell3a = new PdfPCell();
                                            cell3a.Phrase = new Phrase(string.Empty, font8);
                                            cell3a.FixedHeight = 15f;
                                            cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            table2.AddCell(cell3a);
                                        }
                                    }
                                }
                                // ptContent21a is rebuilt here, after table2 is complete. The two
                                // 5-column blocks are filled in separate passes, but each ends
                                // with one row per reading.
                                ptContent21a = new PdfPTable(5);
                                ptContent21a.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21a.WidthPercentage = 100;
                                ptContent21a.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    n = 0;
                                    cell3 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SetRH"].ToString()).ToString("0.0"), font8));
                                    cell3.FixedHeight = 15f;
                                    cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell3.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    ptContent21a.AddCell(cell3);
                                    n++;
                                    for (int j = 1; j <= total_num_panel; j++)
                                    {
                                        if (j % 2 == 0)
                                        {
                                            Chunk c = new Chunk(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString());
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerValue2"].ToString()) <= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))) && (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperValue2"].ToString()) >= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))))
                                            { c.Font = font8; }
                                            else { c.Font = font8R; }
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[i]["Version"].ToString()) > 400)
                                            {
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerLowerValue2"].ToString()) > (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))) || (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperUpperValue2"].ToString()) < (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))))
                                                {
                                                    c.Font = font8R;
                                                    c.SetUnderline(.5f, -1.5f);
                                                }
                                            }
                                            ptContent21a.DefaultCell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                            ptContent21a.AddCell(new Phrase(c));
                                            n++;
                                        }
                                    }
                                    if (n < ptContent21a.NumberOfColumns)
                                    {
                                        for (int j = n; j < ptContent21a.NumberOfColumns; j++)
                                        {
                                            cell3 = new PdfPCell();
                                            cell3.Phrase = new Phrase(string.Empty, font8);
                                            cell3.FixedHeight = 15f;
                                            cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            ptContent21a.AddCell(cell3);
                                        }
                                    }
                                }
                                // table3 holds the same four guarded extra readings as in the
                                // other CO layouts.
                                table3 = new PdfPTable(4);
                                table3.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                table3.WidthPercentage = 100;
                                table3.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc) });
                                PdfPCell cell21d0 = new PdfPCell();
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    try
                                    {
                                        cell21d0 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue9"].ToString()).ToString("0.0"), font8));
                                    }
                                    catch (Exception)
                                    {
                                        cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    cell21d0.FixedHeight = 15f;
                                    cell21d0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell21d0.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table3.AddCell(cell21d0);
                                    try
                                    {
                                        cell21d0 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue10"].ToString()).ToString("0.0"), font8));
                                    }
                                    catch (Exception)
                                    {
                                        cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    cell21d0.FixedHeight = 15f;
                                    cell21d0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell21d0.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table3.AddCell(cell21d0);
                                    try
                                    {
                                        if (intCO2HidePanel == 1)
                                            cell21d0 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue19"].ToString()).ToString("0.0"), font8));
                                        else
                                            cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    catch (Exception)
                                    {
                                        cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    cell21d0.FixedHeight = 15f;
                                    cell21d0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell21d0.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table3.AddCell(cell21d0);
                                    try
                                    {
                                        if (intCO2HidePanel == 1)
                                            cell21d0 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue20"].ToString()).ToString("0.0"), font8));
                                        else
                                            cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    catch (Exception)
                                    {
                                        cell21d0 = new PdfPCell(new Phrase(string.Empty, font8));
                                    }
                                    cell21d0.FixedHeight = 15f;
                                    cell21d0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell21d0.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table3.AddCell(cell21d0);
                                }

                                // Both value blocks are filled in this case, so the outer row
                                // shows dates, temperature, humidity and extra readings, in that
                                // order.
                                PdfPTable ptContent21b = new PdfPTable(4);
                                ptContent21b.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.WidthPercentage = 100;
                                PdfPCell cell21a0 = new PdfPCell();
                                PdfPCell cell21b0 = new PdfPCell();
                                PdfPCell cell21c0 = new PdfPCell();
                                PdfPCell cell21d0a = new PdfPCell();

                                ptContent21b.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc) });
                                cell21a0.AddElement(table);
                                cell21a0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21a0);
                                cell21b0.AddElement(table2);
                                cell21b0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21b0);
                                cell21c0.AddElement(ptContent21a);
                                cell21c0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21c0);
                                cell21d0a.AddElement(table3);
                                cell21d0a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21b.AddCell(cell21d0a);

                                Paragraph paragraph21a = new Paragraph();
                                paragraph21a.Add(ptContent21b);
                                pdfDoc.Add(paragraph21a);
                            }
                            else
                            {
                                // This is the non-CO layout for both parameters: the 11-column
                                // temperature and humidity blocks side by side.
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    n = 0;
                                    // An empty SetTemp, including DBNull, which ToString turns
                                    // into "", is shown as 0.0 instead of failing the conversion.
                                    cell = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SetTemp"].ToString() == "" ? "0" : myDataset.Tables[0].Rows[i]["SetTemp"].ToString()).ToString("0.0"), font8));
                                    cell.FixedHeight = 15f;
                                    cell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    cell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                    table2.AddCell(cell);
                                    n++;
                                    // This pass sends odd panels to table2, checked against the
                                    // suffix-1 limits; even panels are read only in the second
                                    // pass below. With total_num_panel 8 the row is the set point
                                    // plus panels 1, 3, 5 and 7, then 6 blanks.
                                    for (int j = 1; j <= total_num_panel; j++)
                                    {
                                        if (j % 2 != 0)
                                        {
                                            Chunk c = new Chunk(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString());
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerValue1"].ToString()) <= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))) && (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperValue1"].ToString()) >= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))))
                                            { c.Font = font8; }
                                            else { c.Font = font8R; }
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[i]["Version"].ToString()) > 400)
                                            {
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerLowerValue1"].ToString()) > (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))) || (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperUpperValue1"].ToString()) < (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))))
                                                {
                                                    c.Font = font8R;
                                                    c.SetUnderline(.5f, -1.5f);
                                                }
                                            }
                                            table2.DefaultCell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                            table2.AddCell(new Phrase(c));
                                            n++;
                                        }
                                    }
                                    if (n < table2.NumberOfColumns)
                                    {
                                        for (int j = n; j < table2.NumberOfColumns; j++)
                                        {
                                            cell3a = new PdfPCell();
                                            cell3a.Phrase = new Phrase(string.Empty, font8);
                                            cell3a.FixedHeight = 15f;
                                            cell3a.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            table2.AddCell(cell3a);
                                        }
                                    }
                                }
                                // The second pass over the rows fills the humidity block. Both
                                // blocks end up with one row per reading.
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    n = 0;
                                    // Unlike SetTemp in the pass above, SetRH has no empty-string
                                    // fallback, so an empty value throws FormatException here.
                                    // This cell also sets no HorizontalAlignment and so stays
                                    // left-aligned.
                                    cell = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SetRH"].ToString()).ToString("0.0"), font8));
                                    cell.FixedHeight = 15f;
                                    cell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                    ptContent21a.AddCell(cell);
                                    n++;
                                    for (int j = 1; j <= total_num_panel; j++)
                                    {
                                        if (j % 2 == 0)
                                        {
                                            Chunk c = new Chunk(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString());
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerValue2"].ToString()) <= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))) && (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperValue2"].ToString()) >= (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))))
                                            { c.Font = font8; }
                                            else { c.Font = font8R; }
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[i]["Version"].ToString()) > 400)
                                            {
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorLowerLowerValue2"].ToString()) > (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))) || (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorUpperUpperValue2"].ToString()) < (Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue" + j.ToString()].ToString()))))
                                                {
                                                    c.Font = font8R;
                                                    c.SetUnderline(.5f, -1.5f);
                                                }
                                            }
                                            ptContent21a.DefaultCell.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER;
                                            ptContent21a.AddCell(new Phrase(c));
                                            n++;
                                        }
                                    }
                                    if (n < ptContent21a.NumberOfColumns)
                                    {
                                        for (int j = n; j < ptContent21a.NumberOfColumns; j++)
                                        {
                                            cell3 = new PdfPCell();
                                            cell3.Phrase = new Phrase(string.Empty, font8);
                                            cell3.FixedHeight = 15f;
                                            cell3.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                            ptContent21a.AddCell(cell3);
                                        }
                                    }
                                }
                                PdfPTable ptContent21ba = new PdfPTable(3);
                                ptContent21ba.DefaultCell.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21ba.WidthPercentage = 100;
                                PdfPCell cell21a0 = new PdfPCell();
                                PdfPCell cell21b0 = new PdfPCell();
                                PdfPCell cell21c0 = new PdfPCell();
                                // This layout uses the same 18/41/41 weights as the DC layout.
                                ptContent21ba.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(41, pdfDoc), getCellWidth(41, pdfDoc) });
                                cell21a0.AddElement(table);
                                cell21a0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21ba.AddCell(cell21a0);
                                cell21b0.AddElement(table2);
                                cell21b0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21ba.AddCell(cell21b0);
                                cell21c0.AddElement(ptContent21a);
                                cell21c0.Border = iTextSharp.text.Rectangle.NO_BORDER;
                                ptContent21ba.AddCell(cell21c0);
                                Paragraph paragraph21a = new Paragraph();
                                paragraph21a.Add(ptContent21ba);
                                pdfDoc.Add(paragraph21a);
                            }
                        }
                    }

                }
            }
            catch (Exception ex1)
            {

                // The caught exception is thrown on to the caller, so any failure in the layout
                // code still surfaces. The finally block below runs before the exception leaves
                // the method.
                throw ex1;
            }
            finally
            {
                // The forced collection runs on every exit from the method, after success and
                // after a rethrown failure alike.
                GC.Collect(4, GCCollectionMode.Forced);
            }
        }
    }
}
