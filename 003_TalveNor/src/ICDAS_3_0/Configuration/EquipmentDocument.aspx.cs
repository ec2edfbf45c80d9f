/*
 * Shows a two-step wizard: step 0 holds a search grid, and step 1 shows one equipment record and
 * the document files uploaded for it. A grid double-click or a toolbar edit loads the record
 * through EquipmentMaster_List and stores its id and name in Session["DocEquipmentId"] and
 * Session["DocEquipmentName"]. Uploads and deletions work on files in ~/UploadDocuments/ named
 * with that id as a prefix, and each one is logged through EquipmentMasterAuditTrail_Manage. After
 * each change the file grid is rebuilt by scanning the folder. The upload, delete and refresh
 * handlers read those session keys, so a record must be loaded first, or calling ToString on the
 * missing value throws.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.IO;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using AjaxControlToolkit;

namespace TalveNor.ICDAS_3_0.Configuration
{
    public partial class Equipment_Document : System.Web.UI.Page
    {
        #region private variable declarations
        /// <summary>
        /// Shared helper used for form titles, SQL parameters, alerts and error reporting.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();
        /// <summary>
        /// Page-level data layer; the methods below each create and use their own local instance
        /// instead.
        /// </summary>
        CALVIVIO_DataLayer dtLayer = new CALVIVIO_DataLayer();
        #endregion

        #region private veribale function
        protected void Page_Load(object sender, EventArgs e)
        {
            // The handlers are attached on every request, postbacks included, because event
            // subscriptions are not kept between requests and must exist before the user controls
            // raise their events.
            ucSearchGrid.GridDoubleClick += new EventHandler<User_Controls.ucSearchGrid.GridDoubleClickArgs>(Grid_DoubleClick);
            ucToolBar.ToolBarEdit += new EventHandler<User_Controls.ucToolBar.ToolBarEditArg>(Tool_BarEdit);

            ContentPlaceHolder content = (ContentPlaceHolder)Page.Master.FindControl("ContentPlaceHolder1");
            UserControl ucContent = (UserControl)content.FindControl("ucToolBar");

            CALVIVIO_DataLayer dtLayer = new CALVIVIO_DataLayer();
            // Runs on every request, before the first-load check.
            dtLayer.ClearSessionDB();

            // Title and toolbar buttons are set only on the first request; on postbacks the
            // controls keep them through view state.
            if (!IsPostBack)
            {
                lblFormTitle.Text = objGeneralFunction.GetFormTitle();
                ucToolBar.SetToolBarButtons();
            }
        }

        /// <summary>
        /// Marks the anchor of the active wizard step as selected and all others as disabled; step
        /// index i maps to anchor aStep(i+1), so ActiveStepIndex 1 gives aStep2 "selected" and
        /// aStep1 "disabled". A missing anchor throws on the cast result and is reported through
        /// GenerateError under the name of the step-change handler.
        /// </summary>
        protected void SetStepHighlight()
        {
            try
            {
                for (int i = 0; i < wzMain.WizardSteps.Count; i++)
                {
                    HtmlAnchor ancStep = ((HtmlAnchor)(Master.FindControl("ContentPlaceHolder1")).FindControl("aStep" + (i + 1).ToString()));
                    if (wzMain.ActiveStepIndex == i)
                    {
                        ancStep.Attributes.Add("class", "selected");
                    }
                    else
                    {
                        ancStep.Attributes.Add("class", "disabled");
                    }
                }
            }
            catch (Exception ex)
            {
                objGeneralFunction.GenerateError(this.Page, "wzMain_ActiveStepChanged", ex.Message);
            }
        }

        /// <summary>
        /// Keeps the selected record ids and row index in hidden fields, then opens the details
        /// step and loads the record whose key is the text of the row's second cell.
        /// </summary>
        private void Grid_DoubleClick(object sender, User_Controls.ucSearchGrid.GridDoubleClickArgs e)
        {
            this.txtEquipmentName.Focus();
            hdnRecordIds.Value = e.RecordIds;
            hdnRowIndex.Value = e.RowIndex.ToString();
            // The step must be set before DisplayOperation, which hides the navigation buttons
            // only when step index 1 is active.
            wzMain.ActiveStepIndex = 1;
            DisplayOperation(e.grRow.Cells[1].Text);
        }

        /// <summary>
        /// Same path as a grid double-click, but the row index is fixed at "0" and any exception is
        /// ignored.
        /// </summary>
        private void Tool_BarEdit(object sender, User_Controls.ucToolBar.ToolBarEditArg e)
        {
            try
            {
                this.txtEquipmentName.Focus();
                hdnRecordIds.Value = e.RecordId;
                hdnRowIndex.Value = "0";
                wzMain.ActiveStepIndex = 1;
                DisplayOperation(e.RecordId);
            }
            catch { }
        }

        /// <summary>
        /// Loads one equipment record into the details step and the session, then fills the file
        /// grid; if the procedure returns no rows, an alert is shown and the fields keep their old
        /// values.
        /// </summary>
        private void DisplayOperation(string strRecordId)
        {
            if (wzMain.ActiveStepIndex == 1)
            {
                ucToolBar.SetNavigationButton(false);
            }

            List<SqlParameter> Parameters = new List<SqlParameter>();
            // The key is sent as BigInt, so strRecordId must hold a number.
            Parameters.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", strRecordId, SqlDbType.BigInt, 0, ParameterDirection.Input));

            CALVIVIO_DataLayer dtLayer = new CALVIVIO_DataLayer();
            SqlDataReader drReader = dtLayer.GetDataReader("EquipmentMaster_List", Parameters.ToArray());

            if (drReader.HasRows)
            {
                // Each row overwrites the same fields, so if several rows come back, the last one
                // is shown, and the file grid is rebuilt once per row.
                while (drReader.Read())
                {
                    hdnRecordId.Value = drReader["EquipmentMasterId"].ToString();
                    // The upload, delete and refresh handlers read this session value to build
                    // file names and audit rows.
                    Session["DocEquipmentId"] = hdnRecordId.Value;

                    txtEquipmentName.Text = drReader["EquipmentName"].ToString();
                    Session["DocEquipmentName"] = drReader["EquipmentName"].ToString();
                    hdnEquipmentId.Value = drReader["EquipmentId"].ToString();
                    txtEquipmentType.Text = drReader["EquipmentType"].ToString();
                    hdnBiometricIPAddress.Value = drReader["BiometricIPAddress"].ToString();
                    hdnBranchId.Value = drReader["BranchId"].ToString();

                    // Status "0" shows as Active; any other value, empty included, shows as Not
                    // Active.
                    if (drReader["EquipmentStatus"].ToString() == "0")
                        txtStatus.Text = "Active";
                    else
                        txtStatus.Text = "Not Active";

                    txtEquipmentId.Text = drReader["EquipmentId"].ToString();

                    // The grid is filtered by the session id set above, while strRecordId only
                    // decides which prefix is trimmed from the shown names.
                    viewUploadPhoto(strRecordId);
                }
            }
            else
            {
                objGeneralFunction.BootBoxAlert("NO RECORDS TO BE DISPLAYED", this.Page);
            }

            // The reader is closed only after the loop; an exception above leaves it open.
            drReader.Close();
            dtLayer = null;
        }


        #endregion

        /// <summary>
        /// Refreshes the step anchors and toolbar buttons after each wizard step change.
        /// </summary>
        protected void wzMain_ActiveStepChanged(object sender, EventArgs e)
        {
            SetStepHighlight();
            ucToolBar.SetToolBarButtons();
        }

        protected void btnSave_Click(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Saves the uploaded file, then rebuilds the file grid for the current session record.
        /// </summary>
        protected void fuplLogosmall_UploadComplete(object sender, AjaxFileUploadEventArgs e)
        {
            UploadDocuments(e.FileName);
            viewUploadPhoto(Session["DocEquipmentId"].ToString());
        }

        protected void UploadDocuments(string strFileName)
        {
            try
            {
                string path = Server.MapPath("~/UploadDocuments/" + Session["DocEquipmentId"] + "_" + Path.GetFileName(strFileName));
                objGeneralFunction.BootBoxAlert(path, Page);
                // The file is written before the audit row, so a failing audit call still leaves
                // the file on disk.
                fuplLogosmall.SaveAs(path);

                
                try
                {
                    List<SqlParameter> objSqlParameter = new List<SqlParameter>();
                    CALVIVIO_DataLayer dtLayer = new CALVIVIO_DataLayer();
                    string straudit_msg = string.Empty;

                    objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", Session["DocEquipmentId"], SqlDbType.BigInt, 0, ParameterDirection.Input));
                    objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentName", Session["DocEquipmentName"], SqlDbType.NVarChar, 50, ParameterDirection.Input));
                    // Upload rows are logged with "EFU" here, while deletions use "EFD", both
                    // under the same procedure.
                    objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@Parameter", "EFU", SqlDbType.NVarChar, 150, ParameterDirection.Input));
                    objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ParameterOldValue", "", SqlDbType.NVarChar, 50, ParameterDirection.Input));
                    objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ParameterNewValue", strFileName, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@Comments", "FILE UPDATED", SqlDbType.NVarChar, 255, ParameterDirection.Input));
                    objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@UserName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    // The output message is declared, but the alert below shows straudit_msg,
                    // which stays empty.
                    objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
                    dtLayer.ExecuteSP("EquipmentMasterAuditTrail_Manage", objSqlParameter.ToArray());
                    objGeneralFunction.BootBoxAlert(straudit_msg, Page);

                }
                catch (Exception)
                {
                    // The rethrow reaches the outer catch, which shows the message as an alert and
                    // skips the grid refresh below.
                    throw;
                }
                viewUploadPhoto(Session["DocEquipmentId"].ToString());
            }
            catch (Exception ex)
            {
                objGeneralFunction.BootBoxAlert(ex.Message, this.Page);
            }
        }

        /// <summary>
        /// Rebuilds the file grid from the files in ~/UploadDocuments/ whose names start with the
        /// session record id. If the folder is missing, nothing is bound and the grid keeps its
        /// earlier rows. An empty EquipmentIds becomes "0" and is used only to trim names and fill
        /// the EquipmentId column.
        /// </summary>
        private void viewUploadPhoto(string EquipmentIds)
        {
          DataSet dsTemp = new DataSet();
          if (!Directory.Exists(Server.MapPath("~/UploadDocuments/")))
          { 
          }
          else
          {
              if (EquipmentIds == string.Empty)
              {
                  EquipmentIds = "0";
              }

              dsTemp.Tables.Add(new DataTable());
              dsTemp.Tables[0].Columns.Add("EquipmentId", typeof(System.String));
              dsTemp.Tables[0].Columns.Add("DocumentCaption", typeof(System.String));
              dsTemp.Tables[0].Columns.Add("DocumentFile", typeof(System.String));
              dsTemp.Tables[0].AcceptChanges();

              string[] estrDirFiles = Directory.GetFiles(Server.MapPath("~/UploadDocuments/"));

              List<ListItem> estrFiles = new List<ListItem>();


              foreach (string strDirFiles in estrDirFiles)
              {
                  // The prefix includes the folder path, so for id 4 the match is on
                  // "UploadDocuments\4_", and a file "14_x.pdf" is not picked up.
                  string strResult = (Server.MapPath("~/UploadDocuments/" + Session["DocEquipmentId"] + "_"));
                  if (strDirFiles.Contains(strResult))
                  {
                      // Text is the bare file name and Value is the full path; ToString on a
                      // ListItem returns its Text, which the rows below use.
                      estrFiles.Add(new ListItem(Path.GetFileName(strDirFiles), strDirFiles));
                  }
              }

              for (int i = 0; i < estrFiles.Count; i++)
              {
                  DataRow row = dsTemp.Tables[0].NewRow();
                  row["DocumentCaption"] = "~/UploadDocuments/" + estrFiles[i].ToString();
                  // For EquipmentIds "42", "42_manual.pdf" shows as "manual.pdf"; Replace removes
                  // every "42_" in the name, not only the leading one.
                  row["DocumentFile"] = estrFiles[i].ToString().Replace(EquipmentIds + "_", string.Empty);
                  row["EquipmentId"] = EquipmentIds;
                  dsTemp.Tables[0].Rows.Add(row);
                  dsTemp.Tables[0].AcceptChanges();
              }

              grdViewUploadedFiles.DataSource = dsTemp;
              grdViewUploadedFiles.DataBind();
          }
        }

        /// <summary>
        /// Deletes a listed document after two permission checks: the decrypted session access code
        /// must not have "0" at index 4, and CheckAccessRights(3) must pass. Commands other than
        /// DeleteDoc and empty arguments do nothing.
        /// </summary>
        protected void grdViewUploadedFiles_RowCommand(object sender, GridViewCommandEventArgs e)
        {
            string accesscode = "";
            accesscode = clsCryptography.Decrypt(Session["AccessRight"].ToString());
            if (accesscode.Substring(4, 1) == "0")
            {
                objGeneralFunction.BootBoxAlert("YOU DONT HAVE ACCESS TO DELETE", Page);
            }
            else if (e.CommandName == "DeleteDoc")
            {
                if (e.CommandArgument != "")
                {
                if (!CheckAccessRights(3)) return;


                // GetFileName keeps only the name part of the argument, and the session id prefix
                // rebuilds the stored name; if no such file exists, nothing happens.
                string docPath = Server.MapPath("~/UploadDocuments/" + Session["DocEquipmentId"] + "_" + Path.GetFileName(Convert.ToString(e.CommandArgument)));
                if (File.Exists(docPath))
                  {
                      File.Delete(docPath);

                      

                      try
                      {
                          List<SqlParameter> objSqlParameter = new List<SqlParameter>();
                          CALVIVIO_DataLayer dtLayer = new CALVIVIO_DataLayer();
                          string straudit_msg = string.Empty;

                          objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", Session["DocEquipmentId"], SqlDbType.BigInt, 0, ParameterDirection.Input));
                          objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentName", txtEquipmentName.Text, SqlDbType.NVarChar, 50, ParameterDirection.Input));
                          objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@Parameter", "EFD", SqlDbType.NVarChar, 150, ParameterDirection.Input));
                          objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ParameterOldValue", "", SqlDbType.NVarChar, 50, ParameterDirection.Input));
                          objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ParameterNewValue", e.CommandArgument, SqlDbType.NVarChar, 255, ParameterDirection.Input));
                          objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@Comments", "FILE DELETED", SqlDbType.NVarChar, 255, ParameterDirection.Input));
                          objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@UserName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                          objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
                          
                          dtLayer.ExecuteSP("EquipmentMasterAuditTrail_Manage", objSqlParameter.ToArray());
                          objGeneralFunction.BootBoxAlert(straudit_msg, Page);
                          // The grid is rebuilt only after the file is deleted and the audit row
                          // is written.
                          viewUploadPhoto(hdnRecordId.Value);

                      }
                      catch (Exception)
                      {
                          // There is no outer catch in this handler, so the exception leaves the
                          // page event.
                          throw;
                      }
                  }
                  else
                  {
                  }
                }
                else
                {
                }
            }
        }

        /// <summary>
        /// Reads the route value "Access" as a string of flags, with Action as the character index.
        /// For action 2, access is denied only when the flags at indexes 2 and 1 are both "0". For
        /// other actions, only the flag at the Action index counts; for example, "11101" with
        /// Action 3 is denied. A missing or empty value allows the action.
        /// </summary>
        private Boolean CheckAccessRights(int Action)
        {
            if (this.Page.RouteData.Values["Access"] != null)
            {
                if (this.Page.RouteData.Values["Access"].ToString().Length > 0)
                    if (Action == 2)
                    {
                        if (this.Page.RouteData.Values["Access"].ToString().Substring(Action, 1) == "0" &&
                             this.Page.RouteData.Values["Access"].ToString().Substring(Action - 1, 1) == "0")
                        {
                            objGeneralFunction.BootBoxAlert("ACCESS DENINED", Page);
                            return false;
                        }
                    }
                    else
                    {
                        if (this.Page.RouteData.Values["Access"].ToString().Substring(Action, 1) == "0")
                        {
                            objGeneralFunction.BootBoxAlert("ACCESS DENINED", Page);
                            return false;
                        }
                    }
            }
            return true;
        }

        /// <summary>
        /// Manual refresh of the file grid for the record in the session.
        /// </summary>
        protected void btnLogoRefresh_Click(object sender, EventArgs e)
        {
            viewUploadPhoto(Session["DocEquipmentId"].ToString());
        }

    }
}
