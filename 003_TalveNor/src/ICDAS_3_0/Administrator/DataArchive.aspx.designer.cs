namespace TalveNor.ICDAS_3_0.Administrator
{
    public partial class DataArchive
    {
        protected global::System.Web.UI.UpdateProgress UpdateProgress1;

        protected global::System.Web.UI.UpdatePanel upnlwzDataArchive;

        protected global::System.Web.UI.WebControls.HiddenField hdnRecordId;

        protected global::System.Web.UI.WebControls.Label lblFormTitle;

        protected global::System.Web.UI.WebControls.DropDownList ddlDepartmentName;

        protected global::System.Web.UI.WebControls.TextBox txtDataArchiveDate;

        protected global::System.Web.UI.WebControls.Button btnArchiveButton;
    }
}
