namespace TalveNor.User_Controls
{
    public partial class ucSearchGrid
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
        protected global::System.Web.UI.WebControls.Button btnCellclickRow;
        protected global::System.Web.UI.WebControls.TextBox txtSearch;
        protected global::System.Web.UI.WebControls.LinkButton btnSearch1;
        protected global::System.Web.UI.WebControls.Label lblPaging;
        protected global::System.Web.UI.WebControls.LinkButton btnGridFirst;
        protected global::System.Web.UI.WebControls.LinkButton btnGridPrevious;
        protected global::System.Web.UI.WebControls.LinkButton btnGridNext;
        protected global::System.Web.UI.WebControls.LinkButton btnGridLast;
        protected global::System.Web.UI.WebControls.GridView grdSearch;
        protected global::System.Web.UI.WebControls.Label lblFPaging;
        protected global::System.Web.UI.WebControls.LinkButton btnFGridFirst;
        protected global::System.Web.UI.WebControls.LinkButton btnFGridPrevious;
        protected global::System.Web.UI.WebControls.LinkButton btnFGridNext;
        protected global::System.Web.UI.WebControls.LinkButton btnFGridLast;
    }
}
