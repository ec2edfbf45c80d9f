/*
 * Lets a user pick an equipment record from a search grid or the toolbar, shows its door access
 * settings on the second wizard step, and saves edited access users back to the database.
 * Grid_DoubleClick and Tool_BarEdit both switch the wizard to step index 1 and call
 * DisplayOperation. That method reads the record, keeps the loaded values in hidden fields, and
 * binds either a fixed 25-row PLC grid or a resizable biometric grid. Tool_BarSave checks the
 * route access flag before calling UpdateAccessUsers, which re-checks the user's password, builds
 * comma-terminated user and card lists from the grid text boxes, calls the update procedure and
 * queues device messages for settings that differ from the loaded ones. The biometric grid's table
 * is carried between postbacks in ViewState, so the row count dropdown can grow or shrink it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Data.SqlClient;
using System.Data;

namespace TalveNor.WELRANO_3_0.Configuration
{
    public class DoorAccessUsers : System.Web.UI.Page
    {
        GeneralFunction objGeneralFunction = new GeneralFunction();
        /// <summary>
        /// Shared data layer used by UpdateAccessUsers; Page_Load, DisplayOperation and
        /// CheckUserPassword create their own local instances instead.
        /// </summary>
        CALVIVIO_DataLayer dtLayer = new CALVIVIO_DataLayer();
        /// <summary>
        /// Working tables for the two grids, new on each page instance; each Bind method adds its
        /// columns and rows here, then releases the table after binding.
        /// </summary>
        DataTable dtPLC = new DataTable();
        DataTable dtBio = new DataTable();

        protected UpdateProgress UpdateProgress1;
        protected UpdatePanel upnlwzDoorAccessUsers;
        protected HiddenField hdnRecordId;
        protected HiddenField hdnRecordIds;
        protected HiddenField hdnRowIndex;
        protected HiddenField hdnEquipmentId;
        protected HiddenField hdnBannerText;
        protected HiddenField hdnUsernameDisplay;
        protected HiddenField hdnBiometricIPAddress;
        /// <summary>
        /// The old code and name lists hold the values as loaded by DisplayOperation.
        /// UpdateAccessUsers sends them with the new lists and compares the names to decide whether
        /// biometric user messages are queued.
        /// </summary>
        protected HiddenField hdnOldAccessUserCode;
        protected HiddenField hdnOldAccessUserName;
        protected HiddenField hdnNewAccessUserCode;
        protected HiddenField hdnNewAccessUserName;
        protected HiddenField hdnUpdatedUsers;
        protected HiddenField hdnUpdatedCardNo;
        protected HiddenField hdnBranchId;
        /// <summary>
        /// Row count currently in the biometric table, carried across postbacks so
        /// ddlBioUsers_SelectedIndexChanged can tell whether to add or remove rows.
        /// </summary>
        protected HiddenField hdnOldSelectedUsers;
        /// <summary>
        /// Door access type code from the loaded record; "P" makes UpdateAccessUsers read the PLC
        /// grid, and any other value makes it read the biometric grid.
        /// </summary>
        protected HiddenField hdnDoorAccess;
        protected HiddenField hdncomments;
        protected Label lblFormTitle;
        protected HtmlAnchor aStep1;
        protected HtmlAnchor aStep2;
        protected User_Controls.ucToolBar ucToolBar;
        protected Wizard wzMain;
        protected WizardStep Step0;
        protected HtmlGenericControl dvControl;
        protected User_Controls.ucSearchGrid ucSearchGrid;
        protected WizardStep Step1;
        protected TextBox txtEquipmentName;
        protected TextBox txtStatus;
        protected TextBox txtEquipmentId;
        protected TextBox txtLoginInterval;
        protected TextBox txtEquipmentType;
        protected TextBox txtDoorAccessType;
        protected HtmlGenericControl divForPLC;
        protected HtmlTable tblHeader0;
        protected HtmlGenericControl dvScroll;
        protected GridView grdPLC;
        protected HtmlGenericControl divForBiometric;
        protected TextBox txtBioMetricBannerText;
        protected RadioButtonList rdbDoorAccess;
        protected TextBox txtBioIPAddress;
        protected DropDownList ddlBioMetricUsers;
        protected HtmlTable Table1;
        protected HtmlGenericControl dvBioMetric;
        protected GridView grdBioMetric;
        protected TextBox txtUsername;
        protected TextBox txtPassword;
        protected HtmlTextArea txtComments;
        protected Button btnSave;

        /// <summary>
        /// Toolbar and search grid handlers are attached on every request, because subscriptions
        /// live only on the current page instance and a postback's event would otherwise reach no
        /// handler. The form title and toolbar buttons are set only on the first load.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                CALVIVIO_DataLayer dtLayer = new CALVIVIO_DataLayer();

                dtLayer.ClearSessionDB();
                // Assign event handler for user control
                ucSearchGrid.GridDoubleClick +=
                new EventHandler<User_Controls.ucSearchGrid.GridDoubleClickArgs>(Grid_DoubleClick);
                ucToolBar.ToolBarEdit +=
                    new EventHandler<User_Controls.ucToolBar.ToolBarEditArg>(Tool_BarEdit);
                ucToolBar.ToolBarSave
                    += new EventHandler<User_Controls.ucToolBar.ToolBarSaveArg>(Tool_BarSave);


                ContentPlaceHolder m = (ContentPlaceHolder)this.Page.Master.FindControl("ContentPlaceHolder1");
                UserControl ctrl = (UserControl)m.FindControl("ucToolBar");

                if (!IsPostBack)
                {
                    lblFormTitle.Text = objGeneralFunction.GetFormTitle();

                    ucToolBar.SetToolBarButtons();
                }
                // The confirming username box is refilled from the session LoginName on every
                // request before events run, so CheckUserPassword always receives the logged-in
                // name.
                this.txtUsername.Text = Session["LoginName"].ToString();
            }
            catch
            {

            }
        }

        /// <summary>
        /// Gives the anchor aStep(n) for the active wizard step the class "selected" and every
        /// other step's anchor "disabled". Step index 0 maps to aStep1, so each wizard step needs a
        /// matching anchor; a failure is reported under the name wzMain_ActiveStepChanged.
        /// </summary>
        protected void SetStepHighlight()
        {
            try
            {
                for (int i = 0; i < this.wzMain.WizardSteps.Count; i++)
                {
                    HtmlAnchor ctrl = (HtmlAnchor)Master.FindControl("ContentPlaceHolder1").FindControl("aStep" + (i + 1));
                    if (this.wzMain.ActiveStepIndex == i)
                    {

                        ctrl.Attributes.Add("class", "selected");
                    }
                    else
                    {

                        ctrl.Attributes.Add("class", "disabled");
                    }
                }
            }
            catch (Exception ex)
            {
                objGeneralFunction.GenerateError(this.Page, "wzMain_ActiveStepChanged", ex.Message);
            }
        }

        /// <summary>
        /// The fourth character of the route's Access value gates saving: "0" shows an access
        /// denied alert, and anything else goes on to UpdateAccessUsers.
        /// </summary>
        private void Tool_BarSave(object sender, User_Controls.ucToolBar.ToolBarSaveArg e)
        {
            if (this.Page.RouteData.Values["Access"].ToString().Substring(3, 1) == "0")
            {
                objGeneralFunction.BootBoxAlert("ACCESS DENINED", this.Page);
            }
            else
                UpdateAccessUsers();
        }

        /// <summary>
        /// Opens the chosen grid row on the detail step. The record id handed to DisplayOperation
        /// is the text of the row's second cell, while hdnRecordIds keeps the id list carried by
        /// the event.
        /// </summary>
        private void Grid_DoubleClick(object sender,
    User_Controls.ucSearchGrid.GridDoubleClickArgs e)
        {
            this.txtEquipmentName.Focus();

            hdnRecordIds.Value = e.RecordIds;
            hdnRowIndex.Value = e.RowIndex.ToString();
            this.wzMain.ActiveStepIndex = 1;
            DisplayOperation(e.grRow.Cells[1].Text);

        }

        /// <summary>
        /// Loads the record named by the toolbar event's id on the detail step, with the row index
        /// reset to 0.
        /// </summary>
        private void Tool_BarEdit(object sender, User_Controls.ucToolBar.ToolBarEditArg e)
        {
            try
            {
                this.txtEquipmentName.Focus();
                hdnRecordIds.Value = e.RecordId;
                hdnRowIndex.Value = "0";
                this.wzMain.ActiveStepIndex = 1;
                DisplayOperation(e.RecordId);
            }
            catch
            {

            }
        }

        /// <summary>
        /// Loads one equipment record through EquipmentMaster_List and copies it into the step 2
        /// controls. The loaded values are kept in hidden fields that UpdateAccessUsers later
        /// compares with the edited ones; when no row comes back, only an alert is shown.
        /// </summary>
        private void DisplayOperation(string strRecordId)
        {
            try
            {
                // Navigation buttons are turned off only while the detail step is active, which
                // both callers set just before calling here.
                if (wzMain.ActiveStepIndex == 1)
                {
                    ucToolBar.SetNavigationButton(false);
                }
                List<SqlParameter> lstSqlParam = new List<SqlParameter>();
                lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", strRecordId, SqlDbType.BigInt, 0, ParameterDirection.Input));

                CALVIVIO_DataLayer dtLayer = new CALVIVIO_DataLayer();
                SqlDataReader drReader = dtLayer.GetDataReader("EquipmentMaster_List", lstSqlParam.ToArray());

                if (drReader.HasRows)
                {
                    while (drReader.Read())
                    {
                        #region { Assign Values }
                        hdnRecordId.Value = drReader["EquipmentMasterId"].ToString();
                        txtEquipmentName.Text = drReader["EquipmentName"].ToString();
                        hdnEquipmentId.Value = drReader["EquipmentId"].ToString();
                        txtEquipmentType.Text = drReader["EquipmentType"].ToString();
                        hdnBiometricIPAddress.Value = drReader["BiometricIPAddress"].ToString();
                        txtBioIPAddress.Text = drReader["BiometricIPAddress"].ToString();
                        txtBioMetricBannerText.Text = drReader["BiometricBannerText"].ToString();
                        hdnBannerText.Value = drReader["BiometricBannerText"].ToString();
                        txtLoginInterval.Text = drReader["EquipmnetLogRate"].ToString();
                        hdnOldAccessUserCode.Value = drReader["EquipmentAccessUserCode"].ToString();
                        hdnOldAccessUserName.Value = drReader["EquipmentAccessUserName"].ToString();
                        // An empty display setting leaves the radio list's selection as it is
                        // instead of selecting an item that does not exist.
                        if (drReader["DoorAccessUserNameDisplay"].ToString() != string.Empty)
                        { rdbDoorAccess.SelectedValue = drReader["DoorAccessUserNameDisplay"].ToString(); }
                        hdnUsernameDisplay.Value = drReader["DoorAccessUserNameDisplay"].ToString();
                        hdnBranchId.Value = Session["BranchId"].ToString();

                        // A status of "0" shows Active; any other value, including empty, shows
                        // Not Active.
                        if (drReader["EquipmentStatus"].ToString() == "0") txtStatus.Text = "Active"; else txtStatus.Text = "Not Active";
                        txtEquipmentId.Text = drReader["EquipmentId"].ToString();
                        // The dropdown takes the biometric user count as the number of commas in
                        // the stored name list: "A,B," splits into three parts, giving 2. An empty
                        // list selects 1.
                        if (drReader["EquipmentAccessUserName"].ToString() != string.Empty)
                        {
                            ddlBioMetricUsers.SelectedValue = (drReader["EquipmentAccessUserName"].ToString().Split(',').Length - 1).ToString();
                        }
                        else
                        {
                            ddlBioMetricUsers.SelectedValue = "1";
                        }
                        hdnDoorAccess.Value = drReader["DoorAccessType"].ToString();
                        // "P" binds the PLC grid and "B" binds the biometric grid; any other type
                        // shows neither section.
                        if (drReader["DoorAccessType"].ToString() == "P")
                        {
                            txtDoorAccessType.Text = "PLC";
                            divForPLC.Visible = true;
                            BindPLCGrid(drReader["EquipmentAccessUserName"].ToString());

                        }
                        else if (drReader["DoorAccessType"].ToString() == "B")
                        {
                            txtDoorAccessType.Text = "BIOMETRIC";
                            divForBiometric.Visible = true;
                            BindBIOMETRICGrid(drReader["EquipmentAccessUserName"].ToString(), drReader["EquipmentAccessUserCode"].ToString());
                            // Running the count handler right after binding brings the table in
                            // line with the dropdown: for an empty stored list the table has no
                            // rows and the dropdown says 1, so one blank row is added.
                            ddlBioUsers_SelectedIndexChanged(null, null);
                        }

                        #endregion
                    }
                }
                else
                {
                    objGeneralFunction.BootBoxAlert("NO RECORDS TO BE DISPLAYED", this.Page);
                }
                drReader.Close();
                dtLayer = null;

            }
            catch { }
        }
        /// <summary>
        /// Builds one row per comma-terminated name, numbered from 1, and pairs each name with the
        /// card number at the same position. With names "A,B," and cards "11" the loop runs twice:
        /// row 1 is A/11, and row 2 gets B with "0", because index 1 is past the end of the card
        /// split.
        /// </summary>
        protected void BindBIOMETRICGrid(string AccessUsers, string CardNumebers)
        {
            dtBio.Columns.Add("RowNumber", typeof(string));
            dtBio.Columns.Add("DoorAccessUsers", typeof(string));
            dtBio.Columns.Add("AccessCardNo", typeof(string));

            for (int i = 0; i < (AccessUsers.Split(',').Length) - 1; i++)
            {
                dtBio.Rows.Add();
                dtBio.Rows[i][0] = (i + 1).ToString();
                try
                {
                    dtBio.Rows[i][1] = AccessUsers.Split(',')[i].ToString();
                }
                catch (Exception ex)
                {
                    dtBio.Rows[i][1] = "";
                }
                try
                {
                    dtBio.Rows[i][2] = CardNumebers.Split(',')[i].ToString();
                }
                catch (Exception ex) { dtBio.Rows[i][2] = "0"; }

            }
            // The table is kept in ViewState so the count handler can resize it on later
            // postbacks, and its row count becomes the starting point for that resizing.
            ViewState["TempBiometric"] = dtBio;
            hdnOldSelectedUsers.Value = dtBio.Rows.Count.ToString();
            grdBioMetric.DataSource = dtBio;
            grdBioMetric.DataBind();
            dtBio.Dispose();
            dtBio = null;
        }

        /// <summary>
        /// Always shows 25 numbered rows; row i takes the i-th comma-separated name when one
        /// exists, otherwise a single space. For "A,B," rows 1 and 2 hold A and B, row 3 holds the
        /// empty part after the last comma, and rows 4 to 25 hold a space.
        /// </summary>
        protected void BindPLCGrid(string AccessUsers)
        {
            dtPLC.Columns.Add("RowNumber", typeof(string));
            dtPLC.Columns.Add("DoorAccessUsers", typeof(string));


            for (int i = 0; i <= 24; i++)
            {
                dtPLC.Rows.Add();
                dtPLC.Rows[i][0] = (i + 1).ToString();
                if ((AccessUsers.Split(',').Length) > i)
                    dtPLC.Rows[i][1] = AccessUsers.Split(',')[i].ToString();
                else
                    dtPLC.Rows[i][1] = " ";

            }
            grdPLC.DataSource = dtPLC;
            grdPLC.DataBind();
            dtPLC.Dispose();
            dtPLC = null;
        }

        /// <summary>
        /// Resizes the biometric table from the count in hdnOldSelectedUsers to the count chosen in
        /// the dropdown. Going from 3 to 5 appends rows numbered 4 and 5 with empty name and card.
        /// Going from 5 to 2 removes the rows at indexes 4, 3 and 2, keeping the first two rows
        /// with their entries. An equal count changes nothing but the rebind.
        /// </summary>
        protected void ddlBioUsers_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The table comes from ViewState, so BindBIOMETRICGrid must have stored it on this
            // request or an earlier one.
            dtBio = (DataTable)ViewState["TempBiometric"];
            int indexofddl = Convert.ToInt32(ddlBioMetricUsers.SelectedValue);
            if (Convert.ToInt32(hdnOldSelectedUsers.Value) < indexofddl)
            {
                hdnOldSelectedUsers.Value = indexofddl.ToString();
                for (int i = dtBio.Rows.Count; i < indexofddl; i++)
                {
                    dtBio.Rows.Add();
                    dtBio.Rows[i][0] = (i + 1).ToString();
                }
            }
            else
            {
                for (int i = Convert.ToInt32(hdnOldSelectedUsers.Value); i > indexofddl; i--)
                {
                    dtBio.Rows.RemoveAt(i - 1);
                }
                hdnOldSelectedUsers.Value = indexofddl.ToString();
            }



            grdBioMetric.DataSource = dtBio;
            grdBioMetric.DataBind();

        }

        /// <summary>
        /// Each step change refreshes the step anchors and the toolbar buttons.
        /// </summary>
        protected void wzMain_ActiveStepChanged(object sender, EventArgs e)
        {
            this.SetStepHighlight();
            ucToolBar.SetToolBarButtons();
        }

        protected void btnSave_Click(object sender, EventArgs e)
        {

        }

        protected void grdBioMetric_RowCommand(object sender, GridViewCommandEventArgs e)
        {

        }

        protected void grdBioMetric_RowDataBound(object sender, GridViewRowEventArgs e)
        {

        }
        /// <summary>
        /// Saves the edited access users once the password check passes. The new name and card
        /// lists are rebuilt from the grid text boxes on each call, with each entry followed by a
        /// comma, which is the format DisplayOperation reads back.
        /// </summary>
        protected void UpdateAccessUsers()
        {
            try
            {
                if (!CheckUserPassword())
                {
                    return;
                }
                hdnNewAccessUserName.Value = "";
                hdnNewAccessUserCode.Value = "";
                string OutputMessage = string.Empty;
                string strChangeData = string.Empty;

                long ReturnId;
                // For PLC, non-blank entries are appended in grid order; blank rows add nothing,
                // so later entries move up in the list.
                if (hdnDoorAccess.Value == "P")
                {
                    for (int i = 0; i < grdPLC.Rows.Count; i++)
                    {
                        if ((grdPLC.Rows[i].FindControl("txtPLCDoorAccessUsers") as TextBox).Text.Trim() == "")
                        {
                            if (hdnNewAccessUserName.Value.Length != 0) (hdnNewAccessUserName).Value.Remove(hdnNewAccessUserName.Value.Length - 1);
                        }
                        else
                            hdnNewAccessUserName.Value += (grdPLC.Rows[i].FindControl("txtPLCDoorAccessUsers") as TextBox).Text + ",";
                    }
                }
                else
                {
                    // For biometric, every row needs a name; the first empty one stops the save
                    // with an alert naming its 1-based row number, before anything is written. A
                    // card number is appended for every row, even when blank, so both lists keep
                    // the same positions.
                    for (int i = 0; i < grdBioMetric.Rows.Count; i++)
                    {
                        if ((grdBioMetric.Rows[i].FindControl("txtBioDoorAccessUsers") as TextBox).Text.Trim() == "")
                        {
                            objGeneralFunction.BootBoxAlert("PLEASE FILL OUT DETAILS FOR DOOR ACCESS USER " + (i + 1), this.Page);
                            return;
                        }
                        else
                            hdnNewAccessUserName.Value += (grdBioMetric.Rows[i].FindControl("txtBioDoorAccessUsers") as TextBox).Text + ",";
                        hdnNewAccessUserCode.Value += (grdBioMetric.Rows[i].FindControl("txtBioAccessCardNo") as TextBox).Text + ",";
                    }
                }

                List<SqlParameter> lstSqlParam = new List<SqlParameter>();

                lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", hdnRecordId.Value, SqlDbType.BigInt, 0, ParameterDirection.Input));
                lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@EquipmentName", txtEquipmentName.Text, SqlDbType.NVarChar, 50, ParameterDirection.Input));
                lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@DoorAccessType", hdnDoorAccess.Value, SqlDbType.NVarChar, 5, ParameterDirection.Input));
                lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@EquipmentNewAccessUserName", hdnNewAccessUserName.Value, SqlDbType.NVarChar, 1000, ParameterDirection.Input));
                lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@EquipmentNewAccessUserCode", hdnNewAccessUserCode.Value, SqlDbType.NVarChar, 1000, ParameterDirection.Input));
                lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@EquipmentOldAccessUserName", hdnOldAccessUserName.Value, SqlDbType.NVarChar, 1000, ParameterDirection.Input));
                lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@EquipmentOldAccessUserCode", hdnOldAccessUserCode.Value, SqlDbType.NVarChar, 1000, ParameterDirection.Input));
                lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@BiometricBannerText", txtBioMetricBannerText.Text, SqlDbType.NVarChar, 1000, ParameterDirection.Input));
                lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@BiometricIPAddress", txtBioIPAddress.Text, SqlDbType.NVarChar, 1000, ParameterDirection.Input));
                lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@DoorAccessUserNameDisplay", rdbDoorAccess.SelectedValue, SqlDbType.NVarChar, 200, ParameterDirection.Input));
                lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@LoginComments", txtComments.InnerText, SqlDbType.NVarChar, 255, ParameterDirection.Input));
                lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@Username", Session["Loginname"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
                lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));

                // The procedure receives both the old and the new lists, and its return message is
                // shown whatever the outcome.
                dtLayer.ExecuteSP("DoorAccessUsers_Update", lstSqlParam.ToArray(), out OutputMessage, out ReturnId);
                objGeneralFunction.BootBoxAlert(OutputMessage, this.Page);
                // After the update, device messages are queued only for settings that differ from
                // the values DisplayOperation loaded; a banner change goes out as BIOBNR with the
                // IP address and the banner text.
                if (hdnBannerText.Value != txtBioMetricBannerText.Text)
                    objGeneralFunction.insertintoWriteXML("0", hdnRecordId.Value, txtEquipmentName.Text, txtBioIPAddress.Text, "", "", txtBioIPAddress.Text + "," + txtBioMetricBannerText.Text, "BIOBNR", "", Session["CompanyCode"].ToString());
                if (txtDoorAccessType.Text == "BIOMETRIC")
                    if (hdnOldAccessUserName.Value != hdnNewAccessUserName.Value)
                    {
                        // Queues one BIOUSR message per user, carrying the IP address, the name
                        // and the card at the same position. The trailing comma makes Split return
                        // one extra empty part, so for "A,B," the loop sends only A and B.
                        for (int i = 0; i < (hdnNewAccessUserName.Value.Split(',').Length - 1); i++)
                        {
                            objGeneralFunction.insertintoWriteXML("0", hdnRecordId.Value, txtEquipmentName.Text, txtBioIPAddress.Text, "", "", txtBioIPAddress.Text + "," + hdnNewAccessUserName.Value.Split(',')[i].ToString() + "," + hdnNewAccessUserCode.Value.Split(',')[i].ToString(), "BIOUSR", "", Session["CompanyCode"].ToString());
                        }
                    }
                // A changed display setting is queued as BIOUND with the IP address and the
                // selected value.
                if (hdnUsernameDisplay.Value != rdbDoorAccess.SelectedValue)
                    objGeneralFunction.insertintoWriteXML("0", hdnRecordId.Value, txtEquipmentName.Text, txtBioIPAddress.Text, "", "", txtBioIPAddress.Text + "," + rdbDoorAccess.SelectedValue, "BIOUND", "", Session["CompanyCode"].ToString());
                // The saved lists become the new baseline, so a second save without edits queues
                // no BIOUSR messages; the comment box is cleared for the next save.
                hdnOldAccessUserName.Value = hdnNewAccessUserName.Value;
                hdnOldAccessUserCode.Value = hdnNewAccessUserCode.Value;
                txtComments.InnerText = string.Empty;
            }
            catch (Exception ex)
            {
                objGeneralFunction.GenerateError(this.Page, "UpdateAccessUsers", ex.Message);
            }
        }
        /// <summary>
        /// Confirms the password typed on the page before a save. If either box is empty it returns
        /// false without an alert.
        /// </summary>
        private bool CheckUserPassword()
        {
            bool IsLoginSuccess = false;
            List<SqlParameter> lstSqlParam = new List<SqlParameter>();
            CALVIVIO_DataLayer dtLayer = new CALVIVIO_DataLayer();

            string ReturnMessage = string.Empty;
            long ReturnId = 0;

            if (txtUsername.Text != "" & txtPassword.Text != "")
            {
                // For login type "1" users other than "admin", the encrypted entry must equal the
                // session's LDAPLoginPassword, and no database call is made.
                if (Session["LoginType"].ToString() == "1" && txtUsername.Text != "admin")
                {
                    if (Session["LDAPLoginPassword"].ToString() != clsCryptography.Encrypt(txtPassword.Text))
                    {
                        objGeneralFunction.BootBoxAlert("INVALID LOGIN PASSWORD", this.Page);
                        IsLoginSuccess = false;
                        return IsLoginSuccess;
                    }
                    else
                    {
                        IsLoginSuccess = true;
                    }

                    return IsLoginSuccess;
                }
                else
                {
                    // All other users are checked by UserMaster_LoginValidation, which receives
                    // the encrypted name and password.
                    string strLoginName = txtUsername.Text;
                    string strPassword = txtPassword.Text;
                    lstSqlParam = new List<SqlParameter>();
                    lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@txtValidateLoginName", clsCryptography.Encrypt(strLoginName), SqlDbType.NVarChar, 50, ParameterDirection.Input));
                    lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@txtLoginPassword", clsCryptography.Encrypt(strPassword), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.VarChar, 255, ParameterDirection.Output));
                    lstSqlParam.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));


                    DataSet dsReturnValue = new DataSet();
                    dtLayer = new CALVIVIO_DataLayer();
                    dtLayer.ExecuteSP("UserMaster_LoginValidation", lstSqlParam.ToArray(), out ReturnMessage, out ReturnId);
                    // A ReturnId above 0 counts as a valid login; otherwise the procedure's
                    // message is shown and the save does not go ahead.
                    if (ReturnId > 0)
                    {
                        IsLoginSuccess = true;
                    }
                    else
                    {
                        objGeneralFunction.BootBoxAlert(ReturnMessage, this.Page);
                    }
                }
            }
            return IsLoginSuccess;

        }
    }
}
