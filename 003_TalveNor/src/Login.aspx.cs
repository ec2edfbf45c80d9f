/*
 * Backs the login page; its load handler does nothing, and the form is carried by the ucLogin
 * control.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace TalveNor
{
    public partial class Login : System.Web.UI.Page
    {
        CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
        GeneralFunction objGeneralFunction = new GeneralFunction();
        protected void Page_Load(object sender, EventArgs e)
        {
        }
    }
}
