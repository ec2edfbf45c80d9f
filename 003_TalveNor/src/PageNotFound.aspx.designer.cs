namespace TalveNor
{
    public partial class PageNotFound
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
    }
}
