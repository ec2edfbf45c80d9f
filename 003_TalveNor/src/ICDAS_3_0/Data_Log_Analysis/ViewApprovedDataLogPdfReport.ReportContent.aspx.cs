/*
 * Builds the data section of an approved data-log PDF with iTextSharp: after a page break, one
 * outer table is added whose cells hold separately built inner tables for log times, temperature
 * readings, humidity readings, CO2 values or timer values. The first data row's Equipment Type and
 * the session value VADLParameterType pick the branch, and that branch decides which inner tables
 * get data, their column counts and their order from left to right. Each inner table pads every
 * log entry with blank 15-point cells to a full row, so entry N lines up across the columns as
 * long as its readings fit in one row. A reading is set bold when it is outside its set limits,
 * and bold and underlined when Version is above 400 and an alarm limit is passed. The method reads
 * the page members bfFonts, pdfTableFont and intCO2HidePanel and calls getCellWidth for every
 * column width. The session value must be set before it runs, and any exception is rethrown after
 * a forced garbage collection.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Web.Services;

using iTextSharp.text;
using iTextSharp.text.pdf;
using iTextSharp.text.html.simpleparser;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewApprovedDataLogPdfReport : System.Web.UI.Page
    {
        #region ReportContent

        /// <summary>
        /// Adds the log table to the PDF. Each part (time, temperature, humidity, CO2, timer) is
        /// built as its own inner table and placed side by side in one outer table. The first row's
        /// "Equipment Type" and the session value "VADLParameterType" decide which parts appear and
        /// in what order.
        /// </summary>
        private void ReportContent(Document pdfDoc, DataSet myDataset)
        {
            // Font style 0 is normal and 1 is bold. Readings inside their limits use style 0 and
            // readings outside use style 1.
            Font pdfColumnFont0 = new Font(bfFonts, pdfTableFont, 0, Color.BLACK); // normal
            // Both data fonts use bfFonts at size pdfTableFont, so set points, readings, padding
            // and time cells all change together when that size changes; only the weight differs
            // between them.
            Font pdfColumnFont1 = new Font(bfFonts, pdfTableFont, 1, Color.BLACK); // bold
            Font pdfSubTitleFont = new Font(bfFonts, 12, 0, Color.BLACK); //sub title
            Font pdfMainTitleFont = new Font(bfFonts, 15, 0, Color.BLACK); //main title
            // Style 4 is underline in iTextSharp.
            Font pdfFinalResultFont = new Font(bfFonts, 12, 4, Color.BLACK); //results

            string strResultMsg = string.Empty;
            // Read once and then used by every sensor loop below for every row. A value of 0
            // leaves each sensor row with only its set point, and the rest of that row becomes
            // blank padding.
            int intParameterNo = 0;
            try
            {
                // The sensor count comes from the first row only, and every row is read with that
                // count. If the table is empty or the value is not numeric, the catch sets it to 0
                // and the sensor loops add no value cells.
                intParameterNo = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            }
            catch (Exception ex)
            {
                // The failure is not reported and the method goes on. With no rows, the empty-data
                // blocks below still give each inner table its single blank row.
                intParameterNo = 0;
            }
            #region Show Data
            // The data always starts on a new page, after whatever the caller has already added.
            pdfDoc.NewPage();
            // All table building is inside this one try. An exception in any branch means no
            // pdfDoc.Add from this method runs, although the NewPage call above has already taken
            // effect.
            try
            {
                #region Time table
                // tableTime goes unchanged into the left-hand column of whichever outer table a
                // branch builds, so its one row per log entry is the count the sensor tables are
                // padded to match.
                PdfPTable tableTime = new PdfPTable(3);
                // With 100 percent the table stretches to the width it is given, which here is the
                // outer cell it is placed in through AddElement.
                tableTime.WidthPercentage = 100;

                // The widths are relative: 5, 8 and 5 share the width between the entry number,
                // date and time columns.
                tableTime.SetTotalWidth(new float[] { getCellWidth(5, pdfDoc), getCellWidth(8, pdfDoc), getCellWidth(5, pdfDoc) }); //table with maximum width for report
                // Gets a new PdfPCell before each AddCell, so the height, border and alignment
                // settings of one cell do not carry into the next.
                PdfPCell cellTime = null;
                // With no rows, one blank row is added so the table is not empty. The sensor
                // tables below do the same, which keeps the outer layout's heights matching.
                if (myDataset.Tables[0].Rows.Count == 0)
                {
                    // The count comes from the table itself, three here, so the blank row is
                    // exactly one complete row even if the column count changes.
                    for (int intIndex = 0; intIndex < tableTime.NumberOfColumns; intIndex++)
                    {
                        cellTime = new PdfPCell(new Phrase("", pdfColumnFont0));
                        // Every cell in every inner table uses this same 15-point fixed height. A
                        // different height in one table would make its rows drift out of line with
                        // the tables beside it in the outer layout.
                        cellTime.FixedHeight = 15f;
                        cellTime.Border = 0;
                        cellTime.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        //add cell to table
                        tableTime.AddCell(cellTime);
                    }
                }
                else
                {
                    // Each log row adds exactly three cells (number, date, time), so row N of this
                    // table lines up with row N of the sensor tables beside it.
                    for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                    {
                        //#recordno
                        cellTime = new PdfPCell(new Phrase((intIndex + 1).ToString(), pdfColumnFont0));
                        // The fixed height keeps the row from growing. Text that would need more
                        // than 15 points does not push this row out of line with the sensor rows
                        // beside it.
                        cellTime.FixedHeight = 15f;
                        cellTime.Border = 0;
                        // Only the entry number is centred. The date and time cells that follow
                        // keep the cell's default alignment.
                        cellTime.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        //add cell to table
                        tableTime.AddCell(cellTime);
                        //date
                        cellTime = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[0].Rows[intIndex]["LogDateTime"]).ToString("dd-MM-yyyy"), pdfColumnFont0));
                        // The date text above comes from LogDateTime with a fixed day-month-year
                        // pattern. A DBNull in that column makes Convert.ToDateTime throw
                        // InvalidCastException, and the outer catch passes it on, so no table from
                        // this method is added.
                        cellTime.FixedHeight = 15f;
                        cellTime.Border = 0;
                        //add cell to table
                        tableTime.AddCell(cellTime);
                        //time
                        cellTime = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[0].Rows[intIndex]["LogDateTime"]).ToString("HH:mm"), pdfColumnFont0));
                        // The time cell converts LogDateTime a second time and uses the 24-hour
                        // pattern, so an entry logged at 14:05 shows 14:05 and not 2:05 PM.
                        cellTime.FixedHeight = 15f;
                        cellTime.Border = 0;
                        //add cell to table
                        tableTime.AddCell(cellTime);
                    }
                }
                #endregion

                #region Sensor value table
                // Eleven columns: one set-point cell, then sensor values, then blank padding. Ten
                // widths of 5 and a last width of 6 are relative shares.
                PdfPTable tableSensorTemp = new PdfPTable(11);
                // Readings are added later as bare Phrases, which take their settings from
                // DefaultCell, so this setting keeps those cells borderless. Cells built as
                // PdfPCell set their own Border.
                tableSensorTemp.DefaultCell.Border = 0;
                tableSensorTemp.WidthPercentage = 100;
                // SetTotalWidth needs one width per column, so this array must keep eleven entries
                // for as long as the constructor asks for 11 columns.
                tableSensorTemp.SetTotalWidth(new float[] {getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), 
                                                      getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(6, pdfDoc)  }); //table with maximum width for report 
                
                // Built like the temperature table. Branches that show no humidity still fill it
                // with blank cells so the outer table keeps a full row.
                PdfPTable tableSensorRh = new PdfPTable(11);
                // Starts with the same eleven-column shape as the temperature table, so branches
                // that swap the two tables in the outer layout get the same inner column widths
                // either way.
                tableSensorRh.DefaultCell.Border = 0;
                tableSensorRh.WidthPercentage = 100;
                tableSensorRh.SetTotalWidth(new float[] {getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), 
                                                      getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(6, pdfDoc)  }); //table with maximum width for report 

                // Replaced with a sized table in each branch that shows CO2.
                PdfPTable tableSensorCO2 = new PdfPTable(4);
                // One variable serves all the CO2 loops. Each cell is replaced before it is set up
                // and added.
                PdfPCell cellSersorCO2 = null;

                // cellTemp also holds the timer-table cells in the CI, TC, VO and LO branch, not
                // only temperature cells.
                PdfPCell cellTemp = null;
                // cellRH is reused for humidity set points, readings, padding and the blank
                // humidity rows.
                PdfPCell cellRH = null;
                // Counts the cells added to the current inner-table row, so the rest can be padded
                // to NumberOfColumns.
                int FinalIntIndex = 0;
                // With no data, every inner table gets one blank row. This block and the filled
                // block below are exclusive, so a table never gets both.
                if (myDataset.Tables[0].Rows.Count == 0)
                {
                    // One loop fills the blank rows of both the temperature and the humidity
                    // table. That works because both tables still have 11 columns here, since no
                    // branch has replaced either one yet.
                    for (int intIndex = 0; intIndex < tableSensorTemp.NumberOfColumns; intIndex++)
                    {
                        cellTemp = new PdfPCell(new Phrase("", pdfColumnFont0));
                        cellTemp.FixedHeight = 15f;
                        cellTemp.Border = 0;
                        cellTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        //add cell to table
                        tableSensorTemp.AddCell(cellTemp);
                        // Added in the same pass as the temperature blank, so each table ends with
                        // one full row of 11 empty cells.
                        cellRH = new PdfPCell(new Phrase("", pdfColumnFont0));
                        cellRH.FixedHeight = 15f;
                        cellRH.Border = 0;
                        cellRH.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        //add cell to table
                        tableSensorRh.AddCell(cellRH);
                    }
                }
                else
                {
                    // The type is matched by substring on the first row only, so "PSH" also
                    // matches "PS" and "SH". Order matters below: "DC" is tested first, then "PS",
                    // then "SH", then the rest (CI, TC, VO, LO).
                    if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CI") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PS") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("TC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("SH") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("VO") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("LO"))
                    {
                        // A type holding both "DC" and "PS" takes this branch and never the "PS"
                        // one.
                        if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                        {
                            // Rule for the session value: "0" or "2" fills the temperature table,
                            // and "1" or "2" fills the humidity table.
                            // Session["VADLParameterType"] must be set, or ToString() on null
                            // throws.
                            if (Session["VADLParameterType"].ToString() == "0" || Session["VADLParameterType"].ToString() == "2")
                            {
                                // Each row supplies its own SetTemp, limit values and Version.
                                // Only ParameterNo was taken from the first row alone.
                                for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                                {
                                    // Resets the per-row cell count before the set-point cell.
                                    FinalIntIndex = 0;
                                    // The set point is always the first cell of the row, shown
                                    // with one decimal. Convert.ToDecimal throws on an empty or
                                    // non-numeric value.
                                    cellTemp = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SetTemp"].ToString()).ToString("0.0"), pdfColumnFont0));
                                    // A fixed height, no border and centred text are the settings
                                    // used for the set-point cells in this branch.
                                    cellTemp.FixedHeight = 15f;
                                    cellTemp.Border = 0;
                                    cellTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    //add cell to table
                                    tableSensorTemp.AddCell(cellTemp);
                                    // The set point counts as one cell, so the padding below is
                                    // worked out from 1 plus the number of readings added.
                                    FinalIntIndex++;

                                    // Sensor columns run from 1 to ParameterNo. With ParameterNo
                                    // 6, SensorValue1, 3 and 5 go to temperature and 2, 4 and 6 go
                                    // to humidity.
                                    for (int intColumnT = 1; intColumnT <= intParameterNo; intColumnT++)
                                    {
                                        // Odd-numbered sensor columns are temperature readings.
                                        if (intColumnT % 2 != 0)
                                        {
                                            // The raw column text is shown as stored, unlike the
                                            // set point, which is reformatted to one decimal.
                                            Chunk chunkSensor = new Chunk(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString());
                                            // Both set limits are inclusive, so a reading equal to
                                            // SensorLowerValue1 or SensorUpperValue1 stays normal
                                            // weight. Every temperature column is checked against
                                            // the same pair, the limits with suffix 1.
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()))
                                                chunkSensor.Font = pdfColumnFont0;
                                            else
                                                chunkSensor.Font = pdfColumnFont1;
                                            //if v>400 check upper upper, lower lower
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[intIndex]["Version"].ToString()) > 400)
                                                if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString())
                                                    || Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()))
                                                {
                                                    // Any reading that gets underlined is also bold.
                                                    chunkSensor.Font = pdfColumnFont1;
                                                    // A 0.5-point line drawn 1.5 points below the
                                                    // baseline.
                                                    chunkSensor.SetUnderline(0.5f, -1.5f);
                                                }

                                            // Cells added from a bare Phrase take DefaultCell's
                                            // settings, so the alignment must be set on
                                            // DefaultCell before AddCell. The border was already
                                            // cleared on DefaultCell above.
                                            tableSensorTemp.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                            // Readings follow the set point in column order. With
                                            // ParameterNo 6 the row reads SetTemp, SensorValue1,
                                            // SensorValue3 and SensorValue5, then the padding.
                                            tableSensorTemp.AddCell(new Phrase(chunkSensor));

                                            // Counted only when a cell is actually added, so the
                                            // skipped even columns do not reduce the padding.
                                            FinalIntIndex++;
                                        }
                                    }
                                    // PdfPTable only closes a row once NumberOfColumns cells are
                                    // in it. Padding each log entry to exactly 11 cells keeps one
                                    // entry per row, in step with the time table. With ParameterNo
                                    // 6: 1 set point + 3 readings = 4 cells, so 7 blanks are
                                    // added. If set point plus readings exceed 11, the entry runs
                                    // into the next row.
                                    if (FinalIntIndex < tableSensorTemp.NumberOfColumns)
                                    {
                                        // Adds NumberOfColumns minus FinalIntIndex blanks, from
                                        // the current count up to the last column, which closes
                                        // the row for this entry.
                                        for (int i = FinalIntIndex; i < tableSensorTemp.NumberOfColumns; i++)
                                        {
                                            // Padding cells take the same 15-point fixed height so
                                            // row heights match the time table.
                                            cellTemp = new PdfPCell();
                                            cellTemp.Phrase = new Phrase(String.Empty, pdfColumnFont0);
                                            cellTemp.FixedHeight = 15f;
                                            cellTemp.Border = 0;
                                            // Padding cells are full PdfPCells, so their border
                                            // and height come from the cell itself and not from
                                            // DefaultCell.
                                            tableSensorTemp.AddCell(cellTemp);
                                        }
                                    }
                                }
                            }
                            // Not an else: with "2", both tables are filled from the same rows.
                            if (Session["VADLParameterType"].ToString() == "1" || Session["VADLParameterType"].ToString() == "2")
                            {
                                // Goes over every row separately from the temperature loop. For
                                // "2" both loops run, so the two tables hold the same number of
                                // entries.
                                for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                                {
                                    // Reset for each humidity row so the padding count starts
                                    // again from zero.
                                    FinalIntIndex = 0;
                                    // The humidity set point leads each humidity row, shown with
                                    // one decimal.
                                    cellRH = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SetRH"].ToString()).ToString("0.0"), pdfColumnFont0));
                                    cellRH.FixedHeight = 15f;
                                    cellRH.Border = 0;
                                    cellRH.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    //add cell to table
                                    tableSensorRh.AddCell(cellRH);
                                    // With ParameterNo 6 the humidity row becomes SetRH,
                                    // SensorValue2, SensorValue4, SensorValue6 and seven blanks.
                                    FinalIntIndex++;

                                    // Visits every column and keeps only the even ones. With
                                    // ParameterNo 5 only columns 2 and 4 qualify, so each row
                                    // holds three cells and eight blanks.
                                    for (int intColumnRH = 1; intColumnRH <= intParameterNo; intColumnRH++)
                                    {
                                        // Even-numbered sensor columns are humidity readings.
                                        if (intColumnRH % 2 == 0)
                                        {
                                            // The cell shows the stored text, but the limit checks
                                            // below parse the same text with Convert.ToDecimal
                                            // using the current culture. An empty or non-numeric
                                            // reading throws there and stops the whole report.
                                            Chunk chunkSensor = new Chunk(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString());
                                            // Humidity readings are all checked against the limits
                                            // with suffix 2, inclusive at both ends.
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()))
                                                chunkSensor.Font = pdfColumnFont0;
                                            else
                                                chunkSensor.Font = pdfColumnFont1;

                                            // The same Version > 400 gate applies to the humidity
                                            // alarm limits with suffix 2.
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[intIndex]["Version"].ToString()) > 400)
                                                if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString())
                                                    || Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()))
                                                {
                                                    chunkSensor.Font = pdfColumnFont1;
                                                    // The underline is the same 0.5-point line at -1.5
                                                    // points as on the temperature readings.
                                                    chunkSensor.SetUnderline(0.5f, -1.5f);
                                                }

                                            // Set just before each bare-phrase AddCell, so the
                                            // reading cell is centred whatever DefaultCell held
                                            // before.
                                            tableSensorRh.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                            tableSensorRh.AddCell(new Phrase(chunkSensor));
                                            // Counts this reading toward the 11 cells of the row.
                                            FinalIntIndex++;
                                        }
                                    }
                                    // Pads the humidity row to 11 cells, the same rule as the
                                    // temperature table.
                                    if (FinalIntIndex < tableSensorRh.NumberOfColumns)
                                    {
                                        // Pads from the current count to 11, which ends the
                                        // humidity row for this entry.
                                        for (int i = FinalIntIndex; i < tableSensorRh.NumberOfColumns; i++)
                                        {
                                            cellRH = new PdfPCell();
                                            cellRH.Phrase = new Phrase(String.Empty, pdfColumnFont0);
                                            cellRH.FixedHeight = 15f;
                                            cellRH.Border = 0;
                                            tableSensorRh.AddCell(cellRH);
                                        }
                                    }
                                }
                            }
                            // Three columns: times, then the two sensor tables in the order picked
                            // below.
                            PdfPTable tableNew = new PdfPTable(3);
                            // Neither the outer table's default cell nor the three explicit cells
                            // draw a border, so only the inner tables' text is visible.
                            tableNew.DefaultCell.Border = 0;
                            tableNew.WidthPercentage = 100;

                            // All three outer cells are created up front. The session value below
                            // decides which inner table goes into the second and third.
                            PdfPCell cellNew_1 = new PdfPCell();
                            PdfPCell cellNew_2 = new PdfPCell();
                            PdfPCell cellNew_3 = new PdfPCell();
                            // Relative shares of 18, 41 and 41 across the full width.
                            tableNew.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(41, pdfDoc), getCellWidth(41, pdfDoc) });

                            // An inner table added as a cell element keeps its own column widths
                            // inside the outer cell.
                            cellNew_1.AddElement(tableTime);//Left
                            cellNew_1.Border = 0;
                            // The time table takes the first outer cell in this layout before the
                            // session value is checked.
                            tableNew.AddCell(cellNew_1);

                            // For "0" or "2", temperature is in the middle and humidity on the
                            // right. For "1" the order is swapped. Any other value adds only the
                            // first cell, and that row never completes.
                            if (Session["VADLParameterType"].ToString() == "0" || Session["VADLParameterType"].ToString() == "2")
                            {
                                // The temperature table, filled above for "0" or "2", goes in the
                                // middle column.
                                cellNew_2.AddElement(tableSensorTemp);//Middle
                                cellNew_2.Border = 0;
                                tableNew.AddCell(cellNew_2);

                                // For "0" this humidity table has received no cells, because only
                                // the temperature loop ran for that value.
                                cellNew_3.AddElement(tableSensorRh);//Right
                                cellNew_3.Border = 0;
                                tableNew.AddCell(cellNew_3);
                            }
                            else if (Session["VADLParameterType"].ToString() == "1")
                            {
                                // For "1" only the humidity loop ran, so the temperature table in
                                // the right-hand cell has no rows.
                                cellNew_2.AddElement(tableSensorRh);//Middle
                                cellNew_2.Border = 0;
                                tableNew.AddCell(cellNew_2);

                                cellNew_3.AddElement(tableSensorTemp);//Right
                                cellNew_3.Border = 0;
                                tableNew.AddCell(cellNew_3);
                            }
                            // The outer table is wrapped in a Paragraph before it is added to the
                            // document.
                            Paragraph paraTableNew = new Paragraph();
                            // Nothing from this branch reaches the document until this single Add
                            // of the finished outer table.
                            paraTableNew.Add(tableNew);
                            pdfDoc.Add(paraTableNew);
                        }
                        else if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PS"))
                        {
                            // PS types get five-column sensor tables and a four-column CO2 table,
                            // replacing the 11-column ones made above.
                            tableSensorCO2 = new PdfPTable(4);
                            // The CO2 table gets four cells per log entry, matching the four
                            // values added in the CO2 loop below.
                            tableSensorCO2.DefaultCell.Border = 0;
                            tableSensorCO2.WidthPercentage = 100;
                            // Four shares of 25, one for each CO2 value column.
                            tableSensorCO2.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc) }); //table with maximum width for report

                            // Replaces the 11-column table. In this branch no cells had been added
                            // to it yet, because the data set is not empty.
                            tableSensorTemp = new PdfPTable(5);
                            tableSensorTemp.DefaultCell.Border = 0;
                            tableSensorTemp.WidthPercentage = 100;
                            // Five equal shares. One set point plus four readings fill a row; more
                            // readings than that run into the next row.
                            tableSensorTemp.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc)  }); //table with maximum width for report

                            tableSensorRh = new PdfPTable(5);
                            tableSensorRh.DefaultCell.Border = 0;
                            tableSensorRh.WidthPercentage = 100;
                            tableSensorRh.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc)}); //table with maximum width for report
                            // Temperature is filled only for "0" or "2". For "1" this five-column
                            // table stays empty in the PS layout.
                            if (Session["VADLParameterType"].ToString() == "0" || Session["VADLParameterType"].ToString() == "2")
                            {
                                // Exact match "PS": every sensor column 1..ParameterNo goes to the
                                // temperature table, with no odd/even split. Other PS types such
                                // as "PSH" split by odd/even in the else branch.
                                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "PS")
                                {
                                    // For plain PS, each row's sensor columns go to this table in
                                    // order.
                                    for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                                    {
                                        FinalIntIndex = 0;
                                        // SetTemp is parsed and then shown with one decimal, so
                                        // 23.46 shows as 23.5. An empty value makes
                                        // Convert.ToDecimal throw FormatException.
                                        cellTemp = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SetTemp"].ToString()).ToString("0.0"), pdfColumnFont0));
                                        cellTemp.FixedHeight = 15f;
                                        cellTemp.Border = 0;
                                        cellTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        //add cell to table
                                        tableSensorTemp.AddCell(cellTemp);
                                        FinalIntIndex++;

                                        // Every column here is checked against the limits with
                                        // suffix 1, including the even ones.
                                        for (int intColumnT = 1; intColumnT <= intParameterNo; intColumnT++)
                                        {
                                            // Even columns come here too. For plain PS with "2"
                                            // the even readings therefore appear in both the
                                            // temperature and the humidity table.
                                            Chunk chunkSensor = new Chunk(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString());
                                            // Odd and even columns alike are judged against
                                            // SensorLowerValue1 and SensorUpperValue1.
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()))
                                                chunkSensor.Font = pdfColumnFont0;
                                            else
                                                chunkSensor.Font = pdfColumnFont1;
                                            //if v>400 check upper upper, lower lower
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[intIndex]["Version"].ToString()) > 400)
                                                if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString())
                                                    || Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()))
                                                {
                                                    chunkSensor.Font = pdfColumnFont1;
                                                    chunkSensor.SetUnderline(0.5f, -1.5f);
                                                }

                                            tableSensorTemp.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                            tableSensorTemp.AddCell(new Phrase(chunkSensor));

                                            FinalIntIndex++;
                                        }

                                        if (FinalIntIndex < tableSensorTemp.NumberOfColumns)
                                        {
                                            // With five columns, ParameterNo 4 fills the row
                                            // exactly (1 + 4 = 5) and adds no padding. With
                                            // ParameterNo 6 an entry adds 7 cells; since 7 is not
                                            // below 5, no padding follows, and the next entry's
                                            // set point lands in the partly filled row.
                                            for (int i = FinalIntIndex; i < tableSensorTemp.NumberOfColumns; i++)
                                            {
                                                cellTemp = new PdfPCell();
                                                cellTemp.Phrase = new Phrase(String.Empty, pdfColumnFont0);
                                                cellTemp.FixedHeight = 15f;
                                                cellTemp.Border = 0;
                                                tableSensorTemp.AddCell(cellTemp);
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    // Only odd sensor columns go here. ParameterNo 8 gives SetTemp
                                    // plus SensorValue1, 3, 5 and 7, exactly five cells.
                                    for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                                    {
                                        FinalIntIndex = 0;
                                        cellTemp = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SetTemp"].ToString()).ToString("0.0"), pdfColumnFont0));
                                        cellTemp.FixedHeight = 15f;
                                        cellTemp.Border = 0;
                                        cellTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        //add cell to table
                                        tableSensorTemp.AddCell(cellTemp);
                                        FinalIntIndex++;

                                        for (int intColumnT = 1; intColumnT <= intParameterNo; intColumnT++)
                                        {
                                            if (intColumnT % 2 != 0)
                                            {
                                                // The cell text is the raw stored reading, and the
                                                // checks below parse it again for the comparisons.
                                                Chunk chunkSensor = new Chunk(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString());
                                                // Same limits as the other branches, with each
                                                // reading compared to the limits with suffix 1.
                                                if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()))
                                                    chunkSensor.Font = pdfColumnFont0;
                                                else
                                                    chunkSensor.Font = pdfColumnFont1;
                                                //if v>400 check upper upper, lower lower
                                                if (Convert.ToInt32(myDataset.Tables[0].Rows[intIndex]["Version"].ToString()) > 400)
                                                    if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerLowerValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString())
                                                        || Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperUpperValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()))
                                                    {
                                                        // Reached when the reading is at or past either
                                                        // alarm limit, because this branch compares with >=
                                                        // and <=. With SensorUpperUpperValue1 at 30, a
                                                        // reading of exactly 30 is set bold and underlined
                                                        // here.
                                                        chunkSensor.Font = pdfColumnFont1;
                                                        chunkSensor.SetUnderline(0.5f, -1.5f);
                                                    }

                                                tableSensorTemp.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                                tableSensorTemp.AddCell(new Phrase(chunkSensor));

                                                // Counts the added reading toward the five cells of
                                                // the row.
                                                FinalIntIndex++;
                                            }
                                        }
                                        // Pads to five cells. With ParameterNo 6, three odd
                                        // readings plus the set point make 4 cells, so one blank
                                        // is added.
                                        if (FinalIntIndex < tableSensorTemp.NumberOfColumns)
                                        {
                                            for (int i = FinalIntIndex; i < tableSensorTemp.NumberOfColumns; i++)
                                            {
                                                cellTemp = new PdfPCell();
                                                cellTemp.Phrase = new Phrase(String.Empty, pdfColumnFont0);
                                                cellTemp.FixedHeight = 15f;
                                                cellTemp.Border = 0;
                                                tableSensorTemp.AddCell(cellTemp);
                                            }
                                        }
                                    }
                                }
                            }

                            // One CO2 row per log entry, four cells each, so it always lines up
                            // with the time table. This table is filled whatever the session value
                            // is.
                            for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                            {
                                // SensorValue9 and SensorValue10 have no try/catch. A null or
                                // non-numeric value throws and stops the report.
                                cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue9"].ToString()).ToString("0.0"), pdfColumnFont0));
                                // The first two cells of each CO2 row are SensorValue9 and
                                // SensorValue10 with one decimal, so a stored 412 shows as 412.0.
                                cellSersorCO2.FixedHeight = 15f;
                                cellSersorCO2.Border = 0;
                                cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorCO2.AddCell(cellSersorCO2);

                                // This cell is replaced on the next line; only the second
                                // assignment is used.
                                cellSersorCO2 = new PdfPCell();
                                cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue10"].ToString()).ToString("0.0"), pdfColumnFont0));
                                cellSersorCO2.FixedHeight = 15f;
                                cellSersorCO2.Border = 0;
                                cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorCO2.AddCell(cellSersorCO2);

                                // This blank cell is replaced by either the try or the catch, so
                                // it is never the one added.
                                cellSersorCO2 = new PdfPCell();
                                // SensorValue19 may be missing or empty. The catch puts a blank
                                // cell in its place so the row still has four cells.
                                try
                                {
                                    // Shown with one decimal, like SensorValue9 and SensorValue10.
                                    cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue19"].ToString()).ToString("0.0"), pdfColumnFont0));
                                }
                                catch (Exception)
                                {
                                    // The catch also covers a table with no SensorValue19 column,
                                    // since DataRow throws ArgumentException for an unknown column
                                    // name.
                                    cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }

                                cellSersorCO2.FixedHeight = 15f;
                                cellSersorCO2.Border = 0;
                                cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorCO2.AddCell(cellSersorCO2);

                                cellSersorCO2 = new PdfPCell();
                                // Same fallback for SensorValue20: a blank cell keeps the CO2 row
                                // at four cells.
                                try
                                {
                                    cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue20"].ToString()).ToString("0.0"), pdfColumnFont0));
                                }
                                catch (Exception)
                                {
                                    cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }
                                // The fourth cell closes the CO2 row, so the next log entry starts
                                // a new one.
                                cellSersorCO2.FixedHeight = 15f;
                                cellSersorCO2.Border = 0;
                                cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorCO2.AddCell(cellSersorCO2);

                                //Finish CO2
                            }
                            // Humidity is filled for "2" on any PS type, or for "1" only when the
                            // type contains "PSH". For plain PS with "1", the else branch adds a
                            // blank row.
                            if (((myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH") && Session["VADLParameterType"].ToString() == "1") 
                                || Session["VADLParameterType"].ToString() == "2"))
                            {
                                // Each log row adds a set point, the even-numbered readings and
                                // padding up to five cells.
                                for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                                {
                                    // A fresh count for each entry. SetRH plus up to four even
                                    // readings fit in the five columns.
                                    FinalIntIndex = 0;
                                    // SetRH is shown with one decimal, and an empty value throws
                                    // and stops the report.
                                    cellRH = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SetRH"].ToString()).ToString("0.0"), pdfColumnFont0));
                                    cellRH.FixedHeight = 15f;
                                    cellRH.Border = 0;
                                    cellRH.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    //add cell to table
                                    tableSensorRh.AddCell(cellRH);
                                    FinalIntIndex++;

                                    // ParameterNo 8 gives SensorValue2, 4, 6 and 8 here, which
                                    // with the set point fills all five columns.
                                    for (int intColumnRH = 1; intColumnRH <= intParameterNo; intColumnRH++)
                                    {
                                        if (intColumnRH % 2 == 0)
                                        {
                                            // The raw reading text is shown, while the checks
                                            // below compare its parsed value with the limits that
                                            // carry suffix 2.
                                            Chunk chunkSensor = new Chunk(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString());
                                            // Humidity readings use the limits with suffix 2,
                                            // inclusive at both ends.
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()))
                                                chunkSensor.Font = pdfColumnFont0;
                                            else
                                                chunkSensor.Font = pdfColumnFont1;

                                            //if v>400 check upper upper, lower lower
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[intIndex]["Version"].ToString()) > 400)
                                                if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString())
                                                    || Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()))
                                                {
                                                    chunkSensor.Font = pdfColumnFont1;
                                                    chunkSensor.SetUnderline(0.5f, -1.5f);
                                                }

                                            tableSensorRh.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                            tableSensorRh.AddCell(new Phrase(chunkSensor));
                                            FinalIntIndex++;
                                        }
                                    }
                                    if (FinalIntIndex < tableSensorRh.NumberOfColumns)
                                    {
                                        // Blank cells complete the five-column humidity row.
                                        for (int i = FinalIntIndex; i < tableSensorRh.NumberOfColumns; i++)
                                        {
                                            cellRH = new PdfPCell();
                                            cellRH.Phrase = new Phrase(String.Empty, pdfColumnFont0);
                                            cellRH.FixedHeight = 15f;
                                            cellRH.Border = 0;
                                            tableSensorRh.AddCell(cellRH);
                                        }
                                    }
                                }
                            }
                            else
                            {
                                // A single blank row keeps the humidity column present, so the
                                // outer four-column layout stays the same width.
                                for (int i = 0; i < tableSensorRh.NumberOfColumns; i++)
                                {
                                    // Five blanks, matching the five-column humidity table built
                                    // for this branch.
                                    cellRH = new PdfPCell(new Phrase("", pdfColumnFont0));
                                    cellRH.FixedHeight = 15f;
                                    cellRH.Border = 0;
                                    cellRH.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    //add cell to table
                                    tableSensorRh.AddCell(cellRH);
                                }
                            }
                            ////Add time,temp,rh,co2 to os
                            PdfPTable tableFinalNew = new PdfPTable(4);
                            // Four outer columns: time, two sensor tables, then CO2.
                            tableFinalNew.DefaultCell.Border = 0;
                            tableFinalNew.WidthPercentage = 100;
                            // Relative shares of 18, 28, 28 and 24: time, two sensor tables, then
                            // CO2.
                            tableFinalNew.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc) });

                            // Four outer cells, filled left to right by the AddCell calls below.
                            PdfPCell cellNew_1 = new PdfPCell();
                            PdfPCell cellNew_2 = new PdfPCell();
                            PdfPCell cellNew_3 = new PdfPCell();
                            PdfPCell cellNew_4 = new PdfPCell();

                            cellNew_1.AddElement(tableTime);//Left
                            cellNew_1.Border = 0;
                            tableFinalNew.AddCell(cellNew_1);
                            // "2" and "0" give the same order, temperature then humidity. Any
                            // other value, including "1", swaps them.
                            if (Session["VADLParameterType"].ToString() == "2")
                            {
                                // For "2" both sensor tables hold data and temperature comes
                                // first.
                                cellNew_2.AddElement(tableSensorTemp);//Middle_1
                                cellNew_2.Border = 0;
                                tableFinalNew.AddCell(cellNew_2);

                                cellNew_3.AddElement(tableSensorRh);//Middle_2
                                cellNew_3.Border = 0;
                                tableFinalNew.AddCell(cellNew_3);
                            }
                            else if (Session["VADLParameterType"].ToString() == "0")
                            {
                                // For "0" the humidity column shows the single blank row added
                                // above.
                                cellNew_2.AddElement(tableSensorTemp);//Middle_1
                                cellNew_2.Border = 0;
                                tableFinalNew.AddCell(cellNew_2);

                                cellNew_3.AddElement(tableSensorRh);//Middle_2
                                cellNew_3.Border = 0;
                                tableFinalNew.AddCell(cellNew_3);
                            }
                            else
                            {
                                // For "1" humidity takes the second column. The temperature table
                                // in the third has no rows, because its loop runs only for "0" or
                                // "2".
                                cellNew_2.AddElement(tableSensorRh);//Middle_2
                                cellNew_2.Border = 0;
                                tableFinalNew.AddCell(cellNew_2);

                                cellNew_3.AddElement(tableSensorTemp);//Middle_1
                                cellNew_3.Border = 0;
                                tableFinalNew.AddCell(cellNew_3);
                            }

                            // CO2 is always the right-most column in the PS layout.
                            cellNew_4.AddElement(tableSensorCO2);//Right
                            cellNew_4.Border = 0;
                            tableFinalNew.AddCell(cellNew_4);

                            Paragraph paraTableNew = new Paragraph();
                            paraTableNew.Add(tableFinalNew);
                            // The PS branch ends with this one Add of the four-column table.
                            pdfDoc.Add(paraTableNew);
                        }
                        else if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("SH"))
                        {
                            // SH types use five-column sensor tables and a four-column CO2 table,
                            // like PS.
                            tableSensorCO2 = new PdfPTable(4);
                            // The same four equal CO2 columns as the PS branch.
                            tableSensorCO2.DefaultCell.Border = 0;
                            tableSensorCO2.WidthPercentage = 100;
                            tableSensorCO2.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc) }); //table with maximum width for report

                            // A five-column temperature table replaces the empty 11-column one.
                            tableSensorTemp = new PdfPTable(5);
                            tableSensorTemp.DefaultCell.Border = 0;
                            tableSensorTemp.WidthPercentage = 100;
                            tableSensorTemp.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) }); //table with maximum width for report

                            tableSensorRh = new PdfPTable(5);
                            tableSensorRh.DefaultCell.Border = 0;
                            tableSensorRh.WidthPercentage = 100;
                            tableSensorRh.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) }); //table with maximum width for report
                            // SH output is added only inside this block. With "1", nothing is
                            // added to the document for SH.
                            if (Session["VADLParameterType"].ToString() == "0" || Session["VADLParameterType"].ToString() == "2")
                            {
                                // Each row gets SetTemp and then every sensor column, with no
                                // split into odd and even.
                                for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                                {
                                    FinalIntIndex = 0;
                                    // SetTemp is parsed with Convert.ToDecimal under the current
                                    // culture before it is formatted, so how the stored text is
                                    // read depends on that culture's decimal separator.
                                    cellTemp = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SetTemp"].ToString()).ToString("0.0"), pdfColumnFont0));
                                    cellTemp.FixedHeight = 15f;
                                    cellTemp.Border = 0;
                                    cellTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    //add cell to table
                                    tableSensorTemp.AddCell(cellTemp);
                                    FinalIntIndex++;

                                    // Every sensor column goes to the temperature table, with no
                                    // odd/even split, and all are checked against the limits with
                                    // suffix 1.
                                    for (int intColumnT = 1; intColumnT <= intParameterNo; intColumnT++)
                                    {
                                        // ParameterNo 4 fills the five columns exactly.
                                        // ParameterNo 6 adds 7 cells and, as in the plain PS
                                        // branch, gets no padding, so the next entry continues the
                                        // partial row.
                                        Chunk chunkSensor = new Chunk(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString());
                                        if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()))
                                            chunkSensor.Font = pdfColumnFont0;
                                        else
                                            chunkSensor.Font = pdfColumnFont1;
                                        //if v>400 check upper upper, lower lower
                                        if (Convert.ToInt32(myDataset.Tables[0].Rows[intIndex]["Version"].ToString()) > 400)
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString())
                                                || Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()))
                                            {
                                                chunkSensor.Font = pdfColumnFont1;
                                                chunkSensor.SetUnderline(0.5f, -1.5f);
                                            }

                                        tableSensorTemp.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tableSensorTemp.AddCell(new Phrase(chunkSensor));

                                        FinalIntIndex++;
                                    }

                                    // Pads to five cells when fewer than five were added.
                                    if (FinalIntIndex < tableSensorTemp.NumberOfColumns)
                                    {
                                        for (int i = FinalIntIndex; i < tableSensorTemp.NumberOfColumns; i++)
                                        {
                                            cellTemp = new PdfPCell();
                                            cellTemp.Phrase = new Phrase(String.Empty, pdfColumnFont0);
                                            cellTemp.FixedHeight = 15f;
                                            cellTemp.Border = 0;
                                            tableSensorTemp.AddCell(cellTemp);
                                        }
                                    }
                                }
                                // Humidity is not shown for SH. One blank row keeps its column in
                                // the layout.
                                for (int i = 0; i < tableSensorRh.NumberOfColumns; i++)
                                {
                                    // Five blanks make one row in the humidity table, which sits
                                    // beside temperature in the SH layout.
                                    cellRH = new PdfPCell(new Phrase("", pdfColumnFont0));
                                    cellRH.FixedHeight = 15f;
                                    cellRH.Border = 0;
                                    cellRH.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    //add cell to table
                                    tableSensorRh.AddCell(cellRH);
                                }
                                // The CO2 rows are built inside the session check, so for "1" the
                                // CO2 table is not filled either.
                                for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                                {
                                    // SH shows CO2 values as whole numbers ("0" format); other
                                    // branches use one decimal. SensorValue9 throws if it is not
                                    // numeric.
                                    cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue9"].ToString()).ToString("0"), pdfColumnFont0));
                                    // The whole-number format rounds, so 412.6 shows as 413.
                                    cellSersorCO2.FixedHeight = 15f;
                                    cellSersorCO2.Border = 0;
                                    cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    //add cell to table
                                    tableSensorCO2.AddCell(cellSersorCO2);

                                    cellSersorCO2 = new PdfPCell();
                                    // Overwrites the blank cell created on the line above.
                                    cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue10"].ToString()).ToString("0"), pdfColumnFont0));
                                    cellSersorCO2.FixedHeight = 15f;
                                    cellSersorCO2.Border = 0;
                                    cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    //add cell to table
                                    tableSensorCO2.AddCell(cellSersorCO2);
                                    // Replaced in the try or the catch below before it is used.
                                    cellSersorCO2 = new PdfPCell();
                                    // SensorValue19 and SensorValue20 fall back to blank cells,
                                    // keeping four cells per row.
                                    try
                                    {
                                        // Rounded to a whole number, like the first two CO2
                                        // values.
                                        cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue19"].ToString()).ToString("0"), pdfColumnFont0));
                                    }
                                    catch (Exception)
                                    {
                                        // Blank on any failure, which keeps four cells in the row.
                                        cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                    }
                                    cellSersorCO2.FixedHeight = 15f;
                                    cellSersorCO2.Border = 0;
                                    cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    //add cell to table
                                    tableSensorCO2.AddCell(cellSersorCO2);
                                    cellSersorCO2 = new PdfPCell();
                                    try
                                    {
                                        cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue20"].ToString()).ToString("0"), pdfColumnFont0));
                                    }
                                    catch (Exception)
                                    {
                                        // Same fallback for SensorValue20, so the row still closes
                                        // at four cells.
                                        cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                    }
                                    cellSersorCO2.FixedHeight = 15f;
                                    cellSersorCO2.Border = 0;
                                    cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    //add cell to table
                                    tableSensorCO2.AddCell(cellSersorCO2);

                                    //Finish CO2
                                }

                                ////Add time,temp,rh,co2 to os
                                PdfPTable tableFinalNew = new PdfPTable(4);
                                // The same four-column outer layout as PS, but in a fixed order:
                                // time, temperature, blank humidity, CO2.
                                tableFinalNew.DefaultCell.Border = 0;
                                tableFinalNew.WidthPercentage = 100;
                                // Same 18/28/28/24 shares as the PS layout.
                                tableFinalNew.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc) });

                                PdfPCell cellNew_1 = new PdfPCell();
                                PdfPCell cellNew_2 = new PdfPCell();
                                PdfPCell cellNew_3 = new PdfPCell();
                                PdfPCell cellNew_4 = new PdfPCell();

                                cellNew_1.AddElement(tableTime);//Left
                                cellNew_1.Border = 0;
                                tableFinalNew.AddCell(cellNew_1);

                                cellNew_2.AddElement(tableSensorTemp);//Middle_1
                                cellNew_2.Border = 0;
                                tableFinalNew.AddCell(cellNew_2);

                                cellNew_3.AddElement(tableSensorRh);//Middle_2
                                cellNew_3.Border = 0;
                                tableFinalNew.AddCell(cellNew_3);

                                cellNew_4.AddElement(tableSensorCO2);//Right
                                cellNew_4.Border = 0;
                                tableFinalNew.AddCell(cellNew_4);

                                Paragraph paraTableNew = new Paragraph();
                                paraTableNew.Add(tableFinalNew);
                                // The SH output is added here, inside the session check.
                                pdfDoc.Add(paraTableNew);
                            }
                        }
                        else
                        {
                            // CI, TC, VO and LO types land here. Each row gets the set point plus
                            // every sensor column, all checked against the limits with suffix 1,
                            // in the original 11-column table. The session value is not checked.
                            for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                            {
                                // Each entry in this branch starts from a count of zero in the
                                // 11-column table created at the top of the method.
                                FinalIntIndex = 0;
                                // SetTemp throws FormatException here too if the stored value is
                                // empty.
                                cellTemp = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SetTemp"].ToString()).ToString("0.0"), pdfColumnFont0));
                                cellTemp.FixedHeight = 15f;
                                cellTemp.Border = 0;
                                cellTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorTemp.AddCell(cellTemp);
                                FinalIntIndex++;

                                // Every column from 1 to ParameterNo is added. ParameterNo 4 gives
                                // five cells and six blanks.
                                for (int intColumnT = 1; intColumnT <= intParameterNo; intColumnT++)
                                {
                                    Chunk chunkSensor = new Chunk(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString());
                                    if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()))
                                        chunkSensor.Font = pdfColumnFont0;
                                    else
                                        chunkSensor.Font = pdfColumnFont1;
                                    //if v>400 check upper upper, lower lower
                                    if (Convert.ToInt32(myDataset.Tables[0].Rows[intIndex]["Version"].ToString()) > 400)
                                        if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString())
                                            || Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()))
                                        {
                                            chunkSensor.Font = pdfColumnFont1;
                                            chunkSensor.SetUnderline(0.5f, -1.5f);
                                        }

                                    tableSensorTemp.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                    tableSensorTemp.AddCell(new Phrase(chunkSensor));

                                    FinalIntIndex++;
                                }
                                // Pads to 11 cells per log row.
                                if (FinalIntIndex < tableSensorTemp.NumberOfColumns)
                                {
                                    // Fills the rest of the 11 columns, which closes the row for
                                    // this entry.
                                    for (int i = FinalIntIndex; i < tableSensorTemp.NumberOfColumns; i++)
                                    {
                                        cellTemp = new PdfPCell();
                                        cellTemp.Phrase = new Phrase(String.Empty, pdfColumnFont0);
                                        cellTemp.FixedHeight = 15f;
                                        cellTemp.Border = 0;
                                        tableSensorTemp.AddCell(cellTemp);
                                    }
                                }
                            }

                            // If the type matches none of TC, LO or VO, the right column shows the
                            // humidity table from above, which holds no rows in this branch.
                            PdfPTable tableTimer = tableSensorRh;
                            // TC and LO get a five-column timer table: soak time in column 1,
                            // elapsed time in column 3, blanks in columns 0, 2 and 4.
                            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("TC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("LO"))
                            {
                                // A new five-column table replaces the empty humidity table as the
                                // right-hand column.
                                tableTimer = new PdfPTable(5);
                                tableTimer.DefaultCell.Border = 0;
                                tableTimer.WidthPercentage = 100;
                                // Five equal shares of 5.
                                tableTimer.SetTotalWidth(new float[] { getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) }); //table with maximum width for report
                                // One timer row per log entry with exactly five cells, so the rows
                                // line up with the time table without any padding count.
                                for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                                {
                                    // The column index picks the content: 1 is SoakTime, 3 is the
                                    // elapsed time and the others are blank.
                                    for (int i = 0; i < tableTimer.NumberOfColumns; i++)
                                    {
                                        if (i == 1)
                                        {
                                            // SoakTime is shown as stored text, with no number
                                            // parsing, so a null shows as blank.
                                            cellTemp = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[intIndex]["SoakTime"].ToString(), pdfColumnFont0));
                                            // Fixed height, no border and centred text, like the
                                            // sensor cells beside it.
                                            cellTemp.FixedHeight = 15f;
                                            cellTemp.Border = 0;
                                            cellTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                            //add cell to table
                                            tableTimer.AddCell(cellTemp);
                                        }
                                        else if (i == 3)
                                        {
                                            // The column name is spelled "ElaspsedTime" and must
                                            // match the query exactly.
                                            cellTemp = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[intIndex]["ElaspsedTime"].ToString(), pdfColumnFont0));
                                            cellTemp.FixedHeight = 15f;
                                            cellTemp.Border = 0;
                                            cellTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                            //add cell to table
                                            tableTimer.AddCell(cellTemp);
                                        }
                                        else
                                        {
                                            // Blank cells at columns 0, 2 and 4 space the two
                                            // timer values apart.
                                            cellTemp = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                            cellTemp.FixedHeight = 15f;
                                            cellTemp.Border = 0;
                                            cellTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                            //add cell to table
                                            tableTimer.AddCell(cellTemp);
                                        }
                                    }
                                }
                            }

                            // Not an else: a type containing both VO and TC or LO ends with the VO
                            // table, because this one replaces it.
                            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("VO"))
                            {
                                // A VO type replaces any TC or LO timer table built above.
                                tableTimer = new PdfPTable(5);
                                tableTimer.DefaultCell.Border = 0;
                                tableTimer.WidthPercentage = 100;
                                // Relative shares of 7, 6, 4, 3 and 4: set mmHg, actual mmHg,
                                // soak, blank, elapsed.
                                tableTimer.SetTotalWidth(new float[] { getCellWidth(7, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(4, pdfDoc), getCellWidth(3, pdfDoc), getCellWidth(4, pdfDoc)}); //table with maximum width for report
                                // Again one row of exactly five cells per entry.
                                for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                                {
                                    for (int i = 0; i < tableTimer.NumberOfColumns; i++)
                                    {
                                        if (i == 0)
                                        {
                                            // SetMMgh, ActualMMgh and SoakTime are shown as stored
                                            // text with no parsing, so a DBNull shows as an empty
                                            // cell rather than throwing.
                                            cellTemp = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[intIndex]["SetMMgh"].ToString(), pdfColumnFont0));
                                            cellTemp.FixedHeight = 15f;
                                            cellTemp.Border = 0;
                                            // ALIGN_MIDDLE is passed as a horizontal alignment
                                            // here; the blank cell below uses ALIGN_CENTER.
                                            cellTemp.HorizontalAlignment = PdfPCell.ALIGN_MIDDLE;
                                            //add cell to table
                                            tableTimer.AddCell(cellTemp);
                                        }
                                        else if (i == 1)
                                        {
                                            cellTemp = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[intIndex]["ActualMMgh"].ToString(), pdfColumnFont0));
                                            cellTemp.FixedHeight = 15f;
                                            cellTemp.Border = 0;
                                            cellTemp.HorizontalAlignment = PdfPCell.ALIGN_MIDDLE;
                                            //add cell to table
                                            tableTimer.AddCell(cellTemp);
                                        }
                                        else if (i == 2)
                                        {
                                            cellTemp = new PdfPCell(new Phrase(myDataset.Tables[0].Rows[intIndex]["SoakTime"].ToString(), pdfColumnFont0));
                                            cellTemp.FixedHeight = 15f;
                                            cellTemp.Border = 0;
                                            cellTemp.HorizontalAlignment = PdfPCell.ALIGN_MIDDLE;
                                            //add cell to table
                                            tableTimer.AddCell(cellTemp);
                                        }
                                        else if (i == 4)
                                        {
                                            // A leading space is added before the elapsed time
                                            // text.
                                            cellTemp = new PdfPCell(new Phrase(" "+myDataset.Tables[0].Rows[intIndex]["ElaspsedTime"].ToString(), pdfColumnFont0));
                                            cellTemp.FixedHeight = 15f;
                                            cellTemp.Border = 0;
                                            cellTemp.HorizontalAlignment = PdfPCell.ALIGN_MIDDLE;
                                            //add cell to table
                                            tableTimer.AddCell(cellTemp);
                                        }
                                        else
                                        {
                                            // Column 3 is the blank spacer between the soak time
                                            // and the elapsed time.
                                            cellTemp = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                            cellTemp.FixedHeight = 15f;
                                            cellTemp.Border = 0;
                                            cellTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                            //add cell to table
                                            tableTimer.AddCell(cellTemp);
                                        }
                                    }
                                }
                            }
                            // Three outer columns: time, temperature readings, and whichever table
                            // tableTimer refers to.
                            PdfPTable tableFinal = new PdfPTable(3);
                            tableFinal.DefaultCell.Border = 0;
                            tableFinal.WidthPercentage = 100;
                            // Relative shares of 18, 41 and 41: time, temperature and timer.
                            tableFinal.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(41, pdfDoc), getCellWidth(41, pdfDoc) });

                            PdfPCell cellCombineIn_1 = new PdfPCell();
                            PdfPCell cellCombineIn_2 = new PdfPCell();
                            PdfPCell cellCombineIn_3 = new PdfPCell();

                            cellCombineIn_1.AddElement(tableTime);//Left
                            cellCombineIn_1.Border = 0;
                            tableFinal.AddCell(cellCombineIn_1);

                            cellCombineIn_2.AddElement(tableSensorTemp);//Middle
                            cellCombineIn_2.Border = 0;
                            tableFinal.AddCell(cellCombineIn_2);

                            // For a CI type, tableTimer still refers to the humidity table, which
                            // holds no cells in this branch.
                            cellCombineIn_3.AddElement(tableTimer);//Right
                            cellCombineIn_3.Border = 0;
                            tableFinal.AddCell(cellCombineIn_3);

                            Paragraph paraTable = new Paragraph();
                            paraTable.Add(tableFinal);
                            // The CI, TC, VO and LO layout is added in this one call.
                            pdfDoc.Add(paraTable);
                        }
                    }
                    //Others
                    else
                    {
                    // Every type not matched above. Here the session value picks the layout first,
                    // and then a "CO" type adds a CO2 column.
                    if(Session["VADLParameterType"].ToString()=="0")
                    {
                        // A type containing "CO" gets the four-column layout with CO2. Any other
                        // unmatched type gets the three-column layout.
                        if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO"))
                        {
                            // CO types get a five-column temperature table in place of the
                            // 11-column one.
                            tableSensorTemp = new PdfPTable(5);
                            // Five columns: the set point plus up to four odd readings per row.
                            tableSensorTemp.DefaultCell.Border = 0;
                            tableSensorTemp.WidthPercentage = 100;
                            tableSensorTemp.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) }); //table with maximum width for report

                            for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                            {
                                FinalIntIndex = 0;
                                cellTemp = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SetTemp"].ToString()).ToString("0.0"), pdfColumnFont0));
                                cellTemp.FixedHeight = 15f;
                                cellTemp.Border = 0;
                                cellTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorTemp.AddCell(cellTemp);
                                FinalIntIndex++;

                                // ParameterNo 8 gives SensorValue1, 3, 5 and 7, which fills all
                                // five columns. ParameterNo 9 would add a sixth cell that runs
                                // into the next row.
                                for (int intColumnT = 1; intColumnT <= intParameterNo; intColumnT++)
                                {
                                    // Only odd-numbered sensor columns are temperature here.
                                    if (intColumnT % 2 != 0)
                                    {
                                        Chunk chunkSensor = new Chunk(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString());
                                        if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()))
                                            chunkSensor.Font = pdfColumnFont0;
                                        else
                                            chunkSensor.Font = pdfColumnFont1;
                                        //if v>400 check upper upper, lower lower
                                        if (Convert.ToInt32(myDataset.Tables[0].Rows[intIndex]["Version"].ToString()) > 400)
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString())
                                                || Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()))
                                            {
                                                chunkSensor.Font = pdfColumnFont1;
                                                chunkSensor.SetUnderline(0.5f, -1.5f);
                                            }

                                        tableSensorTemp.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        // Centred through DefaultCell, like the readings in the
                                        // other branches.
                                        tableSensorTemp.AddCell(new Phrase(chunkSensor));

                                        FinalIntIndex++;
                                    }
                                }
                                // Pads the row to five cells when fewer were added.
                                if (FinalIntIndex < tableSensorTemp.NumberOfColumns)
                                {
                                    for (int i = FinalIntIndex; i < tableSensorTemp.NumberOfColumns; i++)
                                    {
                                        cellTemp = new PdfPCell();
                                        cellTemp.Phrase = new Phrase(String.Empty, pdfColumnFont0);
                                        cellTemp.FixedHeight = 15f;
                                        cellTemp.Border = 0;
                                        tableSensorTemp.AddCell(cellTemp);
                                    }
                                }
                            }
                            // A blank humidity row keeps the four-column layout for "0".
                            tableSensorRh = new PdfPTable(5);
                            // A new five-column humidity table replaces the 11-column one, and it
                            // receives only one blank row.
                            tableSensorRh.DefaultCell.Border = 0;
                            tableSensorRh.WidthPercentage = 100;
                            tableSensorRh.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) }); //table with maximum width for report
                            for (int i = 0; i < tableSensorRh.NumberOfColumns; i++)
                            {
                                cellRH = new PdfPCell(new Phrase("", pdfColumnFont0));
                                cellRH.FixedHeight = 15f;
                                cellRH.Border = 0;
                                cellRH.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorRh.AddCell(cellRH);
                            }
                            // Four equal CO2 columns, as in PS and SH.
                            tableSensorCO2 = new PdfPTable(4);
                            tableSensorCO2.DefaultCell.Border = 0;
                            tableSensorCO2.WidthPercentage = 100;
                            tableSensorCO2.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc) }); //table with maximum width for report

                            // Unlike PS, SensorValue9 and SensorValue10 are wrapped in try/catch,
                            // so bad values become blank cells.
                            cellSersorCO2 = new PdfPCell();
                            // Four cells per entry. In this branch each value falls back to a
                            // blank cell on any conversion failure.
                            for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                            {
                                try
                                {
                                    cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue9"].ToString()).ToString("0.0"), pdfColumnFont0));
                                }
                                catch (Exception)
                                {
                                    cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }

                                cellSersorCO2.FixedHeight = 15f;
                                cellSersorCO2.Border = 0;
                                cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorCO2.AddCell(cellSersorCO2);

                                try
                                {
                                    cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue10"].ToString()).ToString("0.0"), pdfColumnFont0));
                                }
                                catch (Exception)
                                {
                                    cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }
                                cellSersorCO2.FixedHeight = 15f;
                                cellSersorCO2.Border = 0;
                                cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorCO2.AddCell(cellSersorCO2);

                                try
                                {
                                    // SensorValue19 and SensorValue20 are shown only when
                                    // intCO2HidePanel is 1. Otherwise, or on a bad value, the cell
                                    // is blank, so there are still four cells per row.
                                    if (intCO2HidePanel == 1)
                                    {
                                        cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue19"].ToString()).ToString("0.0"), pdfColumnFont0));
                                    }
                                    else
                                        cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }
                                catch (Exception)
                                {
                                    // The catch covers a missing SensorValue19 column as well as a
                                    // non-numeric value.
                                    cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }
                                cellSersorCO2.FixedHeight = 15f;
                                cellSersorCO2.Border = 0;
                                cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorCO2.AddCell(cellSersorCO2);

                                try
                                {
                                    // Checked again for this cell. Any value other than 1 gives a
                                    // blank fourth cell.
                                    if (intCO2HidePanel == 1)
                                    {
                                        cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue20"].ToString()).ToString("0.0"), pdfColumnFont0));
                                    }
                                    else
                                        cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }
                                catch (Exception)
                                {
                                    // Blank on failure, so the CO2 row still ends at four cells.
                                    cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }
                                cellSersorCO2.FixedHeight = 15f;
                                cellSersorCO2.Border = 0;
                                cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorCO2.AddCell(cellSersorCO2);

                                //Finish CO2
                            }
                            ////Add time,temp,rh,co2 to os
                            PdfPTable tableFinalNew = new PdfPTable(4);
                            tableFinalNew.DefaultCell.Border = 0;
                            tableFinalNew.WidthPercentage = 100;
                            // Time, temperature, blank humidity and CO2.
                            tableFinalNew.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc) });

                            PdfPCell cellNew_1 = new PdfPCell();
                            PdfPCell cellNew_2 = new PdfPCell();
                            PdfPCell cellNew_3 = new PdfPCell();
                            PdfPCell cellNew_4 = new PdfPCell();

                            // The time table is the left-hand column here too.
                            cellNew_1.AddElement(tableTime);//Left
                            cellNew_1.Border = 0;
                            tableFinalNew.AddCell(cellNew_1);

                            cellNew_2.AddElement(tableSensorTemp);//Middle_1
                            cellNew_2.Border = 0;
                            tableFinalNew.AddCell(cellNew_2);

                            cellNew_3.AddElement(tableSensorRh);//Middle_2
                            cellNew_3.Border = 0;
                            tableFinalNew.AddCell(cellNew_3);

                            cellNew_4.AddElement(tableSensorCO2);//Right
                            cellNew_4.Border = 0;
                            tableFinalNew.AddCell(cellNew_4);

                            Paragraph paraTableNew = new Paragraph();
                            paraTableNew.Add(tableFinalNew);
                            // The CO layout for "0" is added in this one call.
                            pdfDoc.Add(paraTableNew);
                        }
                        else
                        {
                            // Non-CO types keep the 11-column temperature table from the start of
                            // the method.
                            for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                            {
                                // A non-CO type with "0": 11 columns, odd readings only.
                                FinalIntIndex = 0;
                                cellTemp = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SetTemp"].ToString()).ToString("0.0"), pdfColumnFont0));
                                cellTemp.FixedHeight = 15f;
                                cellTemp.Border = 0;
                                cellTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorTemp.AddCell(cellTemp);
                                FinalIntIndex++;

                                // ParameterNo 5 reads SensorValue1, 3 and 5 together with
                                // SensorLowerValue1, 3, 5 and SensorUpperValue1, 3, 5.
                                for (int intColumnT = 1; intColumnT <= intParameterNo; intColumnT++)
                                {
                                    // Reassigned on every column; only cells for odd columns are
                                    // added.
                                    cellTemp = new PdfPCell();
                                    if (intColumnT % 2 != 0)
                                    {
                                        Chunk chunkSensor = new Chunk(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString());
                                        // Unlike every other branch, this one reads per-column
                                        // limits (SensorLowerValueN and SensorUpperValueN, where N
                                        // is the sensor number), so those columns must exist for
                                        // every odd N up to ParameterNo. There is no alarm-limit
                                        // check here.
                                        if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerValue" + intColumnT.ToString()].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperValue" + intColumnT.ToString()].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()))
                                            chunkSensor.Font = pdfColumnFont0;
                                        else
                                            chunkSensor.Font = pdfColumnFont1;
                                        // Added as a full PdfPCell with its own fixed height and
                                        // alignment, not through DefaultCell.
                                        cellTemp.Phrase = new Phrase(chunkSensor);

                                        // This reading cell sets its own 15-point height.
                                        // DefaultCell is given no fixed height in this method, so
                                        // the bare-phrase path used elsewhere does not set one.
                                        cellTemp.FixedHeight = 15f;
                                        cellTemp.Border = 0;
                                        cellTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        //add cell to table
                                        tableSensorTemp.AddCell(cellTemp);

                                        // Only counted for odd columns, where a cell was added.
                                        FinalIntIndex++;
                                    }
                                }
                                if (FinalIntIndex < tableSensorTemp.NumberOfColumns)
                                {
                                    for (int i = FinalIntIndex; i < tableSensorTemp.NumberOfColumns; i++)
                                    {
                                        cellTemp = new PdfPCell();
                                        cellTemp.Phrase = new Phrase(String.Empty, pdfColumnFont0);
                                        cellTemp.FixedHeight = 15f;
                                        cellTemp.Border = 0;
                                        tableSensorTemp.AddCell(cellTemp);
                                    }
                                }
                            }
                            // One blank 11-cell humidity row fills the right column.
                            for (int i = 0; i < tableSensorRh.NumberOfColumns; i++)
                            {
                                // Eleven blanks, because tableSensorRh still has its original 11
                                // columns in this branch.
                                cellRH = new PdfPCell(new Phrase("", pdfColumnFont0));
                                cellRH.FixedHeight = 15f;
                                cellRH.Border = 0;
                                cellRH.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorRh.AddCell(cellRH);
                            } 
                            // Only three outer columns here, since a non-CO type has no CO2 table.
                            PdfPTable tableFinalNew = new PdfPTable(3);
                            tableFinalNew.DefaultCell.Border = 0;
                            tableFinalNew.WidthPercentage = 100;
                            // Shares of 18, 40 and 40.
                            tableFinalNew.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(40, pdfDoc), getCellWidth(40, pdfDoc) });

                            PdfPCell cellCombineIn_1 = new PdfPCell();
                            PdfPCell cellCombineIn_2 = new PdfPCell();
                            PdfPCell cellCombineIn_3 = new PdfPCell();

                            cellCombineIn_1.AddElement(tableTime);//Left
                            cellCombineIn_1.Border = 0;
                            tableFinalNew.AddCell(cellCombineIn_1);

                            cellCombineIn_2.AddElement(tableSensorTemp);//Middle_1
                            cellCombineIn_2.Border = 0;
                            tableFinalNew.AddCell(cellCombineIn_2);

                            cellCombineIn_3.AddElement(tableSensorRh);//Middle_2
                            cellCombineIn_3.Border = 0;
                            tableFinalNew.AddCell(cellCombineIn_3);

                            Paragraph paraTable = new Paragraph();
                            paraTable.Add(tableFinalNew);
                            // The non-CO layout for "0" is added here.
                            pdfDoc.Add(paraTable);
                        }

                    }
                    else if(Session["VADLParameterType"].ToString() == "1")
                    {
                        // "1" on a CO type: humidity comes first, then a blank temperature row,
                        // then CO2.
                        if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO"))
                        {
                            // For a CO type with "1", humidity gets a five-column table.
                            tableSensorRh = new PdfPTable(5);
                            tableSensorRh.DefaultCell.Border = 0;
                            tableSensorRh.WidthPercentage = 100;
                            tableSensorRh.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) }); //table with maximum width for report

                            for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                            {
                                FinalIntIndex = 0;
                                // SetRH is shown with one decimal, and an empty value throws.
                                cellRH = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SetRH"].ToString()).ToString("0.0"), pdfColumnFont0));
                                cellRH.FixedHeight = 15f;
                                cellRH.Border = 0;
                                cellRH.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorRh.AddCell(cellRH);
                                FinalIntIndex++;

                                // Even-numbered sensor columns, checked against the limits with
                                // suffix 2.
                                for (int intColumnRH = 1; intColumnRH <= intParameterNo; intColumnRH++)
                                {
                                    // ParameterNo 8 gives SensorValue2, 4, 6 and 8, which exactly
                                    // fills five columns with the set point.
                                    if (intColumnRH % 2 == 0)
                                    {
                                        Chunk chunkSensor = new Chunk(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString());
                                        if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()))
                                            chunkSensor.Font = pdfColumnFont0;
                                        else
                                            chunkSensor.Font = pdfColumnFont1;
                                        //if v>400 check upper upper, lower lower
                                        if (Convert.ToInt32(myDataset.Tables[0].Rows[intIndex]["Version"].ToString()) > 400)
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString())
                                                || Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()))
                                            {
                                                chunkSensor.Font = pdfColumnFont1;
                                                chunkSensor.SetUnderline(0.5f, -1.5f);
                                            }
                                        tableSensorRh.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        // Centred through DefaultCell, set on the line above.
                                        tableSensorRh.AddCell(new Phrase(chunkSensor));
                                        FinalIntIndex++;
                                    }
                                }
                                // Pads the humidity row to five cells.
                                if (FinalIntIndex < tableSensorRh.NumberOfColumns)
                                {
                                    for (int i = FinalIntIndex; i < tableSensorRh.NumberOfColumns; i++)
                                    {
                                        cellRH = new PdfPCell();
                                        cellRH.Phrase = new Phrase(String.Empty, pdfColumnFont0);
                                        cellRH.FixedHeight = 15f;
                                        cellRH.Border = 0;
                                        tableSensorRh.AddCell(cellRH);
                                    }
                                }
                            }
                            // Temperature is not shown for "1". One blank five-column row holds
                            // its place.
                            tableSensorTemp = new PdfPTable(5);
                            // A new five-column temperature table that holds only one blank row.
                            tableSensorTemp.DefaultCell.Border = 0;
                            tableSensorTemp.WidthPercentage = 100;
                            tableSensorTemp.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) }); //table with maximum width for report
                            for (int i = 0; i < tableSensorTemp.NumberOfColumns; i++)
                            {
                                cellTemp = new PdfPCell(new Phrase("", pdfColumnFont0));
                                cellTemp.FixedHeight = 15f;
                                cellTemp.Border = 0;
                                cellTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorTemp.AddCell(cellTemp);
                            } 
                            tableSensorCO2 = new PdfPTable(4);
                            tableSensorCO2.DefaultCell.Border = 0;
                            tableSensorCO2.WidthPercentage = 100;
                            tableSensorCO2.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc) }); //table with maximum width for report

                            // This first cell is replaced in the first try before any AddCell.
                            cellSersorCO2 = new PdfPCell();
                            // The CO2 rules match the "0" branch: try/catch blanks, with values 19
                            // and 20 shown only when intCO2HidePanel is 1.
                            for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                            {
                                try
                                {
                                    // One decimal, with a blank cell if SensorValue9 is empty,
                                    // missing or not numeric.
                                    cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue9"].ToString()).ToString("0.0"), pdfColumnFont0));
                                }
                                catch (Exception)
                                {
                                    cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }
                                cellSersorCO2.FixedHeight = 15f;
                                cellSersorCO2.Border = 0;
                                cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorCO2.AddCell(cellSersorCO2);

                                try
                                {
                                    cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue10"].ToString()).ToString("0.0"), pdfColumnFont0));
                                }
                                catch (Exception)
                                {
                                    cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }
                                cellSersorCO2.FixedHeight = 15f;
                                cellSersorCO2.Border = 0;
                                cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorCO2.AddCell(cellSersorCO2);
                                try
                                {
                                    // Any intCO2HidePanel value other than 1 gives a blank third
                                    // cell.
                                    if (intCO2HidePanel == 1)
                                    {
                                        cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue19"].ToString()).ToString("0.0"), pdfColumnFont0));
                                    }
                                    else
                                        cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }
                                catch (Exception)
                                {
                                    cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }
                                cellSersorCO2.FixedHeight = 15f;
                                cellSersorCO2.Border = 0;
                                cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorCO2.AddCell(cellSersorCO2);
                                try
                                {
                                    if (intCO2HidePanel == 1)
                                    {
                                        cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue20"].ToString()).ToString("0.0"), pdfColumnFont0));
                                    }
                                    else
                                        cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }
                                catch (Exception)
                                {
                                    cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }
                                cellSersorCO2.FixedHeight = 15f;
                                cellSersorCO2.Border = 0;
                                cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorCO2.AddCell(cellSersorCO2);

                                //Finish CO2
                            }
                            ////Add time,temp,rh,co2 to os
                            PdfPTable tableFinalNew = new PdfPTable(4);
                            // Four outer columns: time, humidity, blank temperature, CO2.
                            tableFinalNew.DefaultCell.Border = 0;
                            tableFinalNew.WidthPercentage = 100;
                            tableFinalNew.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc) });

                            PdfPCell cellNew_1 = new PdfPCell();
                            PdfPCell cellNew_2 = new PdfPCell();
                            PdfPCell cellNew_3 = new PdfPCell();
                            PdfPCell cellNew_4 = new PdfPCell();

                            cellNew_1.AddElement(tableTime);//Left
                            cellNew_1.Border = 0;
                            tableFinalNew.AddCell(cellNew_1);

                            // With "1", humidity sits left of the blank temperature column.
                            cellNew_2.AddElement(tableSensorRh);//Middle_1
                            cellNew_2.Border = 0;
                            tableFinalNew.AddCell(cellNew_2);

                            cellNew_3.AddElement(tableSensorTemp);//Middle_2
                            cellNew_3.Border = 0;
                            tableFinalNew.AddCell(cellNew_3);

                            cellNew_4.AddElement(tableSensorCO2);//Right
                            cellNew_4.Border = 0;
                            tableFinalNew.AddCell(cellNew_4);

                            Paragraph paraTableNew = new Paragraph();
                            paraTableNew.Add(tableFinalNew);
                            // The CO layout for "1" is added in this one call.
                            pdfDoc.Add(paraTableNew);
                        }
                        else
                        {
                            // The humidity rows use the 11-column table from the start of the
                            // method.
                            for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                            {
                                // A non-CO type with "1": humidity uses the 11-column table and
                                // only even readings.
                                FinalIntIndex = 0;
                                // No alignment is set on this set-point cell, so it uses the cell
                                // default, unlike the centred set points elsewhere.
                                cellRH = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SetRH"].ToString()).ToString("0.0"), pdfColumnFont0));
                                cellRH.FixedHeight = 15f;
                                cellRH.Border = 0;
                                //add cell to table
                                tableSensorRh.AddCell(cellRH);
                                FinalIntIndex++;

                                for (int intColumnRH = 1; intColumnRH <= intParameterNo; intColumnRH++)
                                {
                                    // Reassigned on every column and never added.
                                    cellRH = new PdfPCell();
                                    if (intColumnRH % 2 == 0)
                                    {
                                        Chunk chunkSensor = new Chunk(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString());
                                        // The humidity limits with suffix 2, not the per-column
                                        // limits that the non-CO "0" branch reads.
                                        if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()))
                                            chunkSensor.Font = pdfColumnFont0;
                                        else
                                            chunkSensor.Font = pdfColumnFont1;

                                        //if v>400 check upper upper, lower lower
                                        if (Convert.ToInt32(myDataset.Tables[0].Rows[intIndex]["Version"].ToString()) > 400)
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString())
                                                || Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()))
                                            {
                                                chunkSensor.Font = pdfColumnFont1;
                                                chunkSensor.SetUnderline(0.5f, -1.5f);
                                            }

                                        tableSensorRh.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        // Each even reading becomes one bare-phrase cell after the
                                        // set point.
                                        tableSensorRh.AddCell(new Phrase(chunkSensor));
                                        FinalIntIndex++;
                                    }
                                }
                                // Pads to 11 cells so the entry takes one row.
                                if (FinalIntIndex < tableSensorRh.NumberOfColumns)
                                {
                                    for (int i = FinalIntIndex; i < tableSensorRh.NumberOfColumns; i++)
                                    {
                                        cellRH = new PdfPCell();
                                        cellRH.Phrase = new Phrase(String.Empty, pdfColumnFont0);
                                        cellRH.FixedHeight = 15f;
                                        cellRH.Border = 0;
                                        tableSensorRh.AddCell(cellRH);
                                    }
                                }
                            }
                            // One blank 11-cell temperature row for the right column.
                            for (int i = 0; i < tableSensorTemp.NumberOfColumns; i++)
                            {
                                // Eleven blanks for the unfilled temperature table, which still
                                // has 11 columns here.
                                cellTemp = new PdfPCell(new Phrase("", pdfColumnFont0));
                                cellTemp.FixedHeight = 15f;
                                cellTemp.Border = 0;
                                cellTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorTemp.AddCell(cellTemp);
                            } 
                            PdfPTable tableFinalNew = new PdfPTable(3);
                            tableFinalNew.DefaultCell.Border = 0;
                            tableFinalNew.WidthPercentage = 100;
                            // Shares of 18, 40 and 40.
                            tableFinalNew.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(40, pdfDoc), getCellWidth(40, pdfDoc) });

                            PdfPCell cellCombineIn_1 = new PdfPCell();
                            PdfPCell cellCombineIn_2 = new PdfPCell();
                            PdfPCell cellCombineIn_3 = new PdfPCell();

                            cellCombineIn_1.AddElement(tableTime);//Left
                            cellCombineIn_1.Border = 0;
                            tableFinalNew.AddCell(cellCombineIn_1);

                            // Humidity comes first, then the blank temperature table, the reverse
                            // of the "0" layout.
                            cellCombineIn_2.AddElement(tableSensorRh);//Middle_1
                            cellCombineIn_2.Border = 0;
                            tableFinalNew.AddCell(cellCombineIn_2);

                            cellCombineIn_3.AddElement(tableSensorTemp);//Middle_2
                            cellCombineIn_3.Border = 0;
                            tableFinalNew.AddCell(cellCombineIn_3);

                            Paragraph paraTable = new Paragraph();
                            paraTable.Add(tableFinalNew);
                            // The non-CO layout for "1" is added here.
                            pdfDoc.Add(paraTable);
                        }
                    }
                    else //(Session["VADLParameterType"].ToString() == "2")
                    {
                        // "2" on a CO type: temperature, humidity and CO2, each with its own
                        // five-column or four-column table.
                        if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO"))
                        {
                            // Reached for any session value other than "0" or "1", not only "2".
                            tableSensorTemp = new PdfPTable(5);
                            tableSensorTemp.DefaultCell.Border = 0;
                            tableSensorTemp.WidthPercentage = 100;
                            tableSensorTemp.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) }); //table with maximum width for report

                            for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                            {
                                FinalIntIndex = 0;
                                cellTemp = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SetTemp"].ToString()).ToString("0.0"), pdfColumnFont0));
                                cellTemp.FixedHeight = 15f;
                                cellTemp.Border = 0;
                                cellTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorTemp.AddCell(cellTemp);
                                FinalIntIndex++;

                                // ParameterNo 6 gives SensorValue1, 3 and 5: four cells with
                                // SetTemp, then one blank.
                                for (int intColumnT = 1; intColumnT <= intParameterNo; intColumnT++)
                                {
                                    // Odd sensor columns go to temperature.
                                    if (intColumnT % 2 != 0)
                                    {
                                        Chunk chunkSensor = new Chunk(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString());
                                        if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()))
                                            chunkSensor.Font = pdfColumnFont0;
                                        else
                                            chunkSensor.Font = pdfColumnFont1;
                                        //if v>400 check upper upper, lower lower
                                        if (Convert.ToInt32(myDataset.Tables[0].Rows[intIndex]["Version"].ToString()) > 400)
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString())
                                                || Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()))
                                            {
                                                chunkSensor.Font = pdfColumnFont1;
                                                chunkSensor.SetUnderline(0.5f, -1.5f);
                                            }

                                        tableSensorTemp.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tableSensorTemp.AddCell(new Phrase(chunkSensor));

                                        FinalIntIndex++;
                                    }
                                }
                                if (FinalIntIndex < tableSensorTemp.NumberOfColumns)
                                {
                                    for (int i = FinalIntIndex; i < tableSensorTemp.NumberOfColumns; i++)
                                    {
                                        cellTemp = new PdfPCell();
                                        cellTemp.Phrase = new Phrase(String.Empty, pdfColumnFont0);
                                        cellTemp.FixedHeight = 15f;
                                        cellTemp.Border = 0;
                                        tableSensorTemp.AddCell(cellTemp);
                                    }
                                }
                            }
                            // A five-column humidity table replaces the 11-column one.
                            tableSensorRh = new PdfPTable(5);
                            tableSensorRh.DefaultCell.Border = 0;
                            tableSensorRh.WidthPercentage = 100;
                            tableSensorRh.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) }); //table with maximum width for report

                            // A separate pass over all rows, so humidity ends with as many entries
                            // as temperature.
                            for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                            {
                                FinalIntIndex = 0;
                                cellRH = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SetRH"].ToString()).ToString("0.0"), pdfColumnFont0));
                                cellRH.FixedHeight = 15f;
                                cellRH.Border = 0;
                                cellRH.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorRh.AddCell(cellRH);
                                FinalIntIndex++;

                                // Only even columns, checked against the limits with suffix 2.
                                for (int intColumnRH = 1; intColumnRH <= intParameterNo; intColumnRH++)
                                {
                                    // Even sensor columns go to humidity.
                                    if (intColumnRH % 2 == 0)
                                    {
                                        Chunk chunkSensor = new Chunk(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString());
                                        if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()))
                                            chunkSensor.Font = pdfColumnFont0;
                                        else
                                            chunkSensor.Font = pdfColumnFont1;
                                        //if v>400 check upper upper, lower lower
                                        if (Convert.ToInt32(myDataset.Tables[0].Rows[intIndex]["Version"].ToString()) > 400)
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString())
                                                || Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()))
                                            {
                                                chunkSensor.Font = pdfColumnFont1;
                                                chunkSensor.SetUnderline(0.5f, -1.5f);
                                            }
                                        tableSensorRh.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tableSensorRh.AddCell(new Phrase(chunkSensor));
                                        FinalIntIndex++;
                                    }
                                }
                                if (FinalIntIndex < tableSensorRh.NumberOfColumns)
                                {
                                    for (int i = FinalIntIndex; i < tableSensorRh.NumberOfColumns; i++)
                                    {
                                        cellRH = new PdfPCell();
                                        cellRH.Phrase = new Phrase(String.Empty, pdfColumnFont0);
                                        cellRH.FixedHeight = 15f;
                                        cellRH.Border = 0;
                                        tableSensorRh.AddCell(cellRH);
                                    }
                                }
                            }
                            // Four equal CO2 columns with the same blank fallbacks as the "0" and
                            // "1" CO branches.
                            tableSensorCO2 = new PdfPTable(4);
                            tableSensorCO2.DefaultCell.Border = 0;
                            tableSensorCO2.WidthPercentage = 100;
                            tableSensorCO2.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc) }); //table with maximum width for report

                            cellSersorCO2 = new PdfPCell();
                            // Four cells per log entry, one row each.
                            for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                            {
                                try
                                {
                                    cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue9"].ToString()).ToString("0.0"), pdfColumnFont0));
                                }
                                catch (Exception)
                                {
                                    cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }

                                cellSersorCO2.FixedHeight = 15f;
                                cellSersorCO2.Border = 0;
                                cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorCO2.AddCell(cellSersorCO2);

                                try
                                {
                                    cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue10"].ToString()).ToString("0.0"), pdfColumnFont0));
                                }
                                catch (Exception)
                                {
                                    cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }
                                cellSersorCO2.FixedHeight = 15f;
                                cellSersorCO2.Border = 0;
                                cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorCO2.AddCell(cellSersorCO2);

                                try
                                {
                                    // Values 19 and 20 are shown only when intCO2HidePanel is 1.
                                    if (intCO2HidePanel == 1)
                                    {
                                        cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue19"].ToString()).ToString("0.0"), pdfColumnFont0));
                                    }
                                    else
                                        cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }
                                catch (Exception)
                                {
                                    cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }
                                cellSersorCO2.FixedHeight = 15f;
                                cellSersorCO2.Border = 0;
                                cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorCO2.AddCell(cellSersorCO2);
                                try
                                {
                                    if (intCO2HidePanel == 1)
                                    {
                                        cellSersorCO2 = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue20"].ToString()).ToString("0.0"), pdfColumnFont0));
                                    }
                                    else
                                        cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }
                                catch (Exception)
                                {
                                    cellSersorCO2 = new PdfPCell(new Phrase(String.Empty, pdfColumnFont0));
                                }
                                cellSersorCO2.FixedHeight = 15f;
                                cellSersorCO2.Border = 0;
                                cellSersorCO2.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorCO2.AddCell(cellSersorCO2);

                                //Finish CO2
                            }
                            ////Add time,temp,rh,co2 to os
                            PdfPTable tableFinalNew = new PdfPTable(4);
                            // Time, temperature, humidity, CO2, with shares of 18, 28, 28 and 24.
                            tableFinalNew.DefaultCell.Border = 0;
                            tableFinalNew.WidthPercentage = 100;
                            tableFinalNew.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc) });

                            PdfPCell cellNew_1 = new PdfPCell();
                            PdfPCell cellNew_2 = new PdfPCell();
                            PdfPCell cellNew_3 = new PdfPCell();
                            PdfPCell cellNew_4 = new PdfPCell();

                            cellNew_1.AddElement(tableTime);//Left
                            cellNew_1.Border = 0;
                            tableFinalNew.AddCell(cellNew_1);

                            cellNew_2.AddElement(tableSensorTemp);//Middle_1
                            cellNew_2.Border = 0;
                            tableFinalNew.AddCell(cellNew_2);

                            cellNew_3.AddElement(tableSensorRh);//Middle_2
                            cellNew_3.Border = 0;
                            tableFinalNew.AddCell(cellNew_3);

                            cellNew_4.AddElement(tableSensorCO2);//Right
                            cellNew_4.Border = 0;
                            tableFinalNew.AddCell(cellNew_4);

                            Paragraph paraTableNew = new Paragraph();
                            paraTableNew.Add(tableFinalNew);
                            // The CO layout for "2" is added in this one call.
                            pdfDoc.Add(paraTableNew);
                        }
                        else
                        {
                            // "2" on a non-CO type: both tables are filled in the 11-column form.
                            for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                            {
                                // A non-CO type with any value other than "0" or "1": both
                                // 11-column tables get data.
                                FinalIntIndex = 0;
                                cellTemp = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SetTemp"].ToString()).ToString("0.0"), pdfColumnFont0));
                                cellTemp.FixedHeight = 15f;
                                cellTemp.Border = 0;
                                cellTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                //add cell to table
                                tableSensorTemp.AddCell(cellTemp);
                                FinalIntIndex++;

                                // Odd columns go to temperature, checked against the limits with
                                // suffix 1.
                                for (int intColumnT = 1; intColumnT <= intParameterNo; intColumnT++)
                                {
                                    if (intColumnT % 2 != 0)
                                    {
                                        Chunk chunkSensor = new Chunk(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString());
                                        if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()))
                                            chunkSensor.Font = pdfColumnFont0;
                                        else
                                            chunkSensor.Font = pdfColumnFont1;
                                        //if v>400 check upper upper, lower lower
                                        if (Convert.ToInt32(myDataset.Tables[0].Rows[intIndex]["Version"].ToString()) > 400)
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString())
                                                || Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnT.ToString()].ToString()))
                                            {
                                                chunkSensor.Font = pdfColumnFont1;
                                                chunkSensor.SetUnderline(0.5f, -1.5f);
                                            }

                                        tableSensorTemp.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tableSensorTemp.AddCell(new Phrase(chunkSensor));

                                        FinalIntIndex++;
                                    }
                                }
                                if (FinalIntIndex < tableSensorTemp.NumberOfColumns)
                                {
                                    for (int i = FinalIntIndex; i < tableSensorTemp.NumberOfColumns; i++)
                                    {
                                        cellTemp = new PdfPCell();
                                        cellTemp.Phrase = new Phrase(String.Empty, pdfColumnFont0);
                                        cellTemp.FixedHeight = 15f;
                                        cellTemp.Border = 0;
                                        tableSensorTemp.AddCell(cellTemp);
                                    }
                                }
                            }
                            // A second pass over the rows for humidity. Both passes cover every
                            // row, so the tables end with equal entry counts.
                            for (int intIndex = 0; intIndex < myDataset.Tables[0].Rows.Count; intIndex++)
                            {
                                FinalIntIndex = 0;
                                // No alignment is set on the humidity set point here either.
                                cellRH = new PdfPCell(new Phrase(Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SetRH"].ToString()).ToString("0.0"), pdfColumnFont0));
                                cellRH.FixedHeight = 15f;
                                cellRH.Border = 0;
                                //add cell to table
                                tableSensorRh.AddCell(cellRH);
                                FinalIntIndex++;

                                // Only even columns, checked against the limits with suffix 2.
                                for (int intColumnRH = 1; intColumnRH <= intParameterNo; intColumnRH++)
                                {
                                    if (intColumnRH % 2 == 0)
                                    {
                                        Chunk chunkSensor = new Chunk(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString());
                                        if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()))
                                            chunkSensor.Font = pdfColumnFont0;
                                        else
                                            chunkSensor.Font = pdfColumnFont1;
                                        //if v>400 check upper upper, lower lower
                                        if (Convert.ToInt32(myDataset.Tables[0].Rows[intIndex]["Version"].ToString()) > 400)
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString())
                                                || Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[intIndex]["SensorValue" + intColumnRH.ToString()].ToString()))
                                            {
                                                chunkSensor.Font = pdfColumnFont1;
                                                chunkSensor.SetUnderline(0.5f, -1.5f);
                                            }

                                        tableSensorRh.DefaultCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                                        tableSensorRh.AddCell(new Phrase(chunkSensor));
                                        FinalIntIndex++;
                                    }
                                }
                                // Pads the humidity row to 11 cells.
                                if (FinalIntIndex < tableSensorRh.NumberOfColumns)
                                {
                                    for (int i = FinalIntIndex; i < tableSensorRh.NumberOfColumns; i++)
                                    {
                                        cellRH = new PdfPCell();
                                        cellRH.Phrase = new Phrase(String.Empty, pdfColumnFont0);
                                        cellRH.FixedHeight = 15f;
                                        cellRH.Border = 0;
                                        tableSensorRh.AddCell(cellRH);
                                    }
                                }
                            }
                            // Three outer columns for time, temperature and humidity.
                            PdfPTable tableNew = new PdfPTable(3);
                            tableNew.DefaultCell.Border = 0;
                            tableNew.WidthPercentage = 100;
                            // Shares of 18, 41 and 41: time, temperature and humidity.
                            tableNew.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(41, pdfDoc), getCellWidth(41, pdfDoc) });//total width for table
                            PdfPCell cellNew_1 = new PdfPCell();
                            PdfPCell cellNew_2 = new PdfPCell();
                            PdfPCell cellNew_3 = new PdfPCell();

                            cellNew_1.AddElement(tableTime);//Left
                            cellNew_1.Border = 0;
                            tableNew.AddCell(cellNew_1);

                            cellNew_2.AddElement(tableSensorTemp);//Middle
                            cellNew_2.Border = 0;
                            tableNew.AddCell(cellNew_2);

                            cellNew_3.AddElement(tableSensorRh);//Right
                            cellNew_3.Border = 0;
                            tableNew.AddCell(cellNew_3);

                            Paragraph paraTableNew = new Paragraph();
                            paraTableNew.Add(tableNew);
                            // This is the last layout branch; after it the finally block runs.
                            pdfDoc.Add(paraTableNew);
                        }
                    }
                    }
                }
                #endregion
            }
            catch (Exception ex)
            {
                // Exceptions from any branch are passed on to the caller, which gets no partial
                // table for this part.
                throw ex;
            }
            finally
            {
                // Runs on success and on failure. It forces a full blocking collection after every
                // report, which adds time to each request.
                GC.Collect(4, GCCollectionMode.Forced);
            }
            #endregion

        }
        #endregion
    }
}
