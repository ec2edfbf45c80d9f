namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class DataLog
    {
        protected global::System.Web.UI.UpdateProgress UpdateProgress1;
        protected global::System.Web.UI.UpdatePanel upnlwzDataLog;
        protected global::System.Web.UI.WebControls.HiddenField hdncomments;
        protected global::System.Web.UI.WebControls.Label lblFormTitle;
        protected global::System.Web.UI.WebControls.Panel dtLogPnl;
        protected global::System.Web.UI.WebControls.DropDownList ddlEquipment;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl NoDataLog;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl noDatalogMsg;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvDataLog;
        protected global::System.Web.UI.WebControls.TextBox txtFromDate;
        protected global::AjaxControlToolkit.CalendarExtender calFromDate;
        protected global::System.Web.UI.WebControls.DropDownList ddlFromHours;
        protected global::System.Web.UI.WebControls.DropDownList ddlFromMins;
        protected global::System.Web.UI.WebControls.TextBox txtTodate;
        protected global::AjaxControlToolkit.CalendarExtender calToDate;
        protected global::System.Web.UI.WebControls.DropDownList ddlToHrs;
        protected global::System.Web.UI.WebControls.DropDownList ddlToMins;
        protected global::System.Web.UI.WebControls.Label lblDuration;
        protected global::System.Web.UI.WebControls.DropDownList ddlDuration;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvParameterType;
        protected global::System.Web.UI.WebControls.Label Label1;
        protected global::System.Web.UI.WebControls.DropDownList ddlParameterType;
        protected global::System.Web.UI.WebControls.DropDownList ddlReportType;
        protected global::System.Web.UI.WebControls.Button btnPrint;
        protected global::System.Web.UI.WebControls.Button btnGraph;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvValidation;
        protected global::System.Web.UI.WebControls.TextBox txtUsername;
        protected global::System.Web.UI.WebControls.TextBox txtPassword;
        protected global::System.Web.UI.HtmlControls.HtmlTextArea txtComments;
        protected global::System.Web.UI.WebControls.Button btnSave;
        protected global::System.Web.UI.WebControls.Panel pnlGraph;
        protected global::System.Web.UI.WebControls.CheckBoxList chkHeader;
        protected global::System.Web.UI.WebControls.TextBox txtLowerLimit;
        protected global::System.Web.UI.WebControls.TextBox txtUpperLimit;
        protected global::System.Web.UI.WebControls.DropDownList ddlAxis;
        protected global::System.Web.UI.WebControls.Button btnRefresh;
        protected global::System.Web.UI.WebControls.Button btnReset;
        protected global::System.Web.UI.WebControls.Button btnPrintGraph;
        protected global::System.Web.UI.UpdatePanel upnlGraph;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvChartImg;
        protected global::System.Web.UI.WebControls.Image imgChart;
        protected global::System.Web.UI.WebControls.Label lblNoGraph;
        protected global::System.Web.UI.WebControls.Button btnBack;
    }
}
