/*
 * Builds a landscape A4 PDF of user audit-trail rows and streams it inline in the HTTP response
 * when the display button is clicked. Page_Load fills in defaults for the filter values kept in
 * session. GeneratePDF reads those session values, runs the App_Users_AuditTrail_Rpt stored
 * procedure, binds a PdfWriter to the response through CreateHeaderFooter and hands the first
 * result table to ReportContent. ReportContent lays the rows out either as one table or as one
 * section per value of the fourth column, starting each section after the first on a new page. The
 * nested page-event helper draws the header and footer on every page from strings the page copies
 * into it before the document opens, and fills a shared template with the final page count when
 * the document closes. Failures clear the response and show the imgDataSet image instead of a PDF.
 */
using System;
using System.Web;
using System.Web.UI.WebControls;
using System.Configuration;
using iTextSharp.text;
using iTextSharp.text.pdf;

using System.Data;
using System.Data.SqlClient;


using System.Collections.Generic;

namespace TalveNor.ICDAS_3_0.App_Reports
{
    public partial class UserAuditTrailPdfReport : System.Web.UI.Page
    {
        #region Global Declaaration

        /// <summary>
        /// The document being built. It is created in GeneratePDF and shared with
        /// CreateHeaderFooter and ReportContent, so both must run after it is assigned.
        /// </summary>
        private Document pdfDoc;
      
        /// <summary>
        /// A4 turned to landscape is 842 by 595 points. The header and footer coordinates in the
        /// helper are measured from these edges.
        /// </summary>
        private Rectangle pageSize = PageSize.A4.Rotate();
        private float marginLeft = 40;
        private float marginRight = 40f;
        /// <summary>
        /// The 135-point top margin keeps table content below the header, which the helper draws
        /// down to 125 points from the top edge. On this page the body therefore starts below y =
        /// 460.
        /// </summary>
        private float marginTop = 135;
        /// <summary>
        /// The 60-point bottom margin leaves room for the footer note, rule, page number and
        /// printed-by line, drawn between about 25 and 48 points above the bottom edge.
        /// </summary>
        private float marginBottom = 60;

        /// <summary>
        /// Size used for table cells. intFontSize is the size for header and footer text, which
        /// draws the company name two points larger.
        /// </summary>
        float pdfTableFont = 11;
        int intFontSize = 11;

        /// <summary>
        /// Times-Roman and Times-Bold are standard PDF fonts, so viewers render them without
        /// embedding. The bold one is used for table headings and header labels.
        /// </summary>
        BaseFont bfFonts = BaseFont.CreateFont("Times-Roman", BaseFont.CP1252, BaseFont.NOT_EMBEDDED);
        BaseFont bfFonts1 = BaseFont.CreateFont("Times-Bold", BaseFont.CP1252, BaseFont.NOT_EMBEDDED);

        string recordsFrom = string.Empty;
        string recordsTo = string.Empty;
        /// <summary>
        /// Time of printing, formatted in CreateHeaderFooter and shown in the printed-by footer.
        /// </summary>
        string reportdate = string.Empty;

        /// <summary>
        /// Holds the setup flag from GetApplicationSetupDetails. The value "1" hides the printed-by
        /// footer.
        /// </summary>
        string ReportDisplayDateTime = string.Empty;
        /// <summary>
        /// Branch header and footer notes joined by '@', split in CreateHeaderFooter.
        /// </summary>
        string ReportDisplayHeaderFooterNote = string.Empty;

        /// <summary>
        /// Builds the SQL parameters and looks up the setup flag and the branch notes.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();

        #endregion

        /// <summary>
        /// Only prepares session state. The PDF is produced later by btnDisplayReport_Click.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            // Without BranchId in session, only the imgSession image is shown and no defaults are
            // set.
            if (Session["BranchId"] == null)
            {
                imgSession.Visible = true;
            }
            else
            {
                // These defaults let the ToString calls in GeneratePDF run when the filter page
                // never set these keys. The order-by default "0" is passed on as a TinyInt.
                if (Session["UATOrderBy"] == null) { Session["UATOrderBy"] = "0"; }
                if (Session["UATFilterParameter"] == null) { Session["UATFilterParameter"] = string.Empty; }
                if (Session["UATUserList"] == null) { Session["UATUserList"] = string.Empty; }

                // Missing dates become empty strings here. They are converted later for the SQL
                // parameters and the header text.
                if (Session["UATReportFromDate"] == null) { Session["UATReportFromDate"] = string.Empty; }
                if (Session["UATReportToDate"] == null) { Session["UATReportToDate"] = string.Empty; }
            }
        }

        protected void Page_LoadComplete(object sender, EventArgs e)
        {
            
        }

        /// <summary>
        /// Wraps a base font into a black Font of the given size and style flags; in iTextSharp, 0
        /// is normal and 1 is bold.
        /// </summary>
        protected Font setFont(BaseFont bfFonts, float fontSize, int Bold)
        {

            Font fuFont = new Font(bfFonts, fontSize, Bold, Color.BLACK);

            return fuFont;
        }

        /// <summary>
        /// Runs the report query, then writes the whole PDF straight into the response. Any
        /// exception in the steps below, including those rethrown by ReportContent, ends in the
        /// catch, which wipes the partial output.
        /// </summary>
        protected void GeneratePDF()
        {
            // Blocks the request thread for five seconds before the query starts.
            System.Threading.Thread.Sleep(5000);
            try
            {
                CALVIVIO_DataLayer objBASINVReport = new CALVIVIO_DataLayer();

                List<SqlParameter> arParms = new List<SqlParameter>();
                DataSet dsForm = new DataSet();
                
                // Picks the database by the first session key that is set, checked in the order
                // main, archive, history. If none is set, the data layer keeps its own default
                // name.
                if (Session["IsMainDatabase"] != null){ objBASINVReport.strDBDatabaseName = Session["IsMainDatabase"].ToString(); }
                else if (Session["IsArchiveDatabase"] != null) { objBASINVReport.strDBDatabaseName = Session["IsArchiveDatabase"].ToString(); }
                else if (Session["IsHistoryDatabase"] != null) { objBASINVReport.strDBDatabaseName = Session["IsHistoryDatabase"].ToString(); }


                // The branch id goes to the procedure as @CompanyId and is read from
                // UATReportBranchId rather than BranchId.
                arParms.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["UATReportBranchId"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                
                arParms.Add(objGeneralFunction.GetSqlParameter("@ReportFromDate", Session["UATReportFromDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
                arParms.Add(objGeneralFunction.GetSqlParameter("@ReportToDate", Session["UATReportToDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));

                arParms.Add(objGeneralFunction.GetSqlParameter("@UserList", Session["UATUserList"].ToString(), SqlDbType.VarChar, 4000, ParameterDirection.Input));

                arParms.Add(objGeneralFunction.GetSqlParameter("@FilterParameter", Session["UATFilterParameter"].ToString(), SqlDbType.VarChar, 4000, ParameterDirection.Input));
                // The sort choice is sent as a TinyInt. Page_Load defaults it to "0".
                arParms.Add(objGeneralFunction.GetSqlParameter("@OrderBy", Session["UATOrderBy"].ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));

                

                // Only the first table of the returned set is used for the report.
                dsForm = objBASINVReport.GetDataSet("App_Users_AuditTrail_Rpt", arParms.ToArray(), "");

                DataTable myDataTable = dsForm.Tables[0];
                
                if (dsForm == null)
                {
                    imgProcess.Visible = false;
                    imgDataSet.Visible = true;
                    return;
                }
                // The margins reserve the header and footer bands that the page-event helper draws
                // into.
                pdfDoc = new Document(pageSize, marginLeft, marginRight, marginTop, marginBottom);


                Response.ContentType = "application/pdf";
                // "inline" asks the browser to show the PDF in the window rather than save it,
                // under the file name UserAuditTrailReport.pdf.
                Response.AddHeader("content-disposition", "inline;filename="+ "UserAuditTrailReport"+".pdf");
                // No-cache makes each click fetch a freshly built report.
                Response.Cache.SetCacheability(HttpCacheability.NoCache);
                
                // Must run before ReportContent. It attaches the writer to the response stream,
                // sets up the page events and opens the document, and content cannot be added to
                // an unopened document.
                CreateHeaderFooter(myDataTable);
                // Report type D prints one flat table and U groups rows by column index 3. Any
                // other value adds no table to the opened document.
                if (Session["UATReportType"].ToString() == "D")
                {
                    ReportContent(myDataTable, pdfDoc, -1); 
                }
                else if (Session["UATReportType"].ToString() == "U")
                {
                    ReportContent(myDataTable, pdfDoc, 3);
                }

                // Closing writes the rest of the PDF to the response and fires OnCloseDocument,
                // which prints the final page count into the footer template.
                pdfDoc.Close();

                Response.Flush();
                // Stops the page's own HTML from being rendered after the PDF bytes.
                // CompleteRequest then skips the rest of the pipeline.
                Response.SuppressContent = true;
                HttpContext.Current.ApplicationInstance.CompleteRequest();

                dsForm.Dispose();
            }
            catch (Exception ex)
            {
                // Clearing headers and content removes any buffered PDF bytes and the
                // application/pdf type, so the page renders its HTML with the error image instead.
                Response.ClearHeaders();
                Response.ClearContent();
                imgProcess.Visible = false;
                imgDataSet.Visible = true;
            }

        }

        /// <summary>
        /// Binds a PdfWriter to the response stream, fills the page-event helper with everything
        /// the header and footer show, then opens the document. The helper's fields must be set
        /// before pages start, since each page start reads them.
        /// </summary>
        protected void CreateHeaderFooter(DataTable myDataTable)
        {

            PdfWriter writer = PdfWriter.GetInstance(this.pdfDoc, Response.OutputStream);
            UserAuditTrailEventHelper myEvent = new UserAuditTrailEventHelper();
            writer.PageEvent = myEvent;

            myEvent.companyName = Session["CompanyName"].ToString();
            // The logo path is fixed and resolved with Server.MapPath each time a page starts.
            myEvent.logoURL = @"~/CompanyLogo/1_Logo_Small.png";
            myEvent.reportType = Session["UATReportName"].ToString();

            // Session dates are shown as dd-MM-yyyy HH:mm: two-digit day and month, four-digit
            // year, then 24-hour time.
            myEvent.filterFrom = Convert.ToDateTime(Session["UATReportFromDate"]).ToString("dd-MM-yyyy HH:mm");
            myEvent.filterTo = Convert.ToDateTime(Session["UATReportToDate"]).ToString("dd-MM-yyyy HH:mm");

            ReportDisplayDateTime = objGeneralFunction.GetApplicationSetupDetails();
            reportdate = DateTime.Now.ToString("dd-MM-yyyy HH:mm");

            // The branch notes string must contain an '@'. Index 0 becomes the header note and
            // index 1 the footer note, and a string without '@' makes the read of index 1 throw.
            ReportDisplayHeaderFooterNote = objGeneralFunction.GetBranchHeadeFooterDetails(Convert.ToInt64(Session["BranchId"].ToString()));
            string[] arHeaderFooter = ReportDisplayHeaderFooterNote.Split('@');

            // With no rows, the Records From/To header fields stay blank. Otherwise they show the
            // second and third columns of the first and last row, joined by a space, in the order
            // the procedure returned them.
            if (myDataTable.Rows.Count == 0)
            {
                myEvent.recordsFrom = string.Empty;
                myEvent.recordsTo = string.Empty;
            }
            else
            {
                myEvent.recordsFrom = myDataTable.Rows[0][1].ToString() + " " + myDataTable.Rows[0][2].ToString();
                myEvent.recordsTo = myDataTable.Rows[myDataTable.Rows.Count - 1][1].ToString() + " " + myDataTable.Rows[myDataTable.Rows.Count - 1][2].ToString();
            }

            // A setup value of "1" blanks printedBy and passes the flag to the helper, which then
            // prints an empty footer line. Any other value gives "Printed By - <user> on <time>".
            if (ReportDisplayDateTime == "1")
            {
                myEvent.printedBy = string.Empty;
                myEvent.ReportDisplaDateTimeVal = ReportDisplayDateTime;
            }
            else
            {
                myEvent.printedBy = Session["UserName"].ToString() + " on " + reportdate;
            }

            // The ApplicationTitle app setting is printed near the bottom right of each page.
            myEvent.softwareVersion = ConfigurationManager.AppSettings["ApplicationTitle"];
            myEvent.headerNote = arHeaderFooter[0].ToString();
            myEvent.footerNote = arHeaderFooter[1].ToString();
            myEvent.pdfTableFont = pdfTableFont;

            // The helper gets the page's own font objects and sizes, so header, footer and table
            // share the same fonts.
            myEvent.bfFonts = bfFonts; myEvent.bfFonts1 = bfFonts1; myEvent.pdfTableFont = pdfTableFont; myEvent.intFontSize = intFontSize;
            // Open starts the document. The explicit OnOpenDocument call then sets the helper's
            // content-byte and template fields, which every page event draws through, before any
            // table is added.
            pdfDoc.Open();
            myEvent.OnOpenDocument(writer, this.pdfDoc);
        }

        /// <summary>
        /// Writes the table rows into the open document. A groupByColumnNo of -1 gives one table
        /// with every column. Any other index gives one section per distinct value of that column,
        /// leaves that column out of the table and starts each section after the first on a new
        /// page.
        /// </summary>
        private void ReportContent(DataTable myDataTable, Document pdfDoc, int groupByColumnNo)
        {
            PdfPTable myTable;
            PdfPCell myCell;
            DataTable myGroupDataTable;
            bool blnNoRecords = false;

            // Flat layout: a heading row, a zero-height spacer row, then one row per record.
            if (groupByColumnNo == -1)
            {
                try
                {
                    myTable = new PdfPTable(myDataTable.Columns.Count);
                    myTable.WidthPercentage = 100;

                    // Relative widths for the five expected columns; the array length must equal
                    // the column count. With WidthPercentage 100, the total of 510 is spread over
                    // the page width, so the last column takes 250/510, about half.
                    myTable.SetTotalWidth(new float[] { 40, 70, 50, 100, 250 });

                    for (var i = 0; i < myDataTable.Columns.Count; i++)
                    {
                        myCell = new PdfPCell(new Phrase(myDataTable.Columns[i].ToString(), new Font(bfFonts1, pdfTableFont, 0, Color.BLACK)));
                        myCell.FixedHeight = 15f;
                        myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                        myTable.AddCell(myCell);
                    }

                    // This blank row has no top border and no height. As the footer row, it draws
                    // the closing line under the body cells, whose top and bottom borders are
                    // removed.
                    for (var i = 0; i < myDataTable.Columns.Count; i++)
                    {
                        myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, 0, Color.BLACK)));
                        myCell.FixedHeight = 0f;
                        myCell.BorderWidthTop = 0f;

                        myTable.AddCell(myCell);
                    }

                    if (myDataTable.Rows.Count > 0)
                    {
                        for (var i = 0; i < myDataTable.Rows.Count; i++)
                        {
                            for (var j = 0; j < myDataTable.Columns.Count; j++)
                            {
                                // Body cells drop their top and bottom borders so records read as
                                // continuous columns. The footer row closes them at each page
                                // break.
                                myCell = new PdfPCell(new Phrase(myDataTable.Rows[i][j].ToString(), new Font(bfFonts, pdfTableFont, 0, Color.BLACK)));
                                myCell.BorderWidthBottom = 0f;
                                myCell.BorderWidthTop = 0f;

                                // The first three columns are centred; the rest stay left aligned.
                                if ((j == 0) || (j == 1) || (j == 2)) myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                                myTable.AddCell(myCell);
                            }
                        }
                    }
                    else
                    {
                        // With no records, a single empty 15-point row keeps the table from
                        // showing only its heading and closing line.
                        for (var i = 0; i < myDataTable.Columns.Count; i++)
                        {
                            myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, 0, Color.BLACK)));
                            myCell.FixedHeight = 15f;
                            myCell.BorderWidthBottom = 0f;
                            myCell.BorderWidthTop = 0f;
                            myTable.AddCell(myCell);
                        }


                    }
                    // iTextSharp counts footer rows inside HeaderRows. Row one repeats as the
                    // heading on each page, and row two, the spacer, repeats as the closing line
                    // at the bottom of each page.
                    myTable.HeaderRows = 2;
                    myTable.FooterRows = 1;

                    pdfDoc.Add(myTable);
                }
                catch
                {
                    throw;
                }
            }//END NORMAL COLUMN

            else
            {
                // Grouped layout, used with index 3 for report type U.
                DataTable myDataTableGroup = null;
                // An empty result gets one blank row so the grouping below still yields one
                // section. blnNoRecords then blanks that row's number cell.
                if (myDataTable.Rows.Count == 0)
                {
                    DataRow myRowData = myDataTable.NewRow();

                    myDataTable.Rows.Add(myRowData);//Add empty
                    blnNoRecords = true;
                    myRowData = null;
                }

                try
                {


                    // Sorting the view ascending on the group column makes the distinct list built
                    // from it come out in ascending order.
                    myDataTable.DefaultView.Sort = "[" + myDataTable.Columns[groupByColumnNo].ColumnName + "] ASC";

                    myGroupDataTable = new DataTable();

                    myGroupDataTable = new DataTable();

                    for (int i = 0; i < myDataTable.Columns.Count; i++)
                    {
                        myGroupDataTable.Columns.Add(myDataTable.Columns[i].ColumnName, myDataTable.Columns[i].GetType());
                    }

                    // ToTable with distinct set to true and a single column gives one row per
                    // distinct group value; for example, the values b, a, b give the rows a and b.
                    myDataTableGroup = myDataTable.DefaultView.ToTable(myDataTable.TableName, true, myDataTable.Columns[groupByColumnNo].ColumnName);

                    // The table has one column fewer because the group column is not printed. The
                    // four widths sum to 510, as in the flat layout.
                    myTable = new PdfPTable(myDataTable.Columns.Count - 1);
                    myTable.WidthPercentage = 100;

                    myTable.SetTotalWidth(new float[] { 40, 70, 50, 350 });


                    for (var i = 0; i < myDataTableGroup.Rows.Count; i++)
                    {
                        // An empty group value, as with the blank placeholder row, takes every row
                        // of the source table instead of filtering.
                        if (myDataTableGroup.Rows[i][0].ToString() == "")
                        {
                            myGroupDataTable = myDataTable.Select().CopyToDataTable();
                        }
                        else
                        {
                            // Doubling single quotes keeps the value valid inside the Select
                            // filter, so the value ab'c is written as 'ab''c'.
                            myGroupDataTable = myDataTable.Select("[" + myDataTable.Columns[groupByColumnNo].ColumnName + "]='" + myDataTableGroup.Rows[i][0].ToString().Replace("'", "''") + "'").CopyToDataTable();
                        }

                        // A group title row spanning all printed columns; with five source
                        // columns, the span is 4.
                        myCell = new PdfPCell(new Phrase("Login Name : " + myDataTableGroup.Rows[i][0].ToString(), new Font(bfFonts1, pdfTableFont, 0, Color.BLACK)));
                        myCell.FixedHeight = 15f;
                        myCell.Colspan = myGroupDataTable.Columns.Count - 1;
                        myCell.Border = 0;
                        myTable.AddCell(myCell);

                        // The column headings skip the group column, leaving one heading cell per
                        // printed column.
                        for (var k = 0; k < myGroupDataTable.Columns.Count; k++)
                        {
                            if (k != groupByColumnNo)
                            {
                                myCell = new PdfPCell(new Phrase(myGroupDataTable.Columns[k].ToString(), new Font(bfFonts1, pdfTableFont, 0, Color.BLACK)));
                                myCell.FixedHeight = 15f;
                                myCell.HorizontalAlignment = Element.ALIGN_CENTER;
                                myTable.AddCell(myCell);
                            }
                        }

                        // A zero-height row without a top border that serves as the closing footer
                        // line, as in the flat layout.
                        for (var k = 0; k < myGroupDataTable.Columns.Count; k++)
                        {
                            if (k != groupByColumnNo)
                            {
                                myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, 0, Color.BLACK)));
                                myCell.FixedHeight = 0f;
                                myCell.BorderWidthTop = 0f;
                                myTable.AddCell(myCell);
                            }
                        }

                        
                        if (myGroupDataTable.Rows.Count > 0)
                        {
                            for (var l = 0; l < myGroupDataTable.Rows.Count; l++)
                            {
                                for (var j = 0; j < myGroupDataTable.Columns.Count; j++)
                                {
                                    if (j != groupByColumnNo)
                                    {
                                        // Column 0 is replaced by a running number that restarts
                                        // at 1 in each group. For the placeholder row it is left
                                        // blank with a 15-point height so the row stays visible.
                                        if (j == 0)
                                        {
                                            if (blnNoRecords != true)
                                                myCell = new PdfPCell(new Phrase(Convert.ToString(l + 1), new Font(bfFonts, pdfTableFont, 0, Color.BLACK)));
                                            else {
                                                myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, 0, Color.BLACK)));
                                                myCell.FixedHeight = 15f;
                                            }
                                        }
                                        else
                                            myCell = new PdfPCell(new Phrase(myGroupDataTable.Rows[l][j].ToString(), new Font(bfFonts, pdfTableFont, 0, Color.BLACK)));

                                        myCell.BorderWidthBottom = 0f;
                                        myCell.BorderWidthTop = 0f;

                                        // When grouping by index 3, columns 0 to 2 are centred and
                                        // column 4 stays left aligned.
                                        if ((j == 0) || (j == 1) || (j == 2)) myCell.HorizontalAlignment = Element.ALIGN_CENTER;

                                        myTable.AddCell(myCell);
                                    }
                                }

                            }
                        }

                        else
                        {
                            // Empty 15-point row used when a group has no rows.
                            for (var l = 0; l < myGroupDataTable.Columns.Count; l++)
                            {
                                if (l != groupByColumnNo)
                                {
                                    myCell = new PdfPCell(new Phrase("", new Font(bfFonts, pdfTableFont, 0, Color.BLACK)));
                                    myCell.FixedHeight = 15f;
                                    myCell.BorderWidthBottom = 0f;
                                    myCell.BorderWidthTop = 0f;
                                    myTable.AddCell(myCell);

                                }
                            }
                        }

                        //Header rows repeat of first three rows
                        myTable.HeaderRows = 3;
                        // Three header rows with one footer: the title and heading rows repeat at
                        // the top of each page of the group, and the third row repeats as its
                        // bottom line.
                        myTable.FooterRows = 1;

                        // Each group is added to the document as its own table.
                        pdfDoc.Add(myTable);

                        // Every group except the last ends with a page break. Clearing the rows
                        // lets the same table object be refilled for the next group.
                        if (!(i == (myDataTableGroup.Rows.Count - 1)))
                        {
                            pdfDoc.NewPage();
                            myTable.Rows.Clear();
                        }

                    }


                }
                catch
                {
                    throw;
                }
            }

        }
        #region Button Event
        /// <summary>
        /// The only caller of GeneratePDF. The button postback runs Page_Load first, which fills
        /// the session defaults.
        /// </summary>
        protected void btnDisplayReport_Click(object sender, EventArgs e)
        {
            GeneratePDF();
        }
        #endregion
        #region Header Footer

       /// <summary>
       /// Page-event handler for the writer. CreateHeaderFooter sets the header and footer strings
       /// as public fields, and all drawing goes straight onto the writer's direct content at fixed
       /// positions measured from the page edges.
       /// </summary>
       public class UserAuditTrailEventHelper : PdfPageEventHelper
        {

            // (3) define fields corresponding with the user input
            public string companyName = string.Empty;
            public string logoURL = string.Empty;
            public string reportType = string.Empty;
            public string filterFrom = string.Empty;
            public string filterTo = string.Empty;
            /// <summary>
            /// The second and third columns of the first and last data row, or empty when there are
            /// none.
            /// </summary>
            public string recordsFrom = string.Empty;
            public string recordsTo = string.Empty;
            /// <summary>
            /// Already holds the user and time; the footer adds the "Printed By - " prefix.
            /// </summary>
            public string printedBy = string.Empty;
            public string softwareVersion = string.Empty;
            public string headerNote = string.Empty;
            public string footerNote = string.Empty;

            // (4) Create the variables that will hold the pre-made template,
            PdfContentByte headerPdfCB;
            /// <summary>
            /// Both content bytes refer to the writer's direct content; headerPdfCB also draws the
            /// footer text and rule.
            /// </summary>
            PdfContentByte footerPdfcb;
            PdfTemplate headerTemplate;
            /// <summary>
            /// Placeholder for the total page count. It is placed after each "Page N of " and
            /// filled once in OnCloseDocument.
            /// </summary>
            PdfTemplate footerTemplate;


            public int intFontSize;
            public float pdfTableFont;

            private string text;



            /// <summary>
            /// Only the value "1" changes behaviour, blanking the printed-by footer.
            /// </summary>
            public string ReportDisplaDateTimeVal;
            public BaseFont bfFonts;
            public BaseFont bfFonts1;
            private iTextSharp.text.Image imghead;

            /// <summary>
            /// Scratch drawing position reused by every text block.
            /// </summary>
            private float currentLine_X_Size;
            private float currentLine_Y_Size;
            private float pageNo_X_Size;


            // (6) The last piece of the puzzle is using onOpenDocument
            //     to 'officially' create the templates. Best place to do this 
            //     is onOpenDocument because by the time this event fires, all the margins,
            //     page dimensions, and page number will be correct.
            public override void OnOpenDocument(PdfWriter writer, Document document)
            {
                // Both templates are 50 by 50 points; the footer one only needs room for the page
                // total.
                this.headerPdfCB = writer.DirectContent;
                this.headerTemplate = this.headerPdfCB.CreateTemplate(50, 50);

                this.footerPdfcb = writer.DirectContent;
                this.footerTemplate = this.footerPdfcb.CreateTemplate(50, 50);
            }



            // (7) Write the headers
            public override void OnStartPage(PdfWriter writer, Document document)
            {
                // Runs as each page begins, so every page gets the same header and footer. The
                // body content is then laid out inside the margins.
                base.OnStartPage(writer, document);

                text = this.companyName;

                // Centres the company name at two points above the base size. On the
                // 842-point-wide page, a 200-point-wide name starts at x = 321, on a baseline 40
                // points below the top, y = 555.
                currentLine_X_Size = (document.PageSize.Width - bfFonts1.GetWidthPoint(this.companyName, this.intFontSize + 2)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(40);

                this.headerPdfCB.BeginText();
                this.headerPdfCB.SetFontAndSize(bfFonts1, this.intFontSize + 2);
                this.headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                this.headerPdfCB.ShowText(text);

                // The logo is loaded from disk at every page start. Its right edge is placed at
                // the right margin, with its lower edge 69 points from the top, y = 526.
                imghead = iTextSharp.text.Image.GetInstance(HttpContext.Current.Server.MapPath(this.logoURL));
                imghead.SetAbsolutePosition(document.PageSize.Width - imghead.Width - document.RightMargin, document.PageSize.GetTop(70 - 1));
                // The text block is closed before the image is added, because PDF content does not
                // allow images inside a text object.
                this.headerPdfCB.EndText();
                this.headerPdfCB.AddImage(imghead);


                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, this.intFontSize + 2);


                text = this.headerNote;

                // The header note is centred in the regular font, 55 points from the top.
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(this.headerNote, this.intFontSize)) / 2;
                currentLine_Y_Size = document.PageSize.GetTop(55);
                this.headerPdfCB.BeginText();
                this.headerPdfCB.SetFontAndSize(bfFonts, this.intFontSize);
                this.headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                this.headerPdfCB.ShowText(text);
                this.headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, this.intFontSize);

                this.headerPdfCB.SetColorStroke(Color.BLACK);
                this.headerPdfCB.SetLineWidth(0.5f);
                // A rule across the page 70 points from the top, running from the left margin to 4
                // points past the right margin, x 40 to 806.
                this.headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetTop(70));
                this.headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin + 4, document.PageSize.GetTop(70));
                this.headerPdfCB.Stroke();

                currentLine_X_Size = document.LeftMargin;
                // The report name goes at the left margin, 85 points from the top.
                currentLine_Y_Size = document.PageSize.GetTop(85);


                text = this.reportType;
                this.headerPdfCB.BeginText();
                this.headerPdfCB.SetFontAndSize(bfFonts, this.intFontSize);
                this.headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                this.headerPdfCB.ShowText(text);
                this.headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, this.intFontSize);

                currentLine_X_Size = 0;
                currentLine_Y_Size = document.PageSize.GetTop(105);


                // Filter labels are bold and their values regular. The From value starts 25 points
                // after the label's regular-font width, and the Filter To block starts 240 points
                // right of the margin, at x = 280.
                currentLine_X_Size = document.LeftMargin;
                text = "Filter From";
                this.headerPdfCB.BeginText();
                this.headerPdfCB.SetFontAndSize(bfFonts1, this.intFontSize);
                this.headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                this.headerPdfCB.ShowText(text);
                this.headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, this.intFontSize);

                currentLine_X_Size = currentLine_X_Size + 25;

                this.headerPdfCB.BeginText();
                text = ": " + this.filterFrom;
                this.headerPdfCB.SetFontAndSize(bfFonts, this.intFontSize);
                this.headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                this.headerPdfCB.ShowText(text);
                this.headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, this.intFontSize);


                currentLine_X_Size = document.LeftMargin + 240;
                this.headerPdfCB.BeginText();
                text = "Filter To";
                this.headerPdfCB.SetFontAndSize(bfFonts1, this.intFontSize);
                this.headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                this.headerPdfCB.ShowText(text);
                this.headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, this.intFontSize);

                currentLine_X_Size = currentLine_X_Size + 38;

                this.headerPdfCB.BeginText();
                text = ": " + this.filterTo;
                this.headerPdfCB.SetFontAndSize(bfFonts, this.intFontSize);
                this.headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                this.headerPdfCB.ShowText(text);
                this.headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, this.intFontSize);


                currentLine_X_Size = 0;
                // The records line sits 125 points from the top, y = 470, just above the body's
                // start at y = 460.
                currentLine_Y_Size = document.PageSize.GetTop(125);

                currentLine_X_Size = document.LeftMargin;
                text = "Records From";
                this.headerPdfCB.BeginText();
                this.headerPdfCB.SetFontAndSize(bfFonts1, this.intFontSize);
                this.headerPdfCB.SetTextMatrix(document.LeftMargin, currentLine_Y_Size);
                this.headerPdfCB.ShowText(text);
                this.headerPdfCB.EndText();

                // The value offset is the label's regular-font width plus a 10-point gap.
                currentLine_X_Size = document.LeftMargin + bfFonts.GetWidthPoint(text, this.intFontSize);
                currentLine_X_Size = currentLine_X_Size + 10;


                this.headerPdfCB.BeginText();
                text = ": " + this.recordsFrom;
                this.headerPdfCB.SetFontAndSize(bfFonts, this.intFontSize);
                this.headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                this.headerPdfCB.ShowText(text);
                this.headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, this.intFontSize);

                currentLine_X_Size = document.LeftMargin + 240;

                text = "Records To";
                this.headerPdfCB.BeginText();
                this.headerPdfCB.SetFontAndSize(bfFonts1, this.intFontSize);
                this.headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                this.headerPdfCB.ShowText(text);
                this.headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, this.intFontSize);
                currentLine_X_Size = currentLine_X_Size + 25;

                this.headerPdfCB.BeginText();
                text = ": " + this.recordsTo;
                this.headerPdfCB.SetFontAndSize(bfFonts, this.intFontSize);
                this.headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                this.headerPdfCB.ShowText(text);
                this.headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, this.intFontSize);



                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetTop(85);
                text = this.reportType;
                this.headerPdfCB.BeginText();
                this.headerPdfCB.SetFontAndSize(bfFonts, this.intFontSize);
                this.headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                this.headerPdfCB.ShowText(text);
                this.headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, this.intFontSize);



                //'footer
                if (ReportDisplaDateTimeVal == "1")
                    text = "";
                else
                    text = "Printed By - " + this.printedBy;

                // The printed-by text is centred 35 points below the bottom margin line, y = 25.
                // An empty text draws nothing.
                currentLine_X_Size = (document.PageSize.Width - bfFonts.GetWidthPoint(text, this.intFontSize)) / 2;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
                this.headerPdfCB.BeginText();
                this.headerPdfCB.SetFontAndSize(bfFonts, this.intFontSize);
                this.headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                this.headerPdfCB.ShowText(text);
                this.headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, this.intFontSize);

                // The application title starts 60 points left of the right margin, x = 742 on this
                // page.
                currentLine_X_Size = document.Right - 60;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
                text = this.softwareVersion;
                this.headerPdfCB.BeginText();
                this.headerPdfCB.SetFontAndSize(bfFonts, this.intFontSize);
                this.headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                this.headerPdfCB.ShowText(text);
                this.headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, this.intFontSize);




                currentLine_X_Size = document.LeftMargin;
                // The footer note sits 23 points below the margin line, y = 37.
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 23;
                text = this.footerNote;
                this.headerPdfCB.BeginText();
                this.headerPdfCB.SetFontAndSize(bfFonts, this.intFontSize);
                this.headerPdfCB.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                this.headerPdfCB.ShowText(text);
                this.headerPdfCB.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, this.intFontSize);
                this.headerPdfCB.SetColorStroke(Color.BLACK);
                this.headerPdfCB.SetLineWidth(0.5f);

                // GetBottom(48) puts the rule 48 points above the bottom edge, above the footer
                // note and below the body.
                this.headerPdfCB.MoveTo(document.LeftMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                this.headerPdfCB.LineTo(document.PageSize.Width - document.RightMargin, document.PageSize.GetBottom(document.BottomMargin - 12));
                this.headerPdfCB.Stroke();

                this.headerPdfCB.AddTemplate(this.headerTemplate, document.LeftMargin, document.PageSize.GetTop(document.TopMargin));
            }
            // (8) With the header finished, the footer comes next
            public override void OnEndPage(PdfWriter writer, Document document)
            {
                // Writes "Page N of " at the left margin, y = 25. It then places the shared footer
                // template right after that text, so the total appears once the template is filled
                // at close.
                base.OnEndPage(writer, document);
                currentLine_X_Size = document.LeftMargin;
                currentLine_Y_Size = document.PageSize.GetBottom(document.BottomMargin) - 35;
                text = "Page " + (writer.PageNumber).ToString() + " of ";

                this.footerPdfcb.BeginText();
                this.footerPdfcb.SetFontAndSize(bfFonts, this.intFontSize);
                this.footerPdfcb.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                this.footerPdfcb.ShowText(text);
                this.footerPdfcb.EndText();

                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, this.intFontSize);

                pageNo_X_Size = currentLine_X_Size;

                // The template's x is the margin plus the width of the text; for example, a
                // 45-point-wide text puts it at x = 85.
                this.footerPdfcb.AddTemplate(this.footerTemplate, document.LeftMargin + bfFonts.GetWidthPoint(text, this.intFontSize), document.PageSize.GetBottom(document.BottomMargin) - 35);

            }

            /// <summary>
            /// At close, the writer's page number is one past the last page, so three pages give
            /// PageNumber 4 and the template shows 3. Because every page references the same
            /// template, each footer then reads "Page N of 3".
            /// </summary>
            public override void OnCloseDocument(PdfWriter writer, Document document)
            {
                base.OnCloseDocument(writer, document);

                currentLine_X_Size = 0;
                currentLine_Y_Size = 0;

                // The total is drawn at the template origin, which lines up with the point where
                // each page placed the template.
                this.footerTemplate.BeginText();
                text = (writer.PageNumber - 1).ToString();
                this.footerTemplate.SetFontAndSize(bfFonts, this.intFontSize);
                this.footerTemplate.SetTextMatrix(currentLine_X_Size, currentLine_Y_Size);
                this.footerTemplate.ShowText(text);
                this.footerTemplate.EndText();
                currentLine_X_Size = currentLine_X_Size + bfFonts.GetWidthPoint(text, this.intFontSize);


            }
          
        }
         #endregion
    }
}
