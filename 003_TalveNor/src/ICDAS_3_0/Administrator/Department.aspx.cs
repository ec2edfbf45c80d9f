/*
 * Code-behind for a wizard page that lists, edits and saves department records and their
 * alarm-event settings. Steps run from 0 to 2: a search grid, a details form and an alarm-event
 * grid. Toolbar and grid events are wired on every load and lead into handlers that set the active
 * step and call DisplayOperation. That method branches on the step, filling the form from
 * Department_List on step 1 and binding the alarm-event grid on step 2. Hidden fields carry state
 * across postbacks: the comma-separated id list with its row index for record navigation, the
 * current record key that SaveData sends, and joined address lists. SaveData also branches on the
 * step, saving the form through Department_Manage or updating checked alarm-event rows and writing
 * one audit entry.
 */
namespace TalveNor.ICDAS_3_0.Administrator
{
    #region [Namespaces]
    using System;
    using System.Data;
    using System.Collections.Generic;
    using System.Linq;
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using System.Web.UI.HtmlControls;
    using System.Security.Cryptography;
    using System.Data.SqlClient;
    using TalveNor.User_Controls;
    #endregion

    public partial class Department : System.Web.UI.Page
    {
        /// <summary>
        /// Shared helper for alerts, SQL parameters, titles and control lookup. ASP.NET builds a
        /// new page object for every request, so this instance lives for one request only.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();

        #region [Wizard Event]

        /// <summary>
        /// Marks the wizard's progress links to match ActiveStepIndex. It is called from
        /// wzMain_ActiveStepChanged, so the links follow every step change.
        /// </summary>
        protected void SetStepHighlight()
        {
            try
            {
                // Anchors are found by id "aStep" plus the 1-based step number inside
                // ContentPlaceHolder1. With three steps and active index 1, aStep2 gets "selected"
                // and aStep1 and aStep3 get "disabled".
                for (int i = 0; i < wzMain.WizardSteps.Count; i++)
                {
                    System.Web.UI.HtmlControls.HtmlAnchor lnk =
                    (System.Web.UI.HtmlControls.HtmlAnchor)
                    Master.FindControl("ContentPlaceHolder1").FindControl("aStep" + (i + 1).ToString());

                    // Attributes.Add with "class" replaces any earlier class value, so a link that
                    // was selected on a previous postback is reset here.
                    if (wzMain.ActiveStepIndex == i)
                        lnk.Attributes.Add("class", "selected");
                    else
                        lnk.Attributes.Add("class", "disabled");
                }
            }
            catch (Exception ex)
            {
                // A missing anchor makes the cast yield null, and the attribute call then throws;
                // that exception lands here and is reported through GenerateError instead of
                // stopping the page.
                objGeneralFunction.GenerateError(this.Page, "wzMain_ActiveStepChanged",
                    ex.Message);
            }
        }
        // Assigning button events to the toolbar.
        protected void Page_Load(object sender, EventArgs e)
        {

            lblFormTitle.Text = objGeneralFunction.GetFormTitle();
            // Handlers added with += are not kept between requests, and control postback events
            // are raised after Page_Load. These subscriptions therefore have to run on every load,
            // postbacks included, or toolbar and grid clicks would reach no handler.
            ucSearchGrid.GridDoubleClick += new EventHandler<User_Controls.ucSearchGrid.GridDoubleClickArgs>(Grid_DoubleClick);
            ucToolBar.ToolBarFirst += new System.EventHandler<User_Controls.ucToolBar.ToolBarFirstArg>(Tool_BarFirst);
            ucToolBar.ToolBarPrevious += new System.EventHandler<User_Controls.ucToolBar.ToolBarPreviousArg>(Tool_BarPrevious);
            ucToolBar.ToolBarNext += new System.EventHandler<User_Controls.ucToolBar.ToolBarNextArg>(Tool_BarNext);
            ucToolBar.ToolBarLast += new System.EventHandler<User_Controls.ucToolBar.ToolBarLastArg>(Tool_BarLast);
            ucToolBar.ToolBarDelete += new EventHandler<User_Controls.ucToolBar.ToolBarDeleteArgs>(Tool_BarDelete);
            ucToolBar.ToolBarAdd += new System.EventHandler<User_Controls.ucToolBar.ToolBarAddArg>(Tool_BarAdd);
            ucToolBar.ToolBarEdit += new EventHandler<User_Controls.ucToolBar.ToolBarEditArg>(Tool_BarEdit);
            ucToolBar.ToolBarSave += new System.EventHandler<User_Controls.ucToolBar.ToolBarSaveArg>(Tool_BarSave);
            ucToolBar.ToolBarSaveAs += new System.EventHandler<User_Controls.ucToolBar.ToolBarSaveAsArg>(Tool_BarSaveAs);
            ucToolBar.ToolBarPrint += new System.EventHandler<User_Controls.ucToolBar.ToolBarPrintArg>(Tool_BarPrint);
            ddlCommGroup.DropDownChange += new EventHandler<ucDropDown.DropDownChangeArgs>(SelectedIndexChanged);

            CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
            // Runs on every request, before the IsPostBack check, so it happens on postbacks as
            // well as on the first load.
            objCALVIVIO_DataLayer.ClearSessionDB();
            if (!IsPostBack)
            {
                ucToolBar.SetToolBarButtons();
                
                        // When the version check returns 1, the Add and Delete buttons are hidden
                        // on this page.
                        if (objGeneralFunction.ICDAS_VER() == 1)
                        {
                            ucToolBar.DisplayAdd = "N";
                            ucToolBar.DisplayDelete = "N";
                        }

                
               
                // The group drop-down is filled only when the route supplies CompanyLevel; without
                // it the list is left as the control has it.
                if (this.Page.RouteData.Values["CompanyLevel"] != null)
                {

                    List<SqlParameter> sqlList = new List<SqlParameter>();
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@CompanyLevel", this.Page.RouteData.Values["CompanyLevel"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                    ddlCommGroup.PopulateDropDown("App_Company_Populate", sqlList, "Company Group");
                    sqlList.Clear();
                }
                // EmailSMSStatus fills the two hidden setup fields read just below, so it must run
                // before these checks.
                EmailSMSStatus();
                // A value of "1" from the application setup hides the whole e-mail section; the
                // SMS check below works the same way.
                if (hdnApplicationSetupEmailSystem.Value == "1")
                {
                    pnlEmailMain.Visible = false;
                }

                if (hdnApplicationSetupSMSSystem.Value == "1")
                {
                    pnlSMSMain.Visible = false;
                }

            }
        }
        /// <summary>
        /// Opens the double-clicked search-grid row on the details step, provided the route's
        /// Access value permits it.
        /// </summary>
        void Grid_DoubleClick(object sender, User_Controls.ucSearchGrid.GridDoubleClickArgs e)
        {
            // Only the third character of the route value "Access" is checked; "0" blocks opening
            // the record and turns off the navigation buttons.
            if (this.Page.RouteData.Values["Access"].ToString().Substring(2, 1) == "0")
            {
                objGeneralFunction.BootBoxAlert("ACCESS DENINED", this.Page);
                ucToolBar.SetNavigationButton(false);
                return;
            }
            else
            {
                // The grid's id list and the clicked row's index are kept in hidden fields so the
                // First/Previous/Next/Last handlers can pick ids from the same list on later
                // postbacks.
                hdnRecordIds.Value = e.RecordIds;
                hdnRowIndex.Value = e.RowIndex.ToString();
                ucToolBar.SetPreviousButtons(false);
                // The step is set before DisplayOperation because that method branches on
                // ActiveStepIndex; at step 1 it loads the record into the form.
                wzMain.ActiveStepIndex = 1;
                DisplayOperation(e.grRow.Cells[1].Text);
                // The wizard's own Next button sits in the step-navigation template, so it is
                // found through the helper. It is enabled only if it exists.
                Button btnStepNext = objGeneralFunction.GetControlFromWizard(wzMain,
                                     GeneralFunction.WizardNavigationTempContainer.StepNavigationTemplateContainerID, "btnStepNext") as Button;
                if (btnStepNext != null)
                    btnStepNext.Enabled = true;
            }
        }
        /// <summary>
        /// Opens the toolbar's chosen record on the details step, much as the grid double-click
        /// does but without the access check.
        /// </summary>
        void Tool_BarEdit(object sender, User_Controls.ucToolBar.ToolBarEditArg e)
        {
            try
            {
                // The single record id becomes the whole navigation list with row index 0, so
                // First, Last and the rest resolve to this same id. Any exception in this handler
                // is swallowed by the empty catch.
                hdnRecordIds.Value = e.RecordId;
                hdnRowIndex.Value = "0";
                ucToolBar.SetPreviousButtons(false);
                wzMain.ActiveStepIndex = 1;
                DisplayOperation(e.RecordId);
                Button btnStepNext = objGeneralFunction.GetControlFromWizard(wzMain,
                                     GeneralFunction.WizardNavigationTempContainer.StepNavigationTemplateContainerID, "btnStepNext") as Button;
                if (btnStepNext != null)
                    btnStepNext.Enabled = true;
            }
            catch
            {
            }
        }

        /// <summary>
        /// Shows the record whose key is strRecordId according to the current step: step 1 loads
        /// the department into the form, step 2 binds its alarm events, and other steps show
        /// nothing.
        /// </summary>
        private void DisplayOperation(string strRecordId)
        {
            try
            {
                // Record navigation buttons are turned off on both detail steps.
                if (wzMain.ActiveStepIndex == 1 || wzMain.ActiveStepIndex == 2)
                {
                    ucToolBar.SetNavigationButton(false);
                }
                if (wzMain.ActiveStepIndex == 1)
                {
                    List<SqlParameter> sqlList = new List<SqlParameter>();
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", strRecordId, SqlDbType.BigInt, 0, ParameterDirection.Input));
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@CompanyLevel", this.Page.RouteData.Values["CompanyLevel"], SqlDbType.TinyInt, 0, ParameterDirection.Input));
                    CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
                    // Department_List is queried with the record key and the route's CompanyLevel.
                    // A BigInt key that will not convert fails here and is caught below, where its
                    // message is shown.
                    SqlDataReader objSqlDataReader = objCALVIVIO_DataLayer.GetDataReader("Department_List", sqlList.ToArray());

                    // With no rows, the form keeps its previous contents and only the alert is
                    // shown.
                    if (objSqlDataReader.HasRows)
                    {
                        // Every returned row is written into the same controls, so if the
                        // procedure returns several rows, the last row's values remain.
                        while (objSqlDataReader.Read())
                        {
                            hdnRecordId.Value = objSqlDataReader["CompanyId"].ToString();
                            hdnEditRecordId.Value = objSqlDataReader["CompanyId"].ToString();

                            ddlCommGroup.SelectDropDown(objSqlDataReader["GroupId"].ToString());

                            txtDepartmentName.Text = objSqlDataReader["CompanyName"].ToString();
                            txtHeaderNote.Text = objSqlDataReader["HeaderNote"].ToString();

                            txtFooterNote.Text = objSqlDataReader["FooterNote"].ToString();

                            // An empty archive month leaves the drop-down on its current choice.
                            // Otherwise the value must exist in the list, or setting SelectedValue
                            // throws and the catch below shows the message.
                            if(objSqlDataReader["AchiveMonth"].ToString() !="")
                            {
                                ddlArchiveMonth.SelectedValue = objSqlDataReader["AchiveMonth"].ToString();
                            }

                            #region Email
                            // Setting Text on a list control selects the item whose value matches,
                            // so "1" or "0" picks the radio option. A value of "1" also disables
                            // the e-mail panel.
                            optEmailStatus.Text = objSqlDataReader["EmailStatus"].ToString();
                            txtEmailAlertDelay.Text = objSqlDataReader["EmailAlertDelay"].ToString();
                            if (objSqlDataReader["EmailStatus"].ToString() == "1")
                            {
                                PnlEmail.Enabled = false;
                            }
                            else
                            {
                                PnlEmail.Enabled = true;
                            }
                            txtAlertEmailAddress1.Text = string.Empty;
                            txtAlertEmailAddress2.Text = string.Empty;
                            txtAlertEmailAddress3.Text = string.Empty;
                            txtAlertEmailAddress4.Text = string.Empty;
                            txtAlertEmailAddress5.Text = string.Empty;
                            // Stored addresses are comma-joined. The boxes are cleared first, and
                            // the split fills them in order: "a@x,b@y" sets boxes 1 and 2 and
                            // leaves 3 to 5 empty, and parts past the fifth are not shown. An
                            // empty column splits to one empty string, so box 1 stays blank.
                            string[] str = objSqlDataReader["AlertEmailAddress"].ToString().Split(new char[] { ',' });
                            for (int i = 0; i < str.Length; i++)
                            {
                                if (i == 0)
                                    txtAlertEmailAddress1.Text = str[0];
                                if (i == 1)
                                    txtAlertEmailAddress2.Text = str[1];
                                if (i == 2)
                                    txtAlertEmailAddress3.Text = str[2];
                                if (i == 3)
                                    txtAlertEmailAddress4.Text = str[3];
                                if (i == 4)
                                    txtAlertEmailAddress5.Text = str[4];
                            }


                            // A null or empty EmailTime leaves the hour and minute drop-downs as
                            // they are.
                            if (objSqlDataReader["EmailTime"].ToString() != "")
                            {
                                // The time is formatted as 24-hour "HH:mm tt". For 14:05 that
                                // gives "14:05 PM": the part before ':' gives hours "14", and the
                                // text before the space in "05 PM" gives minutes "05". Both must
                                // match values in the drop-downs.
                                string Emailtime = Convert.ToDateTime(objSqlDataReader["EmailTime"]).ToString("HH:mm tt");
                                string currentEmailHours = Emailtime.Split(new char[] { ':' })[0].ToString();
                                string currentEmailMins = Emailtime.Split(new char[] { ':' })[1].ToString();
                                currentEmailMins = currentEmailMins.Split(new char[] { ' ' })[0].ToString();
                                ddlEmailHours.SelectedValue = currentEmailHours;
                                ddlEmailMins.SelectedValue = currentEmailMins;
                            }


                            txtSupervisorEmailAdd1.Text = string.Empty;
                            txtSupervisorEmailAdd2.Text = string.Empty;


                            // Only two supervisor boxes exist, so any third or later part of the
                            // stored list is not shown.
                            string[] strSuperVisor = objSqlDataReader["SupervisorEmailAdd"].ToString().Split(new char[] { ',' });
                            for (int i = 0; i < strSuperVisor.Length; i++)
                            {
                                if (i == 0)
                                    txtSupervisorEmailAdd1.Text = strSuperVisor[0];
                                if (i == 1)
                                    txtSupervisorEmailAdd2.Text = strSuperVisor[1];

                            }



                            #endregion

                            #region SMS
                            // Same pattern as the e-mail block: the stored SMS status selects the
                            // radio item, and "1" disables the SMS panel.
                            optSMSSystem.Text = objSqlDataReader["SMSStatus"].ToString();
                            txtSMSAlertDelay.Text = objSqlDataReader["SMSAlertDelay"].ToString();
                            if (objSqlDataReader["SMSStatus"].ToString() == "1")
                            {
                                PnlSMS.Enabled = false;
                            }
                            else
                            {
                                PnlSMS.Enabled = true;
                            }
                            txtMobileNo1.Text = string.Empty;
                            txtMobileNo2.Text = string.Empty;
                            txtMobileNo3.Text = string.Empty;
                            txtMobileNo4.Text = string.Empty;
                            txtMobileNo5.Text = string.Empty;
                            // Mobile numbers and the user names below are stored as parallel comma
                            // lists and fill five boxes each, in order.
                            string[] strMobileNumers = objSqlDataReader["MobileNo"].ToString().Split(new char[] { ',' });
                            for (int i = 0; i < strMobileNumers.Length; i++)
                            {
                                if (i == 0)
                                    txtMobileNo1.Text = strMobileNumers[0];
                                if (i == 1)
                                    txtMobileNo2.Text = strMobileNumers[1];
                                if (i == 2)
                                    txtMobileNo3.Text = strMobileNumers[2];
                                if (i == 3)
                                    txtMobileNo4.Text = strMobileNumers[3];
                                if (i == 4)
                                    txtMobileNo5.Text = strMobileNumers[4];
                            }
                            txtMobileUserName1.Text = string.Empty;
                            txtMobileUserName2.Text = string.Empty;
                            txtMobileUserName3.Text = string.Empty;
                            txtMobileUserName4.Text = string.Empty;
                            txtMobileUserName5.Text = string.Empty;
                            string[] strMobileUserNames = objSqlDataReader["MobileUserName"].ToString().Split(new char[] { ',' });
                            for (int i = 0; i < strMobileUserNames.Length; i++)
                            {
                                if (i == 0)
                                    txtMobileUserName1.Text = strMobileUserNames[0];
                                if (i == 1)
                                    txtMobileUserName2.Text = strMobileUserNames[1];
                                if (i == 2)
                                    txtMobileUserName3.Text = strMobileUserNames[2];
                                if (i == 3)
                                    txtMobileUserName4.Text = strMobileUserNames[3];
                                if (i == 4)
                                    txtMobileUserName5.Text = strMobileUserNames[4];
                            }

                            #endregion

                            // The inner DropDownList of the group user control is looked up by its
                            // id "ddl". Its selected text is copied for the read-only group and
                            // name fields used on the alarm-event step and by the audit entry.
                            DropDownList ddlGroup = (DropDownList)ddlCommGroup.FindControl("ddl");
                            if (ddlGroup != null)
                            {
                                hdnGroupName.Value = ddlGroup.SelectedItem.Text;
                            }
                            txtCommGroup1.Text = hdnGroupName.Value;
                            txtName1.Text = txtDepartmentName.Text;
                        }

                        objCALVIVIO_DataLayer = null;
                    }
                    else
                        objGeneralFunction.BootBoxAlert("NO RECORDS TO BE DISPLAYED", Page);

                    // The reader is closed after the rows are read or the alert is shown. If an
                    // exception is thrown before this line, the catch below only shows the message
                    // and does not close it.
                    objSqlDataReader.Close();
                    objCALVIVIO_DataLayer = null;
                }

                else if (wzMain.ActiveStepIndex == 2)
                {
                    // Step 2 needs no form fill; the alarm-event grid is rebound for the record
                    // key.
                    BindGridgrdAlarmEvent(strRecordId);
                }


            }
            catch (Exception ex)
            {
                // Errors from either step, including a SelectedValue that is not in a drop-down
                // list, are shown as an alert instead of ending the request.
                objGeneralFunction.BootBoxAlert(ex.Message.ToString(), Page);
            }
        }
        //To Generate PDF Report
        void Tool_BarPrint(object sender, User_Controls.ucToolBar.ToolBarPrintArg e)
        {
            string strReportId;
            // Finds the wizard and the search grid's hidden fields through the master page's
            // content placeholder, then opens the PDF report page in a new browser window.
            ContentPlaceHolder cnt = (ContentPlaceHolder)Page.Master.FindControl("ContentPlaceHolder1");
            Wizard wzMain = (Wizard)cnt.FindControl("wzMain");
            UserControl ucSearchGrid = (UserControl)wzMain.FindControl("ucSearchGrid");
            HiddenField hdnTotalRecords = (HiddenField)ucSearchGrid.FindControl("hdnTotalRecords");
            HiddenField hdnDeleteRecordIds = (HiddenField)ucSearchGrid.FindControl("hdnDeleteRecordIds");
            TextBox txtSearch = (TextBox)ucSearchGrid.FindControl("txtSearch");

            // On the search step, the report uses the ids held in the search grid's
            // hdnDeleteRecordIds. On any other step it uses the current record key.
            if (wzMain.ActiveStepIndex == 0)
            {
                strReportId = hdnDeleteRecordIds.Value;
            }
            else
            {
                strReportId = hdnRecordId.Value;
            }

            // Page size, search text and selected ids are each passed through
            // clsCryptography.Encrypt and then URL-encoded, so the encrypted text survives as
            // query-string values. The script block is registered under the key "windowKey".
            ScriptManager.RegisterClientScriptBlock(this.Page, this.Page.GetType(), "windowKey", "window.open('ICDAS_3_0/App_Reports/DepartmentPdfReport.aspx?PageSize=" + Server.UrlEncode(clsCryptography.Encrypt(hdnTotalRecords.Value))
            + "&Searchtext=" + Server.UrlEncode(clsCryptography.Encrypt(txtSearch.Text.Trim())) + "&SelectedRecord=" + Server.UrlEncode(clsCryptography.Encrypt(strReportId)) + "');", true);
        }

        /// <summary>
        /// Moves to the first id in the navigation list. Without a list, for example before any
        /// grid row was opened, it does nothing.
        /// </summary>
        void Tool_BarFirst(object sender, User_Controls.ucToolBar.ToolBarFirstArg e)
        {
            if (hdnRecordIds.Value == string.Empty)
                return;

            hdnRowIndex.Value = "0";
            // The stored index picks an id from the comma-split list; for "11,12,13" and index 0
            // the record key is "11".
            DisplayOperation(hdnRecordIds.Value.ToString().Split(new char[] { ',' })[Convert.ToInt64(hdnRowIndex.Value)]);
        }

        /// <summary>
        /// Shows the id at the index already stored in hdnRowIndex; this handler does not change
        /// the index itself.
        /// </summary>
        void Tool_BarPrevious(object sender, User_Controls.ucToolBar.ToolBarPreviousArg e)
        {
            if (hdnRecordIds.Value == string.Empty)
                return;

            DisplayOperation(hdnRecordIds.Value.ToString().Split(new char[] { ',' })[Convert.ToInt64(hdnRowIndex.Value)]);
        }

        /// <summary>
        /// Like Previous, it reads the current hdnRowIndex unchanged and redisplays that entry of
        /// the id list.
        /// </summary>
        void Tool_BarNext(object sender, User_Controls.ucToolBar.ToolBarNextArg e)
        {
            if (hdnRecordIds.Value == string.Empty)
                return;

            DisplayOperation(hdnRecordIds.Value.ToString().Split(new char[] { ',' })[Convert.ToInt64(hdnRowIndex.Value)]);
        }

        void Tool_BarLast(object sender, User_Controls.ucToolBar.ToolBarLastArg e)
        {
            if (hdnRecordIds.Value == string.Empty)
                return;

            //As rows will be starting from 0 subtract total rows by 1
            hdnRowIndex.Value = (hdnRecordIds.Value.Split(new char[] { ',' }).Length - 1).ToString();
            // For "11,12,13" the index becomes 2 and record "13" is shown.
            DisplayOperation(hdnRecordIds.Value.ToString().Split(new char[] { ',' })[Convert.ToInt64(hdnRowIndex.Value)]);
        }
        /// <summary>
        /// Fires after any step change. It refreshes the step links and the toolbar and, when
        /// hdnNavigation is "1" on step 1, binds the alarm grid once and resets the flag to "0".
        /// </summary>
        protected void wzMain_ActiveStepChanged(object sender, EventArgs e)
        {
            SetStepHighlight();
            ucToolBar.SetToolBarButtons();
            if (wzMain.ActiveStepIndex == 1 && hdnNavigation.Value == "1")
            {
                BindGridgrdAlarmEvent(hdnRecordId.Value);
                hdnNavigation.Value = "0";
            }
        }
        void Tool_BarAdd(object sender, User_Controls.ucToolBar.ToolBarAddArg e)
        {
            // Sets the defaults for a new department: no group, no archive month, first time
            // entries, e-mail and SMS off, and a 10 for each delay.
            txtDepartmentName.Focus();
            // These defaults are exactly the values SaveData rejects: group index 0 and archive
            // month "0". The user must choose both before a save can succeed.
            ddlCommGroup.SelectDropDown("0");
            ddlArchiveMonth.SelectedValue = "0";
            ddlEmailHours.SelectedIndex = 0;
            ddlEmailMins.SelectedIndex = 0;
            txtEmailAlertDelay.Text = "10";
            txtSMSAlertDelay.Text = "10";
            optEmailStatus.SelectedValue = "1";
            optSMSSystem.SelectedValue = "1";

            // The radio handlers read only the lists' current selection, so calling them directly
            // with null arguments sets the panels' enabled state to match the defaults without a
            // postback event.
            optEmailStatus_SelectedIndexChanged(null, null);
            optSMSSystem_SelectedIndexChanged(null, null);
        }
        /// <summary>
        /// All validation and the choice between the form save and the alarm-event update happen
        /// inside SaveData, based on the active step.
        /// </summary>
        protected void Tool_BarSave(object sender, User_Controls.ucToolBar.ToolBarSaveArg e)
        {
            //Saving/updating in Sql server database
                SaveData(e.action.ToString());

        }
        protected void Tool_BarSaveAs(object sender, User_Controls.ucToolBar.ToolBarSaveAsArg e)
        {
            //Saving/updating in Sql server database
            hdnRecordId.Value = "0";

            SaveData(e.action.ToString());

        }
        /// <summary>
        /// Refreshes the page after a toolbar delete event, according to the step that is showing.
        /// </summary>
        void Tool_BarDelete(object sender, User_Controls.ucToolBar.ToolBarDeleteArgs e)
        {
            // On the search step the grid is rebound at its stored page; page 1 is used when the
            // grid has no hdnPageIndex field.
            if (wzMain.ActiveStepIndex == 0)
            {
                HiddenField hdnPageIndex = (HiddenField)ucSearchGrid.FindControl("hdnPageIndex");
                if (hdnPageIndex != null)
                    ucSearchGrid.BindGrid(Convert.ToInt32(hdnPageIndex.Value));
                else
                    ucSearchGrid.BindGrid(1);
            }
            else
            {
                // On a detail step the record at the current navigation index is redisplayed.
                // Without a navigation list, the page's controls are cleared through the helper.
                if (hdnRecordIds.Value != string.Empty)
                    DisplayOperation(hdnRecordIds.Value.ToString().Split(new char[] { ',' })[Convert.ToInt64(hdnRowIndex.Value)]);
                else
                {
                    objGeneralFunction.ClearControl(Page);
                }
            }
        }


        /// <summary>
        /// Validates and saves according to the active step. Step 1 saves the department form, and
        /// step 2 updates the checked alarm-event rows; other steps do nothing beyond the first
        /// checks.
        /// </summary>
        private void SaveData(string Action)
        {
            #region [Dropdown validation]

            // Index 0 of the group list is treated as "nothing chosen". If the inner list is not
            // found, group id "0" is sent without this check.
            DropDownList ddl = (DropDownList)ddlCommGroup.FindControl("ddl");
            string strGroupId = "0";
            if (ddl != null)
            {
                if (ddl.SelectedIndex == 0)
                {
                    objGeneralFunction.BootBoxAlert("PLEASE SELECT  COMM. GROUP", this.Page);
                    return;
                }
                else
                {
                    strGroupId = ddl.SelectedValue;
                    hdnGroupName.Value = ddl.SelectedItem.Text;
                }

             }
             #endregion

             #region [Archive Validation]
            // An archive month of "0" counts as not chosen and stops the save on any step.
            if(ddlArchiveMonth.SelectedValue == "0")
             {
                 objGeneralFunction.BootBoxAlert("PLEASE SELECT ACHIVE MONTH", this.Page);
                 return;
             }
             #endregion

            
                // An empty record key is sent as "0".
                if(hdnRecordId.Value == string.Empty)
                hdnRecordId.Value = "0";

                if (wzMain.ActiveStepIndex == 1)
                {
                    List<SqlParameter> sqlList = new List<SqlParameter>();
                    
                    // Under Mono a radio list in a hidden panel (e-mail/SMS off system-wide) loses its choice on postback: keep it off.
                    if (optEmailStatus.SelectedIndex < 0) optEmailStatus.SelectedValue = "1";
                    if (optSMSSystem.SelectedIndex < 0) optSMSSystem.SelectedValue = "1";
                    // The e-mail time is checked only when the first e-mail option (index 0) is
                    // selected. A drop-down value of "-1" counts as not chosen.
                    if(optEmailStatus.SelectedIndex==0)
                    {
                       
                        if(ddlEmailHours.SelectedValue=="-1")
                        {
                            objGeneralFunction.BootBoxAlert("PLEASE SELECT  EMAIL TIME HOURS", this.Page);
                            ddlEmailHours.Focus();
                            return;
                        }
                        if (ddlEmailMins.SelectedValue == "-1")
                        {
                            objGeneralFunction.BootBoxAlert("PLEASE SELECT  EMAIL TIME MINS", this.Page);
                            ddlEmailMins.Focus();
                            return;
                        }
                        // Builds today's date as year/month/day without zero padding, then the
                        // chosen hour and minute. Hours "14" and minutes "05" end in " 14:05". The
                        // result is sent as text in @EmailTime.
                        hdnEmailTime.Value = DateTime.Now.Year.ToString() + "/" + DateTime.Now.Month.ToString() + "/" + DateTime.Now.Day.ToString() + " " + ddlEmailHours.SelectedItem.Value + ":" + ddlEmailMins.SelectedItem.Value;
                    }
                    else
                    {
                        // With the e-mail option not at index 0, the time is stored as midnight of
                        // the current day.
                        hdnEmailTime.Value = DateTime.Now.Year.ToString() + "/" + DateTime.Now.Month.ToString() + "/" + DateTime.Now.Day.ToString() + " " + "00:00";
                    }
                    
                    

                    #region Email
                    // Non-empty boxes are joined with commas in box order. If box 1 is empty and
                    // box 2 holds "b", the result is ",b", since the comma is added whenever the
                    // value so far is not replaced.
                    hdnEmailAddress.Value = string.Empty;
                    if (txtAlertEmailAddress1.Text != string.Empty)
                        hdnEmailAddress.Value = txtAlertEmailAddress1.Text;
                    if (txtAlertEmailAddress2.Text != string.Empty)
                        hdnEmailAddress.Value = hdnEmailAddress.Value + "," + txtAlertEmailAddress2.Text;
                    if (txtAlertEmailAddress3.Text != string.Empty)
                        hdnEmailAddress.Value = hdnEmailAddress.Value + "," + txtAlertEmailAddress3.Text;
                    if (txtAlertEmailAddress4.Text != string.Empty)
                        hdnEmailAddress.Value = hdnEmailAddress.Value + "," + txtAlertEmailAddress4.Text;
                    if (txtAlertEmailAddress5.Text != string.Empty)
                        hdnEmailAddress.Value = hdnEmailAddress.Value + "," + txtAlertEmailAddress5.Text;
                    #endregion
                    #region SMS
                    // Mobile numbers and user names are joined the same way as the e-mail list.
                    // DisplayOperation later splits them back into the five boxes by position.
                    hdnSMSAddress.Value = string.Empty;
                    if (txtMobileNo1.Text != string.Empty)
                        hdnSMSAddress.Value = txtMobileNo1.Text;
                    if (txtMobileNo2.Text != string.Empty)
                        hdnSMSAddress.Value = hdnSMSAddress.Value +"," +txtMobileNo2.Text;
                    if (txtMobileNo3.Text != string.Empty)
                        hdnSMSAddress.Value = hdnSMSAddress.Value +"," + txtMobileNo3.Text;
                    if (txtMobileNo4.Text != string.Empty)
                        hdnSMSAddress.Value = hdnSMSAddress.Value + "," + txtMobileNo4.Text;
                    if (txtMobileNo5.Text != string.Empty)
                        hdnSMSAddress.Value = hdnSMSAddress.Value + "," + txtMobileNo5.Text;

                    hdnMobileUserName.Value = string.Empty;
                    if (txtMobileUserName1.Text != string.Empty)
                        hdnMobileUserName.Value = txtMobileUserName1.Text;
                    if (txtMobileUserName2.Text != string.Empty)
                        hdnMobileUserName.Value = hdnMobileUserName.Value +"," +txtMobileUserName2.Text;
                    if (txtMobileUserName3.Text != string.Empty)
                        hdnMobileUserName.Value = hdnMobileUserName.Value +"," + txtMobileUserName3.Text;
                    if (txtMobileUserName4.Text != string.Empty)
                        hdnMobileUserName.Value = hdnMobileUserName.Value + "," + txtMobileUserName4.Text;
                    if (txtMobileUserName5.Text != string.Empty)
                        hdnMobileUserName.Value = hdnMobileUserName.Value + "," + txtMobileUserName5.Text;

                    // The supervisor pair is stored as "first,second" only when box 1 has text.
                    // With box 1 empty, an empty string is stored even if box 2 is filled.
                    hdnSuperVisorEmailAddress.Value = string.Empty;
                    if (txtSupervisorEmailAdd1.Text != string.Empty)
                    {
                        hdnSuperVisorEmailAddress.Value = txtSupervisorEmailAdd1.Text + "," + txtSupervisorEmailAdd2.Text;
                    }
                    else
                    {
                        hdnSuperVisorEmailAddress.Value = txtSupervisorEmailAdd1.Text;
                    }

                    // Empty delays are sent as 0. Non-numeric text is passed on unchanged as a
                    // SmallInt value.
                    if (txtEmailAlertDelay.Text.Trim() == "")
                    {
                        txtEmailAlertDelay.Text = "0";
                    }
                    if (txtSMSAlertDelay.Text.Trim() == "")
                    {
                        txtSMSAlertDelay.Text = "0";
                    }

                    #endregion

                    // The record key decides which department row the procedure works on; "0"
                    // comes from a new entry or from Save As.
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@hdnRecordKeyId", hdnRecordId.Value, SqlDbType.BigInt, 0, ParameterDirection.Input));
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                    // The company level is fixed at 3 here, while loading uses the route's
                    // CompanyLevel value.
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@CompanyLevel", 3, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@GroupId", strGroupId, SqlDbType.BigInt, 0, ParameterDirection.Input));
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@CompanyName", txtDepartmentName.Text.Trim().ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@HeaderNote", txtHeaderNote.Text.Trim().ToString(), SqlDbType.NVarChar, 250, ParameterDirection.Input));
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@FooterNote", txtFooterNote.Text.Trim().ToString(), SqlDbType.NVarChar, 250, ParameterDirection.Input));
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@AchiveMonth", ddlArchiveMonth.SelectedValue, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                    #region Email
                    // The radio list's Text is its selected value, so the stored status is the
                    // same "1"/"0" that DisplayOperation reads back.
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@EmailStatus", optEmailStatus.Text.Trim().ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@EmailAlertDelay", txtEmailAlertDelay.Text.Trim().ToString(), SqlDbType.SmallInt, 0, ParameterDirection.Input));
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@AlertEmailAddress", hdnEmailAddress.Value, SqlDbType.NVarChar, 1000, ParameterDirection.Input));
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@EmailTime",  hdnEmailTime.Value, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@SupervisorEmailAdd", hdnSuperVisorEmailAddress.Value, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    #endregion
                    #region SMS
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@SMSStatus", optSMSSystem.Text.Trim().ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@SMSAlertDelay", txtSMSAlertDelay.Text.Trim().ToString(), SqlDbType.SmallInt, 0, ParameterDirection.Input));
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@MobileUserName", hdnMobileUserName.Value, SqlDbType.NVarChar, 1000, ParameterDirection.Input));
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@MobileNo", hdnSMSAddress.Value, SqlDbType.NVarChar, 100, ParameterDirection.Input));                     
                    #endregion
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@LoginName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    // The two output parameters come back through ExecuteSP as the message and the
                    // new or updated record id.
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
                    sqlList.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));
                    CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
                    string strErrorMessage = string.Empty;
                    long lngReturnId = 0;
                    // The procedure's message is shown whatever the outcome; a positive returned
                    // id is taken as success.
                    objCALVIVIO_DataLayer.ExecuteSP("Department_Manage", sqlList.ToArray(), out strErrorMessage, out lngReturnId);
                    objGeneralFunction.BootBoxAlert(strErrorMessage, this.Page);
                    // The returned id becomes the current record key, so the alarm-event step and
                    // later saves use it.
                    hdnRecordId.Value =  lngReturnId.ToString();
                    // On success the alarm grid is bound for the returned id, the read-only name
                    // and group fields are copied, and the wizard moves to step 2.
                    if (lngReturnId > 0)
                    {
                        if (lngReturnId == 0)
                        {
                            objGeneralFunction.BootBoxAlert(strErrorMessage, this.Page);
                            return;
                        }
                        else
                        {
                            BindGridgrdAlarmEvent(lngReturnId.ToString());
                            txtName1.Text = txtDepartmentName.Text.Trim().ToString();
                            txtCommGroup1.Text = hdnGroupName.Value;
                            wzMain.ActiveStepIndex = 2;
                        }
                    }
                    else
                        objGeneralFunction.BootBoxAlert(strErrorMessage, this.Page);
                }
                else if (wzMain.ActiveStepIndex == 2)
                {
                    // Rows are counted first so that nothing is sent to the database when no
                    // checkbox is ticked.
                    long dCount = 0;
                    bool blnUserAudit = false;
                    for (int i = 0; i < grdAlarmEvent.Rows.Count; i++)
                    {
                        CheckBox chkAlarmEventId = (CheckBox)grdAlarmEvent.Rows[i].FindControl("chkAlarmEventId");
                        if (chkAlarmEventId.Checked)
                        {
                            dCount = dCount + 1;
                        }

                    }
                    if (dCount == 0)
                    {
                        objGeneralFunction.BootBoxAlert("PLEASE SELECT RECORD", this.Page);
                        return;
                    }
                    // Each checked row is updated in its own call. A failure in one row is
                    // swallowed by the empty catch, and the loop goes on with the next row.
                    int grIndex = grdAlarmEvent.Rows.Count - 1;
                    for (int i = 0; i <= grIndex; i++)
                    {
                        CheckBox chkAlarmEventId = (CheckBox)grdAlarmEvent.Rows[i].FindControl("chkAlarmEventId");
                        if (chkAlarmEventId.Checked)
                        {
                            try
                            {
                                #region On edit -----------------AlarmEvent---------------------------------
                                List<SqlParameter> sqlList = new List<SqlParameter>();
                                CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();

                                string strErrorMessage = string.Empty;
                                int lngReturnId = 0;

                              
                                  // The alarm type comes from the row's drop-down and is sent as
                                  // text of at most 2 characters.
                                  DropDownList AlarmType = (DropDownList)grdAlarmEvent.Rows[i].FindControl("AlarmType");
                                  string AType = AlarmType.SelectedItem.Value;
                               

                                // The event id, company id and lookup id are read as the text of
                                // grid cells 0 to 2, so the grid's column order must keep these
                                // three first.
                                sqlList.Add(objGeneralFunction.GetSqlParameter("@AlarmEventId", grdAlarmEvent.Rows[i].Cells[0].Text, SqlDbType.BigInt, 0, ParameterDirection.Input));
                                sqlList.Add(objGeneralFunction.GetSqlParameter("@CompanyId", grdAlarmEvent.Rows[i].Cells[1].Text, SqlDbType.BigInt, 0, ParameterDirection.Input));
                                sqlList.Add(objGeneralFunction.GetSqlParameter("@AlarmCodeLookUpId", grdAlarmEvent.Rows[i].Cells[2].Text, SqlDbType.BigInt, 0, ParameterDirection.Input));
                                sqlList.Add(objGeneralFunction.GetSqlParameter("@AlarmType", AType, SqlDbType.NVarChar, 2, ParameterDirection.Input));
                                sqlList.Add(objGeneralFunction.GetSqlParameter("@UserName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                                sqlList.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
                                sqlList.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));
                                objCALVIVIO_DataLayer.ExecuteSP("App_Company_AlarmEvent_Update", sqlList.ToArray(), out strErrorMessage, out lngReturnId);
                                #endregion
                                objGeneralFunction.BootBoxAlert(strErrorMessage, this.Page);


                                // The audit entry is written at most once per save, after the
                                // first row whose update returns a positive id.
                                if (lngReturnId > 0 && !blnUserAudit)
                                {
                                    blnUserAudit = true;
                                    UserAuditTrail();
                                }
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                }
        }
        /// <summary>
        /// Records the data update in the user audit trail.
        /// </summary>
        protected void UserAuditTrail()
        {
            // Writes one audit-trail row for the current branch and login, using the department
            // name held in txtName1.
            try
            {
                List<SqlParameter> listSqlParameter = new List<SqlParameter>();
                CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
                listSqlParameter.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                listSqlParameter.Add(objGeneralFunction.GetSqlParameter("@txtUserName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                listSqlParameter.Add(objGeneralFunction.GetSqlParameter("@Name", txtName1.Text, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                // The audit code is passed as the fixed text "DATU" with an empty table name.
                listSqlParameter.Add(objGeneralFunction.GetSqlParameter("@AuditTrail", "DATU", SqlDbType.NVarChar, 500, ParameterDirection.Input));
                listSqlParameter.Add(objGeneralFunction.GetSqlParameter("@TableName", string.Empty, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                objCALVIVIO_DataLayer.ExecuteSP("App_UserMaster_AuditTrail", listSqlParameter.ToArray());
            }
            catch (Exception ex)
            {
                objGeneralFunction.BootBoxAlert(ex.Message.ToString(), Page);
            }
        }

        /// <summary>
        /// Checks, when SMS value "0" is selected, that each non-empty mobile number starts with
        /// '+'. It stops at the first failing box, so only one alert is shown.
        /// </summary>
        private void ValidateMobileNumers()
        {
            if (optSMSSystem.SelectedValue == "0")
            {
                if (txtMobileNo1.Text != string.Empty)
                {
                    // Only the first character is checked: "+4412345" passes, while "004412345"
                    // fails with the message for that box.
                    if (txtMobileNo1.Text[0].ToString() != "+")
                    {

                        objGeneralFunction.BootBoxAlert("MOBILE NO.1 IS INCORRECT!!", Page);
                        return ;
                    }
                }
                if (txtMobileNo2.Text != string.Empty)
                {
                    if (txtMobileNo2.Text[0].ToString() != "+")
                    {

                        objGeneralFunction.BootBoxAlert("MOBILE NO.2 IS INCORRECT!!", Page);
                        return ;
                    }
                }
                if (txtMobileNo3.Text != string.Empty)
                {
                    if (txtMobileNo3.Text[0].ToString() != "+")
                    {

                        objGeneralFunction.BootBoxAlert("MOBILE NO.3 IS INCORRECT!!", Page);
                        return;
                    }
                }
                if (txtMobileNo4.Text != string.Empty)
                {
                    if (txtMobileNo4.Text[0].ToString() != "+")
                    {

                        objGeneralFunction.BootBoxAlert("MOBILE NO.4 IS INCORRECT!!", Page);
                        return;
                    }
                }
                if (txtMobileNo5.Text != string.Empty)
                {
                    if (txtMobileNo5.Text[0].ToString() != "+")
                    {
                        objGeneralFunction.BootBoxAlert("MOBILE NO.5 IS INCORRECT!!", Page);
                        return;
                    }
                }
            }
        }


        /// <summary>
        /// The first radio item (index 0) enables the e-mail panel, and any other choice or no
        /// choice disables it. Tool_BarAdd also calls this directly.
        /// </summary>
        protected void optEmailStatus_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (optEmailStatus.SelectedIndex == 0)
            {
                PnlEmail.Enabled = true;
            }
            else
            {
                PnlEmail.Enabled = false;
            }
        }

        /// <summary>
        /// Same rule for SMS: only index 0 enables the SMS panel.
        /// </summary>
        protected void optSMSSystem_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (optSMSSystem.SelectedIndex == 0)
            {
                PnlSMS.Enabled = true;
            }
            else
            {
                PnlSMS.Enabled = false;
            }
        }

        private void SelectedIndexChanged(object sender, ucDropDown.DropDownChangeArgs e)
        {
        }

        /// <summary>
        /// Steps back one wizard step; reaching the details step turns the record navigation
        /// buttons off.
        /// </summary>
        protected void btnStepPrevious_Click(object sender, EventArgs e)
        {

            wzMain.ActiveStepIndex = wzMain.ActiveStepIndex - 1;
            if (wzMain.ActiveStepIndex == 1)
            {
                ucToolBar.SetNavigationButton(false);
            }

        }
        /// <summary>
        /// Steps forward one wizard step. Reaching step 2 also binds the alarm grid for the current
        /// record key.
        /// </summary>
        protected void btnStepNext_Click(object sender, EventArgs e)
        {
            wzMain.ActiveStepIndex = wzMain.ActiveStepIndex + 1;
            if (wzMain.ActiveStepIndex == 2)
            {

                ucToolBar.SetNavigationButton(false);
                BindGridgrdAlarmEvent(hdnRecordId.Value);
            }

        }


        #endregion
        /// <summary>
        /// Fills the alarm-event grid for one company record and stores that company's id in
        /// hdnEditRecordId.
        /// </summary>
        protected void BindGridgrdAlarmEvent(string strRecordId)
        {
            #region Popualte Alarm Event
            CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
            List<SqlParameter> arrList = new List<SqlParameter>();
            // The record key is sent as NVarChar of length 10, unlike the BigInt used in
            // DisplayOperation.
            arrList.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", strRecordId, SqlDbType.NVarChar, 10, ParameterDirection.Input));
            DataSet rsSearchData = new DataSet();
            rsSearchData = objCALVIVIO_DataLayer.GetDataSet("App_Company_AlarmEvent_List", arrList.ToArray(), "");
            // A null DataSet from the data layer stops the bind with an alert, and the grid keeps
            // its old rows.
            if (rsSearchData == null)
            {
                objGeneralFunction.BootBoxAlert("ERROR EXECUTING SEARCH RECORDS. PLEASE CONTACT ADMINISTRATOR", Page);
                return;
            }
            // The company id is taken from the first returned row.
            hdnEditRecordId.Value = rsSearchData.Tables[0].Rows[0]["CompanyId"].ToString();
            grdAlarmEvent.DataSource = rsSearchData.Tables[0];
            grdAlarmEvent.DataBind();
            objCALVIVIO_DataLayer = null;
            rsSearchData.Dispose();
            #endregion
        }
        /// <summary>
        /// Reads the application setup row for key 0 into two hidden fields; Page_Load checks them
        /// to hide the e-mail and SMS sections.
        /// </summary>
        protected void EmailSMSStatus()
        {
            List<SqlParameter> sqlList = new List<SqlParameter>();
            sqlList.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", 0, SqlDbType.BigInt, 0, ParameterDirection.Input));

            CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
            SqlDataReader objSqlDataReader = objCALVIVIO_DataLayer.GetDataReader("App_ApplicationSetup_List", sqlList.ToArray());

            if (objSqlDataReader.HasRows)
            {
                // If several setup rows come back, the values from the last row remain in the
                // hidden fields.
                while (objSqlDataReader.Read())
                {

                    // The e-mail system flag comes from the EmailSystem column. The hidden field
                    // keeps it for later use on this request and across postbacks.
                    hdnApplicationSetupEmailSystem.Value = objSqlDataReader["EmailSystem"].ToString();
                    //SMS alert option - 1 ON OR 2 OFF
                    hdnApplicationSetupSMSSystem.Value = objSqlDataReader["SMSOption"].ToString();
                }
            }
            objSqlDataReader.Close();

            
        }
    }
}
