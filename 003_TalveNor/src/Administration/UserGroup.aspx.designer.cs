namespace TalveNor.Administration
{
    public partial class UserGroup
    {
        protected global::System.Web.UI.UpdatePanel upnlwzUserGroup;
        protected global::System.Web.UI.WebControls.HiddenField hdnRecordId;
        protected global::System.Web.UI.WebControls.HiddenField hdnEditRecordId;
        protected global::System.Web.UI.WebControls.HiddenField hdnRecordIds;
        protected global::System.Web.UI.WebControls.HiddenField hdnRowIndex;
        protected global::System.Web.UI.WebControls.HiddenField div_position;
        protected global::System.Web.UI.WebControls.Label lblFormTitle;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep1;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep2;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep3;
        protected global::TalveNor.User_Controls.ucToolBar ucToolBar;
        protected global::System.Web.UI.WebControls.Wizard wzMain;
        protected global::System.Web.UI.WebControls.WizardStep Step0;
        protected global::TalveNor.User_Controls.ucSearchGrid ucSearchGrid;
        protected global::System.Web.UI.WebControls.WizardStep Step1;
        protected global::System.Web.UI.WebControls.TextBox txtGroupName;
        protected global::System.Web.UI.WebControls.TextBox txtUserGroupDetails;
        protected global::System.Web.UI.WebControls.RadioButtonList optRecordStatus;
        protected global::System.Web.UI.WebControls.WizardStep Step2;
        protected global::System.Web.UI.WebControls.TextBox txtGroupNameDisplay;
        protected global::System.Web.UI.WebControls.CheckBox chkAll;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvScroll;
        protected global::System.Web.UI.WebControls.GridView grdProjectMenu;
        protected global::System.Web.UI.WebControls.Label lblTextMsg;
    }
}
