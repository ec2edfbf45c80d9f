namespace TalveNor.ICDAS_3_0.Administrator
{
    public partial class CompanyInformation
    {
        protected global::System.Web.UI.WebControls.Label lblFormTitle;
        protected global::System.Web.UI.WebControls.Label lblApplicationVersion;
    }
}
