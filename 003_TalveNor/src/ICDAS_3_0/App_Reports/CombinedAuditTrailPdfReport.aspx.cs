/*
 * Builds an audit trail report from a stored procedure and streams it as a PDF into the HTTP
 * response. Page_Load stops with imgSession shown when there is no BranchId in session, and
 * otherwise fills in defaults for the filter keys. The button click runs GeneratePDF, which reads
 * the filters from session, runs the query, sets the response headers and then calls
 * CreateHeaderFooter and ReportContent in that order. CreateHeaderFooter binds the PDF writer to
 * the response, attaches the nested page-event helper and opens the document, so ReportContent
 * must run after it. ReportContent lays out either one flat table or a run of per-login tables,
 * each on its own page. The helper draws the header and footer on every page and writes the total
 * page count when the document closes.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using iTextSharp.text;
using iTextSharp.text.pdf;
using iTextSharp.text.html.simpleparser;
using System.Threading;

namespace TalveNor.ICDAS_3_0.App_Reports
{
    public partial class CombinedAuditTrailPdfReport : System.Web.UI.Page
    {
        Document pdfDoc;
        /// <summary>
        /// A4 turned to landscape, so the page is 842 points wide and 595 high; every header and
        /// footer position in the page-event helper is measured against this size.
        /// </summary>
        Rectangle pageSize = PageSize.A4.Rotate();
        /// <summary>
        /// The 135-point top margin keeps table rows clear of the header block, whose lowest line
        /// sits 125 points below the top edge. The 60-point bottom margin leaves room for the
        /// footer lines drawn between 25 and 48 points above the bottom edge.
        /// </summary>
        float marginLeft = 40, marginRight = 40, marginTop = 135, marginBottom = 60;

        /// <summary>
        /// pdfTableFont sizes the table text and intFontSize sizes the header and footer text; the
        /// company name is drawn two points larger.
        /// </summary>
        float pdfTableFont = 11;
        int intFontSize = 11;
        /// <summary>
        /// Both fonts use CP1252 encoding and are not embedded, so report text is encoded as
        /// CP1252. bfFonts is regular and bfFonts1 is bold.
        /// </summary>
        BaseFont bfFonts = BaseFont.CreateFont(BaseFont.TIMES_ROMAN, BaseFont.CP1252, false);
        BaseFont bfFonts1 = BaseFont.CreateFont(BaseFont.TIMES_BOLD, BaseFont.CP1252, false);

        string recordsFrom = string.Empty;
        string recordsTo = string.Empty;

        string reportdate = string.Empty;
        string ReportDisplayDateTime = string.Empty;
        string ReportDisplayHeaderFooterNote = string.Empty;
        GeneralFunction objGeneralFunction = new GeneralFunction();

        protected void Page_Load(object sender, EventArgs e)
        {
            // Without a BranchId the session is treated as expired: the imgSession marker is shown
            // and nothing else runs.
            if (Session["BranchId"] == null)
            { imgSession.Visible = true; return; }
            else
            {
                // These defaults make later ToString calls on these keys succeed.
                // CATReportBranchId, CATReportType, CATReportName, CompanyName and UserName are
                // not defaulted, so a missing one throws inside GeneratePDF and lands in its
                // catch.
                if (Session["CATOrderBy"] == null)
                    Session["CATOrderBy"] = "0";

                if (Session["CATFilterParameter"] == null)
                    Session["CATFilterParameter"] = string.Empty;

                if (Session["CATUserList"] == null)
                    Session["CATUserList"] = string.Empty;

                if (Session["CATReportFromDate"] == null)
                    Session["CATReportFromDate"] = string.Empty;

                if (Session["CATReportToDate"] == null)
                    Session["CATReportToDate"] = string.Empty;
            }
        }

        protected void Page_LoadComplete(object sender, EventArgs e)
        {
            
        }

        /// <summary>
        /// Wraps a BaseFont in a black Font. Bold is the iText style flag passed straight through.
        /// </summary>
        protected Font setFont(BaseFont bfFonts, float fontSize, int Bold)
        {
            Font boldFont = new Font(bfFonts, fontSize, Bold, iTextSharp.text.Color.BLACK);
            return boldFont;
        }

        /// <summary>
        /// Runs the whole report request: it loads the data, prepares the response, opens the
        /// document through CreateHeaderFooter, adds the body through ReportContent, then closes
        /// and flushes. Any exception clears the response and shows imgDataSet instead of a PDF.
        /// </summary>
        protected void GeneratePDF()
        {
            Thread.Sleep(5000);

            try
            {
                CALVIVIO_DataLayer calvivioDataLayer = new CALVIVIO_DataLayer();
                List<System.Data.SqlClient.SqlParameter> sp = new List<System.Data.SqlClient.SqlParameter>();
           
                System.Data.DataSet dsSQL = new System.Data.DataSet();

                // The database is chosen by precedence: main first, then archive, then history. If
                // none of these keys is set, the data layer keeps its own default name.
                if (Session["IsMainDatabase"] != null)
                    calvivioDataLayer.strDBDatabaseName = Session["IsMainDatabase"].ToString();
                else if (Session["IsArchiveDatabase"] != null)
                    calvivioDataLayer.strDBDatabaseName = Session["IsArchiveDatabase"].ToString();
                else if (Session["IsHistoryDatabase"] != null)
                    calvivioDataLayer.strDBDatabaseName = Session["IsHistoryDatabase"].ToString();

                // The four filters are passed as typed parameters. The user list is a single
                // string of up to 4000 characters.
                sp.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["CATReportBranchId"].ToString(), System.Data.SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
                sp.Add(objGeneralFunction.GetSqlParameter("@ReportFromDate", Session["CATReportFromDate"].ToString(), System.Data.SqlDbType.DateTime, 0, System.Data.ParameterDirection.Input));
                sp.Add(objGeneralFunction.GetSqlParameter("@ReportToDate", Session["CATReportToDate"].ToString(), System.Data.SqlDbType.DateTime, 0, System.Data.ParameterDirection.Input));
                sp.Add(objGeneralFunction.GetSqlParameter("@UserList", Session["CATUserList"].ToString(), System.Data.SqlDbType.VarChar, 4000, System.Data.ParameterDirection.Input));
                
                dsSQL = calvivioDataLayer.GetDataSet("App_CombinedReport_Rpt", sp.ToArray<SqlParameter>(), "");

                DataTable dt = dsSQL.Tables[0];

                if (dsSQL == null)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }

                pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);

                // The inline disposition asks the browser to show the PDF rather than save it, and
                // NoCache keeps the browser from reusing an older report.
                Response.ContentType = "application/pdf";
                Response.AddHeader("content-disposition", "inline;filename=CombinedAuditTrailPdfReport.pdf");
                Response.Cache.SetCacheability(HttpCacheability.NoCache);

                // Must come before ReportContent: this call attaches the writer to
                // Response.OutputStream and opens pdfDoc, and tables cannot be added to an
                // unopened document.
                CreateHeaderFooter(dt);

                // "D" gives one ungrouped table. "U" groups by column 4, with each value on its
                // own page. Any other value adds no table.
                if (Session["CATReportType"].ToString() == "D")
                {
                    ReportContent(dt, pdfDoc, -1);
                }
                else if (Session["CATReportType"].ToString() == "U")
                {
                    ReportContent(dt, pdfDoc, 4);
                }

                // Closing the document fires the helper's OnCloseDocument, which writes the page
                // total, and finishes writing the PDF into the output stream.
                pdfDoc.Close();

                Response.Flush();

                dsSQL.Dispose();
                // Suppressing content keeps the page's own HTML from being appended after the PDF
                // bytes. CompleteRequest then skips the rest of the pipeline.
                Response.SuppressContent = true;
                HttpContext.Current.ApplicationInstance.CompleteRequest();
            }
            catch (Exception ex)
            {
                // Clearing headers and content drops the PDF content type and any partial bytes,
                // so the page renders normally with the imgDataSet marker visible.
                Response.ClearHeaders();
                Response.ClearContent();
                imgProcess.Visible = false;
                imgDataSet.Visible = true;
            }
        }

        /// <summary>
        /// Creates the writer, fills the page-event helper with the company, filter, record-range
        /// and footer text, then opens the document. From that point each new page gets the header
        /// and footer drawn by the helper.
        /// </summary>
        protected void CreateHeaderFooter(DataTable myDataTable)
        {
            // The writer has to exist before pdfDoc.Open, and the page event has to be attached
            // before it, so that the first page already receives OnStartPage.
            PdfWriter writer = PdfWriter.GetInstance(pdfDoc, Response.OutputStream);

            UserAuditTrailEventHelper pageEventHandler = new UserAuditTrailEventHelper();
            writer.PageEvent = pageEventHandler;

            pageEventHandler.companyName = Session["CompanyName"].ToString();
            pageEventHandler.logoURL = "~/CompanyLogo/1_Logo_Small.png";
            pageEventHandler.reportType = Session["CATReportName"].ToString();

            // Both dates are printed as dd-MM-yyyy HH:mm. An empty date string in session makes
            // Convert.ToDateTime throw a FormatException, which GeneratePDF's catch handles.
            pageEventHandler.filterFrom = Convert.ToDateTime(Session["CATReportFromDate"]).ToString("dd-MM-yyyy HH:mm");
            pageEventHandler.filterTo = Convert.ToDateTime(Session["CATReportToDate"]).ToString("dd-MM-yyyy HH:mm");                                

            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();
            reportdate = DateTime.Now.ToString("dd-MM-yyyy HH:mm");
            // The branch setting carries the header note and the footer note separated by '@'.
            // Index 0 becomes the header and index 1 the footer, so a value with no '@' makes the
            // index-1 read below throw.
            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));

            string[] HeaderFooterNote = ReportDisplayHeaderFooterNote.Split('@');

            // Columns 1 and 2 of the first and last rows are joined with a space to show the
            // record range. These rows are taken in the order the procedure returns them. With no
            // rows both ends stay blank.
            if (myDataTable.Rows.Count == 0)
            {
                pageEventHandler.recordsFrom = string.Empty;
                pageEventHandler.recordsTo = string.Empty;
            }
            else
            {
                pageEventHandler.recordsFrom = myDataTable.Rows[0][1].ToString() + " " + myDataTable.Rows[0][2].ToString();
                pageEventHandler.recordsTo = myDataTable.Rows[myDataTable.Rows.Count - 1][1].ToString() + " " + myDataTable.Rows[myDataTable.Rows.Count - 1][2].ToString();
            }
            // A setup value of "1" hides the printed-by line. The flag is passed to the helper
            // only in this case, and the helper tests it again when it draws the footer.
            if (ReportDisplayDateTime == "1")
            {
                pageEventHandler.printedBy = string.Empty;
                pageEventHandler.ReportDisplaDateTimeVal = ReportDisplayDateTime;
            }
            else
            {
                pageEventHandler.printedBy = Session["UserName"].ToString() + " on " + reportdate;
            }
            pageEventHandler.softwareVersion = System.Configuration.ConfigurationManager.AppSettings["ApplicationTitle"];
            pageEventHandler.headerNote = HeaderFooterNote[0].ToString();
            pageEventHandler.footerNote = HeaderFooterNote[1].ToString();

            pageEventHandler.pdfTableFont = pdfTableFont;
            pageEventHandler.bfFonts = bfFonts;
            pageEventHandler.bfFonts1 = bfFonts1;

            pageEventHandler.pdfTableFont = pdfTableFont;
            pageEventHandler.intFontSize = intFontSize;
            // pdfDoc.Open starts the first page. The explicit OnOpenDocument call then sets the
            // content bytes and templates that the helper's later page and close events draw into.
            pdfDoc.Open();
            pageEventHandler.OnOpenDocument(writer, pdfDoc);
        }

        /// <summary>
        /// Adds the report body to the open document. groupByColumnNo -1 gives a single table of
        /// every column. Any other index gives one table section per distinct value of that column,
        /// with that column left out of the printed cells and a page break between sections.
        /// </summary>
        private void ReportContent(DataTable myDataTable, Document pdfDoc, int groupByColumnNo)
        {

            PdfPTable pdfTable;
            PdfPCell pdfPCell;
            DataTable dtSameValueRecords;
            Boolean noRecords = false;

            if (groupByColumnNo == -1)
            {
                #region NoGroupBy
                try
                {
                    // There is one PDF column per data column. The seven relative widths must
                    // match the column count, so this layout expects the procedure to return seven
                    // columns.
                    pdfTable = new PdfPTable(myDataTable.Columns.Count);
                    pdfTable.WidthPercentage = 100;
                    pdfTable.SetTotalWidth(new float[] { 30, 50, 40, 90, 70, 230, 120 });
                    for (int i = 0; i < myDataTable.Columns.Count; i++)
                    {
                        // Row 1 holds the column names in bold and is repeated at the top of every
                        // page.
                        pdfPCell = new PdfPCell(new Phrase(myDataTable.Columns[i].ToString(), new Font(bfFonts1, pdfTableFont, 0, iTextSharp.text.Color.BLACK)));
                        pdfPCell.FixedHeight = 15f;
                        pdfPCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        pdfTable.AddCell(pdfPCell);
                    }

                    // Row 2 is made of zero-height cells with no top border. As the footer row it
                    // is drawn at the foot of each page, where its bottom border closes off the
                    // data cells, whose own top and bottom borders are turned off.
                    for (int k = 0; k < myDataTable.Columns.Count; k++)
                    {
                        pdfPCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, 0, iTextSharp.text.Color.BLACK)));
                        pdfPCell.FixedHeight = 0f;
                        pdfPCell.BorderWidthTop = 0;
                        pdfTable.AddCell(pdfPCell);
                    }

                    if (myDataTable.Rows.Count > 0)
                    {
                        for (int i = 0; i < myDataTable.Rows.Count; i++)
                        {
                            for (int j = 0; j < myDataTable.Columns.Count; j++)
                            {

                                pdfPCell = new PdfPCell(new Phrase(myDataTable.Rows[i][j].ToString(), new Font(bfFonts, pdfTableFont, 0, iTextSharp.text.Color.BLACK)));
                                pdfPCell.BorderWidthBottom = 0;
                                pdfPCell.BorderWidthTop = 0;
                                // The first three columns are centred and the rest keep the
                                // default left alignment.
                                if ((j == 0) || (j == 1) || (j == 2))
                                { pdfPCell.HorizontalAlignment = Element.ALIGN_CENTER; }
                                pdfTable.AddCell(pdfPCell);
                            }
                        }
                    }
                    else
                    {
                        // With no data a single blank 15-point row is added, so the empty table
                        // still shows its header, one empty bordered row and the closing line.
                        for (int i = 0; i < myDataTable.Columns.Count; i++)
                        {
                            pdfPCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, 0, iTextSharp.text.Color.BLACK)));
                            pdfPCell.FixedHeight = 15f;
                            pdfPCell.BorderWidthBottom = 0;
                            pdfPCell.BorderWidthTop = 0;
                            pdfTable.AddCell(pdfPCell);
                        }
                    }

                    // With HeaderRows 2 and FooterRows 1, iText counts the footer within the
                    // header rows. Row 1 repeats at the top of each page and row 2 repeats at the
                    // bottom.
                    pdfTable.HeaderRows = 2;
                    pdfTable.FooterRows = 1;
                    pdfDoc.Add(pdfTable);
                }
                catch
                {
                    throw;
                }
                #endregion NoGroupBy
            }
            else
            {
                DataTable dtGroupByColumn = null;
                #region SimpleGroupBy
                // An empty result gets one blank row so that grouping yields exactly one group and
                // one page with headers. noRecords then blanks the serial-number cell of that row.
                if (myDataTable.Rows.Count == 0)
                {
                    DataRow dr = myDataTable.NewRow();
                    myDataTable.Rows.Add(dr);
                    noRecords = true;
                    dr = null;
                }
                try
                {

                    // The column name is bracketed so names with spaces still sort. The ascending
                    // sort sets the page order of the groups.
                    myDataTable.DefaultView.Sort = "[" + myDataTable.Columns[groupByColumnNo].ColumnName + "] ASC";
                    dtSameValueRecords = new DataTable();
                    dtSameValueRecords = new DataTable();
                    for (int i = 0; i < myDataTable.Columns.Count; i++)
                    {
                        dtSameValueRecords.Columns.Add(myDataTable.Columns[i].ColumnName, myDataTable.Columns[i].GetType());
                    }
                    // Taking the distinct values of the group column from the sorted view gives
                    // one row per group, in ascending order. For example, values b, a, b give the
                    // groups a and b.
                    dtGroupByColumn = myDataTable.DefaultView.ToTable(myDataTable.TableName, true, myDataTable.Columns[groupByColumnNo].ColumnName);
                    // The group column is not printed, so the table has one column fewer. The six
                    // widths assume seven data columns.
                    pdfTable = new PdfPTable(myDataTable.Columns.Count - 1);
                    pdfTable.WidthPercentage = 100;
                    pdfTable.SetTotalWidth(new float[] { 40, 50, 40, 90, 230, 120 });

                    for (int f = 0; f < dtGroupByColumn.Rows.Count; f++)
                    {
                        // An empty group value, which the blank placeholder row yields, selects
                        // every row of the table instead of running a filter.
                        if (dtGroupByColumn.Rows[f][0].ToString() == "")
                            dtSameValueRecords = myDataTable.Select().CopyToDataTable();
                        else
                            dtSameValueRecords = myDataTable.Select("[" + myDataTable.Columns[groupByColumnNo].ColumnName + "]='" + dtGroupByColumn.Rows[f][0].ToString().Replace("'", "''") + "'").CopyToDataTable();

                        // The section title shows the group value. Its colspan equals the count of
                        // printed columns, so the title spans the full table width without a
                        // border.
                        pdfPCell = new PdfPCell(new Phrase("Login Name : " + dtGroupByColumn.Rows[f][0].ToString(), new Font(bfFonts1, pdfTableFont, 0, iTextSharp.text.Color.BLACK)));
                        pdfPCell.FixedHeight = 15f;
                        pdfPCell.Colspan = dtSameValueRecords.Columns.Count - 1;
                        pdfPCell.Border = 0;
                        pdfTable.AddCell(pdfPCell);

                        for (int j = 0; j < dtSameValueRecords.Columns.Count; j++)
                        {
                            // The group column is skipped here and in the spacer and data rows, so
                            // each row has exactly one cell per printed column.
                            if (j != groupByColumnNo)
                            {
                                pdfPCell = new PdfPCell(new Phrase(dtSameValueRecords.Columns[j].ToString(), new Font(bfFonts1, pdfTableFont, 0, iTextSharp.text.Color.BLACK)));
                                pdfPCell.FixedHeight = 15f;
                                pdfPCell.HorizontalAlignment = Element.ALIGN_CENTER;
                                pdfTable.AddCell(pdfPCell);
                            }
                        }

                        for (int j = 0; j < dtSameValueRecords.Columns.Count; j++)
                        {
                            if (j != groupByColumnNo)
                            {
                                pdfPCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, 0, iTextSharp.text.Color.BLACK)));
                                pdfPCell.FixedHeight = 0f;
                                pdfPCell.BorderWidthTop = 0;
                                pdfTable.AddCell(pdfPCell);
                            }
                        }

                        if (dtSameValueRecords.Rows.Count > 0)
                        {
                            for (int i = 0; i < dtSameValueRecords.Rows.Count; i++)
                            {
                                for (int j = 0; j < dtSameValueRecords.Columns.Count; j++)
                                {
                                    if (j != groupByColumnNo)
                                    {
                                        // Column 0 is replaced by a running number that restarts
                                        // in each group. A group of three rows is numbered 1, 2, 3
                                        // whatever values the data held.
                                        if (j == 0)
                                        {
                                            if (!noRecords)
                                                pdfPCell = new PdfPCell(new Phrase((i + 1).ToString(), new Font(bfFonts, pdfTableFont, 0, iTextSharp.text.Color.BLACK)));
                                            else
                                            {
                                                pdfPCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, 0, iTextSharp.text.Color.BLACK)));
                                                pdfPCell.FixedHeight = 15f;
                                            }
                                        }
                                        else
                                            pdfPCell = new PdfPCell(new Phrase(dtSameValueRecords.Rows[i][j].ToString(), new Font(bfFonts, pdfTableFont, 0, iTextSharp.text.Color.BLACK)));

                                        pdfPCell.BorderWidthBottom = 0;
                                        pdfPCell.BorderWidthTop = 0;
                                        // Because index 4 is the group column, the centred columns
                                        // 0 to 2 are always printed ones.
                                        if ((j == 0) || (j == 1) || (j == 2))
                                        { pdfPCell.HorizontalAlignment = Element.ALIGN_CENTER; }
                                        pdfTable.AddCell(pdfPCell);
                                    }
                                }
                            }
                        }
                        else
                        {
                            for (int i = 0; i < dtSameValueRecords.Columns.Count; i++)
                            {
                                if (i != groupByColumnNo)
                                {
                                    pdfPCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, 0, iTextSharp.text.Color.BLACK)));
                                    pdfPCell.FixedHeight = 15f;
                                    pdfPCell.BorderWidthBottom = 0;
                                    pdfPCell.BorderWidthTop = 0;
                                    pdfTable.AddCell(pdfPCell);
                                }
                            }
                        }

                        // HeaderRows 3 with FooterRows 1 repeats the title row and the column-name
                        // row on each page of the group, and uses the zero-height row as the
                        // closing line at the page foot.
                        pdfTable.HeaderRows = 3;
                        pdfTable.FooterRows = 1;
                        pdfDoc.Add(pdfTable);
                        // The table object is reused. Every group but the last is followed by a
                        // new page and cleared rows, and the last skips both, so no blank page
                        // follows it.
                        if (f != dtGroupByColumn.Rows.Count - 1)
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
                #endregion SimpleGroupBy
            }
        }

        /// <summary>
        /// Entry point for the report: the button click does all the work, so Page_Load only
        /// prepares the session.
        /// </summary>
        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            GeneratePDF();
        }

        /// <summary>
        /// Page-event handler that draws the same header block and footer on each page from the
        /// public fields set in CreateHeaderFooter. It fills in the page total at close by drawing
        /// into a template that every page references.
        /// </summary>
        public class UserAuditTrailEventHelper : PdfPageEventHelper
        {
            /// <summary>
            /// Both content-byte fields end up as the writer's DirectContent, so header and footer
            /// text share the layer drawn over the page body.
            /// </summary>
            PdfContentByte headerPdfCB;
            PdfContentByte footerPdfcb;
            PdfTemplate headerTemplate;
            PdfTemplate footerTemplate;

            public int intFontSize;

            public float pdfTableFont;

            string text;

            public string companyName = string.Empty;
            public string logoURL = string.Empty;
            public string reportType = string.Empty;
            public string filterFrom = string.Empty;
            public string filterTo = string.Empty;
            public string recordsFrom = string.Empty;
            public string recordsTo = string.Empty;
            public string printedBy = string.Empty;
            public string ReportDisplaDateTimeVal = string.Empty;
            public string softwareVersion = string.Empty;
            public string headerNote = string.Empty;
            public string footerNote = string.Empty;
            public BaseFont bfFonts;
            public BaseFont bfFonts1;

            /// <summary>
            /// The logo is loaded again from disk on every page start.
            /// </summary>
            iTextSharp.text.Image imghead;

            float currentLine_X_Size;
            float currentLine_Y_Size;
            float pageNo_X_Size;

            /// <summary>
            /// Sets the content bytes and creates the 50×50 templates. OnEndPage places
            /// footerTemplate on every page, and OnCloseDocument later writes the page total into
            /// it.
            /// </summary>
            public override void OnOpenDocument(PdfWriter writer, Document document)
            {
                headerPdfCB = writer.DirectContent;
                headerTemplate = headerPdfCB.CreateTemplate(50, 50);

                footerPdfcb = writer.DirectContent;
                footerTemplate = footerPdfcb.CreateTemplate(50, 50);
            }

            /// <summary>
            /// Draws the header and most of the footer on each new page. Y positions are measured
            /// down from the top edge with GetTop(n), which is 595 − n here, and up from the bottom
            /// with GetBottom.
            /// </summary>
            public override void OnStartPage(PdfWriter writer, Document document)
            {
                base.OnStartPage(writer, document);

                text = companyName;
                // Centring computes (page width − text width) / 2. A 200-point wide name on the
                // 842-point page starts at x = 321. The width is measured in bold at intFontSize +
                // 2 to match the font used to draw it.
                currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(companyName, intFontSize + 2)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(40);
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize + 2);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);

                imghead = iTextSharp.text.Image.GetInstance(System.Web.HttpContext.Current.Server.MapPath(logoURL));
                // The logo's right edge sits on the right margin and its bottom at 69 points below
                // the top. It is added only after EndText, because PDF content does not allow
                // drawing an image inside a text object.
                imghead.SetAbsolutePosition(document.PageSize.Width - imghead.Width - document.RightMargin, document.PageSize.GetTop(69));
                headerPdfCB.EndText();
                headerPdfCB.AddImage(imghead);


                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize + 2);

                #region headerNote

                text = headerNote;
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(headerNote, intFontSize)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(55);
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                #endregion headerNote

                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // A 0.5-point rule 70 points below the top runs from the left margin to 4 points
                // past the right margin.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(70));
                headerPdfCB.Stroke();

                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(85);

                #region reportType

                text = reportType;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                #endregion reportType

                currentLine_X_Size = 0;
                currentLine_Y_Size = document.PageSize.GetTop(105);

                currentLine_X_Size = document.LeftMargin;
                #region filterFrom

                text = "Filter From";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                // The value starts after the label's width measured in the regular font, plus 25
                // points of gap.
                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                currentLine_X_Size += 25;

                headerPdfCB.BeginText();
                text = ": " + filterFrom;
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                #endregion filterFrom

                // The second column of the filter and record rows starts at a fixed 240 points
                // right of the left margin (x = 280), whatever the length of the first value.
                currentLine_X_Size = document.LeftMargin + 240f;
                #region filterTo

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

                #endregion filterTo

                currentLine_X_Size = 0;
                currentLine_Y_Size = document.PageSize.GetTop(125);

                currentLine_X_Size = document.LeftMargin;
                #region record From

                text = "Records From";
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts1, intFontSize);
                // The label is drawn at the left margin directly. The value then starts 10 points
                // past the label's regular-font width.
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

                #endregion record From

                currentLine_X_Size = document.LeftMargin + 240f;
                #region record to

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

                #endregion record to

                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(85);

                #region reportType

                text = reportType;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                #endregion reportType

                #region Printed By
                // When the setup flag is "1", an empty string is drawn, so no printed-by line
                // appears.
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
                #endregion Printed By

                #region softwareVersion

                // document.Right is the page width minus the right margin (802), so the version
                // text starts at x = 742.
                currentLine_X_Size = document.Right - 60;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;

                text = softwareVersion;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                #endregion softwareVersion

                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 23;

                #region footernote

                text = footerNote;
                headerPdfCB.BeginText();
                headerPdfCB.SetFontAndSize(bfFonts, intFontSize);
                headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                headerPdfCB.ShowText(text);
                headerPdfCB.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);

                #endregion footernote

                headerPdfCB.SetColorStroke(iTextSharp.text.Color.BLACK);
                headerPdfCB.SetLineWidth(0.5f);
                // The footer rule sits at GetBottom(60 − 12), which is 48 points above the bottom
                // edge, above the footer note at 37 and the page-number line at 25.
                headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                headerPdfCB.Stroke();                

                headerPdfCB.AddTemplate(headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));
            }

            /// <summary>
            /// Writes "Page N of " at the left of the footer line and places the shared
            /// footerTemplate right after it. Since every page refers to the same template, the
            /// total written at close appears on all pages.
            /// </summary>
            public override void OnEndPage(PdfWriter writer, Document document)
            {
                base.OnEndPage(writer, document);

                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;

                text = "Page " + writer.PageNumber.ToString() + " of ";
                footerPdfcb.BeginText();
                footerPdfcb.SetFontAndSize(bfFonts, intFontSize);
                footerPdfcb.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerPdfcb.ShowText(text);
                footerPdfcb.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
                pageNo_X_Size = currentLine_X_Size;

                // The template's x equals the left margin plus the label width, the same point
                // stored in pageNo_X_Size.
                footerPdfcb.AddTemplate(footerTemplate, document.LeftMargin + bfFonts.GetWidthPoint(text, intFontSize), document.PageSize.GetBottom(document.BottomMargin) - 35);
            }

            /// <summary>
            /// Fills the shared template with the page total once no more pages will start. The
            /// text is drawn at the template's own origin, which each page has already placed after
            /// "Page N of ".
            /// </summary>
            public override void OnCloseDocument(PdfWriter writer, Document document)
            {
                base.OnCloseDocument(writer, document);

                currentLine_X_Size = 0;
                currentLine_Y_Size = 0;

                footerTemplate.BeginText();
                // One is taken off the writer's page number at close to get the total. For
                // example, 4 at close prints 3, so every footer reads "Page k of 3".
                text = (writer.PageNumber - 1).ToString();
                footerTemplate.SetFontAndSize(bfFonts, intFontSize);
                footerTemplate.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                footerTemplate.ShowText(text);
                footerTemplate.EndText();

                currentLine_X_Size += bfFonts.GetWidthPoint(text, intFontSize);
            }
        }
    }
}
