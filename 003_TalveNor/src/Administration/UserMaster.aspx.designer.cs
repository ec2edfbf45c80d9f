namespace TalveNor.Administration
{
    public partial class UserMaster
    {
        protected global::System.Web.UI.UpdatePanel upnlwzUserMaster;

        protected global::System.Web.UI.WebControls.HiddenField hdnRecordId;

        protected global::System.Web.UI.WebControls.HiddenField hdnRecordIds;

        protected global::System.Web.UI.WebControls.HiddenField hdnRowIndex;

        protected global::System.Web.UI.WebControls.HiddenField hdnCompnayGroupId;

        protected global::System.Web.UI.WebControls.HiddenField hdnCompnayGroupName;

        protected global::System.Web.UI.WebControls.HiddenField hdnLoginPassword;

        protected global::System.Web.UI.WebControls.Label lblFormTitle;

        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep1;

        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep2;

        protected global::TalveNor.User_Controls.ucToolBar ucToolBar;

        protected global::System.Web.UI.WebControls.Wizard wzMain;

        protected global::System.Web.UI.WebControls.WizardStep Step0;

        protected global::TalveNor.User_Controls.ucSearchGrid ucSearchGrid;

        protected global::System.Web.UI.WebControls.WizardStep Step1;

        protected global::System.Web.UI.WebControls.TextBox txtUserName;

        protected global::System.Web.UI.WebControls.TextBox txtLoginName;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvPassword;

        protected global::System.Web.UI.WebControls.TextBox txtLoginPassword;

        protected global::TalveNor.User_Controls.ucDropDown ddlCompanyGroup;

        protected global::System.Web.UI.WebControls.CheckBoxList lstCompanyGroup;

        protected global::TalveNor.User_Controls.ucDropDown ddlUserGroup;

        protected global::System.Web.UI.WebControls.RadioButtonList optRecordStatus;

        protected global::System.Web.UI.WebControls.TextBox txtPasswordFrequency;
    }
}
