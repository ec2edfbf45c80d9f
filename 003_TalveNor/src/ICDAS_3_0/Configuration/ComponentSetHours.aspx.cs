/*
 * Runs a web form that lets a user set the running hours of an equipment item's components. The
 * search grid or the toolbar's Edit button picks an equipment record, which moves the wizard to
 * its second step. That step loads the record's details and fills grdComRun with its component
 * rows. Ticking rows keeps a comma-separated id list in txtRunningHoursIds and makes the password
 * and comment fields required. Save checks the route's access flag and that at least one row is
 * ticked, then re-checks the user's password before sending one update per ticked row.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Web.Security;
using System.Net.Sockets;

namespace TalveNor.ICDAS_3_0.Configuration
{
    public class ComponentSetHours : System.Web.UI.Page
    {
        protected UpdateProgress UpdateProgress1;
        protected UpdatePanel upnlwzComponenetSetHours;
        protected HiddenField hdnRecordId;
        protected HiddenField hdnRecordIds;
        protected HiddenField hdnRowIndex;
        protected HiddenField hdnEquipmentId;
        protected HiddenField hdnBiometricIPAddress;
        protected HiddenField hdnUpdatedUsers;
        protected HiddenField hdnUpdatedCardNo;
        protected HiddenField hdnBranchId;
        protected HiddenField hdnOldSelectedUsers;
        protected HiddenField hdncomments;
        protected Label lblFormTitle;
        protected HtmlAnchor aStep1;
        protected HtmlAnchor aStep2;
        protected TalveNor.User_Controls.ucToolBar ucToolBar;
        protected Wizard wzMain;
        protected WizardStep Step0;
        protected HtmlGenericControl dvControl;
        protected TalveNor.User_Controls.ucSearchGrid ucSearchGrid;
        protected WizardStep Step1;
        protected TextBox txtEquipmentName;
        protected TextBox txtEquipmentId;
        protected TextBox txtLoginInterval;
        protected TextBox txtEquipmentType;
        protected HtmlTable tblHeader0;
        protected HtmlGenericControl dvScroll;
        protected GridView grdComRun;
        protected TextBox txtRunningHoursIds;
        protected TextBox txtUsername;
        protected TextBox txtPassword;
        protected HtmlTextArea txtComments;

        /// <summary>
        /// Shared helper for alerts, SQL parameters and the form title; each handler below uses it
        /// rather than making its own.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();
        CALVIVIO_DataLayer dtLayer = new CALVIVIO_DataLayer();
        DataTable dtPLC = new DataTable();
        DataTable dtBio  = new DataTable();

        #region Page Events
        /// <summary>
        /// Handlers are attached on every request, postbacks included, because event wiring is not
        /// kept between requests; without this, toolbar and grid events raised on a postback would
        /// find no handler.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {

            // Create events for toolbar
            ucSearchGrid.GridDoubleClick += new EventHandler<TalveNor.User_Controls.ucSearchGrid.GridDoubleClickArgs>(Grid_DoubleClick);
            ucToolBar.ToolBarEdit += new EventHandler<TalveNor.User_Controls.ucToolBar.ToolBarEditArg>(Tool_BarEdit);
            ucToolBar.ToolBarSave += new EventHandler<TalveNor.User_Controls.ucToolBar.ToolBarSaveArg>(Tool_BarSave);
            ucToolBar.ToolBarPrint += new EventHandler<TalveNor.User_Controls.ucToolBar.ToolBarPrintArg>(Tool_BarPrint);

            ContentPlaceHolder cph = (ContentPlaceHolder)this.Page.Master.FindControl("ContentPlaceHolder1");

            System.Web.UI.UserControl uCtlToolBar = (System.Web.UI.UserControl)cph.FindControl("ucToolBar");

            CALVIVIO_DataLayer objDb = new CALVIVIO_DataLayer();
            // Runs on every load, before the first-visit setup, so it also runs on each postback.
            objDb.ClearSessionDB();

            if (!IsPostBack)
            {
                lblFormTitle.Text = objGeneralFunction.GetFormTitle();
                ucToolBar.SetToolBarButtons();
            }

            // Overwrites the user name box from the session on each load, so the name checked by
            // CheckUserPassword is always the session's login. If the session has no "LoginName"
            // entry, this throws a NullReferenceException.
            txtUsername.Text = Session["LoginName"].ToString();
        }




        /// <summary>
        /// Marks the wizard's step links so that only the active step has the "selected" class;
        /// each other step gets "disabled".
        /// </summary>
        protected void SetStepHighlight()
        {
            try
            {

                for (int x = 0; x < wzMain.WizardSteps.Count; x++)
                {

                    // The links are found by name, aStep1 to aStepN, from the step position plus
                    // one. This local variable hides the field of the same name.
                    HtmlAnchor aStep1 = (HtmlAnchor)Master.FindControl("ContentPlaceHolder1").FindControl("aStep" + (x + 1).ToString());

                    if (wzMain.ActiveStepIndex == x)
                        aStep1.Attributes.Add("class", "selected");
                    else
                        aStep1.Attributes.Add("class", "disabled");
                    }
                }
            catch (Exception ex)
            {

                // Errors are reported under the wizard event's name, because this method is called
                // from wzMain_ActiveStepChanged.
                objGeneralFunction.GenerateError(this.Page, "wzMain_ActiveStepChanged", ex.Message);
            }
        }

        #endregion

        #region ToolBar Events

        /// <summary>Print opens the equipment list of the search grid (its count, search text and ticked rows) as a PDF.</summary>
        private void Tool_BarPrint(object sender, TalveNor.User_Controls.ucToolBar.ToolBarPrintArg e)
        {
            // All three values come from controls inside the search grid and are encrypted and
            // URL-encoded before they go into the report's query string.
            string strTotalRecords = ((HiddenField)ucSearchGrid.FindControl("hdnTotalRecords")).Value;
            string strSearchText = ((TextBox)ucSearchGrid.FindControl("txtSearch")).Text.Trim();
            string strRecordIds = ((HiddenField)ucSearchGrid.FindControl("hdnDeleteRecordIds")).Value;
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "windowKey", "window.open('ICDAS_3_0/App_Reports/EquipConfigPdfReport.aspx?PageSize=" + Server.UrlEncode(clsCryptography.Encrypt(strTotalRecords)) + "&Searchtext=" + Server.UrlEncode(clsCryptography.Encrypt(strSearchText)) + "&SelectedRecord=" + Server.UrlEncode(clsCryptography.Encrypt(strRecordIds)) + "');", true);
        }

        /// <summary>
        /// Save checks access first, then whether any row is ticked, and only then calls
        /// UpdateSetRunHours, which checks the password.
        /// </summary>
        private void Tool_BarSave(object sender, TalveNor.User_Controls.ucToolBar.ToolBarSaveArg e)
        {

            // Takes the single character at index 3 of the route's "Access" value; for example
            // "1110" gives "0" and the save is refused. A value shorter than four characters makes
            // Substring throw.
            string strUrlAuth = this.Page.RouteData.Values["Access"].ToString().Substring(3, 1);
            if (strUrlAuth == "0")
            {
                objGeneralFunction.BootBoxAlert("ACCESS DENINED", this.Page);
            }
            else
            {

                long validate = 0;

                // Counts ticked rows from the grid's own check boxes, not from txtRunningHoursIds,
                // so the count matches what UpdateSetRunHours will send.
                for (int i = 0; i < grdComRun.Rows.Count; i++)
                {    
                    CheckBox chkOption = (CheckBox)grdComRun.Rows[i].FindControl("chkEquipmentComponentRunningHoursId");
                    if (chkOption.Checked)
                    {
                        validate = validate + 1;

                    }
                }


              if (validate==0)
            {
                objGeneralFunction.BootBoxAlert("PLEASE SELECT ATLEAST ONE RECORD FROM GRID", this.Page);
            }
            else
                UpdateSetRunHours();
            }


     
        }

        #endregion


        #region Events

        /// <summary>
        /// The second cell of the double-clicked row is passed as the record key to load.
        /// </summary>
        private void Grid_DoubleClick(object sender, TalveNor.User_Controls.ucSearchGrid.GridDoubleClickArgs e)
        {
 
            txtEquipmentName.Focus();
            // The active step must be set before DisplayOperation runs, because DisplayOperation
            // only hides the navigation buttons when step 1 is active.
            hdnRecordIds.Value = e.RecordIds;
            hdnRowIndex.Value = e.RowIndex.ToString();
            wzMain.ActiveStepIndex = 1;
            DisplayOperation(e.grRow.Cells[1].Text);
        }

        /// <summary>
        /// Edit loads the record id passed by the toolbar and records row index 0. Any exception
        /// raised while loading is caught and ignored, so the user sees no error.
        /// </summary>
        private void Tool_BarEdit(object sender, TalveNor.User_Controls.ucToolBar.ToolBarEditArg e)
        {

            try
            {
                 txtEquipmentName.Focus();
                hdnRecordIds.Value = e.RecordId;
                hdnRowIndex.Value = "0";
                wzMain.ActiveStepIndex = 1;

                DisplayOperation(e.RecordId);
            }
            catch { }

            
        }


        #endregion

        #region Display
        /// <summary>
        /// Loads one equipment record into the second wizard step and then rebinds the component
        /// grid for it. If the procedure returns no rows, it shows an alert and leaves the fields
        /// as they were.
        /// </summary>
        private void DisplayOperation(string strRecordId)
        {


            if (wzMain.ActiveStepIndex == 1)
            {
                ucToolBar.SetNavigationButton(false);
            }


            List<SqlParameter> lstDbSqlParameter = new List<SqlParameter>();
            // The record id is sent as BigInt, so a key that is not numeric fails when the
            // procedure is called.
            lstDbSqlParameter.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", strRecordId, System.Data.SqlDbType.BigInt, 0, System.Data.ParameterDirection.Input));

            CALVIVIO_DataLayer objDb = new CALVIVIO_DataLayer();
            SqlDataReader dr = objDb.GetDataReader(@"EquipmentMaster_List", lstDbSqlParameter.ToArray());

            if (dr.HasRows)
            {
                // The code inside the loop runs once for each returned row, so the last row's
                // values are the ones left in the fields.
                while (dr.Read())
                {
                    hdnRecordId.Value = dr["EquipmentMasterId"].ToString();
                    txtEquipmentName.Text = dr["EquipmentName"].ToString();
                    hdnEquipmentId.Value = dr["EquipmentId"].ToString();
                    txtEquipmentType.Text = dr["EquipmentType"].ToString();
                    hdnBiometricIPAddress.Value= dr["BiometricIPAddress"].ToString();
                    txtLoginInterval.Text = dr["EquipmnetLogRate"].ToString();
                    hdnBranchId.Value = dr["BranchId"].ToString();
                    // The EquipmentId column fills both the hidden field and the visible text box.
                    txtEquipmentId.Text = dr["EquipmentId"].ToString();
                    // The grid is bound with the id that was passed in, not with the
                    // EquipmentMasterId just read.
                    BindGridComRun(strRecordId);
                    // Rebinding the grid clears every tick, so the required attributes are removed
                    // to match the empty selection.
                    UpdatePasswordCommentValidation(false);
                }
            }
            else {

                objGeneralFunction.BootBoxAlert("NO RECORDS TO BE DISPLAYED", this.Page);
            }
            // The reader is closed on both branches. Nothing closes it if an exception is thrown
            // before this line.
            dr.Close();

            objDb = null;


        }

        #endregion


        #region Wizard Events
        protected void wzMain_ActiveStepChanged(object sender, EventArgs e)
        {
            // Step styling and toolbar buttons are refreshed together on each step change.
            SetStepHighlight();
            ucToolBar.SetToolBarButtons();
        }
        #endregion

              #region Functions
        /// <summary>
        /// Stops without any update if CheckUserPassword fails. Otherwise it calls
        /// EquipmentComponentRunningHours_Update once for each ticked row and shows that call's
        /// return message in an alert.
        /// </summary>
        protected void UpdateSetRunHours()
        {

            if (!CheckUserPassword())
                return;
            for (int i = 0; i <= grdComRun.Rows.Count - 1; i++)
            {           
                
                CheckBox chkOption = (CheckBox)grdComRun.Rows[i].FindControl("chkEquipmentComponentRunningHoursId");
                if (chkOption.Checked)
                {
                   
                    
                try
                {
                   List<SqlParameter> lstDbSqlParameter = new List<SqlParameter>();
                    CALVIVIO_DataLayer objDb = new CALVIVIO_DataLayer();
                    string strOutmessage = string.Empty;
                    long intReturn = 0;
                     TextBox txtSetRunHours = (TextBox)grdComRun.Rows[i].FindControl("txtSetRunHours");
                     // The ids are read by cell position: cell 0 is the running-hours row id, cell
                     // 1 the equipment master id and cell 2 the component id. Cell 4 supplies the
                     // name, so changing the grid's column order changes what is sent.
                     lstDbSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentComponentRunningHoursId", grdComRun.Rows[i].Cells[0].Text, SqlDbType.BigInt, 0, ParameterDirection.Input));
                     lstDbSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", grdComRun.Rows[i].Cells[1].Text, SqlDbType.BigInt, 0, ParameterDirection.Input));
                     lstDbSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ComponentRunningHoursId", grdComRun.Rows[i].Cells[2].Text, SqlDbType.BigInt, 0, ParameterDirection.Input));
                     // The set hours are trimmed and sent as BigInt, so text that is not a whole
                     // number fails when the procedure runs.
                     lstDbSqlParameter.Add(objGeneralFunction.GetSqlParameter("@SetRunHours", txtSetRunHours.Text.ToString().Trim(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                     lstDbSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentName", txtEquipmentName.Text, SqlDbType.NVarChar, 50, ParameterDirection.Input));
                     lstDbSqlParameter.Add(objGeneralFunction.GetSqlParameter("@Name", grdComRun.Rows[i].Cells[4].Text, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                     // The same comment, typed equipment name and session user are sent with every
                     // row.
                     lstDbSqlParameter.Add(objGeneralFunction.GetSqlParameter("@LoginComments", txtComments.InnerText, SqlDbType.NVarChar, 255, ParameterDirection.Input));
                     lstDbSqlParameter.Add(objGeneralFunction.GetSqlParameter("@UserName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                     lstDbSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
                    lstDbSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));

                    objDb.ExecuteSP("EquipmentComponentRunningHours_Update", lstDbSqlParameter.ToArray(), out strOutmessage, out intReturn);
                    objGeneralFunction.BootBoxAlert(strOutmessage, this.Page);
                      
                }
                catch (Exception)
                {

                    // Rethrows the exception unchanged, so a failing row stops the loop and leaves
                    // later ticked rows unsent.
                    throw;
                }
                }
            
            
            }
        }

        /// <summary>
        /// Returns true only when both boxes are filled and the password checks out. If either box
        /// is empty, it returns false without showing an alert.
        /// </summary>
        private bool CheckUserPassword()
        {
            bool blnReturn = false;
            List<SqlParameter> lstDbSqlParameter = new List<SqlParameter>();
            CALVIVIO_DataLayer objDb = new CALVIVIO_DataLayer();

            string strReturnMessage = string.Empty;
            long intReturnId = 0;
            // Uses the non-short-circuit &, so both text boxes are read even when the first is
            // empty.
            if (txtUsername.Text != "" & txtPassword.Text != "")
            {
                // For login type "1", any user other than "admin" is checked against the encrypted
                // password stored in the session. Every other user is checked by the database.
                if (Session["LoginType"].ToString() == "1" && txtUsername.Text != "admin")
                {
                    // Compares ciphertexts: the typed password is encrypted and the result must
                    // equal the session value exactly.
                    if (Session["LDAPLoginPassword"].ToString() != clsCryptography.Encrypt(txtPassword.Text))
                    {
                        objGeneralFunction.BootBoxAlert("INVALID LOGIN PASSWORD", this.Page);
                        blnReturn = false;
                    }
                    else
                    {
                        blnReturn = true;
                    }
                }
                else
                {

                    string strLoginName = txtUsername.Text;
                    string strLoginPassword = txtPassword.Text;
                    lstDbSqlParameter = new List<SqlParameter>();
                    // The login name and the password are both encrypted before they are sent to
                    // the validation procedure.
                    lstDbSqlParameter.Add(objGeneralFunction.GetSqlParameter("@txtValidateLoginName", clsCryptography.Encrypt(strLoginName), System.Data.SqlDbType.NVarChar, 50, System.Data.ParameterDirection.Input));
                    lstDbSqlParameter.Add(objGeneralFunction.GetSqlParameter("@txtLoginPassword", clsCryptography.Encrypt(strLoginPassword), System.Data.SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
                    lstDbSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, System.Data.SqlDbType.VarChar, 255, ParameterDirection.Output));
                    lstDbSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, System.Data.SqlDbType.BigInt, 0, ParameterDirection.Output));
                    DataSet ds = new DataSet();
                    objDb = new CALVIVIO_DataLayer();
                    objDb.ExecuteSP("UserMaster_LoginValidation", lstDbSqlParameter.ToArray(), out strReturnMessage, out intReturnId);

                    // A positive ReturnId means the login is valid. Zero or a negative value shows
                    // the procedure's message instead.
                    if (intReturnId > 0)
                    {
                        blnReturn = true;
                    }
                    else
                    {

                        objGeneralFunction.BootBoxAlert(strReturnMessage, this.Page);

                    }




                }
            }
            return blnReturn;
        }

        /// <summary>
        /// Fills grdComRun with the component running-hours rows of one equipment record, taken
        /// from the first table the procedure returns.
        /// </summary>
        protected void BindGridComRun(string strRecordId)
        {
            CALVIVIO_DataLayer objDb = new CALVIVIO_DataLayer();
            List<SqlParameter> lstDbSqlParameter = new List<SqlParameter>();
            // The id is sent here as NVarChar of length 10, unlike DisplayOperation, which sends
            // BigInt.
            lstDbSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", strRecordId, System.Data.SqlDbType.NVarChar, 10, System.Data.ParameterDirection.Input));
            DataSet dsSearch = new DataSet();

            dsSearch = objDb.GetDataSet("EquipmentComponentRunningHours_ListData", lstDbSqlParameter.ToArray(), "");
            // A null data set is treated as a failed search. The alert is shown and the grid keeps
            // its previous rows.
            if (dsSearch == null)
            {
                objGeneralFunction.BootBoxAlert("ERROR EXECUTING SEARCH RECORDS. PLEASE CONTACT ADMINISTRATOR", this.Page);
                return;
            }

            grdComRun.DataSource = dsSearch.Tables[0];
            grdComRun.DataBind();
            objDb = null;
            dsSearch.Dispose();

        }

        /// <summary>
        /// Keeps txtRunningHoursIds as a list of ids, each followed by a comma, in step with the
        /// ticks. A value of "0" or an empty value is replaced rather than appended to.
        /// </summary>
        protected void chkEquipmentComponentRunningHoursId_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                // The row is found through the check box's naming container, so the same handler
                // serves every grid row.
                GridViewRow gr = (GridViewRow)((CheckBox)sender).NamingContainer;
                if (gr == null) return;
                CheckBox chkOption = (CheckBox)grdComRun.Rows[gr.RowIndex].FindControl("chkEquipmentComponentRunningHoursId");
                // The id kept in the list is the row's second cell, the same cell that
                // UpdateSetRunHours sends as @EquipmentMasterId.
                string strSelectId = gr.Cells[1].Text;
                if (chkOption.Checked)
                {
                    if (txtRunningHoursIds.Text == "0" || txtRunningHoursIds.Text=="")
                        txtRunningHoursIds.Text = strSelectId + ",";
                    else
                        txtRunningHoursIds.Text = txtRunningHoursIds.Text + strSelectId + ",";
                }
                else
                {
                    // A comma is put in front so that whole ids are matched; "2" does not match
                    // inside "12,". For example, with "5,12," and id "12", the search finds ",12,"
                    // at index 2 of ",5,12,". Remove(2, 3) then leaves "5,", because index 2 in
                    // the padded text is where the id starts in the original.
                    int intIndex = ("," + txtRunningHoursIds.Text).IndexOf("," + strSelectId + ",");
                    if (intIndex >= 0)
                        txtRunningHoursIds.Text = txtRunningHoursIds.Text.Remove(intIndex, strSelectId.Length + 1);
                }

                // The fields stay required while at least one id remains in the list. Any
                // exception in this handler is caught and ignored.
                if (txtRunningHoursIds.Text==string.Empty)
                {
                    UpdatePasswordCommentValidation(false);
                }
                else
                {
                    UpdatePasswordCommentValidation(true);
                
                }
            }
            catch { }
            
        }

        /// <summary>
        /// Adds or removes the HTML required attribute on the password box and the comment area.
        /// The attribute only takes effect when the browser validates the form; the server does not
        /// enforce it.
        /// </summary>
        protected void UpdatePasswordCommentValidation(bool blnValidation)
        {
            if (blnValidation==false)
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

        #endregion

    }
}
