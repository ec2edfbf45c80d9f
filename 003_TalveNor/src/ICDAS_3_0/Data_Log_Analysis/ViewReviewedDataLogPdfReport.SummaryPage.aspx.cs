using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewReviewedDataLogPdfReport : System.Web.UI.Page
    {
        private static double ToDoubleOrZero(object value)
        {
            return value == null || value == DBNull.Value ? 0 : Convert.ToDouble(value);
        }

        /// <summary>
        /// Adds the review table, a page break and the channel statistics to pdfDoc, which must
        /// already be open for Add to succeed. Table 0 must have at least one row, because
        /// Equipment Type is read from Rows[0] outside any guard. Table 1 is read by column
        /// position. Session VRDLParameterType must be set, since every check calls ToString on it.
        /// Type 1 places only the second statistics table. Type 0 places the first table, plus the
        /// second table for DC equipment. Any other value places both.
        /// </summary>
        private void CreateSummaryPage(Document pdfDoc, DataSet myDataset)
        {
            // Two fonts are underlined, one from each base font, and fontNor_12Bold uses the
            // normal style of bfFonts1. The underlined ones serve as column headings and
            // fontNor_12Bold as the review-table heading font.
            Font font_12Bold = new Font(bfFonts, 12, Font.UNDERLINE, Color.BLACK);
            Font fontNor_12Normal = new Font(bfFonts, 12, Font.NORMAL, Color.BLACK);
            Font fontNor_12Bold = new Font(bfFonts1, 12, Font.NORMAL, Color.BLACK);
            Font font_12Bold1 = new Font(bfFonts1, 12, Font.UNDERLINE, Color.BLACK);

            // n is the channel count. Every statistics loop below runs i from 1 to n and reads the
            // column SensorValue{i}.
            int n =0;
            try
            {
                // Any failure here sets n to 0: no rows, a DBNull value whose string is empty, or
                // text that is not an integer. In that case only the heading rows of the
                // statistics tables are drawn.
                n = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
            }

            catch (Exception)
            {
                n = 0;
            }

            PdfPTable Sen_table;
            PdfPCell Sen_cell = null;

            //Temp
            Sen_table = new PdfPTable(4);
            // This empty cell stays in Sen_cell when the type check before the temperature caption
            // fails. It is then added as that table's caption cell, which leaves the caption blank
            // for type 1.
            Sen_cell = new PdfPCell();
            Sen_table.WidthPercentage = 80;
            // The first column, which holds the caption or channel label, gets getCellWidth(8,
            // ...) and the three value columns get getCellWidth(6, ...). The table still takes 80
            // percent of the page width.
            Sen_table.SetTotalWidth(new float[] { getCellWidth(8, pdfDoc), getCellWidth(6, pdfDoc),
                getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc)});
            Sen_table.HorizontalAlignment = Element.ALIGN_LEFT;

            //Humidity
            PdfPTable Sen_table1 = new PdfPTable(4);
            PdfPCell Sen_cell1 = new PdfPCell();
            Sen_table1.WidthPercentage = 80;
            Sen_table1.SetTotalWidth(new float[] { getCellWidth(8, pdfDoc), getCellWidth(6, pdfDoc),
                getCellWidth(6, pdfDoc), getCellWidth(6, pdfDoc)});
            // For types 0 and 2 the second statistics table is right-aligned inside its layout
            // cell, and for any other type it is left-aligned.
            if (Session["VRDLParameterType"].ToString() == "0" || Session["VRDLParameterType"].ToString() == "2")
            {
                Sen_table1.HorizontalAlignment = Element.ALIGN_RIGHT;
            }
            else
            {
                Sen_table1.HorizontalAlignment = Element.ALIGN_LEFT;
            }

            //Revalidation table
            PdfPTable pptRv = new PdfPTable(5);
            pptRv.WidthPercentage = 100;
            // Five columns: record number, From, To, Reviewer and review Date.
            pptRv.SetTotalWidth(new float[] { getCellWidth(3, pdfDoc), getCellWidth(6, pdfDoc), 
                getCellWidth(6, pdfDoc), getCellWidth(6,pdfDoc),getCellWidth(6, pdfDoc)});

            // The heading spans two rows. The first row is Record (1 column), Record (2 columns)
            // and Review (2 columns), which adds up to 5 columns. The second row is No, From, To,
            // Reviewer and Date. The first cell has only top and left borders and the No cell only
            // a left border, so the first column reads as one heading across both rows.
            PdfPCell pcTemp = new PdfPCell(new Phrase("Record", fontNor_12Bold));
            pcTemp.Border = PdfPCell.TOP_BORDER | PdfPCell.LEFT_BORDER;
            pcTemp.FixedHeight = 22f; pcTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
            pptRv.AddCell(pcTemp);

            pcTemp = new PdfPCell(new Phrase("Record", fontNor_12Bold));
            pcTemp.Colspan = 2;
            pcTemp.Border = PdfPCell.BOX;
            pcTemp.FixedHeight = 22f; pcTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER; pptRv.AddCell(pcTemp);

            pcTemp = new PdfPCell(new Phrase("Review", fontNor_12Bold));
            pcTemp.Colspan = 2;
            pcTemp.Border = PdfPCell.BOX;
            pcTemp.FixedHeight = 22f; pcTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER; pptRv.AddCell(pcTemp);

            pcTemp = new PdfPCell(new Phrase("No", fontNor_12Bold));
            pcTemp.Border = PdfPCell.LEFT_BORDER;
            pcTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;  
            pcTemp.FixedHeight = 22f; pptRv.AddCell(pcTemp);

            pcTemp = new PdfPCell(new Phrase("From", fontNor_12Bold));
            pcTemp.Border = PdfPCell.BOX;
            pcTemp.FixedHeight = 22f; pcTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER; pptRv.AddCell(pcTemp);

            pcTemp = new PdfPCell(new Phrase("To", fontNor_12Bold));
            pcTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER; 
            pcTemp.Border = PdfPCell.BOX;
            pcTemp.FixedHeight = 22f; pptRv.AddCell(pcTemp);

            pcTemp = new PdfPCell(new Phrase("Reviewer", fontNor_12Bold));
            pcTemp.Border = PdfPCell.BOX;
            pcTemp.FixedHeight = 22f; pcTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER; pptRv.AddCell(pcTemp);

            pcTemp = new PdfPCell(new Phrase("Date", fontNor_12Bold));
            pcTemp.Border = PdfPCell.BOX;
            pcTemp.FixedHeight = 22f; pcTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER; pptRv.AddCell(pcTemp);

            // With no review rows, one row of five blank boxed cells is added so the table still
            // shows a body row under its headings.
            if (myDataset.Tables[1].Rows.Count == 0)
            {
                for (int j = 0; j < pptRv.NumberOfColumns; j++)
                {
                    pcTemp = new PdfPCell(new Phrase("", fontNor_12Normal));
                    pcTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    pcTemp.Border = PdfPCell.BOX;
                    pcTemp.FixedHeight = 22f; pptRv.AddCell(pcTemp);
                }
            }
            else
            {
                // i1 counts only the rows that are printed, so the record numbers stay consecutive
                // even when rows are skipped.
                int i1 = 1;
                for (int i = 0; i < myDataset.Tables[1].Rows.Count; i++)
                {
                    // Only rows whose column 3 is exactly "R" are printed. For example, rows
                    // marked R, X, R print as records 1 and 2. If rows exist but none is marked R,
                    // the table shows only its two heading rows.
                    if (myDataset.Tables[1].Rows[i][3].ToString() == "R")
                    {
                        pcTemp = new PdfPCell(new Phrase(i1.ToString(), fontNor_12Normal));
                        pcTemp.Border = PdfPCell.BOX;
                        pcTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;  pcTemp.FixedHeight = 22f;
                        pptRv.AddCell(pcTemp);

                        // Column 5 fills From, column 6 fills To, column 4 fills Reviewer and
                        // column 7 fills Date. Each date value goes through ToString and back
                        // through Convert.ToDateTime under the current culture. An empty value,
                        // which is what DBNull gives as a string, throws FormatException.
                        pcTemp = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[1].Rows[i][5].ToString()).ToString("dd-MM-yyyy HH:mm"),
                            fontNor_12Normal));
                        pcTemp.Border = PdfPCell.BOX;
                        pcTemp.FixedHeight = 22f; pcTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        pptRv.AddCell(pcTemp);

                        pcTemp = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[1].Rows[i][6].ToString()).ToString("dd-MM-yyyy HH:mm"),
                            fontNor_12Normal));
                        pcTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER; 
                        pcTemp.Border = PdfPCell.BOX;
                        pcTemp.FixedHeight = 22f; pptRv.AddCell(pcTemp);

                        pcTemp = new PdfPCell(new Phrase(myDataset.Tables[1].Rows[i][4].ToString(), fontNor_12Normal));
                        pcTemp.Border = PdfPCell.BOX;
                        pcTemp.FixedHeight = 22f; pcTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        pptRv.AddCell(pcTemp);

                        pcTemp = new PdfPCell(new Phrase(Convert.ToDateTime(myDataset.Tables[1].Rows[i][7].ToString()).ToString("dd-MM-yyyy HH:mm"),
                            fontNor_12Normal));
                        pcTemp.Border = PdfPCell.BOX;
                        pcTemp.FixedHeight = 22f; pcTemp.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        pptRv.AddCell(pcTemp);

                        i1 += 1;
                    }
                }
            }

            // The review table is added before the page break, so it always sits alone ahead of
            // the statistics.
            pdfDoc.Add(pptRv);

            // The channel statistics start on a fresh page.
            pdfDoc.NewPage();

            // Without braces, only the nested if/else choosing the caption is controlled by this
            // type check. The caption add and the Minimum/Maximum/Average headings that follow run
            // for every type. DC equipment gets the Upper Chamber caption and all other equipment
            // gets Temperature.
            if (Session["VRDLParameterType"].ToString() == "0" || Session["VRDLParameterType"].ToString() == "2")
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                    Sen_cell = new PdfPCell(new Phrase("Upper Chamber", setFont(bfFonts1, 11, Font.NORMAL)));
                else
                    Sen_cell = new PdfPCell(new Phrase("Temperature (ºC)", setFont(bfFonts1, 11, Font.NORMAL)));

                // This runs for every type. With type 1, Sen_cell is still the empty cell created
                // earlier, so the first table gets a blank caption.
                Sen_cell.FixedHeight = 22f; Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell);

                // These three underlined headings complete the first table's heading row of four
                // cells, matching its four columns.
                Sen_cell = new PdfPCell(new Phrase("Minimum", font_12Bold1));
                Sen_cell.FixedHeight = 22f; Sen_cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell);

                Sen_cell = new PdfPCell(new Phrase("Maximum", font_12Bold1));
                Sen_cell.FixedHeight = 22f; Sen_cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER; 
                Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell);

                Sen_cell = new PdfPCell(new Phrase("Average", font_12Bold1));
                Sen_cell.FixedHeight = 22f; Sen_cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER; 
                Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell);  

            // ch1 and ch2 number channels separately in each table, so each table's labels start
            // at Ch-1 whatever sensor index they show.
            int ch1 = 1, ch2 = 1;
            // This branch runs when humidity is requested (type 1 or 2) and the equipment text
            // contains any of the listed codes. Otherwise control goes to the later branch, which
            // handles type 0 and unlisted equipment.
            if ((myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CI") ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PS") ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("TC") ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("SHC") ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC") ||
                myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("VO")
                || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("LO")) && (Session["VRDLParameterType"].ToString() == "1" || Session["VRDLParameterType"].ToString() == "2"))
            {
                // For DC, PSH or CO equipment the sensors alternate between the two tables. For
                // the other listed codes every sensor goes to the first table.
                if ((myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC") ||
                        myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH")) ||
                        myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CO"))
                {
                    // DC equipment labels the second table Lower Chamber, and all other equipment
                    // in this branch labels it Humidity.
                    if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                        Sen_cell1 = new PdfPCell(new Phrase("Lower Chamber", setFont(bfFonts1, 11, Font.NORMAL)));
                    else
                        Sen_cell1 = new PdfPCell(new Phrase("Humidity(%RH)", setFont(bfFonts1, 11, Font.NORMAL)));

                    Sen_cell1.FixedHeight = 22f; Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1);

                    Sen_cell1 = new PdfPCell(new Phrase("Minimum", font_12Bold1));
                    Sen_cell1.FixedHeight = 22f; Sen_cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1);

                    Sen_cell1 = new PdfPCell(new Phrase("Maximum", font_12Bold1));
                    Sen_cell1.FixedHeight = 22f; Sen_cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER; 
                    Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1);

                    Sen_cell1 = new PdfPCell(new Phrase("Average", font_12Bold1));
                    Sen_cell1.FixedHeight = 22f; Sen_cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER; 
                    Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1);  
                    
                    // Odd sensor indices go to the first table and even ones to the second. With n
                    // = 4, SensorValue1 becomes Ch-1 and SensorValue3 becomes Ch-2 in the first
                    // table, while SensorValue2 becomes Ch-1 and SensorValue4 becomes Ch-2 in the
                    // second.
                    for (int i = 1; i <= n; i++)
                    {
                        if (i % 2 != 0)
                        {
                            Sen_cell = new PdfPCell(new Phrase("Ch-" + ch1.ToString(), fontNor_12Normal));
                            Sen_cell.FixedHeight = 22f; Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell);

                            // Compute aggregates the named column over every row of table 0, and
                            // that column must exist for the call to succeed. Math.Round uses
                            // banker's rounding by default, so 2.25 becomes 2.2 and 2.35 becomes
                            // 2.4, and "0.0" then prints one decimal place.
                            Sen_cell = new PdfPCell(new Phrase(Math.Round(ToDoubleOrZero(myDataset.Tables[0].Compute("MIN([SensorValue" +
                                i.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                            Sen_cell.FixedHeight = 22f; Sen_cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell); 

                            Sen_cell = new PdfPCell(new Phrase(Math.Round(ToDoubleOrZero(myDataset.Tables[0].Compute("MAX([SensorValue" +
                                i.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                            Sen_cell.FixedHeight = 22f; Sen_cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell); 

                            Sen_cell = new PdfPCell(new Phrase(Math.Round(ToDoubleOrZero(myDataset.Tables[0].Compute("AVG([SensorValue" +
                              i.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                            Sen_cell.FixedHeight = 22f;Sen_cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell);

                            ch1 += 1;
                        }
                        else
                        {
                            // Even sensor index, counted by ch2 for the second table's labels.
                            Sen_cell1 = new PdfPCell(new Phrase("Ch-" + ch2.ToString(), fontNor_12Normal));
                            Sen_cell1.FixedHeight = 22f; Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1);

                            Sen_cell1 = new PdfPCell(new Phrase(Math.Round(ToDoubleOrZero(myDataset.Tables[0].Compute("MIN([SensorValue" +
                               i.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                            Sen_cell1.FixedHeight = 22f; Sen_cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1); 

                            Sen_cell1 = new PdfPCell(new Phrase(Math.Round(ToDoubleOrZero(myDataset.Tables[0].Compute("MAX([SensorValue" +
                                i.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                            Sen_cell1.FixedHeight = 22f; Sen_cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1); 

                            Sen_cell1 = new PdfPCell(new Phrase(Math.Round(ToDoubleOrZero(myDataset.Tables[0].Compute("AVG([SensorValue" +
                              i.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                            Sen_cell1.FixedHeight = 22f; Sen_cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1);

                            ch2 += 1;
                        }
                    }
                }
                else
                {
                    // Every sensor goes to the first table. ch1 starts at 1 and rises with i, so
                    // the MIN and MAX calls, which use ch1, read the same column as the AVG call,
                    // which uses i.
                    for (int i = 1; i <= n; i++)
                    {
                        Sen_cell = new PdfPCell(new Phrase("Ch-" + ch1.ToString(), fontNor_12Normal));
                        Sen_cell.FixedHeight = 22f; Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell);

                        Sen_cell = new PdfPCell(new Phrase(Math.Round(ToDoubleOrZero(myDataset.Tables[0].Compute("MIN([SensorValue" +
                                ch1.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                        Sen_cell.FixedHeight = 22f; Sen_cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER; 
                        Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell); 

                        Sen_cell = new PdfPCell(new Phrase(Math.Round(ToDoubleOrZero(myDataset.Tables[0].Compute("MAX([SensorValue" +
                                ch1.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                        Sen_cell.FixedHeight = 22f; Sen_cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell); 

                        Sen_cell = new PdfPCell(new Phrase(Math.Round(ToDoubleOrZero(myDataset.Tables[0].Compute("AVG([SensorValue" +
                              i.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                        Sen_cell.FixedHeight = 22f; Sen_cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell);

                        ch1 += 1;
                        
                    }
                    // The second table gets one row of four blank borderless cells, so it has a
                    // full row of content beside the first table.
                    Sen_cell1 = new PdfPCell(new Phrase("", setFont(bfFonts,11,Font.BOLD)));
                    Sen_cell1.FixedHeight = 22f; Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1);

                    Sen_cell1 = new PdfPCell(new Phrase("", font_12Bold));
                    Sen_cell1.FixedHeight = 22f; Sen_cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1); 

                    Sen_cell1 = new PdfPCell(new Phrase("", font_12Bold));
                    Sen_cell1.FixedHeight = 22f; Sen_cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1); 

                    Sen_cell1 = new PdfPCell(new Phrase("", font_12Bold));
                    Sen_cell1.FixedHeight = 22f; Sen_cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1);
                }
            }
            else
            {
                // Reached when the type is 0, or when the equipment text contains none of the
                // codes checked above. Here the first table is filled, and the second table is
                // filled afterwards only for types 1 and 2.
                for (int i = 1; i <= n; i++)
                {
                    // "CO2" must match exactly, while the other codes only need to appear in the
                    // text. "HC" therefore also matches any text containing SHC.
                    if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "CO2" ||
                        myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("PSH") ||
                        myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("HC") ||
                        myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                    {
                        // For these equipment codes only odd sensor indices go to the first table.
                        // Even indices are skipped here and read by the humidity block below when
                        // the type asks for humidity.
                        if (i % 2 != 0)
                        {
                            Sen_cell = new PdfPCell(new Phrase("Ch-" + ch1.ToString(), fontNor_12Normal));
                            Sen_cell.FixedHeight = 22f; Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell);

                            Sen_cell = new PdfPCell(new Phrase(Math.Round(ToDoubleOrZero(myDataset.Tables[0].Compute("MIN([SensorValue" +
                                i.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                            Sen_cell.FixedHeight = 22f; Sen_cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell); 

                            Sen_cell = new PdfPCell(new Phrase(Math.Round(ToDoubleOrZero(myDataset.Tables[0].Compute("MAX([SensorValue" +
                                i.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                            Sen_cell.FixedHeight = 22f; Sen_cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell); 

                            Sen_cell = new PdfPCell(new Phrase(Math.Round(ToDoubleOrZero(myDataset.Tables[0].Compute("AVG([SensorValue" +
                              i.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                            Sen_cell.FixedHeight = 22f; Sen_cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell);

                            ch1 += 1;                            
                        }
                    }
                    else
                    {
                        // Every sensor index becomes a channel row in the first table.
                        Sen_cell = new PdfPCell(new Phrase("Ch-" + ch1.ToString(), fontNor_12Normal));
                        Sen_cell.FixedHeight = 22f; Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell);

                        Sen_cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" +
                                i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" +
                                i.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                        Sen_cell.FixedHeight = 22f; Sen_cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell); 

                        Sen_cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" +
                                i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" +
                                i.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                        Sen_cell.FixedHeight = 22f; Sen_cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell); 

                        Sen_cell = new PdfPCell(new Phrase(Math.Round(Convert.ToDouble(myDataset.Tables[0].Compute("AVG([SensorValue" +
                              i.ToString() + "])", string.Empty).ToString() == "" ? "0" : myDataset.Tables[0].Compute("AVG([SensorValue" +
                              i.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                        Sen_cell.FixedHeight = 22f; Sen_cell.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                        Sen_cell.Border = PdfPCell.NO_BORDER; Sen_table.AddCell(Sen_cell);

                        ch1 += 1;                       
                    }
                }

                // For types 1 and 2 the second table gets a Humidity caption and the even-indexed
                // sensors. For type 0 it gets no cells in this branch.
                if (Session["VRDLParameterType"].ToString() == "1" || Session["VRDLParameterType"].ToString() == "2")
                {
                    Sen_cell1 = new PdfPCell(new Phrase("Humidity (%RH)", setFont(bfFonts1, 11, Font.NORMAL)));
                    Sen_cell1.FixedHeight = 22f; Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1);

                    Sen_cell1 = new PdfPCell(new Phrase("Minimum", font_12Bold1));
                    Sen_cell1.FixedHeight = 22f; Sen_cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                    Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1);

                    Sen_cell1 = new PdfPCell(new Phrase("Maximum", font_12Bold1));
                    Sen_cell1.FixedHeight = 22f; Sen_cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER; 
                    Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1);

                    Sen_cell1 = new PdfPCell(new Phrase("Average", font_12Bold1));
                    Sen_cell1.FixedHeight = 22f; Sen_cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER; 
                    Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1);

                    // ch2 starts again at 1 so the humidity channels are labelled Ch-1, Ch-2 and
                    // so on.
                    ch2 = 1;
                    for (int i = 1; i <= n; i++)
                    {
                        // Only even indices are read here, whichever equipment branch ran above.
                        // For equipment outside the odd-only list, an even sensor appears in both
                        // tables. For example, with n = 2 and type 2, SensorValue2 is Ch-2 in the
                        // first table and Ch-1 here.
                        if (i % 2 == 0)
                        {
                            Sen_cell1 = new PdfPCell(new Phrase("Ch-" + ch2.ToString(), fontNor_12Normal));
                            Sen_cell1.FixedHeight = 22f; Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1);

                            Sen_cell1 = new PdfPCell(new Phrase(Math.Round(ToDoubleOrZero(myDataset.Tables[0].Compute("MIN([SensorValue" +
                                i.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                            Sen_cell1.FixedHeight = 22f; Sen_cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1); 

                            Sen_cell1 = new PdfPCell(new Phrase(Math.Round(ToDoubleOrZero(myDataset.Tables[0].Compute("MAX([SensorValue" +
                                i.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                            Sen_cell1.FixedHeight = 22f; Sen_cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1); 

                            Sen_cell1 = new PdfPCell(new Phrase(Math.Round(ToDoubleOrZero(myDataset.Tables[0].Compute("AVG([SensorValue" +
                              i.ToString() + "])", string.Empty)), 1).ToString("0.0"), fontNor_12Normal));
                            Sen_cell1.FixedHeight = 22f; Sen_cell1.HorizontalAlignment = PdfPCell.ALIGN_CENTER;
                            Sen_cell1.Border = PdfPCell.NO_BORDER; Sen_table1.AddCell(Sen_cell1);

                            ch2 +=1 ;
                        }
                    }   
                }
            }
            // The final layout is one row of two borderless cells, and each statistics table is
            // nested inside one of them so the two tables can sit side by side.
            PdfPTable pptrvandtable = new PdfPTable(2);
            pptrvandtable.WidthPercentage = 100;
            var ptTable = new PdfPCell();
            var ptRevTable = new PdfPCell();
            // Both columns get the same argument, so the two cells are given equal widths within
            // 100 percent of the page.
            pptrvandtable.SetTotalWidth(new float[] { getCellWidth(100, pdfDoc), getCellWidth(100, pdfDoc) });

            // Type 0 shows temperature. Only DC equipment keeps the second table, and with type 0
            // nothing above adds cells to it.
            if (Session["VRDLParameterType"].ToString() == "0")
            {
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                {
                    ptTable.Border = 0;
                    ptTable.AddElement(Sen_table);
                    pptrvandtable.AddCell(ptTable);
                    ptRevTable.Border = 0;
                    ptRevTable.AddElement(Sen_table1);
                    pptrvandtable.AddCell(ptRevTable);
                    Paragraph ppr1 = new Paragraph();
                    ppr1.Add(pptrvandtable);
                    pdfDoc.Add(ppr1);
                }
                else
                {
                    ptTable.Border = 0;
                    ptTable.AddElement(Sen_table);
                    pptrvandtable.AddCell(ptTable);
                    // The second table is replaced by a one-cell table holding an empty phrase.
                    // This keeps the two-column row filled while leaving the right side blank.
                    Sen_table1 = new PdfPTable(1); Sen_cell1 = new PdfPCell(new Phrase("", fontNor_12Normal));
                    Sen_cell1.Border = 0; Sen_table1.AddCell(Sen_cell1);
                    ptRevTable.Border = 0;
                    ptRevTable.AddElement(Sen_table1);
                    pptrvandtable.AddCell(ptRevTable);
                    Paragraph ppr = new Paragraph();
                    ppr.Add(pptrvandtable);
                    pdfDoc.Add(ppr);
                }
            }

            else if (Session["VRDLParameterType"].ToString() == "1")
            {
                // Type 1 places the second (humidity) table on the left, and a blank one-cell
                // table replaces the first table on the right. The first table built above is not
                // used.
                ptTable.Border = 0;
                ptTable.AddElement(Sen_table1);
                pptrvandtable.AddCell(ptTable);
                Sen_table = new PdfPTable(1); Sen_cell = new PdfPCell(new Phrase("", fontNor_12Normal));
                Sen_cell.Border = 0; Sen_table.AddCell(Sen_cell);
                ptRevTable.Border = 0;
                ptRevTable.AddElement(Sen_table);
                pptrvandtable.AddCell(ptRevTable);
                Paragraph per = new Paragraph();
                per.Add(pptrvandtable);
                pdfDoc.Add(per);
            }
            else
            {
                // Type 2 and any other value place both tables side by side, the first on the left
                // and the second on the right.
                ptTable.Border = 0;
                ptTable.AddElement(Sen_table);
                pptrvandtable.AddCell(ptTable);
                ptRevTable.Border = 0;
                ptRevTable.AddElement(Sen_table1);
                pptrvandtable.AddCell(ptRevTable);
                Paragraph per = new Paragraph();
                per.Add(pptrvandtable);
                pdfDoc.Add(per);
            }
        }
    }
}
