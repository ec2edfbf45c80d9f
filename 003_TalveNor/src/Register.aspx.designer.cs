namespace TalveNor
{
    public partial class ChangePassword
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.ScriptManager ScriptManager1;
        protected global::System.Web.UI.UpdatePanel UpdtPnlChangePwd;
        protected global::TalveNor.User_Controls.ucChangePassword ucChangePassword;
    }
}
