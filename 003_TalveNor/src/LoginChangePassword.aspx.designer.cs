namespace TalveNor
{
    public partial class LoginChangePassword
    {
        protected global::System.Web.UI.UpdatePanel upnlwzLoginChangePassword;

        protected global::System.Web.UI.WebControls.Label lblFormTitle;

        protected global::System.Web.UI.WebControls.TextBox txtLoginName;

        protected global::System.Web.UI.WebControls.TextBox txtLoginPassword;

        protected global::System.Web.UI.WebControls.TextBox txtNewPassword;

        protected global::System.Web.UI.WebControls.TextBox txtConfirmPassword;

        protected global::System.Web.UI.WebControls.Button btnSave;
    }
}
