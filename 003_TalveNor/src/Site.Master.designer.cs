namespace TalveNor
{
    public partial class Site
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.ScriptManager ScriptManager1;
        protected global::TalveNor.User_Controls.ucMenu ucMneu;
        protected global::System.Web.UI.WebControls.Label lblUserName;
        protected global::System.Web.UI.WebControls.Label lblBranchName;
        protected global::System.Web.UI.WebControls.Repeater rptBranch;
        protected global::System.Web.UI.WebControls.ContentPlaceHolder ContentPlaceHolder1;
    }
}
