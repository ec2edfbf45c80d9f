namespace TalveNor.ICDAS_3_0.Administrator
{
    public partial class Company
    {
        protected global::System.Web.UI.UpdateProgress UpdateProgress1;

        protected global::System.Web.UI.UpdatePanel upnlwzCompanyMaster;

        protected global::System.Web.UI.WebControls.HiddenField hdnRecordId;

        protected global::System.Web.UI.WebControls.HiddenField hdnRecordIds;

        protected global::System.Web.UI.WebControls.HiddenField hdnRowIndex;

        protected global::System.Web.UI.WebControls.HiddenField hdnBeforeCompanyName;

        protected global::System.Web.UI.WebControls.HiddenField hdnBeforeCompanyAddress;

        protected global::System.Web.UI.WebControls.Label lblFormTitle;

        protected global::System.Web.UI.UpdatePanel upnlwzCompanyMasterChild;

        protected global::System.Web.UI.WebControls.Panel pnlMain;

        protected global::System.Web.UI.WebControls.TextBox txtCompanyName;

        protected global::System.Web.UI.HtmlControls.HtmlTextArea txtAddress;

        protected global::AjaxControlToolkit.AjaxFileUpload fuplLogosmall;

        protected global::System.Web.UI.WebControls.LinkButton btnLogoRefresh;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl RefreshLogo;

        protected global::System.Web.UI.WebControls.Image imgLogosmall;

        protected global::System.Web.UI.WebControls.Button btnSave;

        protected global::System.Web.UI.WebControls.Button btnEdit;
    }
}
