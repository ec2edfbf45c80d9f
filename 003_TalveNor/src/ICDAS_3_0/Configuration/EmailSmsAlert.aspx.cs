/*
 * Lets a user choose, for one equipment record, which alarm codes send email alerts and which send
 * SMS alerts, using a wizard page in ASP.NET Web Forms. Page_Load attaches the search grid and
 * toolbar handlers on every request. A grid double-click or the toolbar Edit button moves the
 * wizard to step 1 and calls DisplayOperation. DisplayOperation reads the equipment row, fills the
 * name and status boxes, and binds both alarm-code grids for the equipment type. BindGrid then
 * ticks the codes already stored. Tool_BarSave writes the ticked codes back per alarm type ("E"
 * and "S") and adds an audit entry, with state between requests held in hidden fields and
 * Session["LoginName"].
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Data;

namespace TalveNor.ICDAS_3_0.Configuration
{
    public partial class EmailSmsAlert : System.Web.UI.Page
    {
        /// <summary>
        /// Shared helper used for building SQL parameters, showing BootBox alerts and reporting
        /// errors from every handler on the page.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();

        /// <summary>
        /// The loop stops at WizardSteps.Count - 1, so with the three steps Step0 to Step2 it
        /// touches only aStep1 and aStep2. For example, with ActiveStepIndex 1, aStep1 gets
        /// "disabled" and aStep2 gets "selected"; on step 0, aStep1 is "selected".
        /// </summary>
        protected void SetStepHighlight()
        {
            try
            {
                for (int i = 0; i < wzMain.WizardSteps.Count - 1; i++)
                {
                    // Anchors are looked up through the master's ContentPlaceHolder1. If an anchor
                    // is missing, the call on a null value throws, and the catch below reports it.
                    HtmlAnchor a = (HtmlAnchor)Master.FindControl("ContentPlaceHolder1").FindControl("aStep" + (i + 1).ToString());
                    if (wzMain.ActiveStepIndex == i)
                        a.Attributes.Add("class", "selected");
                    else
                        a.Attributes.Add("class", "disabled");
                }
            }
                
            catch (Exception ex)
            {
                // The error is reported under the name of the handler that calls this method, not
                // under SetStepHighlight.
                objGeneralFunction.GenerateError(this.Page, "wzMain_ActiveStepChanged", ex.Message);
            }

        }


        /// <summary>
        /// Handlers are attached again on every request, postbacks included, because event
        /// subscriptions are not kept between requests. Without them, toolbar and grid clicks
        /// raised during the postback would reach no handler here.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            ucSearchGrid.GridDoubleClick += new EventHandler<TalveNor.User_Controls.ucSearchGrid.GridDoubleClickArgs>(Grid_DoubleClick);
            ucToolBar.ToolBarFirst += new EventHandler<TalveNor.User_Controls.ucToolBar.ToolBarFirstArg>(Tool_BarFirst);
            ucToolBar.ToolBarPrevious += new EventHandler<TalveNor.User_Controls.ucToolBar.ToolBarPreviousArg>(Tool_BarPrevious);
            ucToolBar.ToolBarNext += new EventHandler<TalveNor.User_Controls.ucToolBar.ToolBarNextArg>(Tool_BarNext);
            ucToolBar.ToolBarLast += new EventHandler<TalveNor.User_Controls.ucToolBar.ToolBarLastArg>(Tool_BarLast);
            ucToolBar.ToolBarDelete += new EventHandler<TalveNor.User_Controls.ucToolBar.ToolBarDeleteArgs>(Tool_BarDelete);
            ucToolBar.ToolBarAdd += new EventHandler<TalveNor.User_Controls.ucToolBar.ToolBarAddArg>(Tool_BarAdd);
            ucToolBar.ToolBarEdit += new EventHandler<TalveNor.User_Controls.ucToolBar.ToolBarEditArg>(Tool_BarEdit);
            ucToolBar.ToolBarSave += new EventHandler<TalveNor.User_Controls.ucToolBar.ToolBarSaveArg>(Tool_BarSave);
            ucToolBar.ToolBarSaveAs += new EventHandler<TalveNor.User_Controls.ucToolBar.ToolBarSaveAsArg>(Tool_BarSaveAs);
            ucToolBar.ToolBarPrint += new EventHandler<TalveNor.User_Controls.ucToolBar.ToolBarPrintArg>(Tool_BarPrint);

            CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
            objDataLayer.ClearSessionDB();

            // The title is set only on the first load; view state keeps it on later postbacks.
            if (!IsPostBack)
            {
                lblFormTitle.Text = "Email Alert";
            }

            ucToolBar.SetToolBarButtons();
        }

        /// <summary>
        /// Keeps the row's ids and index in hidden fields, switches to the detail step and loads
        /// the record whose id is the text of the clicked row's second cell (Cells[1]).
        /// </summary>
        private void Grid_DoubleClick(object sender, TalveNor.User_Controls.ucSearchGrid.GridDoubleClickArgs e)
        {
            hdnRecordIds.Value = e.RecordIds;
            hdnRowIndex.Value = e.RowIndex.ToString();
            ucToolBar.SetPreviousButtons(false);
            // The step must be set before DisplayOperation, which reads ActiveStepIndex to hide
            // navigation and passes it on to the grid binders.
            wzMain.ActiveStepIndex = 1;
            DisplayOperation(e.grRow.Cells[1].Text);
            
        }

        /// <summary>
        /// Follows the same path as a double-click, with the id taken from the toolbar and the row
        /// index fixed at "0". Any exception leaves the page as it is and shows no message.
        /// </summary>
        private void Tool_BarEdit(object sender, TalveNor.User_Controls.ucToolBar.ToolBarEditArg e)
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
            {
            }
        }

        /// <summary>
        /// Loads one equipment record by id and fills both steps' name and status boxes from it.
        /// The order inside the loop matters: hdnEquipmentType is set before the two grid binders,
        /// which read it, and both grids are bound before BindGrid, which only ticks rows that
        /// already exist.
        /// </summary>
        private void DisplayOperation(string strRecordId)
        {
            // Steps 1 and 2 are detail steps, so the toolbar's record navigation is switched off
            // there.
            if ((wzMain.ActiveStepIndex == 1)||(wzMain.ActiveStepIndex == 2))
            {
                ucToolBar.SetNavigationButton(false);
            }
            List<SqlParameter> aSqlParameters = new List<SqlParameter>();

            aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", strRecordId, SqlDbType.BigInt, 0, ParameterDirection.Input));

            CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
            SqlDataReader objSqlDataReader = objDataLayer.GetDataReader("EquipmentMaster_List", aSqlParameters.ToArray());
            // With no rows, only the alert is shown and every box keeps whatever value it held
            // before.
            if (objSqlDataReader.HasRows)
            {
                while (objSqlDataReader.Read())
                {
                    hdnRecordId.Value = objSqlDataReader["EquipmentMasterId"].ToString();
                    txtEquipmentName.Text = objSqlDataReader["EquipmentName"].ToString();
                    hdnEquipmentId.Value = objSqlDataReader["EquipmentId"].ToString();
                    hdnEquipmentType.Value = objSqlDataReader["EquipmentType"].ToString();
                    txtEquipmentName1.Text = objSqlDataReader["EquipmentName"].ToString();
                    
                    // Maps the status code to text: "0" gives Online, "1" gives Offline and "2"
                    // gives Not Active. Any other value leaves both status boxes unchanged.
                    if (objSqlDataReader["EquipmentStatus"].ToString() == "0")
                    {
                        txtAlertEmailStatus.Text = "Online";
                        txtStatus1.Text = "Online";
                    }
                    else if (objSqlDataReader["EquipmentStatus"].ToString() == "1")
                    {
                        txtAlertEmailStatus.Text = "Offline";
                        txtStatus1.Text = "Offline";
                    }
                    else if (objSqlDataReader["EquipmentStatus"].ToString() == "2")
                    {
                        txtAlertEmailStatus.Text = "Not Active";
                        txtStatus1.Text = "Not Active";
                    }
                    // ActiveStepIndex is passed as the PageIndex argument, but the query inside
                    // each binder uses hdnEquipmentType.Value, set just above.
                    BindGridEmailAlert(wzMain.ActiveStepIndex,hdnEquipmentType.Value);
                    BindGridSMSAlert(wzMain.ActiveStepIndex,hdnEquipmentType.Value);
                    BindGrid(hdnRecordId.Value);

                }
            }
            else
            {
                objGeneralFunction.BootBoxAlert("NO RECORDS TO BE DISPLAYED", this.Page);
            }
            // After the reader closes, BindGrid runs again on both paths. On the no-rows path it
            // uses the hdnRecordId left from an earlier request.
            objSqlDataReader.Close();
            objDataLayer = null;
            BindGrid(hdnRecordId.Value);
        }
        /// <summary>
        /// Ticks the checkbox of every alarm code stored for the equipment. For each stored row,
        /// AlarmType "E" searches GridEmailAlert and "S" searches GridSMSAlert for the row whose
        /// first cell equals AlarmCodeLookUpId. For example, a stored row ("E", 12) checks
        /// chkAlarmCodeLookUpId in the email row whose Cells[0].Text is "12". Boxes are only ever
        /// set to checked, never cleared, and any exception is dropped silently.
        /// </summary>
        private void BindGrid(string RecordId)
        {
            try
            {
                try
                {

                    List<SqlParameter> aSqlParameters = new List<SqlParameter>();

                    aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", RecordId, SqlDbType.BigInt, 0, ParameterDirection.Input));

                    CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
                    DataSet aDataSet = objDataLayer.GetDataSet("EquipmentAlarmConfig_List", aSqlParameters.ToArray(), "");

                    // An empty result leaves every checkbox as the binders left it.
                    if (aDataSet.Tables[0].Rows.Count > 0)
                    {
                        for (int i = 0; i < aDataSet.Tables[0].Rows.Count; i++)
                        {
                            if (aDataSet.Tables[0].Rows[i]["AlarmType"].ToString() == "E")
                            {
                                for (int cnt = 0; cnt < GridEmailAlert.Rows.Count; cnt++)
                                {
                                    // The match is an exact string comparison, so Cells[0] must
                                    // render the raw id with no formatting.
                                    if (GridEmailAlert.Rows[cnt].Cells[0].Text == aDataSet.Tables[0].Rows[i]["AlarmCodeLookUpId"].ToString())
                                    {
                                        CheckBox chkEquipmentNo = (CheckBox)GridEmailAlert.Rows[cnt].FindControl("chkAlarmCodeLookUpId");
                                        chkEquipmentNo.Checked = true;
                                        // The search stops at the first matching row; later rows
                                        // with the same id are not ticked.
                                        break;
                                    }
                                }
                            }
                            if (aDataSet.Tables[0].Rows[i]["AlarmType"].ToString() == "S")
                            {
                                for (int cnt = 0; cnt < GridSMSAlert.Rows.Count; cnt++)
                                {
                                    if (GridSMSAlert.Rows[cnt].Cells[0].Text == aDataSet.Tables[0].Rows[i]["AlarmCodeLookUpId"].ToString())
                                    {
                                        CheckBox chkEquipmentNo = (CheckBox)GridSMSAlert.Rows[cnt].FindControl("chkAlarmCodeLookUpId");
                                        chkEquipmentNo.Checked = true;
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
                catch
                {

                }
            }
            finally
            {
            }
        }


        /// <summary>
        /// The four navigation handlers are empty, so First, Previous, Next and Last clicks change
        /// nothing on this page.
        /// </summary>
        private void Tool_BarFirst(object sender, TalveNor.User_Controls.ucToolBar.ToolBarFirstArg e)
        {
        }

        private void Tool_BarPrevious(object sender, TalveNor.User_Controls.ucToolBar.ToolBarPreviousArg e)
        {
        }

        private void Tool_BarNext(object sender, TalveNor.User_Controls.ucToolBar.ToolBarNextArg e)
        {
        }

        private void Tool_BarLast(object sender, TalveNor.User_Controls.ucToolBar.ToolBarLastArg e)
        {
        }

        /// <summary>
        /// Runs when the wizard's step changes. It re-highlights the step anchors and resets the
        /// toolbar. SetNavigationButton(false) comes after that reset, so on steps 1 and 2 it is
        /// the last call in this handler to touch navigation.
        /// </summary>
        protected void wzMain_ActiveStepChanged(object sender, EventArgs e)
        {
            SetStepHighlight();
            ucToolBar.SetToolBarButtons();
            if ((wzMain.ActiveStepIndex == 1) || (wzMain.ActiveStepIndex == 2))
            {
                ucToolBar.SetNavigationButton(false);
            
            }

        }

        /// <summary>
        /// Add only moves focus to the equipment name box; no record is created here.
        /// </summary>
        private void Tool_BarAdd(object sender, TalveNor.User_Controls.ucToolBar.ToolBarAddArg e)
        {
            txtEquipmentName.Focus();
        }

        /// <summary>
        /// Saves the email and SMS choices for the equipment in hdnRecordId. The email check runs
        /// before anything is written, so a blocked save leaves the stored rows untouched. Any
        /// failure after that point is caught by the outer catch, so the success alert is
        /// skipped and the error is shown instead.
        /// </summary>
        protected void Tool_BarSave(object sender, TalveNor.User_Controls.ucToolBar.ToolBarSaveArg e)
        {
            try
            {
                List<SqlParameter> aSqlParameters = new List<SqlParameter>();

                // Application setup is read with RecordKeyId 0, and only the first row's
                // EmailSystem is checked. A value of "1" blocks the save. With no rows the check
                // is skipped and the save goes on.
                aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", (object)0, SqlDbType.BigInt, 0, ParameterDirection.Input));
                CALVIVIO_DataLayer aDataLayer = new CALVIVIO_DataLayer();

                DataTable dt = aDataLayer.GetDataTable("App_ApplicationSetup_List", aSqlParameters.ToArray(), null);
                if (dt.Rows.Count > 0)
                {
                    if (dt.Rows[0]["EmailSystem"].ToString() == "1")
                    {
                        objGeneralFunction.BootBoxAlert("Email System is Disabled", this.Page);
                        return;
                    }
                }

                ContentPlaceHolder oContentPlaceHolder;
                Wizard oWizard;

                oContentPlaceHolder = (ContentPlaceHolder)Page.Master.FindControl("ContentPlaceHolder1");
                oWizard = (Wizard)oContentPlaceHolder.FindControl("wzMain");

                Button btnNext = objGeneralFunction.GetControlFromWizard(oWizard,
                    GeneralFunction.WizardNavigationTempContainer.StepNavigationTemplateContainerID, "btnStepNext") as Button;

                Button btnPrevious = objGeneralFunction.GetControlFromWizard(oWizard,
                    GeneralFunction.WizardNavigationTempContainer.StepNavigationTemplateContainerID, "btnStepPrevious") as Button;

                hdnEquipmentType.Value = hdnEquipmentType.Value;
                // hdnEquipmentId is cleared before the writes; none of the calls below read it.
                hdnEquipmentId.Value = string.Empty;

                List<SqlParameter> aSqlParametersDetail = new List<SqlParameter>();
                CALVIVIO_DataLayer aDataLayer1 = new CALVIVIO_DataLayer();

                string strReturnMessage1 = string.Empty;
                Int64 rtnCode1 = 0;
                try
                {
                    // The stored email rows for this equipment are deleted before any insert, so
                    // codes the user unticked disappear. The calls run in this order: delete E,
                    // insert E, delete S, insert S. A throw stops the sequence at the point where
                    // it happens.
                    aSqlParametersDetail.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", hdnRecordId.Value, SqlDbType.BigInt, 0, ParameterDirection.Input));
                    aSqlParametersDetail.Add(objGeneralFunction.GetSqlParameter("@AlarmType", "E", SqlDbType.NVarChar, 5, ParameterDirection.Input));
                    aSqlParametersDetail.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
                    aSqlParametersDetail.Add(objGeneralFunction.GetSqlParameter("@ReturnId", (object)0, SqlDbType.BigInt, 0, ParameterDirection.Output));
                    aDataLayer1.ExecuteSP("EquipmentAlarmConfig_Delete", aSqlParametersDetail.ToArray(), out strReturnMessage1, out rtnCode1);
                }
                catch (Exception ex1)
                {
                    throw;
                }

                // A fresh parameter list and data layer are made for each grid row, so one row's
                // parameters never carry over into the next call. For example, with 5 rows and 2
                // ticked, AlarmCodeLookUp_Manage runs twice.
                for (int cnt = 0; cnt <= GridEmailAlert.Rows.Count - 1; cnt++)
                {

                    aSqlParameters = new List<SqlParameter>();
                    aDataLayer = new CALVIVIO_DataLayer();

                    string strReturnMessage = string.Empty;
                    Int64 rtnCode = 0;

                    CheckBox chkAll = (CheckBox)GridEmailAlert.Rows[cnt].FindControl("chkAlarmCodeLookUpId");
                    if (chkAll.Checked == true)
                    {
                        try
                        {
                            aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", hdnRecordId.Value, SqlDbType.BigInt, 0, ParameterDirection.Input));
                            // The id comes from the first cell, the same cell BindGrid matches on
                            // when reloading.
                            aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@AlarmCodeLookUpId", GridEmailAlert.Rows[cnt].Cells[0].Text, SqlDbType.BigInt, 0, ParameterDirection.Input));
                            aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@AlarmType", "E", SqlDbType.NVarChar, 5, ParameterDirection.Input));
                            aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@hdnLoginComments", hdnLoginComments.Value, SqlDbType.NVarChar, 255, ParameterDirection.Input));
                            // This throws if the session has no LoginName. The exception is
                            // rethrown and then reported by the outer catch in the save.
                            aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@UserName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                            aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
                            aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@ReturnId", (object)0, SqlDbType.BigInt, 0, ParameterDirection.Output));
                            aDataLayer.ExecuteSP("AlarmCodeLookUp_Manage", aSqlParameters.ToArray(), out strReturnMessage, out rtnCode);
                        }
                        catch (Exception ex)
                        {
                            throw;
                        }
                    }
                }

                // A new list is built for the SMS delete; the email delete's parameters carry the
                // type "E".
                aSqlParametersDetail = new List<SqlParameter>();
                try
                {
                    aSqlParametersDetail.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", hdnRecordId.Value, SqlDbType.BigInt, 0, ParameterDirection.Input));
                    aSqlParametersDetail.Add(objGeneralFunction.GetSqlParameter("@AlarmType", "S", SqlDbType.NVarChar, 5, ParameterDirection.Input));
                    aSqlParametersDetail.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
                    aSqlParametersDetail.Add(objGeneralFunction.GetSqlParameter("@ReturnId", (object)0, SqlDbType.BigInt, 0, ParameterDirection.Output));
                    // Reuses aDataLayer1 and the same output variables as the email delete; their
                    // values are not read afterwards.
                    aDataLayer1.ExecuteSP("EquipmentAlarmConfig_Delete", aSqlParametersDetail.ToArray(), out strReturnMessage1, out rtnCode1);
                }
                catch (Exception ex1)
                {
                    throw;
                }

                // Same per-row insert as the email loop, with AlarmType "S" and the SMS grid.
                for (int cnt = 0; cnt <= GridSMSAlert.Rows.Count - 1; cnt++)
                {

                    aSqlParameters = new List<SqlParameter>();
                    aDataLayer = new CALVIVIO_DataLayer();

                    string strReturnMessage = string.Empty;
                    Int64 rtnCode = 0;

                    CheckBox chkAll = (CheckBox)GridSMSAlert.Rows[cnt].FindControl("chkAlarmCodeLookUpId");
                    if (chkAll.Checked == true)
                    {
                        try
                        {
                            aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", hdnRecordId.Value, SqlDbType.BigInt, 0, ParameterDirection.Input));
                            aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@AlarmCodeLookUpId", GridSMSAlert.Rows[cnt].Cells[0].Text, SqlDbType.BigInt, 0, ParameterDirection.Input));
                            aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@AlarmType", "S", SqlDbType.NVarChar, 5, ParameterDirection.Input));
                            aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@hdnLoginComments", hdnLoginComments.Value, SqlDbType.NVarChar, 255, ParameterDirection.Input));
                            // As in the email loop, a missing LoginName throws here and the outer
                            // catch reports it.
                            aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@UserName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                            aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
                            aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@ReturnId", (object)0, SqlDbType.BigInt, 0, ParameterDirection.Output));
                            aDataLayer.ExecuteSP("AlarmCodeLookUp_Manage", aSqlParameters.ToArray(), out strReturnMessage, out rtnCode);
                        }
                        catch (Exception ex)
                        {
                            throw;
                        }
                    }
                }

                txtEquipmentName.Text = txtEquipmentName.Text;
                hdnEquipmentId.Value = hdnEquipmentId.Value;
                // The audit entry is written after all alarm rows. If it throws, the success alert
                // is skipped even though the alarm rows are already stored.
                InsertEquipmentAuditTrail();
                objGeneralFunction.BootBoxAlert("DATA SAVED SUCCESSFULLY", this.Page);

                // The checkboxes the user ticked stay ticked, because BindGrid only sets Checked
                // to true.
                BindGrid(hdnRecordId.Value);
            }
            catch (Exception ex)
            {
                objGeneralFunction.GenerateError(this.Page, "Tool_BarSave", ex.Message);
            }
        }

        protected void Tool_BarSaveAs(object sender, TalveNor.User_Controls.ucToolBar.ToolBarSaveAsArg e)
        {

        }

        private void Tool_BarDelete(object sender, TalveNor.User_Controls.ucToolBar.ToolBarDeleteArgs e)
        {

        }

        /// <summary>Print opens the equipment list of the search grid (its count and search text, kept in the session for the PDF page).</summary>
        private void Tool_BarPrint(object sender, TalveNor.User_Controls.ucToolBar.ToolBarPrintArg e)
        {
            Session["EquipGridrowscount"] = ((HiddenField)ucSearchGrid.FindControl("hdnTotalRecords")).Value;
            Session["EquipConfigSearchText"] = ((TextBox)ucSearchGrid.FindControl("txtSearch")).Text.Trim();
            // Both session values are set before the script is registered, because the new
            // window's request arrives only after this response.
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "windowKey", "window.open('EmailSMSAlertPdfReport');", true);
        }


        /// <summary>
        /// Returns the index of the first column whose HeaderText equals columnName exactly, case
        /// included. It returns 0 when none match, which is also the first column's index. The
        /// parameter hides the page field of the same name, so any grid passed in is searched.
        /// </summary>
        private int getColumnID(string columnName, GridView GridEmailAlert)
        {
            foreach (DataControlField col in GridEmailAlert.Columns)
            {
                if (col.HeaderText == columnName)
                {
                    int colIndex = GridEmailAlert.Columns.IndexOf(col);
                    return colIndex;
                }
            }

            // Default column index
            return 0;
        }

        /// <summary>
        /// Binds the alarm codes for the equipment type in hdnEquipmentType.Value. Rebinding
        /// replaces every row, so all checkboxes start unticked and BindGrid has to run afterwards.
        /// A null DataSet shows an alert and leaves the old rows in place; other exceptions are
        /// dropped silently.
        /// </summary>
        protected void BindGridEmailAlert(Int32 PageIndex, string EquipmentType)
        {
            try
            {
                CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
                List<SqlParameter> aSqlDetail = new List<SqlParameter>();
                aSqlDetail.Add(objGeneralFunction.GetSqlParameter("@Equipmenttype", hdnEquipmentType.Value, SqlDbType.NVarChar, 10, ParameterDirection.Input));
                DataSet aDataSet = new DataSet();

                aDataSet = objDataLayer.GetDataSet("AlarmCodeLkUp_Populate", aSqlDetail.ToArray(), "");

                if (aDataSet == null)
                {
                    objGeneralFunction.BootBoxAlert("ERROR EXECUTING SEARCH RECORDS. PLEASE CONTACT ADMINISTRATOR", this.Page);
                    return;
                }

                // This clears hdnRecordIds, so the ids stored by Grid_DoubleClick or Tool_BarEdit
                // are emptied whenever DisplayOperation binds the grids.
                hdnRecordIds.Value = string.Empty;

                GridViewRow Running_Row = GridEmailAlert.SelectedRow;

                GridEmailAlert.DataSource = aDataSet.Tables[0];
                GridEmailAlert.DataBind();

                objDataLayer = null;
                aDataSet.Dispose();

            }
            catch
            {

            }
            finally
            {

            }
        }
        /// <summary>
        /// Runs the same query as the email binder, so both grids list the same codes and a code
        /// can be ticked for email, for SMS or for both. It also clears hdnRecordIds and follows
        /// the same null and exception paths.
        /// </summary>
        protected void BindGridSMSAlert(Int32 PageIndex, string EquipmentType)
        {
            try
            {
                CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
                List<SqlParameter> aSqlDetail = new List<SqlParameter>();
                aSqlDetail.Add(objGeneralFunction.GetSqlParameter("@Equipmenttype", hdnEquipmentType.Value, SqlDbType.NVarChar, 10, ParameterDirection.Input));
                DataSet aDataSet = new DataSet();

                aDataSet = objDataLayer.GetDataSet("AlarmCodeLkUp_Populate", aSqlDetail.ToArray(), "");

                if (aDataSet == null)
                {
                    objGeneralFunction.BootBoxAlert("ERROR EXECUTING SEARCH RECORDS. PLEASE CONTACT ADMINISTRATOR", this.Page);
                    return;
                }

                hdnRecordIds.Value = string.Empty;

                GridViewRow Running_Row = GridSMSAlert.SelectedRow;

                GridSMSAlert.DataSource = aDataSet.Tables[0];
                GridSMSAlert.DataBind();

                objDataLayer = null;
                aDataSet.Dispose();

            }
            catch
            {

            }
            finally
            {

            }
        }

        /// <summary>
        /// Assigns the active step to itself, so the wizard stays on the current step.
        /// </summary>
        protected void btnStepNext_Click(object sender, EventArgs e)
        {
            wzMain.ActiveStepIndex = wzMain.ActiveStepIndex;
        }

        protected void btnFinishStepNext_Click(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Writes one audit row for the equipment with Parameter "EMSMSA" and empty old value, new
        /// value and comments. It uses the name in txtEquipmentName and the session login name. It
        /// calls the ExecuteSP overload without output values, and any exception, including a
        /// missing LoginName, is rethrown to Tool_BarSave.
        /// </summary>
        private void InsertEquipmentAuditTrail()
        {
            try
            {
                List<SqlParameter> aSqlParameters = new List<SqlParameter>();
                CALVIVIO_DataLayer aDataLayer = new CALVIVIO_DataLayer();

                string strReturnMessage = string.Empty;

                aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", hdnRecordId.Value, SqlDbType.BigInt, 0, ParameterDirection.Input));
                aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@EquipmentName", txtEquipmentName.Text, SqlDbType.NVarChar, 50, ParameterDirection.Input));
                aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@Parameter", "EMSMSA", SqlDbType.NVarChar, 150, ParameterDirection.Input));
                aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@ParameterOldValue", "", SqlDbType.NVarChar, 50, ParameterDirection.Input));
                aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@ParameterNewValue", "", SqlDbType.NVarChar, 100, ParameterDirection.Input));
                aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@Comments", "", SqlDbType.NVarChar, 255, ParameterDirection.Input));
                aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@UserName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                aSqlParameters.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
                aDataLayer.ExecuteSP("EquipmentMasterAuditTrail_Manage", aSqlParameters.ToArray());
            }
            catch (Exception ex)
            {
                throw;
            }
        }

    }
}
