/*
 * Shows a paged, configurable grid whose search definition is looked up by the SearchCode route
 * value. On the first request Page_Load stores the delete setting, query and column settings in
 * hidden fields and ViewState, then binds page 1; later postbacks rely on those stored values.
 * BindGrid runs the procedure named in the query, renames the columns to Col1–Col15 and binds
 * them. RowDataBound then formats the header through FormatGrid and collects the page's record
 * ids. Paging buttons keep the 1-based hdnPageIndex within the page count from DivisionMethod, and
 * a double-click posts back through btnDblclickRow to raise GridDoubleClick.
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
using System.Collections.Generic;

namespace TalveNor.User_Controls
{
    public partial class ucDisplayGrid : System.Web.UI.UserControl
    {
        GeneralFunction objGeneralFunction = new GeneralFunction();

        #region GRID DOUBLE CLICK EVENTS
        /// <summary>
        /// Carries the clicked row, its index within the current page, and the comma-separated ids
        /// of every row bound on that page.
        /// </summary>
        public class GridDoubleClickArgs : EventArgs
        {
            public GridViewRow grRow { get; private set; }

            public string RecordIds { get; private set; }

            public int RowIndex { get; private set; } // read-only            

            public GridDoubleClickArgs(GridViewRow grdRow, string RecordIds, int intRowIndex)
            {
                this.grRow = grdRow;
                this.RecordIds = RecordIds;
                this.RowIndex = intRowIndex;
            }
        };

        #region DOUBLE CLICK ROW - EVENTS,ROUTINES
        public event EventHandler<GridDoubleClickArgs> GridDoubleClick;

        protected void OnDoubleClick(GridViewRow grdRow, int RowIndex)
        {
            GridDoubleClickArgs e = new GridDoubleClickArgs(grdRow, hdnRecordIds.Value, RowIndex);

            // GridDoubleClick is invoked without a null check, so the host must subscribe before a
            // double-click postback arrives or this call throws NullReferenceException.
            GridDoubleClick(this, e);
        }
        #endregion
        #endregion

        #region COMMON PROPERTIES
        protected void Page_Load(object sender, EventArgs e)
        {
            // The search definition is read only on the first request; postbacks reuse the hidden
            // fields and ViewState set here, so they depend on this branch having run once.
            if (!IsPostBack)
            {
                if (this.Page.RouteData.Values["SearchCode"] == null)
                {
                    objGeneralFunction.BootBoxAlert("CANNOT FIND SEARCH CODE. PLEASE CONTACT ADMINISTRATOR", this.Page);
                }
                else
                {
                    CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
                    DataSet dsProjectSearch = objDataLayer.GetProjectSearchDataSet(this.Page.RouteData.Values["SearchCode"].ToString());
                    if (dsProjectSearch == null)
                    {
                        objGeneralFunction.BootBoxAlert("ERROR IN FINDING RECORDS FOR SEARCH CODE " + this.Page.RouteData.Values["SearchCode"].ToString() + ". PLEASE CONTACT ADMINISTRATOR", this.Page);
                    }
                    else if (dsProjectSearch.Tables[0].Rows.Count == 0)
                    {
                        objGeneralFunction.BootBoxAlert("CANNOT FIND RECORDS FOR SEARCH CODE " + this.Page.RouteData.Values["SearchCode"].ToString() + ". PLEASE CONTACT ADMINISTRATOR", this.Page);

                        dsProjectSearch.Dispose();
                    }
                    else
                    {
                        hdnSearchDelete.Value = dsProjectSearch.Tables[0].Rows[0]["SearchDelete"].ToString();

                        // IF SEARCH TELLS US TO DELETE RECORDS
                        if (hdnSearchDelete.Value != string.Empty)
                            hdnDeleteRecordCol.Value = hdnSearchDelete.Value.Split(',')[0].Split('|')[1].ToString().Replace("@Col", string.Empty);

                        hdnSearchQuery.Value = dsProjectSearch.Tables[0].Rows[0]["SearchQuery"].ToString();
                        // The query is also kept in ViewState through SearchQuery, which is what
                        // BindGrid reads on every bind.
                        SearchQuery = hdnSearchQuery.Value;
                        hdnSearchColumns.Value = dsProjectSearch.Tables[0].Rows[0]["SearchColumns"].ToString();

                        dsProjectSearch.Dispose();

                        BindGrid(1);
                    }
                }
            }
        }
        #endregion

        #region BIND GRID
        // SEARCH QUERY FROM THE STORED SEARCH SETTINGS, KEPT ON THE SERVER SIDE ACROSS POSTBACKS
        private string SearchQuery
        {
            // Returns an empty string when nothing was stored, so BindGrid splits an empty string
            // instead of failing on null.
            get { return ViewState["SearchQuery"] as string ?? string.Empty; }
            set { ViewState["SearchQuery"] = value; }
        }

        // BIND THE GRID BASED ON PAGE INDEX
        public void BindGrid(long PageIndex)
        {
            // OBJECTS
            CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
            List<SqlParameter> parameters = new List<SqlParameter>();
            // SearchQuery holds a procedure name, optionally followed by '#' and a comma-separated
            // list of name|value|type|size|direction entries; for "P#A|x|y|10|z" the procedure is
            // P and one extra parameter @A is built from x, y, size 10 and z.
            string[] strKeyValues = SearchQuery.Split('#');

            // ADD PARAMETERS FOR STORED PROCEDURE
            parameters.Add(objGeneralFunction.GetSqlParameter("@PageIndex", PageIndex, SqlDbType.Int, 0, ParameterDirection.Input));
            // @PageIndex is the 1-based page number from the caller and @PageSize is the
            // GridView's PageSize, both sent ahead of any configured parameters.
            parameters.Add(objGeneralFunction.GetSqlParameter("@PageSize", grdSearch.PageSize, SqlDbType.Int, 0, ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@SearchText", "", SqlDbType.NVarChar, 50, ParameterDirection.Input));

            // IF SEARCH QUERY HAS OTHER PARAMETERS
            if (strKeyValues.Length > 1)
            {
                string[] keyValuepairs = strKeyValues[1].Split(',');
                string[] keyValuepair = null;

                // Every entry needs all five '|' fields; a shorter entry throws
                // IndexOutOfRangeException and a non-numeric size throws FormatException.
                for (int i = 0; i < keyValuepairs.Length; i++)
                {
                    keyValuepair = keyValuepairs[i].Split('|');
                    parameters.Add(objGeneralFunction.GetSqlParameter("@" + keyValuepair[0],
                            objDataLayer.GetSQLParameterValue(keyValuepair[1], this.Page),
                             objDataLayer.GetSQLDataType(keyValuepair[2].ToString()),
                             Convert.ToInt32(keyValuepair[3]),
                                objDataLayer.GetSQLParameterDirection(keyValuepair[4])));
                }
            }
            
            // EXECUTE STORED PROCEDURE
            DataSet dsProjectSearchQuery = new DataSet();

            dsProjectSearchQuery = objDataLayer.GetDataSet(strKeyValues[0], parameters.ToArray(),"");
            
            if (dsProjectSearchQuery == null)
            {
                objGeneralFunction.BootBoxAlert("ERROR EXECUTING SEARCH RECORDS. PLEASE CONTACT ADMINISTRATOR", this.Page);

            }
            else
            {
                // MAKING 15 DYNAMIC COLUMNS SO THAT WE CAN USE COLUMN STYLES AS IF REGULAR GRID
                for (int i = 0; i < 15; i++)
                {
                    // Columns are renamed by position so the grid's fields can bind to fixed
                    // names. A 4-column result becomes Col1–Col4 plus empty string columns
                    // Col5–Col15. A 17-column result keeps its own names for columns 16 and 17.
                    if (i < dsProjectSearchQuery.Tables[0].Columns.Count)
                        dsProjectSearchQuery.Tables[0].Columns[i].ColumnName = "Col" + (i + 1).ToString();
                    else
                        dsProjectSearchQuery.Tables[0].Columns.Add("Col" + (i + 1).ToString(), typeof(string));
                }
                dsProjectSearchQuery.Tables[0].AcceptChanges(); 

                // BIND THE GRID WITH DATA
                hdnRecordIds.Value = string.Empty;
                // RowDataBound appends to hdnRecordIds, which is emptied just before binding, so
                // afterwards it holds only this page's ids.
                grdSearch.DataSource = dsProjectSearchQuery.Tables[0];
                grdSearch.DataBind();

                // RELEASE LOCAL OBJECTS
                objDataLayer = null;
                dsProjectSearchQuery.Dispose();           
            }
        }
        /// <summary>
        /// Binds the same grid from a fixed procedure filtered by RecordId instead of SearchQuery,
        /// with the same column renaming and id reset; the paging buttons always call the
        /// query-based overload.
        /// </summary>
        public void BindGrid(long PageIndex, string RecordId)
        {
            // OBJECTS
            CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
            List<SqlParameter> parameters = new List<SqlParameter>();
            string[] strKeyValues = { "EquipmentMasterParameter_ListData" };

            // ADD PARAMETERS FOR STORED PROCEDURE
            parameters.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", RecordId, SqlDbType.BigInt, 0, ParameterDirection.Input));
            // ADD PARAMETERS FOR STORED PROCEDURE
            parameters.Add(objGeneralFunction.GetSqlParameter("@ParameterName", "", SqlDbType.VarChar, 100, ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@ParameterAxis", 2, SqlDbType.TinyInt, 0, ParameterDirection.Input));
            // EXECUTE STORED PROCEDURE
            DataSet dsProjectSearchQuery = new DataSet();
            dsProjectSearchQuery = objDataLayer.GetDataSet(strKeyValues[0], parameters.ToArray(), "");

            if (dsProjectSearchQuery == null)
            {
                objGeneralFunction.BootBoxAlert("ERROR EXECUTING SEARCH RECORDS. PLEASE CONTACT ADMINISTRATOR", this.Page);

            }
            else
            {
                // MAKING 15 DYNAMIC COLUMNS SO THAT WE CAN USE COLUMN STYLES AS IF REGULAR GRID
                for (int i = 0; i < 15; i++)
                {
                    if (i < dsProjectSearchQuery.Tables[0].Columns.Count)
                        dsProjectSearchQuery.Tables[0].Columns[i].ColumnName = "Col" + (i + 1).ToString();
                    else
                        dsProjectSearchQuery.Tables[0].Columns.Add("Col" + (i + 1).ToString(), typeof(string));
                }
                dsProjectSearchQuery.Tables[0].AcceptChanges();

                // BIND THE GRID WITH DATA
                hdnRecordIds.Value = string.Empty;
                grdSearch.DataSource = dsProjectSearchQuery.Tables[0];
                grdSearch.DataBind();

                // RELEASE LOCAL OBJECTS
                objDataLayer = null;
                dsProjectSearchQuery.Dispose();
            }
        }
        #endregion

        #region COMMON FORMAT GRID
        /// <summary>
        /// Applies hdnSearchColumns, a comma-separated list of heading@width@align entries, to grid
        /// columns 1–16, while column 0 always gets 2% width. For "Name@30@L,Id@0", column 1 is
        /// headed Name at 30% left-aligned, column 2 gets the "hidden" class, and columns 3–16 are
        /// made invisible.
        /// </summary>
        private void FormatGrid(GridViewRow grdRow)
        {
            if (hdnSearchColumns.Value == string.Empty)
                return;

            string[] strColHeaderSplit = hdnSearchColumns.Value.ToString().Split(',');
            string[] strColHeadingFormatting = null;

            // The loop touches columns 0 through 16, so the GridView must define at least 17
            // columns or Columns[i] throws.
            for (int i = 0; i <= 16; i++)
            {
                if (i == 0)
                {
                    grdSearch.Columns[i].ItemStyle.Wrap = true;
                    grdSearch.Columns[i].ItemStyle.Width = new Unit(Convert.ToDouble(2), UnitType.Percentage);
                }
                else if (i <= strColHeaderSplit.Length)
                {
                    strColHeadingFormatting = strColHeaderSplit[i - 1].Split('@');

                    grdSearch.Columns[i].HeaderStyle.HorizontalAlign = HorizontalAlign.Center;
                    grdRow.Cells[i].Text = strColHeadingFormatting[0];

                    // if width is 0 then make it hidden
                    if (strColHeadingFormatting[1] == "0")
                    {
                        // A width of "0" only styles the column with the "hidden" class; its cells
                        // are still rendered to the page.
                        grdSearch.Columns[i].HeaderStyle.CssClass = "hidden";
                        grdSearch.Columns[i].ItemStyle.CssClass = "hidden";
                    }
                    else
                    {
                        // Only L, R and C change alignment, and any other code leaves the column's
                        // current alignment. An entry with a nonzero width but no third field
                        // throws.
                        if (strColHeadingFormatting[2] == "L")
                            grdSearch.Columns[i].ItemStyle.HorizontalAlign = HorizontalAlign.Left;
                        else if (strColHeadingFormatting[2] == "R")
                            grdSearch.Columns[i].ItemStyle.HorizontalAlign = HorizontalAlign.Right;                            
                        else if (strColHeadingFormatting[2] == "C")
                            grdSearch.Columns[i].ItemStyle.HorizontalAlign = HorizontalAlign.Center;


                        grdSearch.Columns[i].ItemStyle.Wrap = true;
                        // Width is read as a percentage, so "30" gives 30%, and a non-numeric
                        // width throws FormatException.
                        grdSearch.Columns[i].ItemStyle.Width = new Unit(Convert.ToDouble(strColHeadingFormatting[1]), UnitType.Percentage);
                    }
                }
                else
                {
                    grdSearch.Columns[i].HeaderStyle.Dispose();
                    grdSearch.Columns[i].ItemStyle.Width = 0;
                    // Columns beyond the listed entries are taken out of rendering entirely rather
                    // than styled hidden.
                    grdSearch.Columns[i].Visible = false;
                }
            }
        }
        #endregion

        #region GRID RELATED EVENTS
        /// <summary>
        /// Keeps a running count of checked rows in hdnGridCheckCount and a comma-separated list of
        /// ids to delete in hdnDeleteRecordIds, reading each id from the cell at
        /// hdnDeleteRecordCol.
        /// </summary>
        protected void chkRecordId_CheckedChanged(object sender, EventArgs e)
        {
            GridViewRow gRow = (GridViewRow)((CheckBox)sender).NamingContainer;
            if (gRow == null) return;

            System.Web.UI.WebControls.CheckBox chkRecordId = (System.Web.UI.WebControls.CheckBox)grdSearch.Rows[gRow.RowIndex].FindControl("chkRecordId");
            // hdnDeleteRecordCol is normally set by Page_Load; if it is empty, Convert.ToInt16
            // throws FormatException.
            string strDeleteRecord = gRow.Cells[Convert.ToInt16(hdnDeleteRecordCol.Value)].Text;

            if (hdnGridCheckCount.Value == string.Empty)
                hdnGridCheckCount.Value = "0";

            if (chkRecordId.Checked == true)
            {
                hdnGridCheckCount.Value = (Convert.ToInt32(hdnGridCheckCount.Value) + 1).ToString();

                if (hdnDeleteRecordIds.Value.ToString() != string.Empty)
                    hdnDeleteRecordIds.Value = hdnDeleteRecordIds.Value + ",";

                if (strDeleteRecord != string.Empty)
                    hdnDeleteRecordIds.Value = hdnDeleteRecordIds.Value.ToString() + strDeleteRecord.ToString();
            }
            else if (chkRecordId.Checked == false)
            {
                hdnGridCheckCount.Value = (Convert.ToInt32(hdnGridCheckCount.Value) - 1).ToString();

                if (strDeleteRecord != string.Empty)
                {
                    string strtemp = hdnDeleteRecordIds.Value;
                    if (strtemp.Contains(","))
                    {
                        // Padding both ends with commas makes the replace match whole ids only.
                        // Removing "3" from "12,3,45" turns ",12,3,45," into ",12,45,", and
                        // trimming the outer commas leaves "12,45"; an id such as "345" is not
                        // touched.
                        strtemp = ("," + hdnDeleteRecordIds.Value + ",").ToString().Replace("," + strDeleteRecord.ToString() + ",", ",");
                        strtemp = strtemp.Remove(0, 1);
                        strtemp = strtemp.Remove(strtemp.Length - 1, 1);
                        hdnDeleteRecordIds.Value = strtemp;
                    }
                    else
                    {
                        // With no comma the list holds at most one entry, so unchecking clears it.
                        hdnDeleteRecordIds.Value = string.Empty;
                    }
                }
            }
        }

        protected void grdSearch_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                // GET TOTAL RECORD COUNT
                if (e.Row.RowIndex == 0)
                    hdnTotalRecords.Value = e.Row.Cells[2].Text;

                // RECORD IDS
                if (hdnRecordIds.Value.ToString() != string.Empty)
                    hdnRecordIds.Value = hdnRecordIds.Value + ",";

                // The id comes from the same delete column that chkRecordId_CheckedChanged reads,
                // so both lists hold the same kind of value.
                hdnRecordIds.Value = hdnRecordIds.Value + e.Row.Cells[Convert.ToInt16(hdnDeleteRecordCol.Value)].Text;

                // MAKE 2 CLICK ON WORKING
                e.Row.Attributes["ondblclick"] = "DblclickRow(" + e.Row.RowIndex.ToString() + ");";
                // The index written into ondblclick is the row's position on the current page,
                // which btnDblclickRow_Click uses to find it in grdSearch.Rows.
                e.Row.ToolTip = "Double Click To Edit...";
                e.Row.Style.Add("cursor", "pointer");
            }
            else if (e.Row.RowType == DataControlRowType.Header)
            {
                // FORMAT THE GRID
                FormatGrid(e.Row);
            }
        }
        #endregion

        #region COMMON BUTTON CLICK CODE
        protected void btnDblclickRow_Click(object sender, EventArgs e)
        {
            if (hdnRowIndex.Value == string.Empty)
            {
                objGeneralFunction.BootBoxAlert("RECORD NOT SELECTED CORRECTLY, PLEASE TRY AGAIN", this.Page);
            }
            else
            {
                // hdnRowIndex is treated as page-relative, and a value outside the current rows
                // throws ArgumentOutOfRangeException.
                int rowIndex = Convert.ToInt32(hdnRowIndex.Value);
                GridViewRow row = grdSearch.Rows[rowIndex];
                OnDoubleClick(row, rowIndex);
            }
        }

        protected void btnGridFirst_Click(object sender, EventArgs e)
        {
            hdnPageIndex.Value = "1";

            BindGrid(1);
        }

        protected void btnGridPrevious_Click(object sender, EventArgs e)
        {
            // Previous stops at page 1 but still rebinds that page.
            if (Convert.ToInt64(hdnPageIndex.Value) > 1)
                hdnPageIndex.Value = (Convert.ToInt64(hdnPageIndex.Value) - 1).ToString();

            BindGrid(Convert.ToInt64(hdnPageIndex.Value));
        }

        protected void btnGridNext_Click(object sender, EventArgs e)
        {
            // Next advances only while below the last page. With 25 records and PageSize 10 the
            // last page is 3, so from page 3 it rebinds page 3.
            if (Convert.ToInt64(hdnPageIndex.Value) < DivisionMethod(Convert.ToInt64(hdnTotalRecords.Value), grdSearch.PageSize))
                hdnPageIndex.Value = (Convert.ToInt64(hdnPageIndex.Value) + 1).ToString();

            BindGrid(Convert.ToInt64(hdnPageIndex.Value));
        }

        protected void btnGridLast_Click(object sender, EventArgs e)
        {
            // With zero records DivisionMethod returns 0, so Last binds page 0.
            hdnPageIndex.Value = DivisionMethod(Convert.ToInt64(hdnTotalRecords.Value), grdSearch.PageSize).ToString();


            BindGrid(Convert.ToInt64(hdnPageIndex.Value));
        }

        protected void btnSearch_Click(object sender, EventArgs e)
        {
            hdnPageIndex.Value = "1";

            // Search restarts at page 1, and BindGrid sends an empty @SearchText either way.
            BindGrid(1);
        }

        #endregion

        protected long DivisionMethod(long a, long b) 
        {
            // a / b is integer division on longs before being widened to double, so c is whole,
            // and any remainder adds one to give the page count. 25/10 gives 2 remainder 5, so 3,
            // while 20/10 gives 2. A zero b throws DivideByZeroException.
            double c = a / b;
            long d = a % b;
            if (d > 0)
            {
                return Convert.ToInt64(c) + 1;
            }
            else
                return Convert.ToInt64(c);
        }
    }
}
