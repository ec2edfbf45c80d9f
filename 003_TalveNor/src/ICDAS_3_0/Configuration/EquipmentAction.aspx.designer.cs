namespace TalveNor.ICDAS_3_0.Configuration
{
    public partial class EquipmentAction
    {
        protected global::System.Web.UI.UpdateProgress UpdateProgress1;

        protected global::System.Web.UI.UpdatePanel upnlwzEmailAction;

        protected global::System.Web.UI.WebControls.HiddenField hdnRecordIds;

        protected global::System.Web.UI.WebControls.HiddenField hdnComments;

        protected global::System.Web.UI.WebControls.HiddenField div_position;

        protected global::System.Web.UI.WebControls.Label lblFormTitle;

        protected global::System.Web.UI.WebControls.RadioButtonList rdBtn;

        protected global::System.Web.UI.HtmlControls.HtmlTable tblHeader0;

        protected global::System.Web.UI.WebControls.CheckBox chkAll;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvNodata;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvScroll;

        protected global::System.Web.UI.WebControls.GridView grdEquipmentAction;

        protected global::System.Web.UI.WebControls.TextBox txtEquipmentIds;

        protected global::TalveNor.User_Controls.ucUserValidation ucUserValidation;
    }
}
