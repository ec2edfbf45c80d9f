namespace TalveNor
{
    public partial class RestoreDB
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.ScriptManager ScriptManager1;
        protected global::System.Web.UI.UpdatePanel upnlwzRestoreDB;
        protected global::System.Web.UI.WebControls.Label lblFormTitle;
        protected global::System.Web.UI.WebControls.Button btnRDBLogin;
        protected global::System.Web.UI.WebControls.Wizard wzMain;
        protected global::System.Web.UI.WebControls.WizardStep Step0;
        protected global::System.Web.UI.WebControls.Label lblAlertMessage;
        protected global::System.Web.UI.WebControls.Button btnLogin;
        protected global::System.Web.UI.WebControls.Button btnCreateDatabase;
        protected global::System.Web.UI.WebControls.WizardStep Step1;
        protected global::System.Web.UI.WebControls.Label lblResponseMessage;
        protected global::System.Web.UI.Timer Timer1;
        protected global::System.Web.UI.HtmlControls.HtmlImage imgloading;
        protected global::System.Web.UI.HtmlControls.HtmlImage imgDBRestore;
        protected global::System.Web.UI.WebControls.Button btnTryAgain;
    }
}
