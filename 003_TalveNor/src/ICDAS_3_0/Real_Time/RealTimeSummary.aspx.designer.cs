namespace TalveNor.ICDAS_3_0.Real_Time
{
    public partial class RealTimeSummary
    {
        protected global::System.Web.UI.UpdatePanel upnlwzRealTimeSummary;

        protected global::System.Web.UI.Timer tmr;

        protected global::System.Web.UI.WebControls.Label lblFormTitle;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvGridview;
    }
}
