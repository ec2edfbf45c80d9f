/*
 * Runs a two-step wizard page for keeping user accounts: step 0 holds a search grid and step 1 a
 * detail form for one user. A grid double-click or toolbar Edit stores the record ids and a row
 * index in hidden fields, moves to step 1 and calls DisplayOperation, which reads the user through
 * App_Users_List and rebuilds the company checkbox list. Save and Save As check the dropdowns and
 * password, then send the form to App_Users_Manage and keep the returned id in hdnRecordId. Hidden
 * fields carry this state between postbacks, and Page_Load reattaches every toolbar and dropdown
 * handler on each request.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Data;
using System.Data.SqlClient;

using TalveNor.User_Controls;

namespace TalveNor.Administration
{
    public partial class UserMaster : System.Web.UI.Page
    {
        /// <summary>
        /// One shared helper instance that builds SQL parameters, shows alerts, clears controls and
        /// reports errors for every handler below.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();

        /// <summary>
        /// Marks the tab link of the active wizard step as "selected" and every other step's link
        /// as "disabled"; the links are found by the ids aStep1, aStep2 and so on, so step index i
        /// maps to aStep(i+1).
        /// </summary>
        protected void SetStepHighlight()
        {
            /*Control Declaration*/
            HtmlAnchor lnkStepTab;

            try
            {

                // The loop runs once per wizard step, so each step needs a matching aStep anchor
                // in ContentPlaceHolder1; a missing one gives a null cast that lands in the catch
                // below.
                for (int i = 0; i < wzMain.WizardSteps.Count; i++)
                {
                    /*Reference Tab Link*/
                    lnkStepTab = (HtmlAnchor)this.Master.FindControl("ContentPlaceHolder1").FindControl("aStep" + (i + 1));

                    /*Change Link Css --> Disabled I Enabled*/
                    if (wzMain.ActiveStepIndex == i)
                        lnkStepTab.Attributes.Add("class", "selected");
                    else
                        lnkStepTab.Attributes.Add("class", "disabled");
                }
            }
            catch (Exception ex)
            {
                // The error is reported under the name of the event that calls this method, not
                // under this method's own name.
                objGeneralFunction.GenerateError(this.Page, "wzMain_ActiveStepChanged", ex.Message);
            }
        }

        /// <summary>
        /// Opens the double-clicked grid row in the detail step, unless the page's Access route
        /// value forbids it.
        /// </summary>
        private void Grid_DoubleClick(object sender, ucSearchGrid.GridDoubleClickArgs e)
        {
           
            // Only the third character of the Access route value is checked; for example "1101"
            // has '0' at index 2, so the alert is shown and the record is not opened.
            if (this.Page.RouteData.Values["Access"].ToString().Substring(2, 1) == "0")
            {
                objGeneralFunction.BootBoxAlert("ACCESS DENINED", this.Page);
                ucToolBar.SetNavigationButton(false);
            }
            else 
            {
                // The grid's comma-separated id list and the clicked row's position are kept so
                // the toolbar navigation handlers can look up ids by index later.
                hdnRecordIds.Value = e.RecordIds;
                hdnRowIndex.Value = e.RowIndex.ToString();
                ucToolBar.SetPreviousButtons(false);
                wzMain.ActiveStepIndex = 1;
                // The record id is taken from the text of the row's second cell, so the grid must
                // keep the key in that column.
                DisplayOperation(e.grRow.Cells[1].Text);
            }
        }

        #region tool_bar

        /// <summary>
        /// Opens the single record given by the toolbar in the detail step; because the id list
        /// then holds one id, row index 0 is the only valid position.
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
            }
            catch 
            { }
        }

        /// <summary>
        /// Each navigation handler returns at once when no id list is stored, for example after Add
        /// with no grid selection, so the Split below never runs on an empty value.
        /// </summary>
        private void Tool_BarFirst(object sender, ucToolBar.ToolBarFirstArg e)
        {
            if (hdnRecordIds.Value == string.Empty) { return; }
            hdnRowIndex.Value = "0";
            // Worked example: with hdnRecordIds "14,27,31" and the index set to 0, Split gives
            // three ids and record 14 is shown.
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }

        /// <summary>
        /// Shows the id at the position currently held in hdnRowIndex; with "14,27,31" and index
        /// "2", record 31 is loaded.
        /// </summary>
        private void Tool_BarPrevious(object sender, ucToolBar.ToolBarPreviousArg e)
        {
            if (hdnRecordIds.Value == string.Empty) { return; }
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }

        private void Tool_BarNext(object sender, ucToolBar.ToolBarNextArg e)
        {
            if (hdnRecordIds.Value == string.Empty) { return; }
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }

        private void Tool_BarLast(object sender, ucToolBar.ToolBarLastArg e)
        {
            if (hdnRecordIds.Value == string.Empty) { return; }
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }

        /// <summary>
        /// Makes the name, login and status fields editable again, which undoes the read-only state
        /// DisplayOperation sets for the admin account; ddlUserGroup.Lock(true) is the same call
        /// DisplayOperation makes for a non-admin record.
        /// </summary>
        private void Tool_BarAdd(object sender, ucToolBar.ToolBarAddArg e)
        {
            txtUserName.ReadOnly = false;
            txtLoginName.ReadOnly = false;
            ddlUserGroup.Lock(true);
            optRecordStatus.Enabled = true;
            txtUserName.Focus();
        }

        /// <summary>
        /// Refreshes what is on screen: on the grid step it rebinds the grid, and on the detail
        /// step it reloads the current record or clears the form.
        /// </summary>
        private void Tool_BarDelete(object sender, ucToolBar.ToolBarDeleteArgs e)
        {
            if (wzMain.ActiveStepIndex == 0)
            {
                // The grid's current page is read from its own hidden field so the rebind stays on
                // the page the user was viewing; if that field is not found, the grid goes back to
                // page 1.
                HiddenField hdnPageIndex = (HiddenField)ucSearchGrid.FindControl("hdnPageIndex");
                if (hdnPageIndex != null)
                {
                    ucSearchGrid.BindGrid(Convert.ToInt32(hdnPageIndex.Value));
                }
                else { ucSearchGrid.BindGrid(1); }
            }
            else
            {
                if (hdnRecordIds.Value != string.Empty)
                {
                    // With ids stored, the record at the current row index is reloaded; with none,
                    // the form is emptied by the helper.
                    DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
                }
                else { 
                    objGeneralFunction.ClearControl(this.Page);
                }
             }
        }
        #endregion
        
        /// <summary>
        /// Dynamically attached handlers are not kept across postbacks in ASP.NET, so every
        /// subscription below has to run on each request, before the control events fire.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            //-------Event Declaration-------//
            ucSearchGrid.GridDoubleClick += new EventHandler<ucSearchGrid.GridDoubleClickArgs>(Grid_DoubleClick);

            /*ucToolBar  Declaration*/
            ucToolBar.ToolBarFirst += new EventHandler<ucToolBar.ToolBarFirstArg>(Tool_BarFirst);
            ucToolBar.ToolBarPrevious += new EventHandler<ucToolBar.ToolBarPreviousArg>(Tool_BarPrevious);
            ucToolBar.ToolBarNext += new EventHandler<ucToolBar.ToolBarNextArg>(Tool_BarNext);
            ucToolBar.ToolBarLast += new EventHandler<ucToolBar.ToolBarLastArg>(Tool_BarLast);
            ucToolBar.ToolBarDelete += new EventHandler<ucToolBar.ToolBarDeleteArgs>(Tool_BarDelete);
            ucToolBar.ToolBarAdd += new EventHandler<ucToolBar.ToolBarAddArg>(Tool_BarAdd);
            ucToolBar.ToolBarEdit += new EventHandler<ucToolBar.ToolBarEditArg>(Tool_BarEdit);
            ucToolBar.ToolBarSave += new EventHandler<ucToolBar.ToolBarSaveArg>(Tool_BarSave);
            ucToolBar.ToolBarSaveAs += new EventHandler<ucToolBar.ToolBarSaveAsArg>(Tool_BarSaveAs);
            ucToolBar.ToolBarPrint += new EventHandler<ucToolBar.ToolBarPrintArg>(Tool_BarPrint);
            ddlCompanyGroup.DropDownChange += new EventHandler<ucDropDown.DropDownChangeArgs>(SelectedIndexChanged);
            ddlUserGroup.DropDownChange += new EventHandler<ucDropDown.DropDownChangeArgs>(oldSelectedIndexChanged);

            // The title, toolbar setup and both dropdown lists are filled only on the first
            // request.
            if (!IsPostBack)
            {
                lblFormTitle.Text = objGeneralFunction.GetFormTitle();

                /*Toolbar Initialization*/
                ucToolBar.SetToolBarButtons();

                /*Company Group Population*/
                List<SqlParameter> parameters = new List<SqlParameter>();
                // The company list is filtered by the CompanyLevel route value, the same parameter
                // DisplayOperation and SelectedIndexChanged use to build the checkbox list.
                parameters.Add(objGeneralFunction.GetSqlParameter("@CompanyLevel", this.Page.RouteData.Values["CompanyLevel"], System.Data.SqlDbType.TinyInt, 0, ParameterDirection.Input));
                ddlCompanyGroup.PopulateDropDown("App_Company_Populate", parameters, "Company Group");

                /*User Group Population*/
                parameters = new List<SqlParameter>();
                // The access group list is populated with a RecordStatus of 0 passed to the
                // procedure.
                parameters.Add(objGeneralFunction.GetSqlParameter("@RecordStatus", 0, System.Data.SqlDbType.TinyInt, 0, ParameterDirection.Input));
                ddlUserGroup.PopulateDropDown("App_UserGroup_Populate", parameters, "Access Group");

            }

            // For LoginType "1" the password is neither shown nor required, except on the admin
            // account's record; DisplayOperation applies the same rule when a record is loaded.
            if (Session["LoginType"] != null)
            {
                if ((Session["LoginType"].ToString() == "1") && (txtLoginName.Text != "admin"))
                {
                    txtLoginPassword.Attributes.Remove("required");                  
                    dvPassword.Visible = false;
                }
            }
        }

        #region wizard_control_events
        /// <summary>
        /// Runs after the wizard moves between steps, so the tab highlight and toolbar buttons
        /// always match the new step.
        /// </summary>
        protected void wzMain_ActiveStepChanged(object sender, EventArgs e)
        {
            SetStepHighlight();
            ucToolBar.SetToolBarButtons();
        }
        #endregion

        #region tool_bar
        protected void Tool_BarSave(object sender, ucToolBar.ToolBarSaveArg e)
        {
            SaveData(e.action.ToString());
        }

        /// <summary>
        /// Resetting hdnRecordId to "0" before saving sends key 0 to the procedure, the same key a
        /// record that was never saved would carry.
        /// </summary>
        protected void Tool_BarSaveAs(object sender, ucToolBar.ToolBarSaveAsArg e)
        {
            hdnRecordId.Value = "0";
            SaveData(e.action.ToString());
        }

        /// <summary>
        /// Opens the print report in a new browser window, passing the grid's total record count,
        /// its search text and the chosen ids, each encrypted and URL-encoded.
        /// </summary>
        protected void Tool_BarPrint(object sender, ucToolBar.ToolBarPrintArg e)
        {
            /*Control Declaration*/
            string deleteRecords;
            // The grid's hidden fields are found by walking master page, placeholder, wizard and
            // user control, since they are internal to the grid control.
            ContentPlaceHolder holder;
            Wizard wzstudent;
            UserControl ucSearchGrid;
            HiddenField hdnTotalRecords;
            HiddenField hdnDeleteRecordIds;
            TextBox TextBoxsearch;
            holder = (ContentPlaceHolder)Page.Master.FindControl("ContentPlaceHolder1");
            wzstudent = (Wizard)holder.FindControl("wzMain");
            ucSearchGrid = (UserControl)wzstudent.FindControl("ucSearchGrid");
            hdnTotalRecords = (HiddenField)ucSearchGrid.FindControl("hdnTotalRecords");
            hdnDeleteRecordIds = (HiddenField)ucSearchGrid.FindControl("hdnDeleteRecordIds");
            TextBoxsearch = (TextBox)ucSearchGrid.FindControl("txtsearch");
            // On the grid step the ids ticked in the grid are printed; on the detail step only the
            // record being edited is.
            if (wzMain.ActiveStepIndex == 0)
            {
                deleteRecords = hdnDeleteRecordIds.Value;
            }
            else
            {
                deleteRecords = hdnRecordId.Value;
            }
            if (ucSearchGrid != null)
            {
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "windowkey", "window.open('ICDAS_3_0/App_Reports/UserMasterPdfReport.aspx?PageSize=" + Server.UrlEncode(clsCryptography.Encrypt(hdnTotalRecords.Value)) + "&Searchtext=" + Server.UrlEncode(clsCryptography.Encrypt(TextBoxsearch.Text.Trim())) + "&SelectedRecord=" + Server.UrlEncode(clsCryptography.Encrypt(deleteRecords)) + "');", true);
            }
        }
        #endregion

        /// <summary>
        /// Validates the form, sends it to App_Users_Manage and then either clears the form for a
        /// new entry or keeps the returned id so later saves target the same record; Action is the
        /// toolbar's action text, and only "Save" triggers the clearing.
        /// </summary>
        private void SaveData(String Action)
        {
            try
            {
                // An empty hidden id is turned into "0" so the BigInt parameter below always gets
                // a number.
                if (hdnRecordId.Value == string.Empty) { hdnRecordId.Value = "0"; }

                String strCompanyId = "0";
                DropDownList theCompanyDropDownList = (DropDownList)ddlCompanyGroup.FindControl("ddl");
                if (ddlCompanyGroup != null)
                {
                    // Index 0 of each dropdown is the placeholder entry added by PopulateDropDown,
                    // so selecting it stops the save with an alert.
                    if (theCompanyDropDownList.SelectedIndex == 0)
                    {
                        objGeneralFunction.BootBoxAlert("PLEASE SELECT BELONGS TO", this.Page);
                        return;
                    }
                    strCompanyId = (string)theCompanyDropDownList.SelectedValue;
                }

                string strUserGroupId = "0";

                DropDownList theCompanyUsrGropDropDownList = (DropDownList)ddlUserGroup.FindControl("ddl");
                if (theCompanyUsrGropDropDownList != null)
                {
                    if (theCompanyUsrGropDropDownList.SelectedIndex == 0)
                    {
                        objGeneralFunction.BootBoxAlert("PLEASE SELECT ACCESS GROUP", this.Page);
                        return;
                    }
                    strUserGroupId = (string)theCompanyUsrGropDropDownList.SelectedValue;
                }


                // Password rules apply only when LoginType is not "1", the same case in which the
                // password panel stays visible.
                if (Session["LoginType"] != null)
                {
                    if (Session["LoginType"].ToString() != "1")
                    {
                        // Example: "abc1234" has 7 characters and is rejected here before any
                        // strong-password test.
                        if (txtLoginPassword.Text.Length < 8)
                        {
                            objGeneralFunction.BootBoxAlert("PASSWORD MUST CONTAIN ATLEAST 8 CHARACTER", this.Page);
                            return;
                        }

                        // When the StrongPassword route value is "Y", the password must contain at
                        // least one ASCII letter and one ASCII digit, so "abcdefgh" fails and
                        // "abc12345" passes.
                        if (this.Page.RouteData.Values["StrongPassword"].ToString() == "Y")
                        {
                            bool result = IsValidPassword(txtLoginPassword.Text);

                            if (!result)
                            {
                                objGeneralFunction.BootBoxAlert("PASSWORD SHOULD BE ALPHA NUMERIC", this.Page);
                                return;
                            }
                        }
                    }

                }

                string strCompanyRecordId = string.Empty;

                // The ticked companies from the checkbox list become one string, passed as
                // NVarChar(300) in @AccessibleCompanyId.
                strCompanyRecordId = objGeneralFunction.GetSelectedCheckBoxListValue_UserMaster(lstCompanyGroup);


                List<SqlParameter> parameters;

                parameters = new List<SqlParameter>();
                parameters.Add(objGeneralFunction.GetSqlParameter("@hdnRecordKeyId", hdnRecordId.Value, System.Data.SqlDbType.BigInt, 0, ParameterDirection.Input));
                parameters.Add(objGeneralFunction.GetSqlParameter("@UserGroupId", strUserGroupId, System.Data.SqlDbType.BigInt, 0, ParameterDirection.Input));

                parameters.Add(objGeneralFunction.GetSqlParameter("@CompanyId", strCompanyId, System.Data.SqlDbType.BigInt, 0, ParameterDirection.Input));
                parameters.Add(objGeneralFunction.GetSqlParameter("@AccessibleCompanyId", strCompanyRecordId, System.Data.SqlDbType.NVarChar, 300, ParameterDirection.Input));
                parameters.Add(objGeneralFunction.GetSqlParameter("@LoginUserName", txtUserName.Text.Trim().ToString(), System.Data.SqlDbType.NVarChar, 100, ParameterDirection.Input));
                // The login name is sent twice: once as plain text and once encrypted in
                // @LoginName; the password is sent only encrypted.
                parameters.Add(objGeneralFunction.GetSqlParameter("@txtLoginName", txtLoginName.Text.Trim().ToString(), System.Data.SqlDbType.NVarChar, 100, ParameterDirection.Input));
                parameters.Add(objGeneralFunction.GetSqlParameter("@LoginName", clsCryptography.Encrypt(txtLoginName.Text.Trim().ToString()), System.Data.SqlDbType.NVarChar, 100, ParameterDirection.Input));
                parameters.Add(objGeneralFunction.GetSqlParameter("@LoginPassword", clsCryptography.Encrypt(txtLoginPassword.Text.Trim().ToString()), System.Data.SqlDbType.NVarChar, 100, ParameterDirection.Input));
                parameters.Add(objGeneralFunction.GetSqlParameter("@PasswordFrequency", "1", System.Data.SqlDbType.SmallInt, 0, ParameterDirection.Input));
                // The status is the selected position in the radio list, so the order of its items
                // is the stored value.
                parameters.Add(objGeneralFunction.GetSqlParameter("@RecordStatus", optRecordStatus.SelectedIndex.ToString(), System.Data.SqlDbType.TinyInt, 0, ParameterDirection.Input));
                parameters.Add(objGeneralFunction.GetSqlParameter("@UserName", Session["LoginName"].ToString(), System.Data.SqlDbType.NVarChar, 20, ParameterDirection.Input));

                // The two output parameters bring back the procedure's message, which is shown to
                // the user, and the saved record's id.
                parameters.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, System.Data.SqlDbType.NVarChar, 255, ParameterDirection.Output));
                parameters.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, System.Data.SqlDbType.BigInt, 0, ParameterDirection.Output));

                CALVIVIO_DataLayer theDataLayer;
                theDataLayer = new CALVIVIO_DataLayer();

                String strReturnMessage = string.Empty;
                Int64 intReturnId = 0;

                theDataLayer.ExecuteSP("App_Users_Manage", parameters.ToArray(), out strReturnMessage, out intReturnId);
                objGeneralFunction.BootBoxAlert(strReturnMessage, this.Page);

                // Worked cases: a new record saved with "Save" and a positive return id clears the
                // form for the next entry; any other outcome stores the return id in hdnRecordId
                // and switches the toolbar with SetToolBarAddButtons(true).
                if (hdnRecordId.Value == "0")
                {
                    if (intReturnId > 0 && Action == "Save")
                    {
                        objGeneralFunction.ClearControl(this.Page);

                        optRecordStatus.SelectedValue = "0";
                        // ClearControl alone does not clear the password, because it is also held
                        // in the textbox's value attribute, and the company checkboxes are removed
                        // here too.
                        txtLoginPassword.Attributes.Remove("value");
                        lstCompanyGroup.Items.Clear();
                    }
                    else
                    {
                        hdnRecordId.Value = intReturnId.ToString();
                        ucToolBar.SetToolBarAddButtons(true);
                    }
                }
                else
                {
                    hdnRecordId.Value = intReturnId.ToString();
                    ucToolBar.SetToolBarAddButtons(true);
                }
            }
            catch (Exception ex)
            {
                objGeneralFunction.GenerateError(this.Page, "SaveData", ex.Message);
            }
           
        }
        /// <summary>
        /// Loads one user by id into the detail form, rebuilds the company checkbox list around
        /// that user's own company, ticks the accessible companies, and sets which fields can be
        /// edited and whether the password shows.
        /// </summary>
        private void DisplayOperation(String strRecordId)
        {

            // Navigation buttons are switched off whenever the detail step is active.
            if (wzMain.ActiveStepIndex == 1)
            {
                ucToolBar.SetNavigationButton(false);
            }
            List<SqlParameter> parameters = new List<SqlParameter>();
            parameters.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", strRecordId, System.Data.SqlDbType.BigInt, 0, ParameterDirection.Input));

            CALVIVIO_DataLayer theDataLayer = new CALVIVIO_DataLayer();

            // The reader is closed at the end of the method after every row has been copied into
            // the controls.
            SqlDataReader theSqlDataReader = theDataLayer.GetDataReader("App_Users_List", parameters.ToArray());

            if (theSqlDataReader.HasRows)
            {
                while (theSqlDataReader.Read())
                {
                    try
                    {
                        hdnRecordId.Value = theSqlDataReader["UserId"].ToString();
                        txtUserName.Text = theSqlDataReader["UserName"].ToString();
                        txtLoginName.Text = clsCryptography.Decrypt(theSqlDataReader["LoginName"].ToString());
                        String decryptPwd = clsCryptography.Decrypt(theSqlDataReader["LoginPassword"].ToString());
                        // The decrypted password is put into the value attribute as well as Text
                        // so the textbox keeps it when the page renders.
                        txtLoginPassword.Attributes.Add("value", decryptPwd);
                        txtLoginPassword.Text = decryptPwd;
                        ddlCompanyGroup.SelectDropDown(theSqlDataReader["CompanyId"].ToString());
                        ddlUserGroup.SelectDropDown(theSqlDataReader["UserGroupId"].ToString());
                        txtPasswordFrequency.Text = theSqlDataReader["PasswordFrequency"].ToString();
                        // RecordStatus is used as the radio list's index, matching how SaveData
                        // sends the selected index.
                        optRecordStatus.SelectedIndex = Convert.ToInt16(theSqlDataReader["RecordStatus"].ToString()) ;

                    // The full company list is fetched again for each loaded record and cached as
                    // two comma-joined hidden strings, which SelectedIndexChanged reuses instead
                    // of querying again.
                    List<SqlParameter> parameters11 = new List<SqlParameter>();
                    parameters11.Add(objGeneralFunction.GetSqlParameter("@CompanyLevel", this.Page.RouteData.Values["CompanyLevel"], System.Data.SqlDbType.TinyInt, 0, ParameterDirection.Input));
                    CALVIVIO_DataLayer theDataLayer11;
                    DataSet theSqlDataSet1;
                    theDataLayer11 = new CALVIVIO_DataLayer();
                    theSqlDataSet1 = theDataLayer11.GetDataSet("App_Company_Populate", parameters11.ToArray(), "");

                    hdnCompnayGroupId.Value = "";
                    hdnCompnayGroupName.Value = "";
                    for (int i = 0; i <= theSqlDataSet1.Tables[0].Rows.Count - 1; i++)
                    {
                        // Example: rows (5, "North") and (7, "South") give "5,7," and
                        // "North,South,", and the TrimEnd calls below cut them to "5,7" and
                        // "North,South".
                        hdnCompnayGroupId.Value = hdnCompnayGroupId.Value + theSqlDataSet1.Tables[0].Rows[i]["CompanyId"].ToString() + ",";
                        hdnCompnayGroupName.Value = hdnCompnayGroupName.Value + theSqlDataSet1.Tables[0].Rows[i]["CompanyGroup"].ToString() + ",";
                    }
                    hdnCompnayGroupId.Value = hdnCompnayGroupId.Value.TrimEnd(',');
                    hdnCompnayGroupName.Value = hdnCompnayGroupName.Value.TrimEnd(',');
                    theSqlDataSet1.Dispose();
                    theDataLayer11 = null;

                    // The two arrays are parallel, so position i of the names belongs to position
                    // i of the ids.
                    string[] strlCompanyGroupId = hdnCompnayGroupId.Value.Split(',');
                    string[] strlCompanyGroupName = hdnCompnayGroupName.Value.Split(',');
                    lstCompanyGroup.Items.Clear();
                    for (int i = 0; i < strlCompanyGroupId.Length; i++)
                    {
                        // The user's own company is left out of the checkbox list, so it cannot
                        // also be chosen as an extra accessible company.
                        if (strlCompanyGroupId[i] != theSqlDataReader["CompanyId"].ToString())// To Remove Default Company Id from List Box
                        {
                            lstCompanyGroup.Items.Add(new ListItem(strlCompanyGroupName[i], strlCompanyGroupId[i]));
                        }

                    }


                    }
                    catch { }                   
                        // This loop runs after the catch, so it ticks whatever items were added
                        // even if an earlier step failed.
                        for (int i = 0; i < lstCompanyGroup.Items.Count; i++)
                        {
                            // Both sides are wrapped in commas so only whole ids match: with
                            // AccessibleCompanyId "3,12", ",3,12," contains ",12," but not ",1,",
                            // so company 1 stays unticked.
                            if (("," + theSqlDataReader["AccessibleCompanyId"].ToString() + ",").ToString().Contains("," + lstCompanyGroup.Items[i].Value + ","))
                                lstCompanyGroup.Items[i].Selected = true;
                        }

                    // The account whose decrypted login name is "admin" gets fixed name and login
                    // fields, status index 0 and a locked status list.
                    if (txtLoginName.Text == "admin")
                    {
                        txtUserName.ReadOnly = true;
                        txtLoginName.ReadOnly = true;
                        ddlUserGroup.Lock(false);
                        optRecordStatus.SelectedIndex = 0;
                        optRecordStatus.Enabled = false;
                    }
                    else
                    {
                        txtUserName.ReadOnly = false;
                        txtLoginName.ReadOnly = false;
                        ddlUserGroup.Lock(true);
                        optRecordStatus.Enabled = true;
                    }

                    if (Session["LoginType"] != null)
                    {
                        // LoginType "1" hides the password for every record except admin;
                        // otherwise the value attribute is set again from Text and the panel is
                        // shown.
                        if ((Session["LoginType"].ToString() == "1") && (txtLoginName.Text != "admin"))
                        {
                            txtLoginPassword.Attributes.Remove("required");
                            dvPassword.Visible = false;
                        }
                        else
                        {
                            txtLoginPassword.Attributes.Add("value", txtLoginPassword.Text);
                            dvPassword.Visible = true;
                        }
                        
                    }
                }
            }
            else
            {
                objGeneralFunction.BootBoxAlert("NO RECORDS TO BE DISPLAYED", this.Page);
            }
            theSqlDataReader.Close();
            theDataLayer = null;

        }

        /// <summary>
        /// Returns true only when the password has at least one ASCII letter and at least one ASCII
        /// digit; other characters neither help nor hurt, and an empty string returns false.
        /// </summary>
        private bool IsValidPassword(string password)
        {
            bool letter, digit, valid;

            letter = password.Any(c => IsLetter(c));
            digit = password.Any(c => IsDigit(c));
            valid = letter && digit;
            return valid;
        }

        /// <summary>
        /// Only the ranges a-z and A-Z count, unlike char.IsLetter, which would also accept letters
        /// from other scripts.
        /// </summary>
        private static bool IsLetter(char c)
        {                        
            return (c >= 'a' && c <= 'z') || (c >= 'A' && c <= 'Z');
        }
        /// <summary>
        /// Only '0' to '9' count; char.IsDigit would also accept digits from other scripts.
        /// </summary>
        private static bool IsDigit(char c)
        {           
                return (c >= '0' && c <= '9');          
        }

        private void oldSelectedIndexChanged(object sender, ucDropDown.DropDownChangeArgs e)
        {
        }

        /// <summary>
        /// When another company is chosen, the checkbox list is rebuilt from the cached company
        /// strings without that company, so the chosen company never also appears as an extra
        /// accessible one.
        /// </summary>
        private void SelectedIndexChanged(object sender, ucDropDown.DropDownChangeArgs e)
        {
            //----------------START Prepare list of Company Group
            try
            {
                // SelectedText is read here but not used in the steps below; only SelectedValue
                // decides which item is left out.
                string strDropDownChangeText = e.SelectedText;
                string strDropDownChangeValue = e.SelectedValue;


                if (txtLoginPassword.Text != string.Empty)
                {
                    // To Prevent change of Password text To Nill Because of after group or selection otherwise text removed becourse of old DataBind solution
                    hdnLoginPassword.Value = txtLoginPassword.Text;
                    txtLoginPassword.Attributes.Add("value", hdnLoginPassword.Value);
                }

                // The database is queried only when the cache is empty; once DisplayOperation or
                // an earlier change has filled it, the stored strings are reused.
                if (hdnCompnayGroupId.Value == string.Empty)
                {
                    List<SqlParameter> parameters11 = new List<SqlParameter>();
                    parameters11.Add(objGeneralFunction.GetSqlParameter("@CompanyLevel", this.Page.RouteData.Values["CompanyLevel"], System.Data.SqlDbType.TinyInt, 0, ParameterDirection.Input));
                    CALVIVIO_DataLayer theDataLayer11;
                    DataSet theSqlDataSet1;
                    theDataLayer11 = new CALVIVIO_DataLayer();
                    theSqlDataSet1 = theDataLayer11.GetDataSet("App_Company_Populate", parameters11.ToArray(), "");

                    for (int i = 0; i <= theSqlDataSet1.Tables[0].Rows.Count - 1; i++)
                    {
                        hdnCompnayGroupId.Value = hdnCompnayGroupId.Value + theSqlDataSet1.Tables[0].Rows[i]["CompanyId"].ToString() + ",";
                        hdnCompnayGroupName.Value = hdnCompnayGroupName.Value + theSqlDataSet1.Tables[0].Rows[i]["CompanyGroup"].ToString() + ",";
                    }
                    hdnCompnayGroupId.Value = hdnCompnayGroupId.Value.TrimEnd(',');
                    hdnCompnayGroupName.Value = hdnCompnayGroupName.Value.TrimEnd(',');
                    theSqlDataSet1.Dispose();
                    theDataLayer11 = null;
                }

                string[] strlCompanyGroupId = hdnCompnayGroupId.Value.Split(',');
                string[] strlCompanyGroupName = hdnCompnayGroupName.Value.Split(',');
                // Clearing the list drops every tick, so accessible companies chosen earlier must
                // be ticked again after the company changes.
                lstCompanyGroup.Items.Clear();
                for (int i = 0; i < strlCompanyGroupId.Length; i++)
                {
                    // Example: with cached ids "5,7,9" and value "7" chosen, the list is rebuilt
                    // with companies 5 and 9 only.
                    if (strlCompanyGroupId[i] != strDropDownChangeValue)// To Remove Selected Control Company Id from List Box
                    {
                        lstCompanyGroup.Items.Add(new ListItem(strlCompanyGroupName[i], strlCompanyGroupId[i]));
                    }

                }
            }
            catch
            { }
            //----------------END Prepare list of Company Group

        }

    }
}
