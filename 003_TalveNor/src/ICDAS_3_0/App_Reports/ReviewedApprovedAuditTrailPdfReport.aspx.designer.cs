namespace TalveNor.ICDAS_3_0.App_Reports
{
    public partial class ReviewedApprovedAuditTrailPdfReport
    {
        protected global::System.Web.UI.WebControls.Image imgSession;
        protected global::System.Web.UI.WebControls.Image imgProcess;
        protected global::System.Web.UI.WebControls.Image imgDataSet;
    }
}
