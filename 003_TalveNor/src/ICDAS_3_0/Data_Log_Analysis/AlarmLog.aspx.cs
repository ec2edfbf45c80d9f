/*
 * Shows the alarm audit-trail records of one piece of equipment over a chosen date and time range,
 * lets the user acknowledge the rows they tick after re-entering their password with a comment,
 * and opens PDF reports in a new window. Page_Load fills the default dates, the equipment list and
 * the button rights. Changing the equipment or pressing Search runs
 * ddlEquipment_SelectedIndexChanged, which validates the range and binds the grid. The route value
 * DBType picks the main, archive or history database. Session values carry the login, branch,
 * rights and report parameters between requests and to the report pages opened from here.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data.SqlClient;
using System.Configuration;
using iTextSharp.text;
using iTextSharp.text.pdf;
using AjaxControlToolkit;
using AjaxControlToolkit.HTMLEditor;

namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    /// <summary>
    /// Code-behind for the alarm log page; all state between postbacks lives in control state and
    /// Session, not in fields.
    /// </summary>
    public class AlarmLog : System.Web.UI.Page
    {
        protected global::System.Web.UI.UpdateProgress UpdateProgress1;
        protected global::System.Web.UI.UpdatePanel upnlwzAlarmLog;
        protected global::System.Web.UI.WebControls.Label lblFormTitle;
        protected global::System.Web.UI.WebControls.TextBox txtFromDate;
        protected global::AjaxControlToolkit.CalendarExtender calFromDate;
        protected global::System.Web.UI.WebControls.DropDownList ddlFromHours;
        protected global::System.Web.UI.WebControls.DropDownList ddlFromMins;
        protected global::System.Web.UI.WebControls.TextBox txtTodate;
        protected global::AjaxControlToolkit.CalendarExtender calToDate;
        protected global::System.Web.UI.WebControls.DropDownList ddlToHrs;
        protected global::System.Web.UI.WebControls.DropDownList ddlToMins;
        protected global::System.Web.UI.WebControls.DropDownList ddlEquipment;
        protected global::System.Web.UI.WebControls.DropDownList ddlAlarmType;
        protected global::System.Web.UI.WebControls.Button btnSearch;
        protected global::System.Web.UI.HtmlControls.HtmlTable tblHeader0;
        protected global::System.Web.UI.WebControls.CheckBox chkAll;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvNodata;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl AdjResultsDiv;
        protected global::System.Web.UI.WebControls.GridView grdAlarmLog;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvValidation;
        /// <summary>
        /// Holds a comma-terminated list of the record ids ticked in the grid, built by
        /// chkRecordId_CheckedChanged; an empty value means nothing is selected.
        /// </summary>
        protected global::System.Web.UI.WebControls.TextBox txtAlarmLogIds;
        protected global::System.Web.UI.WebControls.TextBox txtUsername;
        protected global::System.Web.UI.WebControls.TextBox txtPassword;
        protected global::System.Web.UI.HtmlControls.HtmlTextArea txtComments;
        protected global::System.Web.UI.WebControls.Button btnPrint;
        protected global::System.Web.UI.WebControls.Button btnTrendReport;
        protected global::System.Web.UI.WebControls.Button btnAck;

        /// <summary>
        /// One helper instance per request, used for page titles, SQL parameter creation and
        /// BootBox alert scripts.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();

        /// <summary>
        /// Runs on every request before any button or list event, so the rights applied here are in
        /// force when those handlers read Enabled.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            lblFormTitle.Text = objGeneralFunction.GetFormTitle();
            // Both buttons are re-enabled on every request so that a disable from an earlier
            // postback, such as an empty search result, does not stick; AccessRight then applies
            // the user's rights.
            btnAck.Enabled = true;
            btnPrint.Enabled = true;

            // Copied from Session on every request, so the user name sent with an acknowledgement
            // is always the logged-in one whatever was typed.
            txtUsername.Text = Session["LoginName"].ToString();
            if (!IsPostBack)
            {
                // Defaults the range to the first day of the current month through today; such a
                // range spans at most 30 days, so the GetReportDates call below cannot fail on it.
                DateTime sysDate1 = System.DateTime.Now;
                DateTime myDate1 = new DateTime(sysDate1.Year, sysDate1.Month, 1);
                txtFromDate.Text = myDate1.ToString("dd-MM-yyyy");
                txtTodate.Text = System.DateTime.Now.ToString("dd-MM-yyyy");
                // No records are ticked yet, so password and comment are not required by the
                // browser.
                UpdatePasswordCommentValidation(false);
                GetReportDates();
                Equipment_Populate();
            }
            AccessRight();
        }
        /// <summary>
        /// Reads the decrypted rights string character by character: a "0" at index 5 disables
        /// Print and a "0" at index 3 disables Acknowledge.
        /// </summary>
        protected void AccessRight()
        {
            try
            {
                string strAccessRight = clsCryptography.Decrypt(Session["AccessRight"].ToString());
                if (strAccessRight != null && strAccessRight != string.Empty)
                {
                    if (strAccessRight.Substring(5, 1) == "0") btnPrint.Enabled = false;
                    if (strAccessRight.Substring(3, 1) == "0") btnAck.Enabled = false;
                }
            }
            catch (Exception)
            {
                btnPrint.Enabled = false;
                btnAck.Enabled = false;
            }
        }
        /// <summary>
        /// Chooses the database for this request from the route and fills the equipment list from
        /// it.
        /// </summary>
        private void Equipment_Populate()
        {
            List<SqlParameter> Params = new List<SqlParameter>();
            CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
            DataSet ds = new DataSet();
            // All three flags are cleared first so that afterwards at most one of them names the
            // database in use.
            Session["IsMainDatabase"] = null;
            Session["IsArchiveDatabase"] = null;
            Session["IsHistoryDatabase"] = null;
            try
            {
                // DBType "1" selects the archive database and "2" the history database; in both
                // cases acknowledgement and its password/comment panel are hidden. Any other
                // DBType value leaves the data layer's own database name and sets no flag.
                if (Page.RouteData.Values["DBType"] != null)
                {
                    if (Page.RouteData.Values["DBType"].ToString() == "1")
                    {
                        objCALVIVIO_DataLayer.strDBDatabaseName = objCALVIVIO_DataLayer.strDBDatabaseName_Archive;
                        Session["IsArchiveDatabase"] = objCALVIVIO_DataLayer.strDBDatabaseName;
                        btnAck.Visible = false;
                        dvValidation.Visible = false;
                    }
                    else if (Page.RouteData.Values["DBType"].ToString() == "2")
                    {
                        objCALVIVIO_DataLayer.strDBDatabaseName = objCALVIVIO_DataLayer.strDBDatabaseName_History;
                        Session["IsHistoryDatabase"] = objCALVIVIO_DataLayer.strDBDatabaseName;
                        btnAck.Visible = false;
                        dvValidation.Visible = false;
                    }
                }
                else
                {
                    // With no DBType route value, the main database name comes from the encrypted
                    // DBDatabaseName app setting.
                    objCALVIVIO_DataLayer.strDBDatabaseName = clsCryptography.Decrypt(ConfigurationManager.AppSettings["DBDatabaseName"].ToString());
                    Session["IsMainDatabase"] = objCALVIVIO_DataLayer.strDBDatabaseName;
                }

                Params.Add(objGeneralFunction.GetSqlParameter("@EquipmentStatus", 2, SqlDbType.NVarChar, 50, ParameterDirection.Input));
                Params.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                ds = objCALVIVIO_DataLayer.GetDataSet("EquipmentMaster_Populate", Params.ToArray(), "");

                ddlEquipment.DataSource = ds;
                // The procedure's first column is used as the item value (the equipment key) and
                // the second as the displayed text.
                ddlEquipment.DataTextField = ds.Tables[0].Columns[1].ColumnName;
                ddlEquipment.DataValueField = ds.Tables[0].Columns[0].ColumnName;
                ddlEquipment.DataBind();
                // The placeholder takes index 0, so every handler treats SelectedIndex > 0 as "a
                // real equipment is chosen".
                ddlEquipment.Items.Insert(0, "Select Equipment");
                ddlEquipment.SelectedIndex = 0;
            }
            catch
            {
            }
        }

        /// <summary>
        /// Builds "yyyy/MM/dd HH:mm" strings from the dd-MM-yyyy text boxes and the hour and minute
        /// lists, validates the span, and stores both in Session for the queries and reports.
        /// </summary>
        protected void GetReportDates()
        {
            // Example: "07-04-2023" with hour "08" and minute "30" selected gives "2023/04/07
            // 08:30". The text must be exactly in dd-MM-yyyy form or Substring or
            // Convert.ToDateTime throws.
            string dtFromDate = txtFromDate.Text.Substring(6, 4).ToString() + "/" + txtFromDate.Text.Substring(3, 2).ToString() + "/" + txtFromDate.Text.Substring(0, 2).ToString() + " " + ddlFromHours.SelectedValue + ":" + ddlFromMins.SelectedValue;
            string dtToDate = txtTodate.Text.Substring(6, 4).ToString() + "/" + txtTodate.Text.Substring(3, 2).ToString() + "/" + txtTodate.Text.Substring(0, 2).ToString() + " " + ddlToHrs.SelectedValue + ":" + ddlToMins.SelectedValue;
            if (!this.IsValidDateRange(Convert.ToDateTime(dtFromDate), Convert.ToDateTime(dtToDate)))
            {
                // The alert is registered before the throw; callers catch the exception silently,
                // so the alert is what the user sees and the search or report is abandoned.
                objGeneralFunction.BootBoxAlert("Invalid Date Range...", this.Page);
                throw new InvalidOperationException("Invalid Date Range...");
            }
            else
            {
                // These Session values are the only path by which the dates reach the list query
                // and the report pages.
                Session["AATReportFromDate"] = dtFromDate;
                Session["AATReportToDate"] = dtToDate;
            }
        }
        /// <summary>
        /// Stores the report parameters in Session and then opens the PDF page in a new browser
        /// window.
        /// </summary>
        protected void btnPrint_Click(object sender, EventArgs e)
        {
            // Re-checks the server-side state set in Page_Load, so a disabled button cannot be
            // triggered by a forged postback.
            if (!btnPrint.Enabled) return;
            try
            {
                if (this.ddlEquipment.SelectedIndex > 0)
                {
                    GetReportDates();
                    Session["AATReportName"] = "Alarm Log Report Date wise";
                    Session["AATEquipmentName"] = this.ddlEquipment.SelectedValue;
                    Session["AATAlarmType"] = this.ddlAlarmType.SelectedValue;
                    // Fixed value passed to the report through Session alongside the equipment and
                    // alarm type.
                    Session["AATReviewApproveType"] = "3";
                    // The script only opens the URL; everything the report needs must already be
                    // in Session, which is why the Session writes come first.
                    System.Web.UI.ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "windowKey", "window.open('AlarmLogPdfReport');", true);
                }
                else
                {
                    objGeneralFunction.BootBoxAlert("Please Select Equipment", this.Page);
                }
            }
            catch
            {
            }
        }
        
        /// <summary>
        /// Acknowledges every ticked row: first confirms at least one is ticked, then checks the
        /// password, then updates rows one by one.
        /// </summary>
        protected void btnAck_Click(object sender, EventArgs e)
        {
            if (!btnAck.Enabled) return;
            CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
            string strReturnMessage = string.Empty;
            Int64 intReturnId = 0;
            bool blnIsRecordsSelected = false;
            // Zero rows gives -1, so neither loop runs and the "select record" alert is shown.
            int nCount = grdAlarmLog.Rows.Count - 1; // First get the total records
            try
            {
                for (int i = 0; i <= nCount; i++)// Search all nGridView records
                {
                    CheckBox objchkRecordId = (CheckBox)grdAlarmLog.Rows[i].FindControl("chkRecordId");
                    if (objchkRecordId.Checked)
                    {
                        blnIsRecordsSelected = true;
                    }
                }
                if (!blnIsRecordsSelected)
                {
                    objGeneralFunction.BootBoxAlert("PLEASE FIRST SELECT RECORD TO ACKNOWLEDGE", this.Page);
                    return;
                }
                // No row is updated unless the re-entered password passes.
                if (CheckUserPassword())
                {

                    for (int i = 0; i <= nCount; i++)// Search all nGridView records
                    {
                        CheckBox objchkRecordId = (CheckBox)grdAlarmLog.Rows[i].FindControl("chkRecordId");
                        if (objchkRecordId.Checked)
                        {
                            // Each row has its own try, so one failed update does not stop the
                            // rest; the message and id kept afterwards come from the last row that
                            // returned them.
                            try
                            {
                                blnIsRecordsSelected = true;
                                List<SqlParameter> ListParams = new List<SqlParameter>();
                                // The first grid cell carries the audit-trail record id; the
                                // comment and the logged-in name are sent with each row.
                                ListParams.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterAlarmAuditTrailId", grdAlarmLog.Rows[i].Cells[0].Text, SqlDbType.BigInt, 0, ParameterDirection.Input));
                                ListParams.Add(objGeneralFunction.GetSqlParameter("@AckUserId", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                                ListParams.Add(objGeneralFunction.GetSqlParameter("@AckComments", txtComments.InnerText, SqlDbType.NVarChar, 255, ParameterDirection.Input));
                                ListParams.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 1000, ParameterDirection.Output));
                                ListParams.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));
                                objCALVIVIO_DataLayer.ExecuteSP("EquipmentMasterAlarmAuditTrail_Update", ListParams.ToArray(), out strReturnMessage, out intReturnId);
                            }
                            catch
                            {
                            }
                        }
                    }

                    // A positive ReturnId from the last update only shows the message; otherwise
                    // the message is shown, the comment and password are cleared and the grid is
                    // reloaded through the equipment handler.
                    if (intReturnId > 0)
                    {
                        objGeneralFunction.BootBoxAlert(strReturnMessage, this.Page);
                    }
                    else
                    {
                        objGeneralFunction.BootBoxAlert(strReturnMessage, this.Page);
                        txtComments.InnerText = string.Empty;
                        txtPassword.Text = string.Empty;
                        ddlEquipment_SelectedIndexChanged(null, null);
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Returns true only when the typed password matches the logged-in user; empty user name or
        /// password returns false without an alert.
        /// </summary>
        private Boolean CheckUserPassword()
        {
            Boolean blnRetVal = false;
            List<SqlParameter> ListParams = new List<SqlParameter>();
            CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
            string strResult = string.Empty;
            Int64 intResult = 0;
            if (this.txtUsername.Text != "" & txtPassword.Text != "")
            {
                // For LoginType "1" users other than "admin", the check is local: the typed
                // password is encrypted and compared with the encrypted password kept in Session
                // at login.
                if (Session["LoginType"].ToString() == "1" && txtUsername.Text != "admin")
                {
                    if (Session["LDAPLoginPassword"].ToString() != clsCryptography.Encrypt(txtPassword.Text))
                    {
                        objGeneralFunction.BootBoxAlert("INVALID LOGIN PASSWORD", this.Page);
                        blnRetVal = false;
                    }
                    else
                        blnRetVal = true;
                }
                else
                {
                    // Everyone else is checked by the login procedure with encrypted name and
                    // password; a positive ReturnId means valid, otherwise its message is shown.
                    string ValidateLoginName = this.txtUsername.Text;
                    string LoginPassword = this.txtPassword.Text;

                    ListParams = new List<SqlParameter>();
                    ListParams.Add(objGeneralFunction.GetSqlParameter("@txtValidateLoginName", clsCryptography.Encrypt(ValidateLoginName), SqlDbType.NVarChar, 50, ParameterDirection.Input));
                    ListParams.Add(objGeneralFunction.GetSqlParameter("@txtLoginPassword", clsCryptography.Encrypt(LoginPassword), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    ListParams.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.VarChar, 255, ParameterDirection.Output));
                    ListParams.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));

                    DataSet dsResult = new DataSet();
                    objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
                    objCALVIVIO_DataLayer.ExecuteSP("UserMaster_LoginValidation", ListParams.ToArray(), out strResult, out intResult);
                    if (intResult > 0) blnRetVal = true;
                    else objGeneralFunction.BootBoxAlert(strResult, this.Page);
                }
            }
            return blnRetVal;
        }

        /// <summary>
        /// Loads the grid for the chosen equipment, alarm type and date range; also reused by
        /// Search and after acknowledgement with null arguments.
        /// </summary>
        protected void ddlEquipment_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                if (this.ddlEquipment.SelectedIndex > 0)
                {
                    this.grdAlarmLog.Visible = true;
                    // Validates and stores the date range first; an invalid range throws into the
                    // empty catch, so the grid keeps its previous content.
                    GetReportDates();
                    List<SqlParameter> Params = new List<SqlParameter>();
                    CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
                    DataSet ds = new DataSet();
                    // Repeats the database choice made in Equipment_Populate because the data
                    // layer object is created anew on each request.
                    Session["IsMainDatabase"] = null;
                    Session["IsArchiveDatabase"] = null;
                    Session["IsHistoryDatabase"] = null;
                    if (Page.RouteData.Values["DBType"] != null)
                    {
                        if (Page.RouteData.Values["DBType"].ToString() == "1")
                        {
                            objCALVIVIO_DataLayer.strDBDatabaseName = objCALVIVIO_DataLayer.strDBDatabaseName_Archive;
                            Session["IsArchiveDatabase"] = objCALVIVIO_DataLayer.strDBDatabaseName;
                        }
                        else if (Page.RouteData.Values["DBType"].ToString() == "2")
                        {
                            objCALVIVIO_DataLayer.strDBDatabaseName = objCALVIVIO_DataLayer.strDBDatabaseName_History;
                            Session["IsHistoryDatabase"] = objCALVIVIO_DataLayer.strDBDatabaseName;
                        }
                    }
                    else
                    {
                        objCALVIVIO_DataLayer.strDBDatabaseName = clsCryptography.Decrypt(ConfigurationManager.AppSettings["DBDatabaseName"].ToString());
                        Session["IsMainDatabase"] = objCALVIVIO_DataLayer.strDBDatabaseName;
                    }

                    Params.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", this.ddlEquipment.SelectedValue, SqlDbType.BigInt, 0, ParameterDirection.Input));
                    Params.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                    Params.Add(objGeneralFunction.GetSqlParameter("@AlarmType", this.ddlAlarmType.SelectedValue, SqlDbType.NVarChar, 5, ParameterDirection.Input));
                    // The dates are read back from Session as just stored by GetReportDates.
                    Params.Add(objGeneralFunction.GetSqlParameter("@ReportFromDate", Session["AATReportFromDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
                    Params.Add(objGeneralFunction.GetSqlParameter("@ReportToDate", Session["AATReportToDate"].ToString(), SqlDbType.DateTime, 0, ParameterDirection.Input));
                    ds = objCALVIVIO_DataLayer.GetDataSet("EquipmentMasterAlarmAuditTrail_List", Params.ToArray(), "");
                    if (ds.Tables[0].Rows.Count > 0)
                    {
                        dvNodata.Visible = false;
                        tblHeader0.Visible = true;
                        // With rows, the results area gets a fixed 350px height with vertical
                        // scrolling.
                        AdjResultsDiv.Attributes.Add("style", "height:350px;overflow-y: auto; overflow-x: hidden;");
                        this.grdAlarmLog.DataSource = ds;
                        this.grdAlarmLog.DataBind();
                    }
                    else
                    {
                        AdjResultsDiv.Attributes.Add("style", "height:auto");
                        grdAlarmLog.Visible = false;
                        dvNodata.Visible = true;
                        tblHeader0.Visible = false;
                        // With no rows, Print and Acknowledge are disabled for this response only;
                        // the next request re-enables them in Page_Load.
                        btnPrint.Enabled = false;
                        btnAck.Enabled = false;
                    }
                }
                else
                {
                    // Without a real equipment selection the grid is unbound and hidden.
                    this.grdAlarmLog.DataSource = null;
                    this.grdAlarmLog.DataBind();
                    this.grdAlarmLog.Visible = false;
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Accepts the two dates when they are at most a year apart in either order: 365 days if
        /// FromDate's year has 365 days, otherwise 366.
        /// </summary>
        protected bool IsValidDateRange(System.DateTime FromDate, System.DateTime ToDate)
        {
            Boolean retVal = false;
            try
            {
                // Counts days in FromDate's year: 31 Dec minus 1 Jan is 364 days in 2023, plus one
                // gives 365; in 2024 it gives 366.
                DateTime endDate = new DateTime(FromDate.Year, 12, 31);
                DateTime startDate = new DateTime(FromDate.Year, 1, 1);
                TimeSpan ResultFromDate = endDate - startDate;
                int TotalDaysFromDate = ResultFromDate.Days + 1;

                DateTime enddtToDate = new DateTime(FromDate.Year, 12, 31);
                DateTime startdtToDate = new DateTime(FromDate.Year, 1, 1);
                TimeSpan ResultdtToDate = enddtToDate - startdtToDate;
                int TotalDaysdtToDate = ResultdtToDate.Days + 1;

                // Whole days between the dates, ignoring order and any partial day. Example:
                // 2023-01-01 to 2024-01-01 is 365 and passes; to 2024-01-02 is 366 and fails.
                float diff = Convert.ToSingle((Math.Abs((FromDate - ToDate).Days)).ToString());

                if (TotalDaysFromDate == 365 && TotalDaysdtToDate == 365)
                {
                    if (diff <= 365)
                    {
                        retVal = true;
                    }
                }
                else
                {
                    if (diff <= 366)
                    {
                        retVal = true;
                    }
                }

            }
            catch
            {

            }
            // False is also returned if any step throws.
            return retVal;
        }
        /// <summary>
        /// Search simply reruns the equipment handler with the current filters.
        /// </summary>
        protected void btnSearch_Click(object sender, EventArgs e)
        {
            ddlEquipment_SelectedIndexChanged(null, null);
        }
        /// <summary>
        /// Keeps txtAlarmLogIds in step with the ticked rows and switches the password and comment
        /// requirement on or off.
        /// </summary>
        protected void chkRecordId_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                // The checkbox's naming container is its grid row, which gives the row index and
                // the id in the first cell.
                GridViewRow row = (GridViewRow)((CheckBox)sender).NamingContainer;
                if (row == null) return;
                CheckBox objchkRecordId = (CheckBox)grdAlarmLog.Rows[row.RowIndex].FindControl("chkRecordId");
                string grdTxtRecordid = row.Cells[0].Text;
                if (objchkRecordId.Checked)
                {
                    // Example: ticking 12 then 15 gives "12,15,"; a value of "0" is treated the
                    // same as empty.
                    if (txtAlarmLogIds.Text == "0" || txtAlarmLogIds.Text == "") txtAlarmLogIds.Text = grdTxtRecordid + ","; else txtAlarmLogIds.Text = txtAlarmLogIds.Text + grdTxtRecordid + ",";
                }
                else
                {
                    // Removes the first occurrence of the id and its trailing comma, so unticking
                    // 12 in "12,15," leaves "15,". If the id is not found, Remove throws and the
                    // catch leaves the text unchanged.
                    txtAlarmLogIds.Text = txtAlarmLogIds.Text.Remove(txtAlarmLogIds.Text.IndexOf(grdTxtRecordid), grdTxtRecordid.Length + 1);
                }

                // Once the list is empty again, the browser no longer requires password and
                // comment.
                if (txtAlarmLogIds.Text == string.Empty)
                {
                    UpdatePasswordCommentValidation(false);
                }
                else
                {
                    UpdatePasswordCommentValidation(true);
                }

            }
            catch
            {
            }
        }

        /// <summary>
        /// Adds or removes the HTML required attribute on the password and comment boxes, so the
        /// browser blocks submitting without them only while records are selected.
        /// </summary>
        protected void UpdatePasswordCommentValidation(Boolean blnValidation)
        {
            if (!blnValidation)
            {
                txtPassword.Attributes.Remove("required");
                txtComments.Attributes.Remove("required");
            }
            else
            {
                txtPassword.Attributes.Add("required", "required");
                txtComments.Attributes.Add("required", "required");
            }
        }

        /// <summary>
        /// Same pattern as Print, but for the trend report: the range is validated and copied from
        /// the AAT keys to the ATR keys before the window is opened.
        /// </summary>
        protected void btnTrendReport_Click(object sender, EventArgs e)
        {
            try
            {
                if (this.ddlEquipment.SelectedIndex > 0)
                {
                    GetReportDates();
                    Session["ATRReportName"] = "Alarm AuditTrail Trend Report";
                    Session["ATRReportFromDate"] = Session["AATReportFromDate"]; Session["ATRReportToDate"] = Session["AATReportToDate"];
                    // The filter parameter is set to empty and the branch comes from the login
                    // Session.
                    Session["ATRReportBranchId"] = Session["BranchId"].ToString(); Session["ATRFilterParameter"] = string.Empty;
                    Session["ATREquipmentName"] = this.ddlEquipment.SelectedValue;
                    // Uses the same script key as Print; only one of these handlers runs per
                    // postback.
                    System.Web.UI.ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "windowKey", "window.open('AlarmLogTrendPdfReport');", true);
                }
                else
                {
                    // The trend report also needs a real equipment selection; otherwise only this
                    // alert is shown.
                    objGeneralFunction.BootBoxAlert("Please Select Equipment", this.Page);
                }
            }
            catch
            {
            }
        }
    }
}
