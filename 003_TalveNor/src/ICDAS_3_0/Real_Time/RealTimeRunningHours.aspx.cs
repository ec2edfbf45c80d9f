/*
 * Lets a user pick an equipment item, view its components' running hours and queue reset requests
 * for the components they tick, then view or cancel queued reset requests on the wizard's second
 * step. Choosing equipment enables a timer, and each tick calls GetEquipmentRunningHours to
 * rebuild the grid by joining database rows with a per-equipment XML file. Ticking rows keeps a
 * comma list in txtRunningHoursIds and turns password and comment validation on or off. The
 * validation control's login event queues a request per ticked row through insertintoWriteXML and
 * writes an audit row. Requests live in the shared EquipmentWrite.xml, which
 * BindEquipmentWriteGridUsingXML prunes, filters by type and session branch, and caches in
 * ViewState for btnCancel_Click.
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
using System.IO;
using TalveNor.User_Controls;
using System.Drawing;

namespace TalveNor.ICDAS_3_0.Real_Time
{
    public partial class RealTimeRunningHours : System.Web.UI.Page
    {
        GeneralFunction objGeneralFunction = new GeneralFunction();
        /// <summary>
        /// DataTable.Select filter for the six SettingParameterType codes that UserControlLogin
        /// queues; it picks the rows shown in grdWriteEvents and, in btnCancel_Click, the rows
        /// dropped from the file before the listed rows are merged back.
        /// </summary>
        const string strResetFilter = "(SettingParameterType = 'RSRHRCOMP1' or SettingParameterType = 'RSRHRCOMP2' or SettingParameterType = 'RSRHRDH' or SettingParameterType = 'RSRHRHH1' or SettingParameterType = 'RSRHRHH2' or SettingParameterType = 'RSRHRCM')";
        /// <summary>
        /// Marks the anchor aStepN for the active wizard step as "selected" and every other step's
        /// anchor as "disabled", so each step needs an anchor in ContentPlaceHolder1. With two
        /// steps and ActiveStepIndex 1, aStep1 gets "disabled" and aStep2 gets "selected".
        /// </summary>
        protected void SetStepHighlight()
        {
            try
            {
                for (int count = 0; count < wzMain.WizardSteps.Count; count++)
                {
                    HtmlAnchor li = (HtmlAnchor)Master.FindControl("ContentPlaceHolder1").FindControl("aStep" + (count + 1).ToString());
                    if (wzMain.ActiveStepIndex == count)
                        li.Attributes.Add("class", "selected");
                    else
                        li.Attributes.Add("class", "disabled");
                }

            }
            catch (System.Exception ex)
            {
                objGeneralFunction.GenerateError(this.Page, "wzMain_ActiveStepChanged", ex.Message);
            }
        }
        protected void Page_Load(object sender, EventArgs e)
        {


            // Event handlers are not kept between requests, so both subscriptions are made on
            // every load; otherwise the user control's events would not reach this page on a
            // postback.
            ucUserValidation.UserControlLogin += new EventHandler<ucUserValidation.UserControlLoginArg>(UserControlLogin);

            ucUserValidation.UserControlNext += new EventHandler<ucUserValidation.UserControlNextArg>(UserControlNext);
            // First load only: fill the equipment list, set the title and company code, and hide
            // the validation control until equipment is chosen.
            if (!IsPostBack)
            {

                List<SqlParameter> sqlParamList = new List<SqlParameter>();
                FillEquipment();

                lblFormTitle.Text = objGeneralFunction.GetFormTitle();
                // Needs Session["CompanyCode"] to be set, because ToString on a missing entry
                // throws.
                hdnCompanyCode.Value = Session["CompanyCode"].ToString();

                ucUserValidation.Visible = false;


            }
            ucUserValidation.strButtonText = "Save";
        }
        protected void wzMain_ActiveStepChanged(object sender, EventArgs e)
        {
            SetStepHighlight();
        }

        /// <summary>
        /// Runs when the validation control raises its login event with the user's comments. It
        /// needs the id list kept by chkReset_CheckedChanged to be non-empty. For each ticked row,
        /// the row's input name picks a type code and a number for insertintoWriteXML; a name
        /// outside the six branches queues nothing but still gets an audit row. Afterwards the
        /// request grid is rebound and the wizard moves to its list step.
        /// </summary>
        private void UserControlLogin(object sender, ucUserValidation.UserControlLoginArg e)
        {

            if (txtRunningHoursIds.Text.ToString() == String.Empty)
            {
                objGeneralFunction.BootBoxAlert("PLEASE SELECT AT LEAST ONE RECORD FROM GRID", this.Page);
            }
            else
            {
                hdnComments.Value = e.strUserComments;
                // hdnRecordId is set only when equipment is chosen in the dropdown, so "0" stands
                // in when nothing has set it.
                if (hdnRecordId.Value == "")
                    hdnRecordId.Value = "0";

                int rowscount = dtlstRunningHours.Rows.Count;
                for (int i = 0; i < rowscount; i++)
                {
                    CheckBox chkAccess = (CheckBox)dtlstRunningHours.Rows[i].FindControl("chkReset");
                    Label lblHoursId = (Label)dtlstRunningHours.Rows[i].FindControl("lblHoursId");
                    Label lblInputName = (Label)dtlstRunningHours.Rows[i].FindControl("lblInputName");
                    if (chkAccess.Checked)
                    {
                        // These hidden fields are overwritten for each ticked row, so after the
                        // loop they hold the last ticked row's values.
                        hdnHoursId.Value = lblHoursId.Text;
                        hdnResetParameterName.Value = lblInputName.Text;

                        //WRITE CODE

                        if (hdnResetParameterName.Value == "COMPRESSOR 1")
                        {
                            // The calls in every branch differ only in the type code and the
                            // number, and each type code also appears in strResetFilter, so a
                            // queued request shows in grdWriteEvents.
                            objGeneralFunction.insertintoWriteXML("0", hdnRecordId.Value.ToString(), ddlEquipmentList.SelectedItem.Text, hdnEquipmentId.Value.ToString(), "", hdnResetParameterName.Value, "0", "RSRHRCOMP1", "80", Session["CompanyCode"].ToString());
                        }
                        else if (hdnResetParameterName.Value == "COMPRESSOR 2")
                        {
                            objGeneralFunction.insertintoWriteXML("0", hdnRecordId.Value.ToString(), ddlEquipmentList.SelectedItem.Text, hdnEquipmentId.Value.ToString(), "", hdnResetParameterName.Value, "0", "RSRHRCOMP2", "82", Session["CompanyCode"].ToString());
                        }
                        else if (hdnResetParameterName.Value == "DRY HEATER")
                        {
                            objGeneralFunction.insertintoWriteXML("0", hdnRecordId.Value.ToString(), ddlEquipmentList.SelectedItem.Text, hdnEquipmentId.Value.ToString(), "", hdnResetParameterName.Value, "0", "RSRHRDH", "76", Session["CompanyCode"].ToString());
                        }
                        
                        //For AE490
                        else if (hdnResetParameterName.Value == "HUMIDIFIER HEATER1")
                        {
                            objGeneralFunction.insertintoWriteXML("0", hdnRecordId.Value.ToString(), ddlEquipmentList.SelectedItem.Text, hdnEquipmentId.Value.ToString(), "", hdnResetParameterName.Value, "0", "RSRHRHH1", "77", Session["CompanyCode"].ToString());
                        }
                        else if (hdnResetParameterName.Value == "HUMIDIFIER HEATER2")
                        {
                            objGeneralFunction.insertintoWriteXML("0", hdnRecordId.Value.ToString(), ddlEquipmentList.SelectedItem.Text, hdnEquipmentId.Value.ToString(), "", hdnResetParameterName.Value, "0", "RSRHRHH2", "78", Session["CompanyCode"].ToString());
                        }
                        else if(hdnResetParameterName.Value == "CIRCULATION MOTOR")
                        {
                            objGeneralFunction.insertintoWriteXML("0", hdnRecordId.Value.ToString(), ddlEquipmentList.SelectedItem.Text, hdnEquipmentId.Value.ToString(), "", hdnResetParameterName.Value, "0", "RSRHRCM", "83", Session["CompanyCode"].ToString());
                        }
                        



                        //Update inside Database
                        List<SqlParameter> sqlParamList = new List<SqlParameter>();
                        // One audit row per ticked component, with an empty old value and "RESET
                        // REQUEST" as the new value; the @ReturnMessage output is not read here.
                        CALVIVIO_DataLayer db = new CALVIVIO_DataLayer();
                        sqlParamList.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", ddlEquipmentList.SelectedValue, SqlDbType.BigInt, 0, ParameterDirection.Input));
                        sqlParamList.Add(objGeneralFunction.GetSqlParameter("@EquipmentName", ddlEquipmentList.SelectedItem.Text, SqlDbType.NVarChar, 50, ParameterDirection.Input));
                        sqlParamList.Add(objGeneralFunction.GetSqlParameter("@Parameter", lblInputName.Text, SqlDbType.NVarChar, 150, ParameterDirection.Input));
                        sqlParamList.Add(objGeneralFunction.GetSqlParameter("@ParameterOldValue", "", SqlDbType.NVarChar, 255, ParameterDirection.Input));
                        sqlParamList.Add(objGeneralFunction.GetSqlParameter("@ParameterNewValue", "RESET REQUEST", SqlDbType.NVarChar, 255, ParameterDirection.Input));
                        sqlParamList.Add(objGeneralFunction.GetSqlParameter("@Comments", hdnComments.Value, SqlDbType.NVarChar, 250, ParameterDirection.Input));
                        sqlParamList.Add(objGeneralFunction.GetSqlParameter("@Username", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        sqlParamList.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
                        db.ExecuteSP("EquipmentMasterAuditTrail_Manage", sqlParamList.ToArray());

                    }
                }
                BindEquipmentWriteGridUsingXML();

                objGeneralFunction.BootBoxAlert("RESET RUNNING HOURS REQUEST SENT SUCCESSFULLY", this.Page);
                wzMain.ActiveStepIndex = 1;
            }
        }
        /// <summary>
        /// Goes straight to the list step without saving, then rebinds the request grid. The local
        /// wzMain hides the field of the same name and is looked up through the master page's
        /// placeholder; any exception is swallowed, leaving the step unchanged.
        /// </summary>
        private void UserControlNext(object sender, ucUserValidation.UserControlNextArg e)
        {
            try
            {
                //not saving data beacause only single screen for this wizard
                ContentPlaceHolder cph = (ContentPlaceHolder)this.Page.Master.FindControl("ContentPlaceHolder1");
                Wizard wzMain = (Wizard)cph.FindControl("wzMain");
                wzMain.ActiveStepIndex = 1; //last step is view only mode
                BindEquipmentWriteGridUsingXML();
            }
            catch
            { }

        }
        /// <summary>
        /// Clears the data layer's session state, then loads equipment for status 0 and the session
        /// branch. Column 0 of the result becomes the item value and column 1 the text. A failure
        /// is swallowed and leaves the list unfilled.
        /// </summary>
        private void FillEquipment()
        {
            CALVIVIO_DataLayer db = new CALVIVIO_DataLayer();
            db.ClearSessionDB();
            List<SqlParameter> sqlParamList = new List<SqlParameter>();
            DataSet ds = new DataSet();
            try
            {
                sqlParamList.Add(objGeneralFunction.GetSqlParameter("@EquipmentStatus", 0, SqlDbType.BigInt, 0, ParameterDirection.Input));
                sqlParamList.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));//Branch
                

                ds = db.GetDataSet("EquipmentMaster_Populate", sqlParamList.ToArray(), "");
                ddlEquipmentList.DataSource = ds.Tables[0];
                ddlEquipmentList.DataTextField = ds.Tables[0].Columns[1].ToString();
                ddlEquipmentList.DataValueField = ds.Tables[0].Columns[0].ToString();
                ddlEquipmentList.DataBind();
                // The placeholder sits at index 0, and ddlEquipmentList_SelectedIndexChanged reads
                // SelectedIndex 0 as no selection.
                ddlEquipmentList.Items.Insert(0, "Select Equipment");
            }
            catch
            {
            }
        }
        protected void ddlEquipment_SelectedIndexChanged(object sender, EventArgs e)
        {
        }
        /// <summary>
        /// Builds the running-hours grid for the selected equipment. The database gives each
        /// component's row id, name and set run hours, and ~/XMLData/RUNNINGHOURS/{equipment
        /// id}_RUNNINGHOURS.xml gives its last value and run hours, both decrypted. Rows come out
        /// in the XML file's order. For example, equipment value 12 reads 12_RUNNINGHOURS.xml.
        /// </summary>
        private void GetEquipmentRunningHours()
        {
            dtlstRunningHours.Visible = true;
            ucUserValidation.Visible = true;
            CALVIVIO_DataLayer db = new CALVIVIO_DataLayer();
            List<SqlParameter> sqlParamList = new List<SqlParameter>();
            DataSet ds = new DataSet();
            sqlParamList.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", ddlEquipmentList.SelectedValue, SqlDbType.BigInt, 0, ParameterDirection.Input));
            ds = db.GetDataSet("Get_Equipment_RunningHours", sqlParamList.ToArray(), "");


            // Needs at least one database row: Rows[0] is read before the try block, so an empty
            // result throws to the caller. The id stored here is passed to insertintoWriteXML when
            // requests are queued.
            hdnEquipmentId.Value = ds.Tables[0].Rows[0]["EquipmentId"].ToString();


            // Every column is a string, so the grid shows decrypted values exactly as they are
            // stored.
            DataTable dt1 = new DataTable();
            dt1.Columns.Add("EquipmentComponentRunningHoursId", typeof(System.String));
            dt1.Columns.Add("ComponentRunningHoursId", typeof(System.String));
            dt1.Columns.Add("Name", typeof(System.String));
            dt1.Columns.Add("Value", typeof(System.String));
            dt1.Columns.Add("SetRunHours", typeof(System.String));
            dt1.Columns.Add("RunHours", typeof(System.String));
            dt1.AcceptChanges();

            DataSet xmlDs = new DataSet();

            try
            {
                xmlDs.ReadXml(Server.MapPath("~/XMLData/RUNNINGHOURS/" + ddlEquipmentList.SelectedValue + "_RUNNINGHOURS.xml"));


                for (int i = 0; i < xmlDs.Tables[0].Rows.Count; i++)
                {
                    dt1.Rows.Add();

                    // The id is put into the filter unquoted, so it is compared as a number. Each
                    // component in the XML must have a matching database row, because drowarr[0]
                    // is read without a check.
                    DataRow[] drowarr = ds.Tables[0].Select("ComponentRunningHoursId=" + xmlDs.Tables[0].Rows[i]["ComponentRunningHoursId"]);

                        dt1.Rows[i]["EquipmentComponentRunningHoursId"] = drowarr[0]["EquipmentComponentRunningHoursId"].ToString();
                        dt1.Rows[i]["ComponentRunningHoursId"] = xmlDs.Tables[0].Rows[i]["ComponentRunningHoursId"].ToString();
                        dt1.Rows[i]["Name"] = drowarr[0]["Name"].ToString();
                        // In the XML only LastValue and RunHours are decrypted; the name and set
                        // run hours come from the database as they are.
                        dt1.Rows[i]["Value"] = clsCryptography.Decrypt(xmlDs.Tables[0].Rows[i]["LastValue"].ToString());
                        dt1.Rows[i]["SetRunHours"] = drowarr[0]["SetRunHours"].ToString();
                        dt1.Rows[i]["RunHours"] = clsCryptography.Decrypt(xmlDs.Tables[0].Rows[i]["RunHours"].ToString());
                }

                dtlstRunningHours.DataSource = dt1;
                dtlstRunningHours.DataBind();

                ds.Dispose();
                dt1.Dispose();
                xmlDs.Dispose();

            }
            catch (Exception ex)
            {
                // If the file is missing or a component has no database match, the grid falls back
                // to the raw database rows, without the XML values.
                if (ds == null)
                {
                    ucUserValidation.Visible = false;
                    dtlstRunningHours.Visible = false;
                }
                else
                {
                    dtlstRunningHours.DataSource = ds;
                    dtlstRunningHours.DataBind();
                }
            }
        }
        protected void chkAccess_CheckedChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Keeps txtRunningHoursIds as a comma-terminated list of each ticked row's Cells[1] text.
        /// Ticking rows "5" and then "7" gives "5,7,"; unticking "5" removes "5," at its first
        /// position, giving "7,". Password and comment validation is required only while the list
        /// is non-empty.
        /// </summary>
        protected void chkReset_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                GridViewRow row = (GridViewRow)((CheckBox)sender).NamingContainer;
                if (row == null)
                    return;

                CheckBox chkAccess = (CheckBox)dtlstRunningHours.Rows[row.RowIndex].FindControl("chkReset");
                string val = row.Cells[1].Text;


                if (chkAccess.Checked)
                {

                    // "0" or an empty string both count as an empty list, so the first id is not
                    // prefixed.
                    if (txtRunningHoursIds.Text == "0" || txtRunningHoursIds.Text == "")
                        txtRunningHoursIds.Text = val + ",";
                    else
                        txtRunningHoursIds.Text = txtRunningHoursIds.Text + val + ",";

                }
                else
                {
                    txtRunningHoursIds.Text = (txtRunningHoursIds.Text).Remove(txtRunningHoursIds.Text.IndexOf(val), (val.Length) + 1);


                }

                if (txtRunningHoursIds.Text == String.Empty)
                {
                    UpdatePasswordCommentValidation(false);
                }
                else
                {
                    UpdatePasswordCommentValidation(true);
                }
            }
            catch
            { }
        }
        /// <summary>
        /// Adds or removes the HTML required attribute on the validation control's password box and
        /// comment area, and sets its hdnValidation to "1" or "0". It expects all three controls to
        /// exist inside ucUserValidation.
        /// </summary>
        protected void UpdatePasswordCommentValidation(bool blnValidation)
        {
            TextBox txtPassword = (TextBox)ucUserValidation.FindControl("txtPassword");
            HtmlTextArea txtComments = (HtmlTextArea)ucUserValidation.FindControl("txtComments");
            HiddenField hdnValidation = (HiddenField)ucUserValidation.FindControl("hdnValidation");

            if (blnValidation == false)
            {
                txtPassword.Attributes.Remove("required");
                txtComments.Attributes.Remove("required");
                hdnValidation.Value = "0";
            }
            else
            {
                txtPassword.Attributes.Add("required", "required");
                txtComments.Attributes.Add("required", "required");
                hdnValidation.Value = "1";
            }
        }
        /// <summary>
        /// For each ticked row in grdWriteEvents, marks the row at the same index of the cached
        /// ViewState table as CANCELED and writes a PENDING to CANCELLED audit row. The indexes
        /// line up because the grid was bound from that same sorted table. If nothing is ticked,
        /// only an alert is shown and the file is not touched.
        /// </summary>
        protected void btnCancel_Click(object sender, EventArgs e)
        {
            DataTable dt = new DataTable();
            // Set by BindEquipmentWriteGridUsingXML; it holds the table the grid was last bound
            // to.
            DataTable eqwritetable = (DataTable)ViewState["EqWriteTable"];

            // The file's other requests (those the grid doesn't list), kept when the file is rewritten.
            DataSet dsFile = new DataSet();
            dsFile.ReadXml(Server.MapPath("~/XMLData/EquipmentWrite.xml"));
            DataTable Table1 = dsFile.Tables[0];
            // Delete followed by AcceptChanges removes the listed rows outright, so the later
            // Merge cannot bring the old copies back alongside the edited ones.
            foreach (DataRow rowListed in Table1.Select(strResetFilter + " AND CompanyId = '" + Session["BranchId"] + "'")) rowListed.Delete();
            Table1.AcceptChanges();

            bool flag = false;
            int rows = grdWriteEvents.Rows.Count;
            for (int i = 0; i < rows; i++)
            {
                // The per-row try skips a row whose lookup or audit call fails, and the loop goes
                // on; flag is set only once a row has been fully handled.
                try
                {


                    CheckBox chk = (CheckBox)grdWriteEvents.Rows[i].FindControl("chkCancel");
                    if (chk.Checked)
                    {


                        eqwritetable.Rows[i]["Status"] = "CANCELED";

                        //Update Statue Cancel
                        List<SqlParameter> sqlParamList = new List<SqlParameter>();
                        CALVIVIO_DataLayer db = new CALVIVIO_DataLayer();
                        sqlParamList.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", ddlEquipmentList.SelectedValue, SqlDbType.BigInt, 0, ParameterDirection.Input));
                        sqlParamList.Add(objGeneralFunction.GetSqlParameter("@EquipmentName", ddlEquipmentList.SelectedItem.Text, SqlDbType.NVarChar, 50, ParameterDirection.Input));
                        sqlParamList.Add(objGeneralFunction.GetSqlParameter("@Parameter", eqwritetable.Rows[i]["SettingParameterLabel"].ToString() + " CANCELLED", SqlDbType.NVarChar, 150, ParameterDirection.Input));
                        sqlParamList.Add(objGeneralFunction.GetSqlParameter("@ParameterOldValue", "PENDING", SqlDbType.NVarChar, 255, ParameterDirection.Input));
                        sqlParamList.Add(objGeneralFunction.GetSqlParameter("@ParameterNewValue", "CANCELLED", SqlDbType.NVarChar, 255, ParameterDirection.Input));
                        sqlParamList.Add(objGeneralFunction.GetSqlParameter("@Comments", string.Empty, SqlDbType.NVarChar, 250, ParameterDirection.Input));
                        sqlParamList.Add(objGeneralFunction.GetSqlParameter("@Username", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        sqlParamList.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
                        db.ExecuteSP("EquipmentMasterAuditTrail_Manage", sqlParamList.ToArray());

                        // Also sets the column at position 9, which depends on the column order of
                        // the table read from the file.
                        eqwritetable.Rows[i][9] = "CANCELED";

                        eqwritetable.AcceptChanges();
                        flag = true;
                    }

                }
                catch
                {

                }

            }
            if (flag == false)
            {
                objGeneralFunction.BootBoxAlert("PLEASE SELECT ROW FIRST!!", this.Page);
            }
            else
            {
                // Copy gives a separate table, so the merge below leaves the ViewState table
                // unchanged.
                dt = eqwritetable.Copy();

                try
                {
                    // The listed rows, with their cancellations, are merged with the file's other
                    // rows before the whole file is overwritten.
                    dt.Merge(Table1);
                    dt.WriteXml(Server.MapPath("~/XMLData/EquipmentWrite.xml"));
                }
                catch (Exception ex)
                {
                }

                // Rebinding prunes old entries again and re-reads the file just written.
                BindEquipmentWriteGridUsingXML();
            }
        }

        /// <summary>
        /// Sets Status to "Cancel" on the row whose EquipmentMasterWriteId matches, then rewrites
        /// the whole file. A missing file, a missing row or a write error is swallowed.
        /// </summary>
        protected void CancelStausInXML(string WriteId)
        {
            try
            {
                DataSet ds = new DataSet();
                ds.ReadXml(Server.MapPath("~/XMLData/EquipmentWrite.xml"));

                DataRow[] foundRows;
                foundRows = ds.Tables[0].Select("EquipmentMasterWriteId=" + WriteId);

                //update the specific rows
                foundRows[0]["Status"] = "Cancel";

                ds.WriteXml(Server.MapPath("~/XMLData/EquipmentWrite.xml"));
            }
            catch
            {
            }
        }
        /// <summary>
        /// First prunes old entries, then reads EquipmentWrite.xml and keeps the reset-type rows
        /// for the session branch, newest first. A missing file, a file with no tables or no
        /// reset-type rows binds an empty grid. If reset rows exist but none belong to the branch,
        /// an empty table is cached and bound. On error it alerts and hides the cancel button.
        /// </summary>
        protected void BindEquipmentWriteGridUsingXML()
        {
            GetUpdatedWriteEvents();
            try
            {
                CALVIVIO_DataLayer db = new CALVIVIO_DataLayer();
                DataTable dt = new DataTable();
                DataTable dtWriteEvents = new DataTable();
                DataSet ds = new DataSet();

                if (File.Exists(Server.MapPath("~/XMLData/EquipmentWrite.xml")) == true)
                {
                    ds.ReadXml(Server.MapPath("~/XMLData/EquipmentWrite.xml"));

                    if (ds.Tables.Count > 0)
                    {
                        DataRow[] results = ds.Tables[0].Select(strResetFilter);


                        DataTable FilteredWriteEvents = ds.Tables[0].Clone();
                        if (results.ToList().Count > 0)
                        {

                            for (int i = 0; i < results.ToList().Count; i++)
                            {
                                // The branch is compared here in code, with string equality
                                // against Session["BranchId"], rather than in the Select filter.
                                if (results[i]["CompanyId"].ToString() == Session["BranchId"].ToString())
                                {
                                    FilteredWriteEvents.Rows.Add(results[i].ItemArray);
                                }
                            }
                            DataView dv = FilteredWriteEvents.DefaultView;
                            dv.Sort = "LogDatetime DESC";
                            DataTable dtSorted = dv.ToTable();

                            // btnCancel_Click reads this cached table by grid row index, so it
                            // must be the exact table bound below.
                            ViewState["EqWriteTable"] = dtSorted;
                            grdWriteEvents.DataSource = dtSorted;
                            grdWriteEvents.DataBind();
                            db = null;
                            ds.Dispose();

                        }
                        else
                        {
                            grdWriteEvents.DataSource = null;
                            grdWriteEvents.DataBind();
                        }

                    }

                    else
                    {
                        grdWriteEvents.DataSource = null;
                        grdWriteEvents.DataBind();
                    }
                }
                else
                {
                    grdWriteEvents.DataSource = null;
                    grdWriteEvents.DataBind();
                }

            }
            catch (Exception ex)
            {
                objGeneralFunction.BootBoxAlert("ERROR EXECUTING SEARCH RECORDS. PLEASE CONTACT ADMINISTRATOR", this.Page);
                grdWriteEvents.DataSource = null;
                grdWriteEvents.DataBind();
                btnCancel.Visible = false;
            }
        }
        /// <summary>
        /// Removes request entries whose LogDateTime is more than one day before today's midnight,
        /// then rewrites the file even if nothing was removed. An entry from two days ago at 10:00
        /// is 1.58 days old and is removed; one from yesterday at 08:00 is 0.67 days old and is
        /// kept. Entries whose dates don't parse are kept. Any error, including a missing file, is
        /// swallowed.
        /// </summary>
        private void GetUpdatedWriteEvents()
        {
            try
            {
                DataSet dsWriteEventsResult = new DataSet();
                dsWriteEventsResult.ReadXml(Server.MapPath("~/XMLData/EquipmentWrite.xml"));

                if (dsWriteEventsResult.Tables.Count > 0)
                {
                    for (int i = 0; i < dsWriteEventsResult.Tables[0].Rows.Count; i++)
                    {
                        // The site writes dd-MM-yyyy HH:mm:ss, the server service yyyy-MM-dd HH:mm:ss.
                        DateTime logdatetime1;
                        // Invariant culture, so the parse does not depend on the server's locale
                        // settings.
                        if (!DateTime.TryParseExact(dsWriteEventsResult.Tables[0].Rows[i]["LogDateTime"].ToString(), new[] { "dd-MM-yyyy HH:mm:ss", "yyyy-MM-dd HH:mm:ss" }, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out logdatetime1))
                            continue;
                        if ((DateTime.Today - logdatetime1).TotalDays > 1)
                        {
                            // AcceptChanges removes the deleted row at once and shifts later rows
                            // down, so i-- re-checks the row that moved into this index.
                            dsWriteEventsResult.Tables[0].Rows[i].Delete();
                            dsWriteEventsResult.Tables[0].AcceptChanges();
                            i--;

                        }
                    }
                    dsWriteEventsResult.WriteXml(Server.MapPath("~/XMLData/EquipmentWrite.xml"));
                }

                dsWriteEventsResult.Dispose();
                dsWriteEventsResult = null;
            }
            catch
            {

            }
        }

        /// <summary>
        /// Rebuilding the grid loses the ticked state, so the ticked ids are saved first and the
        /// rows are re-ticked after the refresh. Saved "3,8," splits into "3", "8" and a trailing
        /// "", and the empty entry matches no non-empty label. txtRunningHoursIds is not changed
        /// here.
        /// </summary>
        protected void tmrRunningHours_Tick(object sender, EventArgs e)
        {
            string runhoursids = "";
            for (int i = 0; i < dtlstRunningHours.Rows.Count; i++)
            {
                CheckBox chkAccess = (CheckBox)dtlstRunningHours.Rows[i].FindControl("chkReset");
                Label lblHoursId = (Label)dtlstRunningHours.Rows[i].FindControl("lblHoursId");
                if (chkAccess.Checked)
                {
                    runhoursids = runhoursids + lblHoursId.Text + ",";
                }
            }

            hdnchkHoursId.Value = runhoursids;
            GetEquipmentRunningHours();

            if (hdnchkHoursId.Value != string.Empty)
            {
                if (dtlstRunningHours.Rows.Count != 0)
                {
                    for (int i = 0; i < dtlstRunningHours.Rows.Count; i++)
                    {
                        for(int j =0; j < hdnchkHoursId.Value.Split(',').Length;j++)
                        {
                            Label lblCheckedHoursId = (Label)dtlstRunningHours.Rows[i].FindControl("lblHoursId");
                            if(lblCheckedHoursId.Text  == hdnchkHoursId.Value.Split(',')[j])
                            {
                                CheckBox chkAccess = (CheckBox)dtlstRunningHours.Rows[i].FindControl("chkReset");
                                chkAccess.Checked = true;
                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The placeholder at index 0 stops the timer, hides the grid and validation control, and
        /// clears the grid; any real choice records its value in hdnRecordId and loads the grid.
        /// Exceptions, including a failed load, are swallowed.
        /// </summary>
        protected void ddlEquipmentList_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                if (ddlEquipmentList.SelectedIndex > 0)
                {
                    dtlstRunningHours.Visible = true;
                    tmrRunningHours.Enabled = true;
                    //Refrect User Control if Table is Loaded

                    ucUserValidation.Visible = true;

                    hdnRecordId.Value = ddlEquipmentList.SelectedValue;
                    GetEquipmentRunningHours();
                }
                else
                {
                    tmrRunningHours.Enabled = false;
                    dtlstRunningHours.Visible = false;
                    ucUserValidation.Visible = false;
                    dtlstRunningHours.DataSource = null;
                    dtlstRunningHours.DataBind();
                }

            }
            catch
            {

            }
        }

        /// <summary>
        /// Colours the value cell red for OFF, OPEN or LOW and green otherwise. The run-hours cell
        /// turns red only when run hours exceed set run hours: set 1000 and run 1200 is red, and
        /// equal values are green. If either value is empty, the cell is green.
        /// </summary>
        protected void dtlstRunningHours_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                

                // FindControl searches the cell's naming container, which is the row, so the
                // labels are found even if they sit in other cells.
                Label lblValue = e.Row.Cells[4].FindControl("lblValue") as Label;
                Label lblRunHours = e.Row.Cells[4].FindControl("lblRunHours") as Label;
                Label lblSetRunHours = e.Row.Cells[4].FindControl("lblSetRunHours") as Label;
                if (lblValue.Text == "OFF" || lblValue.Text == "OPEN" || lblValue.Text == "LOW")
                {
                    e.Row.Cells[4].BackColor = System.Drawing.ColorTranslator.FromHtml("#ff4b4b");
                    e.Row.Cells[4].ForeColor = Color.White;
                }
                else
                {
                    e.Row.Cells[4].BackColor = System.Drawing.ColorTranslator.FromHtml("#27AE60");
                    e.Row.Cells[4].ForeColor = Color.White;
                }


                if (lblSetRunHours.Text != "" && lblRunHours.Text !="")
                {
                    // Both labels must hold integer text, because Convert.ToInt32 throws on
                    // anything else.
                    if (Convert.ToInt32(lblSetRunHours.Text) < Convert.ToInt32(lblRunHours.Text))
                    {
                        e.Row.Cells[6].BackColor = System.Drawing.ColorTranslator.FromHtml("#ff4b4b");
                        e.Row.Cells[6].ForeColor = System.Drawing.Color.White;
                    }
                    else
                    {
                        e.Row.Cells[6].BackColor = System.Drawing.ColorTranslator.FromHtml("#27AE60");
                        e.Row.Cells[6].ForeColor = System.Drawing.ColorTranslator.FromHtml("#FFFFFFFF");
                    }
                }
                else
                {
                    e.Row.Cells[6].BackColor = System.Drawing.ColorTranslator.FromHtml("#27AE60");
                    e.Row.Cells[6].ForeColor = System.Drawing.ColorTranslator.FromHtml("#FFFFFFFF");
                }
            }
        }

        /// <summary>
        /// Rebinding also prunes old entries, so a refresh can drop requests that have aged past a
        /// day.
        /// </summary>
        protected void btnRefresh_Click(object sender, EventArgs e)
        {
            BindEquipmentWriteGridUsingXML();
        }
    }
}
