/*
 * Builds the summary section of the data-log PDF. For each sensor column it takes the minimum,
 * maximum and average over every row of the first table in the dataset, and writes them as channel
 * rows rounded to one decimal. The number of sensors comes from ParameterNo in the first row. The
 * Equipment Type text in that row and the session value VDLParameterType decide how channels are
 * laid out: all in one four-column table, or split so that odd sensor indices go to a left table
 * and even ones to a right table. Both tables are then placed side by side in a borderless
 * two-column parent table, which is wrapped in a paragraph and added to the document.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using iTextSharp.text.html.simpleparser;
using iTextSharp.text;
using iTextSharp.text.pdf;
using iTextSharp.text.pdf.draw;


namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewDataLogPdfReport : System.Web.UI.Page
    {

        /// <summary>
        /// Writes the summary tables for myDataset.Tables[0] into pdfDoc. The method reads
        /// Session["VDLParameterType"] several times, so that value must be set, because ToString
        /// on a missing entry throws. It also reads row 0 of the table, so an empty table throws at
        /// the first Equipment Type lookup before anything reaches pdfDoc.
        /// </summary>
        private void CreateSummaryPage(Document pdfDoc, DataSet myDataset)
        {
            // fontBlack and fontBlackBold are built with identical arguments: 12 pt, underlined,
            // black, on bfFonts1. Both are used only for column headings. fontBlack1 is plain 12
            // pt on bfFonts and is used for channel labels and values.
            Font fontBlack = new Font(bfFonts1, 12, iTextSharp.text.Font.UNDERLINE, iTextSharp.text.Color.BLACK);
            Font fontBlackBold = new Font(bfFonts1, 12, iTextSharp.text.Font.UNDERLINE, iTextSharp.text.Color.BLACK);
            Font fontBlack1 = new Font(bfFonts, 12, iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK);
            // Number of SensorValueN columns to summarise; every channel loop below runs from 1 to
            // this value.
            int temdata;
            try
            {
                // A null or non-numeric ParameterNo makes the conversion throw, and the catch
                // turns that into 0. With 0, every channel loop runs zero times and the tables
                // hold only their header rows.
                temdata = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            }
            catch (Exception)
            {
                temdata = 0;
            }
            PdfPTable mytableSummary, mytableSummary1;
            PdfPCell mycellSummary = null, mycellSummary1 = null;
            // Left table: a label column followed by Minimum, Maximum and Average. The first
            // column is sized with getCellWidth(8, ...) and the other three with getCellWidth(6,
            // ...), at 80% of the width it is given.
            mytableSummary = new PdfPTable(4); //creating new PdfPTable object with the number of columns in the view log
            // This empty cell stays in mycellSummary when VDLParameterType is neither "0" nor "2",
            // so the first header cell added below is blank in that case.
            mycellSummary = new PdfPCell();
            mytableSummary.WidthPercentage = 80;
            mytableSummary.SetTotalWidth(new float[] { getCellWidth(8, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc) });
            mytableSummary.HorizontalAlignment = Element.ALIGN_LEFT;
            // Right table, built with the same four columns and widths as the left one.
            mytableSummary1 = new PdfPTable(4); //creating new PdfPTable object with the number of columns in the view log                  
            mycellSummary1 = new PdfPCell();
            mytableSummary1.WidthPercentage = 80;
            mytableSummary1.SetTotalWidth(new float[] { getCellWidth(8, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc) });
            // With VDLParameterType "0" or "2" the right table is aligned right inside its parent
            // cell; for "1" or any other value it is aligned left.
            if (Session["VDLParameterType"].ToString() == "0" || Session["VDLParameterType"].ToString() == "2")
            {
                mytableSummary1.HorizontalAlignment = Element.ALIGN_RIGHT;
            }
            else
            {
                mytableSummary1.HorizontalAlignment = Element.ALIGN_LEFT;
            }
            if (Session["VDLParameterType"].ToString() == "0" || Session["VDLParameterType"].ToString() == "2")
            {
                // DC equipment labels the left table as the upper chamber; every other type labels
                // it as temperature.
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                    mycellSummary = new PdfPCell(new Phrase("Upper Chamber", setFont(bfFonts1, 11, Font.NORMAL)));
                else
                    mycellSummary = new PdfPCell(new Phrase("Temperature (ºC)", setFont(bfFonts1, 11, Font.NORMAL)));
            }
            // The first header cell is always added, blank or labelled, so the left table's header
            // row always has four cells.
            mycellSummary.FixedHeight = 22;
            mycellSummary.Border = 0;
            mytableSummary.AddCell(mycellSummary);
            // Column headings for the left table. Every header and value cell in this method has a
            // fixed height of 22 and no border.
            mycellSummary = new PdfPCell(new Phrase("Minimum", fontBlackBold));
            mycellSummary.FixedHeight = 22;
            mycellSummary.HorizontalAlignment = Element.ALIGN_CENTER;
            mycellSummary.Border = 0;
            mytableSummary.AddCell(mycellSummary);

            mycellSummary = new PdfPCell(new Phrase("Maximum", fontBlackBold));
            mycellSummary.FixedHeight = 22;
            mycellSummary.HorizontalAlignment = Element.ALIGN_CENTER;
            mycellSummary.Border = 0;
            mytableSummary.AddCell(mycellSummary);

            mycellSummary = new PdfPCell(new Phrase("Average", fontBlackBold));
            mycellSummary.FixedHeight = 22;
            mycellSummary.HorizontalAlignment = Element.ALIGN_CENTER;
            mycellSummary.Border = 0;
            mytableSummary.AddCell(mycellSummary);
            // Each table has its own channel counter, so in the split layouts both sides number
            // their rows from Ch-1.
            int ChannelNo = 1;
            int ChannelNo2 = 1;
            // Branch for VDLParameterType "1" or "2" when the equipment type contains one of these
            // codes. Contains is a substring test, so "SHC" also matches "HC" and "PSH" also
            // matches "PS".
            if (((myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CI")) ||
                (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PS")) ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("TC") ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("SHC") ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC") ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("VO") ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("LO") ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("HC")) &&
                (Session["VDLParameterType"].ToString() == "1" || Session["VDLParameterType"].ToString() == "2"))
            {
                // Equipment whose type contains DC, PSH, CO or HC has its sensors split between
                // the two tables. The right table gets its own header row before any channel rows.
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("HC"))
                {
                    // DC equipment labels the right table as the lower chamber; the other types in
                    // this test label it as humidity.
                    if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                        mycellSummary1 = new PdfPCell(new Phrase("Lower Chamber", setFont(bfFonts1, 11, Font.NORMAL)));
                    else
                        mycellSummary1 = new PdfPCell(new Phrase("Humidity(%RH)", setFont(bfFonts1, 11, Font.NORMAL)));

                    mycellSummary1.FixedHeight = 22;
                    mycellSummary1.Border = 0;
                    mytableSummary1.AddCell(mycellSummary1);

                    mycellSummary1 = new PdfPCell(new Phrase("Minimum", fontBlackBold));
                    mycellSummary1.FixedHeight = 22;
                    mycellSummary1.HorizontalAlignment = Element.ALIGN_CENTER;
                    mycellSummary1.Border = 0;
                    mytableSummary1.AddCell(mycellSummary1);

                    mycellSummary1 = new PdfPCell(new Phrase("Maximum", fontBlackBold));
                    mycellSummary1.FixedHeight = 22;
                    mycellSummary1.HorizontalAlignment = Element.ALIGN_CENTER;
                    mycellSummary1.Border = 0;
                    mytableSummary1.AddCell(mycellSummary1);

                    mycellSummary1 = new PdfPCell(new Phrase("Average", fontBlackBold));
                    mycellSummary1.FixedHeight = 22;
                    mycellSummary1.HorizontalAlignment = Element.ALIGN_CENTER;
                    mycellSummary1.Border = 0;
                    mytableSummary1.AddCell(mycellSummary1);

                    // Odd sensor indices go to the left table and even ones to the right. With
                    // temdata = 4: SensorValue1 is left Ch-1, SensorValue2 is right Ch-1,
                    // SensorValue3 is left Ch-2 and SensorValue4 is right Ch-2. An odd temdata
                    // leaves the right table one row shorter.
                    for (int Supplycounttemp = 1; Supplycounttemp <= temdata; Supplycounttemp++)
                    {
                        if (Supplycounttemp % 2 != 0)
                        {
                            mycellSummary = new PdfPCell(new Phrase("Ch-" + ChannelNo.ToString(), fontBlack1));
                            mycellSummary.FixedHeight = 22;
                            mycellSummary.Border = 0;
                            mytableSummary.AddCell(mycellSummary);

                            // Compute with an empty filter aggregates over all rows of column
                            // SensorValueN, so columns SensorValue1 through SensorValue{temdata}
                            // must exist in the table. An aggregate over only null cells gives
                            // DBNull, whose ToString is empty, so "0" is used instead. Compute
                            // runs twice, once for that test and once for the value. The result is
                            // rounded to one decimal and printed with one digit: 23.46 shows as
                            // 23.5 and 18 shows as 18.0.
                            mycellSummary = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                            mycellSummary.FixedHeight = 22;
                            mycellSummary.HorizontalAlignment = Element.ALIGN_CENTER;
                            mycellSummary.Border = 0;
                            mytableSummary.AddCell(mycellSummary);
                            mycellSummary = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                            mycellSummary.FixedHeight = 22;
                            mycellSummary.HorizontalAlignment = Element.ALIGN_CENTER;
                            mycellSummary.Border = 0;
                            mytableSummary.AddCell(mycellSummary);
                            mycellSummary = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                            mycellSummary.FixedHeight = 22;
                            mycellSummary.HorizontalAlignment = Element.ALIGN_CENTER;
                            mycellSummary.Border = 0;
                            mytableSummary.AddCell(mycellSummary);
                            ChannelNo++;   //incrementing the ch no by 1
                        }
                        else
                        {
                            // Even sensor indices become right-table rows, numbered by ChannelNo2.
                            mycellSummary1 = new PdfPCell(new Phrase("Ch-" + ChannelNo2.ToString(), fontBlack1));
                            mycellSummary1.FixedHeight = 22;
                            mycellSummary1.Border = 0;
                            mytableSummary1.AddCell(mycellSummary1);

                            mycellSummary1 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                            mycellSummary1.FixedHeight = 22;
                            mycellSummary1.HorizontalAlignment = Element.ALIGN_CENTER;
                            mycellSummary1.Border = 0;
                            mytableSummary1.AddCell(mycellSummary1);
                            mycellSummary1 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                            mycellSummary1.FixedHeight = 22;
                            mycellSummary1.HorizontalAlignment = Element.ALIGN_CENTER;
                            mycellSummary1.Border = 0;
                            mytableSummary1.AddCell(mycellSummary1);
                            mycellSummary1 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                            mycellSummary1.FixedHeight = 22;
                            mycellSummary1.HorizontalAlignment = Element.ALIGN_CENTER;
                            mycellSummary1.Border = 0;
                            mytableSummary1.AddCell(mycellSummary1);
                            ChannelNo2++;  //incrementing the ch no2 by 1 
                        }
                    }
                }
                else
                {
                    // Single-value equipment in this branch lists every sensor column in the left
                    // table, as Ch-1 up to Ch-{temdata}.
                    for (int Supplycounttemp = 1; Supplycounttemp <= temdata; Supplycounttemp++)
                    {
                        mycellSummary = new PdfPCell(new Phrase("Ch-" + ChannelNo.ToString(), fontBlack1));
                        mycellSummary.FixedHeight = 22;
                        mycellSummary.Border = 0;
                        mytableSummary.AddCell(mycellSummary);

                        mycellSummary = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                        mycellSummary.FixedHeight = 22;
                        mycellSummary.HorizontalAlignment = Element.ALIGN_CENTER;
                        mycellSummary.Border = 0;
                        mytableSummary.AddCell(mycellSummary);
                        mycellSummary = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                        mycellSummary.FixedHeight = 22;
                        mycellSummary.HorizontalAlignment = Element.ALIGN_CENTER;
                        mycellSummary.Border = 0;
                        mytableSummary.AddCell(mycellSummary);
                        mycellSummary = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                        mycellSummary.FixedHeight = 22;
                        mycellSummary.HorizontalAlignment = Element.ALIGN_CENTER;
                        mycellSummary.Border = 0;
                        mytableSummary.AddCell(mycellSummary);
                        ChannelNo++;
                    }
                    // The right table gets one row of four empty cells instead of a heading and
                    // channel rows.
                    mycellSummary1 = new PdfPCell(new Phrase("", setFont(bfFonts, 11, Font.BOLD)));
                    mycellSummary1.FixedHeight = 22;
                    mycellSummary1.Border = 0;
                    mytableSummary1.AddCell(mycellSummary1);

                    mycellSummary1 = new PdfPCell(new Phrase("", fontBlack));
                    mycellSummary1.FixedHeight = 22;
                    mycellSummary1.HorizontalAlignment = Element.ALIGN_CENTER;
                    mycellSummary1.Border = 0;
                    mytableSummary1.AddCell(mycellSummary1);

                    mycellSummary1 = new PdfPCell(new Phrase("", fontBlack));
                    mycellSummary1.FixedHeight = 22;
                    mycellSummary1.HorizontalAlignment = Element.ALIGN_CENTER;
                    mycellSummary1.Border = 0;
                    mytableSummary1.AddCell(mycellSummary1);

                    mycellSummary1 = new PdfPCell(new Phrase("", fontBlack));
                    mycellSummary1.FixedHeight = 22;
                    mycellSummary1.HorizontalAlignment = Element.ALIGN_CENTER;
                    mycellSummary1.Border = 0;
                    mytableSummary1.AddCell(mycellSummary1);
                }
            }
            else
            {
                // Reached when VDLParameterType is "0", or when the equipment type matches none of
                // the codes in the first test. This loop fills only the left table.
                for (int Supplycounttemp = 1; Supplycounttemp <= temdata; Supplycounttemp++)
                {
                    // An exact type of "CO2", or a type containing PSH, HC or DC, keeps only odd
                    // sensor indices here and skips the even ones. For example, with temdata = 4
                    // only SensorValue1 and SensorValue3 appear, as Ch-1 and Ch-2. The CO2 test is
                    // an equality check, unlike the Contains("CO") check in the first branch.
                    if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "CO2" || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("HC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                    {
                        if (Supplycounttemp % 2 != 0)
                        {
                            mycellSummary = new PdfPCell(new Phrase("Ch-" + ChannelNo.ToString(), fontBlack1));
                            mycellSummary.FixedHeight = 22;
                            mycellSummary.Border = 0;
                            mytableSummary.AddCell(mycellSummary);

                            mycellSummary = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                            mycellSummary.FixedHeight = 22;
                            mycellSummary.HorizontalAlignment = Element.ALIGN_CENTER;
                            mycellSummary.Border = 0;
                            mytableSummary.AddCell(mycellSummary);
                            mycellSummary = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                            mycellSummary.FixedHeight = 22;
                            mycellSummary.HorizontalAlignment = Element.ALIGN_CENTER;
                            mycellSummary.Border = 0;
                            mytableSummary.AddCell(mycellSummary);
                            mycellSummary = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                            mycellSummary.FixedHeight = 22;
                            mycellSummary.HorizontalAlignment = Element.ALIGN_CENTER;
                            mycellSummary.Border = 0;
                            mytableSummary.AddCell(mycellSummary);
                            ChannelNo++;
                        }
                    }

                    else
                    {
                        // Every other equipment type lists each sensor column in order on the
                        // left.
                        mycellSummary = new PdfPCell(new Phrase("Ch-" + ChannelNo.ToString(), fontBlack1));
                        mycellSummary.FixedHeight = 22;
                        mycellSummary.Border = 0;
                        mytableSummary.AddCell(mycellSummary);

                        mycellSummary = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                        mycellSummary.FixedHeight = 22;
                        mycellSummary.HorizontalAlignment = Element.ALIGN_CENTER;
                        mycellSummary.Border = 0;
                        mytableSummary.AddCell(mycellSummary);
                        mycellSummary = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                        mycellSummary.FixedHeight = 22;
                        mycellSummary.HorizontalAlignment = Element.ALIGN_CENTER;
                        mycellSummary.Border = 0;
                        mytableSummary.AddCell(mycellSummary);
                        mycellSummary = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                        mycellSummary.FixedHeight = 22;
                        mycellSummary.HorizontalAlignment = Element.ALIGN_CENTER;
                        mycellSummary.Border = 0;
                        mytableSummary.AddCell(mycellSummary);
                        ChannelNo++;
                    }
                }
                // For VDLParameterType "1" or "2", the right table gets a humidity header and the
                // even sensor indices. This test does not look at the equipment type, so for a
                // type whose columns were all listed on the left, the even columns also appear
                // here.
                if (Session["VDLParameterType"].ToString() == "1" || Session["VDLParameterType"].ToString() == "2")
                {
                    mycellSummary1 = new PdfPCell(new Phrase("Humidity (%RH)", setFont(bfFonts1, 11, Font.NORMAL)));
                    mycellSummary1.FixedHeight = 22;
                    mycellSummary1.Border = 0;
                    mytableSummary1.AddCell(mycellSummary1);

                    // The headings in this block use fontBlack, which has the same style as
                    // fontBlackBold.
                    mycellSummary1 = new PdfPCell(new Phrase("Minimum", fontBlack));
                    mycellSummary1.FixedHeight = 22;
                    mycellSummary1.HorizontalAlignment = Element.ALIGN_CENTER;
                    mycellSummary1.Border = 0;
                    mytableSummary1.AddCell(mycellSummary1);

                    mycellSummary1 = new PdfPCell(new Phrase("Maximum", fontBlack));
                    mycellSummary1.FixedHeight = 22;
                    mycellSummary1.HorizontalAlignment = Element.ALIGN_CENTER;
                    mycellSummary1.Border = 0;
                    mytableSummary1.AddCell(mycellSummary1);

                    mycellSummary1 = new PdfPCell(new Phrase("Average", fontBlack));
                    mycellSummary1.FixedHeight = 22;
                    mycellSummary1.HorizontalAlignment = Element.ALIGN_CENTER;
                    mycellSummary1.Border = 0;
                    mytableSummary1.AddCell(mycellSummary1);
                    // Right-side numbering starts at Ch-1. With temdata = 5 the rows are
                    // SensorValue2 as Ch-1 and SensorValue4 as Ch-2, and SensorValue5 is skipped
                    // as odd.
                    ChannelNo2 = 1;
                    for (int Supplycounttemp = 1; Supplycounttemp <= temdata; Supplycounttemp++)
                    {
                        if (Supplycounttemp % 2 == 0)
                        {
                            mycellSummary1 = new PdfPCell(new Phrase("Ch-" + ChannelNo2.ToString(), fontBlack1));
                            mycellSummary1.FixedHeight = 22;
                            mycellSummary1.Border = 0;
                            mytableSummary1.AddCell(mycellSummary1);

                            mycellSummary1 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                            mycellSummary1.FixedHeight = 22;
                            mycellSummary1.HorizontalAlignment = Element.ALIGN_CENTER;
                            mycellSummary1.Border = 0;
                            mytableSummary1.AddCell(mycellSummary1);
                            mycellSummary1 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                            mycellSummary1.FixedHeight = 22;
                            mycellSummary1.HorizontalAlignment = Element.ALIGN_CENTER;
                            mycellSummary1.Border = 0;
                            mytableSummary1.AddCell(mycellSummary1);
                            mycellSummary1 = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" + Supplycounttemp.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontBlack1));
                            mycellSummary1.FixedHeight = 22;
                            mycellSummary1.HorizontalAlignment = Element.ALIGN_CENTER;
                            mycellSummary1.Border = 0;
                            mytableSummary1.AddCell(mycellSummary1);
                            ChannelNo2++;
                        }
                    }
                }
            }
            // A borderless parent table at full width holds the two summary tables side by side.
            // Both columns get getCellWidth(100, ...), so they have the same width.
            var summaryParentTbl = new PdfPTable(2);
            summaryParentTbl.WidthPercentage = 100;
            var summaryParentTblColl1 = new PdfPCell();
            var summaryParentTblColl2 = new PdfPCell();
            summaryParentTbl.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc), getCellWidth(100, pdfDoc) }); //Called getCellWidth function to split the whole column width                       
            // How the tables are placed depends on VDLParameterType. "0" shows the left table
            // beside either the right table (for DC) or a blank cell. "1" shows the right table
            // beside a blank cell. Any other value, such as "2", shows both tables.
            if (Session["VDLParameterType"].ToString() == "0")
            {
                // With VDLParameterType "0", no branch above adds cells to the right table, so for
                // DC it is placed with no rows and only the left table shows channel values.
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                {
                    summaryParentTblColl1.Border = 0;
                    summaryParentTblColl1.AddElement(mytableSummary);
                    summaryParentTbl.AddCell(summaryParentTblColl1);

                    summaryParentTblColl2.Border = 0;
                    summaryParentTblColl2.AddElement(mytableSummary1);
                    summaryParentTbl.AddCell(summaryParentTblColl2);
                    // The summary reaches pdfDoc only when this paragraph holding the parent table
                    // is added; each layout branch ends the same way.
                    Paragraph p = new Paragraph();
                    p.Add(summaryParentTbl);
                    pdfDoc.Add(p);
                }
                else
                {
                    summaryParentTblColl1.Border = 0;
                    summaryParentTblColl1.AddElement(mytableSummary);
                    summaryParentTbl.AddCell(summaryParentTblColl1);
                    // Other types replace the right table with a one-column table holding a single
                    // blank cell, so the second parent column still receives a cell.
                    mytableSummary1 = new PdfPTable(1);
                    mycellSummary = new PdfPCell(new Phrase("", fontBlack1));
                    mycellSummary.Border = 0;
                    mytableSummary1.AddCell(mycellSummary);
                    summaryParentTblColl2.Border = 0;
                    summaryParentTblColl2.AddElement(mytableSummary1);
                    summaryParentTbl.AddCell(summaryParentTblColl2);
                    Paragraph p = new Paragraph();
                    p.Add(summaryParentTbl);
                    pdfDoc.Add(p);
                }

            }
            else if (Session["VDLParameterType"].ToString() == "1")
            {
                // VDLParameterType "1" puts the right table in the first parent column. The left
                // table variable is then replaced by a one-cell blank table for the second column,
                // so left-table rows built above are not placed in the document.
                summaryParentTblColl1.Border = 0;
                summaryParentTblColl1.AddElement(mytableSummary1);
                summaryParentTbl.AddCell(summaryParentTblColl1);
                mytableSummary = new PdfPTable(1);
                // The cell variable is reused here. The cell already added to the parent keeps its
                // content, and this new blank cell goes into the small filler table.
                summaryParentTblColl1 = new PdfPCell(new Phrase("", fontBlack1));
                summaryParentTblColl1.Border = 0;
                mytableSummary.AddCell(summaryParentTblColl1);
                summaryParentTblColl2.Border = 0;
                summaryParentTblColl2.AddElement(mytableSummary);
                summaryParentTbl.AddCell(summaryParentTblColl2);
                Paragraph p = new Paragraph();
                p.Add(summaryParentTbl);
                pdfDoc.Add(p);
            }
            else
            {
                // Value "2", or any value other than "0" and "1", puts the left table in the first
                // column and the right table in the second. With "2", the right table was set to
                // right alignment earlier, so it sits against the outer edge of its column.
                summaryParentTblColl1.Border = 0;
                summaryParentTblColl1.AddElement(mytableSummary);
                summaryParentTbl.AddCell(summaryParentTblColl1);

                summaryParentTblColl2.Border = 0;
                summaryParentTblColl2.AddElement(mytableSummary1);
                summaryParentTbl.AddCell(summaryParentTblColl2);
                Paragraph p = new Paragraph();
                p.Add(summaryParentTbl);
                pdfDoc.Add(p);
            }
        }
    }
}
