namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class MKTAnalysis
    {
        protected global::System.Web.UI.UpdateProgress UpdateProgress1;
        protected global::System.Web.UI.UpdatePanel upnlwzMKT;
        protected global::System.Web.UI.WebControls.Label lblFormTitle;
        protected global::System.Web.UI.WebControls.Label lblEquipment;
        protected global::System.Web.UI.WebControls.DropDownList ddlEquipment;
        protected global::System.Web.UI.WebControls.Label Label1;
        protected global::System.Web.UI.WebControls.DropDownList ddlAction;
        protected global::System.Web.UI.WebControls.Label Label2;
        protected global::System.Web.UI.WebControls.TextBox txtFromDate;
        protected global::AjaxControlToolkit.CalendarExtender calFromDate;
        protected global::System.Web.UI.WebControls.DropDownList ddlFromHours;
        protected global::System.Web.UI.WebControls.DropDownList ddlFromMins;
        protected global::System.Web.UI.WebControls.TextBox txtTodate;
        protected global::AjaxControlToolkit.CalendarExtender calToDate;
        protected global::System.Web.UI.WebControls.DropDownList ddlToHrs;
        protected global::System.Web.UI.WebControls.DropDownList ddlToMins;
        protected global::System.Web.UI.WebControls.CheckBox chkAll;
        protected global::System.Web.UI.WebControls.LinkButton btnlstMktRefresh;
        protected global::System.Web.UI.WebControls.CheckBoxList lstMkt;
        protected global::System.Web.UI.WebControls.HiddenField hdnEquipmentType;
        protected global::System.Web.UI.WebControls.Button btnReport;
    }
}
