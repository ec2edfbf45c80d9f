namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class ViewReviewedDataLogPdfReport
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::System.Web.UI.WebControls.HiddenField hdnPostBack;

        protected global::System.Web.UI.WebControls.Button btnDisplayReport;

        protected global::System.Web.UI.HtmlControls.HtmlImage imgProcess;

        protected global::System.Web.UI.HtmlControls.HtmlImage imgSession;

        protected global::System.Web.UI.HtmlControls.HtmlImage imgDataSet;
    }
}
