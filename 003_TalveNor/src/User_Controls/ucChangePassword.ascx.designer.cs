namespace TalveNor.User_Controls
{
    public partial class ucChangePassword
    {
        protected global::System.Web.UI.WebControls.TextBox txtLoginName;

        protected global::System.Web.UI.WebControls.HiddenField hdnUserName;

        protected global::System.Web.UI.WebControls.HiddenField hdnAuditTrail;

        protected global::System.Web.UI.WebControls.TextBox txtPassword;

        protected global::System.Web.UI.WebControls.TextBox txtNewPassword;

        protected global::System.Web.UI.WebControls.TextBox txtConfirmPassword;

        protected global::System.Web.UI.WebControls.Button btnChangePassword;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl divForgotPassword;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvMessage;

        protected global::System.Web.UI.WebControls.Label lblMessage;

        protected global::System.Web.UI.WebControls.Label lblTitle;

        protected global::System.Web.UI.WebControls.Label lblAlertMessage;
    }
}
