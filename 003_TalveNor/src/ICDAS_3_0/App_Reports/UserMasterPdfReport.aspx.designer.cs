namespace TalveNor.ICDAS_3_0.App_Reports
{
    public partial class UserMasterPdfReport
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::System.Web.UI.WebControls.Button btnDisplayReport;

        protected global::System.Web.UI.HtmlControls.HtmlImage imgProcess;

        protected global::System.Web.UI.HtmlControls.HtmlImage imgSession;

        protected global::System.Web.UI.HtmlControls.HtmlImage imgDataSet;
    }
}
