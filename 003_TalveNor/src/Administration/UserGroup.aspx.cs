/*
 * Runs a three-step wizard page for user groups. Step 0 lists groups in a search grid, step 1
 * edits a group's name, details and status, and step 2 edits per-menu access rights in
 * grdProjectMenu. Toolbar and grid events are wired in Page_Load and mostly end in
 * DisplayOperation, which loads data according to the active step. Hidden fields carry state
 * between postbacks: hdnRecordId is the current group, hdnEditRecordId mirrors it, and
 * hdnRecordIds with hdnRowIndex hold the id list and position used by record navigation. SaveData
 * writes the group on step 1 and then moves to step 2, where it writes one access row per call for
 * each changed child menu.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using TalveNor.User_Controls;

namespace TalveNor.Administration
{
    public partial class UserGroup : System.Web.UI.Page
    {
        /// <summary>
        /// Shared helper for alerts, SQL parameter building, wizard control lookup and form
        /// clearing; each page instance gets its own.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();
        public object lblText { get; private set; }

        /// <summary>
        /// This Function is set stepwise navigation
        /// </summary>
        protected void SetStepHighlight()
        {
            try
            {
                // Each wizard step index maps to an anchor named aStep plus index + 1, so step 0
                // lights aStep1 and the other anchors get the disabled class.
                for (int stepIndex = 0; stepIndex < wzMain.WizardSteps.Count; stepIndex++)
                {
                    // The anchors are found under the master page's ContentPlaceHolder1; if one is
                    // missing the lookup yields null, Attributes throws, and the catch below
                    // reports it.
                    HtmlAnchor lbl = (HtmlAnchor)(Master.FindControl("ContentPlaceHolder1")).FindControl("aStep" + (stepIndex + 1));
                    if (wzMain.ActiveStepIndex == stepIndex)
                        lbl.Attributes.Add("class", "selected");
                    else
                        lbl.Attributes.Add("class", "disabled");
                }
            }
            catch (Exception e)
            {
                // The error is reported under the ActiveStepChanged handler's name because that
                // handler is where this method is called.
                this.objGeneralFunction.GenerateError(this.Page, "wzMain_ActiveStepChanged", e.Message);
            }
        }
        private void Grid_DoubleClick(object sender, ucSearchGrid.GridDoubleClickArgs e)
        {
            // The third character of the Access route value gates opening a record: "0" there
            // shows the denial alert and disables navigation. A value shorter than three
            // characters makes Substring throw.
            if (this.Page.RouteData.Values["Access"].ToString().Substring(2, 1) == "0")
            {
                this.objGeneralFunction.BootBoxAlert("ACCESS DENINED", this.Page);
                ucToolBar.SetNavigationButton(false);
            }
            else
            {
                // Keeps the grid's comma-separated id list and the clicked row index so the
                // toolbar's First/Previous/Next/Last handlers can pick an id from it later.
                hdnRecordIds.Value = e.RecordIds;
                hdnRowIndex.Value = e.RowIndex.ToString();
                ucToolBar.SetPreviousButtons(false);
                // The step must change before DisplayOperation runs, because DisplayOperation
                // decides what to load from ActiveStepIndex; on step 0 it would load nothing.
                wzMain.ActiveStepIndex = 1;
                // The text of the clicked row's second cell is used as the record id to load.
                DisplayOperation(e.grRow.Cells[1].Text);
                // Despite the variable name, this fetches the Next button from the step navigation
                // template and enables it so the user can go on to the access rights step.
                Button btnStepPrevious = objGeneralFunction.GetControlFromWizard(wzMain, GeneralFunction.WizardNavigationTempContainer.StepNavigationTemplateContainerID, "btnStepNext") as Button;
                if (btnStepPrevious != null)
                    btnStepPrevious.Enabled = true;
            }
        }
        /// <summary>
        /// Edit gets one record id straight from the toolbar, so the row index is reset to 0. Any
        /// exception here is swallowed and the page stays as it was.
        /// </summary>
        private void Tool_BarEdit(object sender, ucToolBar.ToolBarEditArg e)
        {
            try
            {
                hdnRecordIds.Value = e.RecordId;
                hdnRowIndex.Value = "0";
                ucToolBar.SetPreviousButtons(false);
                wzMain.ActiveStepIndex = 1;
                DisplayOperation(e.RecordId);
                Button btnStepPrevious = objGeneralFunction.GetControlFromWizard(wzMain, GeneralFunction.WizardNavigationTempContainer.StepNavigationTemplateContainerID, "btnStepNext") as Button;
                if (btnStepPrevious != null)
                    btnStepPrevious.Enabled = true;
            }
            catch
            {

            }
        }
        private void Tool_BarFirst(object sender, ucToolBar.ToolBarFirstArg e)
        {
            // With no id list stored there is nothing to navigate, so the handler does nothing.
            if (hdnRecordIds.Value == String.Empty)
                return;
            hdnRowIndex.Value = "0";
            // Shows the first entry of the list. For example, hdnRecordIds "12,15,20" with index 0
            // displays record "12".
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }
        private void Tool_BarPrevious(object sender, ucToolBar.ToolBarPreviousArg e)
        {
            if (hdnRecordIds.Value == String.Empty)
                return;
            // Displays the entry at hdnRowIndex as currently stored; this handler does not change
            // the index itself.
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }
        private void Tool_BarNext(object sender, ucToolBar.ToolBarNextArg e)
        {
            if (hdnRecordIds.Value == String.Empty)
                return;
            // Same lookup as Previous: the id at the stored hdnRowIndex is displayed again.
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }
        private void Tool_BarLast(object sender, ucToolBar.ToolBarLastArg e)
        {
            if (hdnRecordIds.Value == String.Empty)
                return;
            // Same lookup as Previous and Next, using the stored hdnRowIndex.
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }
        private void Tool_BarAdd(object sender, ucToolBar.ToolBarAddArg e)
        {
            // Adding only moves focus to the group name box; the form is not cleared here.
            txtGroupName.Focus();
        }
        private void Tool_BarDelete(object sender, ucToolBar.ToolBarDeleteArgs e)
        {
            // On the list step a delete only refreshes the search grid. On the edit steps the
            // current record is reloaded, or the form is cleared when no id list exists.
            if (wzMain.ActiveStepIndex == 0)
            {
                
                    // The search grid keeps its current page in its own hidden field; rebinding on
                    // that page keeps the user in place, and page 1 is the fallback.
                    HiddenField hdnPageIndex = (HiddenField)ucSearchGrid.FindControl("hdnPageIndex");
                    if (hdnPageIndex != null)
                        ucSearchGrid.BindGrid(Convert.ToInt32(hdnPageIndex.Value));
                    else
                        ucSearchGrid.BindGrid(1);
                
            }
            else
            {
                // After a delete on an edit step, the record at the stored row index is shown
                // again from the database.
                if (hdnRecordIds.Value != String.Empty)
                    DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
                else
                {
                    // Without a stored id list there is nothing to reload, so every input on the
                    // page is cleared.
                    objGeneralFunction.ClearControl(this.Page);
                }
            }
        }
        /// <summary>
        /// This function is load the form
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void Page_Load(object sender, EventArgs e)
        {
            // Handlers are attached on every request, postbacks included, because event
            // subscriptions do not persist between requests; without this, toolbar and grid events
            // raised on postback would reach no handler.
            ucSearchGrid.GridDoubleClick += new EventHandler<ucSearchGrid.GridDoubleClickArgs>(Grid_DoubleClick);
            ucToolBar.ToolBarFirst += new EventHandler<User_Controls.ucToolBar.ToolBarFirstArg>(Tool_BarFirst);
            ucToolBar.ToolBarPrevious += new EventHandler<User_Controls.ucToolBar.ToolBarPreviousArg>(Tool_BarPrevious);
            ucToolBar.ToolBarNext += new EventHandler<User_Controls.ucToolBar.ToolBarNextArg>(Tool_BarNext);
            ucToolBar.ToolBarLast += new EventHandler<User_Controls.ucToolBar.ToolBarLastArg>(Tool_BarLast);
            ucToolBar.ToolBarDelete += new EventHandler<User_Controls.ucToolBar.ToolBarDeleteArgs>(Tool_BarDelete);
            ucToolBar.ToolBarAdd += new EventHandler<User_Controls.ucToolBar.ToolBarAddArg>(Tool_BarAdd);
            ucToolBar.ToolBarEdit += new EventHandler<User_Controls.ucToolBar.ToolBarEditArg>(Tool_BarEdit);
            ucToolBar.ToolBarSave += new EventHandler<User_Controls.ucToolBar.ToolBarSaveArg>(Tool_BarSave);
            ucToolBar.ToolBarSaveAs += new EventHandler<User_Controls.ucToolBar.ToolBarSaveAsArg>(Tool_BarSaveAs);
            ucToolBar.ToolBarPrint += new EventHandler<User_Controls.ucToolBar.ToolBarPrintArg>(ToolBarPrint);
            // The toolbar buttons and form title are set only on the first load; after that they
            // rely on view state.
            if (!IsPostBack)
            {
                ucToolBar.SetToolBarButtons();
                lblFormTitle.Text = objGeneralFunction.GetFormTitle();
            }
            else
                ScriptManager.RegisterClientScriptBlock(this.Page, this.GetType(), "CallJS", "afterpostback();", true);
        }
        /// <summary>
        /// This event is related wizard step change.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void wzMain_ActiveStepChanged(object sender, EventArgs e)
        {

            // Step highlighting and toolbar buttons are refreshed for whichever step became
            // active.
            SetStepHighlight();
            ucToolBar.SetToolBarButtons();
            // Entering the access step copies the group name to the read-only display box and
            // loads the rights of the group in hdnRecordId.
            if (wzMain.ActiveStepIndex == 2)
            {
                txtGroupNameDisplay.Text = txtGroupName.Text;
                BindMenuAccessGrid(hdnRecordId.Value);
                // The Session entry must exist or ToString throws. The note about Save rights is
                // shown only for one application version value.
                if (Session["ApplicationVersion"].ToString() == "3.0.1")
                {
                    lblTextMsg.Text = "To Enable buttons “Take Backup” in “Backup”, “Archive” in “Data Archive” and “Generate Request” in “Restore History Database” select “Save” Rights.";
                }
            }
        }
        protected void Tool_BarSave(object sender, ucToolBar.ToolBarSaveArg e)
        {
            // The toolbar's action value is passed through as the save mode; SaveData treats
            // "SaveAs" specially and sends any other value to the stored procedure as @Mode.
            SaveData(e.action.ToString());
        }
        protected void ToolBarPrint(object sender, ucToolBar.ToolBarPrintArg e)
        {
            string selectedID;
            // The search grid's hidden fields are reached by walking the master page, the
            // placeholder and the wizard. The local wzMain hides the page field, so the step test
            // below uses this.wzMain.
            ContentPlaceHolder ContentPlaceHolder1 = (ContentPlaceHolder)this.Page.Master.FindControl("ContentPlaceHolder1");
            Wizard wzMain = (Wizard)ContentPlaceHolder1.FindControl("wzMain");
            UserControl ucSearchGrid = (UserControl)wzMain.FindControl("ucSearchGrid");
            HiddenField hdnTotalRecords = (HiddenField)ucSearchGrid.FindControl("hdnTotalRecords");
            HiddenField hdnDeleteRecordIds = (HiddenField)ucSearchGrid.FindControl("hdnDeleteRecordIds");
            TextBox txtSearch = (TextBox)ucSearchGrid.FindControl("txtSearch");
            // On the list step the report covers the rows selected in the grid; on the edit steps
            // it covers only the record being edited.
            if (this.wzMain.ActiveStepIndex == 0)
            {
                selectedID = hdnDeleteRecordIds.Value; //Selected RecordId
            }
            else
            {
                selectedID = hdnRecordId.Value; //Only Active RecordId
            }
            // Total record count, search text and selection are each encrypted with
            // clsCryptography and then URL-encoded before the report page opens in a new window
            // through client script.
            ScriptManager.RegisterClientScriptBlock(this.Page, this.Page.GetType(), "windowKey", "window.open('ICDAS_3_0/App_Reports/UserGroupPdfReport.aspx?" +
            "PageSize=" + Server.UrlEncode(clsCryptography.Encrypt(hdnTotalRecords.Value)) +
            "&Searchtext=" + Server.UrlEncode(clsCryptography.Encrypt(txtSearch.Text.Trim())) +
            "&SelectedRecord=" + Server.UrlEncode(clsCryptography.Encrypt(selectedID)) +  "');", true);
        }
        protected void Tool_BarSaveAs(object sender, ucToolBar.ToolBarSaveAsArg e)
        {
            // Resetting the key to 0 makes the stored procedure treat the save as a new group,
            // while hdnEditRecordId still names the record being copied.
            hdnRecordId.Value = "0";
            SaveData(e.action.ToString());
        }
        private void SaveData(String Action)
        {
            // Save As always saves the group header, so it forces step 1 even if started from the
            // access step.
            if (Action == "SaveAs")
                wzMain.ActiveStepIndex = 1;
            // Empty ids become "0" so the BigInt parameters always get a number.
            if (hdnRecordId.Value == String.Empty)
                hdnRecordId.Value = "0";
            List<SqlParameter> paramList = new List<SqlParameter>();
            DSIT_DataLayer objData = new DSIT_DataLayer();
            string strMessage = string.Empty;
            long lngReturnId = 0;
            if (hdnEditRecordId.Value == String.Empty)
                hdnEditRecordId.Value = "0";

            // Step 1 saves the group itself; step 2 saves access rows; on step 0 nothing is saved.
            if (wzMain.ActiveStepIndex == 1)
            {
                paramList.Add(objGeneralFunction.GetSqlParameter("@hdnRecordKeyId", hdnRecordId.Value, SqlDbType.BigInt, 0, ParameterDirection.Input));
                // @UserGroupId is filled from the session's BranchId value, not from the group
                // being edited.
                paramList.Add(objGeneralFunction.GetSqlParameter("@UserGroupId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                paramList.Add(objGeneralFunction.GetSqlParameter("@UserGroupName", txtGroupName.Text.Trim().ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                paramList.Add(objGeneralFunction.GetSqlParameter("@UserGroupDetails", txtUserGroupDetails.Text.Trim().ToString(), SqlDbType.NVarChar, 255, ParameterDirection.Input));
                // Status is sent as the index of the selected radio option; for example, selecting
                // the second option sends "1".
                paramList.Add(objGeneralFunction.GetSqlParameter("@RecordStatus", optRecordStatus.SelectedIndex.ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
                paramList.Add(objGeneralFunction.GetSqlParameter("@Mode", Action, SqlDbType.NVarChar, 10, ParameterDirection.Input));
                paramList.Add(objGeneralFunction.GetSqlParameter("@hdnEditRecordId", hdnEditRecordId.Value, SqlDbType.BigInt, 0, ParameterDirection.Input));
                paramList.Add(objGeneralFunction.GetSqlParameter("@UserName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 20, ParameterDirection.Input));
                paramList.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
                paramList.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));
                // ExecuteSP returns the procedure's @ReturnMessage and @ReturnId through the two
                // out arguments.
                objData.ExecuteSP("App_UserGroup_Manage", paramList.ToArray(), out strMessage, out lngReturnId);
                // A positive id means the save succeeded. It becomes the current record, so the
                // access step binds rights for the new or updated group.
                if (lngReturnId > 0)
                {
                    hdnRecordId.Value = lngReturnId.ToString();
                    txtGroupNameDisplay.Text = txtGroupName.Text.Trim().ToString();
                    // Save As stays on step 1, shows the procedure's message, and points
                    // hdnEditRecordId at the new copy so later saves update it.
                    if (Action == "SaveAs")
                    {
                        objGeneralFunction.BootBoxAlert(strMessage, this.Page);
                        hdnEditRecordId.Value = hdnRecordId.Value;
                    }
                    else
                    {
                        // Inside this branch the id is always above zero, so the fixed success
                        // text is the alert shown.
                        if (lngReturnId == 0)
                            objGeneralFunction.BootBoxAlert(strMessage, this.Page);
                        else
                            objGeneralFunction.BootBoxAlert("RECORDS ADDED / UPDATED SUCCESSFULLY", this.Page);
                        // A normal save moves on to the access rights step, which raises
                        // ActiveStepChanged and binds the rights grid.
                        wzMain.ActiveStepIndex = 2;
                    }
                }
                else
                    objGeneralFunction.BootBoxAlert(strMessage, this.Page);
            }
            else if (wzMain.ActiveStepIndex == 2)
            {
                // Tracks whether any row failed so the success alert is shown only when every row
                // was saved.
                bool blnFailed = false;
                for (int intLoop = 0; intLoop < grdProjectMenu.Rows.Count; intLoop++)
                {
                    Label lblmdf = (Label)grdProjectMenu.Rows[intLoop].FindControl("lblModifed");
                    Label lblMenuName = (Label)grdProjectMenu.Rows[intLoop].FindControl("lblMenuName");
                    // A row whose modified label reads "N" is skipped; chkAccess_CheckedChanged
                    // sets the label to "Y" on rows it touches.
                    if (lblmdf != null)
                        if (lblmdf.Text == "N")
                            continue;
                    // Parent menu rows (MenuLevelType "P") are never saved; only child rows carry
                    // rights.
                    if (grdProjectMenu.Rows[intLoop].Cells[getColumnID("MenuLevelType", grdProjectMenu)].Text == "P")
                        continue;
                    // A new list is built for each row because each row is a separate stored
                    // procedure call.
                    paramList = new List<SqlParameter>();
                    paramList.Add(objGeneralFunction.GetSqlParameter("@AccessId", grdProjectMenu.Rows[intLoop].Cells[getColumnID("AccessId", grdProjectMenu)].Text, SqlDbType.BigInt, 0, ParameterDirection.Input));
                    paramList.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                    paramList.Add(objGeneralFunction.GetSqlParameter("@UserGroupId", hdnRecordId.Value, SqlDbType.BigInt, 0, ParameterDirection.Input));
                    paramList.Add(objGeneralFunction.GetSqlParameter("@MenuCode", grdProjectMenu.Rows[intLoop].Cells[getColumnID("MenuCode", grdProjectMenu)].Text, SqlDbType.NVarChar, 6, ParameterDirection.Input));
                    // The menu label can contain &nbsp; entities, which are removed before the
                    // name is saved.
                    paramList.Add(objGeneralFunction.GetSqlParameter("@MenuName", lblMenuName.Text.Replace("&nbsp;", string.Empty), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    // Each right is the checkbox's Checked value sent as a TinyInt parameter.
                    paramList.Add(objGeneralFunction.GetSqlParameter("@ViewAccess", ((CheckBox)grdProjectMenu.Rows[intLoop].FindControl("chkViewAccess")).Checked, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                    paramList.Add(objGeneralFunction.GetSqlParameter("@AddAccess", ((CheckBox)grdProjectMenu.Rows[intLoop].FindControl("chkAddAccess")).Checked, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                    paramList.Add(objGeneralFunction.GetSqlParameter("@EditAccess", ((CheckBox)grdProjectMenu.Rows[intLoop].FindControl("chkEditAccess")).Checked, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                    paramList.Add(objGeneralFunction.GetSqlParameter("@SaveAccess", ((CheckBox)grdProjectMenu.Rows[intLoop].FindControl("chkSaveAccess")).Checked, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                    paramList.Add(objGeneralFunction.GetSqlParameter("@DeleteAccess", ((CheckBox)grdProjectMenu.Rows[intLoop].FindControl("chkDeleteAccess")).Checked, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                    paramList.Add(objGeneralFunction.GetSqlParameter("@PrintAccess", ((CheckBox)grdProjectMenu.Rows[intLoop].FindControl("chkPrintAccess")).Checked, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                    paramList.Add(objGeneralFunction.GetSqlParameter("@UserGroupName", txtGroupName.Text.Trim().ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    paramList.Add(objGeneralFunction.GetSqlParameter("@UserName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 20, ParameterDirection.Input));

                    paramList.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
                    paramList.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));
                    objData.ExecuteSP("App_UserGroupAccess_Manage", paramList.ToArray(), out strMessage, out lngReturnId);
                    // A zero id stops at the first failing row and shows its message; rows sent
                    // before it are not resent.
                    if (lngReturnId == 0)
                    {
                        objGeneralFunction.BootBoxAlert(strMessage, this.Page);
                        blnFailed = true;
                        break;
                    }
                }
                // Rebinding reloads the rights from the database, which also resets the modified
                // labels and redraws the rows.
                BindMenuAccessGrid(hdnRecordId.Value);
                if (!blnFailed)
                    objGeneralFunction.BootBoxAlert("RECORDS ADDED / UPDATED SUCCESSFULLY", this.Page);
            }
        }
        /// <summary>
        /// This function is used to Display the Records
        /// </summary>
        /// <param name="strRecordId"></param>
        private void DisplayOperation(string strRecordId)
        {
            try
            {
                // While a single record is open, the toolbar's record navigation buttons are
                // disabled.
                if (wzMain.ActiveStepIndex == 1 || wzMain.ActiveStepIndex == 2)
                {
                    ucToolBar.SetNavigationButton(false);
                }
                List<SqlParameter> paramList = new List<SqlParameter>();
                DSIT_DataLayer objData = new DSIT_DataLayer();
                SqlDataReader sqlRead = null;
                if (wzMain.ActiveStepIndex == 1)
                {
                    // On step 1 the group header is read through a data reader; on step 2 the
                    // rights grid is bound instead.
                    paramList.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", strRecordId, SqlDbType.BigInt, 0, ParameterDirection.Input));
                    sqlRead = objData.GetDataReader("App_UserGroup_List", paramList.ToArray());
                    if (sqlRead.HasRows)
                    {
                        while (sqlRead.Read())
                        {
                            try
                            {
                                // Both hidden ids take the loaded group's id, so later saves and
                                // rights binding target this group.
                                hdnRecordId.Value = sqlRead["UserGroupId"].ToString();
                                hdnEditRecordId.Value = sqlRead["UserGroupId"].ToString();
                                // A group named "Administrator", in any letter case, has its name
                                // and details locked; any other group gets them unlocked again.
                                if ("Administrator".ToLower() == sqlRead["UserGroupName"].ToString().ToLower())
                                {
                                    txtGroupName.Enabled = false;
                                    txtUserGroupDetails.Enabled = false;
                                }
                                else
                                {
                                    txtGroupName.Enabled = true;
                                    txtUserGroupDetails.Enabled = true;
                                }
                                txtGroupName.Text = sqlRead["UserGroupName"].ToString();
                                txtUserGroupDetails.Text = sqlRead["UserGroupDetails"].ToString();
                                // RecordStatus selects the radio option by index, the reverse of
                                // how SaveData sends it.
                                optRecordStatus.SelectedIndex = Convert.ToInt16(sqlRead["RecordStatus"].ToString());
                            }
                            catch
                            {
                            }
                        }
                    }
                    else
                    {
                        // An id that returns no rows shows an alert and leaves the form unchanged.
                        objGeneralFunction.BootBoxAlert("NO RECORDS TO BE DISPLAYED", this.Page);
                    }
                    // The reader is closed here; an exception thrown before this line goes
                    // straight to the outer catch.
                    sqlRead.Close();
                }
                else if (wzMain.ActiveStepIndex == 2)
                    BindMenuAccessGrid(strRecordId);
                objData = null;
            }
            catch
            {
            }
        }


        /// <summary>
        /// This Function is used to Bind the Access Right Grid
        /// </summary>
        public void BindMenuAccessGrid(string strRecordId)
        {
            try
            {
                DSIT_DataLayer objData = new DSIT_DataLayer();
                List<SqlParameter> paramList = new List<SqlParameter>();
                //add sql parameters
                paramList.Add(objGeneralFunction.GetSqlParameter("@UserGroupId", strRecordId, SqlDbType.BigInt, 0, ParameterDirection.Input));
                DataSet dataSet = new DataSet();
                // A null DataSet from the data layer shows an alert and leaves the grid as it was.
                dataSet = objData.GetDataSet("App_UserGroupAccess_ListData", paramList.ToArray(), "");
                if (dataSet == null)
                {
                    objGeneralFunction.BootBoxAlert("ERROR EXECUTING MENU ACCESS RECORDS. PLEASE CONTACT ADMINISTRATOR", this.Page);
                    return;
                }
                // The group name and ids come from the first row of the first table; an empty
                // table throws at Rows[0], and the catch below leaves the grid unbound.
                txtGroupNameDisplay.Text = dataSet.Tables[0].Rows[0]["UserGroupName"].ToString();
                hdnRecordId.Value = dataSet.Tables[0].Rows[0]["UserGroupId"].ToString();
                hdnEditRecordId.Value = dataSet.Tables[0].Rows[0]["UserGroupId"].ToString();
                // DataBind raises grdProjectMenu_RowDataBound for every row, which sets row
                // colours and checkbox visibility.
                grdProjectMenu.DataSource = dataSet.Tables[0];
                grdProjectMenu.DataBind();
                objData = null;
                dataSet.Dispose();
            }
            catch
            {
            }
        }


        /// <summary>
        /// THis function is change the colour depends on the project type
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void grdProjectMenu_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            // Only data rows are styled; header and footer rows are left alone.
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                DataRowView drv = e.Row.DataItem as DataRowView;
                // Colouring needs the MenuLevelType column; without it rows keep their default
                // class.
                if (drv.DataView.Table.Columns["MenuLevelType"] != null)
                {
                    // Level-1 parent menus get the success colour, deeper parents the info colour,
                    // and child rows the light colour.
                    if (drv["MenuLevelType"].ToString() == "P" && drv["MenuLevel"].ToString() == "1")
                    {
                        e.Row.CssClass = "bg-success";
                    }
                    else if (drv["MenuLevelType"].ToString() == "P" && Convert.ToInt16(drv["MenuLevel"]) > 1)
                    {
                        e.Row.CssClass = "bg-info text-white";
                    }
                    else
                        e.Row.CssClass = "bg-light text-dark";
                }
                CheckBox chkView = (CheckBox)e.Row.FindControl("chkViewAccess");
                CheckBox chkAdd = (CheckBox)e.Row.FindControl("chkAddAccess");
                CheckBox chkEdit = (CheckBox)e.Row.FindControl("chkEditAccess");
                CheckBox chkSave = (CheckBox)e.Row.FindControl("chkSaveAccess");
                CheckBox chkDelete = (CheckBox)e.Row.FindControl("chkDeleteAccess");
                CheckBox chkPrint = (CheckBox)e.Row.FindControl("chkPrintAccess");
                // MenuType is either "ALL" or a set of letters. With no "V", every right is
                // hidden; each other letter keeps its own checkbox. For example, "VE" leaves View
                // and Edit visible and hides Add, Save, Delete and Print.
                if (drv["MenuType"].ToString() != "ALL" && drv["MenuType"].ToString().Contains("V") == false)
                {
                    if (chkView != null)
                        chkView.Visible = false;
                    if (chkAdd != null)
                        chkAdd.Visible = false;
                    if (chkEdit != null)
                        chkEdit.Visible = false;
                    if (chkSave != null)
                        chkSave.Visible = false;
                    if (chkSave != null)
                        chkSave.Visible = false;
                    if (chkDelete != null)
                        chkDelete.Visible = false;
                    if (chkPrint != null)
                        chkPrint.Visible = false;
                }
                // Each test below hides one more checkbox when its letter is absent.
                if (drv["MenuType"].ToString() != "ALL" && drv["MenuType"].ToString().Contains("A") == false)
                {
                    if (chkAdd != null)
                        chkAdd.Visible = false;
                }
                if (drv["MenuType"].ToString() != "ALL" && drv["MenuType"].ToString().Contains("E") == false)
                {
                    if (chkEdit != null)
                        chkEdit.Visible = false;
                }
                if (drv["MenuType"].ToString() != "ALL" && drv["MenuType"].ToString().Contains("S") == false)
                {
                    if (chkSave != null)
                        chkSave.Visible = false;
                }
                if (drv["MenuType"].ToString() != "ALL" && drv["MenuType"].ToString().Contains("D") == false)
                {
                    if (chkDelete != null)
                        chkDelete.Visible = false;
                }
                if (drv["MenuType"].ToString() != "ALL" && drv["MenuType"].ToString().Contains("P") == false)
                {
                    if (chkPrint != null)
                        chkPrint.Visible = false;
                }
                // When the group id is "1", every right is read-only. Unlike the visibility code
                // above, these lines have no null checks, so every row template must contain all
                // six checkboxes.
                if (hdnEditRecordId.Value == "1")
                {
                    //Administrator
                    chkView.Enabled = false;
                    chkAdd.Enabled = false;
                    chkSave.Enabled = false;
                    chkEdit.Enabled = false;
                    chkDelete.Enabled = false;
                    chkPrint.Enabled = false;
                }
                else
                {
                    chkView.Enabled = true;
                    chkAdd.Enabled = true;
                    chkEdit.Enabled = true;
                    chkSave.Enabled = true;
                    chkDelete.Enabled = true;
                    chkPrint.Enabled = true;
                }
            }
        }

        /// <summary>
        /// Finds a grid column by header text and returns the first match's index. If none matches
        /// it returns 0, so lookups then read the first column.
        /// </summary>
        private int getColumnID(string columnName, GridView GridView1)
        {
            foreach (DataControlField col in GridView1.Columns)
            {
                if (col.HeaderText == columnName)
                {
                    int index = GridView1.Columns.IndexOf(col);
                    return index;
                }
            }
            return 0;
        }

        /// <summary>
        /// This function is change the Check Box Status Depends on the Project Type
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void chkAccess_CheckedChanged(object sender, EventArgs e)
        {
            // The checkbox sits inside a cell inside the row, so its parent's parent is the
            // GridViewRow.
            GridViewRow grdvRow = ((GridViewRow)((Control)sender).Parent.Parent);
            if (grdvRow == null)
                return;
            int intRecord = 0;
            // Clicking a child row ("C") limits the loop to that row alone; clicking any other row
            // lets the cascade scan to the end of the grid.
            if (grdProjectMenu.Rows[grdvRow.RowIndex].Cells[getColumnID("MenuLevelType", grdProjectMenu)].Text == "C")
                intRecord = grdvRow.RowIndex + 1;
            else
                intRecord = grdProjectMenu.Rows.Count;
            bool isChecked = false;
            string ProjectCode = string.Empty;
            string strMenuType = string.Empty;
            string strProject = string.Empty;
            // The loop starts at the clicked row and carries the clicked state down to the rows
            // that belong to it.
            for (int intLoop = grdvRow.RowIndex; intLoop < intRecord; intLoop++)
            {
                strMenuType = grdProjectMenu.Rows[intLoop].Cells[getColumnID("MenuLevelType", grdProjectMenu)].Text;
                // The first iteration records the clicked row's type, the new checked state and
                // its MenuGroup as the group to match.
                if (intLoop == grdvRow.RowIndex)
                {
                    strProject = strMenuType;
                    isChecked = ((CheckBox)sender).Checked;
                    ProjectCode = grdProjectMenu.Rows[intLoop].Cells[getColumnID("MenuGroup", grdProjectMenu)].Text;
                }
                // Consecutive parent rows pass through unchanged, and the last one's MenuCode
                // becomes the group that child rows must match.
                if (strMenuType == "P" && strProject == "P")
                {
                    ProjectCode = grdProjectMenu.Rows[intLoop].Cells[getColumnID("MenuCode", grdProjectMenu)].Text;
                    continue;
                }
                else
                {
                    strProject = strMenuType;
                    // The cascade stops at the first row whose MenuGroup differs, or at a parent
                    // reached after a child. Example: parent M1, two children in group M1, then
                    // parent M2 updates both children and stops at M2.
                    if (ProjectCode != grdProjectMenu.Rows[intLoop].Cells[getColumnID("MenuGroup", grdProjectMenu)].Text)
                        return;
                    if (strMenuType == "P")
                        return;
                    Label lblmdf = (Label)grdProjectMenu.Rows[intLoop].FindControl("lblModifed");
                    // Marks the row as changed so SaveData includes it.
                    if (lblmdf != null)
                        lblmdf.Text = "Y";
                    // A View change is copied exactly. Checking any other right also turns View
                    // on, while unchecking it leaves View as it is.
                    if (((CheckBox)sender).ID.Contains("View"))
                    {
                        CheckBox chkView = (CheckBox)grdProjectMenu.Rows[intLoop].FindControl("chkViewAccess");
                        if (chkView != null)
                            chkView.Checked = isChecked;
                    }
                    else
                    {
                        CheckBox chkView = (CheckBox)grdProjectMenu.Rows[intLoop].FindControl("chkViewAccess");
                        if (chkView != null)
                            if (chkView.Checked == false & isChecked)
                                chkView.Checked = isChecked;
                    }

                    // Only the right matching the clicked checkbox's ID is copied to the row.
                    if (((CheckBox)sender).ID.Contains("Add"))
                    {
                        CheckBox chkAdd = (CheckBox)grdProjectMenu.Rows[intLoop].FindControl("chkAddAccess");
                        if (chkAdd != null)
                            chkAdd.Checked = isChecked;
                    }
                    if (((CheckBox)sender).ID.Contains("Edit"))
                    {
                        CheckBox chkEdit = (CheckBox)grdProjectMenu.Rows[intLoop].FindControl("chkEditAccess");
                        if (chkEdit != null)
                            chkEdit.Checked = isChecked;
                    }
                    if (((CheckBox)sender).ID.Contains("Save"))
                    {
                        CheckBox chkSave = (CheckBox)grdProjectMenu.Rows[intLoop].FindControl("chkSaveAccess");
                        if (chkSave != null)
                            chkSave.Checked = isChecked;
                    }
                    if (((CheckBox)sender).ID.Contains("Delete"))
                    {
                        CheckBox chkDelete = (CheckBox)grdProjectMenu.Rows[intLoop].FindControl("chkDeleteAccess");
                        if (chkDelete != null)
                            chkDelete.Checked = isChecked;
                    }
                    if (((CheckBox)sender).ID.Contains("Print"))
                    {
                        CheckBox chkPrint = (CheckBox)grdProjectMenu.Rows[intLoop].FindControl("chkPrintAccess");
                        if (chkPrint != null)
                            chkPrint.Checked = isChecked;
                    }
                }
            }
        }

        protected void btnStepNext_Click(object sender, EventArgs e)
        {
            // Moves forward one step; the record navigation buttons are disabled once an edit step
            // is reached.
            wzMain.ActiveStepIndex = wzMain.ActiveStepIndex + 1;
            if (wzMain.ActiveStepIndex == 1 || wzMain.ActiveStepIndex == 2)
            {
                ucToolBar.SetNavigationButton(false);
            }
        }

        protected void btnStepPrevious_Click(object sender, EventArgs e)
        {
            // Moves back one step.
            wzMain.ActiveStepIndex = wzMain.ActiveStepIndex - 1;
        }


    }

}
