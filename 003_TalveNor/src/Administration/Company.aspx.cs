/*
 * Runs an admin wizard page for company records at a level taken from the route. It has three
 * steps: a search grid, the record's fields, and a display name with small and big logo uploads,
 * the last step reachable only when the level reaches MaxLevel. Page_Load wires the grid and
 * toolbar events on every request and, on first load, sets labels, dropdowns and visible panels
 * from route values. A grid double-click stores the comma-separated id list and row position in
 * hidden fields, which the toolbar handlers use to reload records through DisplayOperation.
 * SaveData sends every field to a stored procedure and keeps the returned id, which entering the
 * third step copies into the session for the logo handlers.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using System.Data.SqlClient;
using TalveNor.User_Controls;
using System.Collections.Generic;
using System.Drawing;

namespace TalveNor.Administration
{
    /// <summary>
    /// Page class for the company wizard. Its state between requests lives in the hidden fields and
    /// in Session["LogoRecordId"], not in instance fields, since a new instance serves each
    /// request.
    /// </summary>
    public class Company : System.Web.UI.Page
    {
        protected global::System.Web.UI.UpdatePanel upnlwzCompany;
        /// <summary>
        /// Key of the record shown in step 1. An empty value or "0" means no saved record, and
        /// SaveData sends that key to the procedure.
        /// </summary>
        protected global::System.Web.UI.WebControls.HiddenField hdnRecordId;
        /// <summary>
        /// Comma-separated record ids from the grid, such as "12,15,20". The toolbar handlers index
        /// into it by hdnRowIndex.
        /// </summary>
        protected global::System.Web.UI.WebControls.HiddenField hdnRecordIds;
        /// <summary>
        /// Zero-based position in hdnRecordIds of the record on screen, kept as text.
        /// </summary>
        protected global::System.Web.UI.WebControls.HiddenField hdnRowIndex;
        protected global::System.Web.UI.WebControls.HiddenField hdnAttachFileValue;
        protected global::System.Web.UI.WebControls.HiddenField hdnAttachPostedFile;
        protected global::System.Web.UI.WebControls.Label lblFormTitle;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep1;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep2;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lStep3;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep3;
        protected global::TalveNor.User_Controls.ucToolBar ucToolBar;
        protected global::System.Web.UI.WebControls.Wizard wzMain;
        protected global::System.Web.UI.WebControls.WizardStep Step0;
        protected global::TalveNor.User_Controls.ucSearchGrid ucSearchGrid;
        protected global::System.Web.UI.WebControls.WizardStep Step1;
        protected global::System.Web.UI.WebControls.Panel pnlCompanyGroup;
        protected global::TalveNor.User_Controls.ucDropDown ddlCompanyGroup;
        protected global::System.Web.UI.WebControls.Label lblCompanyName;
        protected global::System.Web.UI.WebControls.TextBox txtCompanyName;
        protected global::System.Web.UI.WebControls.TextBox txtCompanyCode;
        protected global::System.Web.UI.WebControls.Panel pnlMaxLevel;
        protected global::System.Web.UI.WebControls.TextBox txtCompanyAddress;
        protected global::System.Web.UI.WebControls.RadioButtonList optRecordStatus;
        protected global::TalveNor.User_Controls.ucDropDown ddlGeographicalGroup;
        protected global::System.Web.UI.WebControls.TextBox txtPincode;
        protected global::System.Web.UI.WebControls.TextBox txtTelephone;
        protected global::System.Web.UI.WebControls.TextBox txtFax;
        protected global::System.Web.UI.WebControls.TextBox txtEmail;
        protected global::System.Web.UI.WebControls.TextBox txtWeb;
        protected global::System.Web.UI.WebControls.TextBox txtDetails1;
        protected global::System.Web.UI.WebControls.TextBox txtDetails2;
        protected global::System.Web.UI.WebControls.Panel pnlRegistry2;
        protected global::System.Web.UI.WebControls.TextBox txtDetails3;
        protected global::System.Web.UI.WebControls.TextBox txtDetails4;
        protected global::System.Web.UI.WebControls.Panel pnlRegistry3;
        protected global::System.Web.UI.WebControls.TextBox txtDetails5;
        protected global::System.Web.UI.WebControls.TextBox txtDetails6;
        protected global::System.Web.UI.WebControls.Panel pnlRegistry4;
        protected global::System.Web.UI.WebControls.TextBox txtDetails7;
        protected global::System.Web.UI.WebControls.TextBox txtDetails8;
        protected global::System.Web.UI.WebControls.Panel pnlRegistry5;
        protected global::System.Web.UI.WebControls.TextBox txtDetails9;
        protected global::System.Web.UI.WebControls.TextBox txtDetails10;
        protected global::System.Web.UI.WebControls.Panel pnlRegistry6;
        protected global::System.Web.UI.WebControls.TextBox txtDetails11;
        protected global::System.Web.UI.WebControls.TextBox txtDetails12;
        protected global::System.Web.UI.WebControls.Panel Panel1;
        protected global::System.Web.UI.WebControls.WizardStep Step2;
        protected global::System.Web.UI.WebControls.Label lblCompanyDisplayName;
        protected global::System.Web.UI.WebControls.TextBox txtCompanyDisplayName;
        protected global::AjaxControlToolkit.AjaxFileUpload fuplLogosmall;
        protected global::System.Web.UI.WebControls.LinkButton btnLogoRefresh;
        protected global::System.Web.UI.WebControls.Image imgLogosmall;
        protected global::AjaxControlToolkit.AjaxFileUpload fuplLogobig;
        protected global::System.Web.UI.WebControls.LinkButton btnBannerRefresh;
        protected global::System.Web.UI.WebControls.Image imgLogobig;

        /// <summary>
        /// Helper instance used throughout for SQL parameters, alerts, clearing the form and
        /// reporting errors.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();
        /// <summary>
        /// Marks the wizard step links. Index i maps to anchor aStep(i+1), found through the master
        /// page's ContentPlaceHolder1, and only the active step gets class "selected". Any failure,
        /// such as an anchor that is not found, is reported through GenerateError rather than
        /// thrown.
        /// </summary>
        protected void SetStepHighlight()
        {
            try
            {
                for (int i = 0; i < wzMain.WizardSteps.Count; i++)
                {
                    // The anchors are looked up by built-up id, so every wizard step needs a
                    // matching aStepN anchor in the content placeholder. With three steps that
                    // means aStep1 to aStep3.
                    System.Web.UI.HtmlControls.HtmlAnchor MyPanel = ((System.Web.UI.HtmlControls.HtmlAnchor)Master.FindControl("ContentPlaceHolder1").FindControl("aStep" + (i + 1).ToString()));

                    if (wzMain.ActiveStepIndex == i)
                    { MyPanel.Attributes.Add("class", "selected"); }
                    else
                    { MyPanel.Attributes.Add("class", "disabled"); }
                }
            }
            catch (Exception ex)
            {
                objGeneralFunction.GenerateError(this.Page, "wzMain_ActiveStepChanged", ex.Message);
            }
        }
        #region Custom Event
        /// <summary>
        /// Opens a record from the grid. It saves the whole id list and the clicked row position
        /// first, so the toolbar's first/previous/next/last handlers can move through the same list
        /// later.
        /// </summary>
        private void Grid_DoubleClick(object sender, ucSearchGrid.GridDoubleClickArgs e)
        {
            hdnRecordIds.Value = e.RecordIds;
            hdnRowIndex.Value = e.RowIndex.ToString();

            // Turns off the toolbar's previous buttons before the record is shown.
            ucToolBar.SetPreviousButtons(false);
            // Setting the index moves the wizard to the fields step. The record id itself comes
            // from the second cell of the clicked row.
            wzMain.ActiveStepIndex = 1;

            DisplayOperation(e.grRow.Cells[1].Text);
        }

        #endregion

        #region Tool Bar Events

        /// <summary>
        /// Each navigation handler does nothing when no grid list was stored, as happens when the
        /// form was opened through Add rather than from the grid.
        /// </summary>
        private void Tool_BarFirst(object sender, ucToolBar.ToolBarFirstArg e)
        {
            if (hdnRecordIds.Value == string.Empty) return;
            // Resets the position to the first id. For example, with "12,15,20" it loads record
            // 12.
            hdnRowIndex.Value = "0";
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }

        private void Tool_BarPrevious(object sender, ucToolBar.ToolBarPreviousArg e)
        {
            if (hdnRecordIds.Value == string.Empty) return;
            // Loads the id at the position currently held in hdnRowIndex. This handler leaves that
            // value as it is.
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }

        private void Tool_BarNext(object sender, ucToolBar.ToolBarNextArg e)
        {
            if (hdnRecordIds.Value == string.Empty) return;
            // Loads the id at the stored hdnRowIndex, the same way as the previous-record handler.
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }

        private void Tool_BarLast(object sender, ucToolBar.ToolBarLastArg e)
        {
            if (hdnRecordIds.Value == string.Empty) return;
            // Loads the id at the stored hdnRowIndex, the same way as the other navigation
            // handlers.
            DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
        }

        private void Tool_BarAdd(object sender, ucToolBar.ToolBarAddArg e)
        {
            // Only moves focus to the name box.
            txtCompanyName.Focus();
        }

        /// <summary>
        /// Refreshes the view after the toolbar's delete event. On the grid step it re-binds the
        /// grid, and on other steps it reloads or clears the form.
        /// </summary>
        private void Tool_BarDelete(object sender, ucToolBar.ToolBarDeleteArgs e)
        {
            if (wzMain.ActiveStepIndex == 0)
            {
                // The grid's current page is read from a hidden field inside the user control, so
                // the re-bind stays on the page the user was viewing. If the field cannot be
                // found, page 1 is used.
                HiddenField hdnPageIndex = (HiddenField)ucSearchGrid.FindControl("hdnPageIndex");
                if (hdnPageIndex != null)
                    ucSearchGrid.BindGrid(Convert.ToInt32(hdnPageIndex.Value));
                else
                    ucSearchGrid.BindGrid(1);
            }
            else
            {
                // With a stored grid list, the record at the current position is reloaded.
                // Otherwise every control is cleared.
                if (hdnRecordIds.Value != string.Empty)
                    DisplayOperation(hdnRecordIds.Value.ToString().Split(',')[Convert.ToInt64(hdnRowIndex.Value)]);
                else
                    objGeneralFunction.ClearControl(this.Page);
            }
        }

        #endregion

        /// <summary>
        /// Handlers are attached on every request, postbacks included, because event subscriptions
        /// are not kept between requests. Without this, toolbar and grid clicks on a postback would
        /// reach no code here.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            ucSearchGrid.GridDoubleClick += new EventHandler<ucSearchGrid.GridDoubleClickArgs>(Grid_DoubleClick);
            ucToolBar.ToolBarFirst += new EventHandler<ucToolBar.ToolBarFirstArg>(Tool_BarFirst);
            ucToolBar.ToolBarPrevious += new EventHandler<ucToolBar.ToolBarPreviousArg>(Tool_BarPrevious);
            ucToolBar.ToolBarNext += new EventHandler<ucToolBar.ToolBarNextArg>(Tool_BarNext);
            ucToolBar.ToolBarLast += new EventHandler<ucToolBar.ToolBarLastArg>(Tool_BarLast);
            ucToolBar.ToolBarDelete += new EventHandler<ucToolBar.ToolBarDeleteArgs>(Tool_BarDelete);
            ucToolBar.ToolBarAdd += new EventHandler<ucToolBar.ToolBarAddArg>(Tool_BarAdd);
            ucToolBar.ToolBarSave += new EventHandler<ucToolBar.ToolBarSaveArg>(Tool_BarSave);
            ucToolBar.ToolBarSaveAs += new EventHandler<ucToolBar.ToolBarSaveAsArg>(Tool_BarSaveAs);


            // The setup below runs only on the first GET. Labels, dropdown items and panel
            // visibility then persist through view state on postbacks.
            if (IsPostBack == false)
            {
                lblFormTitle.Text = objGeneralFunction.GetFormTitle();
                ucToolBar.SetToolBarButtons();

                //Populate Drop Down
                List<SqlParameter> parameters = new List<SqlParameter>();
                // The geographical dropdown is filled with a fixed @GeographicalLevel value, sent
                // as a TinyInt, whatever the company level.
                parameters.Add(objGeneralFunction.GetSqlParameter("@GeographicalLevel", (string)"6", SqlDbType.TinyInt, 0, System.Data.ParameterDirection.Input));
                ddlGeographicalGroup.PopulateDropDown("App_Geographical_Populate", parameters, "Geographical Info");

                // Without both MaxLevel and CompanyLevel in the route, setup stops here. The
                // markup's default labels and panel visibility then stay in place.
                if (this.Page.RouteData.Values["MaxLevel"] == null) return;
                if (this.Page.RouteData.Values["CompanyLevel"] == null) return;

                int intCompanyLevel = Convert.ToInt16(this.Page.RouteData.Values["CompanyLevel"]);
                // The step-navigation Next button lives in the wizard's template container, so it
                // is found by its container-qualified id.
                Button btnStepNext = (Button)wzMain.FindControl("StepNavigationTemplateContainerID$btnStepNext");

                // Levels above 1 pick a parent from the group dropdown, filled for the current
                // level. The panel's visibility later makes SaveData require a selection.
                if (intCompanyLevel > 1)
                {
                    parameters = new List<SqlParameter>();
                    parameters.Add(objGeneralFunction.GetSqlParameter("@CompanyLevel", (string)intCompanyLevel.ToString(), SqlDbType.TinyInt, 0, System.Data.ParameterDirection.Input));
                    ddlCompanyGroup.PopulateDropDown("App_Company_Populate", parameters, "Company Group");

                    pnlCompanyGroup.Visible = true;
                }

                // Only levels 1, 2 and 3 get their own label and placeholder text. Any other level
                // keeps the text from the markup.
                if (intCompanyLevel == 1)
                {
                    lblCompanyName.Text = "Company*";
                    txtCompanyName.Attributes.Add("placeholder", "Enter Companay");
                }
                if (intCompanyLevel == 2)
                {
                    lblCompanyName.Text = "Business Unit*";
                    txtCompanyName.Attributes.Add("placeholder", "Enter Business Unit");
                }
                if (intCompanyLevel == 3)
                {
                    lblCompanyName.Text = "Branch*";
                    txtCompanyName.Attributes.Add("placeholder", "Enter Branch");
                }

                // Shows registry panels 2 to MaxReg. For example, MaxReg 4 shows pnlRegistry2, 3
                // and 4, while MaxReg 1 or less shows none. The loop looks each panel up by name,
                // so each number in that range needs a matching panel in the wizard.
                if (this.Page.RouteData.Values["MaxReg"] != null)
                {
                    Panel pnlRegistry;

                    for (int j = 2; j <= Convert.ToInt16(this.Page.RouteData.Values["MaxReg"]); j++)
                    {
                        pnlRegistry = ((Panel)wzMain.FindControl("pnlRegistry" + j.ToString()));
                        pnlRegistry.Visible = true;
                    }
                }

                // Below the maximum level, the third step is hidden along with its link, the Next
                // button and pnlMaxLevel. For example, level 2 with MaxLevel 3 hides them, and
                // level 3 with MaxLevel 3 shows them.
                if (intCompanyLevel < Convert.ToInt16(this.Page.RouteData.Values["MaxLevel"]))
                {
                    pnlMaxLevel.Visible = false;
                    lStep3.Visible = false;
                    btnStepNext.Visible = false;
                }
                else
                {
                    lStep3.Visible = true;
                    pnlMaxLevel.Visible = true;
                    btnStepNext.Visible = true;
                }
            }
        }
        /// <summary>
        /// Runs after every step change, whether from the grid, the Next/Previous buttons or the
        /// wizard. It re-marks the step links, resets the toolbar and sets the toolbar's navigation
        /// buttons for the new step.
        /// </summary>
        protected void wzMain_ActiveStepChanged(object sender, EventArgs e)
        {
            SetStepHighlight();
            ucToolBar.SetToolBarButtons();
            // Entering the third step fills the display name from the step-1 name and label. It
            // also publishes the record id for the logo handlers.
            if (wzMain.ActiveStepIndex == 2)        // Third Tab Begin
            {
                ucToolBar.SetNavigationButton(false);
                txtCompanyDisplayName.Text = txtCompanyName.Text;
                lblCompanyDisplayName.Text = lblCompanyName.Text;
                // The upload-complete and refresh handlers read the record id from this session
                // value, not from hdnRecordId. They depend on this step having been entered first.
                Session["LogoRecordId"]=hdnRecordId.Value;

                // Shows any logos already stored for this record. DisplayImage clears an image
                // when its file is missing.
                DisplayImage(hdnRecordId.Value, "S");
                DisplayImage(hdnRecordId.Value, "B");
            }
            else if (wzMain.ActiveStepIndex == 1)
            {
                // Only the fields step gets navigation buttons enabled.
                ucToolBar.SetNavigationButton(true);
            }
            else if (wzMain.ActiveStepIndex == 0)
            {
                ucToolBar.SetNavigationButton(false);
            }
        }

        /// <summary>
        /// Passes the toolbar's action name through to SaveData, which uses it to decide whether a
        /// new record's form is cleared.
        /// </summary>
        protected void Tool_BarSave(object sender, ucToolBar.ToolBarSaveArg e)
        {
            SaveData(e.action.ToString());
        }

        protected void Tool_BarSaveAs(object sender, ucToolBar.ToolBarSaveAsArg e)
        {
            // Save As sends key 0, the same key an unsaved new record carries, with the current
            // field values. The id returned by the procedure then replaces it.
            hdnRecordId.Value = "0";
            SaveData(e.action.ToString());
        }

        /// <summary>
        /// Checks the required dropdowns, then sends every field to App_Company_Manage. It shows
        /// the returned message and updates hdnRecordId and the toolbar from the returned id.
        /// </summary>
        private void SaveData(string Action)
        {
            // CompanyLevel comes only from the route. Without it nothing is sent and an alert is
            // shown.
            if (this.Page.RouteData.Values["CompanyLevel"] == null)
            {
                objGeneralFunction.BootBoxAlert("CANNOT FIND RECORD TYPE. PLEASE CONTACT ADMINISTRATOR", this.Page);
                return;
            }

            // "0" is sent as GroupId when the group panel is hidden (level 1) or its inner
            // dropdown cannot be found.
            string ddlCompanyValue="0";
            if (pnlCompanyGroup.Visible==true)
            {
                DropDownList ddlCompany = (DropDownList)ddlCompanyGroup.FindControl("ddl");
                if (ddlCompany != null)
                {
                    // Index 0 is treated as the dropdown's "nothing chosen" entry, so choosing it
                    // stops the save with an alert.
                    if (ddlCompany.SelectedIndex == 0)
                    {
                        objGeneralFunction.BootBoxAlert("PLEASE SELECT COMPANY GROUP INFO", this.Page);
                        return;
                    }
                    ddlCompanyValue = ddlCompany.SelectedValue;
                }
            }
            
            // The geographical choice is required the same way. "0" is sent only when the inner
            // dropdown cannot be found.
            string ddlGeographicalValue="0";
            DropDownList ddlGeographical = (DropDownList)ddlGeographicalGroup.FindControl("ddl");
            if (ddlGeographical != null)
            {
                if (ddlGeographical.SelectedIndex == 0)
                {
                    objGeneralFunction.BootBoxAlert("PLEASE SELECT GEOGRAHICAL INFO", this.Page);
                    return;
                }
                ddlGeographicalValue = ddlGeographical.SelectedValue;
            }

            // An empty key becomes "0" so the BigInt parameter always gets a number.
            if (hdnRecordId.Value == string.Empty) hdnRecordId.Value = "0";

            List<SqlParameter> parameters = new List<SqlParameter>();
            parameters.Add(objGeneralFunction.GetSqlParameter("@hdnRecordKeyId", hdnRecordId.Value, SqlDbType.BigInt, 0, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@GroupId", ddlCompanyValue, SqlDbType.BigInt, 0, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@CompanyLevel", this.Page.RouteData.Values["CompanyLevel"].ToString(), SqlDbType.TinyInt, 0, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@CompanyName", txtCompanyName.Text.Trim().ToString(), SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@CompanyCode", txtCompanyCode.Text.Trim().ToString(), SqlDbType.NVarChar, 20, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@CompanyAddress", txtCompanyAddress.Text.Trim().ToString(), SqlDbType.NVarChar, 255, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@GeographicalId", ddlGeographicalValue, SqlDbType.BigInt, 0, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@Pincode", txtPincode.Text.Trim().ToString(), SqlDbType.NVarChar, 25, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@Telephone", txtTelephone.Text.Trim().ToString(), SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@Fax", txtFax.Text.Trim().ToString(), SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@Email", txtEmail.Text.Trim().ToString(), SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@Web", txtWeb.Text.Trim().ToString(), SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@Details1", txtDetails1.Text.Trim().ToString(), SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@Details2", txtDetails2.Text.Trim().ToString(), SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@Details3", txtDetails3.Text.Trim().ToString(), SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@Details4", txtDetails4.Text.Trim().ToString(), SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@Details5", txtDetails5.Text.Trim().ToString(), SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@Details6", txtDetails6.Text.Trim().ToString(), SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@Details7", txtDetails7.Text.Trim().ToString(), SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@Details8", txtDetails8.Text.Trim().ToString(), SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@Details9", txtDetails9.Text.Trim().ToString(), SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@Details10", txtDetails10.Text.Trim().ToString(), SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
            // Details11 and Details12 are sent with sizes 110 and 120, while Details1 to Details10
            // use 100.
            parameters.Add(objGeneralFunction.GetSqlParameter("@Details11", txtDetails11.Text.Trim().ToString(), SqlDbType.NVarChar, 110, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@Details12", txtDetails12.Text.Trim().ToString(), SqlDbType.NVarChar, 120, System.Data.ParameterDirection.Input));
            // Record status is sent as the radio list's position, not its value. DisplayOperation
            // maps the stored number back to a position, so the list order must match the stored
            // codes.
            parameters.Add(objGeneralFunction.GetSqlParameter("@RecordStatus", optRecordStatus.SelectedIndex.ToString(), SqlDbType.TinyInt, 0, System.Data.ParameterDirection.Input));
            // Needs a logged-in session. A missing LoginName throws here.
            parameters.Add(objGeneralFunction.GetSqlParameter("@LoginName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Input));
            // The two output parameters carry the procedure's message and the id it returns.
            // ExecuteSP hands them back as msg and tag.
            parameters.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, System.Data.ParameterDirection.Output));
            parameters.Add(objGeneralFunction.GetSqlParameter("@ReturnId", (object)0, SqlDbType.BigInt, 0, System.Data.ParameterDirection.Output));

            CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();

            string msg = string.Empty;
            Int64 tag = 0;
            objDataLayer.ExecuteSP("App_Company_Manage", parameters.ToArray(), out msg, out tag);

            objGeneralFunction.BootBoxAlert(msg, this.Page);
            // For a new record (key "0"), a positive id with the Save action clears the form for
            // the next entry. Any other action or result keeps the returned id instead. For
            // example, Save As with tag 57 leaves hdnRecordId at "57" and turns on the toolbar's
            // add buttons.
            if (hdnRecordId.Value == "0")
            {
                if (tag > 0 && Action.ToString() == "Save")
                    objGeneralFunction.ClearControl(this.Page);
                else
                {
                    hdnRecordId.Value = tag.ToString();
                    ucToolBar.SetToolBarAddButtons(true);
                }
            }
            else
            {
                // For an existing record, the key is replaced by whatever id the procedure
                // returns.
                hdnRecordId.Value = tag.ToString();
                ucToolBar.SetToolBarAddButtons(true);
            }
        }

        /// <summary>
        /// Loads one record by id for the current level into the step 1 fields. If several rows
        /// come back, the last one read wins.
        /// </summary>
        private void DisplayOperation(string strRecordId)
        {
            List<SqlParameter> parameters = new List<SqlParameter>();
            // The id is sent with the route's CompanyLevel, so a record is found only among
            // records of the level this page was opened for.
            parameters.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", strRecordId, SqlDbType.BigInt, 0, System.Data.ParameterDirection.Input));
            parameters.Add(objGeneralFunction.GetSqlParameter("@CompanyLevel", this.Page.RouteData.Values["CompanyLevel"], SqlDbType.TinyInt, 0, System.Data.ParameterDirection.Input));

            CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
            SqlDataReader dr = objDataLayer.GetDataReader("App_Company_List", parameters.ToArray());

            if (dr.HasRows)
            {
                while (dr.Read())
                {
                    // Storing the loaded key makes a later Save update this record instead of
                    // sending 0.
                    hdnRecordId.Value = dr["CompanyId"].ToString();

                    ddlCompanyGroup.SelectDropDown(dr["GroupId"].ToString());
                    txtCompanyName.Text = dr["CompanyName"].ToString();
                    txtCompanyCode.Text = dr["CompanyCode"].ToString();
                    txtCompanyAddress.Text = dr["CompanyAddress"].ToString();
                    ddlGeographicalGroup.SelectDropDown(dr["GeographicalId"].ToString());
                    txtPincode.Text = dr["Pincode"].ToString();
                    txtTelephone.Text = dr["Telephone"].ToString();
                    txtFax.Text = dr["Fax"].ToString();
                    txtEmail.Text = dr["Email"].ToString();
                    txtWeb.Text = dr["Web"].ToString();
                    txtDetails1.Text = dr["Details1"].ToString();
                    txtDetails2.Text = dr["Details2"].ToString();
                    txtDetails3.Text = dr["Details3"].ToString();
                    txtDetails4.Text = dr["Details4"].ToString();
                    txtDetails5.Text = dr["Details5"].ToString();
                    txtDetails6.Text = dr["Details6"].ToString();
                    txtDetails7.Text = dr["Details7"].ToString();
                    txtDetails8.Text = dr["Details8"].ToString();
                    txtDetails9.Text = dr["Details9"].ToString();
                    txtDetails10.Text = dr["Details10"].ToString();
                    txtDetails11.Text = dr["Details11"].ToString();
                    txtDetails12.Text = dr["Details12"].ToString();
                    // The stored status number becomes the radio list position, matching how
                    // SaveData sends SelectedIndex.
                    optRecordStatus.SelectedIndex = (int)Convert.ToInt16(dr["RecordStatus"].ToString());
                }
            }
            else
            {
                objGeneralFunction.BootBoxAlert("NO RECORDS TO BE DISPLAYED", this.Page);
            }

            // The reader is closed after every row has been read, before the method returns.
            dr.Close();
            objDataLayer = null;
        }

        /// <summary>
        /// Moves one step forward. The resulting ActiveStepChanged event re-marks the step links
        /// and toolbar.
        /// </summary>
        protected void btnStepNext_Click(object sender, EventArgs e)
        {
            wzMain.ActiveStepIndex = wzMain.ActiveStepIndex + 1;
        }

        /// <summary>
        /// Moves one step back, with the same follow-up through ActiveStepChanged.
        /// </summary>
        protected void btnStepPrevious_Click(object sender, EventArgs e)
        {
            wzMain.ActiveStepIndex = wzMain.ActiveStepIndex - 1;
        }

        /// <summary>
        /// Points the small ("S") or big (any other value) logo image at the record's PNG under
        /// ~/CompanyLogo when that file exists, and clears the image otherwise. A null or non-digit
        /// id leaves the path empty, which takes the clearing branch.
        /// </summary>
        protected void DisplayImage(string strRecordId,string strImageType)
        {
            string strFilePath=string.Empty;
            if (IsRecordIdValue(strRecordId))
            {
                if(strImageType=="S")
                    strFilePath = Server.MapPath("~/CompanyLogo/" + strRecordId + "_Logo_Small.png");
                else
                    strFilePath = Server.MapPath("~/CompanyLogo/" + strRecordId + "_Logo_Big.png");
            }

            if (strFilePath != string.Empty && System.IO.File.Exists(strFilePath))
            {
                if (strImageType == "S")
                {
                    // The tick count added as a query string changes the URL on every call. The
                    // browser then fetches the newly uploaded file instead of a cached copy.
                    imgLogosmall.ImageUrl = "~/CompanyLogo/" + strRecordId + "_Logo_Small.png?" + DateTime.Now.Ticks.ToString();
                    imgLogosmall.DataBind();
                }
                else
                {
                    imgLogobig.ImageUrl = "~/CompanyLogo/" + strRecordId + "_Logo_Big.png?" + DateTime.Now.Ticks.ToString();
                    imgLogobig.DataBind();
                }
            }
            else
            {
                if (strImageType == "S")
                {
                    // A null URL removes the picture, so a record without a logo does not show the
                    // previous record's image.
                    imgLogosmall.ImageUrl = null;
                    imgLogosmall.DataBind();
                }
                else
                {
                    imgLogobig.ImageUrl = null;
                    imgLogobig.DataBind();
                }
            }
        }

        /// <summary>
        /// The small logo is fitted into a 150 by 150 canvas.
        /// </summary>
        protected void fuplLogosmall_UploadComplete(object sender, AjaxControlToolkit.AjaxFileUploadEventArgs e)
        {
            UploadImage(e.FileName, 150.0, 150.0, "S");
        }

        /// <summary>
        /// Accepts only a non-null string made entirely of ASCII digits, such as "42". An empty
        /// string also passes, since All over no characters returns true.
        /// </summary>
        private static bool IsRecordIdValue(string strRecordId)
        {
            return strRecordId != null && strRecordId.All(c => c >= '0' && c <= '9');
        }

        /// <summary>
        /// Saves the upload under the record's logo name, then rewrites it as a PNG of exactly
        /// MaxWidth by MaxHeight. The image is scaled to fit and centred on black, and the width
        /// and height limits are swapped for portrait images. Errors are shown as alerts.
        /// </summary>
        protected void UploadImage(string strFileName, double MaxWidth, double MaxHeight,string strType)
        {
            try
            {
                // The record id comes from the session value set when the third step was entered.
                // A value that is not all digits stops the upload without saving anything.
                string strRecordId = Convert.ToString(Session["LogoRecordId"]);
                if (!IsRecordIdValue(strRecordId)) return;

                string strNewFilePath = string.Empty;
                if (strType == "S")
                {
                    strNewFilePath = Server.MapPath("~/CompanyLogo/" + strRecordId + "_Logo_Small.png");
                    fuplLogosmall.SaveAs(strNewFilePath);
                }
                else
                {
                    strNewFilePath = Server.MapPath("~/CompanyLogo/" + strRecordId + "_Logo_Big.png");
                    fuplLogobig.SaveAs(Server.MapPath("~/CompanyLogo/" + strRecordId + "_Logo_Big.png"));
                }

                fuplLogobig.Dispose();

                try
                {
                    // The raw upload is read back from the same path the resized logo will be
                    // written to.
                    System.Drawing.Image originalBMP = System.Drawing.Image.FromFile(strNewFilePath);
                    int width = originalBMP.Width;
                    int height = originalBMP.Height;

                    // Portrait images swap the limits so the canvas turns too. For example, a
                    // 200x400 big logo gets a 150 wide by 550 high canvas instead of 550x150.
                    if (width < height)
                    {
                        double temp = MaxWidth;
                        MaxWidth = MaxHeight;
                        MaxHeight = temp;
                    }

                    int sourceX = 0, sourceY = 0, destX = 0, destY = 0;
                    float nPercent = 0, nPercentW = 0, nPercentH = 0;
                    // The smaller of the two scale factors fits the whole image inside the canvas,
                    // and the other axis is centred. For example, 300x200 into 150x150 gives
                    // factors 0.5 (width) and 0.75 (height). It scales by 0.5 to 150x100 and sets
                    // destY = (150 - 100) / 2 = 25.
                    nPercentW = ((float)MaxWidth / (float)width);
                    nPercentH = ((float)MaxHeight / (float)height);

                    // When height limits the scale, the image is centred horizontally through
                    // destX. Otherwise it is centred vertically through destY. Images smaller than
                    // the canvas are enlarged, because the factor can exceed 1.
                    if (nPercentH < nPercentW)
                    {
                        nPercent = nPercentH;
                        destX = System.Convert.ToInt16((MaxWidth - (width * nPercent)) / 2);
                    }
                    else
                    {
                        nPercent = nPercentW;
                        destY = System.Convert.ToInt16((MaxHeight - (height * nPercent)) / 2);
                    }

                    int destWidth = (int)(width * nPercent);
                    int destHeight = (int)(height * nPercent);

                    // The canvas always has the full limit size. The black Clear fills the bands
                    // the scaled image leaves uncovered.
                    Bitmap bmPhoto = new Bitmap(System.Convert.ToInt32(MaxWidth), System.Convert.ToInt32(MaxHeight), System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                    bmPhoto.SetResolution(originalBMP.HorizontalResolution, originalBMP.VerticalResolution);

                    Graphics grPhoto = Graphics.FromImage(bmPhoto);

                    /* For Cleaning black area in undersized image*/
                    grPhoto.Clear(System.Drawing.Color.Black);
                    /* End of For Cleaning black area in undersized image*/

                    grPhoto.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
                    grPhoto.DrawImage(originalBMP, new Rectangle(destX, destY, destWidth, destHeight), new Rectangle(sourceX, sourceY, width, height), GraphicsUnit.Pixel);

                    grPhoto.Dispose();
                    // Image.FromFile keeps the file locked until disposed. The original has to be
                    // released before the resized bitmap is saved over the same path.
                    originalBMP.Dispose();

                    // The type code picks the same file name used by DisplayImage, so refreshing
                    // after an upload shows the resized result.
                    if(strType=="S")
                        bmPhoto.Save(Server.MapPath("~/CompanyLogo/" + strRecordId + "_Logo_Small.png"), System.Drawing.Imaging.ImageFormat.Png);
                    else
                        bmPhoto.Save(Server.MapPath("~/CompanyLogo/" + strRecordId + "_Logo_Big.png"), System.Drawing.Imaging.ImageFormat.Png);
                }
                catch (Exception Exp)
                {
                    objGeneralFunction.BootBoxAlert(Exp.Message, this.Page);
                }
            }
            catch (Exception Exp)
            {
                objGeneralFunction.BootBoxAlert(Exp.Message, this.Page);
            }
        }

        /// <summary>
        /// Reloads the big logo for the session's record id. Session["LogoRecordId"] must be set,
        /// as it is once the third step has been entered, or ToString throws.
        /// </summary>
        protected void btnBannerRefresh_Click(object sender, EventArgs e)
        {
            DisplayImage(Session["LogoRecordId"].ToString(), "B");
        }

        /// <summary>
        /// Reloads the small logo the same way, with the same need for the session value.
        /// </summary>
        protected void btnLogoRefresh_Click(object sender, EventArgs e)
        {
            DisplayImage(Session["LogoRecordId"].ToString(), "S");
        }

        /// <summary>
        /// The big logo is fitted into 550 wide by 150 high, or 150 by 550 for portrait images.
        /// </summary>
        protected void fuplLogobig_UploadComplete(object sender, AjaxControlToolkit.AjaxFileUploadEventArgs e)
        {
            UploadImage(e.FileName, 550.0, 150.0, "B");
        }
    }
}
