/*
 * Supplies values for a PDF header: the text of lblHadderName, a fixed logo path, and
 * Session["CompanyName"], which the login control sets on a successful login.
 */
namespace TalveNor.User_Controls
{
    #region NameSpaces
    using System;
    using System.Data.SqlClient;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    #endregion
    public partial class ucPdfHeader : System.Web.UI.UserControl
    {
        #region Page Events
        // Procedure to load page
        protected void Page_Load(object sender, EventArgs e)
		{
        }
        public string ViewPdfHeader()
		{
            string header = lblHadderName.Text.ToString(); 
            return header;
		}

        public string ViewPdflogo()
        {
            string header = "//Images//Small_Logo.jpg";
            return header;
        }
        public string ViewPdfcompanyName()
        {
            // When Session["CompanyName"] is absent, calling ToString on null throws a
            // NullReferenceException.
            string header = Session["CompanyName"].ToString();
            return header;
        }
        #endregion
    }
}
