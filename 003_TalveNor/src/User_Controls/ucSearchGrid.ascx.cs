/*
 * Shows a paged, searchable grid whose query, parameters and column layout come from a search
 * definition looked up by the route's SearchCode on first load. Page_Load stores that definition
 * in ViewState and hidden fields, then BindGrid runs the query for one page, renames the result
 * columns to Col1..Col15 and binds them. RowDataBound formats the header through FormatGrid and
 * collects the page's record ids and total count into hidden fields. Paging buttons move
 * hdnPageIndex and rebind, checkbox handlers keep a list of ticked ids and a count, and
 * double-click and checkbox postbacks raise GridDoubleClick and GridCellClick to the host with
 * those lists. Because this state lives in hidden fields, BindGrid must run before any paging math
 * or handler that reads hdnTotalRecords or hdnDeleteRecordCol.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Web;
using System.Web.UI.WebControls;

namespace TalveNor.User_Controls
{
    public partial class ucSearchGrid : System.Web.UI.UserControl
    {
        #region "Custom Events"

        /// <summary>
        /// Raised by OnDoubleClick after the toolbar navigation panel is made visible; carries the
        /// clicked row, its index and the comma list of record ids on the current page.
        /// </summary>
        public event EventHandler<GridDoubleClickArgs> GridDoubleClick;
        /// <summary>
        /// Payload whose properties are set once in the constructor and are read-only to
        /// subscribers.
        /// </summary>
        public class GridDoubleClickArgs : EventArgs
        {
            public GridViewRow grRow { get; private set; }
            public string RecordIds { get; private set; }
            public int RowIndex { get; private set; }

            public GridDoubleClickArgs(GridViewRow grdRow, string RecordIds, int intRowIndex)
            {
                this.grRow = grdRow;
                this.RecordIds = RecordIds;
                this.RowIndex = intRowIndex;
            }
        }

        /// <summary>
        /// Raised after a row checkbox changes, with the page's record ids and the ids currently
        /// ticked, both as comma lists.
        /// </summary>
        public event EventHandler<GridCellClickArgs> GridCellClick;
        public class GridCellClickArgs : EventArgs
        {
            public string RecordIds { get; private set; }
            public string RecordDeleteIds { get; private set; }

            public GridCellClickArgs(string RecordIds, string RecordDeleteIds)
            {
                this.RecordIds = RecordIds;
                this.RecordDeleteIds = RecordDeleteIds;
            }
        }

        #endregion

        #region "Global Declaration"

        private GeneralFunction objGeneralFunction = new GeneralFunction();

        /// <summary>
        /// Y/N switches the host can set before binding; with "Y", RowDataBound decrypts cell
        /// intColNo of every data row.
        /// </summary>
        public string strDecryptrequired = "N";
        /// <summary>
        /// Rows get the double-click handler only for exactly "Y", while OnDoubleClick blocks only
        /// "N".
        /// </summary>
        public string strDoubleClick = "Y";
        /// <summary>
        /// OnCellClick raises its event for any value except "N".
        /// </summary>
        public string strCellClick = "N";
        /// <summary>
        /// With "N", RowDataBound hides the header checkbox chkAll.
        /// </summary>
        public string strheadercbx = "Y";
        public int intColNo = 0;

        #endregion

        #region "Event Procedures"

        protected void OnCellClick(GridView grd)
        {
            // Returns before building the args, so no GridCellClick is raised while cell clicks
            // are switched off.
            if (strCellClick == "N")
                return;

            GridCellClickArgs e = new GridCellClickArgs(hdnRecordIds.Value, hdnDeleteRecordIds.Value);
            GridCellClick(this, e);
        }

        protected void OnDoubleClick(GridViewRow grdRow, int RowIndex)
        {
            if (strDoubleClick == "N")
                return;

            // The toolbar is reached through the master page's ContentPlaceHolder1 and its
            // ucToolBar child; any missing link shows an alert and stops before the event is
            // raised.
            ContentPlaceHolder Objcph = (ContentPlaceHolder)this.Page.Master.FindControl("ContentPlaceHolder1");
            if (Objcph == null)
            {
                objGeneralFunction.BootBoxAlert("UNABLE TO FIND PLACE HOLDER FOR DELETION. PLEASE CONTACT ADMINISTRATOR", this.Page);
                return;
            }

            System.Web.UI.UserControl ucObjTb = (System.Web.UI.UserControl)Objcph.FindControl("ucToolBar");
            if (ucObjTb == null)
            {
                objGeneralFunction.BootBoxAlert("UNABLE TO FIND TOOL CONTROL FOR DISPLAY OPERATION. PLEASE CONTACT ADMINISTRATOR", this.Page);
                return;

            }

            Panel pnlNavigation = (Panel)ucObjTb.FindControl("pnlNavigation");
            if (pnlNavigation == null)
            {
                objGeneralFunction.BootBoxAlert("UNABLE TO FIND TOOL BAR PANEL FOR DISPLAY OPERATION. PLEASE CONTACT ADMINISTRATOR", this.Page);
                return;
            }
            // The navigation panel is shown before subscribers run, so they already see it
            // visible.
            pnlNavigation.Visible = true;

            GridDoubleClickArgs e = new GridDoubleClickArgs(grdRow, hdnRecordIds.Value, RowIndex);
            GridDoubleClick(this, e);
        }

        /// <summary>
        /// Only the first request loads the search definition; later postbacks rely on
        /// ViewState["SearchQuery"] and the hidden fields filled here.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {

            if (!IsPostBack)
            {
                if (this.Page.RouteData.Values["SearchCode"] == null)
                {
                    objGeneralFunction.BootBoxAlert("CANNOT FIND SEARCH CODE. PLEASE CONTACT ADMINISTRATOR", this.Page);
                    return;
                }

                DSIT_DataLayer objDSIT_Data = new DSIT_DataLayer();
                DataSet ds = objDSIT_Data.GetProjectSearchDataSet(this.Page.RouteData.Values["SearchCode"].ToString());
                if (ds == null)
                {
                    objGeneralFunction.BootBoxAlert("ERROR IN FINDING RECORDS FOR SEARCH CODE " + this.Page.RouteData.Values["SearchCode"].ToString() + ". PLEASE CONTACT ADMINISTRATOR", this.Page);
                    return;
                }
                // A definition with no rows is reported and the DataSet disposed before returning,
                // so BindGrid never runs.
                if (ds.Tables[0].Rows.Count == 0)
                {
                    objGeneralFunction.BootBoxAlert("CANNOT FIND RECORDS FOR SEARCH CODE " + this.Page.RouteData.Values["SearchCode"].ToString() + ". PLEASE CONTACT ADMINISTRATOR", this.Page);
                    ds.Dispose();
                    return;
                }

                // SearchDelete is a comma list of pipe-separated entries; the second field of the
                // first entry, minus "@Col", becomes the cell index holding each row's record id,
                // so an entry like "a|@Col3" gives "3".
                hdnSearchDelete.Value = ds.Tables[0].Rows[0]["SearchDelete"].ToString();
                if (hdnSearchDelete.Value != string.Empty)
                    hdnDeleteRecordCol.Value = hdnSearchDelete.Value.Split(',')[0].Split('|')[1].ToString().Replace("@Col", string.Empty);
                // The query text is kept in ViewState so BindGrid can rerun it on each paging or
                // search postback.
                ViewState["SearchQuery"] = ds.Tables[0].Rows[0]["SearchQuery"].ToString();
                hdnSearchColumns.Value = ds.Tables[0].Rows[0]["SearchColumns"].ToString();
                ds.Dispose();
                BindGrid(1);
            }
        }

        public void BindGrid(long PageIndex)
        {
            DSIT_DataLayer objDSIT_Data = new DSIT_DataLayer();
            List<SqlParameter> lstSQLParameters = new List<SqlParameter>();
            // SearchQuery has the form query#params: the part before '#' is executed and the
            // optional part after it lists extra parameters.
            string[] SearchQuerySplit = Convert.ToString(ViewState["SearchQuery"]).Split('#');

            lstSQLParameters.Add(objGeneralFunction.GetSqlParameter("@PageIndex", PageIndex, SqlDbType.Int, 0, ParameterDirection.Input));
            lstSQLParameters.Add(objGeneralFunction.GetSqlParameter("@PageSize", grdSearch.PageSize, SqlDbType.Int, 0, ParameterDirection.Input));
            lstSQLParameters.Add(objGeneralFunction.GetSqlParameter("@SearchText", txtSearch.Text, SqlDbType.NVarChar, 50, ParameterDirection.Input));

            if (SearchQuerySplit.Length > 1)
            {
                // Each extra parameter is five pipe fields: name, a field handed with the Page to
                // GetSQLParameterValue, SQL type, size and direction; the size must parse as an
                // integer or Convert.ToInt32 throws.
                string[] SearchQueryParam = SearchQuerySplit[1].Split(',');
                string[] SqlParam = null;
                for (int i = 0; i < SearchQueryParam.Length; i++)
                {
                    SqlParam = SearchQueryParam[i].Split('|');
                    lstSQLParameters.Add(objGeneralFunction.GetSqlParameter("@" + SqlParam[0],
                        objDSIT_Data.GetSQLParameterValue(SqlParam[1], Page),
                        objDSIT_Data.GetSQLDataType(SqlParam[2].ToString()),
                       Convert.ToInt32(SqlParam[3]),
                        objDSIT_Data.GetSQLParameterDirection(SqlParam[4])));
                }
            }

            DataSet ds = new DataSet();
            ds = objDSIT_Data.GetDataSet(SearchQuerySplit[0], lstSQLParameters.ToArray(), "");
            if (ds == null)
            {
                objGeneralFunction.BootBoxAlert("ERROR EXECUTING SEARCH RECORDS. PLEASE CONTACT ADMINISTRATOR", this.Page);
                return;
            }

            // Ensures at least 15 columns named Col1..Col15: existing ones are renamed in order
            // and missing ones added as string columns, so a 3-column result gains Col4..Col15;
            // columns past the 15th keep their names.
            for (int i = 0; i < 15; i++)
            {
                if (i < ds.Tables[0].Columns.Count)
                    ds.Tables[0].Columns[i].ColumnName = "Col" + (i + 1).ToString();
                else
                    ds.Tables[0].Columns.Add("Col" + (i + 1).ToString(), typeof(String));
            }

            ds.Tables[0].AcceptChanges();

            // The id lists and tick count describe the rows on screen, so they are cleared before
            // rebinding; RowDataBound refills hdnRecordIds during DataBind.
            hdnRecordIds.Value = string.Empty;
            hdnDeleteRecordIds.Value = string.Empty;
            hdnGridCheckCount.Value = "0";
            grdSearch.DataSource = ds.Tables[0];
            grdSearch.DataBind();
            objDSIT_Data = null;
            ds.Dispose();
            // The labels read hdnTotalRecords, which RowDataBound sets from the first row, so they
            // must follow DataBind; hdnPageIndex is not changed here, so callers set it first.
            lblPaging.Text = "Page " + hdnPageIndex.Value + " of " + DivisionMethod(Convert.ToInt64(hdnTotalRecords.Value), grdSearch.PageSize).ToString();
            lblFPaging.Text = "Page " + hdnPageIndex.Value + " of " + DivisionMethod(Convert.ToInt64(hdnTotalRecords.Value), grdSearch.PageSize).ToString();
        }

        /// <summary>
        /// Applies the SearchColumns layout to the header row and grid columns 0..16, so the
        /// GridView needs at least 17 columns. SearchColumns is a comma list of header@width@align
        /// entries, entry n driving column n. Example: "Name@30@L,Id@0@L" titles column 1 "Name" at
        /// 30% left aligned, hides column 2 by CSS and makes columns 3..16 invisible.
        /// </summary>
        private void FormatGrid(GridViewRow grdRow)
        {
            if (hdnSearchColumns.Value == string.Empty)
                return;

            string[] strColumn = hdnSearchColumns.Value.ToString().Split(',');
            string[] strCol = null;
            for (int i = 0; i <= 16; i++)
            {
                // Column 0 has no entry in SearchColumns and always gets a fixed 2% width.
                if (i == 0)
                {
                    grdSearch.Columns[i].ItemStyle.Wrap = true;
                    grdSearch.Columns[i].ItemStyle.Width = new Unit(Convert.ToDouble(2), UnitType.Percentage);
                }
                else if (i <= strColumn.Length)
                {
                    strCol = strColumn[i - 1].Split('@');
                    grdSearch.Columns[i].HeaderStyle.HorizontalAlign = HorizontalAlign.Center;
                    grdRow.Cells[i].Text = strCol[0];
                    // A width of "0" hides the column through the "hidden" CSS class instead of
                    // Visible, so its cells are still rendered.
                    if (strCol[1] == "0")
                    {
                        grdSearch.Columns[i].HeaderStyle.CssClass = "hidden";
                        grdSearch.Columns[i].ItemStyle.CssClass = "hidden";
                    }
                    else
                    {
                        // An align code other than L, R or C leaves the column's existing
                        // alignment.
                        if (strCol[2] == "L")
                            grdSearch.Columns[i].ItemStyle.HorizontalAlign = HorizontalAlign.Left;
                        else if (strCol[2] == "R")
                            grdSearch.Columns[i].ItemStyle.HorizontalAlign = HorizontalAlign.Right;
                        else if (strCol[2] == "C")
                            grdSearch.Columns[i].ItemStyle.HorizontalAlign = HorizontalAlign.Center;

                        grdSearch.Columns[i].ItemStyle.Wrap = true;
                        grdSearch.Columns[i].ItemStyle.Width = new Unit(Convert.ToDouble(strCol[1]), UnitType.Percentage);
                    }
                }
                else
                {
                    // Columns with no entry are given zero width and made invisible.
                    grdSearch.Columns[i].HeaderStyle.Dispose();
                    grdSearch.Columns[i].ItemStyle.Width = 0;
                    grdSearch.Columns[i].Visible = false;
                }
            }
        }



        /// <summary>
        /// Copies the header checkbox state to every row checkbox, calling CheckBoxClicked only for
        /// rows whose state actually changes so the count and id list are not adjusted twice;
        /// unlike a single row tick it does not raise GridCellClick.
        /// </summary>
        protected void chkAll_CheckedChanged(object sender, EventArgs e)
        {
            CheckBox chkAll = (CheckBox)grdSearch.HeaderRow.FindControl("chkAll");
            foreach (GridViewRow gv in grdSearch.Rows)
            {
                CheckBox chk = (CheckBox)gv.FindControl("chkRecordId");
                if (chk != null)
                {
                    if (chk.Checked != chkAll.Checked)
                    {
                        chk.Checked = chkAll.Checked;
                        CheckBoxClicked(chk, gv.Cells[Convert.ToInt16(hdnDeleteRecordCol.Value)].Text);
                    }
                }
            }
        }

        /// <summary>
        /// Finds the row through the checkbox's NamingContainer, updates the selection with the
        /// row's id cell, then raises GridCellClick through btnCellclickRow_Click.
        /// </summary>
        protected void chkRecordId_CheckedChanged(object sender, EventArgs e)
        {
            GridViewRow grdRow = (GridViewRow)((CheckBox)sender).NamingContainer;
            if (grdRow == null)
                return;

            CheckBox chkRecordId = (CheckBox)grdSearch.Rows[grdRow.RowIndex].FindControl("chkRecordId");
            string strDeleteRecordid = grdRow.Cells[Convert.ToInt16(hdnDeleteRecordCol.Value)].Text;
            CheckBoxClicked(chkRecordId, strDeleteRecordid);
            btnCellclickRow_Click(null, null);
        }

        /// <summary>
        /// Keeps hdnGridCheckCount and the comma list hdnDeleteRecordIds in step with one checkbox:
        /// ticking adds one and appends the id, unticking subtracts one and removes it.
        /// </summary>
        protected void CheckBoxClicked(CheckBox cb, string hdnDeleteRecordColValue)
        {
            string strDeleteRecordid = hdnDeleteRecordColValue;

            if (hdnGridCheckCount.Value == string.Empty)
                hdnGridCheckCount.Value = "0";

            if (cb.Checked)
            {
                hdnGridCheckCount.Value = (Convert.ToInt32(hdnGridCheckCount.Value) + 1).ToString();
                if (hdnDeleteRecordIds.Value.ToString() != string.Empty)
                    hdnDeleteRecordIds.Value = hdnDeleteRecordIds.Value + ",";
                if (strDeleteRecordid != string.Empty)
                    hdnDeleteRecordIds.Value = hdnDeleteRecordIds.Value.ToString() + strDeleteRecordid.ToString();
            }
            else if (!cb.Checked)
            {
                hdnGridCheckCount.Value = (Convert.ToInt32(hdnGridCheckCount.Value) - 1).ToString();
                if (strDeleteRecordid != string.Empty)
                {
                    string strfullRecords = hdnDeleteRecordIds.Value;
                    if (strfullRecords.Contains(","))
                    {
                        // Wrapping the list in commas lets one Replace match the id only as a
                        // whole entry at any position: removing "7" from "4,7,9" goes ",4,7,9," to
                        // ",4,9," to "4,9", while "17" would be untouched; the two Remove calls
                        // strip the added commas.
                        strfullRecords = ("," + hdnDeleteRecordIds.Value + ",").ToString().Replace("," + strDeleteRecordid.ToString() + ",", ",");
                        strfullRecords = strfullRecords.Remove(0, 1);
                        strfullRecords = strfullRecords.Remove(strfullRecords.Length - 1, 1);
                        hdnDeleteRecordIds.Value = strfullRecords;
                    }
                    else
                    {
                        // A list without a comma holds at most one entry, so it is cleared
                        // outright.
                        hdnDeleteRecordIds.Value = string.Empty;
                    }
                }
            }
        }

        /// <summary>
        /// Header rows get chkAll hidden when strheadercbx is "N" and are passed to FormatGrid,
        /// while data rows feed the hidden fields and get their double-click wiring.
        /// </summary>
        protected void grdSearch_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.Header)
            {
                if (strheadercbx == "N")
                {
                    CheckBox chkall = (CheckBox)e.Row.FindControl("chkAll");
                    if (chkall != null)
                        chkall.Visible = false;
                }
            }
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                // Cell 2 of the first data row is read as the total record count across all pages,
                // which the paging code divides by PageSize.
                if (e.Row.RowIndex == 0)
                    hdnTotalRecords.Value = e.Row.Cells[2].Text;

                //Fetch all the record ids displayed in the grid
                if (hdnRecordIds.Value.ToString() != string.Empty)
                    hdnRecordIds.Value = hdnRecordIds.Value + ",";
                // Each row's id is read from the cell named by hdnDeleteRecordCol, building a
                // comma list of every id on the page.
                hdnRecordIds.Value = hdnRecordIds.Value + e.Row.Cells[Convert.ToInt16(hdnDeleteRecordCol.Value)].Text;

                if (strDoubleClick == "Y")
                {
                    // The client function DblclickRow receives the row index; btnDblclickRow_Click
                    // finds the row again from hdnRowIndex.
                    e.Row.Attributes["ondblclick"] = "DblclickRow(" + e.Row.RowIndex.ToString() + ");";
                    e.Row.ToolTip = "Double Click To Edit...";
                    e.Row.Style.Add("cursor", "pointer");
                }

                if (strDecryptrequired == "Y")
                    e.Row.Cells[intColNo].Text = clsCryptography.Decrypt(e.Row.Cells[intColNo].Text);
            }
            else if (e.Row.RowType == DataControlRowType.Header)
            {
                //get the format of grid i.e. columns to be shown or hidden and assign the width also
                FormatGrid(e.Row);
            }
        }

        /// <summary>
        /// Handles the double-click postback; hdnRowIndex must hold an index of a row on the
        /// current page, otherwise grdSearch.Rows throws.
        /// </summary>
        protected void btnDblclickRow_Click(object sender, EventArgs e)
        {
            if (hdnRowIndex.Value == string.Empty)
            {
                objGeneralFunction.BootBoxAlert("RECORD NOT SELECTED CORRECTLY, PLEASE TRY AGAIN", this.Page);
                return;
            }
            int intRowIndex = Convert.ToInt32(hdnRowIndex.Value);
            GridViewRow gr = grdSearch.Rows[intRowIndex];

            //fire the double click event
            OnDoubleClick(gr, intRowIndex);
        }
        #endregion

        /// <summary>
        /// Jumps to page 1 and disables First and Previous, since there is no earlier page.
        /// </summary>
        protected void btnGridFirst_Click(object sender, EventArgs e)
        {
            btnGridFirst.Enabled = false;
            btnGridPrevious.Enabled = false;
            btnGridNext.Enabled = true;
            btnGridLast.Enabled = true;
            hdnPageIndex.Value = "1";
            BindGrid(1);
        }

        /// <summary>
        /// Steps back one page, never below 1, and disables First and Previous once page 1 is
        /// reached.
        /// </summary>
        protected void btnGridPrevious_Click(object sender, EventArgs e)
        {
            if (Convert.ToInt64(hdnPageIndex.Value) > 1)
                hdnPageIndex.Value = (Convert.ToInt64(hdnPageIndex.Value) - 1).ToString();

            if (hdnPageIndex.Value == "1")
            {
                btnGridFirst.Enabled = false;
                btnGridPrevious.Enabled = false;
                btnGridNext.Enabled = true;
                btnGridLast.Enabled = true;
            }
            else
            {
                btnGridFirst.Enabled = true;
                btnGridPrevious.Enabled = true;
                btnGridNext.Enabled = true;
                btnGridLast.Enabled = true;
            }
            BindGrid(Convert.ToInt64(hdnPageIndex.Value));
        }

        /// <summary>
        /// Advances only while below the page count from DivisionMethod, then disables Next and
        /// Last on the last page.
        /// </summary>
        protected void btnGridNext_Click(object sender, EventArgs e)
        {
            if (Convert.ToInt64(hdnPageIndex.Value) < DivisionMethod(Convert.ToInt64(hdnTotalRecords.Value), grdSearch.PageSize))
                hdnPageIndex.Value = (Convert.ToInt64(hdnPageIndex.Value) + 1).ToString();

            if (Convert.ToInt64(hdnPageIndex.Value) >= DivisionMethod(Convert.ToInt64(hdnTotalRecords.Value), grdSearch.PageSize))
            {
                btnGridFirst.Enabled = true;
                btnGridPrevious.Enabled = true;
                btnGridNext.Enabled = false;
                btnGridLast.Enabled = false;
            }
            else
            {
                btnGridFirst.Enabled = true;
                btnGridPrevious.Enabled = true;
                btnGridNext.Enabled = true;
                btnGridLast.Enabled = true;
            }
            BindGrid(Convert.ToInt64(hdnPageIndex.Value));
        }

        /// <summary>
        /// Jumps to the last page, computed from hdnTotalRecords, and disables Next and Last.
        /// </summary>
        protected void btnGridLast_Click(object sender, EventArgs e)
        {
            hdnPageIndex.Value = DivisionMethod(Convert.ToInt64(hdnTotalRecords.Value), grdSearch.PageSize).ToString();
            btnGridFirst.Enabled = true;
            btnGridPrevious.Enabled = true;
            btnGridNext.Enabled = false;
            btnGridLast.Enabled = false;
            BindGrid(Convert.ToInt64(hdnPageIndex.Value));
        }

        protected void btnSearch_Click(object sender, EventArgs e)
        {
            hdnPageIndex.Value = "1";
            btnGridFirst.Enabled = true;
            btnGridPrevious.Enabled = true;
            btnGridNext.Enabled = true;
            btnGridLast.Enabled = true;
            BindGrid(1);
        }

        /// <summary>
        /// Returns the page count rounded up: a / b is integer division, so 45 records at page size
        /// 10 gives 4 plus 1 for the remainder 5, i.e. 5 pages, while 40 gives 4; zero records
        /// gives 0, and b of 0 throws DivideByZeroException.
        /// </summary>
        protected long DivisionMethod(long a, long b)
        {
            double Divide = a / b;

            long mod = a % b;

            if (mod > 0)
            {
                return Convert.ToInt64(Divide) + 1;
            }
            else
                return Convert.ToInt64(Divide);
        }

        /// <summary>
        /// Also called directly with null arguments from chkRecordId_CheckedChanged, so it must not
        /// use sender or e.
        /// </summary>
        protected void btnCellclickRow_Click(object sender, EventArgs e)
        {
            OnCellClick(grdSearch);
        }
    }
}
