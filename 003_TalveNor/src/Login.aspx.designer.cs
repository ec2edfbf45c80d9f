namespace TalveNor
{
    public partial class Login
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.UpdatePanel UpdtPnlLogin;
        protected global::TalveNor.User_Controls.ucLogin ucLogin;
    }
}
