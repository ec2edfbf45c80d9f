namespace TalveNor.User_Controls {
    
    
    /// <summary>
    /// ucPdfHeader class.
    /// </summary>
    /// <remarks>
    /// Auto-generated partial class. This file enables the separation of markup from logic.
    /// </remarks>
    public partial class ucPdfHeader {
        
        /// <summary>
        /// lblcompanyName control.
        /// </summary>
        /// <remarks>
        /// Auto-generated field.
        /// To modify move field declaration from designer file to code-behind file.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Label lblcompanyName;
        
        /// <summary>
        /// Imglogo control.
        /// </summary>
        /// <remarks>
        /// Auto-generated field.
        /// To modify move field declaration from designer file to code-behind file.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlImage Imglogo;
        
        /// <summary>
        /// lblHadderName control.
        /// </summary>
        /// <remarks>
        /// Auto-generated field.
        /// To modify move field declaration from designer file to code-behind file.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Label lblHadderName;
    }
}
