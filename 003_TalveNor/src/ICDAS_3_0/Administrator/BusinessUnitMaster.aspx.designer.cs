namespace TalveNor.ICDAS_3_0.Administrator
{
    public partial class BusinessUnitMaster
    {
        protected global::System.Web.UI.UpdateProgress UpdateProgress1;
        protected global::System.Web.UI.UpdatePanel upnlwzBusinessUnit;
        protected global::System.Web.UI.WebControls.HiddenField hdnRecordId;
        protected global::System.Web.UI.WebControls.HiddenField hdnRecordIds;
        protected global::System.Web.UI.WebControls.HiddenField hdnRowIndex;
        protected global::System.Web.UI.WebControls.Label lblFormTitle;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep1;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep2;
        protected global::TalveNor.User_Controls.ucToolBar ucToolBar;
        protected global::System.Web.UI.WebControls.Wizard wzMain;
        protected global::System.Web.UI.WebControls.WizardStep Step0;
        protected global::TalveNor.User_Controls.ucSearchGrid ucSearchGrid;
        protected global::System.Web.UI.WebControls.WizardStep Step1;
        protected global::System.Web.UI.WebControls.TextBox txtBussinessUnitName;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvCode;
        protected global::System.Web.UI.WebControls.TextBox txtCode;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvSoftKey;
        protected global::System.Web.UI.WebControls.TextBox txtSoftKey;
        protected global::System.Web.UI.WebControls.TextBox txtActivationKey;
        protected global::System.Web.UI.WebControls.Label lblKeyValidation;
    }
}
