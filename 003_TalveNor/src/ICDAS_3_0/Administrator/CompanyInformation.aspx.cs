/*
 * Shows the product version label from ICDAS_VER and the session's ApplicationVersion.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;
namespace TalveNor.ICDAS_3_0.Administrator
{
    public partial class CompanyInformation : System.Web.UI.Page
    {
        #region geenral functions
        GeneralFunction objGeneralFunction = new GeneralFunction();
        #endregion
        protected void Page_Load(object sender, EventArgs e)
        {
            // Any nonzero ICDAS_VER gives the Light label; otherwise the session
            // ApplicationVersion chooses between 3.0.1 and 3.0.
            if (objGeneralFunction.ICDAS_VER() == 0)
            {
                if (Session["ApplicationVersion"].ToString() == "3.0.1")
                {
                    lblApplicationVersion.Text = "ICDAS 3.0.1";
                }
                else
                {
                    lblApplicationVersion.Text = "ICDAS 3.0";
                }
            }
            else
            {
                lblApplicationVersion.Text = "ICDAS 3.0 Light";
            }

        }


    }
}
