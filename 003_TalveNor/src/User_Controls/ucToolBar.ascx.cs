/*
 * Acts as the shared record toolbar for a wizard-based form page. Each button handler raises a
 * matching event with its own argument class, so the host page does the actual work. Button
 * visibility comes from the public Display flags. Enablement comes from a decrypted access string
 * kept in session, where positions 1 to 5 govern Add, Edit, Save/SaveAs, Delete and Print. Record
 * navigation and delete reach into the master page's ContentPlaceHolder1 for hidden fields:
 * hdnRecordIds is a comma-separated ID list, hdnRowIndex is a zero-based position in it, and
 * hdnRecordId is the current ID. They also use the wzMain wizard, whose step 0 is the search grid
 * and whose later steps are the detail view.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace TalveNor.User_Controls
{
    public partial class ucToolBar : System.Web.UI.UserControl
    {
        #region "Declaration"
        /// <summary>
        /// Host pages set any of these to "N" before the first load to hide the matching button.
        /// Any other value leaves the button visible.
        /// </summary>
        public string DisplaySaveAs = "Y";
        public string DisplaySave = "Y";
        public string DisplayPrint = "Y";
        public string DisplayDelete = "Y";
        public string DisplayAdd = "Y";
        public string DisplayEdit = "Y";
        /// <summary>
        /// Filled by CheckAccessRights and SetToolBarButtons. btnAdd_Click reads it straight after
        /// CheckAccessRights, so that call must come first.
        /// </summary>
        string strAccess;
        GeneralFunction objGeneralFunction = new GeneralFunction();
        #endregion
        #region "Events Arguments Classes"

        public class ToolBarFirstArg : EventArgs
        {
            public enum ToolBarFirst { First };
            public ToolBarFirst action;
            public bool handled = true;                   // event handled default true

            public ToolBarFirstArg(ToolBarFirst a)
            {
                action = a;
            }
        }

        public class ToolBarPreviousArg : EventArgs
        {
            public enum ToolBarPrevious { Previous };
            public ToolBarPrevious action;

            public ToolBarPreviousArg(ToolBarPrevious a)
            {
                action = a;
            }
        }

        public class ToolBarNextArg : EventArgs
        {
            public enum ToolBarNext { Next };
            public ToolBarNext action;

            public ToolBarNextArg(ToolBarNext a)
            {
                action = a;
            }
        }

        public class ToolBarLastArg : EventArgs
        {
            public enum ToolBarLast { Last };
            public ToolBarLast action;

            public ToolBarLastArg(ToolBarLast a)
            {
                action = a;
            }
        }

        public class ToolBarAddArg : EventArgs
        {
            public enum ToolBarAdd { Add };
            public ToolBarAdd action;
            public bool handled = true;                   // event handled default true
            public ToolBarAddArg(ToolBarAdd a)
            {
                action = a;
            }
        }

        public class ToolBarEditArg : EventArgs
        {
            /// <summary>
            /// Carries the single ID that btnEdit_Click took from the search grid's
            /// hdnDeleteRecordIds field.
            /// </summary>
            public string RecordId
            {
                get;
                private set;
            }
            public string action
            {
                get;
                private set;
            }
            public bool handled = true;
            public ToolBarEditArg(string action, string RecordId)
            {
                this.RecordId = RecordId;
                this.action = "Edit";
            }
        }

        public class ToolBarSaveArg : EventArgs
        {
            public enum ToolBarSave { Save };

            public ToolBarSave action;
            public bool handled = true;                   // event handled default true

            public ToolBarSaveArg(ToolBarSave a)
            {
                action = a;
            }
        }

        public class ToolBarSaveAsArg : EventArgs
        {
            public enum ToolBarSaveAs { SaveAs };

            public ToolBarSaveAs action;
            public bool handled = true;                   // event handled default true

            public ToolBarSaveAsArg(ToolBarSaveAs a)
            {
                action = a;
            }
        }

        public class ToolBarDeleteArgs : EventArgs
        {
            public enum ToolBarDelete { Delete };

            public ToolBarDelete action;
            /// <summary>
            /// Defaults to false, while the other argument classes that have a handled flag default
            /// it to true.
            /// </summary>
            public bool handled = false;

            public ToolBarDeleteArgs(ToolBarDelete a)
            {
                action = a;
            }
        }

        public class ToolBarPrintArg : EventArgs
        {
            public enum ToolBarPrint { Print };

            public ToolBarPrint action;
            public bool handled = true;                   // event handled default true

            public ToolBarPrintArg(ToolBarPrint a)
            {
                action = a;
            }
        }
        #endregion
        #region "First/Previous/Next/Last"
        /// <summary>
        /// Each event starts with an empty delegate, so raising it with no subscriber attached does
        /// not throw a NullReferenceException.
        /// </summary>
        public event EventHandler<ToolBarFirstArg> ToolBarFirst = delegate { };
        protected void OnFirst()
        {
            ToolBarFirstArg myarg = new ToolBarFirstArg(ToolBarFirstArg.ToolBarFirst.First);
            ToolBarFirst(this, myarg);
        }

        public event EventHandler<ToolBarPreviousArg> ToolBarPrevious = delegate { };
        protected void OnPrevious()
        {
            ToolBarPreviousArg myarg = new ToolBarPreviousArg(ToolBarPreviousArg.ToolBarPrevious.Previous);
            ToolBarPrevious(this, myarg);
        }

        public event EventHandler<ToolBarNextArg> ToolBarNext = delegate { };
        protected void OnNext()
        {
            ToolBarNextArg myarg = new ToolBarNextArg(ToolBarNextArg.ToolBarNext.Next);
            ToolBarNext(this, myarg);
        }

        public event EventHandler<ToolBarLastArg> ToolBarLast = delegate { };
        protected void OnLast()
        {
            ToolBarLastArg myarg = new ToolBarLastArg(ToolBarLastArg.ToolBarLast.Last);
            ToolBarLast(this, myarg);
        }

        #endregion
        #region "Add/Edit/Save/Delete/Print"
        public event EventHandler<ToolBarAddArg> ToolBarAdd = delegate { };
        protected void OnAdd()
        {
            ToolBarAddArg myarg = new ToolBarAddArg(ToolBarAddArg.ToolBarAdd.Add);
            ToolBarAdd(this, myarg);
        }

        public event EventHandler<ToolBarEditArg> ToolBarEdit = delegate { };
        protected void OnEdit(string RecordId)
        {
            ToolBarEditArg myarg = new ToolBarEditArg("Edit", RecordId);
            ToolBarEdit(this, myarg);
        }

        public event EventHandler<ToolBarSaveArg> ToolBarSave = delegate { };
        protected void OnSave()
        {
            ToolBarSaveArg myarg = new ToolBarSaveArg(ToolBarSaveArg.ToolBarSave.Save);
            ToolBarSave(this, myarg);
        }

        public event EventHandler<ToolBarSaveAsArg> ToolBarSaveAs = delegate { };
        protected void OnSaveAs()
        {
            ToolBarSaveAsArg myarg = new ToolBarSaveAsArg(ToolBarSaveAsArg.ToolBarSaveAs.SaveAs);
            ToolBarSaveAs(this, myarg);
        }

        public event EventHandler<ToolBarDeleteArgs> ToolBarDelete = delegate { };
        protected void OnDelete()
        {
            ToolBarDeleteArgs myarg = new ToolBarDeleteArgs(ToolBarDeleteArgs.ToolBarDelete.Delete);
            ToolBarDelete(this, myarg);
        }

        public event EventHandler<ToolBarPrintArg> ToolBarPrint = delegate { };
        protected void OnPrint()
        {
            ToolBarPrintArg myarg = new ToolBarPrintArg(ToolBarPrintArg.ToolBarPrint.Print);
            ToolBarPrint(this, myarg);
        }
        #endregion
        /// <summary>
        /// Load runs before postback click handlers in the page lifecycle, so the enabling that
        /// handlers do happens after AccessRight has disabled buttons.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {

            // Hiding is applied on the first request only. The Visible state set here carries over
            // postbacks through view state.
            if (!IsPostBack)
            {
                PopulateReports();
                if (DisplaySave == "N")
                    btnSave.Visible = false;

                if (DisplaySaveAs == "N")
                    btnSaveAs.Visible = false;

                if (DisplayPrint == "N")
                    btnPrint.Visible = false;

                if (DisplayDelete == "N")
                    btnDelete.Visible = false;

                if (DisplayAdd == "N")
                    btnAdd.Visible = false;

                if (DisplayEdit == "N")
                    btnEdit.Visible = false;
            }
            // Runs on every request because Enabled changes made by handlers are reapplied against
            // the access string each time.
            AccessRight();
        }
        /// <summary>
        /// Only disables buttons and never re-enables them. An empty decrypted string leaves every
        /// button as it is. Position 0 of the string is not consulted here.
        /// </summary>
        protected void AccessRight()
        {
            try
            {
                string streadline;

                streadline = clsCryptography.Decrypt(Session["AccessRight"].ToString());
                if (streadline == null || streadline == string.Empty)
                    return;

                if (streadline.Substring(1, 1) == "0")
                    btnAdd.Enabled = false;

                if (streadline.Substring(2, 1) == "0")
                    btnEdit.Enabled = false;

                // A single position governs both Save and SaveAs.
                if (streadline.Substring(3, 1) == "0")
                {
                    btnSave.Enabled = false;
                    btnSaveAs.Enabled = false;
                }
                if (streadline.Substring(4, 1) == "0")
                    btnDelete.Enabled = false;

                if (streadline.Substring(5, 1) == "0")
                    btnPrint.Enabled = false;
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// Does not change hdnRowIndex itself. It only sets the buttons for being at the start and
        /// raises the event.
        /// </summary>
        protected void btnFirst_Click(object sender, EventArgs e)
        {
            btnFirst.Enabled = false;
            btnPrevious.Enabled = false;
            btnNext.Enabled = true;
            btnLast.Enabled = true;
            OnFirst();
        }

        /// <summary>
        /// Moves one row back in the hidden ID list. Once the index reaches 0, First and Previous
        /// are disabled. For example, index 2 becomes 1 and the buttons stay enabled, while index 1
        /// becomes 0 and they are disabled.
        /// </summary>
        protected void btnPrevious_Click(object sender, EventArgs e)
        {
            ContentPlaceHolder cpl = (ContentPlaceHolder)Page.Master.FindControl("ContentPlaceHolder1");

            if (cpl != null)
            {
                HiddenField hdnRecordId = (HiddenField)cpl.FindControl("hdnRecordIds");

                if (hdnRecordId != null)
                {
                    HiddenField hdnRowIndex = (HiddenField)cpl.FindControl("hdnRowIndex");

                    if (hdnRowIndex != null)
                    {
                        // The decrement happens whenever both hidden fields exist. The list in
                        // hdnRecordIds is only checked for presence, not for its content.
                        hdnRowIndex.Value = (Convert.ToInt64(hdnRowIndex.Value) - 1).ToString();
                        if (Convert.ToInt64(hdnRowIndex.Value) > 0)
                        {
                            SetPreviousButtons(true);
                        }
                        else
                            SetPreviousButtons(false);
                    }
                }
            }
            OnPrevious();

        }

        /// <summary>
        /// The last valid index is the comma count. For "5,8,9" it is 2. At index 1 the step moves
        /// to 2, which equals the last index, so Next and Last are disabled.
        /// </summary>
        protected void btnNext_Click(object sender, EventArgs e)
        {
            ContentPlaceHolder cpl = (ContentPlaceHolder)Page.Master.FindControl("ContentPlaceHolder1");

            if (cpl != null)
            {
                HiddenField hdnRecordId = (HiddenField)cpl.FindControl("hdnRecordIds");

                if (hdnRecordId != null)
                {
                    HiddenField hdnRowIndex = (HiddenField)cpl.FindControl("hdnRowIndex");

                    if (hdnRowIndex != null)
                    {
                        // Increments only while there is a later row, so the index never passes
                        // the last one.
                        if (hdnRecordId.Value.Split(',').Length - 1 > Convert.ToInt64(hdnRowIndex.Value))
                            hdnRowIndex.Value = (Convert.ToInt64(hdnRowIndex.Value) + 1).ToString();

                        if (Convert.ToInt64(hdnRowIndex.Value) < hdnRecordId.Value.Split(',').Length - 1)
                        {
                            SetNextButtons(true);
                        }
                        else
                            SetNextButtons(false);
                    }
                }
            }
            OnNext();
        }

        /// <summary>
        /// Sets the buttons for the end position first, then points hdnRowIndex at the last entry.
        /// For "5,8,9" that gives "2".
        /// </summary>
        protected void btnLast_Click(object sender, EventArgs e)
        {
            btnFirst.Enabled = true;
            btnPrevious.Enabled = true;
            btnNext.Enabled = false;
            btnLast.Enabled = false;


            ContentPlaceHolder cpl = (ContentPlaceHolder)Page.Master.FindControl("ContentPlaceHolder1");

            if (cpl != null)
            {
                HiddenField hdnRecordId = (HiddenField)cpl.FindControl("hdnRecordIds");

                if (hdnRecordId != null)
                {
                    HiddenField hdnRowIndex = (HiddenField)cpl.FindControl("hdnRowIndex");

                    if (hdnRowIndex != null)
                    {
                        hdnRowIndex.Value = (hdnRecordId.Value.Split(',').Length - 1).ToString();
                    }
                }
            }
            OnLast();
        }

        /// <summary>
        /// First and Previous end up enabled in both branches. Only Next and Last follow the flag.
        /// </summary>
        public void SetNextButtons(bool blnNext)
        {
            btnNext.Enabled = blnNext;
            btnLast.Enabled = blnNext;
            if (!blnNext)
            {

                btnFirst.Enabled = true;
                btnPrevious.Enabled = true;
            }
            else
            {
                btnFirst.Enabled = true;
                btnPrevious.Enabled = true;
            }
        }
        /// <summary>
        /// Next and Last end up enabled in both branches. Passing false also enables Save.
        /// </summary>
        public void SetPreviousButtons(bool blnPrevious)
        {
            btnFirst.Enabled = blnPrevious;
            btnPrevious.Enabled = blnPrevious;

            if (!blnPrevious)
            {
                btnNext.Enabled = true;
                btnLast.Enabled = true;
                btnSave.Enabled = true;
            }
            else
            {
                btnNext.Enabled = true;
                btnLast.Enabled = true;
            }
        }

        /// <summary>
        /// Switches the wizard to a blank detail step for a new record. Clearing the form controls
        /// and setting hdnRecordId to "0" must come before OnAdd so that subscribers see an empty,
        /// new record.
        /// </summary>
        protected void btnAdd_Click(object sender, EventArgs e)
        {
            if (!CheckAccessRights(1))
                return;

            btnPrint.Enabled = false;
            btnDelete.Enabled = false;
            // Depends on strAccess having just been filled by CheckAccessRights. Save is only
            // enabled here, never disabled.
            if (strAccess.Substring(3, 1) == "1")
                btnSave.Enabled = true;

            ContentPlaceHolder cpl = (ContentPlaceHolder)Page.Master.FindControl("ContentPlaceHolder1");
            if (cpl != null)
            {
                objGeneralFunction.ClearControl(cpl);
                HiddenField hdnRecordId = (HiddenField)cpl.FindControl("hdnRecordId");
                if (hdnRecordId != null)
                    hdnRecordId.Value = "0";

                Wizard objWz = (Wizard)cpl.FindControl("wzMain");
                if (objWz != null)
                {
                    // Step 1 is the detail step. The wizard's own step Next button is disabled
                    // while a new record is entered.
                    objWz.ActiveStepIndex = 1;
                    Button btnStepNext = objGeneralFunction.GetControlFromWizard(objWz, GeneralFunction.WizardNavigationTempContainer.StepNavigationTemplateContainerID, "btnStepNext") as Button;
                    if (btnStepNext != null)
                        btnStepNext.Enabled = false;
                    Label objLbl = (Label)objWz.FindControl("lblLastModication");
                    if (objLbl != null)
                        objLbl.Text = string.Empty;
                }
            }
            pnlNavigation.Visible = false;
            OnAdd();
        }

        /// <summary>
        /// Builds a delete command string from the search grid's hdnSearchDelete template and
        /// passes it to ExecuteDeleteData. On the detail step it deletes the current record. On
        /// step 0 it deletes the checked grid rows. Any missing control or empty selection shows an
        /// alert and stops before the data layer is called.
        /// </summary>
        protected void btnDelete_Click(object sender, EventArgs e)
        {
            if (!CheckAccessRights(4))
                return;

            HiddenField hdnRecordId = null;
            HiddenField hdnRecordIds = null;
            HiddenField hdnRowIndex = null;

            string strData = string.Empty;
            ContentPlaceHolder cplholder = (ContentPlaceHolder)Page.Master.FindControl("ContentPlaceHolder1");
            if (cplholder == null)
            {
                objGeneralFunction.BootBoxAlert("UNABLE TO FIND PLACE HOLDER FOR DELETION. PLEASE CONTACT ADMINISTRATOR", this.Page);
                return;
            }


            Wizard objWz = (Wizard)cplholder.FindControl("wzMain");
            if (objWz == null)
            {
                objGeneralFunction.BootBoxAlert("UNABLE TO FIND WIZARD FOR DELETION. PLEASE CONTACT ADMINISTRATOR", this.Page);
                return;
            }

            UserControl ucSearchGrid = (UserControl)objWz.FindControl("ucSearchGrid");
            if (ucSearchGrid == null)
            {
                objGeneralFunction.BootBoxAlert("UNABLE TO FIND SEARCH CONTROL FOR DELETION. PLEASE CONTACT ADMINISTRATOR", this.Page);
                return;
            }
            HiddenField hdnSearchResult = (HiddenField)ucSearchGrid.FindControl("hdnSearchDelete");

            if (hdnSearchResult == null)
            {
                objGeneralFunction.BootBoxAlert("UNABLE TO FIND DELETE CONTENT FOR DELETION. PLEASE CONTACT ADMINISTRATOR", this.Page);
                return;
            }
            // The template's second '#' section, split on '|', holds in its second field the
            // placeholder token that is replaced by the real record ID or IDs.
            string RecordIDPlaceHolder = hdnSearchResult.Value.Split('#')[1].Split('|')[1];
            // A step above 0 means a single record is open in the detail view.
            if (objWz.ActiveStepIndex > 0)
            {
                hdnRecordIds = (HiddenField)cplholder.FindControl("hdnRecordIds");
                if (hdnRecordIds == null)
                {
                    objGeneralFunction.BootBoxAlert("UNABLE TO FIND RECORD IDS FOR DELETION. PLEASE CONTACT ADMINISTRATOR", this.Page);
                    return;
                }

                if (hdnRecordIds.Value == string.Empty)
                {
                    objGeneralFunction.BootBoxAlert("PLEASE SELECT RECORD IDS FOR DELETEION", this.Page);
                    return;
                }

                hdnRowIndex = (HiddenField)cplholder.FindControl("hdnRowIndex");
                if (hdnRowIndex == null)
                {
                    objGeneralFunction.BootBoxAlert("UNABLE TO FIND RECORD ROW INDEX FOR DELETION. PLEASE CONTACT ADMINISTRATOR", this.Page);
                    return;
                }
                if (hdnRowIndex.Value == string.Empty)
                {
                    objGeneralFunction.BootBoxAlert("PLEASE SELECT ROW FOR DELETEION", this.Page);
                    return;
                }

                hdnRecordId = (HiddenField)cplholder.FindControl("hdnRecordId");
                if (hdnRecordId == null)
                {
                    objGeneralFunction.BootBoxAlert("UNABLE TO FIND RECORD CONTROL FOR DELETION. PLEASE CONTACT ADMINISTRATOR", this.Page);
                    return;
                }

                if (hdnRecordId.Value == string.Empty)
                {
                    objGeneralFunction.BootBoxAlert("PLEASE SELECT RECORD FOR DELETEION", this.Page);
                    return;
                }
                // Replace swaps every occurrence of the placeholder in the whole template, not
                // just the field it came from.
                strData = hdnSearchResult.Value.Replace(RecordIDPlaceHolder, hdnRecordId.Value);
                string[] strValue = strData.Split('|');
                string strNewValue = string.Empty;

                // Rewrites each '|' field. A field containing "sss" becomes the session value
                // named by the rest of the field. A field containing "ddd" becomes GetLoginName of
                // field 1. Because field 1 may already have been rewritten, it can hold a session
                // value. The "ddd" check runs second, so it wins when a field contains both
                // markers. The fields are then joined again with '|'.
                for (int i = 0; i < strData.Split('|').Length; i++)
                {
                    if (strData.Split('|')[i].Contains("sss"))
                    {
                        strValue[i] = Context.Session[strData.Split('|')[i].Replace("sss", string.Empty)].ToString();
                    }
                    if (strData.Split('|')[i].Contains("ddd"))
                    {
                        strValue[i] = objGeneralFunction.GetLoginName(strValue[1]);
                    }
                    if (strNewValue == string.Empty)
                        strNewValue = strValue[i];
                    else
                        strNewValue = strNewValue + '|' + strValue[i];

                }
                strData = strNewValue;
            }
            else
            {
                // A count of "0" means no grid rows are checked.
                HiddenField hdnCount = (HiddenField)ucSearchGrid.FindControl("hdnGridCheckCount");
                if (hdnCount == null)
                {
                    objGeneralFunction.BootBoxAlert("UNABLE TO FIND DELETE CHECKED RECORDS FOR DELETION. PLEASE CONTACT ADMINISTRATOR", this.Page);
                    return;
                }

                if (hdnCount.Value.ToString() == "0")
                {
                    objGeneralFunction.BootBoxAlert("PLEASE SELECT RECORDS FOR DELETION", this.Page);
                    return;
                }
                HiddenField hdnRecordIdDelete = (HiddenField)ucSearchGrid.FindControl("hdnDeleteRecordIds");
                if (hdnRecordIdDelete == null)
                {
                    objGeneralFunction.BootBoxAlert("UNABLE TO FIND DELETE RECORDS IDS FOR DELETION. PLEASE CONTACT ADMINISTRATOR", this.Page);
                    return;
                }
                // The commas in the checked-ID list become '@', so the IDs do not add extra fields
                // to the template. For example, "4,7" becomes "4@7".
                strData = hdnSearchResult.Value.Replace(RecordIDPlaceHolder, hdnRecordIdDelete.Value.Replace(",", "@"));
                string[] strValue = strData.Split('|');
                string strNewValue = string.Empty;
                // The checked-ID selection is cleared before the command runs, so the next
                // postback starts with no rows selected.
                hdnRecordIdDelete.Value = string.Empty;

                for (int i = 0; i < strData.Split('|').Length; i++)
                {
                    if (strData.Split('|')[i].Contains("sss"))
                    {
                        strValue[i] = Context.Session[strData.Split('|')[i].Replace("sss", string.Empty)].ToString();
                    }
                    if (strData.Split('|')[i].Contains("ddd"))
                    {
                        strValue[i] = objGeneralFunction.GetLoginName(strValue[1]);
                    }

                    if (strNewValue == string.Empty)
                        strNewValue = strValue[i];
                    else
                        strNewValue = strNewValue + '|' + strValue[i];

                }
                strData = strNewValue;
            }
            CALVIVIO_DataLayer objDL = new CALVIVIO_DataLayer();
            // An empty return value is treated as an error. Any other text is shown to the user as
            // the result message.
            string strReturnValue = objDL.ExecuteDeleteData(strData);

            if (strReturnValue == string.Empty)
                objGeneralFunction.BootBoxAlert("ERROR IN DELETING DATA. PLEASE CONTACT ADMINISTRATOR", this.Page);
            else
                objGeneralFunction.BootBoxAlert(strReturnValue, this.Page);
            objDL = null;

            // Removes the deleted ID from the navigation list whatever the data layer returned.
            // For example, ",5,8,9," with 8 removed becomes ",5,9," and the later trim turns it
            // into "5,9". A single-ID list such as "8" becomes empty instead.
            if (objWz.ActiveStepIndex > 0)
            {
                if (hdnRecordIds.Value.Contains(","))
                {
                    hdnRecordIds.Value = ("," + hdnRecordIds.Value + ",").Replace("," + hdnRecordId.Value + ",", ",");
                    // These two checks make sure the value begins and ends with a comma so that
                    // the trim below removes exactly those two characters.
                    if (!(hdnRecordIds.Value.Substring(0, 1).Contains(",")))
                        hdnRecordIds.Value = "," + hdnRecordIds.Value;
                    if (!(hdnRecordIds.Value.Substring(hdnRecordIds.Value.Length - 1, 1).Contains(",")))
                        hdnRecordIds.Value = hdnRecordIds.Value + ",";

                }
                else
                    hdnRecordIds.Value = hdnRecordIds.Value.Replace(hdnRecordId.Value, string.Empty);

                if (hdnRecordIds.Value.Contains(","))
                    hdnRecordIds.Value = hdnRecordIds.Value.Substring(1, hdnRecordIds.Value.Length - 2);

                // Clamps the row index when it now points past the end. Deleting 9 at index 2 from
                // "5,8,9" leaves "5,8" with a last index of 1, so the index becomes 1 and Next and
                // Last are disabled.
                if (Convert.ToInt64(hdnRowIndex.Value) > hdnRecordIds.Value.Split(',').Length - 1)
                {
                    hdnRowIndex.Value = (hdnRecordIds.Value.Split(',').Length - 1).ToString();
                    SetNextButtons(false);
                }
                else
                {
                    SetNextButtons(true);
                }
            }
            OnDelete();

        }
        /// <summary>
        /// Position 5 of the access string governs Print. Save and SaveAs below share position 3.
        /// </summary>
        protected void btnPrint_Click(object sender, EventArgs e)
        {
            if (!CheckAccessRights(5))
                return;

            OnPrint();
        }
        protected void btnSave_Click(object sender, EventArgs e)
        {
            if (!CheckAccessRights(3))
                return;

            OnSave();
        }
        protected void btnSaveAs_Click(object sender, EventArgs e)
        {
            if (!CheckAccessRights(3))
                return;

            OnSaveAs();
        }
        public void SetNavigationButton(bool blnStatus)
        {
            pnlNavigation.Visible = blnStatus;
        }
        /// <summary>
        /// Called by the host page to set the buttons for the current wizard step. On step 0 it
        /// hides navigation and disables Save and SaveAs. It then enables Add, Edit, Delete and
        /// Print only when their access position is "1", and never disables them. On a detail step
        /// it shows navigation, ties Save to position 3 and disables Edit.
        /// </summary>
        public void SetToolBarButtons()
        {
            ContentPlaceHolder cplholder = (ContentPlaceHolder)Page.Master.FindControl("ContentPlaceHolder1");
            if (cplholder == null)
            {
                objGeneralFunction.BootBoxAlert("UNABLE TO FIND PLACE HOLDER. PLEASE CONTACT ADMINISTRATOR", this.Page);
                return;
            }

            Wizard objWz = (Wizard)cplholder.FindControl("wzMain");
            if (objWz == null)
            {
                objGeneralFunction.BootBoxAlert("UNABLE TO FIND WIZARD. PLEASE CONTACT ADMINISTRATOR", this.Page);
                return;
            }

            strAccess = clsCryptography.Decrypt(Session["AccessRight"].ToString());

            if (objWz.ActiveStepIndex == 0)
            {
                pnlNavigation.Visible = false;
                btnSave.Enabled = false;
                btnSaveAs.Enabled = false;
                if (strAccess.Substring(1, 1) == "1")
                    btnAdd.Enabled = true;
                if (strAccess.Substring(2, 1) == "1")
                    btnEdit.Enabled = true;
                if (strAccess.Substring(4, 1) == "1")
                    btnDelete.Enabled = true;
                if (strAccess.Substring(5, 1) == "1")
                    btnPrint.Enabled = true;
            }
            else
            {
                pnlNavigation.Visible = true;
                if (strAccess.Substring(3, 1) == "1")
                {
                    btnSave.Enabled = true;
                }
                else
                {
                    btnSave.Enabled = false;
                }
                // SaveAs is only enabled here, so a SaveAs already disabled elsewhere stays
                // disabled when position 3 is not "1".
                if (strAccess.Substring(3, 1) == "1")
                    btnSaveAs.Enabled = true;
                btnEdit.Enabled = false;
            }

        }

        public void SetToolBarAddButtons(bool blnStatus)
        {
            btnAdd.Enabled = blnStatus;
        }
        /// <summary>
        /// Returns false and shows an alert when the character at the given position is "0". A
        /// non-empty route value "Access" takes precedence over the session string. For example,
        /// route Access "011010" with action 3 reads '0' and denies. The session fallback applies
        /// its check only when the string is long enough, so a shorter string allows the action.
        /// </summary>
        private bool CheckAccessRights(int action)
        {
            // Also refreshes the strAccess field for callers such as btnAdd_Click that read it
            // afterwards.
            strAccess = clsCryptography.Decrypt(Session["AccessRight"].ToString());

            if (this.Page.RouteData.Values["Access"] != null)
            {
                if (this.Page.RouteData.Values["Access"].ToString().Length > 0)
                {
                    if (this.Page.RouteData.Values["Access"].ToString().Substring(action, 1) == "0")
                    {
                        objGeneralFunction.BootBoxAlert("ACCESS DENINED", this.Page);
                        return false;
                    }
                }
                else
                {
                    if (strAccess != null && strAccess.Length > action && strAccess.Substring(action, 1) == "0")
                    {
                        objGeneralFunction.BootBoxAlert("ACCESS DENINED", this.Page);
                        return false;
                    }
                }
            }
            else if (strAccess != null && strAccess.Length > action && strAccess.Substring(action, 1) == "0")
            {
                objGeneralFunction.BootBoxAlert("ACCESS DENINED", this.Page);
                return false;
            }

            return true;
        }

        protected void PopulateReports()
        {
            string strFormTitle = objGeneralFunction.GetFormTitle();
            List<SqlParameter> arlSqlParameter = new List<SqlParameter>();
            CALVIVIO_DataLayer objLayer = new CALVIVIO_DataLayer();
            arlSqlParameter.Add(objGeneralFunction.GetSqlParameter("@MenuPageName", strFormTitle, SqlDbType.NVarChar, 100, ParameterDirection.Input));
            DataSet objDataSet = objLayer.GetDataSet("App_Reports_Populate", arlSqlParameter.ToArray(), "");

        }

        /// <summary>
        /// Editing needs exactly one checked grid row. A missing field or an empty value shows the
        /// select alert, and any comma shows the one-record alert. Otherwise the toolbar switches
        /// to detail step 1 with navigation hidden and passes the ID to OnEdit.
        /// </summary>
        protected void btnEdit_Click(object sender, EventArgs e)
        {
            if (!CheckAccessRights(2))
                return;
            ContentPlaceHolder cpl = (ContentPlaceHolder)Page.Master.FindControl("ContentPlaceHolder1");
            if (cpl != null)
            {
                Wizard objWz = (Wizard)cpl.FindControl("wzMain");
                if (objWz != null)
                {
                    UserControl ucSearchGrid = (UserControl)objWz.FindControl("ucSearchGrid");
                    if (ucSearchGrid != null)
                    {
                        HiddenField hdnSearch = (HiddenField)ucSearchGrid.FindControl("hdnDeleteRecordIds");
                        if (hdnSearch == null)
                        {
                            objGeneralFunction.BootBoxAlert("PLEASE SELECT RECORDS FOR EDITING", this.Page);
                            return;
                        }
                        if (hdnSearch.Value == string.Empty)
                        {
                            objGeneralFunction.BootBoxAlert("PLEASE SELECT RECORDS FOR EDITING", this.Page);
                            return;
                        }

                        if (hdnSearch.Value.ToString().Split(',').Length > 1)
                        {
                            objGeneralFunction.BootBoxAlert("PLEASE SELECT ONLY ONE RECORDS FOR EDITING", this.Page);
                            return;
                        }
                        // Save is enabled here without an access check. Page_Load's AccessRight
                        // ran before this handler in the current request.
                        btnEdit.Enabled = false;
                        btnAdd.Enabled = true;
                        btnSave.Enabled = true;
                        objWz.ActiveStepIndex = 1;
                        pnlNavigation.Visible = false;
                        OnEdit(hdnSearch.Value.ToString());
                    }
                }
            }

        }
    }
}
