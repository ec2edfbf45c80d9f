namespace TalveNor.ICDAS_3_0.Administrator
{
    public partial class Backup
    {
        protected global::System.Web.UI.UpdateProgress UpdateProgress1;
        protected global::System.Web.UI.UpdatePanel upnlwzBackUp;
        protected global::System.Web.UI.WebControls.HiddenField hdnRecordId;
        protected global::System.Web.UI.WebControls.HiddenField hdnBackupPath;
        protected global::System.Web.UI.WebControls.Label lblFormTitle;
        protected global::System.Web.UI.WebControls.Wizard wzMain;
        protected global::System.Web.UI.WebControls.WizardStep Step0;
        protected global::System.Web.UI.WebControls.Label lblFailedBackup;
        protected global::System.Web.UI.WebControls.Label Label2;
        protected global::System.Web.UI.HtmlControls.HtmlTable tblHeader0;
        protected global::System.Web.UI.WebControls.GridView grdBackupProcess;
        protected global::System.Web.UI.WebControls.Button btnStepNext1;
        protected global::System.Web.UI.WebControls.WizardStep Step1;
        protected global::System.Web.UI.Timer Timer1;
        protected global::System.Web.UI.WebControls.WizardStep Step2;
        protected global::System.Web.UI.WebControls.Label lblBackupMsg;
        protected global::System.Web.UI.WebControls.Label lblMsg;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor btnDownload;
    }
}
