namespace TalveNor.ICDAS_3_0.Real_Time
{
    public partial class OnlineGraphData
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
    }
}
