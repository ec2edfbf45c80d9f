/*
 * Lists a branch's equipment records in a grid, filtered by the status chosen in a radio list, and
 * saves a status change for the rows the user checks. Checking a row appends its ID to
 * txtEquipmentIds and makes the password and comments in the ucUserValidation control required.
 * That control's login event then runs the save through UserControlLogin and btnAction_Click. The
 * save checks route access, that something is selected, and a limit of 16 items. It then calls
 * EquipmentStatus_Update once per checked row. On success it queues a service restart entry,
 * rebinds the status-0 list and resets the form. All data access goes through CALVIVIO_DataLayer
 * stored procedure calls, using session values for branch, user and company.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Collections.Generic;
using System.Data.SqlClient;
using TalveNor.User_Controls;
using System.Data;

namespace TalveNor.ICDAS_3_0.Configuration
{
    public partial class EquipmentAction : System.Web.UI.Page
    {
        GeneralFunction objGeneralFunction = new GeneralFunction();
        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                // The handler is attached on every load, not only the first, because event wiring
                // is not kept between requests. Without it the login control's submit would not
                // reach the save.
                ucUserValidation.UserControlLogin += new EventHandler<ucUserValidation.UserControlLoginArg>(UserControlLogin);

                lblFormTitle.Text = objGeneralFunction.GetFormTitle();
                CALVIVIO_DataLayer objCALVIVIODataLayer = new CALVIVIO_DataLayer();
                objCALVIVIODataLayer.ClearSessionDB();

                // On the first request the grid shows the status-0 list. The password starts
                // without the required attribute, so nothing is demanded until a row is checked.
                if (!IsPostBack)
                {
                    BindEquipmentAction(0);
                    TextBox txtPassword = (TextBox)ucUserValidation.FindControl("txtPassword");
                    txtPassword.Attributes.Remove("required");
                    HtmlTextArea txtComments = (HtmlTextArea)ucUserValidation.FindControl("txtComments");

                }
                // This runs on postbacks too, so the control's next button stays hidden and its
                // button reads Save on every response.
                Button btnNext = (Button)ucUserValidation.FindControl("btnNext");
                btnNext.Visible = false;
                ucUserValidation.strButtonText = "Save";
            }
            catch
            {
            }

        }
        private void UserControlLogin(object sender, ucUserValidation.UserControlLoginArg e)
        {
            hdnComments.Value = e.strUserComments;
            btnAction_Click(hdnComments.Value);
        }
        /// <summary>
        /// Finds the validation control through the master page's ContentPlaceHolder1, then loads
        /// the session branch's records with the given status into the grid.
        /// </summary>
        protected void BindEquipmentAction(int EquipmentStatus)
        {
            try
            {
                ContentPlaceHolder cph = (ContentPlaceHolder)this.Page.Master.FindControl("ContentPlaceHolder1");
                UserControl ucUserValidation = (UserControl)cph.FindControl("ucUserValidation");
                Button btnNext = (Button)ucUserValidation.FindControl("btnContinue");
                grdEquipmentAction.Visible = true;
                dvNodata.Visible = false;
                CALVIVIO_DataLayer objCALVIVIODataLayer = new CALVIVIO_DataLayer();
                DataSet dsEquipmentAction = new DataSet();
                List<SqlParameter> objSpar1 = new List<SqlParameter>();
                objSpar1.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", 0, SqlDbType.BigInt, 0, ParameterDirection.Input));
                objSpar1.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                objSpar1.Add(objGeneralFunction.GetSqlParameter("@EquipmentStatus", EquipmentStatus, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                // If Session["BranchId"] is missing, ToString throws above and the empty catch
                // below ends the bind. The grid keeps its earlier data but is set visible.
                dsEquipmentAction = objCALVIVIODataLayer.GetDataSet("EquipmentMaster_List", objSpar1.ToArray(), "");
                if (dsEquipmentAction.Tables[0].Rows.Count > 0)
                {
                    grdEquipmentAction.DataSource = dsEquipmentAction.Tables[0];
                    grdEquipmentAction.DataBind();
                }
                else
                {
                    // When there are no rows, the grid is hidden.
                    grdEquipmentAction.Visible = false;
                }
            }
            catch
            {
            }

        }
        protected void rdBtn_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // For example, the value "1" reloads the grid with status-1 records. A value that
                // does not convert throws, the exception is ignored, and the grid is unchanged.
                BindEquipmentAction(Convert.ToInt16(rdBtn.SelectedValue));
            }
            catch
            {
            }
        }
        protected void btnAction_Click(string Comments)
        {
            CALVIVIO_DataLayer objCALVIVIODataLayer = new CALVIVIO_DataLayer();
            bool blnCheck = false;
            int EquipmentStatus = 0;
            int ParameterOldValue = 0;
            string oMessage = string.Empty;
            long RecordId = 0;
            try
            {
                // The fourth character of the route's Access value is the flag checked here, and
                // "0" blocks the change. If the value is shorter than four characters, Substring
                // throws and the catch below ends the save with the error's message.
                if (Page.RouteData.Values["Access"].ToString().Substring(3, 1) == "0")
                {
                    objGeneralFunction.BootBoxAlert("ACCESS DENINED", Page);
                    return;
                }
                // txtEquipmentIds is filled by chkRecordId_CheckedChanged. This check reads only
                // that text, while blnCheck later checks the grid rows themselves.
                if (txtEquipmentIds.Text.ToString() == string.Empty)
                {
                    objGeneralFunction.BootBoxAlert("PLEASE SELECT AT LEAST ONE EQUIPMENT", Page);
                    return;
                }
                // The stored active count is checked when activating, that is on tab "1" (the items
                // not active). The count of checked rows below is a separate check.
                if (rdBtn.SelectedValue == "1")
                {
                    if (IsSixActiveEquipments())
                    {
                        objGeneralFunction.BootBoxAlert("CAN NOT ACTIVE MORE THEN 16 EQUIPMENT", Page);
                        return;
                    }
                }


                Button btnNext = (Button)ucUserValidation.FindControl("btnContinue");
                HtmlTextArea txtComments = (HtmlTextArea)ucUserValidation.FindControl("txtComments");
                // Tab "0" lists active items (status 0), so the checked ones are set to 1, not
                // active; tab "1" sets them to 0. ParameterOldValue stores the status being replaced.
                if (rdBtn.SelectedValue == "0")
                {
                    EquipmentStatus = 1;
                    ParameterOldValue = 0;
                }
                else
                {
                    EquipmentStatus = 0;
                    ParameterOldValue = 1;
                }
                int lastIndex = grdEquipmentAction.Rows.Count - 1;

                int Actrec = 0;
                if (rdBtn.SelectedValue == "1")
                {
                    // Actrec counts checked rows in grid order and stops at the first one past 16.
                    // With 17 checked rows, the alert shows when the 17th is counted and nothing
                    // is saved.
                    for (int i = 0; i <= lastIndex; i++)
                    {
                        CheckBox chkSelectedForExport = (CheckBox)grdEquipmentAction.Rows[i].FindControl("chkRecordId");
                        if (chkSelectedForExport.Checked)
                        {
                            Actrec++;
                        }
                        if (Actrec > 16)
                        {
                            objGeneralFunction.BootBoxAlert("CAN NOT ACTIVE MORE THEN 16 EQUIPMENT", Page);
                            return;
                        }
                    }
                }
                 

                // Each checked row sends its own update, with cells 1, 2 and 3 taken as the ID,
                // name and IP. A row whose call returns RecordId 0 gets its own alert, and the
                // loop goes on to the next row.
                for (int i = 0; i <= lastIndex; i++)
                {
                    CheckBox chkSelectedForExport = (CheckBox)grdEquipmentAction.Rows[i].FindControl("chkRecordId");
                    if (chkSelectedForExport.Checked)
                    {
                        blnCheck = true;
                        List<SqlParameter> objSpar1 = new List<SqlParameter>();
                        objSpar1.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", grdEquipmentAction.Rows[i].Cells[1].Text, SqlDbType.BigInt, 0, ParameterDirection.Input));
                        objSpar1.Add(objGeneralFunction.GetSqlParameter("@EquipmentName", grdEquipmentAction.Rows[i].Cells[2].Text, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        objSpar1.Add(objGeneralFunction.GetSqlParameter("@EquipmentIP", grdEquipmentAction.Rows[i].Cells[3].Text, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        objSpar1.Add(objGeneralFunction.GetSqlParameter("@EquipmentStatus", EquipmentStatus, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        objSpar1.Add(objGeneralFunction.GetSqlParameter("@LoginComments", hdnComments.Value, SqlDbType.NVarChar, 255, ParameterDirection.Input));
                        objSpar1.Add(objGeneralFunction.GetSqlParameter("@ParameterOldValue", ParameterOldValue, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        
                        objSpar1.Add(objGeneralFunction.GetSqlParameter("@Username", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        objSpar1.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 1000, ParameterDirection.Output));
                        objSpar1.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));

                        // oMessage and RecordId are overwritten by each call, so after the loop
                        // they hold only the last checked row's result.
                        objCALVIVIODataLayer.ExecuteSP("EquipmentStatus_Update", objSpar1.ToArray(), out oMessage, out RecordId);
                        if (RecordId == 0)
                            objGeneralFunction.BootBoxAlert(oMessage, Page);


                    }
                }


                // This block depends on the last call alone. For example, with three checked rows
                // where only the last fails, two rows are updated but the restart entry and the
                // reset are skipped.
                if (RecordId > 0)
                {
                    objGeneralFunction.BootBoxAlert(oMessage, Page);

                    // This writes one "Restart Local Service" entry per save, not per row, tagged
                    // with the company code from the session.
                    objGeneralFunction.insertintoWriteXML("0", "0", "", "", "", "Restart Local Service", "1", "LSR", "", HttpContext.Current.Session["CompanyCode"].ToString());

                    // After a success the grid goes back to the status-0 list, and the radio list
                    // is set to "0" to match. The comments are cleared and the password and
                    // comments are no longer required.
                    BindEquipmentAction(0);
                    hdnRecordIds.Value = "";
                    rdBtn.SelectedValue = "0";
                    txtComments.InnerText = "";
                   
                    UpdatePasswordCommentValidation(false);
                }
                // blnCheck stays false when txtEquipmentIds has text but no grid row is checked,
                // for example after the grid was rebound.
                if (!blnCheck)
                {
                    objGeneralFunction.BootBoxAlert("PLEASE SELECT ATLEAST ONE RECORD FROM GRID", Page);
                    return;
                }
            }
            catch (Exception ex)
            {
                objGeneralFunction.GenerateError(this.Page, "btnAction_Click", ex.Message);
            }


        }

        protected void chkRecordId_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                // The checkbox's NamingContainer is its grid row, which gives the row index and
                // the ID in cell 1.
                var grdRow = (GridViewRow)((CheckBox)sender).NamingContainer;
                if (grdRow == null)
                    return;

                CheckBox chkRecordId = (CheckBox)grdEquipmentAction.Rows[grdRow.RowIndex].FindControl("chkRecordId");
                string RecordId = grdRow.Cells[1].Text;
                if (chkRecordId.Checked)
                {
                    // The list holds IDs that each end with a comma. Checking 12 and then 15 gives
                    // "12,15,". A value of "0" is treated the same as empty.
                    if (txtEquipmentIds.Text == "0" || txtEquipmentIds.Text == "")
                        txtEquipmentIds.Text = RecordId + ",";
                    else
                        txtEquipmentIds.Text = txtEquipmentIds.Text + RecordId + ",";
                }
                else
                {
                    // The leading comma lets the first ID match ",ID," like the others. The match
                    // index in the prefixed string equals the ID's start in the original.
                    // Unchecking 15 in "12,15," finds index 3 and removes three characters,
                    // leaving "12,".
                    int recordIndex = ("," + txtEquipmentIds.Text).IndexOf("," + RecordId + ",");
                    if (recordIndex >= 0)
                        txtEquipmentIds.Text = txtEquipmentIds.Text.Remove(recordIndex, RecordId.Length + 1);
                }

                // Password and comments are required only while at least one ID is listed.
                if (txtEquipmentIds.Text == string.Empty)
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
        /// Adds or removes the HTML required attribute on both fields and sets hdnValidation to "1"
        /// or "0" to match.
        /// </summary>
        protected void UpdatePasswordCommentValidation(Boolean blnValidation)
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
        /// Reads the branch's active count from EquipmentMaster_CheckActiveEquipment. It returns
        /// false when that call gives no rows.
        /// </summary>
        protected bool IsSixActiveEquipments()
        {
            bool blnSixAtiveEquip = false;

            CALVIVIO_DataLayer objCALVIVIODataLayer = new CALVIVIO_DataLayer();
            DataSet dtValidate = new DataSet();

            SqlParameter[] objSpar1 = new SqlParameter[1];
            objSpar1[0] = new SqlParameter("@hdnBranchId", SqlDbType.BigInt);
            // The branch is read before the try, so a missing session value throws straight to the
            // caller.
            objSpar1[0].Value = Session["BranchId"].ToString();


            try
            {
                dtValidate = objCALVIVIODataLayer.GetDataSet("EquipmentMaster_CheckActiveEquipment", objSpar1, "");

                if (dtValidate.Tables[0].Rows.Count > 0)
                {
                     
                    // This is true when the branch already has 16 active items in the database.
                    if (Convert.ToInt64(dtValidate.Tables[0].Rows[0]["ActiveEquipment"].ToString()) >= 16)
                    {
                        blnSixAtiveEquip = true;
                    }
                }
            }
            catch (Exception ex)
            {
                // This rethrows to the caller, whose catch ends the save with the error's message.
                throw ex;
            }

            return blnSixAtiveEquip;
        }
    }
}
