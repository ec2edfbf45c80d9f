/*
 * Serves a page for building a mean kinetic temperature (MKT) report for one piece of equipment.
 * The user picks the equipment, a date and time range and one or more of its listed parameters. On
 * report, btnReport_Click first validates the range through GetReportDates and IsValidDateRange,
 * then encodes the chosen parameters through GetParameterList. It then rebuilds the stored MKT
 * rows through stored procedures and stores the selections in session before opening the PDF page.
 * The database used (main, archive or history) is chosen once in EquipmentPopulate from the route
 * value and carried to later postbacks through session flags.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class MKTAnalysis : System.Web.UI.Page
    {
        /// <summary>
        /// Set in "yyyy/MM/dd HH:mm" form by GetReportDates and read by InsertMKTValues in the same
        /// request, so GetReportDates must run first.
        /// </summary>
        private string strFromDate;
        private string strToDate;

        private GeneralFunction objGeneralFunction = new GeneralFunction();
        private CALVIVIO_DataLayer dtLayer = new CALVIVIO_DataLayer();

        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                lblFormTitle.Text = objGeneralFunction.GetFormTitle();
                // Defaults are set only on the first load, so postbacks keep the user's entries;
                // the dd-MM-yyyy text format is what GetReportDates slices by position.
                if (!IsPostBack)
                {
                    DateTime dtCurrentDt = System.DateTime.Now;
                    // The range defaults to the first day of the current month through today.
                    DateTime dtFromMnthDt = new DateTime(dtCurrentDt.Year, dtCurrentDt.Month, 1);
                    txtFromDate.Text = dtFromMnthDt.ToString("dd-MM-yyyy");
                    txtTodate.Text = System.DateTime.Now.ToString("dd-MM-yyyy");
                    EquipmentPopulate();
                }
                // Runs on every request, including postbacks, so the report button state is
                // reapplied each time.
                AccessRight();
            }
            catch { }
        }

        protected void AccessRight()
        {
            try
            {
                string strAccessRights = clsCryptography.Decrypt(Session["AccessRight"].ToString());
                if (strAccessRights == null) return;
                if (strAccessRights == string.Empty) return;
                // Only the sixth character of the decrypted rights string is checked; "0" there
                // disables the report button, while a null or empty string leaves it enabled.
                if (strAccessRights.Substring(5, 1) == "0") btnReport.Enabled = false;
            }
            catch (Exception ex)
            {
                // A missing session value or a rights string shorter than six characters throws
                // and lands here, so such users also lose the report button.
                btnReport.Enabled = false;
            }
        }

        private void EquipmentPopulate()
        {
            try
            {
                // All three flags are cleared first so only the database chosen on this load is
                // marked; EquipmentParameterPopulate and InsertMKTValues read these flags on later
                // postbacks.
                Session["IsArchiveDatabase"] = null;
                Session["IsHistoryDatabase"] = null;
                Session["IsMainDatabase"] = null;
                List<SqlParameter> _Params = new List<SqlParameter>();
                CALVIVIO_DataLayer objConnection = new CALVIVIO_DataLayer();
                try
                {
                    // Route DBType "1" selects the archive database and "2" the history database.
                    // Any other value keeps the data layer's default name and sets no flag. With
                    // no route value, the name is decrypted from the DBDatabaseName app setting.
                    if (Page.RouteData.Values["DBType"] != null)
                    {
                        if (Page.RouteData.Values["DBType"].ToString() == "1")
                        {
                            objConnection.strDBDatabaseName = objConnection.strDBDatabaseName_Archive;
                            Session["IsArchiveDatabase"] = objConnection.strDBDatabaseName;
                        }
                        else if (Page.RouteData.Values["DBType"].ToString() == "2")
                        {
                            objConnection.strDBDatabaseName = objConnection.strDBDatabaseName_History;
                            Session["IsHistoryDatabase"] = objConnection.strDBDatabaseName;
                        }
                    }
                    else
                    {
                        objConnection.strDBDatabaseName = clsCryptography.Decrypt(System.Configuration.ConfigurationManager.AppSettings["DBDatabaseName"].ToString());
                        Session["IsMainDatabase"] = objConnection.strDBDatabaseName;
                    }

                }
                catch (Exception ex)
                {
                }
                _Params.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                DataSet ds = objConnection.GetDataSet("EquipmentMaster_Populate", _Params.ToArray(), "");
                this.ddlEquipment.DataSource = ds;
                // Binding is positional: column 0 of the first result table is the value and
                // column 1 is the display text, whatever their names.
                this.ddlEquipment.DataTextField = ds.Tables[0].Columns[1].ColumnName.ToString();
                this.ddlEquipment.DataValueField = ds.Tables[0].Columns[0].ColumnName.ToString();
                ddlEquipment.DataBind();
                // The placeholder sits at index 0, so btnReport_Click treats SelectedIndex > 0 as
                // a real equipment choice.
                ddlEquipment.Items.Insert(0, "Select Equipment");
            }
            catch
            {
            }
        }

        private void EquipmentParameterPopulate()
        {
            try
            {
                List<SqlParameter> _Params = new List<SqlParameter>();
                CALVIVIO_DataLayer objConnection = new CALVIVIO_DataLayer();
                // Only the archive and history flags are checked; with the main flag or no flag,
                // the data layer keeps its default database name.
                if (Session["IsArchiveDatabase"] != null)
                {
                    objConnection.strDBDatabaseName = objConnection.strDBDatabaseName_Archive;
                    Session["IsArchiveDatabase"] = objConnection.strDBDatabaseName;
                }
                else if (Session["IsHistoryDatabase"] != null)
                {
                    objConnection.strDBDatabaseName = objConnection.strDBDatabaseName_History;
                    Session["IsHistoryDatabase"] = objConnection.strDBDatabaseName;
                }
                HiddenField thdnPageIndex = (HiddenField)this.FindControl("hdnPageIndex");
                _Params.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                _Params.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", ddlEquipment.SelectedValue, SqlDbType.BigInt, 0, ParameterDirection.Input));
                DataSet ds = objConnection.GetDataSet("EquipmentMasterParameter_Populate", _Params.ToArray(), "");
                // Parameters bind by column position, like the equipment list, and their list
                // order determines the numbers GetParameterList sends.
                this.lstMkt.DataSource = ds;
                this.lstMkt.DataTextField = ds.Tables[0].Columns[1].ColumnName.ToString();
                this.lstMkt.DataValueField = ds.Tables[0].Columns[0].ColumnName.ToString();
                lstMkt.DataBind();
                try
                {
                    // The equipment type comes from the first returned row; if no rows come back,
                    // the exception is swallowed and the hidden field keeps its previous value.
                    hdnEquipmentType.Value = ds.Tables[0].Rows[0]["EquipmentType"].ToString();
                }
                catch (Exception ex)
                {
                }
            }
            catch
            {
            }
        }

        protected void ddlEquipment_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The parameter list is refilled only when the equipment selection changes, which
            // clears any earlier parameter picks.
            EquipmentParameterPopulate();
        }

        protected void btnlstMktRefresh_Click(object sender, EventArgs e)
        {
            lstMkt.ClearSelection();
        }

        protected bool IsValidDateRange(DateTime FromDate, DateTime ToDate)
        {
            bool bCheck = false;
            // Counts the days in FromDate's year as the difference from 31 December to 1 January
            // plus one, giving 365 or 366.
            DateTime dtToDecFirst = new DateTime(FromDate.Year, 12, 31);
            DateTime dtToJanFirst = new DateTime(FromDate.Year, 1, 1);
            TimeSpan tstoJanFirst = dtToDecFirst - dtToJanFirst;
            int nLastYearDaysCount = tstoJanFirst.Days + 1;
            DateTime dtSecondDecFirst = new DateTime(FromDate.Year, 12, 31);
            DateTime dtSecondJanFirst = new DateTime(FromDate.Year, 1, 1);
            TimeSpan tstSecondoJanFirst = dtSecondDecFirst - dtSecondJanFirst;
            int nSecondLastYearDaysCount = tstSecondoJanFirst.Days + 1;
            // The absolute day difference ignores the time of day and which date comes first, so a
            // reversed range of the same length still passes.
            float nDateDifference = Convert.ToSingle(Math.Abs((FromDate - ToDate).Days).ToString());
            // Example: in a 365-day year, a span of 366 days fails; in a leap year it passes, and
            // 367 days fails.
            if (nLastYearDaysCount == 365 && nSecondLastYearDaysCount == 365)
            {
                if (nDateDifference <= 365)
                {
                    bCheck = true;
                }
            }
            else
            {
                if (nDateDifference <= 366)
                {
                    bCheck = true;
                }
            }
            return bCheck;
        }

        protected void btnReport_Click(object sender, EventArgs e)
        {
            try
            {
                #region GetSelectedDateRange

                // Steps run in this order: dates, then parameters, then the MKT rebuild, and only
                // then the equipment check; each failing check shows an alert and stops.
                if (!GetReportDates())
                {
                    return;
                }
                #endregion

                if (!GetParameterList())
                {
                    return;
                }

                InsertMKTValues();

                if (ddlEquipment.SelectedIndex > 0)
                {
                    Session["MKTEquipment"] = ddlEquipment.SelectedValue;
                    Session["MKTEquipmentName"] = ddlEquipment.SelectedItem.Text;
                }
                else
                {
                    objGeneralFunction.BootBoxAlert("SELECT EQUIPMENT FIRST TO VIEW REPORT!!!", Page);
                    return;
                }
                // ddlAction.SelectedItem is concatenated directly, so its text becomes part of the
                // report name.
                Session["MKTReportName"] = "MKT Analaysis " + ddlAction.SelectedItem;
                Session["MKTAction"] = ddlAction.SelectedValue;
                // The report opens MKTAnalysisPdfReport in a new browser window through a client
                // script registered on the async response.
                ScriptManager.RegisterClientScriptBlock(this.Page, this.Page.GetType(), "windowKey", "window.open('MKTAnalysisPdfReport');", true);
            }
            catch
            {
            }
        }

        private bool GetParameterList()
        {
            // Both session values are cleared first so a failed selection leaves no stale list
            // from an earlier report.
            Session["MKTParameterName"] = null;
            Session["MKTParameter"] = null;
            bool bCheck = false;
            int nI = 0;
            for (int nCount = 0; nCount < lstMkt.Items.Count; nCount++)
            {
                if (lstMkt.Items[nCount].Selected)
                {
                    bCheck = true;
                    if (Session["MKTParameter"] == null) Session["MKTParameter"] = "";
                    if (Session["MKTParameter"] != null && Session["MKTParameter"] != string.Empty) Session["MKTParameter"] = Session["MKTParameter"] + ",";
                    // Each selected item at index nCount is sent as 2*nCount+1 when the equipment
                    // type contains "H", and otherwise as nCount+1. Example: picking items 0 and 2
                    // gives ",1,5," for an "H" type and ",1,3," for any other type.
                    nI = (nCount * 2) + 1;
                    if (hdnEquipmentType == null || hdnEquipmentType.Value.Contains("H")) Session["MKTParameter"] = Session["MKTParameter"].ToString() + nI.ToString();
                    else Session["MKTParameter"] = Session["MKTParameter"].ToString() + (nCount + 1).ToString();
                    // The display name keeps only the text before the first "(", so a unit suffix
                    // in parentheses is dropped.
                    if (Session["MKTParameterName"] == null || Session["MKTParameterName"].ToString() == "") Session["MKTParameterName"] = lstMkt.Items[nCount].Text.ToString().Split('(')[0].ToString();
                    else Session["MKTParameterName"] = Session["MKTParameterName"].ToString() + "," + lstMkt.Items[nCount].Text.ToString().Split('(')[0].ToString();
                }
            }
            if (!bCheck)
            {
                objGeneralFunction.BootBoxAlert("SELECT ATLEAST ONE PARAMETER TO VIEW REPORT!!!", Page);
                return false;
            }
            else
            {
                // Leading and trailing commas are added so every entry, including the first and
                // last, is wrapped by commas on both sides.
                Session["MKTParameter"] = "," + Session["MKTParameter"].ToString() + ",";
                Session["MKTParameterName"] = "," + Session["MKTParameterName"].ToString() + ",";
                return true;
            }
        }

        private bool GetReportDates()
        {

            // Characters 6–9 of the dd-MM-yyyy text give the year, 3–4 the month and 0–1 the day;
            // these are joined with the hour and minute lists into "yyyy/MM/dd HH:mm". Text that
            // is shorter or malformed throws, and btnReport_Click's catch swallows it.
            strFromDate = txtFromDate.Text.Substring(6, 4).ToString() + "/" + txtFromDate.Text.Substring(3, 2).ToString() + "/" + txtFromDate.Text.Substring(0, 2).ToString() + " " + ddlFromHours.SelectedValue + ":" + ddlFromMins.SelectedValue;
            strToDate = txtTodate.Text.Substring(6, 4).ToString() + "/" + txtTodate.Text.Substring(3, 2).ToString() + "/" + txtTodate.Text.Substring(0, 2).ToString() + " " + ddlToHrs.SelectedValue + ":" + ddlToMins.SelectedValue;

            if (!IsValidDateRange(Convert.ToDateTime(strFromDate), Convert.ToDateTime(strToDate)))
            {
                objGeneralFunction.BootBoxAlert("INVALID DATE RANGE...", Page);
                return false;
            }
            else
            {
                Session["MKTReportFromDate"] = strFromDate;
                Session["MKTReportToDate"] = strToDate;
                return true;
            }
        }

        protected void chkAll_CheckedChanged(object sender, EventArgs e)
        {
            bool bCheck = false;
            // With no parameters loaded, the box is forced back to unchecked so it cannot show a
            // selection that does not exist.
            if (lstMkt.Items.Count == 0)
            {
                chkAll.Checked = false;
            }
            else
            {
                bCheck = chkAll.Checked;
                for (int nCount = 0; nCount < lstMkt.Items.Count; nCount++)
                {
                    lstMkt.Items[nCount].Selected = bCheck;
                }
                // The caption tracks the state, so the same checkbox reads "Deselect All" once
                // everything is selected.
                if (bCheck) chkAll.Text = "Deselect All";
                else chkAll.Text = "Select All";
            }
        }

        private void InsertMKTValues()
        {
            try
            {
                List<SqlParameter> _Params = new List<SqlParameter>();
                _Params.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", ddlEquipment.SelectedValue, SqlDbType.BigInt, 0, ParameterDirection.Input));
                _Params.Add(objGeneralFunction.GetSqlParameter("@MKTType", ddlAction.SelectedValue, SqlDbType.NVarChar, 5, ParameterDirection.Input));
                _Params.Add(objGeneralFunction.GetSqlParameter("@FromDateTime", strFromDate, SqlDbType.DateTime, 0, ParameterDirection.Input));
                _Params.Add(objGeneralFunction.GetSqlParameter("@ToDateTime", strToDate, SqlDbType.DateTime, 0, ParameterDirection.Input));

                CALVIVIO_DataLayer objConnection = new CALVIVIO_DataLayer();
                // The archive or history database name is taken from the session flags set in
                // EquipmentPopulate; otherwise the data layer's default database is used.
                if (Session["IsArchiveDatabase"] != null)
                    objConnection.strDBDatabaseName = Session["IsArchiveDatabase"].ToString();
                else if (Session["IsHistoryDatabase"] != null)
                    objConnection.strDBDatabaseName = Session["IsHistoryDatabase"].ToString();

                SqlDataReader dr = objConnection.GetDataReader("EquipmentMasterLogMKT_GetPending", _Params.ToArray());
                // Nothing is deleted or rewritten unless the pending procedure returns at least
                // one interval for this equipment, MKT type and range.
                if (dr.HasRows)
                {
                    List<SqlParameter> _ParamsDel = new List<SqlParameter>();
                    _ParamsDel.Add(objGeneralFunction.GetSqlParameter("@UserName", Session["Loginname"].ToString(), SqlDbType.NVarChar, 50, ParameterDirection.Input));
                    // dtLayer is pointed at the same database as the reader so the delete and each
                    // manage call hit the database that was just read.
                    dtLayer.strDBDatabaseName = objConnection.strDBDatabaseName;
                    // The user's existing MKT rows are deleted once, before the loop, so the
                    // intervals written below replace them rather than adding to them.
                    dtLayer.ExecuteSP("EquipmentMasterLogMKT_Delete", _ParamsDel.ToArray());
                    while (dr.Read())
                    {
                        List<SqlParameter> _Params1 = new List<SqlParameter>();
                        // Each pending row's StartDate and EndDate are reformatted with a month
                        // abbreviation before being passed as the interval for
                        // EquipmentMasterMKT_Manage.
                        _Params1.Add(objGeneralFunction.GetSqlParameter("@FromDate", Convert.ToDateTime(dr["StartDate"].ToString()).ToString("yyyy-MMM-dd HH:mm:ss"), SqlDbType.DateTime, 0, ParameterDirection.Input));
                        _Params1.Add(objGeneralFunction.GetSqlParameter("@ToDate", Convert.ToDateTime(dr["EndDate"].ToString()).ToString("yyyy-MMM-dd HH:mm:ss"), SqlDbType.DateTime, 0, ParameterDirection.Input));
                        _Params1.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", ddlEquipment.SelectedValue, SqlDbType.BigInt, 0, ParameterDirection.Input));
                        _Params1.Add(objGeneralFunction.GetSqlParameter("@MKTType", ddlAction.SelectedValue, SqlDbType.NVarChar, 5, ParameterDirection.Input));
                        _Params1.Add(objGeneralFunction.GetSqlParameter("@UserName", Session["Loginname"].ToString(), SqlDbType.NVarChar, 50, ParameterDirection.Input));
                        dtLayer.ExecuteSP("EquipmentMasterMKT_Manage", _Params1.ToArray());
                    }
                }
                dr.Dispose();
                objConnection = null;
            }
            catch
            {
            }
        }
    }
}
