/*
 * Runs a two-step wizard page for unit records. Step 0 holds a search grid, and step 1 holds an
 * edit form that is filled by the stored procedure App_UnitMaster_List and saved through
 * App_UnitMaster_Manage. A grid double-click stores the comma-separated record ids and the clicked
 * row index in hidden fields, and the toolbar navigation and delete handlers later read those
 * fields to choose which id to load. The hidden field hdnRecordId holds the key of the record in
 * the form, with 0 meaning a new record. SaveData sends that key with the field values and
 * replaces it with the id the procedure returns.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using TalveNor.User_Controls;

namespace TalveNor.Administration
{
  public partial class UnitMaster : System.Web.UI.Page
  {
    #region "Initialise Objects"

    /// <summary>
    /// Shared helper used for error reporting, alerts, clearing controls, the form title and
    /// building SQL parameters.
    /// </summary>
    GeneralFunction objGeneralFunction = new GeneralFunction();

    #endregion "Initialise Objects"

    #region "Form Level Methods"

    protected void SetStepHighlight()
    {
      try
      {
        // Wizard step index 0 maps to anchor aStep1, index 1 to aStep2, and so on. The active
        // step's anchor gets class selected and every other anchor gets disabled.
        for (int intStepCount = 0; intStepCount < wzMain.WizardSteps.Count; intStepCount++)
        {
          // The anchors are found inside the master page's ContentPlaceHolder1, so this lookup
          // depends on that placeholder id.
          HtmlAnchor lblSetStepHighlight = (HtmlAnchor)this.Master.FindControl("ContentPlaceHolder1").FindControl("aStep" + (intStepCount + 1));
          if (wzMain.ActiveStepIndex == intStepCount)
            lblSetStepHighlight.Attributes.Add("class", "selected");
          else
            lblSetStepHighlight.Attributes.Add("class", "disabled");
        }
      }
      catch (Exception err)
      {
        // Any exception is reported through GenerateError instead of propagating to the page.
        objGeneralFunction.GenerateError(this.Page, "wzMain_ActiveStepChanged", err.Message);
      }
    }
    #endregion "Form Level Methods"

    #region "Grid Control Event Methods"

    /// <summary>
    /// Keeps the grid's id list and the clicked row for later toolbar navigation. It then moves to
    /// the edit step and loads the record whose id is in the row's second cell.
    /// </summary>
    private void Grid_DoubleClick(object sender, ucSearchGrid.GridDoubleClickArgs e)
    {
      hdnRecordIds.Value = e.RecordIds;
      hdnRowIndex.Value = e.RowIndex.ToString();

      ucToolBar.SetPreviousButtons(false);

      wzMain.ActiveStepIndex = 1;
      DisplayOperation(e.grRow.Cells[1].Text);
    }

    #endregion "Grid Control Event Methods"

    #region "Tool Bar Events"

    private void Tool_BarFirst(object sender, ucToolBar.ToolBarFirstArg e)
    {
      // If no id list has been stored yet, navigation does nothing.
      if (hdnRecordIds.Value == string.Empty)
        return;

      hdnRowIndex.Value = "0";
      // Example: with hdnRecordIds "12,15,20" and row index 0, id 12 is loaded. The index is
      // parsed with Convert.ToInt64 and used as an array index, so it must fall within the list.
      DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
    }

    private void Tool_BarPrevious(object sender, ucToolBar.ToolBarPreviousArg e)
    {
      if (hdnRecordIds.Value == string.Empty)
        return;

      // Loads the id at the stored row index. This handler itself leaves hdnRowIndex unchanged.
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

    private void Tool_BarAdd(object sender, ucToolBar.ToolBarAddArg e)
    {
      // Add only moves focus to the unit name box. No fields are cleared here.
      txtUnitName.Focus();
    }

    private void Tool_BarDelete(object sender, ucToolBar.ToolBarDeleteArgs e)
    {
      // On the search step, the grid is rebound at the page held in its hdnPageIndex field, or at
      // page 1 if that field is not found. On the edit step, the current list entry is reloaded,
      // or the form is cleared when no list is stored.
      if (wzMain.ActiveStepIndex == 0)
      {
        HiddenField hdnPageIndex = (HiddenField)ucSearchGrid.FindControl("hdnPageIndex");
        if (hdnPageIndex != null)
          ucSearchGrid.BindGrid(Convert.ToInt32(hdnPageIndex.Value));
        else
          ucSearchGrid.BindGrid(1L);
      }
      else if (hdnRecordIds.Value != string.Empty)
        DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
      else
      {
        //Clear the form field values
        objGeneralFunction.ClearControl(this.Page);
      }
    }

    #endregion "Tool Bar Events"

    #region "Form Level Actions Event methods"

    protected void Page_Load(object sender, EventArgs e)
    {
      // Handlers are attached outside the IsPostBack check because event subscriptions do not
      // survive the page object being rebuilt on each postback.
      ucSearchGrid.GridDoubleClick += new EventHandler<ucSearchGrid.GridDoubleClickArgs>(Grid_DoubleClick);

      ucToolBar.ToolBarFirst += new EventHandler<ucToolBar.ToolBarFirstArg>(Tool_BarFirst);
      ucToolBar.ToolBarPrevious += new EventHandler<ucToolBar.ToolBarPreviousArg>(Tool_BarPrevious);
      ucToolBar.ToolBarNext += new EventHandler<ucToolBar.ToolBarNextArg>(Tool_BarNext);
      ucToolBar.ToolBarLast += new EventHandler<ucToolBar.ToolBarLastArg>(Tool_BarLast);
      ucToolBar.ToolBarDelete += new EventHandler<ucToolBar.ToolBarDeleteArgs>(Tool_BarDelete);
      ucToolBar.ToolBarAdd += new EventHandler<ucToolBar.ToolBarAddArg>(Tool_BarAdd);
      ucToolBar.ToolBarSave += new EventHandler<ucToolBar.ToolBarSaveArg>(Tool_BarSave);
      ucToolBar.ToolBarSaveAs += new EventHandler<ucToolBar.ToolBarSaveAsArg>(Tool_BarSaveAs);

      // The title and toolbar are set only on the first load. Later toolbar changes come from
      // wzMain_ActiveStepChanged and SaveData.
      if (!IsPostBack)
      {
        lblFormTitle.Text = objGeneralFunction.GetFormTitle();

        // set the text of control button bar
        ucToolBar.SetToolBarButtons();
      }
    }

    protected void wzMain_ActiveStepChanged(object sender, EventArgs e)
    {
      // set the highlight step on wizard
      SetStepHighlight();
      // hide or show the buttons in the toolbar
      ucToolBar.SetToolBarButtons();
    }

    protected void Tool_BarSave(object sender, ucToolBar.ToolBarSaveArg e)
    {
      SaveData(e.action.ToString());
    }

    protected void Tool_BarSaveAs(object sender, ucToolBar.ToolBarSaveAsArg e)
    {
      // Resetting the key to 0 makes SaveData send the loaded values as a new record instead of
      // updating the current one.
      hdnRecordId.Value = "0";
      SaveData(e.action.ToString());
    }

    #endregion "Form Level Actions Event methods"

    #region "Database & form Related Methods"

    private void SaveData(string Action)
    {
      // An empty key is turned into 0 so the BigInt parameter always gets a number.
      if (hdnRecordId.Value == string.Empty)
        hdnRecordId.Value = "0";

      //we passed current user name too, because while doing data operation we will pass it to stored procedure
      List<SqlParameter> lstSQLParameters = new List<SqlParameter>();
      lstSQLParameters.Add(objGeneralFunction.GetSqlParameter("@hdnRecordKeyId", hdnRecordId.Value, SqlDbType.BigInt, 0, ParameterDirection.Input));
      lstSQLParameters.Add(objGeneralFunction.GetSqlParameter("@UnitName", txtUnitName.Text.Trim().ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
      lstSQLParameters.Add(objGeneralFunction.GetSqlParameter("@UnitNameAlias", txtUnitNameAlias.Text.Trim().ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
      lstSQLParameters.Add(objGeneralFunction.GetSqlParameter("@UnitDetails", txtUnitDetails.Text.Trim().ToString(), SqlDbType.NVarChar, 255, ParameterDirection.Input));
      // Session["UserName"] must be set, since a missing entry throws at ToString.
      lstSQLParameters.Add(objGeneralFunction.GetSqlParameter("@UserName", Session["UserName"].ToString(), SqlDbType.NVarChar, 20, ParameterDirection.Input));

      // These two output parameters carry the procedure's message and id back, and ExecuteSP
      // returns them through its out arguments.
      lstSQLParameters.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
      lstSQLParameters.Add(objGeneralFunction.GetSqlParameter("@ReturnId", (object)0, SqlDbType.BigInt, 0, ParameterDirection.Output));

      // Call procedure to insert new record and get record id as output parameter
      CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();

      string _strError = string.Empty;
      long _NewRecordId = 0L;
      objDataLayer.ExecuteSP("App_UnitMaster_Manage", lstSQLParameters.ToArray(), out _strError, out _NewRecordId);
      // Whatever message the procedure returned is shown as an alert, whether the save worked or
      // not.
      objGeneralFunction.BootBoxAlert(_strError, this.Page);

      //Following Establish to
      //'1> mean Records Are Added and button is enabled as New
      //'2> mean Records Are Updated and button is enabled as Save As
      if (hdnRecordId.Value == "0")
      {
        // Example: with key "0", action "Save" and a returned id of 57, the form is cleared for
        // the next entry. With any other action, or a returned id of 0, the key becomes "57" or
        // "0" and the add buttons are enabled.
        if (_NewRecordId > 0 && Action == "Save")
          objGeneralFunction.ClearControl(this.Page);//Clear the form field values
        else
        {
          hdnRecordId.Value = _NewRecordId.ToString();
          ucToolBar.SetToolBarAddButtons(true); //Enable the Save as new button
        }
      }
      else
      {
        // For an existing record, the key is replaced by the id the procedure returned.
        hdnRecordId.Value = _NewRecordId.ToString();
        ucToolBar.SetToolBarAddButtons(true); //Enable the Save as new button
      }
    }

    private void DisplayOperation(string strRecordId)
    {
      List<SqlParameter> lstSQLParameters = new List<SqlParameter>();
      lstSQLParameters.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", strRecordId, SqlDbType.BigInt, 0, ParameterDirection.Input));

      CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
      // The list procedure is filtered by @RecordKeyId, which is passed as a BigInt.
      SqlDataReader rdrResult = objDataLayer.GetDataReader("App_UnitMaster_List", lstSQLParameters.ToArray());

      if (rdrResult.HasRows)
      {
        // If several rows come back, each one overwrites the fields, so the last row is what stays
        // on the form.
        while (rdrResult.Read())
        {
          hdnRecordId.Value = rdrResult["UnitId"].ToString();
          txtUnitName.Text = rdrResult["UnitName"].ToString();
          txtUnitNameAlias.Text = rdrResult["UnitNameAlias"].ToString();
          txtUnitDetails.Text = rdrResult["UnitDetails"].ToString();
          lblLastModication.Text = rdrResult["LastModifed"].ToString();
        }
      }
      else
      {
        // With no rows, the fields keep their previous values and only the alert is shown.
        objGeneralFunction.BootBoxAlert("NO RECORDS TO BE DISPLAYED", this.Page);
      }
      rdrResult.Close();
      objDataLayer = null;
    }

    #endregion "Database & form Related Methods"
  }
}
