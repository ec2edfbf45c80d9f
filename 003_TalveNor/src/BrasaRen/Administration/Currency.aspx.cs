/*
 * Maintains currency records through a two-step wizard: step 0 shows a search grid and step 1
 * shows the edit form. Double-clicking a grid row stores the grid's record ids and the clicked row
 * index in hidden fields, switches to step 1 and loads that record with DisplayOperation, which
 * reads App_Currency_List into the form controls. Toolbar handlers, attached on every request,
 * reload records from the stored id list, refresh the view after a delete and save through
 * SaveData. SaveData calls App_Currency_Manage and uses hdnRecordId, where "0" means a new record,
 * to decide whether to clear the form or keep the returned id. Between postbacks the page keeps
 * its state only in the hidden fields hdnRecordIds, hdnRowIndex and hdnRecordId, plus the
 * session's UserName.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Security.Cryptography;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using TalveNor.User_Controls;

namespace BrasaRen.Administration
{
    public partial class Currency : System.Web.UI.Page
    {
        /// <summary>
        /// Shared helper used for SQL parameters, alerts, error reporting, form titles and clearing
        /// the page's controls.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();

        /// <summary>
        /// Method to set the Step highlighed to current wizard page
        /// </summary>
        protected void SetStepHighlight()
        {
            try
            {
                // One anchor per wizard step: step index i maps to the anchor with id "aStep" + (i
                // + 1), so step 0 maps to aStep1 and step 1 maps to aStep2.
                for (int i = 0; i < wzMain.WizardSteps.Count; i++)
                {
                    // If the placeholder or an anchor is not found, the member access below
                    // throws, and the catch turns that exception into a reported error.
                    HtmlAnchor anc = (HtmlAnchor)this.Master.FindControl("ContentPlaceHolder1").FindControl("aStep" + (i + 1).ToString());
                    // Only the active step's anchor gets the "selected" class, and every other
                    // anchor is marked "disabled".
                    if (wzMain.ActiveStepIndex == i)
                        anc.Attributes.Add("class", "selected");
                    else
                        anc.Attributes.Add("class", "disabled");
                }
            }
            catch (Exception ex)
            {
                objGeneralFunction.GenerateError(this.Page, "wzMain_ActiveStepChanged", ex.Message);
            }
        }

        /// <summary>
        /// Double Click event of SearchGrid
        /// </summary>
        /// <param name="sender">object</param>
        /// <param name="e">GridDoubleClickArgs</param>
        void Grid_DoubleClick(object sender, ucSearchGrid.GridDoubleClickArgs e)
        {
            // RecordIds is a comma-separated id list that the toolbar handlers later index into
            // with hdnRowIndex.
            hdnRecordIds.Value = e.RecordIds;
            hdnRowIndex.Value = e.RowIndex.ToString();
            ucToolBar.SetPreviousButtons(false);
            // Step 1 holds the edit form, so the wizard moves there before the record is loaded.
            wzMain.ActiveStepIndex = 1;
            // The second cell of the clicked row is taken as the record id to load.
            DisplayOperation(e.grRow.Cells[1].Text);
        }

        /// <summary>
        /// ToolBar First button
        /// </summary>
        /// <param name="sender">object</param>
        /// <param name="e">ToolBarFirstArg</param>
        void Tool_BarFirst(object sender, ucToolBar.ToolBarFirstArg e)
        {
            // Without an id list, for example before any grid row was double-clicked, there is
            // nothing to navigate and the handler returns.
            if (hdnRecordIds.Value == String.Empty)
                return;


            // Index 0 selects the first id: with "12,15,20" the record with id 12 is displayed.
            hdnRowIndex.Value = "0";
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }

        /// <summary>
        /// ToolBar Previous button
        /// </summary>
        /// <param name="sender">object</param>
        /// <param name="e">ToolBarPreviousArg</param>
        void Tool_BarPrevious(object sender, ucToolBar.ToolBarPreviousArg e)
        {
            if (hdnRecordIds.Value == String.Empty)
                return;

            // Uses hdnRowIndex as it stands, and the index must lie within the split list. Within
            // this class only Tool_BarFirst and Grid_DoubleClick write that field.
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }

        /// <summary>
        /// ToolBar Next button
        /// </summary>
        /// <param name="sender">object</param>
        /// <param name="e">ToolBarNextArg</param>
        void Tool_BarNext(object sender, ucToolBar.ToolBarNextArg e)
        {
            if (hdnRecordIds.Value == String.Empty)
                return;

            // Same lookup as the other navigation handlers: with "12,15,20" and index 2, record 20
            // is loaded.
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }

        /// <summary>
        /// ToolBar Last button
        /// </summary>
        /// <param name="sender">object</param>
        /// <param name="e">ToolBarLastArg</param>
        void Tool_BarLast(object sender, ucToolBar.ToolBarLastArg e)
        {
            if (hdnRecordIds.Value == String.Empty)
                return;

            // Loads the id at the stored index, so the index must point inside the list.
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }

        void Tool_BarAdd(object sender, ucToolBar.ToolBarAddArg e)
        {
            // Adding only moves focus to the name box; this handler does not reset hdnRecordId.
            txtCurrencyName.Focus();
        }

        /// <summary>
        /// ToolBar Delete button Click
        /// </summary>
        /// <param name="sender">object</param>
        /// <param name="e">ToolBarDeleteArgs</param>
        void Tool_BarDelete(object sender, ucToolBar.ToolBarDeleteArgs e)
        {
            // On the grid step the grid is rebound at the page it was showing, read from the
            // grid's own hidden field. If that field is absent, the grid falls back to page 1.
            if (wzMain.ActiveStepIndex == 0)
            {
                HiddenField hdnPageIndex = (HiddenField)ucSearchGrid.FindControl("hdnPageIndex");
                if (hdnPageIndex != null)
                    ucSearchGrid.BindGrid(Convert.ToInt32(hdnPageIndex.Value));
                else
                    ucSearchGrid.BindGrid(1);
            }
            else if (hdnRecordIds.Value != String.Empty)
                DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
            else
            {
                // On the form step with no id list there is no record to reload, so the form is
                // cleared.
                objGeneralFunction.ClearControl(this.Page);
            }
        }

        /// <summary>
        /// Page Load Method
        /// </summary>
        /// <param name="sender">object</param>
        /// <param name="e">EventArgs</param>
        protected void Page_Load(object sender, EventArgs e)
        {
            //ucSearchGrid Grid Double Click Event
            ucSearchGrid.GridDoubleClick += new EventHandler<ucSearchGrid.GridDoubleClickArgs>(Grid_DoubleClick);

            // The handlers are attached on every request, postbacks included, because each request
            // builds a new page object. Without this, toolbar clicks on a postback would reach no
            // handler.
            ucToolBar.ToolBarFirst += new EventHandler<ucToolBar.ToolBarFirstArg>(Tool_BarFirst);
            ucToolBar.ToolBarPrevious += new EventHandler<ucToolBar.ToolBarPreviousArg>(Tool_BarPrevious);
            ucToolBar.ToolBarNext += new EventHandler<ucToolBar.ToolBarNextArg>(Tool_BarNext);
            ucToolBar.ToolBarLast += new EventHandler<ucToolBar.ToolBarLastArg>(Tool_BarLast);
            ucToolBar.ToolBarDelete += new EventHandler<ucToolBar.ToolBarDeleteArgs>(Tool_BarDelete);
            ucToolBar.ToolBarAdd += new EventHandler<ucToolBar.ToolBarAddArg>(Tool_BarAdd);
            ucToolBar.ToolBarSave += new EventHandler<ucToolBar.ToolBarSaveArg>(Tool_BarSave);
            ucToolBar.ToolBarSaveAs += new EventHandler<ucToolBar.ToolBarSaveAsArg>(Tool_BarSaveAs);

            // Page Only Load one Time
            if (!IsPostBack)
            {
                // Toolbar buttons and the form title are set only on the first load; later
                // requests rely on state that survives the postback.
                ucToolBar.SetToolBarButtons();
                lblFormTitle.Text = objGeneralFunction.GetFormTitle();
            }
        }

        #region Wizard Event

        /// <summary>
        /// Wizard Active Step ChageEvent
        /// </summary>
        /// <param name="sender">object</param>
        /// <param name="e">EventArgs</param>
        protected void wzMain_ActiveStepChanged(object sender, EventArgs e)
        {
            // Highlighting runs first, then the toolbar buttons are reset for the new step.
            SetStepHighlight();

            ucToolBar.SetToolBarButtons();
        }
        #endregion

        #region ToolBar Event

        /// <summary>
        /// Create Event for All Form ToolBar Save Button
        /// </summary>
        /// <param name="sender">object</param>
        /// <param name="e">ToolBarSaveArg</param>
        protected void Tool_BarSave(object sender, ucToolBar.ToolBarSaveArg e)
        {
            // The action text is passed through, and SaveData compares it with "Save" to decide
            // what happens to the form afterwards.
            SaveData(e.action.ToString());
        }

        /// <summary>
        /// Create Event for All Form ToolBar SaveAS Button
        /// </summary>
        /// <param name="sender">object</param>
        /// <param name="e">ToolBarSaveAsArg</param>
        protected void Tool_BarSaveAs(object sender, ucToolBar.ToolBarSaveAsArg e)
        {
            // Resetting the id to "0" makes SaveData treat the values on screen as a new record,
            // leaving the loaded record unchanged.
            hdnRecordId.Value = "0";
            SaveData(e.action.ToString());
        }
        #endregion

        #region Logic

        /// <summary>
        /// Generic Function for Save Operation
        /// </summary>
        /// <param name="Action">string</param>
        private void SaveData(string Action)
        {
            // An empty id is normalised to "0", the value that marks a new record both here and in
            // the check after the save.
            if (hdnRecordId.Value == String.Empty)
                hdnRecordId.Value = "0";

            List<SqlParameter> ilstSQLParam = new List<SqlParameter>();

            // An empty value becomes "0" so the Real parameter always receives a number.
            if (txtCurrencyValue.Text.Trim() == "")
                txtCurrencyValue.Text = "0";

            ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@hdnRecordKeyId", hdnRecordId.Value, SqlDbType.BigInt, 0, ParameterDirection.Input));
            ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@CurrencyCode", txtCurrencyCode.Text.Trim().ToString(), SqlDbType.NVarChar, 10, ParameterDirection.Input));
            ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@CurrencyName", txtCurrencyName.Text.Trim().ToString(), SqlDbType.NVarChar, 50, ParameterDirection.Input));
            ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@CurrencySub", txtCurrencySub.Text.Trim().ToString(), SqlDbType.NVarChar, 50, ParameterDirection.Input));
            ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@CurrencyValue", txtCurrencyValue.Text.Trim().ToString(), SqlDbType.Real, 0, ParameterDirection.Input));
            ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@ConversionFactor", cmbConversionFactor.SelectedValue.Trim().ToString(), SqlDbType.NVarChar, 2, ParameterDirection.Input));
            // The position of the selected radio item is sent, not its value. DisplayOperation
            // sets SelectedIndex from the stored number, so the item order must stay the same on
            // both sides.
            ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@BaseCurrency", optBaseCurrency.SelectedIndex.ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
            ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@RecordStatus", optRecordStatus.SelectedIndex.ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
            // Session["UserName"] must be set; calling ToString on a missing entry throws.
            ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@UserName", Session["UserName"].ToString(), SqlDbType.NVarChar, 20, ParameterDirection.Input));
            ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", String.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
            ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));

            CALVIVIO_DataLayer objData = new CALVIVIO_DataLayer();
            string strError = string.Empty;
            long lngRecordId = 0;

            // The procedure's message and record id come back through strError and lngRecordId.
            objData.ExecuteSP("App_Currency_Manage", ilstSQLParam.ToArray(), out strError, out lngRecordId);

            // The procedure's message is shown after every save attempt.
            objGeneralFunction.BootBoxAlert(strError, this.Page);

            // For a new record with Save and a positive id, the form is cleared for the next
            // entry. For Save As, or a non-positive id, the returned id is kept, so Save As
            // storing id 57 makes the next Save update record 57.
            if (hdnRecordId.Value == "0")
            {
                if (lngRecordId > 0 && Action == "Save")
                    objGeneralFunction.ClearControl(this.Page);
                else
                {
                    hdnRecordId.Value = lngRecordId.ToString();
                    ucToolBar.SetToolBarAddButtons(true);
                }
            }
            else
            {
                // For an existing record the returned id replaces the current one.
                hdnRecordId.Value = lngRecordId.ToString();
                ucToolBar.SetToolBarAddButtons(true);
            }
        }

        /// <summary>
        /// Generic Method for Display Operation
        /// </summary>
        /// <param name="strRecordId">string</param>
        private void DisplayOperation(string strRecordId)
        {
            List<SqlParameter> ilstSQLParam = new List<SqlParameter>();
            // The id string is passed as a BigInt parameter, so it must be numeric.
            ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", strRecordId, SqlDbType.BigInt, 0, ParameterDirection.Input));

            CALVIVIO_DataLayer objData = new CALVIVIO_DataLayer();
            SqlDataReader ireader = objData.GetDataReader("App_Currency_List", ilstSQLParam.ToArray());

            if (ireader.HasRows)
            {
                // Each row overwrites the same controls, so if several rows come back the last one
                // is shown.
                while (ireader.Read())
                {

                    hdnRecordId.Value = ireader["CurrencyId"].ToString();
                    txtCurrencyCode.Text = ireader["CurrencyCode"].ToString();
                    txtCurrencyName.Text = ireader["CurrencyName"].ToString();
                    txtCurrencySub.Text = ireader["CurrencySub"].ToString();
                    txtCurrencyValue.Text = ireader["CurrencyValue"].ToString();
                    // The stored value must match one of the dropdown's item values.
                    cmbConversionFactor.SelectedValue = ireader["ConversionFactor"].ToString();
                    // The stored number is used as an item position, mirroring how SaveData sends
                    // SelectedIndex.
                    optBaseCurrency.SelectedIndex = Convert.ToInt16(ireader["BaseCurrency"].ToString());
                    optRecordStatus.SelectedIndex = Convert.ToInt16(ireader["RecordStatus"].ToString());
                    lblLastModication.Text = ireader["LastModifed"].ToString();
                }
            }
            else
            {
                // When no row is returned the form keeps whatever it showed before.
                objGeneralFunction.BootBoxAlert("NO RECORDS TO BE DISPLAYED", this.Page);
            }

            // Closes the reader once the rows have been copied into the controls.
            ireader.Close();
            objData = null;
        }


        #endregion
    }
}
