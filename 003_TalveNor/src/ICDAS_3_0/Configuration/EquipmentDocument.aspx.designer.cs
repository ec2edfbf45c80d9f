namespace TalveNor.ICDAS_3_0.Configuration
{
    public partial class Equipment_Document
    {
        protected global::System.Web.UI.UpdateProgress UpdateProgress1;
        protected global::System.Web.UI.UpdatePanel upnlwzEmailDocument;
        protected global::System.Web.UI.WebControls.HiddenField hdnRecordId;
        protected global::System.Web.UI.WebControls.HiddenField hdnRecordIds;
        protected global::System.Web.UI.WebControls.HiddenField hdnRowIndex;
        protected global::System.Web.UI.WebControls.HiddenField hdnEquipmentId;
        protected global::System.Web.UI.WebControls.HiddenField hdnBiometricIPAddress;
        protected global::System.Web.UI.WebControls.HiddenField hdnUpdatedUsers;
        protected global::System.Web.UI.WebControls.HiddenField hdnUpdatedCardNo;
        protected global::System.Web.UI.WebControls.HiddenField hdnBranchId;
        protected global::System.Web.UI.WebControls.HiddenField hdnOldSelectedUsers;
        protected global::System.Web.UI.WebControls.HiddenField hdncomments;
        protected global::System.Web.UI.WebControls.Label lblFormTitle;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep1;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep2;
        protected global::TalveNor.User_Controls.ucToolBar ucToolBar;
        protected global::System.Web.UI.WebControls.Wizard wzMain;
        protected global::System.Web.UI.WebControls.WizardStep Step0;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvControl;
        protected global::TalveNor.User_Controls.ucSearchGrid ucSearchGrid;
        protected global::System.Web.UI.WebControls.WizardStep Step1;
        protected global::System.Web.UI.WebControls.TextBox txtEquipmentName;
        protected global::System.Web.UI.WebControls.TextBox txtEquipmentType;
        protected global::System.Web.UI.WebControls.TextBox txtEquipmentId;
        protected global::System.Web.UI.WebControls.TextBox txtStatus;
        protected global::AjaxControlToolkit.AjaxFileUpload fuplLogosmall;
        protected global::System.Web.UI.WebControls.LinkButton btnLogoRefresh;
        protected global::System.Web.UI.HtmlControls.HtmlTable tblHeader0;
        protected global::System.Web.UI.WebControls.GridView grdViewUploadedFiles;
        protected global::System.Web.UI.WebControls.Button btnSave;
    }
}
