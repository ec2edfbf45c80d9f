namespace TalveNor.ICDAS_3_0.Administrator
{
    public partial class ApplicationSetup
    {
        protected global::System.Web.UI.UpdateProgress UpdateProgress1;
        protected global::System.Web.UI.UpdatePanel upnlwzApplicationSetup;
        protected global::System.Web.UI.WebControls.HiddenField hdnRecordId;
        protected global::System.Web.UI.WebControls.HiddenField hdnRecordIds;
        protected global::System.Web.UI.WebControls.HiddenField hdnRowIndex;
        protected global::System.Web.UI.WebControls.HiddenField hdnAttachFileValue;
        protected global::System.Web.UI.WebControls.HiddenField hdnAttachPostedFile;
        protected global::System.Web.UI.WebControls.HiddenField hdnBackupTime;
        protected global::System.Web.UI.WebControls.HiddenField hdnTestEmailTime;
        protected global::System.Web.UI.WebControls.HiddenField hdnTestSMSTime;
        protected global::System.Web.UI.WebControls.HiddenField hdnMKTTime;
        protected global::System.Web.UI.WebControls.HiddenField hdnMovingMKTTime;
        protected global::System.Web.UI.WebControls.HiddenField hdnSMSSystem;
        protected global::System.Web.UI.WebControls.HiddenField hdnSynchRTCTime;
        protected global::System.Web.UI.WebControls.HiddenField hdnBioSynchRTCTime;
        protected global::System.Web.UI.WebControls.Label lblFormTitle;
        protected global::System.Web.UI.WebControls.TextBox txtBackupLocalPath;
        protected global::System.Web.UI.WebControls.TextBox txtBackupRemotePath;
        protected global::System.Web.UI.WebControls.TextBox txtRestoreHistoryDBPath;
        protected global::System.Web.UI.WebControls.RadioButtonList rblReportDisplayDateTime;
        protected global::System.Web.UI.WebControls.TextBox txtPasswordChange;
        protected global::System.Web.UI.WebControls.DropDownList optSystemAutoLogoutTime;
        protected global::System.Web.UI.WebControls.DropDownList optUserLockCount;
        protected global::System.Web.UI.WebControls.DropDownList optBackupHours;
        protected global::System.Web.UI.WebControls.DropDownList optBackupMins;
        protected global::System.Web.UI.WebControls.DropDownList ddlSynchHours;
        protected global::System.Web.UI.WebControls.DropDownList ddlSynchMin;
        protected global::System.Web.UI.WebControls.DropDownList ddlBiometricSynchHours;
        protected global::System.Web.UI.WebControls.DropDownList ddlBiometricSynchMin;
        protected global::System.Web.UI.WebControls.DropDownList ddlLoginType;
        protected global::System.Web.UI.WebControls.Panel pnlDomainInfo;
        protected global::System.Web.UI.WebControls.TextBox txtDomainInfo;
        protected global::System.Web.UI.WebControls.Label lblEmail;
        protected global::System.Web.UI.WebControls.RadioButtonList optEmailStatus;
        protected global::System.Web.UI.WebControls.Panel PnlEmail;
        protected global::System.Web.UI.WebControls.RadioButtonList rblSMTPAuthentication;
        protected global::System.Web.UI.WebControls.TextBox txtSMTPEmail;
        protected global::System.Web.UI.WebControls.TextBox txtSMTPAddress;
        protected global::System.Web.UI.WebControls.TextBox txtSMTPUserName;
        protected global::System.Web.UI.WebControls.TextBox txtSMTPPassword;
        protected global::System.Web.UI.WebControls.TextBox txtEmailSMTPPort;
        protected global::System.Web.UI.WebControls.RadioButtonList optEmailSMTPSSL;
        protected global::System.Web.UI.HtmlControls.HtmlTextArea txtEmailSignature;
        protected global::System.Web.UI.WebControls.TextBox txtTestEmail;
        protected global::System.Web.UI.WebControls.ImageButton imgbtnSendEmail;
        protected global::System.Web.UI.WebControls.DropDownList optTestEmailHours;
        protected global::System.Web.UI.WebControls.DropDownList optTestEmailMins;
        protected global::System.Web.UI.WebControls.Label lblsms;
        protected global::System.Web.UI.WebControls.RadioButtonList optSMSStatus;
        protected global::System.Web.UI.WebControls.Panel PnlSMS;
        protected global::System.Web.UI.WebControls.TextBox txtCommunicationPort;
        protected global::System.Web.UI.WebControls.DropDownList optParity;
        protected global::System.Web.UI.WebControls.DropDownList optBaudRate;
        protected global::System.Web.UI.WebControls.DropDownList optDataBits;
        protected global::System.Web.UI.WebControls.DropDownList optStopBits;
        protected global::System.Web.UI.WebControls.TextBox txtTestMobileNumber;
        protected global::AjaxControlToolkit.FilteredTextBoxExtender FilteredTextBoxExtender1;
        protected global::System.Web.UI.WebControls.ImageButton imgbtnSendSMSEmail;
        protected global::System.Web.UI.WebControls.DropDownList optTestSMSTime;
        protected global::System.Web.UI.WebControls.DropDownList optTestSMSMins;
        protected global::System.Web.UI.WebControls.Button btnSave;
        protected global::System.Web.UI.WebControls.Button btnEdit;
    }
}
