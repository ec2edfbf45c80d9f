/*
 * Maintains company (business unit) records in a two-step wizard: step 0 is a search grid and step
 * 1 is a detail form. Toolbar and grid events are wired again on every request, because ASP.NET
 * does not keep event handlers across postbacks. hdnRecordIds holds a comma-separated list of ids
 * that can be browsed, and hdnRowIndex holds the position in it. hdnRecordId holds the record
 * being edited, where "0" marks a new one. DisplayOperation loads a record through Company_List,
 * and SaveData writes it through CommGroup_Manage.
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

namespace TalveNor.ICDAS_3_0.Administrator
{
    public partial class BusinessUnitMaster : System.Web.UI.Page
    {
        #region geenral functions
        GeneralFunction objGeneralFunction = new GeneralFunction();
        #endregion
        /// <summary>
        /// Marks the anchor for the active step as selected and the rest as disabled. Step index i
        /// maps to the control aStep(i+1), so the two wizard steps use aStep1 and aStep2. A missing
        /// anchor gives a null reference, which is reported through GenerateError.
        /// </summary>
        protected void SetStepHighlight()
        {
            try
            {
                // Font Color Highlighting of Selected Step
                for (int i = 0; i < wzMain.WizardSteps.Count; i++)
                {
                    HtmlAnchor link = (HtmlAnchor)Master.FindControl("ContentPlaceHolder1").FindControl("aStep" + (i + 1));


                    if (wzMain.ActiveStepIndex == i)
                        link.Attributes.Add("class", "selected");
                    else
                        link.Attributes.Add("class", "disabled");
                }
            }
            catch (Exception ex)
            {
                objGeneralFunction.GenerateError(Page, "wzMain_ActiveStepChanged", ex.Message);
            }
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            lblFormTitle.Text = objGeneralFunction.GetFormTitle();
            ucSearchGrid.GridDoubleClick += new EventHandler<ucSearchGrid.GridDoubleClickArgs>(Grid_DoubleClick);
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

            CALVIVIO_DataLayer DAL = new CALVIVIO_DataLayer();
            DAL.ClearSessionDB();

            if (!IsPostBack)
            {
                lblFormTitle.Text = objGeneralFunction.GetFormTitle();
                ucToolBar.SetToolBarButtons();
                // When ICDAS_VER returns 1, Add and Delete are hidden, so records can only be
                // viewed, edited or saved again.
                if (objGeneralFunction.ICDAS_VER() == 1)
                {
                    ucToolBar.DisplayAdd = "N";
                    ucToolBar.DisplayDelete = "N";
                }
            }
        }
        private void Tool_BarPrint(object sender, ucToolBar.ToolBarPrintArg e)
        {

            String strRecordId;
            // Finds the search grid's hidden fields through the master page's content placeholder,
            // because they live inside the user control.
            ContentPlaceHolder ContentPlaceHolder1 = (ContentPlaceHolder)Page.Master.FindControl("ContentPlaceHolder1");
            Wizard wzMain = (Wizard)ContentPlaceHolder1.FindControl("wzMain");
            UserControl ucSearchGrid = (UserControl)wzMain.FindControl("ucSearchGrid");
            HiddenField hdnTotalRecords = (HiddenField)ucSearchGrid.FindControl("hdnTotalRecords");
            TextBox txtSearch = (TextBox)ucSearchGrid.FindControl("txtSearch");
            HiddenField hdnDeleteRecordIds = (HiddenField)ucSearchGrid.FindControl("hdnDeleteRecordIds");

            if (wzMain.ActiveStepIndex == 0)
            {
                // On the list step, the grid's selected ids are printed; on the form step, only
                // the current record is printed.
                strRecordId = hdnDeleteRecordIds.Value;
            }
            else
            {
                strRecordId = hdnRecordId.Value;
            }

            // Each query value is encrypted first and then URL-encoded, so the ciphertext's
            // characters survive in the query string. The report opens in a new window through a
            // registered client script.
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "windowKey", "window.open('ICDAS_3_0/App_Reports/CommGroupPdfReport.aspx?PageSize=" + Server.UrlEncode(clsCryptography.Encrypt(hdnTotalRecords.Value)) + "&Searchtext=" + Server.UrlEncode(clsCryptography.Encrypt(txtSearch.Text.Trim())) + "&SelectedRecord=" + Server.UrlEncode(clsCryptography.Encrypt(strRecordId)) + "');", true);
        }

        private void Tool_BarAdd(object sender, ucToolBar.ToolBarAddArg e)
        {
            wzMain.ActiveStepIndex = 1;
            dvCode.Visible = false;
            txtBussinessUnitName.Focus();
            lblKeyValidation.Text = "";
            txtSoftKey.Attributes.Add("placeholder", "Soft Key Not Generated Yet, Please Start Service To Generate Soft Key");
            // "0" marks the form as a new record; SaveData sends it as @hdnRecordKeyId and uses it
            // to choose what to do after the save.
            hdnRecordId.Value = "0";
        }

        private void Tool_BarFirst(object sender, ucToolBar.ToolBarFirstArg e)
        {
            if (hdnRecordIds.Value == string.Empty)
                return;

            // Jumps to position 0 of the id list; for example, with hdnRecordIds "12,15,20" this
            // shows record 12.
            hdnRowIndex.Value = "0";
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }

        private void Tool_BarPrevious(object sender, ucToolBar.ToolBarPreviousArg e)
        {
            if (hdnRecordIds.Value == string.Empty)
                return;

            // Shows the id at the position stored in hdnRowIndex; this handler does not change
            // hdnRowIndex itself. The same applies to the Next and Last handlers below.
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }

        private void Tool_BarNext(object sender, ucToolBar.ToolBarNextArg e)
        {
            if (hdnRecordIds.Value == string.Empty)
                return;

            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);

        }

        private void Tool_BarLast(object sender, ucToolBar.ToolBarLastArg e)
        {
            if (hdnRecordIds.Value == string.Empty)
                return;

            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }
        private void Tool_BarDelete(object sender, ucToolBar.ToolBarDeleteArgs e)
        {
            // Refreshes the view after a delete: on the list step the grid is rebound at its
            // current page, or at page 1 if the page field cannot be found. On the form step the
            // record at the current position is shown again if there is a list; otherwise the form
            // is cleared.
            if (wzMain.ActiveStepIndex == 0)
            {
                HiddenField hdnPageIndex = (HiddenField)ucSearchGrid.FindControl("hdnPageIndex");
                if (hdnPageIndex != null)
                    ucSearchGrid.BindGrid(Convert.ToInt32(hdnPageIndex.Value));
                else
                    ucSearchGrid.BindGrid(1);
            }
            else if (hdnRecordIds.Value != string.Empty)
                DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
            else
            {
                objGeneralFunction.ClearControl(Page);
            }
        }

        protected void Tool_BarSave(object sender, ucToolBar.ToolBarSaveArg e)
        {
            SaveData(e.action.ToString());
        }
        protected void Tool_BarSaveAs(object sender, ucToolBar.ToolBarSaveAsArg e)
        {
            SaveData(e.action.ToString());
        }

        #region Grid Operations
        private void Grid_DoubleClick(object sender, ucSearchGrid.GridDoubleClickArgs e)
        {
            // The third character of the route's Access value is the view right; "0" blocks
            // opening the record.
            if (Page.RouteData.Values["Access"].ToString().Substring(2, 1) == "0")
            {
                objGeneralFunction.BootBoxAlert("ACCESS DENINED", this.Page);
                ucToolBar.SetNavigationButton(false);
            }
            else
            {
                hdnRecordIds.Value = e.RecordIds;
                hdnRowIndex.Value = e.RowIndex.ToString();
                ucToolBar.SetPreviousButtons(false);
                wzMain.ActiveStepIndex = 1;
                txtBussinessUnitName.Focus();
                // Cell 1 of the double-clicked row is taken as the record id.
                DisplayOperation(e.grRow.Cells[1].Text);
            }
        }
        #endregion

        #region Button Click
        private void Tool_BarEdit(object sender, ucToolBar.ToolBarEditArg e)
        {
            try
            {
                txtBussinessUnitName.Focus();
                // Edit works with a single id, so the browse list has one entry and its index is
                // 0.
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
        #endregion

        #region Data Manupulation Function
        /// <summary>
        /// Fills the form from the first Company_List result for this id, filtered by the route's
        /// CompanyLevel. If there are no rows, an alert is shown and the fields keep their old
        /// values.
        /// </summary>
        private void DisplayOperation(String strRecordId)
        {
            DataSet ds = new DataSet();

            if (wzMain.ActiveStepIndex == 1)
            {
                ucToolBar.SetNavigationButton(false);
            }
            List<SqlParameter> _p = new List<SqlParameter>();
            dvCode.Visible = true;
            #region Company Details

            _p.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", strRecordId, SqlDbType.BigInt, 0, ParameterDirection.Input));
            _p.Add(objGeneralFunction.GetSqlParameter("@CompanyLevel", Page.RouteData.Values["CompanyLevel"].ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
            CALVIVIO_DataLayer DAL = new CALVIVIO_DataLayer();
            SqlDataReader dr = DAL.GetDataReader("Company_List", _p.ToArray());

            if (dr.HasRows)
            {
                while (dr.Read())
                {
                    hdnRecordId.Value = dr["CompanyId"].ToString();
                    txtBussinessUnitName.Text = dr["CompanyName"].ToString();
                    txtCode.Text = dr["CompanyCode"].ToString();
                    // An empty SoftKey is shown as the placeholder message, not as a blank field.
                    if(dr["SoftKey"].ToString()==string.Empty)
                    {
                        txtSoftKey.Text = "Soft Key Not Generated Yet, Please Start Service To Generate Soft Key";
                    }
                    else
                    {
                        txtSoftKey.Text = dr["SoftKey"].ToString();
                    }
                   
                    txtActivationKey.Text = dr["ActivationKey"].ToString();
                    // A key counts as valid only when it is not empty and the remaining time is
                    // not "0". For example, key "ABC" with remaining time "0" is shown as invalid
                    // and stays editable, while a valid key is locked read-only.
                    if (dr["ActivationKey"].ToString() != string.Empty && dr["ActivationRemainingTime"].ToString()!="0")
                    {
                        lblKeyValidation.Text = "Valid Activation Key";
                        txtActivationKey.ReadOnly = true;
                    }
                    else
                    {
                        lblKeyValidation.Text = "InValid Activation Key";
                        txtActivationKey.ReadOnly = false;
                    }
                }

            }
            else
            {
                objGeneralFunction.BootBoxAlert("NO RECORDS TO BE DISPLAYED", this.Page);
            }

            dr.Close();
            DAL = null;

            #endregion
        }

        /// <summary>
        /// Save As forces the id to "0", so the current field values are stored as a new record.
        /// </summary>
        private void SaveData(string Action)
        {
            if (Action == "SaveAs")
                hdnRecordId.Value = "0";


            List<SqlParameter> _p = new List<SqlParameter>();

            CALVIVIO_DataLayer DAL = new CALVIVIO_DataLayer();
            string strMessage = string.Empty;
            long intReturnId = 0;


            _p.Add(objGeneralFunction.GetSqlParameter("@hdnRecordKeyId", hdnRecordId.Value, SqlDbType.BigInt, 0, ParameterDirection.Input));
            _p.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
            _p.Add(objGeneralFunction.GetSqlParameter("@CompanyLevel", Page.RouteData.Values["CompanyLevel"].ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
            _p.Add(objGeneralFunction.GetSqlParameter("@CompanyName", txtBussinessUnitName.Text.Trim().ToString(), SqlDbType.NVarChar, 200, ParameterDirection.Input));
            _p.Add(objGeneralFunction.GetSqlParameter("@GroupId", Page.RouteData.Values["GroupId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
            _p.Add(objGeneralFunction.GetSqlParameter("@ActivationKey", txtActivationKey.Text, SqlDbType.NVarChar, 200, ParameterDirection.Input));
            _p.Add(objGeneralFunction.GetSqlParameter("@LoginName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
            _p.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
            _p.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));

            // The stored procedure returns a message, which is always shown to the user, and the
            // id it affected.
            DAL.ExecuteSP("CommGroup_Manage", _p.ToArray(), out strMessage, out intReturnId);

            objGeneralFunction.BootBoxAlert(strMessage, this.Page);
            if (hdnRecordId.Value == "0")
            {
                // Only a plain Save of a new record that returns a positive id clears the form for
                // the next entry. A Save As, or a new record that returns no positive id, keeps
                // the returned id in the form. For example, Save As returning 42 leaves
                // hdnRecordId at "42".
                if (intReturnId > 0 && Action == "Save")
                    objGeneralFunction.ClearControl(Page);
                else
                {
                    hdnRecordId.Value = intReturnId.ToString();
                    ucToolBar.SetToolBarAddButtons(true);
                }
            }
            else
            {
                // For an existing record, the form switches to the id the procedure returned.
                hdnRecordId.Value = intReturnId.ToString();
                ucToolBar.SetToolBarAddButtons(true);
            }
        }

        protected void wzMain_ActiveStepChanged(object sender, EventArgs e)
        {
            // Highlights the step anchors again and resets the toolbar whenever the wizard moves
            // between list and form.
            SetStepHighlight();
            ucToolBar.SetToolBarButtons();
        }
        #endregion
    }
}
