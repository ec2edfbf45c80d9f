/*
 * Builds a landscape A4 PDF report from the SMS log and streams it inline to the browser.
 * Page_Load fills default filter values in session. The button click runs GeneratePDF, which reads
 * the filters from session, calls a stored procedure through the data layer and attaches a
 * PdfWriter with a page-event helper to the response stream. It then lays the rows out either as
 * one flat table or as one table per group, one group to a page. The nested helper draws the
 * header, the footer and a "Page N of M" counter on every page, and writes M into a shared
 * template when the document closes. Derived pages change the procedure and add parameters through
 * two virtual properties.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;

using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

using System.Data;
using System.Data.SqlClient;
using iTextSharp.text;
using Image = iTextSharp.text.Image;
using iTextSharp.text.pdf;

namespace TalveNor.ICDAS_3_0
{
    public partial class SmsAuditTrailPdfReport : System.Web.UI.Page
    {
        #region Variables
        /// <summary>
        /// Created in GeneratePDF. getCellWidth reads its page size and margins, so it must exist
        /// before any column widths are computed.
        /// </summary>
        Document pdfDoc;
        /// <summary>
        /// Rotated A4 is 842 by 595 points, so the usable width between the two 40-point margins is
        /// 762 points.
        /// </summary>
        Rectangle pageSize = PageSize.A4.Rotate();
        float marginLeft = 40f;
        float marginRight = 40f;
        /// <summary>
        /// The 135-point top margin keeps table content below the header that the page helper
        /// draws. The lowest header line sits 125 points from the top.
        /// </summary>
        float marginTop = 135f;
        /// <summary>
        /// GetBottom(60) is 60 points above the page edge. The footer text therefore lands at 25
        /// and 37 points and the footer rule at 48, all inside this margin.
        /// </summary>
        float marginBottom = 60f;

        /// <summary>
        /// Size of the table cell text. It is copied into the page helper together with
        /// intFontSize, which sizes the header and footer text.
        /// </summary>
        float pdfTableFont = 11;
        int intFontSize = 11;
        /// <summary>
        /// Regular Times Roman in Windows-1252, not embedded, used for cell values and most header
        /// and footer text. bfFonts1 is the bold face used for labels, column titles and group
        /// titles.
        /// </summary>
        private BaseFont bfFonts = BaseFont.CreateFont(BaseFont.TIMES_ROMAN, BaseFont.CP1252, false);
        private BaseFont bfFonts1 = BaseFont.CreateFont(BaseFont.TIMES_BOLD, BaseFont.CP1252, false);

        string recordsFrom = string.Empty;
        string recordsTo = string.Empty;
        string reportdate = string.Empty;
        string ReportDisplayDateTime = string.Empty;
        string ReportDisplayHeaderFooterNote = string.Empty;

        GeneralFunction objGeneralFunction = new GeneralFunction();        
        #endregion

        /// <summary>The log the report reads (EmailAuditTrailPdfReport reads the e-mail log).</summary>
        protected virtual string ReportProcedure { get { return "SMSLog_Rpt"; } }

        /// <summary>Filters the report adds to the SMS log's (EmailAuditTrailPdfReport: subject and address).</summary>
        protected virtual IEnumerable<SqlParameter> ReportParameters { get { return Enumerable.Empty<SqlParameter>(); } }

        #region Page Load
        /// <summary>
        /// Without BranchId in session, only the session image is shown. Otherwise, only missing
        /// keys get a default, so values already placed by the calling page are kept. GeneratePDF
        /// also calls ToString on SMSATSMSMsg, SMSATSMSStatus, SMSATReportType, SMSATReportName,
        /// CompanyName and UserName, which are not defaulted here, so these must be set before the
        /// button is clicked.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            if (Session["BranchId"] == null)
            {
                imgSession.Visible = true;
            }
            else
            {
                if (Session["SMSATOrderBy"] == null) { Session["SMSATOrderBy"] = "0"; }
                if (Session["SMSATFilterParameter"] == null) { Session["SMSATFilterParameter"] = string.Empty; }
                if (Session["SMSATUserList"] == null) { Session["SMSATUserList"] = string.Empty; }
                if (Session["SMSATEquipmentName"] == null) { Session["SMSATEquipmentName"] = string.Empty; }

                if (Session["SMSATEquipmentName"] == null) { Session["SMSATEquipmentName"] = string.Empty; }
                if (Session["SMSATToAddress"] == null) { Session["SMSATToAddress"] = string.Empty; }

                if (Session["SMSATReportFromDate"] == null) { Session["SMSATReportFromDate"] = string.Empty; }
                if (Session["SMSATReportToDate"] == null) { Session["SMSATReportToDate"] = string.Empty; }
            }
        }
        #endregion

        #region Button Events
        /// <summary>
        /// GeneratePDF writes the PDF and ends the response, so no page markup follows the click.
        /// </summary>
        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            GeneratePDF();
        }
        #endregion

        #region Methods

        /// <summary>
        /// Returns a black font built from the given base font, size and style value.
        /// </summary>
        protected iTextSharp.text.Font setFont(BaseFont bfFonts, float fontSize, int Bold)
        {
            iTextSharp.text.Font font = new iTextSharp.text.Font(bfFonts, fontSize, Bold, iTextSharp.text.Color.BLACK);

            return font;
        }
        
        /// <summary>
        /// Builds the parameter list from session and runs ReportProcedure. The first result table
        /// then feeds both the header (records range) and the body (ReportContent). The layout is
        /// chosen from SMSATReportType.
        /// </summary>
        protected void GeneratePDF()
        {
            CALVIVIO_DataLayer dlayer = new CALVIVIO_DataLayer();

            List<SqlParameter> Parameterlist = new List<SqlParameter>();
            DataSet myDataset = new DataSet();


            // The database is chosen in priority order: main, then archive, then history. If none
            // of these keys is set, the data layer keeps its own default.
            if (Session["IsMainDatabase"] != null)
                dlayer.strDBDatabaseName = Session["IsMainDatabase"].ToString();

            else if (Session["IsArchiveDatabase"] != null)
                dlayer.strDBDatabaseName = Session["IsArchiveDatabase"].ToString();

            else if (Session["IsHistoryDatabase"] != null)
                dlayer.strDBDatabaseName = Session["IsHistoryDatabase"].ToString();

            // Each value is passed as a string and typed by GetSqlParameter through the given
            // SqlDbType and size. A missing BranchId key throws a NullReferenceException here.
            Parameterlist.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));

            // Both dates are passed as strings. CreateHeaderFooter later parses the same session
            // values with Convert.ToDateTime, so they must hold parseable dates.
            Parameterlist.Add(objGeneralFunction.GetSqlParameter("@ReportFromDate", Session["SMSATReportFromDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));

            Parameterlist.Add(objGeneralFunction.GetSqlParameter("@ReportToDate", Session["SMSATReportToDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
            Parameterlist.Add(objGeneralFunction.GetSqlParameter("@EquipmentName", Session["SMSATEquipmentName"].ToString(), SqlDbType.VarChar, 4000, ParameterDirection.Input));
            // @FilterParameter takes its value from SMSATSMSMsg, not from the SMSATFilterParameter
            // key that Page_Load defaults.
            Parameterlist.Add(objGeneralFunction.GetSqlParameter("@FilterParameter", Session["SMSATSMSMsg"].ToString(), SqlDbType.VarChar, 100, ParameterDirection.Input));
            Parameterlist.Add(objGeneralFunction.GetSqlParameter("@SMSStatus", Session["SMSATSMSStatus"].ToString(), SqlDbType.Int, 0, ParameterDirection.Input));

            // @IsSystemSMS is 1 only for report type "S". Types "D" and "E" both send 0.
            if (Session["SMSATReportType"].ToString() == "S")
            {
                Parameterlist.Add(objGeneralFunction.GetSqlParameter("@IsSystemSMS", 1, SqlDbType.VarChar, 100, ParameterDirection.Input));
            }
            else
            {
                Parameterlist.Add(objGeneralFunction.GetSqlParameter("@IsSystemSMS", 0, SqlDbType.VarChar, 100, ParameterDirection.Input));
            }
            // Page_Load defaults the sort key to "0" when none was chosen.
            Parameterlist.Add(objGeneralFunction.GetSqlParameter("@OrderBy", Session["SMSATOrderBy"].ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));

            // Parameters from a derived page are appended after the fixed ones. The base page adds
            // none.
            Parameterlist.AddRange(ReportParameters);

            myDataset = dlayer.GetDataSet(ReportProcedure, Parameterlist.ToArray(), string.Empty);

            // Column positions matter downstream. Columns 1 and 2 of the first and last rows form
            // the records range, column 3 is the grouping key for type "E", and type "S" needs
            // columns named EquipmentName and Mobile User Name.
            DataTable reportData = myDataset.Tables[0];

            if (myDataset == null)
            {
                imgProcess.Visible = false;
                imgDataSet.Visible = true;
            }
            else
            {
                // The document gets the landscape page size and margins here but is opened later,
                // in CreateHeaderFooter.
                pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);

                // Headers are set before any PDF bytes reach the output stream. The inline
                // disposition lets the browser show the file rather than save it.
                Response.ContentType = "application/pdf";
                Response.AddHeader("content-disposition", "inline;filename=EquipmentAuditTrailReport.pdf");
                Response.Cache.SetCacheability(HttpCacheability.NoCache);

                // Must run before ReportContent: it binds the writer to the response and opens the
                // document, and content can be added only to an open document.
                CreateHeaderFooter(myDataset);

                // Type "D" is a flat table with no title, "S" is a flat table without the
                // EquipmentName column, and "E" groups by column 3 with an "Equipment Name : "
                // title per group. Any other value adds no table.
                if (Session["SMSATReportType"].ToString() == "D")
                {
                    ReportContent(reportData, pdfDoc, -1, string.Empty);
                }
                else if (Session["SMSATReportType"].ToString() == "S")
                {
                    ReportContent(reportData, pdfDoc, -1, "System SMS : ");
                }
                else if (Session["SMSATReportType"].ToString() == "E")
                {
                    ReportContent(reportData, pdfDoc, 3, "Equipment Name : ");
                }

                // Close fires OnCloseDocument, which writes the total page count, then finishes
                // the PDF. Response.End stops the page from rendering HTML after the PDF bytes.
                pdfDoc.Close();
                myDataset.Dispose();
                Response.End();
            }
        }

        protected void CreateHeaderFooter(DataSet myDataset)
        {
            // The writer must be bound to the response stream before Open, or nothing is written
            // to the output.
            PdfWriter pdfWriter = PdfWriter.GetInstance(this.pdfDoc, Response.OutputStream);
            UserAuditTrailEventHelper pageEventHandler = new UserAuditTrailEventHelper();
            // The helper is attached before Open so its page events run from the first page
            // onward.
            pdfWriter.PageEvent = pageEventHandler;

            // Define the page header
            pageEventHandler.companyName = Session["CompanyName"].ToString();
            pageEventHandler.logoURL = "~/CompanyLogo/1_Logo_Small.png";
            pageEventHandler.reportType = Session["SMSATReportName"].ToString();
            // Shown as dd-MM-yyyy HH:mm. An empty session string, as set by Page_Load by default,
            // makes Convert.ToDateTime throw a FormatException.
            pageEventHandler.filterFrom = Convert.ToDateTime(Session["SMSATReportFromDate"]).ToString("dd-MM-yyyy HH:mm");
            pageEventHandler.filterTo = Convert.ToDateTime(Session["SMSATReportToDate"]).ToString("dd-MM-yyyy HH:mm");

            // A value of "1" hides the "Printed By" footer line. Any other value prints the user
            // name and the current time.
            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();
            reportdate = DateTime.Now.ToString("dd-MM-yyyy HH:mm");
            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));
            // The branch text holds the header note and the footer note separated by '@'. Index 1
            // below needs at least one '@', or an IndexOutOfRangeException is thrown.
            string[] ReportHeadFoot = ReportDisplayHeaderFooterNote.Split('@');

            // With no rows, the records range in the header prints as just the colon after each
            // label.
            if (myDataset.Tables[0].Rows.Count == 0)
            {
                pageEventHandler.recordsFrom = string.Empty;
                pageEventHandler.recordsTo = string.Empty;
            }
            else
            {
                // Joins columns 1 and 2 of the first row with a space, and the same columns of the
                // last row for recordsTo. If column 1 holds a day and column 2 a time, the header
                // reads "day time" for each end of the range.
                pageEventHandler.recordsFrom = myDataset.Tables[0].Rows[0][1].ToString() + " " + myDataset.Tables[0].Rows[0][2].ToString();
                pageEventHandler.recordsTo = myDataset.Tables[0].Rows[myDataset.Tables[0].Rows.Count - 1][1].ToString() +
                        " " + myDataset.Tables[0].Rows[myDataset.Tables[0].Rows.Count - 1][2].ToString();
            }
            // Only in this branch is ReportDisplaDateTimeVal set. Otherwise it stays null, and the
            // footer falls through to the "Printed By" text.
            if (ReportDisplayDateTime == "1")
            {
                pageEventHandler.printedBy = string.Empty;
                pageEventHandler.ReportDisplaDateTimeVal = ReportDisplayDateTime;
            }
            else
            {
                pageEventHandler.printedBy = Session["UserName"].ToString() + " on " + reportdate;
            }
            // Read from the ApplicationTitle app setting and drawn at the bottom right of every
            // page.
            pageEventHandler.softwareVersion = ConfigurationManager.AppSettings["ApplicationTitle"];
            pageEventHandler.headerNote = ReportHeadFoot[0].ToString();
            pageEventHandler.footerNote = ReportHeadFoot[1].ToString();

            pageEventHandler.pdfTableFont = this.pdfTableFont;
            pageEventHandler.bfFonts = this.bfFonts;
            pageEventHandler.bfFonts1 = this.bfFonts1;
            pageEventHandler.pdfTableFont = this.pdfTableFont;
            pageEventHandler.intFontSize = this.intFontSize;

            // Open the document to enable you to write to the document
            pdfDoc.Open();
            // Runs the helper's OnOpenDocument, which creates the header and footer templates that
            // the page events draw into.
            pageEventHandler.OnOpenDocument(pdfWriter, pdfDoc);
        }

        /// <summary>
        /// Writes the report body into the already-open document. When groupByColumnNo is -1 it
        /// builds one flat table. Otherwise it builds one table per distinct value of that column,
        /// each on its own page, with strGroupFormat before the value in the group title.
        /// </summary>
        private void ReportContent(DataTable myDataTable, Document pdfDoc, int groupByColumnNo, string strGroupFormat)
        {
            PdfPTable pdfTable;
            PdfPCell pdfCell;
            DataTable tempDataTable;
            bool blnEmptyAccessRights = false;

            if (Session["SMSATReportType"].ToString() == "D")
            {
            }
            else if (Session["SMSATReportType"].ToString() == "E")
            {
            }

            else if (Session["SMSATReportType"].ToString() == "S")
            {
                // For system messages the equipment column is dropped and the user column is
                // relabelled. Both columns must exist in the result, or these calls throw.
                myDataTable.Columns.Remove("EquipmentName");
                myDataTable.Columns["Mobile User Name"].ColumnName = "User Name";
            }

            if (groupByColumnNo == -1)
            {
                try
                {
                    // One PDF column per data column. The width arrays below must have exactly
                    // that many entries: 8 for "D" and 7 for "S" after the removal above.
                    pdfTable = new PdfPTable(myDataTable.Columns.Count);
                    pdfTable.WidthPercentage = 100;

                    if (Session["SMSATReportType"].ToString() == "D")
                    {
                        // Each argument is a percentage of the 762-point usable width. For
                        // example, getCellWidth(4) gives 762 × 4 / 100 = 30.48 points.
                        pdfTable.SetTotalWidth(new float[] { getCellWidth(4), getCellWidth(7), getCellWidth(8), getCellWidth(14), getCellWidth(17), getCellWidth(15), getCellWidth(21), getCellWidth(8) });
                    }
                    else if (Session["SMSATReportType"].ToString() == "S")
                    {
                        pdfTable.SetTotalWidth(new float[] { getCellWidth(4), getCellWidth(10), getCellWidth(6), getCellWidth(10), getCellWidth(10), getCellWidth(51), getCellWidth(8) });
                    }

                    for (int count = 0; count < myDataTable.Columns.Count; count++)
                    {
                        // First row: bold, centred column titles, 15 points high.
                        pdfCell = new PdfPCell(new Phrase(myDataTable.Columns[count].ToString(),
                        new iTextSharp.text.Font(bfFonts1, pdfTableFont, (int)iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                        pdfCell.FixedHeight = 15;
                        pdfCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        pdfTable.AddCell(pdfCell);
                    }
                    for (int count = 0; count < myDataTable.Columns.Count; count++)
                    {
                        // Second row: empty cells of zero height with no top border. It becomes
                        // the footer row set below.
                        pdfCell = new PdfPCell(new Phrase("",
                        new iTextSharp.text.Font(bfFonts, pdfTableFont, (int)iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                        pdfCell.FixedHeight = 0;
                        pdfCell.BorderWidthTop = 0;
                        pdfTable.AddCell(pdfCell);
                    }

                    if (myDataTable.Rows.Count > 0)
                    {
                        for (int row = 0; row < myDataTable.Rows.Count; row++)
                        {
                            for (int col = 0; col < myDataTable.Columns.Count; col++)
                            {
                                // Data cells have no top or bottom border, so rows run together
                                // inside one frame, and only the column lines separate them.
                                pdfCell = new PdfPCell(new Phrase(myDataTable.Rows[row][col].ToString(),
                                 new iTextSharp.text.Font(bfFonts, pdfTableFont, (int)iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                                pdfCell.BorderWidthBottom = 0;
                                pdfCell.BorderWidthTop = 0;
                                // Columns 0, 1, 2 and 4 are centred. The others keep the default
                                // left alignment.
                                if (col == 0 || col == 1 || col == 2 || col == 4)
                                    pdfCell.HorizontalAlignment = Element.ALIGN_CENTER;
                                pdfTable.AddCell(pdfCell);
                            }
                        }
                    }
                    else
                    {
                        // With no rows, a single blank 15-point row is added so the table frame
                        // still prints under the titles.
                        for (int count = 0; count < myDataTable.Columns.Count; count++)
                        {
                            pdfCell = new PdfPCell(new Phrase("",
                            new iTextSharp.text.Font(bfFonts, pdfTableFont, (int)iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                            pdfCell.FixedHeight = 15;
                            pdfCell.BorderWidthBottom = 0;
                            pdfCell.BorderWidthTop = 0;
                            pdfTable.AddCell(pdfCell);
                        }
                    }

                    // The first two rows repeat at the top of each page. FooterRows counts from
                    // the end of those header rows, so the empty zero-height row also repeats at
                    // the bottom of each page. That draws the bottom border the data cells leave
                    // out.
                    pdfTable.HeaderRows = 2;
                    pdfTable.FooterRows = 1;

                    pdfDoc.Add(pdfTable);

                }
                catch
                {
                    throw;
                }
            }
            else
            {
                DataTable groupByTable = null;

                try
                {
                    // With no rows, a blank row is added so exactly one group, and its titles,
                    // still print. The flag then blanks the serial number column for that row.
                    if (myDataTable.Rows.Count == 0)
                    {
                        DataRow emptymyDataTableRow = myDataTable.NewRow();
                        myDataTable.Rows.Add(emptymyDataTableRow);
                        blnEmptyAccessRights = true;                        
                        emptymyDataTableRow = null;                        
                    }
                    // Sorts ascending on the group column. The square brackets let column names
                    // that contain spaces work in the sort expression.
                    myDataTable.DefaultView.Sort = "[" + myDataTable.Columns[groupByColumnNo].ColumnName + "] " + "ASC";

                    tempDataTable = new DataTable();
                    for (int col = 0; col < myDataTable.Columns.Count - 1; col++)
                    {
                        tempDataTable.Columns.Add(myDataTable.Columns[col].ColumnName, myDataTable.Columns[col].GetType());
                    }

                    // ToTable with distinct set to true returns one row per distinct group value,
                    // in the sorted order of the view above.
                    groupByTable = myDataTable.DefaultView.ToTable(myDataTable.TableName, true, myDataTable.Columns[groupByColumnNo].ColumnName);

                    // The PDF table has one column fewer than the data, because the group column
                    // appears only in the group title.
                    pdfTable = new PdfPTable(myDataTable.Columns.Count - 1);
                    pdfTable.WidthPercentage = 100;
                    // Seven widths, so grouped data must have exactly eight columns.
                    pdfTable.SetTotalWidth(new float[] { getCellWidth(4), getCellWidth(7), getCellWidth(8), getCellWidth(17), getCellWidth(15), getCellWidth(35), getCellWidth(8) });

                    for (int row = 0; row < groupByTable.Rows.Count; row++)
                    {
                        // A blank group value, which is what the placeholder row gives, takes
                        // every row instead of filtering.
                        if (groupByTable.Rows[row][0].ToString() == "")
                            tempDataTable = myDataTable.Select().CopyToDataTable();
                        else
                            tempDataTable = myDataTable.Select("[" + myDataTable.Columns[groupByColumnNo].ColumnName + "]" + "=" + "'" + groupByTable.Rows[row][0].ToString().Replace("'", "''") + "'").CopyToDataTable();

                        // The group title is the prefix plus the group value from the first
                        // selected row, for example "Equipment Name : " followed by the value.
                        pdfCell = new PdfPCell(new Phrase(strGroupFormat + tempDataTable.Rows[0][groupByColumnNo].ToString(),
                        new iTextSharp.text.Font(bfFonts1, pdfTableFont, (int)iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                        pdfCell.FixedHeight = 15;
                        // The copied table has the same columns as the data, so this colspan
                        // equals the PDF column count and the title fills one whole row.
                        pdfCell.Colspan = tempDataTable.Columns.Count - 1;
                        pdfCell.Border = 0;
                        pdfTable.AddCell(pdfCell);
                        for (int count = 0; count < tempDataTable.Columns.Count; count++)
                        {
                            if (count != groupByColumnNo)
                            {
                                pdfCell = new PdfPCell(new Phrase(tempDataTable.Columns[count].ToString(),
                                new iTextSharp.text.Font(bfFonts1, pdfTableFont, (int)iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                                pdfCell.FixedHeight = 15;
                                pdfCell.HorizontalAlignment = Element.ALIGN_CENTER;
                                pdfTable.AddCell(pdfCell);
                            }
                        }

                        for (int count = 0; count < tempDataTable.Columns.Count; count++)
                        {
                            if (count != groupByColumnNo)
                            {
                                pdfCell = new PdfPCell(new Phrase("",
                                new iTextSharp.text.Font(bfFonts, pdfTableFont, (int)iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                                pdfCell.FixedHeight = 0;
                                pdfCell.BorderWidthTop = 0;
                                pdfTable.AddCell(pdfCell);
                            }
                        }

                        if (tempDataTable.Rows.Count > 0)
                        {
                            for (int drow = 0; drow < tempDataTable.Rows.Count; drow++)
                            {
                                for (int dcol = 0; dcol < tempDataTable.Columns.Count; dcol++)
                                {
                                    if (dcol != groupByColumnNo)
                                    {
                                        if (dcol == 0)
                                        {
                                            // Column 0 is replaced by a running number that
                                            // restarts at 1 in each group, so the third row of any
                                            // group shows 3. For the empty placeholder row it is
                                            // left blank.
                                            if (!blnEmptyAccessRights)
                                                pdfCell = new PdfPCell(new Phrase((drow + 1).ToString(), new iTextSharp.text.Font(bfFonts, pdfTableFont, (int)iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                                            else
                                            {
                                                pdfCell = new PdfPCell(new Phrase("", new iTextSharp.text.Font(bfFonts, pdfTableFont, (int)iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                                                pdfCell.FixedHeight = 15;
                                            }
                                        }
                                        else
                                            pdfCell = new PdfPCell(new Phrase(tempDataTable.Rows[drow][dcol].ToString(),
                                                      new iTextSharp.text.Font(bfFonts, pdfTableFont, (int)iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                                        pdfCell.BorderWidthBottom = 0;
                                        pdfCell.BorderWidthTop = 0;

                                        // Only data columns 0, 1 and 2 are centred in grouped
                                        // mode.
                                        if (dcol == 0 || dcol == 1 || dcol == 2)
                                            pdfCell.HorizontalAlignment = Element.ALIGN_CENTER;
                                        pdfTable.AddCell(pdfCell);
                                    }
                                }
                            }
                        }
                        else
                        {
                            for (int count = 0; count < tempDataTable.Columns.Count; count++)
                            {
                                if (count != groupByColumnNo)
                                {
                                    pdfCell = new PdfPCell(new Phrase("",
                                    new iTextSharp.text.Font(bfFonts, pdfTableFont, (int)iTextSharp.text.Font.NORMAL, iTextSharp.text.Color.BLACK)));
                                    pdfCell.FixedHeight = 15;
                                    pdfCell.BorderWidthBottom = 0;
                                    pdfCell.BorderWidthTop = 0;
                                    pdfTable.AddCell(pdfCell);
                                }
                            }

                        }
                        // Three header rows repeat on each page: the group title, the column
                        // titles and the empty row. As in the flat layout, the empty row also
                        // serves as the one footer row.
                        pdfTable.HeaderRows = 3;
                        pdfTable.FooterRows = 1;

                        pdfDoc.Add(pdfTable);

                        // Every group except the last is followed by a new page. Clearing the rows
                        // keeps the column widths but stops the next group from repeating the
                        // earlier rows.
                        if (row != groupByTable.Rows.Count - 1)
                        {
                            pdfDoc.NewPage();
                            pdfTable.Rows.Clear();
                        }
                    }
                }
                catch
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Method for get the cell width
        /// </summary>
        /// <param name="widthPercent"></param>
        /// <returns></returns>
        private float getCellWidth(int widthPercent)
        {
            // Returns that percentage of the page width minus both margins. For example, (842 −
            // 80) × 15 / 100 = 114.3 points.
            return ((this.pdfDoc.PageSize.Width - (pdfDoc.LeftMargin + pdfDoc.RightMargin)) * widthPercent) / 100;
        }
        #endregion

        /// <summary>
        /// Page-event helper that draws text straight onto each page outside the margins.
        /// CreateHeaderFooter must fill its public fields before the document opens, because
        /// OnStartPage reads them on the first page.
        /// </summary>
        public class UserAuditTrailEventHelper : PdfPageEventHelper
        {
            // Define attribute fields for document header.

            public string companyName = string.Empty;
            public string logoURL = string.Empty;
            public string reportType = string.Empty;
            public string filterFrom = string.Empty;
            public string filterTo = string.Empty;
            public string recordsFrom = string.Empty;
            public string recordsTo = string.Empty;
            public string printedBy = string.Empty;

            /// <summary>
            /// Both content handles are set to the writer's DirectContent in OnOpenDocument, so
            /// header and footer drawing share one layer.
            /// </summary>
            PdfContentByte headerPdfCB;
            PdfContentByte footerPdfcb;
            PdfTemplate headerTemplate;
            /// <summary>
            /// A 50-by-50 template placed on every page before the total page count is known.
            /// OnCloseDocument writes the count into it once.
            /// </summary>
            PdfTemplate footerTemplate;
            
            public int intFontSize;
            public float pdfTableFont;

            string text;
            public string ReportDisplaDateTimeVal;

            public string softwareVersion = string.Empty;
            public string headerNote = string.Empty;
            public string footerNote = string.Empty;
            public BaseFont bfFonts;
            public BaseFont bfFonts1;
            Image imghead;

            private float currentLine_X_Size;
            private float currentLine_Y_Size;
            private float pageNo_X_Size;


            /// <summary>
            /// Must run before the first page starts, because OnStartPage and OnEndPage dereference
            /// these handles and templates.
            /// </summary>
            public override void OnOpenDocument(PdfWriter writer, Document document)
            {
                headerPdfCB = writer.DirectContent;
                headerTemplate = headerPdfCB.CreateTemplate(50, 50);

                footerPdfcb = writer.DirectContent;
                footerTemplate = footerPdfcb.CreateTemplate(50, 50);
            }

            /// <summary>
            /// Header positions are measured down from the top edge, which is 595 points high on
            /// rotated A4. The company name is at 40, the header note at 55, the rule at 70, the
            /// report name at 85, the filters at 105 and the records range at 125.
            /// </summary>
            public override void OnStartPage(PdfWriter writer, Document document)
            {
                base.OnStartPage(writer, document);
                
                #region Header
                text = companyName;

                // Centres the bold company name at 2 points above the base size. A 200-point-wide
                // name starts at (842 − 200) / 2 = 321.
                currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(companyName, intFontSize + 2)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(40);

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();

                // The logo is loaded from the app-relative path on every page. Its lower-left
                // corner is set so its right edge meets the right margin and its bottom sits 69
                // points below the top.
                imghead = Image.GetInstance(HttpContext.Current.Server.MapPath(logoURL));
                imghead.SetAbsolutePosition(document.PageSize.Width - imghead.Width - document.RightMargin, document.PageSize.GetTop(69));
                headerPdfCB.AddImage(imghead);



                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);


                text = headerNote;
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(headerNote, intFontSize)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(55);
              

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
               
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // A half-point rule 70 points below the top, running from the left margin to 4
                // points past the right margin.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(70));
                
                headerPdfCB.Stroke();

                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(85);
                text = reportType;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size = 0;
                currentLine_Y_Size = document.PageSize.GetTop(105);
                currentLine_X_Size = document.LeftMargin;
                text = "Filter From";

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                

                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                // The value starts after the label width plus a 25-point gap.
                currentLine_X_Size += 25;
                headerPdfCB.BeginText();
                text = ": " + filterFrom;

                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                // The second column of labels starts 240 points right of the left margin, at x =
                // 280.
                currentLine_X_Size = document.LeftMargin + 240;
                headerPdfCB.BeginText();
                text = "Filter To";
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                currentLine_X_Size += 38;
                headerPdfCB.BeginText();
                text = ": " + filterTo;

                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size = 0;
                currentLine_Y_Size = document.PageSize.GetTop(125);
                currentLine_X_Size = document.LeftMargin;
                text = "Records From";
                
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();
                currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize);
                currentLine_X_Size += 10;
                
                text = ": " + recordsFrom;
               
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size = document.LeftMargin + 240;
                text = "Records To";
                
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                currentLine_X_Size += 25;
                text = ": " + recordsTo;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(85);
                text = reportType;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                #endregion

                #region Fooer
                // With the "1" setting, the centred footer text is empty, so nothing visible is
                // drawn on that line.
                if (ReportDisplaDateTimeVal == "1")
                    text = string.Empty;
                else
                    text = "Printed By - " + printedBy;
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(text, intFontSize)) / 2;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
               
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
               
                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);



                // document.Right is 842 − 40 = 802, so the app title starts at x = 742.
                currentLine_X_Size = document.Right - 60;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
                text = softwareVersion;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);



                currentLine_X_Size = document.LeftMargin;
                // The footer note sits 37 points above the bottom edge, between the rule and the
                // printed-by line.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 23;

                text = footerNote;

                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                headerPdfCB.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // GetBottom(60 − 12) puts the footer rule 48 points above the bottom edge.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.Stroke();
                #endregion

                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));
            }

            /// <summary>
            /// Writes "Page N of " at the left of the footer line, then places the shared template
            /// right after that text. The total is filled in at close.
            /// </summary>
            public override void OnEndPage(PdfWriter writer, Document document)
            {
                base.OnEndPage(writer, document);

                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;

                text = "Page " + writer.PageNumber.ToString()+" of ";

                footerPdfcb.BeginText();
                footerPdfcb.SetFontAndSize(bfFonts, intFontSize);
                footerPdfcb.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerPdfcb.ShowText(text);
                footerPdfcb.EndText();
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                pageNo_X_Size = currentLine_X_Size;
                // The x offset equals the width of "Page N of ", so the total follows the text
                // directly, for example "Page 3 of " then the template.
                footerPdfcb.AddTemplate(footerTemplate, document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize), document.PageSize.GetBottom(document.BottomMargin) - 35);
            }

            /// <summary>
            /// Runs once when the document closes. The total page count written into the shared
            /// template appears on every page where the template was placed.
            /// </summary>
            public override void OnCloseDocument(PdfWriter writer, Document document)
            {
                base.OnCloseDocument(writer, document);

                currentLine_X_Size = 0;
                currentLine_Y_Size = 0;

                footerTemplate.BeginText();
                // Writes PageNumber minus one into the template. For example, a PageNumber of 6 at
                // this point puts "5" after every "Page N of ".
                text = (writer.PageNumber-1).ToString();
                footerTemplate.SetFontAndSize(bfFonts,intFontSize);
                footerTemplate.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerTemplate.ShowText(text);
                footerTemplate.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
            }
        }
    }
}
