namespace TalveNor.ICDAS_3_0.Configuration
{
    public partial class EmailSmsAlert
    {
        protected global::System.Web.UI.UpdateProgress UpdateProgress1;
        protected global::System.Web.UI.UpdatePanel upnlwzEmailSMSAlert;
        protected global::System.Web.UI.WebControls.HiddenField hdnRecordId;
        protected global::System.Web.UI.WebControls.HiddenField hdnRecordIds;
        protected global::System.Web.UI.WebControls.HiddenField hdnRowIndex;
        protected global::System.Web.UI.WebControls.HiddenField hdnEquipmentType;
        protected global::System.Web.UI.WebControls.HiddenField hdnEquipmentId;
        protected global::System.Web.UI.WebControls.HiddenField hdnRecordKeyId;
        protected global::System.Web.UI.WebControls.HiddenField hdnAlarmCodeLookUpId;
        protected global::System.Web.UI.WebControls.HiddenField hdnAlarmType;
        protected global::System.Web.UI.WebControls.HiddenField hdnsssUserId;
        protected global::System.Web.UI.WebControls.HiddenField hdnLoginComments;
        protected global::System.Web.UI.WebControls.HiddenField div_position;
        protected global::System.Web.UI.WebControls.Label lblFormTitle;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep1;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep2;
        protected global::TalveNor.User_Controls.ucToolBar ucToolBar;
        protected global::System.Web.UI.WebControls.Wizard wzMain;
        protected global::System.Web.UI.WebControls.WizardStep Step0;
        protected global::TalveNor.User_Controls.ucSearchGrid ucSearchGrid;
        protected global::System.Web.UI.WebControls.WizardStep Step1;
        protected global::System.Web.UI.WebControls.TextBox txtEquipmentName;
        protected global::System.Web.UI.WebControls.TextBox txtAlertEmailStatus;
        protected global::System.Web.UI.HtmlControls.HtmlTable Table1;
        protected global::System.Web.UI.WebControls.CheckBox chkAll;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvScroll;
        protected global::System.Web.UI.WebControls.GridView GridEmailAlert;
        protected global::System.Web.UI.WebControls.WizardStep Step2;
        protected global::System.Web.UI.WebControls.TextBox txtEquipmentName1;
        protected global::System.Web.UI.WebControls.TextBox txtStatus1;
        protected global::System.Web.UI.HtmlControls.HtmlTable tblHeader0;
        protected global::System.Web.UI.WebControls.CheckBox CheckBox1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvScrollSMS;
        protected global::System.Web.UI.WebControls.GridView GridSMSAlert;
    }
}
