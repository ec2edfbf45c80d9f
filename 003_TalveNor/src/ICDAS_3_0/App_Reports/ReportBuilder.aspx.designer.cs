namespace TalveNor.ICDAS_3_0.App_Reports
{
    public partial class ReportBuilder
    {
        protected global::System.Web.UI.UpdateProgress UpdateProgress1;
        protected global::System.Web.UI.UpdatePanel upnlwzReportBuilder;
        protected global::System.Web.UI.WebControls.HiddenField hdnSelectedUserList;
        protected global::System.Web.UI.WebControls.Label lblFormTitle;
        protected global::System.Web.UI.WebControls.DropDownList ddlFormats;
        protected global::System.Web.UI.WebControls.TextBox txtFromDate;
        protected global::AjaxControlToolkit.CalendarExtender calFromDate;
        protected global::System.Web.UI.WebControls.DropDownList ddlFromHours;
        protected global::System.Web.UI.WebControls.DropDownList ddlFromMins;
        protected global::System.Web.UI.WebControls.TextBox txtTodate;
        protected global::AjaxControlToolkit.CalendarExtender calToDate;
        protected global::System.Web.UI.WebControls.DropDownList ddlToHrs;
        protected global::System.Web.UI.WebControls.DropDownList ddlToMins;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl divDepartment;
        protected global::System.Web.UI.WebControls.DropDownList ddlDepartmentList;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvParameterList;
        protected global::System.Web.UI.WebControls.CheckBox cbxSelectParameterList;
        protected global::System.Web.UI.WebControls.LinkButton btnlstParameterListRefresh;
        protected global::System.Web.UI.WebControls.CheckBoxList lstParameterList;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvEquipmentList;
        protected global::System.Web.UI.WebControls.CheckBox cbxlstEquipmentList;
        protected global::System.Web.UI.WebControls.LinkButton btnlstEquipmentList;
        protected global::System.Web.UI.WebControls.CheckBoxList lstEquipmentList;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl divUserName;
        protected global::System.Web.UI.WebControls.TextBox txtUserName;
        protected global::System.Web.UI.WebControls.LinkButton lbtUserList;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvStatus;
        protected global::System.Web.UI.WebControls.RadioButtonList rdbtnStatus;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvdropdwnAlarmEvent;
        protected global::System.Web.UI.WebControls.DropDownList ddlAlarmType;
        protected global::System.Web.UI.WebControls.Panel pnlEmail;
        protected global::System.Web.UI.WebControls.RadioButtonList rdbtnEmailStatus;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvEmailMsg;
        protected global::System.Web.UI.WebControls.TextBox txtEmailMsg;
        protected global::System.Web.UI.WebControls.TextBox txtEmailSubject;
        protected global::System.Web.UI.WebControls.TextBox txtEmailAddress;
        protected global::System.Web.UI.WebControls.Panel pnlSMS;
        protected global::System.Web.UI.WebControls.RadioButtonList rdbtnSMSStatus;
        protected global::System.Web.UI.WebControls.TextBox txtSMSMsg;
        protected global::System.Web.UI.WebControls.Panel pnlOrderBy;
        protected global::System.Web.UI.WebControls.RadioButtonList rdBtnOrderBy;
        protected global::System.Web.UI.WebControls.Button btnPrint;
        protected global::System.Web.UI.WebControls.LinkButton lnkFake;
        protected global::System.Web.UI.WebControls.Panel pnlUserList;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl UserList;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvScroll;
        protected global::System.Web.UI.WebControls.GridView grdUserList;
        protected global::System.Web.UI.WebControls.Button btnSave;
        protected global::System.Web.UI.HtmlControls.HtmlButton btnClose;
        protected global::AjaxControlToolkit.ModalPopupExtender modUserList;
    }
}
