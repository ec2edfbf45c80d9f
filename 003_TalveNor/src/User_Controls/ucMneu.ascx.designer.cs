namespace TalveNor.User_Controls {
    
    
    /// <summary>
    /// ucMenu class.
    /// </summary>
    /// <remarks>
    /// Auto-generated partial class. This file enables the separation of markup from logic.
    /// </remarks>
    public partial class ucMenu {
        
        /// <summary>
        /// lblMenu control.
        /// </summary>
        /// <remarks>
        /// Auto-generated field.
        /// To modify move field declaration from designer file to code-behind file.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Label lblMenu;
    }
}
