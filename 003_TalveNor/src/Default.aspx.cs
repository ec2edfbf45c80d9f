/*
 * Landing page whose load handler runs one decrypt call on a fixed string, two on empty strings
 * and one encrypt, calls the helper's RemoveFromWriteXML, then redirects to Login.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace TalveNor
{
    public partial class Default : System.Web.UI.Page
    {
        GeneralFunction objGeneralFunction = new GeneralFunction();
        protected void Page_Load(object sender, EventArgs e)
        {
            string plainText = clsCryptography.Decrypt("BEAdy5S5aS9ROCOA%2bOOVXA%3d%3d");

            string MacAddress = clsCryptography.Decrypt(@"");

            string ComputerName = clsCryptography.Decrypt(@"");

            string encrypt = clsCryptography.Encrypt(@"host01.example");

            objGeneralFunction.RemoveFromWriteXML();
            // Passing false lets the page finish its lifecycle instead of aborting the thread to
            // end the response.
            Response.Redirect("Login", false);
        }
    }
}
