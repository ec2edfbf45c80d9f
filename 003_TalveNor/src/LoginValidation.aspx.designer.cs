namespace TalveNor
{
    public partial class LoginValidation
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.ScriptManager ScriptManager1;
        protected global::System.Web.UI.UpdatePanel upPanel;
        protected global::System.Web.UI.Timer tmrValidation;
        protected global::System.Web.UI.WebControls.Button btnRedirect;
    }
}
