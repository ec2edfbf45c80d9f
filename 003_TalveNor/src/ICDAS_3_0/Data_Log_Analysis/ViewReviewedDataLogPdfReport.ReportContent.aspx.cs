/*
 * Builds the body of the reviewed data-log PDF. It starts a new page, turns each row of the first
 * DataSet table into one row in several narrow PdfPTables, nests those tables as cells of one
 * outer table, wraps the outer table in a Paragraph and adds it to the document. The left table
 * always holds the reading number, date and time. Which other tables are filled, and in what
 * order, depends on the first row's Equipment Type and on the session value VRDLParameterType.
 * Equipment Type is tested in the order DC, PS, SH, then the remaining CI/TC/VO/LO codes; codes
 * outside that group are split by parameter type and by whether they contain CO. Sensor values are
 * compared with limit columns stored in each row, and the method also reads the class members
 * bfFonts, pdfTableFont, intCO2HidePanel and getCellWidth. Apart from a few guarded lookups, any
 * exception escapes to the caller, and a forced garbage collection runs on the way out.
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
using System.Web.UI.DataVisualization.Charting;
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewReviewedDataLogPdfReport : System.Web.UI.Page
    {

        /// <summary>
        /// Renders the reviewed log rows of the first DataSet table onto a new PDF page. Every
        /// reading row is split across side-by-side sub-tables: a number/date/time table on the
        /// left, then set-point and sensor tables chosen by the first row's "Equipment Type" and
        /// the session value VRDLParameterType. The sub-tables only stay lined up row for row
        /// because each one gets exactly one table row per reading, all with a 15-point fixed
        /// height.
        /// </summary>
        private void ReportContent(Document pdfDoc, DataSet myDataset)
        {
            // Normal text for every value cell. Its size comes from pdfTableFont, so all columns
            // share one row height.
            Font BaseFont = new Font(bfFonts, pdfTableFont, Font.NORMAL, Color.BLACK);
            Font someFont = new Font(bfFonts, 15, Font.NORMAL, Color.BLACK);
            Font normalFont = new Font(bfFonts, 12, Font.NORMAL, Color.BLACK);
            Font underline = new Font(bfFonts, 12, Font.UNDERLINE, Color.BLACK);
            // Bold version of BaseFont. It marks values outside their lower/upper limits and is
            // also used for underlined critical values.
            Font unds = new Font(bfFonts, pdfTableFont, Font.BOLD, Color.BLACK);

            string duration = String.Empty;
            // Holds the sensor count for the whole report and is read once from the first row.
            // Every sensor loop below runs i from 1 to this value inclusive and looks up
            // SensorValue{i} by name. Each row therefore needs every such column up to that
            // number, or the DataRow indexer throws and the report stops.
            int totalSensor = 0;

            // The value goes through ToString before Convert.ToInt32, so it must be a whole number
            // in text form. "6" gives 6, while "6.0" or an empty value throws and the catch below
            // sets the count to 0.
            try
            {
                // ParameterNo from the first row sets how many SensorValueN columns each row is
                // read for. With SensorValue1..N, odd N go to the temperature side and even N to
                // the humidity side in most layouts.
                totalSensor = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            }
            catch (Exception ex)
            {
                // A missing table, an empty result or a non-numeric ParameterNo all leave
                // totalSensor at 0. The sensor loops then add nothing, and each row holds only its
                // set point plus blank padding.
                totalSensor = 0;
            }

            // The report body always starts on a fresh page, even when there are no rows.
            pdfDoc.NewPage();
            try
            {
                // Each layout branch below builds its tables in memory and calls pdfDoc.Add only
                // as its last step. If any row fails to parse, nothing from this method reaches
                // the document except the page break made above.
                try
                {
                #region first cell
                //first cell
                PdfPTable logDatetime = new PdfPTable(3);
                // WidthPercentage 100 stretches the table to the page text width. The widths
                // passed to SetTotalWidth then act as relative proportions: 5:8:5 gives the date
                // column 8/18 of the space.
                logDatetime.WidthPercentage = 100;
                // This table is later placed inside the first cell of an outer table, so its 100
                // percent width is the width of that cell, which gets 18 parts of the outer table.
                // The 5:8:5 split then divides that narrower space, not the full page width.
                logDatetime.SetTotalWidth(new float[] { getCellWidth(5, pdfDoc), getCellWidth(8, pdfDoc), getCellWidth(5, pdfDoc) });
                PdfPCell dayCell = null;

                // With no rows, one blank row of three cells is added so the table still has a
                // complete row to lay out. PdfPTable only renders completed rows.
                if (myDataset.Tables[0].Rows.Count == 0)
                {
                    for (int i = 0; i < logDatetime.NumberOfColumns; i++)
                    {
                        dayCell = new PdfPCell(new Phrase("", BaseFont));
                        dayCell.FixedHeight = 15f;
                        dayCell.Border = 0;
                        dayCell.HorizontalAlignment = 1;
                        logDatetime.AddCell(dayCell);
                    }
                }
                else
                {
                    // One row per reading: a 1-based running number, the date as dd-MM-yyyy and
                    // the 24-hour time as HH:mm. For example, the third row logged at 14:05 on 2
                    // March shows "3", "02-03-..." and "14:05".
                    for (int i = 0; i < myDataset.Tables[0].Rows.Count; i++)
                    {
                        // The running number comes from the DataRow index, not from any column.
                        // Numbering therefore follows the order in which rows arrive in the
                        // DataTable; if the rows are not sorted by LogDateTime, the numbers and
                        // the times will not rise together.
                        dayCell = new PdfPCell(new Phrase((i + 1).ToString(), BaseFont));
                        dayCell.FixedHeight = 15f;
                        dayCell.Border = 0;
                        // Only this number cell is centred. The date and time cells below set no
                        // alignment and keep the cell default.
                        dayCell.HorizontalAlignment = 1;
                        logDatetime.AddCell(dayCell);

                        // Convert.ToDateTime throws on DBNull or on unparseable text. Every row
                        // therefore needs a LogDateTime value.
                        dayCell = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[0].Rows[i]["LogDateTime"]).ToString("dd-MM-yyyy"), BaseFont));
                        // Without a HorizontalAlignment setting, the date uses the PdfPCell
                        // default of left alignment, so dates line up on one edge of their column
                        // while the numbers beside them are centred.
                        dayCell.FixedHeight = 15f;
                        dayCell.Border = 0;
                        logDatetime.AddCell(dayCell);

                        // LogDateTime is converted a second time for the time text. HH is the
                        // 24-hour hour and mm the minutes, so 9:07 in the evening prints as
                        // "21:07". Seconds are dropped, so two readings in the same minute show
                        // the same time.
                        dayCell = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[0].Rows[i]["LogDateTime"]).ToString("HH:mm"), BaseFont));
                        dayCell.FixedHeight = 15f;
                        dayCell.Border = 0;
                        logDatetime.AddCell(dayCell);
                    }
                }
                #endregion;

                #region second cell
                // Eleven columns: one set point plus up to ten sensor values. The last column is
                // slightly wider (6 against 5).
                PdfPTable SensorValue = new PdfPTable(11);
                // DefaultCell settings reach only cells added through AddCell(Phrase). The
                // hand-built PdfPCell objects below set Border = 0 themselves, so both kinds of
                // cell come out without ruled lines.
                SensorValue.DefaultCell.Border = 0;
                SensorValue.WidthPercentage = 100;
                // The eleven proportions add to 56 parts, so each of the first ten columns gets
                // 5/56 of the block width and the last gets 6/56. The block itself sits in an
                // outer cell of 40 or 41 parts, so these columns are narrow and suit short numeric
                // text.
                SensorValue.SetTotalWidth(new float[] { getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(6, pdfDoc) });

                // Same eleven-column shape as SensorValue, so the temperature and humidity blocks
                // line up when both are shown.
                PdfPTable SensorHumValue = new PdfPTable(11);
                SensorHumValue.DefaultCell.Border = 0;
                SensorHumValue.WidthPercentage = 100;
                SensorHumValue.SetTotalWidth(new float[] { getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(6, pdfDoc) });

                // Placeholder only. Each branch that uses sensorTemp rebuilds it with its own
                // widths before filling it.
                PdfPTable sensorTemp = new PdfPTable(4);
                // sensorTempCell and sensorHumCell are reused as scratch variables in every
                // branch. AddCell is always called before the variable is reassigned, so each cell
                // added to a table is its own object and later reassignments do not change cells
                // already added.
                PdfPCell sensorTempCell = null;
                PdfPCell sensorHumCell = null;
                // Counts the cells added to the current table row. It is reset per reading so the
                // padding loop knows how many blanks complete that row.
                int count = 0;

                // This test is the same one used for the date table. The date table and the sensor
                // tables therefore always take the same side of the empty/non-empty split for a
                // given dataset.
                if (myDataset.Tables[0].Rows.Count == 0)
                {
                    // Each pass adds one blank cell to both SensorValue and SensorHumValue. Eleven
                    // passes give each table exactly one complete blank row.
                    for (int j = 0; j < SensorValue.NumberOfColumns; j++)
                    {
                        sensorHumCell = new PdfPCell(new Phrase("", BaseFont));
                        sensorHumCell.FixedHeight = 15f;
                        sensorHumCell.Border = 0;
                        sensorHumCell.HorizontalAlignment = 1;
                        SensorValue.AddCell(sensorHumCell);
                        sensorTempCell = new PdfPCell(new Phrase("", BaseFont));
                        sensorTempCell.FixedHeight = 15f;
                        sensorTempCell.Border = 0;
                        sensorTempCell.HorizontalAlignment = 1;
                        SensorHumValue.AddCell(sensorTempCell);
                    }
                }
                else
                {
                    // Only the first row's "Equipment Type" decides the layout for the whole
                    // report. Every row is assumed to share it. Matching is by substring, so
                    // longer codes that contain one of these pairs also take this path.
                    if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CI") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PS") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("TC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("SH") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("VO") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("LO"))
                    {
                        // DC is tested first. Because the checks use Contains, the order of these
                        // tests decides which layout a code carrying several of the pairs gets.
                        if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                        {
                            // "0" and "2" fill the temperature block (SetTemp plus odd-numbered
                            // sensors). "1" and "2" fill the humidity block (SetRH plus
                            // even-numbered sensors). Session["VRDLParameterType"] must be set, or
                            // ToString throws.
                            if (Session["VRDLParameterType"].ToString() == "0" || Session["VRDLParameterType"].ToString() == "2")
                            {
                                // j walks the readings in DataTable order, the same order the date
                                // table used. Row j of this block therefore sits beside reading
                                // number j + 1 on the left.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    // Each reading starts a new table row: the set point is cell
                                    // 1, then the odd sensors follow.
                                    count = 0;
                                    // SetTemp is shown with one decimal. For example, 37 becomes
                                    // "37.0". The value goes through ToString first, so DBNull
                                    // becomes "" and Convert.ToDecimal throws.
                                    sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0")), BaseFont));
                                    // SetTemp is always printed in BaseFont with no limit check.
                                    // Only the sensor values after it are compared with the
                                    // lower/upper limits.
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    SensorValue.AddCell(sensorTempCell);
                                    // After the set point the count is 1, and every odd sensor
                                    // adds one more. With totalSensor = 7, sensors 1, 3, 5 and 7
                                    // bring the count to 5, leaving six blanks to pad.
                                    count = count + 1;

                                    // Even values of i add nothing here. They are read by the
                                    // humidity loop below when the parameter type asks for it, so
                                    // with type "2" each sensor column is read by exactly one of
                                    // the two loops.
                                    for (int i = 1; i <= totalSensor; i++)
                                    {
                                        // Odd sensor numbers (1, 3, 5, ...) are temperature
                                        // readings and are checked against
                                        // SensorLowerValue1/SensorUpperValue1.
                                        if (i % 2 != 0)
                                        {
                                            // The sensor value is printed exactly as stored; it is
                                            // not reformatted the way set points are.
                                            Chunk detail = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                            // The limits are inclusive. A value equal to the lower
                                            // or upper limit stays in normal type; anything else
                                            // is printed bold. For example, with limits 36.5-37.5,
                                            // a reading of 37.5 is normal and 37.6 is bold.
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue1"]) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue1"]) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                detail.Font = BaseFont;
                                            else
                                                detail.Font = unds;
                                            // Only rows whose Version parses above 400 get the
                                            // second, critical-limit check. Version must be an
                                            // integer string on every row or Convert.ToInt32
                                            // throws.
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                            {
                                                // When this LowerLower/UpperUpper condition holds,
                                                // the value keeps the bold font and also gets an
                                                // underline.
                                                if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) || Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                {
                                                    // The lower-lower test uses > and the upper-upper
                                                    // test uses <, so a value exactly on a critical
                                                    // limit is not underlined. For example, with
                                                    // SensorLowerLowerValue1 = 35 and
                                                    // SensorUpperUpperValue1 = 39, a reading of 39 is
                                                    // not underlined but 39.1 is. Because this
                                                    // assignment replaces the choice made above, a value
                                                    // outside the critical pair prints bold here even if
                                                    // it passed the lower/upper test.
                                                    detail.Font = unds;
                                                    // The underline is 0.5 points thick and drawn 1.5
                                                    // points below the baseline.
                                                    detail.SetUnderline(0.5F, -1.5F);
                                                }
                                            }
                                            // AddCell(Phrase) builds the cell from DefaultCell, so
                                            // centring has to be set on DefaultCell before the
                                            // add. The Border = 0 set earlier on DefaultCell
                                            // applies the same way.
                                            SensorValue.DefaultCell.HorizontalAlignment = 1;
                                            // Cells built through the Phrase overload copy
                                            // DefaultCell, and no FixedHeight is set on
                                            // DefaultCell. Their height is therefore measured from
                                            // their text and padding rather than fixed at 15
                                            // points like the hand-built cells in the same row,
                                            // and the row takes the tallest of its cells.
                                            SensorValue.AddCell(new Phrase(detail));
                                            // count tracks the cells actually added to this table
                                            // row, not loop passes. Even values of i leave it
                                            // unchanged, which lets the padding below close the
                                            // row correctly.
                                            count = count + 1;
                                        }
                                    }

                                    // The row is filled with blanks up to eleven cells. Without
                                    // this, the next reading's set point would land in this row
                                    // and every later row would shift. For example, with
                                    // totalSensor = 10 there are 1 + 5 = 6 cells, so 5 blanks are
                                    // added.
                                    if (count < SensorValue.NumberOfColumns)
                                    {
                                        // Starting at count adds exactly 11 minus count blank
                                        // cells. With totalSensor = 3 the row holds the set point
                                        // and sensors 1 and 3, so count is 3, i runs from 3 to 10,
                                        // and eight blanks are added.
                                        for (int i = count; i < SensorValue.NumberOfColumns; i++)
                                        {
                                            sensorTempCell = new PdfPCell();
                                            // An empty Phrase in BaseFont, rather than a cell with
                                            // no content, gives the blank the same font as its
                                            // neighbours in the row.
                                            sensorTempCell.Phrase = new Phrase(String.Empty, BaseFont);
                                            sensorTempCell.FixedHeight = 15f;
                                            sensorTempCell.Border = 0;
                                            SensorValue.AddCell(sensorTempCell);
                                        }
                                    }
                                }
                            }
                            // This is a separate if rather than an else-if, so a type of "2"
                            // passes both tests and one call fills both blocks. "0" fills only the
                            // temperature block and "1" only the humidity block.
                            if (Session["VRDLParameterType"].ToString() == "1" || Session["VRDLParameterType"].ToString() == "2")
                            {
                                // The humidity pass walks the readings again from the first one.
                                // For type "2" both blocks therefore get one row per reading, in
                                // the same order as the date table.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    // count is the same variable the temperature loop used.
                                    // Resetting it at the start of each reading keeps the humidity
                                    // padding independent of whatever that loop left in it.
                                    count = 0;
                                    // SetRH opens each humidity row, formatted with one decimal
                                    // like SetTemp.
                                    sensorHumCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetRH"].ToString()).ToString("0.0")), BaseFont));
                                    // SetRH, like SetTemp, is printed in BaseFont with no limit
                                    // check. Only the even sensors after it are judged.
                                    sensorHumCell.FixedHeight = 15f;
                                    sensorHumCell.Border = 0;
                                    sensorHumCell.HorizontalAlignment = 1;
                                    SensorHumValue.AddCell(sensorHumCell);
                                    count = count + 1;

                                    // With totalSensor = 10, the even sensors 2, 4, 6, 8 and 10
                                    // give five values after SetRH, so count reaches 6 and five
                                    // blanks close the row. totalSensor = 5 reads only sensors 2
                                    // and 4, giving count 3 and eight blanks.
                                    for (int i = 1; i <= totalSensor; i++)
                                    {
                                        // Even sensor numbers (2, 4, 6, ...) are humidity
                                        // readings, checked against the limit set numbered 2.
                                        if (i % 2 == 0)
                                        {
                                            Chunk detail = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                            // Humidity uses limit set 2 with the same inclusive
                                            // bounds as the temperature side. With
                                            // SensorLowerValue2 = 45 and SensorUpperValue2 = 55,
                                            // readings of 45 and 55 print normally and 55.1 prints
                                            // bold. Every operand goes through ToString and
                                            // Convert.ToDecimal(string), so the text must parse
                                            // under the current thread culture.
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                detail.Font = BaseFont;
                                            else
                                                detail.Font = unds;

                                            // Version is parsed again for every even sensor of
                                            // every row. A row with Version "400" skips the
                                            // critical test, while "401" runs it.
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                            {
                                                // The humidity critical test uses limit set 2 with
                                                // strict comparisons. With SensorLowerLowerValue2 =
                                                // 40, a reading of 39.9 is bold and underlined,
                                                // while a reading of exactly 40 is not underlined.
                                                if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) || Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                {
                                                    detail.Font = unds;
                                                    detail.SetUnderline(0.5F, -1.5F);
                                                }
                                            }
                                            SensorHumValue.DefaultCell.HorizontalAlignment = 1;
                                            SensorHumValue.AddCell(new Phrase(detail));
                                            count = count + 1;
                                        }
                                    }

                                    // Pads the humidity row to eleven cells so the next reading
                                    // starts a fresh row.
                                    if (count < SensorHumValue.NumberOfColumns)
                                    {
                                        // With totalSensor = 4, sensors 2 and 4 bring count to 3,
                                        // so i runs from 3 to 10 and eight blanks are added. With
                                        // totalSensor = 20 the ten even sensors fill the row and
                                        // no blank is needed.
                                        for (int i = count; i < SensorHumValue.NumberOfColumns; i++)
                                        {
                                            sensorHumCell = new PdfPCell();
                                            sensorHumCell.Phrase = new Phrase(String.Empty, BaseFont);
                                            sensorHumCell.FixedHeight = 15f;
                                            sensorHumCell.Border = 0;
                                            SensorHumValue.AddCell(sensorHumCell);
                                        }
                                    }
                                }
                            }
                            // The DC layout has three columns in the proportions 18:41:41: log
                            // time, then the two sensor blocks.
                            PdfPTable tableAll = new PdfPTable(3);
                            // The border setting on DefaultCell covers only Phrase-based cells.
                            // The three cells added below are PdfPCell objects that each set
                            // Border = 0 themselves.
                            tableAll.DefaultCell.Border = 0;
                            tableAll.WidthPercentage = 100;
                            // Each of these cells receives a whole PdfPTable through AddElement,
                            // which puts the cell in composite mode. The nested table is laid out
                            // inside the cell and takes the cell's width as its 100 percent.
                            PdfPCell logDatetimeCell = new PdfPCell();
                            PdfPCell sensorTempHumCell = new PdfPCell();
                            PdfPCell sensorCell = new PdfPCell();
                            // The proportions add to 100 parts. The date block therefore takes 18
                            // percent of the outer width and each sensor block 41 percent.
                            tableAll.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(41, pdfDoc), getCellWidth(41, pdfDoc) });
                            logDatetimeCell.AddElement(logDatetime);
                            logDatetimeCell.Border = 0;
                            // The date cell is always the first cell of the outer row. The two
                            // sensor cells are added below only for the types "0", "1" and "2".
                            tableAll.AddCell(logDatetimeCell);
                            // For "0" and "2" the temperature block comes first. For "0" the
                            // humidity table was never filled, so that column stays empty.
                            if (Session["VRDLParameterType"].ToString() == "0" || Session["VRDLParameterType"].ToString() == "2")
                            {
                                sensorTempHumCell.AddElement(SensorValue);
                                sensorTempHumCell.Border = 0;
                                tableAll.AddCell(sensorTempHumCell);
                                sensorCell.AddElement(SensorHumValue);
                                sensorCell.Border = 0;
                                tableAll.AddCell(sensorCell);
                            }
                            else if (Session["VRDLParameterType"].ToString() == "1")
                            {
                                // For "1", the filled humidity table takes the first sensor column
                                // next to the dates. The temperature table received no rows in
                                // this branch, so the second column shows nothing.
                                sensorTempHumCell.AddElement(SensorHumValue);
                                sensorTempHumCell.Border = 0;
                                tableAll.AddCell(sensorTempHumCell);
                                sensorCell.AddElement(SensorValue);
                                sensorCell.Border = 0;
                                tableAll.AddCell(sensorCell);
                            }

                            // The outer table is wrapped in a Paragraph before being added to the
                            // document.
                            Paragraph p = new Paragraph();
                            p.Add(tableAll);
                            // This single Add is the only point where the DC layout reaches the
                            // document. Everything before it only builds tables in memory.
                            pdfDoc.Add(p);
                        }
                        else if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PS"))
                        {
                            // Four equal columns for the extra values SensorValue9, 10, 19 and 20
                            // of each reading.
                            sensorTemp = new PdfPTable(4);
                            // sensorTemp was created above only as a placeholder. This fresh table
                            // has four 25-part columns, so each extra value gets a quarter of its
                            // outer cell.
                            sensorTemp.DefaultCell.Border = 0;
                            sensorTemp.WidthPercentage = 100;
                            sensorTemp.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc) });
                            PdfPCell sensorTempVal = new PdfPCell();

                            // Five columns: the set point plus up to four sensor values per
                            // reading.
                            PdfPTable sensorHum = new PdfPTable(5);
                            // In this branch sensorHum receives SetTemp and the temperature
                            // readings. sensorTemp1 below receives SetRH and the humidity
                            // readings.
                            sensorHum.DefaultCell.Border = 0;
                            sensorHum.WidthPercentage = 100;
                            // Five 20-part columns hold the set point and at most four values. A
                            // fifth value would run into the next table row.
                            sensorHum.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });

                            PdfPTable sensorTemp1 = new PdfPTable(5);
                            sensorTemp1.DefaultCell.Border = 0;
                            sensorTemp1.WidthPercentage = 100;
                            sensorTemp1.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });

                            // PS layouts fill the temperature block for "0" and "2". For "1" the
                            // block is left unfilled.
                            if (Session["VRDLParameterType"].ToString() == "0" || Session["VRDLParameterType"].ToString() == "2")
                            {
                                // An exact "PS" code (not just one containing PS) prints every
                                // sensor 1..totalSensor in one row, all judged against limit set
                                // 1.
                                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "PS")
                                {
                                    // With totalSensor = 4, each reading fills exactly five cells
                                    // (the set point plus sensors 1 to 4) and needs no padding.
                                    // With totalSensor = 3, one blank is added.
                                    for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                    {
                                        count = 0;
                                        sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0")), BaseFont));
                                        sensorTempCell.FixedHeight = 15f;
                                        sensorTempCell.Border = 0;
                                        sensorTempCell.HorizontalAlignment = 1;
                                        sensorHum.AddCell(sensorTempCell);
                                        count = count + 1;

                                        // Unlike the other loops there is no odd/even filter. With
                                        // more than four sensors a reading spills past five cells
                                        // and wraps into the next table row, out of step with the
                                        // date column.
                                        for (int i = 1; i <= totalSensor; i++)
                                        {
                                            Chunk detail = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                            // Every sensor here, odd or even, is compared with
                                            // SensorLowerValue1 and SensorUpperValue1. In this
                                            // layout sensor 2 is judged by the same limits as
                                            // sensor 1.
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                detail.Font = BaseFont;
                                            else
                                                detail.Font = unds;

                                            // Only Version values above 400 add the critical
                                            // underline. The critical pair is again limit set 1
                                            // for every sensor.
                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                            {
                                                if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) || Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                {
                                                    detail.Font = unds;
                                                    detail.SetUnderline(0.5F, -1.5F);
                                                }
                                            }
                                            sensorHum.DefaultCell.HorizontalAlignment = 1;
                                            sensorHum.AddCell(new Phrase(detail));
                                            count = count + 1;
                                        }
                                        // Pads up to five cells so each reading closes its own
                                        // table row.
                                        if (count < sensorHum.NumberOfColumns)
                                        {
                                            // With totalSensor = 2, count is 3 after sensors 1 and
                                            // 2, so i runs over 3 and 4 and two blanks close the
                                            // row.
                                            for (int i = count; i < sensorHum.NumberOfColumns; i++)
                                            {
                                                sensorTempCell = new PdfPCell();
                                                sensorTempCell.Phrase = new Phrase(String.Empty, BaseFont);
                                                sensorTempCell.FixedHeight = 15f;
                                                sensorTempCell.Border = 0;
                                                sensorHum.AddCell(sensorTempCell);
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    // Other PS-family codes follow the odd-sensor rule used
                                    // elsewhere: only odd-numbered sensors go in the temperature
                                    // block.
                                    for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                    {
                                        count = 0;
                                        sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0")), BaseFont));
                                        sensorTempCell.FixedHeight = 15f;
                                        sensorTempCell.Border = 0;
                                        sensorTempCell.HorizontalAlignment = 1;
                                        sensorHum.AddCell(sensorTempCell);
                                        count = count + 1;

                                        // Only odd sensors are added here. totalSensor = 8 gives
                                        // sensors 1, 3, 5 and 7, a full five-cell row with no
                                        // padding. At totalSensor = 9 the fifth odd sensor brings
                                        // the count to 6, one more than the row holds.
                                        for (int i = 1; i <= totalSensor; i++)
                                        {
                                            if (i % 2 != 0)
                                            {
                                                Chunk detail = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                                if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                    detail.Font = BaseFont;
                                                else
                                                    detail.Font = unds;

                                                if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                                {
                                                    if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) || Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                    {
                                                        detail.Font = unds;
                                                        detail.SetUnderline(0.5F, -1.5F);
                                                    }
                                                }
                                                sensorHum.DefaultCell.HorizontalAlignment = 1;
                                                sensorHum.AddCell(new Phrase(detail));
                                                count = count + 1;
                                            }
                                        }
                                        if (count < sensorHum.NumberOfColumns)
                                        {
                                            for (int i = count; i < sensorHum.NumberOfColumns; i++)
                                            {
                                                sensorTempCell = new PdfPCell();
                                                sensorTempCell.Phrase = new Phrase(String.Empty, BaseFont);
                                                sensorTempCell.FixedHeight = 15f;
                                                sensorTempCell.Border = 0;
                                                sensorHum.AddCell(sensorTempCell);
                                            }
                                        }
                                    }
                                }
                            }
                            // Every reading gets one row of four extra values. This runs for every
                            // parameter type, so the column always has one row per reading.
                            for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                            {
                                // SensorValue9 and SensorValue10 are not guarded. A missing column
                                // or non-numeric value stops the report.
                                sensorTempVal = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue9"].ToString()).ToString("0.0")), BaseFont));
                                sensorTempVal.FixedHeight = 15f;
                                sensorTempVal.Border = 0;
                                sensorTempVal.HorizontalAlignment = 1;
                                // SensorValue9 is shown to one decimal with the "0.0" format, so
                                // 12.34 prints as "12.3" and 12 as "12.0". The text passes through
                                // Convert.ToDecimal, so the current thread culture decides which
                                // decimal separator is accepted.
                                sensorTemp.AddCell(sensorTempVal);

                                sensorTempVal = new PdfPCell();
                                sensorTempVal = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue10"].ToString()).ToString("0.0")), BaseFont));
                                sensorTempVal.FixedHeight = 15f;
                                sensorTempVal.Border = 0;
                                sensorTempVal.HorizontalAlignment = 1;
                                sensorTemp.AddCell(sensorTempVal);

                                sensorTempVal = new PdfPCell();
                                try
                                {
                                    // SensorValue19 may be absent or empty. Either the missing
                                    // column or the failed decimal parse falls back to a blank
                                    // cell, so the row still gets its four cells.
                                    sensorTempVal = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue19"].ToString()).ToString("0.0")), BaseFont));
                                }
                                catch (Exception ex)
                                {
                                    // The fallback cell holds an empty Phrase in BaseFont and then
                                    // gets the same fixed height, border and centring as a filled
                                    // cell. A missing value therefore only leaves a gap in the
                                    // row.
                                    sensorTempVal = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                }
                                sensorTempVal.FixedHeight = 15f;
                                sensorTempVal.Border = 0;
                                sensorTempVal.HorizontalAlignment = 1;
                                sensorTemp.AddCell(sensorTempVal);

                                sensorTempVal = new PdfPCell();
                                try
                                {
                                    // SensorValue20 has its own try, separate from SensorValue19,
                                    // so either value can print while the other is blank.
                                    sensorTempVal = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue20"].ToString()).ToString("0.0")), BaseFont));
                                }
                                catch (Exception ex)
                                {
                                    sensorTempVal = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                }
                                sensorTempVal.FixedHeight = 15f;
                                sensorTempVal.Border = 0;
                                sensorTempVal.HorizontalAlignment = 1;
                                // Four AddCell calls per reading complete exactly one row of
                                // sensorTemp. This table therefore always has as many rows as
                                // there are readings, which keeps it level with the date table.
                                sensorTemp.AddCell(sensorTempVal);
                            }

                            // Humidity values are filled for "2" in any PS code, and for "1" only
                            // when the code contains PSH.
                            if ((myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH") && Session["VRDLParameterType"].ToString() == "1") || Session["VRDLParameterType"].ToString() == "2")
                            {
                                // The condition above is evaluated once for the whole report, not
                                // per row. For example, code "PSH" with type "1" fills these rows,
                                // while code "PS" with type "1" gets the single blank row from the
                                // else branch instead. "PSH" also contains "SH" but arrives here
                                // because PS is tested before SH.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    count = 0;
                                    sensorHumCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetRH"].ToString()).ToString("0.0")), BaseFont));
                                    sensorHumCell.FixedHeight = 15f;
                                    sensorHumCell.Border = 0;
                                    sensorHumCell.HorizontalAlignment = 1;
                                    // SetRH goes into sensorTemp1. That table ends up in the third
                                    // outer column for types "0" and "2", and in the second for
                                    // any other type.
                                    sensorTemp1.AddCell(sensorHumCell);
                                    count = count + 1;

                                    // Only even sensors are read. totalSensor = 6 gives sensors 2,
                                    // 4 and 6, so count is 4 after SetRH and one blank finishes
                                    // the five-cell row.
                                    for (int i = 1; i <= totalSensor; i++)
                                    {
                                        if (i % 2 == 0)
                                        {
                                            Chunk detail = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                detail.Font = BaseFont;
                                            else
                                                detail.Font = unds;

                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                            {
                                                if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) || Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                {
                                                    detail.Font = unds;
                                                    detail.SetUnderline(0.5F, -1.5F);
                                                }
                                            }
                                            sensorTemp1.DefaultCell.HorizontalAlignment = 1;
                                            sensorTemp1.AddCell(new Phrase(detail));
                                            count = count + 1;
                                        }
                                    }
                                    if (count < sensorTemp1.NumberOfColumns)
                                    {
                                        for (int i = count; i < sensorTemp1.NumberOfColumns; i++)
                                        {
                                            sensorHumCell = new PdfPCell();
                                            sensorHumCell.Phrase = new Phrase(String.Empty, BaseFont);
                                            sensorHumCell.FixedHeight = 15f;
                                            sensorHumCell.Border = 0;
                                            sensorTemp1.AddCell(sensorHumCell);
                                        }
                                    }
                                }
                            }
                            else
                            {
                                // Otherwise one blank row of five cells is added, so the column
                                // still renders.
                                for (int i = 0; i < sensorTemp1.NumberOfColumns; i++)
                                {
                                    // Five empty cells make exactly one row, so this column shows
                                    // a single 15-point blank line however many readings there
                                    // are.
                                    sensorHumCell = new PdfPCell(new Phrase(("" + ""), BaseFont));
                                    sensorHumCell.FixedHeight = 15f;
                                    sensorHumCell.Border = 0;
                                    sensorHumCell.HorizontalAlignment = 1;
                                    sensorTemp1.AddCell(sensorHumCell);
                                }
                            }

                            // The PS layout has four columns in the proportions 18:28:28:24: log
                            // time, the first sensor block, the second sensor block, then the
                            // extra values.
                            PdfPTable sensortempValue = new PdfPTable(4);
                            sensortempValue.DefaultCell.Border = 0;
                            sensortempValue.WidthPercentage = 100;
                            // Each of these four cells receives a nested table through AddElement.
                            // logDatetimeCell1 ends up holding the extra-value table, not the
                            // dates; the dates go into logCell.
                            PdfPCell logCell = new PdfPCell();
                            PdfPCell sensorCell = new PdfPCell();
                            PdfPCell sensorVal = new PdfPCell();
                            PdfPCell logDatetimeCell1 = new PdfPCell();

                            // The proportions add to 98 parts, not 100. The date block therefore
                            // receives 18/98 of the width, slightly more than 18 percent, and the
                            // extra-value block 24/98.
                            sensortempValue.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc) });
                            logCell.AddElement(logDatetime);
                            logCell.Border = 0;
                            sensortempValue.AddCell(logCell);
                            // For "2" and "0" the temperature block is placed before the humidity
                            // block. For "0" the humidity table holds only the single blank row
                            // added above.
                            if (Session["VRDLParameterType"].ToString() == "2")
                            {
                                sensorCell.AddElement(sensorHum);
                                sensorCell.Border = 0;
                                sensortempValue.AddCell(sensorCell);
                                sensorVal.AddElement(sensorTemp1);
                                sensorVal.Border = 0;
                                sensortempValue.AddCell(sensorVal);
                            }
                            else if (Session["VRDLParameterType"].ToString() == "0")
                            {
                                sensorCell.AddElement(sensorHum);
                                sensorCell.Border = 0;
                                sensortempValue.AddCell(sensorCell);
                                sensorVal.AddElement(sensorTemp1);
                                sensorVal.Border = 0;
                                sensortempValue.AddCell(sensorVal);
                            }
                            else
                            {
                                // For "1" the humidity block is placed first and the temperature
                                // block second.
                                sensorCell.AddElement(sensorTemp1);
                                // Any type other than "0" and "2" lands here. For a code without
                                // PSH, the humidity table holds only its blank row and the
                                // temperature table was never filled, so only the dates and the
                                // extra values show.
                                sensorCell.Border = 0;
                                sensortempValue.AddCell(sensorCell);
                                sensorVal.AddElement(sensorHum);
                                sensorVal.Border = 0;
                                sensortempValue.AddCell(sensorVal);
                            }
                            // The extra-value table always goes in the last column, whatever the
                            // parameter type.
                            logDatetimeCell1.AddElement(sensorTemp);
                            logDatetimeCell1.Border = 0;
                            sensortempValue.AddCell(logDatetimeCell1);

                            Paragraph p = new Paragraph();
                            p.Add(sensortempValue);
                            pdfDoc.Add(p);
                        }
                        else if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("SH"))
                        {
                            // The SH branch builds the same three inner tables, with the same
                            // widths, as the PS branch. Only the rows placed in them differ.
                            sensorTemp = new PdfPTable(4);
                            sensorTemp.DefaultCell.Border = 0;
                            sensorTemp.WidthPercentage = 100;
                            sensorTemp.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc) });
                            PdfPCell sensorTempVal = new PdfPCell();

                            PdfPTable sensorHum = new PdfPTable(5);
                            sensorHum.DefaultCell.Border = 0;
                            sensorHum.WidthPercentage = 100;
                            sensorHum.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });

                            PdfPTable sensorTemp1 = new PdfPTable(5);
                            sensorTemp1.DefaultCell.Border = 0;
                            sensorTemp1.WidthPercentage = 100;
                            sensorTemp1.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });

                            // SH content is built only for "0" and "2". For "1" nothing is added
                            // to the page in this branch.
                            if (Session["VRDLParameterType"].ToString() == "0" || Session["VRDLParameterType"].ToString() == "2")
                            {
                                // Like the exact "PS" code, SH puts every sensor into one
                                // five-cell row per reading and judges each against limit set 1.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    count = 0;
                                    sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0")), BaseFont));
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    sensorHum.AddCell(sensorTempCell);
                                    count = count + 1;

                                    // Every sensor from 1 to totalSensor goes into the five-column
                                    // block with no odd/even split. More than four sensors wrap
                                    // into extra rows.
                                    for (int i = 1; i <= totalSensor; i++)
                                    {
                                        Chunk detail = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                        // The sensor number does not change the limits here.
                                        // Sensor 2 is judged by SensorLowerValue1 and
                                        // SensorUpperValue1, just like sensor 1.
                                        if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                            detail.Font = BaseFont;
                                        else
                                            detail.Font = unds;
                                        if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                        {
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) || Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                            {
                                                detail.Font = unds;
                                                detail.SetUnderline(0.5F, -1.5F);
                                            }
                                        }
                                        sensorHum.DefaultCell.HorizontalAlignment = 1;
                                        sensorHum.AddCell(new Phrase(detail));
                                        count = count + 1;
                                    }
                                    // With totalSensor = 3 the row has the set point and three
                                    // values, so one blank brings it to five cells.
                                    if (count < sensorHum.NumberOfColumns)
                                    {
                                        for (int i = count; i < sensorHum.NumberOfColumns; i++)
                                        {
                                            sensorTempCell = new PdfPCell();
                                            sensorTempCell.Phrase = new Phrase(String.Empty, BaseFont);
                                            sensorTempCell.FixedHeight = 15f;
                                            sensorTempCell.Border = 0;
                                            sensorHum.AddCell(sensorTempCell);
                                        }
                                    }
                                }
                                // The second sensor column gets one blank row.
                                for (int i = 0; i < sensorTemp1.NumberOfColumns; i++)
                                {
                                    sensorHumCell = new PdfPCell(new Phrase(("" + ""), BaseFont));
                                    sensorHumCell.FixedHeight = 15f;
                                    sensorHumCell.Border = 0;
                                    sensorHumCell.HorizontalAlignment = 1;
                                    sensorTemp1.AddCell(sensorHumCell);
                                }
                                // This extras loop sits inside the "0"/"2" test. In the PS branch
                                // the extras are built for every type, but for type "1" the SH
                                // branch builds nothing at all.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    // SH extra values are shown as whole numbers ("0" format),
                                    // unlike the one-decimal format elsewhere. For example, 23.6
                                    // prints as "24".
                                    sensorHumCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue9"].ToString()).ToString("0")), BaseFont));
                                    sensorHumCell.FixedHeight = 15f;
                                    sensorHumCell.Border = 0;
                                    sensorHumCell.HorizontalAlignment = 1;
                                    sensorTemp.AddCell(sensorHumCell);

                                    sensorHumCell = new PdfPCell();
                                    // The "0" format rounds to a whole number, so 10.4 prints as
                                    // "10" and 10.6 as "11". SensorValue10 has no try here, so a
                                    // missing column or non-numeric text ends the report.
                                    sensorHumCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue10"].ToString()).ToString("0")), BaseFont));
                                    sensorHumCell.FixedHeight = 15f;
                                    sensorHumCell.Border = 0;
                                    sensorHumCell.HorizontalAlignment = 1;
                                    sensorTemp.AddCell(sensorHumCell);

                                    sensorHumCell = new PdfPCell();
                                    try
                                    {
                                        // In this branch only SensorValue19 and SensorValue20 have
                                        // a fallback. A failure in either prints a blank cell.
                                        sensorHumCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue19"].ToString()).ToString("0")), BaseFont));
                                    }
                                    catch (Exception ex)
                                    {
                                        sensorHumCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    sensorHumCell.FixedHeight = 15f;
                                    sensorHumCell.Border = 0;
                                    sensorHumCell.HorizontalAlignment = 1;
                                    sensorTemp.AddCell(sensorHumCell);

                                    sensorHumCell = new PdfPCell();
                                    try
                                    {
                                        sensorHumCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue20"].ToString()).ToString("0")), BaseFont));
                                    }
                                    catch (Exception ex)
                                    {
                                        sensorHumCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    sensorHumCell.FixedHeight = 15f;
                                    sensorHumCell.Border = 0;
                                    sensorHumCell.HorizontalAlignment = 1;
                                    sensorTemp.AddCell(sensorHumCell);
                                }

                                PdfPTable sensortempValue = new PdfPTable(4);
                                sensortempValue.DefaultCell.Border = 0;
                                sensortempValue.WidthPercentage = 100;
                                PdfPCell logCell = new PdfPCell();
                                PdfPCell sensorCell = new PdfPCell();
                                PdfPCell sensorVal = new PdfPCell();
                                PdfPCell logDatetimeCell1 = new PdfPCell();

                                // The 18:28:28:24 split is the same as in the PS layout, so SH and
                                // PS reports put their columns in the same positions.
                                sensortempValue.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc) });
                                logCell.AddElement(logDatetime);
                                logCell.Border = 0;
                                sensortempValue.AddCell(logCell);
                                sensorCell.AddElement(sensorHum);
                                sensorCell.Border = 0;
                                sensortempValue.AddCell(sensorCell);
                                sensorVal.AddElement(sensorTemp1);
                                sensorVal.Border = 0;
                                sensortempValue.AddCell(sensorVal);
                                logDatetimeCell1.AddElement(sensorTemp);
                                logDatetimeCell1.Border = 0;
                                // The extra values always take the fourth column here. This table
                                // is built only for "0" and "2", so the blocks are never reordered
                                // by type.
                                sensortempValue.AddCell(logDatetimeCell1);

                                Paragraph p = new Paragraph();
                                p.Add(sensortempValue);
                                pdfDoc.Add(p);
                            }
                        }
                        else
                        {
                            // CI, TC, VO and LO codes without DC/PS/SH all print every sensor
                            // 1..totalSensor against limit set 1 in the eleven-column block. This
                            // happens regardless of VRDLParameterType.
                            for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                            {
                                count = 0;
                                // SetTemp opens each row for every code in this group, including
                                // TC, VO and LO, whose second block shows other columns in place
                                // of SetRH.
                                sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0")), BaseFont));
                                sensorTempCell.FixedHeight = 15f;
                                sensorTempCell.Border = 0;
                                sensorTempCell.HorizontalAlignment = 1;
                                SensorValue.AddCell(sensorTempCell);
                                count = count + 1;
                                // Every sensor goes into the eleven-column block. totalSensor = 10
                                // gives the set point and ten values, exactly eleven cells and no
                                // padding; 11 or more would carry cells into the next table row.
                                for (int i = 1; i <= totalSensor; i++)
                                {
                                    Chunk detail = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                    // Limit set 1 applies to every sensor here, including even
                                    // ones that other layouts judge by limit set 2.
                                    if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                        detail.Font = BaseFont;
                                    else
                                        detail.Font = unds;

                                    if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                    {
                                        if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) || Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                        {
                                            detail.Font = unds;
                                            detail.SetUnderline(0.5F, -1.5F);
                                        }
                                    }
                                    SensorValue.DefaultCell.HorizontalAlignment = 1;
                                    SensorValue.AddCell(new Phrase(detail));
                                    count = count + 1;
                                }
                                if (count < SensorValue.NumberOfColumns)
                                {
                                    for (int i = count; i < SensorValue.NumberOfColumns; i++)
                                    {
                                        sensorTempCell = new PdfPCell();
                                        sensorTempCell.Phrase = new Phrase(String.Empty, BaseFont);
                                        sensorTempCell.FixedHeight = 15f;
                                        sensorTempCell.Border = 0;
                                        SensorValue.AddCell(sensorTempCell);
                                    }
                                }
                            }

                            // TC and LO replace the humidity block with a five-column table
                            // showing SoakTime in column 2 and ElaspsedTime in column 4, with
                            // blanks around them.
                            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("TC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("LO"))
                            {
                                // Reassigning SensorHumValue drops the eleven-column table built
                                // at the top. The outer table below uses whatever table the
                                // variable holds by then.
                                SensorHumValue = new PdfPTable(5);
                                SensorHumValue.DefaultCell.Border = 0;
                                SensorHumValue.WidthPercentage = 100;
                                // Five equal 5-part columns give each cell a fifth of the block
                                // width.
                                SensorHumValue.SetTotalWidth(new float[] { getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc), getCellWidth(5, pdfDoc) });

                                // One row of five cells per reading keeps this block in step with
                                // the date column.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    for (int i = 0; i < SensorHumValue.NumberOfColumns; i++)
                                    {
                                        if (i == 1)
                                        {
                                            // SoakTime and ElaspsedTime are printed through
                                            // ToString with no parsing. DBNull shows as an empty
                                            // cell and any stored text appears as it is, rather
                                            // than stopping the report.
                                            sensorHumCell = new PdfPCell(new Phrase((myDataset.Tables[0].Rows[j]["SoakTime"].ToString()), BaseFont));
                                            sensorHumCell.FixedHeight = 15f;
                                            sensorHumCell.Border = 0;
                                            sensorHumCell.HorizontalAlignment = 1;
                                            SensorHumValue.AddCell(sensorHumCell);
                                        }
                                        else if (i == 3)
                                        {
                                            sensorHumCell = new PdfPCell(new Phrase((myDataset.Tables[0].Rows[j]["ElaspsedTime"].ToString()), BaseFont));
                                            sensorHumCell.FixedHeight = 15f;
                                            sensorHumCell.Border = 0;
                                            sensorHumCell.HorizontalAlignment = 1;
                                            SensorHumValue.AddCell(sensorHumCell);
                                        }
                                        else
                                        {
                                            sensorHumCell = new PdfPCell(new Phrase(String.Empty, BaseFont));
                                            sensorHumCell.FixedHeight = 15f;
                                            sensorHumCell.Border = 0;
                                            sensorHumCell.HorizontalAlignment = 1;
                                            SensorHumValue.AddCell(sensorHumCell);
                                        }
                                    }
                                }
                            }
                            // VO uses its own width proportions 7:6:4:3:4. The row holds SetMMgh,
                            // ActualMMgh and SoakTime, a blank, then ElaspsedTime.
                            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("VO"))
                            {
                                // This test is separate from the TC/LO one. A code that contains
                                // VO as well as TC or LO is rebuilt a second time here, and the VO
                                // table is the one used.
                                SensorHumValue = new PdfPTable(5);
                                SensorHumValue.DefaultCell.Border = 0;
                                SensorHumValue.WidthPercentage = 100;
                                // The widths 7, 6, 4, 3 and 4 add to 24 parts, so SetMMgh gets
                                // 7/24 of the block and the blank fourth column 3/24.
                                SensorHumValue.SetTotalWidth(new float[] { getCellWidth(7, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(4, pdfDoc), getCellWidth(3, pdfDoc), getCellWidth(4, pdfDoc) });

                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    for (int i = 0; i < SensorHumValue.NumberOfColumns; i++)
                                    {
                                        if (i == 0)
                                        {
                                            // SetMMgh, ActualMMgh and SoakTime are shown as stored
                                            // text without rounding, unlike the set points in the
                                            // sensor blocks. These value cells use alignment value
                                            // 5 rather than the 1 given to the blank cell.
                                            sensorHumCell = new PdfPCell(new Phrase((myDataset.Tables[0].Rows[j]["SetMMgh"].ToString()), BaseFont));
                                            sensorHumCell.FixedHeight = 15f;
                                            sensorHumCell.Border = 0;
                                            sensorHumCell.HorizontalAlignment = 5;
                                            SensorHumValue.AddCell(sensorHumCell);
                                        }
                                        else if (i == 1)
                                        {
                                            sensorHumCell = new PdfPCell(new Phrase((myDataset.Tables[0].Rows[j]["ActualMMgh"].ToString()), BaseFont));
                                            sensorHumCell.FixedHeight = 15f;
                                            sensorHumCell.Border = 0;
                                            sensorHumCell.HorizontalAlignment = 5;
                                            SensorHumValue.AddCell(sensorHumCell);
                                        }
                                        else if (i == 2)
                                        {
                                            sensorHumCell = new PdfPCell(new Phrase((myDataset.Tables[0].Rows[j]["SoakTime"].ToString()), BaseFont));
                                            sensorHumCell.FixedHeight = 15f;
                                            sensorHumCell.Border = 0;
                                            sensorHumCell.HorizontalAlignment = 5;
                                            SensorHumValue.AddCell(sensorHumCell);
                                        }
                                        else if (i == 4)
                                        {
                                            // A leading space is added before the elapsed time
                                            // text.
                                            sensorHumCell = new PdfPCell(new Phrase(" " + (myDataset.Tables[0].Rows[j]["ElaspsedTime"].ToString()), BaseFont));
                                            sensorHumCell.FixedHeight = 15f;
                                            sensorHumCell.Border = 0;
                                            sensorHumCell.HorizontalAlignment = 5;
                                            SensorHumValue.AddCell(sensorHumCell);
                                        }
                                        else
                                        {
                                            // Only i == 3 reaches this branch, since columns 0, 1,
                                            // 2 and 4 each have their own case.
                                            sensorHumCell = new PdfPCell(new Phrase(String.Empty, BaseFont));
                                            sensorHumCell.FixedHeight = 15f;
                                            sensorHumCell.Border = 0;
                                            sensorHumCell.HorizontalAlignment = 1;
                                            SensorHumValue.AddCell(sensorHumCell);
                                        }
                                    }
                                }
                            }

                            // This layout also uses the three columns 18:41:41. For CI, the
                            // humidity column holds the untouched eleven-column table and shows no
                            // rows.
                            PdfPTable tableAll = new PdfPTable(3);
                            tableAll.DefaultCell.Border = 0;
                            tableAll.WidthPercentage = 100;
                            PdfPCell logDatetimeCell = new PdfPCell();
                            PdfPCell sensorTempHumCell = new PdfPCell();
                            PdfPCell sensorCell = new PdfPCell();
                            tableAll.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(41, pdfDoc), getCellWidth(41, pdfDoc) });
                            logDatetimeCell.AddElement(logDatetime);
                            logDatetimeCell.Border = 0;
                            tableAll.AddCell(logDatetimeCell);
                            sensorTempHumCell.AddElement(SensorValue);
                            sensorTempHumCell.Border = 0;
                            tableAll.AddCell(sensorTempHumCell);
                            // By this point SensorHumValue holds the VO table, the TC/LO table,
                            // or, for a code with neither, the untouched eleven-column table from
                            // the top.
                            sensorCell.AddElement(SensorHumValue);
                            sensorCell.Border = 0;
                            tableAll.AddCell(sensorCell);

                            Paragraph p = new Paragraph();
                            p.Add(tableAll);
                            pdfDoc.Add(p);
                        }
                    }
                    else
                    {
                        // Equipment types outside the listed group are laid out by
                        // VRDLParameterType first, then by whether the code contains CO.
                        if (Session["VRDLParameterType"].ToString() == "0")
                        {
                            // Codes that reach this point contain none of CI, PS, TC, DC, SH, VO
                            // or LO. Contains("CO") matches those two letters anywhere in the
                            // code; codes without them use the eleven-column layout in the else
                            // below.
                            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO"))
                            {
                                // The CO layout narrows the temperature block to five columns (set
                                // point plus up to four odd sensors).
                                SensorValue = new PdfPTable(5);
                                // Replacing SensorValue with a five-column table means the padding
                                // below counts against 5. The set point plus up to four odd
                                // sensors fit in one row.
                                SensorValue.DefaultCell.Border = 0;
                                SensorValue.WidthPercentage = 100;
                                SensorValue.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });


                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    count = 0;
                                    sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0")), BaseFont));
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    SensorValue.AddCell(sensorTempCell);
                                    count = count + 1;

                                    // With totalSensor = 6, the odd sensors 1, 3 and 5 bring count
                                    // to 4 and one blank closes the row. totalSensor = 8 fills the
                                    // row exactly.
                                    for (int i = 1; i <= totalSensor; i++)
                                    {
                                        if (i % 2 != 0)
                                        {
                                            Chunk detail = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                            // This CO layout judges odd sensors against limit set
                                            // 1. The non-CO "0" layout below instead uses each
                                            // sensor's own numbered limits.
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                detail.Font = BaseFont;
                                            else
                                                detail.Font = unds;

                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                            {
                                                if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) || Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                {
                                                    detail.Font = unds;
                                                    detail.SetUnderline(0.5F, -1.5F);
                                                }
                                            }
                                            SensorValue.DefaultCell.HorizontalAlignment = 1;
                                            SensorValue.AddCell(new Phrase(detail));
                                            count = count + 1;
                                        }
                                    }

                                    if (count < SensorValue.NumberOfColumns)
                                    {
                                        for (int i = count; i < SensorValue.NumberOfColumns; i++)
                                        {
                                            sensorTempCell = new PdfPCell();
                                            sensorTempCell.Phrase = new Phrase(String.Empty, BaseFont);
                                            sensorTempCell.FixedHeight = 15f;
                                            sensorTempCell.Border = 0;
                                            SensorValue.AddCell(sensorTempCell);
                                        }
                                    }
                                }

                                // In "0" mode the humidity column for CO is one blank row of five
                                // cells.
                                SensorHumValue = new PdfPTable(5);
                                SensorHumValue.DefaultCell.Border = 0;
                                SensorHumValue.WidthPercentage = 100;
                                SensorHumValue.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });

                                // Five empty cells make one row, so this block is a single
                                // 15-point blank line beside the temperature rows.
                                for (int i = 0; i < SensorHumValue.NumberOfColumns; i++)
                                {
                                    sensorHumCell = new PdfPCell(new Phrase(("" + ""), BaseFont));
                                    sensorHumCell.FixedHeight = 15f;
                                    sensorHumCell.Border = 0;
                                    sensorHumCell.HorizontalAlignment = 1;
                                    SensorHumValue.AddCell(sensorHumCell);
                                }

                                // Four extra values per reading: SensorValue9 and 10 always, and
                                // 19 and 20 only when intCO2HidePanel is 1.
                                sensorTemp = new PdfPTable(4);
                                sensorTemp.DefaultCell.Border = 0;
                                sensorTemp.WidthPercentage = 100;
                                sensorTemp.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc) });

                                sensorTempCell = new PdfPCell();
                                // Each reading adds four cells, each holding a value or a blank.
                                // sensorTemp therefore ends with one complete row per reading.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    // Here SensorValue9 and 10 are also guarded. A missing or
                                    // non-numeric value leaves a blank cell instead of aborting.
                                    try
                                    {
                                        // With the "0.0" format a stored 410 prints as "410.0".
                                        sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue9"].ToString()).ToString("0.0")), BaseFont));
                                    }
                                    catch (Exception ex)
                                    {
                                        sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    sensorTemp.AddCell(sensorTempCell);

                                    try
                                    {
                                        sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue10"].ToString()).ToString("0.0")), BaseFont));
                                    }
                                    catch (Exception ex)
                                    {
                                        sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    sensorTemp.AddCell(sensorTempCell);

                                    try
                                    {
                                        // When intCO2HidePanel is anything other than 1, the last
                                        // two cells are printed blank but still added. The table
                                        // keeps four cells per reading either way.
                                        if (intCO2HidePanel == 1)
                                            sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue19"].ToString()).ToString("0.0")), BaseFont));
                                        else
                                            sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    catch (Exception ex)
                                    {
                                        // With intCO2HidePanel at 1, a missing or non-numeric
                                        // SensorValue19 also lands here and prints blank. On the
                                        // page, a hidden value and a failed one look the same.
                                        sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    sensorTemp.AddCell(sensorTempCell);

                                    try
                                    {
                                        if (intCO2HidePanel == 1)
                                            sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue20"].ToString()).ToString("0.0")), BaseFont));
                                        else
                                            sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    catch (Exception ex)
                                    {
                                        sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    sensorTemp.AddCell(sensorTempCell);
                                }

                                // The CO layout has four columns in the proportions 18:28:28:24,
                                // with the extra values last.
                                PdfPTable tableAll = new PdfPTable(4);
                                tableAll.DefaultCell.Border = 0;
                                tableAll.WidthPercentage = 100;
                                PdfPCell logDatetimeCell = new PdfPCell();
                                PdfPCell sensorTempHumCell = new PdfPCell();
                                PdfPCell sensorCell = new PdfPCell();
                                PdfPCell sensorHumCell1 = new PdfPCell();
                                // The proportions add to 98 parts, so the extras block takes 24/98
                                // of the width and each sensor block 28/98.
                                tableAll.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc) });
                                logDatetimeCell.AddElement(logDatetime);
                                logDatetimeCell.Border = 0;
                                tableAll.AddCell(logDatetimeCell);
                                sensorTempHumCell.AddElement(SensorValue);
                                sensorTempHumCell.Border = 0;
                                tableAll.AddCell(sensorTempHumCell);
                                sensorCell.AddElement(SensorHumValue);
                                sensorCell.Border = 0;
                                tableAll.AddCell(sensorCell);
                                sensorHumCell1.AddElement(sensorTemp);
                                sensorHumCell1.Border = 0;
                                tableAll.AddCell(sensorHumCell1);

                                Paragraph p = new Paragraph();
                                p.Add(tableAll);
                                pdfDoc.Add(p);
                            }
                            else
                            {
                                // SensorValue keeps its eleven columns from the top here. A
                                // reading can show the set point and up to ten odd sensors, which
                                // holds while totalSensor is at most 20.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    count = 0;
                                    sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0")), BaseFont));
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    SensorValue.AddCell(sensorTempCell);
                                    count = count + 1;

                                    for (int i = 1; i <= totalSensor; i++)
                                    {
                                        sensorHumCell = new PdfPCell();
                                        if (i % 2 != 0)
                                        {
                                            Chunk detail = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                            // In this layout each odd sensor i is checked against
                                            // its own SensorLowerValue{i}/SensorUpperValue{i}
                                            // columns, not the shared set 1. Those columns must
                                            // exist for every odd i up to totalSensor. No
                                            // Version-based critical check is made here.
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue" + i.ToString()].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue" + i.ToString()].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                detail.Font = BaseFont;
                                            else
                                                detail.Font = unds;

                                            // Here the value goes into a hand-built cell rather
                                            // than through the Phrase overload. It carries the
                                            // 15-point fixed height and its own centring, and
                                            // DefaultCell plays no part.
                                            sensorHumCell.Phrase = new Phrase(detail);
                                            sensorHumCell.FixedHeight = 15f;
                                            sensorHumCell.Border = 0;
                                            sensorHumCell.HorizontalAlignment = 1;
                                            SensorValue.AddCell(sensorHumCell);
                                            count = count + 1;
                                        }
                                    }

                                    // With totalSensor = 5, sensors 1, 3 and 5 give count 4, so
                                    // seven blanks are added.
                                    if (count < SensorValue.NumberOfColumns)
                                    {
                                        for (int i = count; i < SensorValue.NumberOfColumns; i++)
                                        {
                                            sensorTempCell = new PdfPCell();
                                            sensorTempCell.Phrase = new Phrase(String.Empty, BaseFont);
                                            sensorTempCell.FixedHeight = 15f;
                                            sensorTempCell.Border = 0;
                                            SensorValue.AddCell(sensorTempCell);
                                        }
                                    }
                                }

                                // The humidity table is left at eleven columns, so this adds one
                                // blank row of eleven cells.
                                for (int i = 0; i < SensorHumValue.NumberOfColumns; i++)
                                {
                                    sensorHumCell = new PdfPCell(new Phrase(("" + ""), BaseFont));
                                    sensorHumCell.FixedHeight = 15f;
                                    sensorHumCell.Border = 0;
                                    sensorHumCell.HorizontalAlignment = 1;
                                    SensorHumValue.AddCell(sensorHumCell);
                                }

                                // Three columns in the proportions 18:40:40: log time,
                                // temperature, then a blank humidity block.
                                PdfPTable sensortempValue = new PdfPTable(3);
                                sensortempValue.DefaultCell.Border = 0;
                                sensortempValue.WidthPercentage = 100;
                                PdfPCell logCell = new PdfPCell();
                                PdfPCell sensorTempHumCell = new PdfPCell();
                                PdfPCell sensorCell = new PdfPCell();

                                // The proportions add to 98 parts. Each sensor block gets 40/98
                                // here, a little less than the 41-part share in the DC and CI
                                // layouts.
                                sensortempValue.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(40, pdfDoc), getCellWidth(40, pdfDoc) });
                                logCell.AddElement(logDatetime);
                                logCell.Border = 0;
                                sensortempValue.AddCell(logCell);
                                sensorTempHumCell.AddElement(SensorValue);
                                sensorTempHumCell.Border = 0;
                                sensortempValue.AddCell(sensorTempHumCell);
                                sensorCell.AddElement(SensorHumValue);
                                sensorCell.Border = 0;
                                sensortempValue.AddCell(sensorCell);

                                Paragraph p = new Paragraph();
                                p.Add(sensortempValue);
                                pdfDoc.Add(p);
                            }
                        }
                        else if (Session["VRDLParameterType"].ToString() == "1")
                        {
                            // In "1" mode with CO, the humidity block comes first and is filled
                            // from SetRH and the even sensors.
                            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO"))
                            {
                                // The humidity table is rebuilt with five 20-part columns, so
                                // SetRH plus up to four even sensors fit in one row. totalSensor
                                // up to 8 keeps one row per reading.
                                SensorHumValue = new PdfPTable(5);
                                SensorHumValue.DefaultCell.Border = 0;
                                SensorHumValue.WidthPercentage = 100;
                                SensorHumValue.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });

                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    count = 0;
                                    sensorHumCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetRH"].ToString()).ToString("0.0")), BaseFont));
                                    sensorHumCell.FixedHeight = 15f;
                                    sensorHumCell.Border = 0;
                                    sensorHumCell.HorizontalAlignment = 1;
                                    SensorHumValue.AddCell(sensorHumCell);
                                    count = count + 1;

                                    for (int i = 1; i <= totalSensor; i++)
                                    {
                                        if (i % 2 == 0)
                                        {
                                            Chunk detail = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                detail.Font = BaseFont;
                                            else
                                                detail.Font = unds;

                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                            {
                                                if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) || Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                {
                                                    detail.Font = unds;
                                                    detail.SetUnderline(0.5F, -1.5F);
                                                }
                                            }
                                            SensorHumValue.DefaultCell.HorizontalAlignment = 1;
                                            SensorHumValue.AddCell(new Phrase(detail));
                                            count = count + 1;

                                        }
                                    }

                                    // With totalSensor = 8, the even sensors 2, 4, 6 and 8 bring
                                    // count to 5 and no blank is needed. With totalSensor = 3 only
                                    // sensor 2 is read and three blanks follow.
                                    if (count < SensorHumValue.NumberOfColumns)
                                    {
                                        for (int i = count; i < SensorHumValue.NumberOfColumns; i++)
                                        {
                                            sensorHumCell = new PdfPCell();
                                            sensorHumCell.Phrase = new Phrase(String.Empty, BaseFont);
                                            sensorHumCell.FixedHeight = 15f;
                                            sensorHumCell.Border = 0;
                                            SensorHumValue.AddCell(sensorHumCell);
                                        }
                                    }
                                }

                                // The temperature block is rebuilt as five columns and left as a
                                // single blank row.
                                SensorValue = new PdfPTable(5);
                                SensorValue.DefaultCell.Border = 0;
                                SensorValue.WidthPercentage = 100;

                                SensorValue.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });


                                // The temperature side is a single blank row of five cells; no
                                // SetTemp or odd sensor is read in this layout.
                                for (int i = 0; i < SensorValue.NumberOfColumns; i++)
                                {
                                    sensorTempCell = new PdfPCell(new Phrase(("" + ""), BaseFont));
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    SensorValue.AddCell(sensorTempCell);
                                }
                                sensorTemp = new PdfPTable(4);
                                sensorTemp.DefaultCell.Border = 0;
                                sensorTemp.WidthPercentage = 100;

                                sensorTemp.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc) });

                                sensorTempCell = new PdfPCell();
                                // This extras loop is the same as in the CO "0" layout. It does
                                // not depend on the parameter type and always adds four cells per
                                // reading.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    try
                                    {
                                        sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue9"].ToString()).ToString("0.0")), BaseFont));
                                    }
                                    catch (Exception ex)
                                    {
                                        sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    sensorTemp.AddCell(sensorTempCell);

                                    try
                                    {
                                        sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue10"].ToString()).ToString("0.0")), BaseFont));
                                    }
                                    catch (Exception ex)
                                    {
                                        sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    sensorTemp.AddCell(sensorTempCell);

                                    try
                                    {
                                        if (intCO2HidePanel == 1)
                                            sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue19"].ToString()).ToString("0.0")), BaseFont));
                                        else
                                            sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    catch (Exception ex)
                                    {
                                        sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    sensorTemp.AddCell(sensorTempCell);

                                    try
                                    {
                                        if (intCO2HidePanel == 1)
                                            sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue20"].ToString()).ToString("0.0")), BaseFont));
                                        else
                                            sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    catch (Exception ex)
                                    {
                                        sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    sensorTemp.AddCell(sensorTempCell);
                                }

                                // This uses the same 18:28:28:24 outer split as the CO "0" layout,
                                // so switching between types keeps the column positions.
                                PdfPTable tableAll = new PdfPTable(4);
                                tableAll.DefaultCell.Border = 0;
                                tableAll.WidthPercentage = 100;
                                PdfPCell logDatetimeCell = new PdfPCell();
                                PdfPCell sensorTempHumCell = new PdfPCell();
                                PdfPCell sensorCell = new PdfPCell();
                                PdfPCell sensorHumCell1 = new PdfPCell();

                                tableAll.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc) });
                                logDatetimeCell.AddElement(logDatetime);
                                logDatetimeCell.Border = 0;
                                tableAll.AddCell(logDatetimeCell);
                                // Humidity goes into the first sensor column and the blank
                                // temperature block into the second.
                                sensorTempHumCell.AddElement(SensorHumValue);
                                sensorTempHumCell.Border = 0;
                                tableAll.AddCell(sensorTempHumCell);
                                sensorCell.AddElement(SensorValue);
                                sensorCell.Border = 0;
                                tableAll.AddCell(sensorCell);
                                sensorHumCell1.AddElement(sensorTemp);
                                sensorHumCell1.Border = 0;
                                // The extras again take the fourth column, whatever order the two
                                // sensor blocks were given.
                                tableAll.AddCell(sensorHumCell1);

                                Paragraph p = new Paragraph();
                                p.Add(tableAll);
                                pdfDoc.Add(p);
                            }
                            else
                            {
                                // Non-CO humidity rows use the eleven-column SensorHumValue
                                // created at the top.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    // count is reset for each reading. The SetRH cell below is the
                                    // first of the eleven cells this row must reach.
                                    count = 0;
                                    // This SetRH cell keeps the default alignment rather than
                                    // being centred.
                                    sensorHumCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetRH"].ToString()).ToString("0.0")), BaseFont));
                                    sensorHumCell.FixedHeight = 15f;
                                    sensorHumCell.Border = 0;
                                    SensorHumValue.AddCell(sensorHumCell);

                                    count = count + 1;
                                    for (int i = 1; i <= totalSensor; i++)
                                    {
                                        sensorHumCell = new PdfPCell();
                                        if (i % 2 == 0)
                                        {
                                            Chunk detail = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                            // Limit set 2 with inclusive bounds: with
                                            // SensorLowerValue2 = 30 and SensorUpperValue2 = 60,
                                            // readings of 30 and 60 print normally and 29.9 prints
                                            // bold.
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                detail.Font = BaseFont;
                                            else
                                                detail.Font = unds;

                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                            {
                                                // This humidity loop applies the Version critical
                                                // check. The odd-sensor loop of the non-CO "0"
                                                // layout has no such check.
                                                if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) || Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                {
                                                    detail.Font = unds;
                                                    detail.SetUnderline(0.5F, -1.5F);
                                                }
                                            }

                                            // Centring is set on DefaultCell just before the
                                            // Phrase overload builds the cell from it. The
                                            // hand-built blanks below do not use DefaultCell and
                                            // keep the default alignment, which has no visible
                                            // effect on empty cells.
                                            SensorHumValue.DefaultCell.HorizontalAlignment = 1;
                                            SensorHumValue.AddCell(new Phrase(detail));
                                            count = count + 1;

                                        }
                                    }

                                    // With totalSensor = 12, the even sensors 2 to 12 give six
                                    // values, so count is 7 and four blanks close the row.
                                    if (count < SensorHumValue.NumberOfColumns)
                                    {
                                        for (int i = count; i < SensorHumValue.NumberOfColumns; i++)
                                        {
                                            sensorHumCell = new PdfPCell();
                                            sensorHumCell.Phrase = new Phrase(String.Empty, BaseFont);
                                            sensorHumCell.FixedHeight = 15f;
                                            sensorHumCell.Border = 0;
                                            SensorHumValue.AddCell(sensorHumCell);
                                        }
                                    }
                                }

                                // The temperature table gets one blank eleven-cell row so its
                                // column still renders.
                                for (int i = 0; i < SensorValue.NumberOfColumns; i++)
                                {
                                    sensorHumCell = new PdfPCell(new Phrase(("" + ""), BaseFont));
                                    sensorHumCell.FixedHeight = 15f;
                                    sensorHumCell.Border = 0;
                                    sensorHumCell.HorizontalAlignment = 1;
                                    SensorValue.AddCell(sensorHumCell);
                                }

                                // Humidity comes first and the blank temperature block second. The
                                // same 18:40:40 split is used as in the non-CO "0" layout, where
                                // the order is the other way round.
                                PdfPTable sensortempValue = new PdfPTable(3);
                                sensortempValue.DefaultCell.Border = 0;
                                sensortempValue.WidthPercentage = 100;
                                PdfPCell logCell = new PdfPCell();
                                PdfPCell sensorTempHumCell = new PdfPCell();
                                PdfPCell sensorCell = new PdfPCell();
                                sensortempValue.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(40, pdfDoc), getCellWidth(40, pdfDoc) });
                                logCell.AddElement(logDatetime);
                                logCell.Border = 0;
                                sensortempValue.AddCell(logCell);
                                sensorTempHumCell.AddElement(SensorHumValue);
                                sensorTempHumCell.Border = 0;
                                sensortempValue.AddCell(sensorTempHumCell);
                                sensorCell.AddElement(SensorValue);
                                sensorCell.Border = 0;
                                sensortempValue.AddCell(sensorCell);

                                Paragraph p = new Paragraph();
                                p.Add(sensortempValue);
                                pdfDoc.Add(p);
                            }
                        }
                        else
                        {
                            // Any other parameter value (normally "2") fills both blocks.
                            if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO"))
                            {
                                // CO with both blocks: five-column temperature and humidity tables
                                // plus the extra-value column.
                                SensorValue = new PdfPTable(5);
                                // Five columns hold SetTemp plus the odd sensors 1, 3, 5 and 7. At
                                // totalSensor = 9 a fifth odd value would make six cells for a
                                // five-column row.
                                SensorValue.DefaultCell.Border = 0;
                                SensorValue.WidthPercentage = 100;
                                SensorValue.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });


                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    count = 0;
                                    sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0")), BaseFont));
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    SensorValue.AddCell(sensorTempCell);
                                    count = count + 1;

                                    for (int i = 1; i <= totalSensor; i++)
                                    {
                                        // The cell created here is not used. The value is added
                                        // through the Phrase overload below.
                                        sensorTempCell = new PdfPCell();
                                        if (i % 2 != 0)
                                        {
                                            Chunk detail = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                detail.Font = BaseFont;
                                            else
                                                detail.Font = unds;


                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                            {
                                                if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) || Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                {
                                                    detail.Font = unds;
                                                    detail.SetUnderline(0.5F, -1.5F);
                                                }
                                            }
                                            SensorValue.DefaultCell.HorizontalAlignment = 1;
                                            SensorValue.AddCell(new Phrase(detail));
                                            count = count + 1;

                                        }
                                    }

                                    if (count < SensorValue.NumberOfColumns)
                                    {
                                        for (int i = count; i < SensorValue.NumberOfColumns; i++)
                                        {
                                            sensorTempCell = new PdfPCell();
                                            sensorTempCell.Phrase = new Phrase(String.Empty, BaseFont);
                                            sensorTempCell.FixedHeight = 15f;
                                            sensorTempCell.Border = 0;
                                            SensorValue.AddCell(sensorTempCell);
                                        }
                                    }
                                }

                                // The humidity table is rebuilt with the same five 20-part columns
                                // as the temperature table above, so the two blocks line up column
                                // for column.
                                SensorHumValue = new PdfPTable(5);
                                SensorHumValue.DefaultCell.Border = 0;
                                SensorHumValue.WidthPercentage = 100;
                                SensorHumValue.SetTotalWidth(new float[] { getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc), getCellWidth(20, pdfDoc) });

                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    count = 0;
                                    sensorHumCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetRH"].ToString()).ToString("0.0")), BaseFont));
                                    sensorHumCell.FixedHeight = 15f;
                                    sensorHumCell.Border = 0;
                                    sensorHumCell.HorizontalAlignment = 1;
                                    SensorHumValue.AddCell(sensorHumCell);
                                    count = count + 1;

                                    for (int i = 1; i <= totalSensor; i++)
                                    {
                                        if (i % 2 == 0)
                                        {
                                            Chunk detail = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                detail.Font = BaseFont;
                                            else
                                                detail.Font = unds;

                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                            {
                                                if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) || Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                {
                                                    detail.Font = unds;
                                                    detail.SetUnderline(0.5F, -1.5F);
                                                }
                                            }
                                            SensorHumValue.DefaultCell.HorizontalAlignment = 1;
                                            SensorHumValue.AddCell(new Phrase(detail));
                                            count = count + 1;

                                        }
                                    }

                                    // With totalSensor = 2, only sensor 2 is read, count is 2, and
                                    // three blanks finish the row.
                                    if (count < SensorHumValue.NumberOfColumns)
                                    {
                                        for (int i = count; i < SensorHumValue.NumberOfColumns; i++)
                                        {
                                            sensorHumCell = new PdfPCell();
                                            sensorHumCell.Phrase = new Phrase(String.Empty, BaseFont);
                                            sensorHumCell.FixedHeight = 15f;
                                            sensorHumCell.Border = 0;
                                            SensorHumValue.AddCell(sensorHumCell);
                                        }
                                    }
                                }
                                // The extra values follow the same intCO2HidePanel rule as the
                                // single-parameter CO layouts.
                                sensorTemp = new PdfPTable(4);
                                sensorTemp.DefaultCell.Border = 0;
                                sensorTemp.WidthPercentage = 100;

                                sensorTemp.SetTotalWidth(new float[] { getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc), getCellWidth(25, pdfDoc) });

                                sensorTempCell = new PdfPCell();
                                // The extras are built exactly as in the CO "0" and "1" layouts:
                                // four cells per reading, with SensorValue19 and SensorValue20
                                // blank unless intCO2HidePanel is 1.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    try
                                    {
                                        sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue9"].ToString()).ToString("0.0")), BaseFont));
                                    }
                                    catch (Exception ex)
                                    {
                                        sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    sensorTemp.AddCell(sensorTempCell);

                                    try
                                    {
                                        sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue10"].ToString()).ToString("0.0")), BaseFont));
                                    }
                                    catch (Exception ex)
                                    {
                                        sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    sensorTemp.AddCell(sensorTempCell);

                                    try
                                    {
                                        if (intCO2HidePanel == 1)
                                            sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue19"].ToString()).ToString("0.0")), BaseFont));
                                        else
                                            sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    catch (Exception ex)
                                    {
                                        sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    sensorTemp.AddCell(sensorTempCell);

                                    try
                                    {
                                        if (intCO2HidePanel == 1)
                                            sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue20"].ToString()).ToString("0.0")), BaseFont));
                                        else
                                            sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    catch (Exception ex)
                                    {
                                        sensorTempCell = new PdfPCell(new Phrase((String.Empty), BaseFont));
                                    }
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    sensorTemp.AddCell(sensorTempCell);
                                }

                                // Same 18:28:28:24 four-column layout as the other CO views. Both
                                // sensor blocks are populated here.
                                PdfPTable tableAll = new PdfPTable(4);
                                tableAll.DefaultCell.Border = 0;
                                tableAll.WidthPercentage = 100;
                                PdfPCell logDatetimeCell = new PdfPCell();
                                PdfPCell sensorTempHumCell = new PdfPCell();
                                PdfPCell sensorCell = new PdfPCell();
                                PdfPCell sensorHumCell1 = new PdfPCell();

                                tableAll.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(28, pdfDoc), getCellWidth(24, pdfDoc) });
                                logDatetimeCell.AddElement(logDatetime);
                                logDatetimeCell.Border = 0;
                                tableAll.AddCell(logDatetimeCell);
                                sensorTempHumCell.AddElement(SensorValue);
                                sensorTempHumCell.Border = 0;
                                tableAll.AddCell(sensorTempHumCell);
                                sensorCell.AddElement(SensorHumValue);
                                sensorCell.Border = 0;
                                tableAll.AddCell(sensorCell);
                                sensorHumCell1.AddElement(sensorTemp);
                                sensorHumCell1.Border = 0;
                                tableAll.AddCell(sensorHumCell1);

                                Paragraph p = new Paragraph();
                                p.Add(tableAll);
                                pdfDoc.Add(p);
                            }
                            else
                            {
                                // Non-CO with both parameters: odd sensors fill the eleven-column
                                // temperature block row by row.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    // count starts each temperature row at 0. This non-CO branch
                                    // uses the eleven-column SensorValue from the top without
                                    // rebuilding it.
                                    count = 0;
                                    sensorTempCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetTemp"].ToString()).ToString("0.0")), BaseFont));
                                    sensorTempCell.FixedHeight = 15f;
                                    sensorTempCell.Border = 0;
                                    sensorTempCell.HorizontalAlignment = 1;
                                    SensorValue.AddCell(sensorTempCell);
                                    count = count + 1;

                                    for (int i = 1; i <= totalSensor; i++)
                                    {
                                        if (i % 2 != 0)
                                        {
                                            Chunk detail = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                            // The non-CO "0" layout compares each odd sensor with
                                            // its own numbered limits. This loop instead uses
                                            // limit set 1 for every odd sensor and adds the
                                            // Version-based critical check.
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue1"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue1"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                detail.Font = BaseFont;
                                            else
                                                detail.Font = unds;

                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                            {
                                                if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue1"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) || Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue1"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                {
                                                    detail.Font = unds;
                                                    detail.SetUnderline(0.5F, -1.5F);
                                                }
                                            }
                                            SensorValue.DefaultCell.HorizontalAlignment = 1;
                                            SensorValue.AddCell(new Phrase(detail));
                                            count = count + 1;

                                        }
                                    }

                                    // With totalSensor = 20, the odd sensors 1 to 19 give ten
                                    // values, so count is 11 and no blank is needed.
                                    if (count < SensorValue.NumberOfColumns)
                                    {
                                        for (int i = count; i < SensorValue.NumberOfColumns; i++)
                                        {
                                            sensorTempCell = new PdfPCell();
                                            sensorTempCell.Phrase = new Phrase(String.Empty, BaseFont);
                                            sensorTempCell.FixedHeight = 15f;
                                            sensorTempCell.Border = 0;
                                            SensorValue.AddCell(sensorTempCell);
                                        }
                                    }
                                }

                                // Even sensors then fill the eleven-column humidity block. It gets
                                // the same number of rows as the temperature block.
                                for (int j = 0; j < myDataset.Tables[0].Rows.Count; j++)
                                {
                                    // The humidity loop walks the readings again from the first
                                    // one. Row j here lines up with row j of the temperature block
                                    // and of the date table.
                                    count = 0;
                                    // This SetRH cell sets no HorizontalAlignment, so it keeps the
                                    // default alignment while SetTemp in the temperature block is
                                    // centred.
                                    sensorHumCell = new PdfPCell(new Phrase((Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SetRH"].ToString()).ToString("0.0")), BaseFont));
                                    sensorHumCell.FixedHeight = 15f;
                                    sensorHumCell.Border = 0;
                                    SensorHumValue.AddCell(sensorHumCell);

                                    count = count + 1;
                                    for (int i = 1; i <= totalSensor; i++)
                                    {
                                        if (i % 2 == 0)
                                        {
                                            Chunk detail = new Chunk(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString());
                                            if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerValue2"].ToString()) <= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) && Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperValue2"].ToString()) >= Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                detail.Font = BaseFont;
                                            else
                                                detail.Font = unds;

                                            if (Convert.ToInt32(myDataset.Tables[0].Rows[j]["Version"].ToString()) > 400)
                                            {
                                                if (Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorLowerLowerValue2"].ToString()) > Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()) || Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorUpperUpperValue2"].ToString()) < Convert.ToDecimal(myDataset.Tables[0].Rows[j]["SensorValue" + i.ToString()].ToString()))
                                                {
                                                    detail.Font = unds;
                                                    detail.SetUnderline(0.5F, -1.5F);
                                                }
                                            }
                                            SensorHumValue.DefaultCell.HorizontalAlignment = 1;
                                            SensorHumValue.AddCell(new Phrase(detail));
                                            count = count + 1;
                                        }
                                    }

                                    // With totalSensor = 9, the even sensors 2, 4, 6 and 8 give
                                    // count 5, and six blanks bring the row to eleven.
                                    if (count < SensorHumValue.NumberOfColumns)
                                    {
                                        for (int i = count; i < SensorHumValue.NumberOfColumns; i++)
                                        {
                                            sensorHumCell = new PdfPCell();
                                            sensorHumCell.Phrase = new Phrase(String.Empty, BaseFont);
                                            sensorHumCell.FixedHeight = 15f;
                                            sensorHumCell.Border = 0;
                                            SensorHumValue.AddCell(sensorHumCell);
                                        }
                                    }
                                }

                                PdfPTable sensortempValue = new PdfPTable(3);
                                sensortempValue.DefaultCell.Border = 0;
                                sensortempValue.WidthPercentage = 100;
                                PdfPCell logCell = new PdfPCell();
                                PdfPCell sensorTempHumCell = new PdfPCell();
                                PdfPCell sensorCell = new PdfPCell();

                                // Three columns in the proportions 18:41:41, with temperature
                                // before humidity.
                                sensortempValue.SetTotalWidth(new float[] { getCellWidth(18, pdfDoc), getCellWidth(41, pdfDoc), getCellWidth(41, pdfDoc) });
                                logCell.AddElement(logDatetime);
                                logCell.Border = 0;
                                sensortempValue.AddCell(logCell);
                                // Temperature takes the first sensor column and humidity the
                                // second here, the reverse of the non-CO "1" layout.
                                sensorTempHumCell.AddElement(SensorValue);
                                sensorTempHumCell.Border = 0;
                                sensortempValue.AddCell(sensorTempHumCell);
                                sensorCell.AddElement(SensorHumValue);
                                sensorCell.Border = 0;
                                sensortempValue.AddCell(sensorCell);

                                Paragraph p = new Paragraph();
                                p.Add(sensortempValue);
                                pdfDoc.Add(p);
                            }
                        }
                    }
                }
                #endregion
                }
                catch (Exception ex)
                {
                    // Rethrowing with "throw ex" resets the stack trace to this line. The caller
                    // sees the failure but not where the build broke.
                    throw ex;
                }
            }
            finally
            {
                // The finally block forces a full garbage collection after every build, whether it
                // succeeded or threw. The many PdfPTable and PdfPCell objects from a large report
                // are reclaimed before the request ends.
                GC.Collect(4, GCCollectionMode.Forced);
            }
        }
    }
}
