/*
 * Writes the body of a logged-readings report onto a new page of an open PDF document, with one
 * line for each row of the DataSet's first table. Each reading gets a line in a left block holding
 * its number, date and time. It also gets a matching line in each nested value table placed beside
 * that block inside one outer table. The first row's equipment type and the session's
 * AVDLParameterType choose which value tables exist, how many columns they have and their order.
 * Each reading loop adds a fixed count of cells and pads with blanks, so every nested table keeps
 * one row per reading.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

using System.Data;
using System.Data.SqlClient;

using iTextSharp.text;
using iTextSharp.text.pdf;

using it = iTextSharp.text;
using System.Drawing;
namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ApproveDataLogPdfReport : System.Web.UI.Page
    {
        /// <summary>
        /// Method to create AVDL report format.
        /// </summary>
        private void ReportContent(Document pdfDoc, DataSet myDataset)
        {
            // fontTableRowWhite and fontTableRowRed are both black and both use bfFonts at the
            // pdfTableFont size. They differ only in weight, so an in-range value prints in normal
            // weight and an out-of-range one in bold. Changing pdfTableFont resizes every value in
            // the tables, but the 15-point fixed heights set on cells below are literal numbers
            // and do not follow it.
            it.Font fontTableRowWhite = new it.Font(bfFonts, pdfTableFont, it.Font.NORMAL, it.Color.BLACK);
            it.Font fontPeriod = new it.Font(bfFonts, 15, it.Font.NORMAL, it.Color.BLACK);
            it.Font fontLegend = new it.Font(bfFonts, 12, it.Font.NORMAL, it.Color.BLACK);
            it.Font fontLegend3 = new it.Font(bfFonts, 12, it.Font.UNDERLINE, it.Color.BLACK);
            it.Font fontTableRowRed = new it.Font(bfFonts, pdfTableFont, it.Font.BOLD, it.Color.BLACK);
            int intSensorCount = 0;
            string strCO2HidePanel = string.Empty;

            // The catch accepts any exception type, so three different failures end the same way.
            // An empty table makes Rows[0] throw IndexOutOfRangeException. A missing ParameterNo
            // column makes the row indexer throw ArgumentException. A ten-digit number makes
            // Convert.ToInt32 throw OverflowException. A negative count is not rejected here
            // either; every sensor loop below starts at 1, so it runs zero times.
            try
            {
                // ParameterNo sets how many SensorValueN columns the loops below read, from
                // SensorValue1 up to SensorValueN. It is read from the first row only, so every
                // row is assumed to have the same sensor count.
                intSensorCount = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            }
            catch (Exception ex)
            {
                // If there are no rows, or the value is missing or not numeric, the count falls
                // back to 0. The loops then add only the set-point cell and pad the rest of each
                // row with blanks.
                intSensorCount = 0;
            }

            // new page
            pdfDoc.NewPage();

            // Every branch below adds its outer table to pdfDoc only as its last step. A
            // conversion failure anywhere inside therefore leaves the page started above with no
            // body, and the partly built tables are dropped when the exception leaves this block.
            // The catch and finally at the end of the method cover everything inside this try.
            try
            {
                // col & row for date & time without caption got black line
                PdfPTable tblRowHeader = new PdfPTable(3);
                // tblRowHeader is the one table shared by every branch, and it is always placed
                // whole into the first cell of the outer table. It gets exactly one row per
                // reading, so its row count is the reference that every nested value table beside
                // it has to match. WidthPercentage 100 makes it fill that first cell.
                tblRowHeader.WidthPercentage = 100;
                // The widths 5, 8 and 5 give the number, date and time columns. getCellWidth
                // scales each share to the page, so the date column is the widest.
                tblRowHeader.SetTotalWidth(new float[] { getCellWidth(5, pdfDoc), getCellWidth(8, pdfDoc), getCellWidth(5, pdfDoc) });
                // blank row
                PdfPCell cell = null;

                // row 1
                if (myDataset.Tables[0].Rows.Count == 0)
                {
                    // When there are no readings, a single line of three blank cells is added so
                    // that tblRowHeader has at least one row. The bound comes from
                    // NumberOfColumns, which is 3 here, the same as the three cells added per
                    // reading in the other branch.
                    for (int c = 0; c < tblRowHeader.NumberOfColumns; c++)
                    {
                        // An empty Phrase still carries fontTableRowWhite. With FixedHeight 15,
                        // the blank line takes the same height as a real reading line.
                        cell = new PdfPCell(new Phrase("", fontTableRowWhite));
                        cell.FixedHeight = 15f;
                        cell.Border = 0;
                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        tblRowHeader.AddCell(cell);
                    }
                }
                else
                {
                    // Readings are taken in the order the DataSet's first table holds them, and
                    // nothing here sorts them. Row i of tblRowHeader therefore belongs to reading
                    // i. Every nested table below walks the same rows in the same index order,
                    // which keeps each value line beside its own date and time.
                    for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                    {
                        // counter
                        cell = new PdfPCell(new Phrase(Convert.ToString(i + 1), fontTableRowWhite));
                        // The number printed is i + 1, so with 40 readings the lines run from 1 to
                        // 40. FixedHeight pins the row at 15 points whatever the text, so a larger
                        // font cannot make the row taller.
                        cell.FixedHeight = 15f;
                        cell.Border = 0;
                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        tblRowHeader.AddCell(cell);

                        // date
                        cell = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[0].Rows[i]["LogDateTime"]).ToString("dd-MM-yyyy"), fontTableRowWhite));
                        // LogDateTime goes through Convert.ToDateTime twice per reading, once here
                        // and once for the time. A DBNull value makes the conversion throw
                        // InvalidCastException, which the outer catch passes on. The pattern
                        // "dd-MM-yyyy" gives a two-digit day, a two-digit month and a four-digit
                        // year joined by dashes. Neither this cell nor the time cell sets
                        // HorizontalAlignment, so both keep PdfPCell's default left alignment
                        // while the number is centered.
                        cell.FixedHeight = 15f;
                        cell.Border = 0;
                        tblRowHeader.AddCell(cell);

                        // time
                        cell = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[0].Rows[i]["LogDateTime"]).ToString("HH:mm"), fontTableRowWhite));
                        // "HH:mm" gives a 24-hour clock without seconds, so a reading at 2:05 in
                        // the afternoon prints as 14:05. Two readings within the same minute show
                        // the same time, and only the row number tells them apart.
                        cell.FixedHeight = 15f;
                        cell.Border = 0;
                        tblRowHeader.AddCell(cell);
                    }
                }

                // double col (DRY & WET BULB TEMPERATURE)
                PdfPTable tblBodyLeft = new PdfPTable(11);
                // These two 11-column tables are used by the DC branch, by the CI, TC, VO and LO
                // branch, and by the non-CO paths for other types. The PS, SH and CO paths replace
                // one or both of them with 5-column tables before any cell is added.
                tblBodyLeft.DefaultCell.Border = 0;
                tblBodyLeft.WidthPercentage = 100;
                // Ten columns get width 5 and the last gets 6, so the eleventh column is slightly
                // wider than the rest. It holds either the tenth value in a row or padding.
                // SetTotalWidth needs exactly as many widths as the 11 columns given to the
                // constructor, or it throws.
                tblBodyLeft.SetTotalWidth(new float[] { getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc),
                                                        getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc),
                                                        getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc),
                                                        getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc),
                                                        getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc),
                                                        getCellWidth(6, pdfDoc) });
                // tblBodyRight gets the same 11 widths as tblBodyLeft, so the dry and wet tables
                // line up column for column when they sit in the two equal outer cells.
                PdfPTable tblBodyRight = new PdfPTable(11);
                tblBodyRight.DefaultCell.Border = 0;
                tblBodyRight.WidthPercentage = 100;
                tblBodyRight.SetTotalWidth(new float[] { getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc),
                                                        getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc),
                                                        getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc),
                                                        getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc),
                                                        getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc),
                                                        getCellWidth(6, pdfDoc) });
                // single col (COOLING)
                PdfPTable tblBodyCoolingLeft = new PdfPTable(4);

                // blank row
                // blank col
                cell = null;
                // cell1 is used for cells going into the wet table, and cell for the header and
                // dry tables. Each loop pass assigns a new PdfPCell before setting it up and
                // adding it, so no single cell object is added to two tables.
                PdfPCell cell1 = null;

                // row 1
                if (myDataset.Tables[0].Rows.Count == 0)
                {
                    // Each pass adds one blank cell to each of the two tables, 11 passes in all.
                    // Using tblBodyLeft's column count for both relies on tblBodyRight also having
                    // 11 columns, which is true because both are built the same way above.
                    for (int c = 0; c < tblBodyLeft.NumberOfColumns; c++)
                    {
                        // Here cell1 goes into the dry table and cell goes into the wet table, the
                        // reverse of how they are used elsewhere. Both cells are blank, so the
                        // output is the same either way.
                        cell1 = new PdfPCell(new Phrase("", fontTableRowWhite));
                        cell1.FixedHeight = 15f;
                        cell1.Border = 0;
                        cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        tblBodyLeft.AddCell(cell1);

                        cell = new PdfPCell(new Phrase("", fontTableRowWhite));
                        cell.FixedHeight = 15f;
                        cell.Border = 0;
                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        tblBodyRight.AddCell(cell);
                    }
                }
                else
                {
                    // Only the first row's equipment type picks the layout. Contains is a
                    // substring test, so any type holding one of these codes takes this path.
                    if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CI") ||
                        myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PS") ||
                        myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("TC") ||
                        myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC") ||
                        myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("SH") ||
                        myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("VO") ||
                        myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("LO"))
                    {
                        // The branch order matters. A type containing both "DC" and another code,
                        // such as "SH", is handled here, and the later branches never see it.
                        if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                        {
                            // Parameter type "0" fills the dry-bulb table, "1" fills the wet-bulb
                            // table and "2" fills both. A table that is not filled stays empty in
                            // the combined layout.
                            if (Session["AVDLParameterType"].ToString() == "0" || Session["AVDLParameterType"].ToString() == "2")
                            {
                                // For each reading, the dry table gets SetTemp, then the odd
                                // sensors, then blanks up to 11 cells. With a count of 6, that is
                                // SetTemp and sensors 1, 3 and 5. tempcount ends at 4, and the
                                // padding adds 7 blank cells.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    // tempcount counts the cells added for this reading, including
                                    // the set-point, so the padding below knows how many blanks
                                    // complete the row.
                                    int tempcount = 0;

                                    // left col (DRY BULB)
                                    cell = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0"), fontTableRowWhite));
                                    // SetTemp is parsed with Convert.ToDecimal and shown with one
                                    // decimal place using the current culture, so 21.24 prints as
                                    // 21.2 and 20 prints as 20.0. A DBNull SetTemp becomes an
                                    // empty string through ToString, and that string makes the
                                    // conversion throw FormatException, which abandons the whole
                                    // body.
                                    cell.FixedHeight = 15f;
                                    cell.Border = 0;
                                    cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    tblBodyLeft.AddCell(cell);
                                    tempcount++;

                                    // Each pass builds the column name from "SensorValue" and i,
                                    // so the table must hold SensorValue1 up to SensorValueN,
                                    // where N is the count. A missing column makes the row indexer
                                    // throw. On this path only the odd columns are read, so a
                                    // missing even column is never touched when parameter "0"
                                    // skips the wet loop.
                                    for (int i = 1; i <= intSensorCount; i++)
                                    {
                                        // Odd sensor numbers (1, 3, 5 and so on) go to the
                                        // dry-bulb column and even ones go to the wet-bulb column.
                                        // With a count of 8, sensors 1, 3, 5 and 7 fill four cells
                                        // after the set-point.
                                        if (i % 2 != 0)
                                        {
                                            // The raw sensor text is printed as stored and not
                                            // reformatted. Only the range check converts it to a
                                            // decimal, so a blank value fails there.
                                            Chunk chunkDryBulbValue1 = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());

                                            // A value inside the closed range from
                                            // SensorLowerValue1 to SensorUpperValue1 is printed in
                                            // the normal font, and any other value is printed
                                            // bold. Every sensor in the row is checked against the
                                            // same first-pair limits.
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) &&
                                                (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                chunkDryBulbValue1.Font = fontTableRowWhite;
                                            else
                                                chunkDryBulbValue1.Font = fontTableRowRed;
                                            // The second-level limits are checked only when the
                                            // row's Version is above 400. When they match, the
                                            // value is underlined as well as bold, and this
                                            // overrides the font chosen above.
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) ||
                                            (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                {
                                                    // Bold is set again here for a value that passed the
                                                    // first-level test but breaks the second level. That
                                                    // can only happen when a second-level limit lies
                                                    // inside the first-level range. For a value that is
                                                    // already bold, this line changes nothing, and the
                                                    // underline is the only mark added.
                                                    chunkDryBulbValue1.Font = fontTableRowRed;
                                                    chunkDryBulbValue1.SetUnderline(0.5f, -1.5f);
                                                }
                                            // These cells go through the table's DefaultCell, so
                                            // they get the default cell's border 0 and centering.
                                            // They do not get the 15-point fixed height that
                                            // explicitly built cells have.
                                            tblBodyLeft.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                            // The chunk carries its own font, so wrapping it in a
                                            // Phrase keeps the weight chosen above. AddCell copies
                                            // the alignment from DefaultCell when it builds the
                                            // cell, so the alignment has to be set before this
                                            // call. Setting it on every pass gives the same result
                                            // as setting it once.
                                            tblBodyLeft.AddCell(new Phrase(chunkDryBulbValue1));

                                            // tempcount grows only when a cell is actually added,
                                            // so the even sensors skipped by the parity test do
                                            // not use up a column.
                                            tempcount++;
                                        }
                                    }

                                    // The padding fills the row up to the table's column count, so
                                    // the next reading starts on a new row. If tempcount went over
                                    // 11, the extra cells would wrap into the next reading's row
                                    // and shift every following row.
                                    if (tempcount < tblBodyLeft.NumberOfColumns)
                                        for (int k = tempcount; k < tblBodyLeft.NumberOfColumns; k++)
                                        {
                                            // With a count of 0, a row is SetTemp plus ten of
                                            // these blanks. All eleven cells have FixedHeight 15,
                                            // so that row is exactly 15 points high, the same as
                                            // the header row beside it.
                                            cell = new PdfPCell();
                                            cell.Phrase = new Phrase(string.Empty, fontTableRowWhite);
                                            cell.FixedHeight = 15f;
                                            cell.Border = 0;
                                            tblBodyLeft.AddCell(cell);
                                        }
                                }
                            }

                            // This loop is independent of the dry loop above, so with parameter
                            // "2" both tables get one row per reading.
                            if (Session["AVDLParameterType"].ToString() == "1" || Session["AVDLParameterType"].ToString() == "2")
                            {
                                // For each reading, the wet table gets SetRH, then the even
                                // sensors, then blanks up to 11 cells. With a count of 8, sensors
                                // 2, 4, 6 and 8 follow SetRH to make 5 cells, and 6 blanks
                                // complete the row.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    int tempcount = 0;

                                    // right col (WET BULB)
                                    cell1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetRH"].ToString()).ToString("0.0"), fontTableRowWhite));
                                    // SetRH is formatted like SetTemp, with one decimal place, and
                                    // an empty value throws in the same way.
                                    cell1.FixedHeight = 15f;
                                    cell1.Border = 0;
                                    cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    tblBodyRight.AddCell(cell1);
                                    tempcount++;
                                    // This loop has the same bound as the dry pass, so with an odd
                                    // count the last sensor goes to the dry table only. With 7,
                                    // the wet table gets sensors 2, 4 and 6, and the dry table
                                    // gets 1, 3, 5 and 7.
                                    for (int i = 1; i <= intSensorCount; i++)
                                    {
                                        if (i % 2 == 0)
                                        {
                                            Chunk chunkWetBulbVaule2 = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                            // Wet-bulb values are checked against the second pair
                                            // of limits, SensorLowerValue2 and SensorUpperValue2,
                                            // while dry-bulb values use the first pair.
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) &&
                                                (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                chunkWetBulbVaule2.Font = fontTableRowWhite;
                                            else
                                                chunkWetBulbVaule2.Font = fontTableRowRed;
                                            // Version is read from each reading's own row, not
                                            // from the first row, so in one report some lines can
                                            // get the second-level test and others not. The
                                            // comparison is strict: a Version of 400 skips the
                                            // test and 401 runs it. Convert.ToInt32 on text with a
                                            // decimal point, such as 400.5, throws
                                            // FormatException.
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) ||
                                            (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                {
                                                    chunkWetBulbVaule2.Font = fontTableRowRed;
                                                    chunkWetBulbVaule2.SetUnderline(0.5f, -1.5f);
                                                }
                                            tblBodyRight.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                            tblBodyRight.AddCell(new Phrase(chunkWetBulbVaule2));

                                            tempcount++;
                                        }
                                    }

                                    // The wet table is padded by the same rule as the dry one.
                                    // With a count of 0, each wet row is SetRH and ten blanks.
                                    if (tempcount < tblBodyRight.NumberOfColumns)
                                        for (int k = tempcount; k < tblBodyRight.NumberOfColumns; k++)
                                        {
                                            cell1 = new PdfPCell();
                                            cell1.Phrase = new Phrase(string.Empty, fontTableRowWhite);
                                            cell1.FixedHeight = 15f;
                                            cell1.Border = 0;
                                            tblBodyRight.AddCell(cell1);
                                        }
                                }
                            }

                            // combine left mark position & right col tables (LEFT :  DRY & RIGHT : WET)
                            PdfPTable tblBody = new PdfPTable(3);
                            // tblBody is a one-row outer table, and each of its cells holds a
                            // whole nested table. Border 0 on its DefaultCell does not reach col1
                            // to col3, because explicitly built PdfPCell objects do not take
                            // DefaultCell settings. That is why each of them sets Border 0 itself.
                            tblBody.DefaultCell.Border = 0;
                            tblBody.WidthPercentage = 100;
                            // AddElement switches a cell to composite mode, which lets a complete
                            // PdfPTable sit inside one outer cell. The nested table then takes its
                            // width from that cell.
                            PdfPCell col1 = new PdfPCell();
                            PdfPCell col2 = new PdfPCell();
                            PdfPCell col3 = new PdfPCell();
                            // The widths 18, 41 and 41 match the row-header column and the two
                            // 11-column sensor tables. Each nested table is placed in one cell, so
                            // its rows must line up with the header table rows, which all have the
                            // same 15-point fixed height.
                            tblBody.SetTotalWidth(new float[]{getCellWidth(18, pdfDoc),
                getCellWidth(41, pdfDoc), getCellWidth(41, pdfDoc)});

                            // tblRowHeader is added to the outer table in every branch that writes
                            // a body. Only one branch runs per call, so it is placed once.
                            col1.AddElement(tblRowHeader);
                            col1.Border = 0;
                            tblBody.AddCell(col1);

                            // For parameter "1", the wet-bulb table is swapped into the second
                            // column so that it sits next to the date and time columns. Any other
                            // parameter value adds only col1, and the 3-column body row is left
                            // incomplete.
                            if (Session["AVDLParameterType"].ToString() == "0" || Session["AVDLParameterType"].ToString() == "2")
                            {
                                // Parameters "0" and "2" share this order, with dry before wet.
                                // With "0" the wet loop never ran, so col3 holds a table with no
                                // cells.
                                col2.AddElement(tblBodyLeft);
                                col2.Border = 0;
                                tblBody.AddCell(col2);

                                col3.AddElement(tblBodyRight);
                                col3.Border = 0;
                                tblBody.AddCell(col3);
                            }
                            else if (Session["AVDLParameterType"].ToString() == "1")
                            {
                                // With "1" only the wet loop ran, so the tblBodyLeft placed in
                                // col3 has no cells and the third column stays blank.
                                col2.AddElement(tblBodyRight);
                                col2.Border = 0;
                                tblBody.AddCell(col2);

                                col3.AddElement(tblBodyLeft);
                                col3.Border = 0;
                                tblBody.AddCell(col3);
                            }

                            // Wrapping the table in a Paragraph places it in the document flow
                            // after the new page started at the top of this method.
                            Paragraph para = new Paragraph();
                            para.Add(tblBody);
                            pdfDoc.Add(para);
                        }
                        else if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PS"))
                        {
                            // PS layouts use 5-column sensor tables, so a reading can show at most
                            // the set-point and 4 sensor values without wrapping.
                            tblBodyCoolingLeft = new PdfPTable(4);
                            // The cooling table has four equal columns. For each reading they hold
                            // SensorValue9, SensorValue10, SensorValue19 and SensorValue20, in
                            // that order. It replaces the empty 4-column table declared earlier.
                            tblBodyCoolingLeft.DefaultCell.Border = 0;
                            tblBodyCoolingLeft.WidthPercentage = 100;
                            tblBodyCoolingLeft.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc),
                                                                           getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc)});
                            PdfPCell CoolingCol1 = new PdfPCell();

                            // Reassigning the left and right tables drops the 11-column versions
                            // built earlier. Nothing had been added to them on this path.
                            tblBodyLeft = new PdfPTable(5);
                            // Each of the five columns gets an equal share of 20, so SetTemp and
                            // four values split the width evenly.
                            tblBodyLeft.DefaultCell.Border = 0;
                            tblBodyLeft.WidthPercentage = 100;
                            tblBodyLeft.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc),
                                                                    getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc),
                                                                    getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc)});

                            tblBodyRight = new PdfPTable(5);
                            tblBodyRight.DefaultCell.Border = 0;
                            tblBodyRight.WidthPercentage = 100;
                            tblBodyRight.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc),
                                                                     getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc),
                                                                     getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc)});

                            // With parameter "1" this block is skipped. On the PS path the dry
                            // table then has no cells, and only the wet and cooling tables carry
                            // values.
                            if (Session["AVDLParameterType"].ToString() == "0" || Session["AVDLParameterType"].ToString() == "2")
                            {
                                // Only an exact "PS" type prints every sensor from 1 to the count
                                // in the dry table. Other types containing "PS" print only the odd
                                // sensors. With a count of 4, "PS" fills 5 cells, while the others
                                // fill 3 cells plus 2 blank cells.
                                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "PS")
                                {
                                    // With an exact "PS" type and a count of 4, each row is
                                    // SetTemp and sensors 1 to 4, exactly 5 cells with no padding.
                                    // With a count of 3, one blank completes the row.
                                    for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                    {
                                        int tempcount = 0;

                                        // left col (DRY BULB)
                                        cell = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0"), fontTableRowWhite));
                                        cell.FixedHeight = 15f;
                                        cell.Border = 0;
                                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyLeft.AddCell(cell);
                                        tempcount++;

                                        // There is no odd/even filter here. If the count is above
                                        // 4, tempcount passes 5, no padding is added, and the
                                        // extra cells move into the next reading's row.
                                        for (int i = 1; i <= intSensorCount; i++)
                                        {
                                            Chunk chunkDryBulbValue1 = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());

                                            // On this path, even-numbered sensors are also checked
                                            // against SensorLowerValue1 and SensorUpperValue1.
                                            // Elsewhere they go to the wet table and use the
                                            // second pair, but here sensor 2, for example, is
                                            // judged by the dry limits.
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) &&
                                                (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                chunkDryBulbValue1.Font = fontTableRowWhite;
                                            else
                                                chunkDryBulbValue1.Font = fontTableRowRed;
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) ||
                                            (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                {
                                                    chunkDryBulbValue1.Font = fontTableRowRed;
                                                    chunkDryBulbValue1.SetUnderline(0.5f, -1.5f);
                                                }
                                            tblBodyLeft.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                            tblBodyLeft.AddCell(new Phrase(chunkDryBulbValue1));

                                            tempcount++;
                                        }

                                        if (tempcount < tblBodyLeft.NumberOfColumns)
                                            for (int k = tempcount; k < tblBodyLeft.NumberOfColumns; k++)
                                            {
                                                cell = new PdfPCell();
                                                cell.Phrase = new Phrase(string.Empty, fontTableRowWhite);
                                                cell.FixedHeight = 15f;
                                                cell.Border = 0;
                                                tblBodyLeft.AddCell(cell);
                                            }
                                    }
                                }
                                else
                                {
                                    // Any other type containing "PS", such as one containing
                                    // "PSH", shows only the odd sensors in the dry table. The even
                                    // ones can appear in the wet table built further down.
                                    for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                    {
                                        int tempcount = 0;

                                        // left col (DRY BULB)
                                        cell = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0"), fontTableRowWhite));
                                        cell.FixedHeight = 15f;
                                        cell.Border = 0;
                                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyLeft.AddCell(cell);
                                        tempcount++;

                                        for (int i = 1; i <= intSensorCount; i++)
                                        {
                                            if (i % 2 != 0)
                                            {
                                                Chunk chunkDryBulbValue1 = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());

                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) &&
                                                    (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                    chunkDryBulbValue1.Font = fontTableRowWhite;
                                                else
                                                    chunkDryBulbValue1.Font = fontTableRowRed;
                                                // In this branch the second-level test uses >= and
                                                // <=, so a value equal to a limit also counts. The
                                                // other branches use strict comparisons.
                                                if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                                    if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) ||
                                            (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                    {
                                                        // Because the test above is inclusive, a value equal
                                                        // to a second-level limit is underlined on this path
                                                        // only. Take SensorUpperUpperValue1 at 30.0 and a
                                                        // reading of exactly 30.0 that is inside the
                                                        // first-level range. Here it is bold and underlined,
                                                        // but on the exact-"PS" path it stays in normal
                                                        // weight.
                                                        chunkDryBulbValue1.Font = fontTableRowRed;
                                                        chunkDryBulbValue1.SetUnderline(0.5f, -1.5f);
                                                    }
                                                tblBodyLeft.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                                tblBodyLeft.AddCell(new Phrase(chunkDryBulbValue1));

                                                tempcount++;
                                            }
                                        }

                                        if (tempcount < tblBodyLeft.NumberOfColumns)
                                            for (int k = tempcount; k < tblBodyLeft.NumberOfColumns; k++)
                                            {
                                                cell = new PdfPCell();
                                                cell.Phrase = new Phrase(string.Empty, fontTableRowWhite);
                                                cell.FixedHeight = 15f;
                                                cell.Border = 0;
                                                tblBodyLeft.AddCell(cell);
                                            }
                                    }
                                }
                            }

                            // The cooling columns are filled for every PS reading, whatever the
                            // parameter type, so this table always has one row per reading.
                            for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                            {
                                // SensorValue9 and SensorValue10 are converted without a guard, so
                                // a non-numeric value stops the whole report. SensorValue19 and
                                // SensorValue20 fall back to blank cells.
                                CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue9"].ToString()).ToString("0.0"), fontTableRowWhite));
                                CoolingCol1.FixedHeight = 15f;
                                CoolingCol1.Border = 0;
                                CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                tblBodyCoolingLeft.AddCell(CoolingCol1);

                                CoolingCol1 = new PdfPCell();

                                CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue10"].ToString()).ToString("0.0"), fontTableRowWhite));
                                CoolingCol1.FixedHeight = 15f;
                                CoolingCol1.Border = 0;
                                CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                tblBodyCoolingLeft.AddCell(CoolingCol1);

                                CoolingCol1 = new PdfPCell();

                                try
                                {
                                    // If the SensorValue19 column is missing or its value is not
                                    // numeric, the exception is caught and the cell is left empty.
                                    // This keeps the 4-column row complete.
                                    CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue19"].ToString()).ToString("0.0"), fontTableRowWhite));
                                }
                                catch (Exception ex)
                                {
                                    // The blank fallback cell still gets the fixed height, border
                                    // and alignment below. A failed value therefore takes the same
                                    // 15-point slot as a real one, and the 4-cell row stays
                                    // complete.
                                    CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                }
                                CoolingCol1.FixedHeight = 15f;
                                CoolingCol1.Border = 0;
                                CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                tblBodyCoolingLeft.AddCell(CoolingCol1);

                                CoolingCol1 = new PdfPCell();

                                try
                                {
                                    // SensorValue20 for column 4 is guarded the same way as
                                    // SensorValue19. Data that lacks these two columns still gives
                                    // full cooling rows, with the last two cells blank.
                                    CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue20"].ToString()).ToString("0.0"), fontTableRowWhite));
                                }
                                catch (Exception ex)
                                {
                                    CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                }
                                CoolingCol1.FixedHeight = 15f;
                                CoolingCol1.Border = 0;
                                CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                tblBodyCoolingLeft.AddCell(CoolingCol1);
                            }
                            // right col (WET BULB)
                            if ((myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH")) &&
                                Session["AVDLParameterType"].ToString() == "1" || Session["AVDLParameterType"].ToString() == "2")
                            {
                                // The condition above groups as (type contains "PSH" and parameter
                                // is "1") or parameter is "2", because && binds tighter than ||.
                                // So parameter "2" fills the wet table for every PS type, exact
                                // "PS" included. Parameter "1" fills it only for a type containing
                                // "PSH", and "0" never does.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    int tempcount = 0;
                                    // With a count of 4 on this 5-column table, a wet row is
                                    // SetRH, sensors 2 and 4, then 2 blanks.
                                    cell1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetRH"].ToString()).ToString("0.0"), fontTableRowWhite));
                                    cell1.FixedHeight = 15f;
                                    cell1.Border = 0;
                                    cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    tblBodyRight.AddCell(cell1);
                                    tempcount++;
                                    for (int i = 1; i <= intSensorCount; i++)
                                    {
                                        if (i % 2 == 0)
                                        {
                                            Chunk chunkWetBulbVaule2 = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) &&
                                                (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                chunkWetBulbVaule2.Font = fontTableRowWhite;
                                            else
                                                chunkWetBulbVaule2.Font = fontTableRowRed;
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) ||
                                        (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                {
                                                    chunkWetBulbVaule2.Font = fontTableRowRed;
                                                    chunkWetBulbVaule2.SetUnderline(0.5f, -1.5f);
                                                }
                                            tblBodyRight.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                            tblBodyRight.AddCell(new Phrase(chunkWetBulbVaule2));

                                            tempcount++;
                                        }
                                    }
                                    if (tempcount < tblBodyRight.NumberOfColumns)
                                        for (int k = tempcount; k < tblBodyRight.NumberOfColumns; k++)
                                        {
                                            cell1 = new PdfPCell();
                                            cell1.Phrase = new Phrase(string.Empty, fontTableRowWhite);
                                            cell1.FixedHeight = 15f;
                                            cell1.Border = 0;
                                            tblBodyRight.AddCell(cell1);
                                        }
                                }
                            }
                            else
                            {
                                // If the wet-bulb branch is not taken, exactly one row of blanks
                                // is added instead of one row per reading. This keeps the nested
                                // table from being empty.
                                for (int j = 0; j < tblBodyRight.NumberOfColumns; j++)
                                {
                                    // tblBodyRight has 5 columns on this path, so this adds one
                                    // line of 5 blanks. With many readings, the wet column shows a
                                    // single blank line at the top while the other columns have
                                    // one line per reading.
                                    cell1 = new PdfPCell(new Phrase("", fontTableRowWhite));
                                    cell1.FixedHeight = 15f;
                                    cell1.Border = 0;
                                    cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    tblBodyRight.AddCell(cell1);
                                }
                            }

                            // combine left mark position & right col tables (LEFT :  DRY , WET & COOLING)
                            PdfPTable tblBody = new PdfPTable(4);
                            // The outer table has four columns here: the header block, two value
                            // tables and, in the fourth cell, the cooling table.
                            tblBody.DefaultCell.Border = 0;
                            tblBody.WidthPercentage = 100;
                            PdfPCell col1 = new PdfPCell();
                            PdfPCell col2 = new PdfPCell();
                            PdfPCell col3 = new PdfPCell();
                            PdfPCell col4 = new PdfPCell();

                            // The widths 18, 28, 28 and 24 make room for the fourth cooling
                            // column. They add up to 98 rather than 100.
                            tblBody.SetTotalWidth(new float[]{getCellWidth(18, pdfDoc),
                            getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc)});

                            col1.AddElement(tblRowHeader);
                            col1.Border = 0;
                            tblBody.AddCell(col1);

                            // The "2" and "0" branches produce the same layout. Every other value,
                            // including "1", puts the wet-bulb table before the dry-bulb table.
                            if (Session["AVDLParameterType"].ToString() == "2")
                            {
                                // Under "2", dry is in col2 and wet is in col3, and both tables
                                // have one row per reading.
                                col2.AddElement(tblBodyLeft);
                                col2.Border = 0;
                                tblBody.AddCell(col2);

                                col3.AddElement(tblBodyRight);
                                col3.Border = 0;
                                tblBody.AddCell(col3);
                            }
                            else if (Session["AVDLParameterType"].ToString() == "0")
                            {
                                // Under "0", the order is the same as under "2", but the wet table
                                // holds only the single blank line added above.
                                col2.AddElement(tblBodyLeft);
                                col2.Border = 0;
                                tblBody.AddCell(col2);

                                col3.AddElement(tblBodyRight);
                                col3.Border = 0;
                                tblBody.AddCell(col3);
                            }
                            else
                            {
                                // This covers "1" and any other parameter value. The dry table is
                                // empty here, because its loops run only for "0" and "2". The wet
                                // table has readings only when the type contains "PSH" and the
                                // parameter is "1".
                                col2.AddElement(tblBodyRight);
                                col2.Border = 0;
                                tblBody.AddCell(col2);

                                col3.AddElement(tblBodyLeft);
                                col3.Border = 0;
                                tblBody.AddCell(col3);
                            }
                            // The cooling table goes into col4 whatever the parameter, because its
                            // loop ran for every PS reading.
                            col4.AddElement(tblBodyCoolingLeft);
                            col4.Border = 0;
                            tblBody.AddCell(col4);

                            Paragraph para = new Paragraph();
                            para.Add(tblBody);
                            pdfDoc.Add(para);
                        }
                        else if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("SH"))
                        {
                            // SH builds the same cooling table and 5-column tables as PS. Unlike
                            // PS, its wet table never gets readings, only one blank line.
                            tblBodyCoolingLeft = new PdfPTable(4);
                            tblBodyCoolingLeft.DefaultCell.Border = 0;
                            tblBodyCoolingLeft.WidthPercentage = 100;
                            tblBodyCoolingLeft.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc),
                                                                           getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc)});
                            PdfPCell CoolingCol1 = new PdfPCell();

                            tblBodyLeft = new PdfPTable(5);
                            tblBodyLeft.DefaultCell.Border = 0;
                            tblBodyLeft.WidthPercentage = 100;
                            tblBodyLeft.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc),
                                                                    getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc),
                                                                    getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc)});

                            tblBodyRight = new PdfPTable(5);
                            tblBodyRight.DefaultCell.Border = 0;
                            tblBodyRight.WidthPercentage = 100;
                            tblBodyRight.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc),
                                                                     getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc),
                                                                     getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc)});

                            // For SH, nothing is added to the document unless the parameter type
                            // is "0" or "2". With "1", this method writes no body at all.
                            if (Session["AVDLParameterType"].ToString() == "0" || Session["AVDLParameterType"].ToString() == "2")
                            {
                                // For SH, every sensor from 1 to the count goes to the dry table
                                // in order, each checked against the first pair of limits. With a
                                // count of 2, a row is SetTemp, sensor 1, sensor 2 and 2 blanks.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    int tempcount = 0;

                                    // left col (DRY BULB)
                                    cell = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0"), fontTableRowWhite));
                                    cell.FixedHeight = 15f;
                                    cell.Border = 0;
                                    cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    tblBodyLeft.AddCell(cell);
                                    tempcount++;

                                    // As in the exact-"PS" case, every sensor goes into the
                                    // 5-column dry table with no odd/even filter. A count above 4
                                    // spills over into the next row.
                                    for (int i = 1; i <= intSensorCount; i++)
                                    {
                                        Chunk chunkDryBulbValue1 = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());

                                        if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) &&
                                            (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                            chunkDryBulbValue1.Font = fontTableRowWhite;
                                        else
                                            chunkDryBulbValue1.Font = fontTableRowRed;
                                        if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                            if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) ||
                                        (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                            {
                                                chunkDryBulbValue1.Font = fontTableRowRed;
                                                chunkDryBulbValue1.SetUnderline(0.5f, -1.5f);
                                            }
                                        tblBodyLeft.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyLeft.AddCell(new Phrase(chunkDryBulbValue1));

                                        tempcount++;
                                    }

                                    if (tempcount < tblBodyLeft.NumberOfColumns)
                                        for (int k = tempcount; k < tblBodyLeft.NumberOfColumns; k++)
                                        {
                                            cell = new PdfPCell();
                                            cell.Phrase = new Phrase(string.Empty, fontTableRowWhite);
                                            cell.FixedHeight = 15f;
                                            cell.Border = 0;
                                            tblBodyLeft.AddCell(cell);
                                        }
                                }

                                // WET BULB
                                for (int j = 0; j < tblBodyRight.NumberOfColumns; j++)
                                {
                                    // On the SH path the wet table always gets this one line of 5
                                    // blank cells, so it never has zero rows.
                                    cell1 = new PdfPCell(new Phrase("", fontTableRowWhite));
                                    cell1.FixedHeight = 15f;
                                    cell1.Border = 0;
                                    cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    tblBodyRight.AddCell(cell1);
                                }

                                // This loop sits inside the parameter check, so for SH the cooling
                                // table is filled only when the body is written.
                                for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                                {
                                    // SH cooling values use the "0" format, so they are rounded to
                                    // whole numbers. PS and CO show one decimal place.
                                    CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue9"].ToString()).ToString("0"), fontTableRowWhite));
                                    CoolingCol1.FixedHeight = 15f;
                                    CoolingCol1.Border = 0;
                                    CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    tblBodyCoolingLeft.AddCell(CoolingCol1);

                                    CoolingCol1 = new PdfPCell();

                                    // With the "0" format, 12.6 prints as 13 and 12.4 prints as
                                    // 12. As on the PS path, SensorValue10 has no guard here, so a
                                    // blank value stops the body.
                                    CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue10"].ToString()).ToString("0"), fontTableRowWhite));
                                    CoolingCol1.FixedHeight = 15f;
                                    CoolingCol1.Border = 0;
                                    CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    tblBodyCoolingLeft.AddCell(CoolingCol1);

                                    CoolingCol1 = new PdfPCell();

                                    try
                                    {
                                        // Columns 3 and 4 fall back to a blank cell on any
                                        // conversion failure, which keeps four cells per reading.
                                        CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue19"].ToString()).ToString("0"), fontTableRowWhite));
                                    }
                                    catch (Exception ex)
                                    {
                                        CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                    }
                                    CoolingCol1.FixedHeight = 15f;
                                    CoolingCol1.Border = 0;
                                    CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    tblBodyCoolingLeft.AddCell(CoolingCol1);

                                    CoolingCol1 = new PdfPCell();

                                    try
                                    {
                                        CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[i]["SensorValue20"].ToString()).ToString("0"), fontTableRowWhite));
                                    }
                                    catch (Exception ex)
                                    {
                                        CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                    }
                                    CoolingCol1.FixedHeight = 15f;
                                    CoolingCol1.Border = 0;
                                    CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    tblBodyCoolingLeft.AddCell(CoolingCol1);
                                }

                                // combine left mark position & right col tables (LEFT :  DRY , WET & COOLING)
                                PdfPTable tblBody = new PdfPTable(4);
                                tblBody.DefaultCell.Border = 0;
                                tblBody.WidthPercentage = 100;
                                PdfPCell col1 = new PdfPCell();
                                PdfPCell col2 = new PdfPCell();
                                PdfPCell col3 = new PdfPCell();
                                PdfPCell col4 = new PdfPCell();

                                // SH uses the same 18, 28, 28 and 24 widths as the PS layout, so
                                // its columns sit where the PS columns would.
                                tblBody.SetTotalWidth(new float[]{getCellWidth(18, pdfDoc),
                                getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc)});

                                col1.AddElement(tblRowHeader);
                                col1.Border = 0;
                                tblBody.AddCell(col1);

                                // SH always puts dry, wet and cooling in that order, because it
                                // reaches this point only under "0" or "2".
                                col2.AddElement(tblBodyLeft);
                                col2.Border = 0;
                                tblBody.AddCell(col2);

                                col3.AddElement(tblBodyRight);
                                col3.Border = 0;
                                tblBody.AddCell(col3);

                                col4.AddElement(tblBodyCoolingLeft);
                                col4.Border = 0;
                                tblBody.AddCell(col4);

                                Paragraph para = new Paragraph();
                                para.Add(tblBody);
                                pdfDoc.Add(para);
                            }
                        }
                        else
                        {
                            // CI, TC, VO and LO types fill the default 11-column dry table with
                            // every sensor from 1 to the count, so up to 10 sensor values fit in
                            // one row.
                            for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                            {
                                // This path ignores AVDLParameterType and always fills the dry
                                // table. With a count of 4, a row is SetTemp and sensors 1 to 4,
                                // then 6 blanks to reach 11.
                                int tempcount = 0;

                                // left col (DRY BULB)
                                cell = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0"), fontTableRowWhite));
                                cell.FixedHeight = 15f;
                                cell.Border = 0;
                                cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                tblBodyLeft.AddCell(cell);
                                tempcount++;

                                for (int i = 1; i <= intSensorCount; i++)
                                {
                                    Chunk chunkDryBulbValue1 = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());

                                    // Here too each sensor, odd or even, is checked against the
                                    // first pair, SensorLowerValue1 and SensorUpperValue1.
                                    if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) &&
                                        (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                        chunkDryBulbValue1.Font = fontTableRowWhite;
                                    else
                                        chunkDryBulbValue1.Font = fontTableRowRed;
                                    if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                        if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) ||
                                    (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                        {
                                            chunkDryBulbValue1.Font = fontTableRowRed;
                                            chunkDryBulbValue1.SetUnderline(0.5f, -1.5f);
                                        }
                                    tblBodyLeft.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    tblBodyLeft.AddCell(new Phrase(chunkDryBulbValue1));

                                    tempcount++;
                                }

                                if (tempcount < tblBodyLeft.NumberOfColumns)
                                    for (int k = tempcount; k < tblBodyLeft.NumberOfColumns; k++)
                                    {
                                        cell = new PdfPCell();
                                        cell.Phrase = new Phrase(string.Empty, fontTableRowWhite);
                                        cell.FixedHeight = 15f;
                                        cell.Border = 0;
                                        tblBodyLeft.AddCell(cell);
                                    }
                            }

                            // TC and LO put SoakTime in column 1 and ElaspsedTime in column 3 of a
                            // 5-column table. Columns 0, 2 and 4 are left blank as spacing.
                            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("TC") ||
                                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("LO"))
                            {
                                // left col (TEMP COOKING)
                                tblBodyCoolingLeft = new PdfPTable(5);
                                // For TC and LO, this replaces the empty 4-column table declared
                                // at the top with a 5-column table of equal widths.
                                tblBodyCoolingLeft.DefaultCell.Border = 0;
                                tblBodyCoolingLeft.WidthPercentage = 100;
                                tblBodyCoolingLeft.SetTotalWidth(new float[] { getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc),
                                                                           getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc),
                                                                           getCellWidth(5, pdfDoc)});

                                // Each reading adds exactly 5 cells, which matches the column
                                // count, so the rows stay aligned with the reading rows in the
                                // header.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    for (int i = 0; i < tblBodyCoolingLeft.NumberOfColumns; i++)
                                    {
                                        // The cell order inside this loop is what fixes the column
                                        // position, so any new column must be added at the
                                        // matching index.
                                        if (i == 1)
                                        {
                                            // SoakTime is printed as its ToString text with no
                                            // numeric conversion, so a DBNull value gives an empty
                                            // cell instead of an exception.
                                            cell = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[j]["SoakTime"].ToString(), fontTableRowWhite));
                                            cell.FixedHeight = 15f;
                                            cell.Border = 0;
                                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                            tblBodyCoolingLeft.AddCell(cell);
                                        }
                                        else if (i == 3)
                                        {
                                            // ElaspsedTime is printed as raw text in the same way,
                                            // so an empty or DBNull value leaves column 3 blank.
                                            cell = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[j]["ElaspsedTime"].ToString(), fontTableRowWhite));
                                            cell.FixedHeight = 15f;
                                            cell.Border = 0;
                                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                            tblBodyCoolingLeft.AddCell(cell);
                                        }
                                        else
                                        {
                                            cell = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                            cell.FixedHeight = 15f;
                                            cell.Border = 0;
                                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                            tblBodyCoolingLeft.AddCell(cell);
                                        }
                                    }
                                }
                            }

                            // VO replaces the table built just above if a type matches both VO and
                            // TC or LO. The VO layout puts the set and actual values, then soak
                            // time, then a blank column, then elapsed time.
                            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("VO"))
                            {
                                // left col (SET : MM/GH / ACTUAL : MM/GH)
                                tblBodyCoolingLeft = new PdfPTable(5);
                                // getCellWidth is given 7, 6, 4, 3 and 4 for the set value, the
                                // actual value, soak time, the blank spacer and elapsed time.
                                tblBodyCoolingLeft.DefaultCell.Border = 0;
                                tblBodyCoolingLeft.WidthPercentage = 100;
                                tblBodyCoolingLeft.SetTotalWidth(new float[] { getCellWidth(7, pdfDoc), getCellWidth(6, pdfDoc),
                                                                           getCellWidth(4, pdfDoc), getCellWidth(3, pdfDoc),getCellWidth(4, pdfDoc)});

                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    for (int i = 0; i < tblBodyCoolingLeft.NumberOfColumns; i++)
                                    {
                                        if (i == 0)
                                        {
                                            // SetMMgh and ActualMMgh are printed as raw text, with
                                            // no number format and no limit check, unlike the
                                            // sensor values.
                                            cell = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[j]["SetMMgh"].ToString(), fontTableRowWhite));
                                            cell.FixedHeight = 15f;
                                            cell.Border = 0;
                                            // ALIGN_MIDDLE is a vertical alignment constant used
                                            // here as a horizontal value, so these cells do not
                                            // follow the ALIGN_CENTER rule used elsewhere.
                                            cell.HorizontalAlignment = PdfPCell.ALIGN_MIDDLE;
                                            tblBodyCoolingLeft.AddCell(cell);
                                        }
                                        else if (i == 1)
                                        {
                                            cell = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[j]["ActualMMgh"].ToString(), fontTableRowWhite));
                                            cell.FixedHeight = 15f;
                                            cell.Border = 0;
                                            cell.HorizontalAlignment = PdfPCell.ALIGN_MIDDLE;
                                            tblBodyCoolingLeft.AddCell(cell);
                                        }
                                        else if (i == 2)
                                        {
                                            cell = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[j]["SoakTime"].ToString(), fontTableRowWhite));
                                            cell.FixedHeight = 15f;
                                            cell.Border = 0;
                                            cell.HorizontalAlignment = PdfPCell.ALIGN_MIDDLE;
                                            tblBodyCoolingLeft.AddCell(cell);
                                        }
                                        else if (i == 4)
                                        {
                                            // The leading space shifts the elapsed time slightly
                                            // right in the narrow last column.
                                            cell = new PdfPCell(new Phrase(" " + myDataset.Tables[0].Rows[j]["ElaspsedTime"].ToString(), fontTableRowWhite));
                                            cell.FixedHeight = 15f;
                                            cell.Border = 0;
                                            cell.HorizontalAlignment = PdfPCell.ALIGN_MIDDLE;
                                            tblBodyCoolingLeft.AddCell(cell);
                                        }
                                        else
                                        {
                                            // Index 3 is the only blank on the VO path and the
                                            // only cell in this row that is centered.
                                            cell = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                            cell.FixedHeight = 15f;
                                            cell.Border = 0;
                                            cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                            tblBodyCoolingLeft.AddCell(cell);
                                        }
                                    }
                                }
                            }

                            // combine left mark position & right col tables (LEFT :  DRY & COOLING)
                            PdfPTable tblBody = new PdfPTable(3);
                            // For CI, or any type in this branch that is not TC, LO or VO,
                            // tblBodyCoolingLeft is still the empty 4-column table declared near
                            // the top. In that case the third column stays blank.
                            tblBody.DefaultCell.Border = 0;
                            tblBody.WidthPercentage = 100;
                            PdfPCell col1 = new PdfPCell();
                            PdfPCell col2 = new PdfPCell();
                            PdfPCell col3 = new PdfPCell();

                            // These widths match the DC layout: 18 for the header block and 41 for
                            // each of the other two cells.
                            tblBody.SetTotalWidth(new float[]{getCellWidth(18, pdfDoc),
                            getCellWidth(41, pdfDoc), getCellWidth(41, pdfDoc)});

                            col1.AddElement(tblRowHeader);
                            col1.Border = 0;
                            tblBody.AddCell(col1);

                            col2.AddElement(tblBodyLeft);
                            col2.Border = 0;
                            tblBody.AddCell(col2);

                            col3.AddElement(tblBodyCoolingLeft);
                            col3.Border = 0;
                            tblBody.AddCell(col3);

                            Paragraph para = new Paragraph();
                            para.Add(tblBody);
                            pdfDoc.Add(para);
                        }
                    }
                    // Except : .............CI, PS, TC, DC, VO, SH, LO...........
                    else
                    {
                            // 1.......ONLY DRY BULB....
                            if (Session["AVDLParameterType"].ToString() == "0")
                            {
                                // Types outside the main list that contain "CO" get the extra
                                // cooling table. Its columns 3 and 4 show SensorValue19 and
                                // SensorValue20 only when intCO2HidePanel is 1, and are blank
                                // otherwise.
                                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO"))
                                {
                                    // This part is reached only when the first row's type contains
                                    // none of the codes CI, PS, TC, DC, SH, VO and LO. For a "CO"
                                    // type under parameter "0", the dry table becomes 5 columns,
                                    // so SetTemp and up to four odd sensors fit. With a count of
                                    // 8, sensors 1, 3, 5 and 7 fill it exactly.
                                    tblBodyLeft = new PdfPTable(5);
                                    tblBodyLeft.DefaultCell.Border = 0;
                                    tblBodyLeft.WidthPercentage = 100;
                                    tblBodyLeft.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc),
                                                                        getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc),
                                                                        getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc)});

                                    for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                    {
                                        int tempcount = 0;

                                        // left col (DRY BULB)
                                        cell = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0"), fontTableRowWhite));
                                        cell.FixedHeight = 15f;
                                        cell.Border = 0;
                                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyLeft.AddCell(cell);
                                        tempcount++;

                                        for (int i = 1; i <= intSensorCount; i++)
                                        {
                                            if (i % 2 != 0)
                                            {
                                                Chunk chunkDryBulbValue1 = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());

                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) &&
                                                    (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                    chunkDryBulbValue1.Font = fontTableRowWhite;
                                                else
                                                    chunkDryBulbValue1.Font = fontTableRowRed;
                                                if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                                    if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) ||
                                            (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                    {
                                                        chunkDryBulbValue1.Font = fontTableRowRed;
                                                        chunkDryBulbValue1.SetUnderline(0.5f, -1.5f);
                                                    }
                                                tblBodyLeft.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                                tblBodyLeft.AddCell(new Phrase(chunkDryBulbValue1));

                                                tempcount++;
                                            }
                                        }

                                        if (tempcount < tblBodyLeft.NumberOfColumns)
                                            for (int k = tempcount; k < tblBodyLeft.NumberOfColumns; k++)
                                            {
                                                cell = new PdfPCell();
                                                cell.Phrase = new Phrase(string.Empty, fontTableRowWhite);
                                                cell.FixedHeight = 15f;
                                                cell.Border = 0;
                                                tblBodyLeft.AddCell(cell);
                                            }
                                    }

                                    // set right mark (some spaces & Cooling)
                                    tblBodyRight = new PdfPTable(5);
                                    // For CO under "0", the wet table is rebuilt with 5 equal
                                    // columns and given one blank line.
                                    tblBodyRight.DefaultCell.Border = 0;
                                    tblBodyRight.WidthPercentage = 100;
                                    tblBodyRight.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc),
                                                                           getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc),
                                                                           getCellWidth(20, pdfDoc) });

                                    // The blank right table gets one row of empty cells, so the
                                    // wet column has content without needing one row per reading.
                                    for (int j = 0; j < tblBodyRight.NumberOfColumns; j++)
                                    {
                                        cell1 = new PdfPCell(new Phrase("", fontTableRowWhite));
                                        cell1.FixedHeight = 15f;
                                        cell1.Border = 0;
                                        cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyRight.AddCell(cell1);
                                    }

                                    // The cooling table uses four equal columns in the same order
                                    // as on the PS path: SensorValue9, SensorValue10, then
                                    // SensorValue19 and SensorValue20.
                                    tblBodyCoolingLeft = new PdfPTable(4);
                                    tblBodyCoolingLeft.DefaultCell.Border = 0;
                                    tblBodyCoolingLeft.WidthPercentage = 100;
                                    tblBodyCoolingLeft.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc),
                                                                                   getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc)});
                                    PdfPCell CoolingCol1 = new PdfPCell();

                                    // One row of 4 cooling cells is added per reading, which keeps
                                    // it in line with the date and time rows.
                                    for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                    {
                                        //col 1
                                        try
                                        {
                                            // Every cooling value is guarded here, so a missing or
                                            // non-numeric column gives a blank cell instead of
                                            // stopping the report.
                                            CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue9"].ToString()).ToString("0.0"), fontTableRowWhite));
                                        }
                                        catch (Exception ex)
                                        {
                                            CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        CoolingCol1.FixedHeight = 15f;
                                        CoolingCol1.Border = 0;
                                        CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyCoolingLeft.AddCell(CoolingCol1);

                                        //col 2
                                        try
                                        {
                                            CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue10"].ToString()).ToString("0.0"), fontTableRowWhite));
                                        }
                                        catch (Exception ex)
                                        {
                                            CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        CoolingCol1.FixedHeight = 15f;
                                        CoolingCol1.Border = 0;
                                        CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyCoolingLeft.AddCell(CoolingCol1);

                                        //col 3
                                        try
                                        {
                                            // When intCO2HidePanel is anything other than 1, the
                                            // cell is deliberately left blank, so the table still
                                            // has 4 cells per reading and stays aligned.
                                            if (intCO2HidePanel == 1)
                                                CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue19"].ToString()).ToString("0.0"), fontTableRowWhite));
                                            else
                                                CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        catch (Exception ex)
                                        {
                                            CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        CoolingCol1.FixedHeight = 15f;
                                        CoolingCol1.Border = 0;
                                        CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyCoolingLeft.AddCell(CoolingCol1);

                                        //col 4
                                        try
                                        {
                                            if (intCO2HidePanel == 1)
                                                CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue20"].ToString()).ToString("0.0"), fontTableRowWhite));
                                            else
                                                CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        catch (Exception ex)
                                        {
                                            CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        CoolingCol1.FixedHeight = 15f;
                                        CoolingCol1.Border = 0;
                                        CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyCoolingLeft.AddCell(CoolingCol1);
                                    }

                                    // combine left mark position & right col tables (LEFT :  DRY & COOLING)
                                    PdfPTable tblBody = new PdfPTable(4);
                                    tblBody.DefaultCell.Border = 0;
                                    tblBody.WidthPercentage = 100;
                                    PdfPCell col1 = new PdfPCell();
                                    PdfPCell col2 = new PdfPCell();
                                    PdfPCell col4 = new PdfPCell();
                                    PdfPCell col3 = new PdfPCell();
                                    tblBody.SetTotalWidth(new float[]{getCellWidth(18, pdfDoc),
                                    getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc)});

                                    col1.AddElement(tblRowHeader);
                                    col1.Border = 0;
                                    tblBody.AddCell(col1);

                                    col2.AddElement(tblBodyLeft);
                                    col2.Border = 0;
                                    tblBody.AddCell(col2);

                                    // Under "0", the wet table in col3 holds only the one blank
                                    // line added above.
                                    col3.AddElement(tblBodyRight);
                                    col3.Border = 0;
                                    tblBody.AddCell(col3);

                                    col4.AddElement(tblBodyCoolingLeft);
                                    col4.Border = 0;
                                    tblBody.AddCell(col4);

                                    Paragraph para = new Paragraph();
                                    para.Add(tblBody);
                                    pdfDoc.Add(para);
                                }
                                else
                                {
                                    // For non-CO types under "0", the 11-column dry table from the
                                    // top is used. It holds SetTemp and up to ten odd sensors,
                                    // which covers counts up to 20.
                                    for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                    {
                                        int tempcount = 0;

                                        // left col (DRY BULB)
                                        cell = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0"), fontTableRowWhite));
                                        cell.FixedHeight = 15f;
                                        cell.Border = 0;
                                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyLeft.AddCell(cell);
                                        tempcount++;

                                        for (int i = 1; i <= intSensorCount; i++)
                                        {
                                            // This empty cell is replaced at once for odd sensors
                                            // and ignored for even ones, so nothing is added for
                                            // even sensor numbers.
                                            cell = new PdfPCell();
                                            if (i % 2 != 0)
                                            {
                                                Chunk chunkDryBulbValue1 = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());

                                                // In this branch each sensor N is checked against
                                                // its own limit columns, SensorLowerValueN and
                                                // SensorUpperValueN, rather than the first pair.
                                                // Those columns must therefore exist for every odd N
                                                // up to the count, or the conversion fails. No
                                                // second-level underline test is made here.
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue" + i.ToString()].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) &&
                                                    (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue" + i.ToString()].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                    chunkDryBulbValue1.Font = fontTableRowWhite;
                                                else
                                                    chunkDryBulbValue1.Font = fontTableRowRed;
                                                // Each value goes into an explicitly built cell with
                                                // FixedHeight 15 rather than through DefaultCell.
                                                // Every row of this table is therefore exactly 15
                                                // points and lines up with the header rows.
                                                cell.Phrase = new Phrase(chunkDryBulbValue1);
                                                cell.FixedHeight = 15f;
                                                cell.Border = 0;
                                                cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                                tblBodyLeft.AddCell(cell);

                                                tempcount++;
                                            }
                                        }

                                        if (tempcount < tblBodyLeft.NumberOfColumns)
                                            for (int k = tempcount; k < tblBodyLeft.NumberOfColumns; k++)
                                            {
                                                cell = new PdfPCell();
                                                cell.Phrase = new Phrase(string.Empty, fontTableRowWhite);
                                                cell.FixedHeight = 15f;
                                                cell.Border = 0;
                                                tblBodyLeft.AddCell(cell);
                                            }
                                    }

                                    // right col (WET BULB)
                                    for (int j = 0; j < tblBodyRight.NumberOfColumns; j++)
                                    {
                                        // tblBodyRight still has 11 columns here, so this adds one
                                        // line of 11 blanks.
                                        cell1 = new PdfPCell(new Phrase("", fontTableRowWhite));
                                        cell1.FixedHeight = 15f;
                                        cell1.Border = 0;
                                        cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyRight.AddCell(cell1);
                                    }

                                    // combine left mark position & right col tables (LEFT :  DRY & WET BULB)
                                    PdfPTable tblBody = new PdfPTable(3);
                                    tblBody.DefaultCell.Border = 0;
                                    tblBody.WidthPercentage = 100;
                                    PdfPCell col1 = new PdfPCell();
                                    PdfPCell col2 = new PdfPCell();
                                    PdfPCell col3 = new PdfPCell();
                                    // The widths 18, 40 and 40 leave 2 percent unassigned, unlike
                                    // the 41/41 split used elsewhere.
                                    tblBody.SetTotalWidth(new float[]{getCellWidth(18, pdfDoc),
                                    getCellWidth(40, pdfDoc), getCellWidth(40, pdfDoc)});

                                    col1.AddElement(tblRowHeader);
                                    col1.Border = 0;
                                    tblBody.AddCell(col1);

                                    col2.AddElement(tblBodyLeft);
                                    col2.Border = 0;
                                    tblBody.AddCell(col2);

                                    col3.AddElement(tblBodyRight);
                                    col3.Border = 0;
                                    tblBody.AddCell(col3);

                                    Paragraph para = new Paragraph();
                                    para.Add(tblBody);
                                    pdfDoc.Add(para);
                                }
                            }

                            // 2......ONLY WET BULB....
                            else if (Session["AVDLParameterType"].ToString() == "1")
                            {
                                // When only wet bulb is chosen, the wet table goes into column two
                                // and the dry table is filled with blanks, so the wet readings sit
                                // next to the date and time.
                                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO"))
                                {
                                    // right col (WET BULB)
                                    tblBodyRight = new PdfPTable(5);
                                    // For CO under "1", the wet table becomes 5 columns. With a
                                    // count of 8, SetRH and sensors 2, 4, 6 and 8 fill it exactly.
                                    tblBodyRight.DefaultCell.Border = 0;
                                    tblBodyRight.WidthPercentage = 100;
                                    tblBodyRight.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc),
                                                                        getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc),
                                                                        getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc)});

                                    for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                    {
                                        int tempcount = 0;
                                        cell1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetRH"].ToString()).ToString("0.0"), fontTableRowWhite));
                                        cell1.FixedHeight = 15f;
                                        cell1.Border = 0;
                                        cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyRight.AddCell(cell1);
                                        tempcount++;
                                        for (int i = 1; i <= intSensorCount; i++)
                                        {
                                            if (i % 2 == 0)
                                            {
                                                Chunk chunkWetBulbVaule2 = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) &&
                                                    (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                    chunkWetBulbVaule2.Font = fontTableRowWhite;
                                                else
                                                    chunkWetBulbVaule2.Font = fontTableRowRed;
                                                if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                                    if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) ||
                                            (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                    {
                                                        chunkWetBulbVaule2.Font = fontTableRowRed;
                                                        chunkWetBulbVaule2.SetUnderline(0.5f, -1.5f);
                                                    }
                                                tblBodyRight.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                                tblBodyRight.AddCell(new Phrase(chunkWetBulbVaule2));

                                                tempcount++;
                                            }
                                        }

                                        if (tempcount < tblBodyRight.NumberOfColumns)
                                            for (int k = tempcount; k < tblBodyRight.NumberOfColumns; k++)
                                            {
                                                cell1 = new PdfPCell();
                                                cell1.Phrase = new Phrase(string.Empty, fontTableRowWhite);
                                                cell1.FixedHeight = 15f;
                                                cell1.Border = 0;
                                                tblBodyRight.AddCell(cell1);
                                            }
                                    }

                                    // set right mark (some spaces & Cooling)
                                    tblBodyLeft = new PdfPTable(5);
                                    tblBodyLeft.DefaultCell.Border = 0;
                                    tblBodyLeft.WidthPercentage = 100;
                                    tblBodyLeft.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc),
                                                                           getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc),
                                                                           getCellWidth(20, pdfDoc) });

                                    // The dry table is rebuilt with 5 columns and holds only this
                                    // one blank line.
                                    for (int j = 0; j < tblBodyLeft.NumberOfColumns; j++)
                                    {
                                        cell = new PdfPCell(new Phrase("", fontTableRowWhite));
                                        cell.FixedHeight = 15f;
                                        cell.Border = 0;
                                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyLeft.AddCell(cell);
                                    }

                                    // The cooling table is filled the same way as under parameter
                                    // "0", with the same guards and the same intCO2HidePanel rule
                                    // for columns 3 and 4.
                                    tblBodyCoolingLeft = new PdfPTable(4);
                                    tblBodyCoolingLeft.DefaultCell.Border = 0;
                                    tblBodyCoolingLeft.WidthPercentage = 100;
                                    tblBodyCoolingLeft.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc),
                                                                                   getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc)});
                                    PdfPCell CoolingCol1 = new PdfPCell();

                                    for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                    {
                                        //col 1
                                        try
                                        {
                                            CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue9"].ToString()).ToString("0.0"), fontTableRowWhite));
                                        }
                                        catch (Exception ex)
                                        {
                                            CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        CoolingCol1.FixedHeight = 15f;
                                        CoolingCol1.Border = 0;
                                        CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyCoolingLeft.AddCell(CoolingCol1);

                                        //col 2
                                        try
                                        {
                                            CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue10"].ToString()).ToString("0.0"), fontTableRowWhite));
                                        }
                                        catch (Exception ex)
                                        {
                                            CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        CoolingCol1.FixedHeight = 15f;
                                        CoolingCol1.Border = 0;
                                        CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyCoolingLeft.AddCell(CoolingCol1);

                                        //col 3
                                        try
                                        {
                                            if (intCO2HidePanel == 1)
                                                CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue19"].ToString()).ToString("0.0"), fontTableRowWhite));
                                            else
                                                CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        catch (Exception ex)
                                        {
                                            CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        CoolingCol1.FixedHeight = 15f;
                                        CoolingCol1.Border = 0;
                                        CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyCoolingLeft.AddCell(CoolingCol1);

                                        //col 4
                                        try
                                        {
                                            if (intCO2HidePanel == 1)
                                                CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue20"].ToString()).ToString("0.0"), fontTableRowWhite));
                                            else
                                                CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        catch (Exception ex)
                                        {
                                            CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        CoolingCol1.FixedHeight = 15f;
                                        CoolingCol1.Border = 0;
                                        CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyCoolingLeft.AddCell(CoolingCol1);
                                    }

                                    // combine left mark position & right col tables (LEFT :  WET & COOLING)
                                    PdfPTable tblBody = new PdfPTable(4);
                                    tblBody.DefaultCell.Border = 0;
                                    tblBody.WidthPercentage = 100;
                                    PdfPCell col1 = new PdfPCell();
                                    PdfPCell col2 = new PdfPCell();
                                    PdfPCell col3 = new PdfPCell();
                                    PdfPCell col4 = new PdfPCell();
                                    tblBody.SetTotalWidth(new float[]{getCellWidth(18, pdfDoc),
                                    getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc)});

                                    col1.AddElement(tblRowHeader);
                                    col1.Border = 0;
                                    tblBody.AddCell(col1);

                                    // Wet goes in col2, the blank dry table in col3 and cooling in
                                    // col4, so the wet readings sit next to the date and time.
                                    col2.AddElement(tblBodyRight);
                                    col2.Border = 0;
                                    tblBody.AddCell(col2);

                                    col3.AddElement(tblBodyLeft);
                                    col3.Border = 0;
                                    tblBody.AddCell(col3);

                                    col4.AddElement(tblBodyCoolingLeft);
                                    col4.Border = 0;
                                    tblBody.AddCell(col4);

                                    Paragraph para = new Paragraph();
                                    para.Add(tblBody);
                                    pdfDoc.Add(para);
                                }
                                else
                                {
                                    // For non-CO types under "1", the 11-column wet table from the
                                    // top is used. The SetRH cell gets no HorizontalAlignment, so
                                    // it keeps PdfPCell's default left alignment while the sensor
                                    // values beside it are centered.
                                    for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                    {
                                        int tempcount = 0;

                                        // right col (WET BULB)
                                        cell1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetRH"].ToString()).ToString("0.0"), fontTableRowWhite));
                                        cell1.FixedHeight = 15f;
                                        cell1.Border = 0;
                                        tblBodyRight.AddCell(cell1);
                                        tempcount++;
                                        for (int i = 1; i <= intSensorCount; i++)
                                        {
                                            cell1 = new PdfPCell();
                                            if (i % 2 == 0)
                                            {
                                                Chunk chunkWetBulbVaule2 = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) &&
                                                    (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                    chunkWetBulbVaule2.Font = fontTableRowWhite;
                                                else
                                                    chunkWetBulbVaule2.Font = fontTableRowRed;
                                                if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                                    if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) ||
                                            (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                    {
                                                        chunkWetBulbVaule2.Font = fontTableRowRed;
                                                        chunkWetBulbVaule2.SetUnderline(0.5f, -1.5f);
                                                    }
                                                tblBodyRight.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                                tblBodyRight.AddCell(new Phrase(chunkWetBulbVaule2));

                                                tempcount++;
                                            }
                                        }

                                        if (tempcount < tblBodyRight.NumberOfColumns)
                                            for (int k = tempcount; k < tblBodyRight.NumberOfColumns; k++)
                                            {
                                                cell1 = new PdfPCell();
                                                cell1.Phrase = new Phrase(string.Empty, fontTableRowWhite);
                                                cell1.FixedHeight = 15f;
                                                cell1.Border = 0;
                                                tblBodyRight.AddCell(cell1);
                                            }
                                    }

                                    // left col (DRY BULB)
                                    for (int j = 0; j < tblBodyLeft.NumberOfColumns; j++)
                                    {
                                        // The dry table here keeps 11 columns and gets one line of
                                        // 11 blanks.
                                        cell = new PdfPCell(new Phrase("", fontTableRowWhite));
                                        cell.FixedHeight = 15f;
                                        cell.Border = 0;
                                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyLeft.AddCell(cell);
                                    }

                                    // combine left mark position & right col tables (LEFT :  WET & DRY BULB)
                                    PdfPTable tblBody = new PdfPTable(3);
                                    tblBody.DefaultCell.Border = 0;
                                    tblBody.WidthPercentage = 100;
                                    PdfPCell col1 = new PdfPCell();
                                    PdfPCell col2 = new PdfPCell();
                                    PdfPCell col3 = new PdfPCell();
                                    tblBody.SetTotalWidth(new float[]{getCellWidth(18, pdfDoc),
                                    getCellWidth(40, pdfDoc), getCellWidth(40, pdfDoc)});

                                    col1.AddElement(tblRowHeader);
                                    col1.Border = 0;
                                    tblBody.AddCell(col1);

                                    col2.AddElement(tblBodyRight);
                                    col2.Border = 0;
                                    tblBody.AddCell(col2);

                                    col3.AddElement(tblBodyLeft);
                                    col3.Border = 0;
                                    tblBody.AddCell(col3);

                                    Paragraph para = new Paragraph();
                                    para.Add(tblBody);
                                    pdfDoc.Add(para);
                                }
                            }

                            // 3......DRY & WET BULB....
                            else
                            {
                                // The dry-and-wet CO layout rebuilds both tables with 5 columns.
                                // Each shows the set-point plus up to 4 odd or 4 even sensors, so
                                // a count up to 8 fits without wrapping.
                                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO"))
                                {
                                    // This branch takes parameter "2" and any value other than "0"
                                    // or "1". For CO types, the dry table is rebuilt with 5
                                    // columns, as under "0".
                                    tblBodyLeft = new PdfPTable(5);
                                    tblBodyLeft.DefaultCell.Border = 0;
                                    tblBodyLeft.WidthPercentage = 100;
                                    tblBodyLeft.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc),
                                                                        getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc),
                                                                        getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc)});

                                    for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                    {
                                        int tempcount = 0;

                                        // left col (DRY BULB)
                                        cell = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0"), fontTableRowWhite));
                                        cell.FixedHeight = 15f;
                                        cell.Border = 0;
                                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyLeft.AddCell(cell);
                                        tempcount++;

                                        for (int i = 1; i <= intSensorCount; i++)
                                        {
                                            cell = new PdfPCell();
                                            if (i % 2 != 0)
                                            {
                                                Chunk chunkDryBulbValue1 = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());

                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) &&
                                                    (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                    chunkDryBulbValue1.Font = fontTableRowWhite;
                                                else
                                                    chunkDryBulbValue1.Font = fontTableRowRed;
                                                if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                                    if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) ||
                                            (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                    {
                                                        chunkDryBulbValue1.Font = fontTableRowRed;
                                                        chunkDryBulbValue1.SetUnderline(0.5f, -1.5f);
                                                    }
                                                tblBodyLeft.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                                tblBodyLeft.AddCell(new Phrase(chunkDryBulbValue1));

                                                tempcount++;
                                            }
                                        }

                                        if (tempcount < tblBodyLeft.NumberOfColumns)
                                            for (int k = tempcount; k < tblBodyLeft.NumberOfColumns; k++)
                                            {
                                                cell = new PdfPCell();
                                                cell.Phrase = new Phrase(string.Empty, fontTableRowWhite);
                                                cell.FixedHeight = 15f;
                                                cell.Border = 0;
                                                tblBodyLeft.AddCell(cell);
                                            }
                                    }

                                    // right col (WET BULB)
                                    tblBodyRight = new PdfPTable(5);
                                    // The wet table is rebuilt with 5 columns as well, so dry and
                                    // wet get the same column widths in the two 28 cells.
                                    tblBodyRight.DefaultCell.Border = 0;
                                    tblBodyRight.WidthPercentage = 100;
                                    tblBodyRight.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc),
                                                                        getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc),
                                                                        getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc)});

                                    for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                    {
                                        int tempcount = 0;
                                        // With a count of 6, a wet row is SetRH, sensors 2, 4 and
                                        // 6, then 1 blank.
                                        cell1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetRH"].ToString()).ToString("0.0"), fontTableRowWhite));
                                        cell1.FixedHeight = 15f;
                                        cell1.Border = 0;
                                        cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyRight.AddCell(cell1);
                                        tempcount++;
                                        for (int i = 1; i <= intSensorCount; i++)
                                        {
                                            if (i % 2 == 0)
                                            {
                                                Chunk chunkWetBulbVaule2 = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) &&
                                                    (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                    chunkWetBulbVaule2.Font = fontTableRowWhite;
                                                else
                                                    chunkWetBulbVaule2.Font = fontTableRowRed;
                                                if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                                    if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) ||
                                            (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                    {
                                                        chunkWetBulbVaule2.Font = fontTableRowRed;
                                                        chunkWetBulbVaule2.SetUnderline(0.5f, -1.5f);
                                                    }
                                                tblBodyRight.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                                tblBodyRight.AddCell(new Phrase(chunkWetBulbVaule2));

                                                tempcount++;
                                            }
                                        }
                                        if (tempcount < tblBodyRight.NumberOfColumns)
                                            for (int k = tempcount; k < tblBodyRight.NumberOfColumns; k++)
                                            {
                                                cell1 = new PdfPCell();
                                                cell1.Phrase = new Phrase(string.Empty, fontTableRowWhite);
                                                cell1.FixedHeight = 15f;
                                                cell1.Border = 0;
                                                tblBodyRight.AddCell(cell1);
                                            }
                                    }

                                    // set right mark (some spaces & Cooling)
                                    tblBodyCoolingLeft = new PdfPTable(4);
                                    tblBodyCoolingLeft.DefaultCell.Border = 0;
                                    tblBodyCoolingLeft.WidthPercentage = 100;
                                    tblBodyCoolingLeft.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc),
                                                                                   getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc)});
                                    PdfPCell CoolingCol1 = new PdfPCell();

                                    for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                    {
                                        //col 1
                                        try
                                        {
                                            // The four cooling columns are filled the same way as
                                            // on the other CO paths, with a blank cell whenever a
                                            // conversion fails.
                                            CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue9"].ToString()).ToString("0.0"), fontTableRowWhite));
                                        }
                                        catch (Exception ex)
                                        {
                                            CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        CoolingCol1.FixedHeight = 15f;
                                        CoolingCol1.Border = 0;
                                        CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyCoolingLeft.AddCell(CoolingCol1);

                                        //col 2
                                        try
                                        {
                                            CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue10"].ToString()).ToString("0.0"), fontTableRowWhite));
                                        }
                                        catch (Exception ex)
                                        {
                                            CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        CoolingCol1.FixedHeight = 15f;
                                        CoolingCol1.Border = 0;
                                        CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyCoolingLeft.AddCell(CoolingCol1);

                                        //col 3                                        
                                        try
                                        {
                                            if (intCO2HidePanel == 1)
                                                CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue19"].ToString()).ToString("0.0"), fontTableRowWhite));
                                            else
                                                CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        catch (Exception ex)
                                        {
                                            CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        CoolingCol1.FixedHeight = 15f;
                                        CoolingCol1.Border = 0;
                                        CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyCoolingLeft.AddCell(CoolingCol1);

                                        //col 4
                                        try
                                        {
                                            if (intCO2HidePanel == 1)
                                                CoolingCol1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue20"].ToString()).ToString("0.0"), fontTableRowWhite));
                                            else
                                                CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        catch (Exception ex)
                                        {
                                            CoolingCol1 = new PdfPCell(new Phrase(string.Empty, fontTableRowWhite));
                                        }
                                        CoolingCol1.FixedHeight = 15f;
                                        CoolingCol1.Border = 0;
                                        CoolingCol1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyCoolingLeft.AddCell(CoolingCol1);
                                    }

                                    // combine left mark position & right col tables (LEFT :  DRY, WET & COOLING)
                                    PdfPTable tblBody = new PdfPTable(4);
                                    // All four nested tables have one row per reading here: the
                                    // header block, the dry table, the wet table and the cooling
                                    // table.
                                    tblBody.DefaultCell.Border = 0;
                                    tblBody.WidthPercentage = 100;
                                    PdfPCell col1 = new PdfPCell();
                                    PdfPCell col2 = new PdfPCell();
                                    PdfPCell col3 = new PdfPCell();
                                    PdfPCell col4 = new PdfPCell();
                                    tblBody.SetTotalWidth(new float[]{getCellWidth(18, pdfDoc),
                                    getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc)});

                                    col1.AddElement(tblRowHeader);
                                    col1.Border = 0;
                                    tblBody.AddCell(col1);

                                    col2.AddElement(tblBodyLeft);
                                    col2.Border = 0;
                                    tblBody.AddCell(col2);

                                    col3.AddElement(tblBodyRight);
                                    col3.Border = 0;
                                    tblBody.AddCell(col3);

                                    col4.AddElement(tblBodyCoolingLeft);
                                    col4.Border = 0;
                                    tblBody.AddCell(col4);

                                    Paragraph para = new Paragraph();
                                    para.Add(tblBody);
                                    pdfDoc.Add(para);
                                }
                                else
                                {
                                    // Types that are not CO keep the 11-column tables, so up to 10
                                    // dry and 10 wet sensors, a count of 20, fit in each reading
                                    // row.
                                    for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                    {
                                        // For non-CO types, both 11-column tables from the top are
                                        // filled, one row per reading each.
                                        int tempcount = 0;

                                        // left col (DRY BULB)
                                        cell = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0"), fontTableRowWhite));
                                        cell.FixedHeight = 15f;
                                        cell.Border = 0;
                                        cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tblBodyLeft.AddCell(cell);
                                        tempcount++;

                                        for (int i = 1; i <= intSensorCount; i++)
                                        {
                                            if (i % 2 != 0)
                                            {
                                                Chunk chunkDryBulbValue1 = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());

                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) &&
                                                    (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                    chunkDryBulbValue1.Font = fontTableRowWhite;
                                                else
                                                    chunkDryBulbValue1.Font = fontTableRowRed;
                                                if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                                    if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) ||
                                            (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                    {
                                                        chunkDryBulbValue1.Font = fontTableRowRed;
                                                        chunkDryBulbValue1.SetUnderline(0.5f, -1.5f);
                                                    }
                                                tblBodyLeft.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                                tblBodyLeft.AddCell(new Phrase(chunkDryBulbValue1));

                                                tempcount++;
                                            }
                                        }

                                        if (tempcount < tblBodyLeft.NumberOfColumns)
                                            for (int k = tempcount; k < tblBodyLeft.NumberOfColumns; k++)
                                            {
                                                cell = new PdfPCell();
                                                cell.Phrase = new Phrase(string.Empty, fontTableRowWhite);
                                                cell.FixedHeight = 15f;
                                                cell.Border = 0;
                                                tblBodyLeft.AddCell(cell);
                                            }
                                    }

                                    // Dry and wet are built in separate passes over the readings,
                                    // so each nested table gets one row per reading in the same
                                    // order as the header.
                                    for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                    {
                                        int tempcount = 0;

                                        // right col (WET BULB)
                                        cell1 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetRH"].ToString()).ToString("0.0"), fontTableRowWhite));
                                        // As on the "1" path, this SetRH cell has no alignment
                                        // set, so it sits at the left while the sensor values are
                                        // centered.
                                        cell1.FixedHeight = 15f;
                                        cell1.Border = 0;
                                        tblBodyRight.AddCell(cell1);
                                        tempcount++;
                                        for (int i = 1; i <= intSensorCount; i++)
                                        {
                                            if (i % 2 == 0)
                                            {
                                                Chunk chunkWetBulbVaule2 = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                                if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) &&
                                                    (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                    chunkWetBulbVaule2.Font = fontTableRowWhite;
                                                else
                                                    chunkWetBulbVaule2.Font = fontTableRowRed;
                                                if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                                    if ((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())) ||
                                            (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString())))
                                                    {
                                                        chunkWetBulbVaule2.Font = fontTableRowRed;
                                                        chunkWetBulbVaule2.SetUnderline(0.5f, -1.5f);
                                                    }
                                                tblBodyRight.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                                tblBodyRight.AddCell(new Phrase(chunkWetBulbVaule2));

                                                tempcount++;
                                            }
                                        }

                                        if (tempcount < tblBodyRight.NumberOfColumns)
                                            for (int k = tempcount; k < tblBodyRight.NumberOfColumns; k++)
                                            {
                                                cell1 = new PdfPCell();
                                                cell1.Phrase = new Phrase(string.Empty, fontTableRowWhite);
                                                cell1.FixedHeight = 15f;
                                                cell1.Border = 0;
                                                tblBodyRight.AddCell(cell1);
                                            }
                                    }

                                    // combine left mark position & right col tables (LEFT :  DRY & WET BULB)
                                    PdfPTable tblBody = new PdfPTable(3);
                                    tblBody.DefaultCell.Border = 0;
                                    tblBody.WidthPercentage = 100;
                                    PdfPCell col1 = new PdfPCell();
                                    PdfPCell col2 = new PdfPCell();
                                    PdfPCell col3 = new PdfPCell();
                                    tblBody.SetTotalWidth(new float[]{getCellWidth(18, pdfDoc),
                                    getCellWidth(41, pdfDoc), getCellWidth(41, pdfDoc)});

                                    col1.AddElement(tblRowHeader);
                                    col1.Border = 0;
                                    tblBody.AddCell(col1);

                                    col2.AddElement(tblBodyLeft);
                                    col2.Border = 0;
                                    tblBody.AddCell(col2);

                                    col3.AddElement(tblBodyRight);
                                    col3.Border = 0;
                                    tblBody.AddCell(col3);

                                    Paragraph para = new Paragraph();
                                    para.Add(tblBody);
                                    pdfDoc.Add(para);
                                }
                            }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure in the body is handed back to the caller, and nothing is logged
                // here.
                throw ex;
            }
            finally
            {
                // The finally block runs after success and failure alike, so a full garbage
                // collection is requested on every call, before any exception reaches the caller.
                GC.Collect();
            }
        }
    }
}
