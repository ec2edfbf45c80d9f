namespace TalveNor.ICDAS_3_0.Administrator
{
    public partial class Restore_History_Database
    {
        protected global::System.Web.UI.UpdateProgress UpdateProgress1;

        protected global::System.Web.UI.UpdatePanel upnlwzRestoreHistoryDB;

        protected global::System.Web.UI.WebControls.HiddenField hdnRecordId;

        protected global::System.Web.UI.WebControls.HiddenField hdnBackupPath;

        protected global::System.Web.UI.WebControls.Label lblFormTitle;

        protected global::System.Web.UI.WebControls.Label lblRestoreHistroyDB;

        protected global::System.Web.UI.WebControls.Label lblNote;

        protected global::System.Web.UI.WebControls.Button btnGenerateRequest;

        protected global::System.Web.UI.HtmlControls.HtmlTable tblHeader0;

        protected global::System.Web.UI.WebControls.Label lblWriteDateTime;

        protected global::System.Web.UI.WebControls.Label lblStatus;

        protected global::System.Web.UI.WebControls.Label lblStatusDecription;

        protected global::System.Web.UI.WebControls.Button btnRefresh;
    }
}
