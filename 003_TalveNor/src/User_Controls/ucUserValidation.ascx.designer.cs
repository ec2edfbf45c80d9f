namespace TalveNor.User_Controls {
    
    
    public partial class ucUserValidation {
        
        protected global::System.Web.UI.WebControls.TextBox txtUsername;
        
        protected global::System.Web.UI.WebControls.TextBox txtPassword;
        
        protected global::System.Web.UI.HtmlControls.HtmlTextArea txtComments;
        
        protected global::System.Web.UI.WebControls.HiddenField hdnValidation;
        
        protected global::System.Web.UI.WebControls.Button btnContinue;
        
        protected global::System.Web.UI.WebControls.Button btnNext;
        
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvMessage;
        
        protected global::System.Web.UI.WebControls.Label lblMessage;
    }
}
