namespace TalveNor.ICDAS_3_0.Real_Time
{
    public partial class RealTimeRunningHours
    {
        protected global::System.Web.UI.UpdatePanel upnlwzRealTimeRunningHours;
        protected global::System.Web.UI.WebControls.HiddenField hdnRecordId;
        protected global::System.Web.UI.WebControls.HiddenField hdnEquipmentId;
        protected global::System.Web.UI.WebControls.HiddenField hdnCompanyCode;
        protected global::System.Web.UI.WebControls.HiddenField hdnResetParameterName;
        protected global::System.Web.UI.WebControls.HiddenField hdnRowIndex;
        protected global::System.Web.UI.WebControls.HiddenField hdnHoursId;
        protected global::System.Web.UI.WebControls.HiddenField hdnBranchId;
        protected global::System.Web.UI.WebControls.HiddenField hdnCompanyId;
        protected global::System.Web.UI.WebControls.HiddenField hdnCancelRecordId;
        protected global::System.Web.UI.WebControls.HiddenField hdnComments;
        protected global::System.Web.UI.WebControls.HiddenField hdnEquipmentMasterWriteId;
        protected global::System.Web.UI.WebControls.HiddenField hdnParameterNo;
        protected global::System.Web.UI.WebControls.HiddenField hdnParameterType;
        protected global::System.Web.UI.WebControls.HiddenField hdnParameterLabel;
        protected global::System.Web.UI.WebControls.HiddenField hdnParameterValue;
        protected global::System.Web.UI.WebControls.HiddenField hdnParameterStatus;
        protected global::System.Web.UI.WebControls.HiddenField hdnParameterCode;
        protected global::System.Web.UI.WebControls.HiddenField hdnchkHoursId;
        protected global::System.Web.UI.WebControls.Label lblFormTitle;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep1;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep2;
        protected global::System.Web.UI.WebControls.Wizard wzMain;
        protected global::System.Web.UI.WebControls.WizardStep Step0;
        protected global::System.Web.UI.WebControls.DropDownList ddlEquipmentList;
        protected global::System.Web.UI.Timer tmrRunningHours;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvInputStatus;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl headDataAvailable;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl headNoData;
        protected global::System.Web.UI.WebControls.GridView dtlstRunningHours;
        protected global::TalveNor.User_Controls.ucUserValidation ucUserValidation;
        protected global::System.Web.UI.WebControls.WizardStep Step1;
        protected global::System.Web.UI.HtmlControls.HtmlTable tblHeader0;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl AdjResultsDiv;
        protected global::System.Web.UI.WebControls.GridView grdWriteEvents;
        protected global::System.Web.UI.WebControls.TextBox txtRunningHoursIds;
        protected global::System.Web.UI.WebControls.Button btnCancel;
        protected global::System.Web.UI.WebControls.Button btnRefresh;
    }
}
