namespace TalveNor.User_Controls
{
    public partial class ucDisplayGrid
    {
        protected global::System.Web.UI.WebControls.HiddenField hdnSearchDelete;

        protected global::System.Web.UI.WebControls.HiddenField hdnSearchQuery;

        protected global::System.Web.UI.WebControls.HiddenField hdnSearchColumns;

        protected global::System.Web.UI.WebControls.HiddenField hdnGridCheckCount;

        protected global::System.Web.UI.WebControls.HiddenField hdnRecordIds;

        protected global::System.Web.UI.WebControls.HiddenField hdnDeleteRecordIds;

        protected global::System.Web.UI.WebControls.HiddenField hdnDeleteRecordCol;

        protected global::System.Web.UI.WebControls.HiddenField hdnRowIndex;

        protected global::System.Web.UI.WebControls.HiddenField hdnPageIndex;

        protected global::System.Web.UI.WebControls.HiddenField hdnTotalRecords;

        protected global::System.Web.UI.WebControls.Button btnDblclickRow;

        protected global::System.Web.UI.WebControls.GridView grdSearch;
    }
}
