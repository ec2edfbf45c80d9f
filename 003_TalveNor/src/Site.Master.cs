using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;

namespace TalveNor
{
    public partial class Site : System.Web.UI.MasterPage
    {
        GeneralFunction objGeneralFunction = new GeneralFunction();

        /// <summary>
        /// Runs before the content page loads. Without a signed-in user the request goes to Login;
        /// otherwise Session["AccessRight"] becomes the menu's rights on the page being opened
        /// (GeneralFunction.UserRighs, filled from MenuAccess by ucMneu), none for a page outside
        /// the user's menu.
        /// </summary>
        protected void Page_Init(object sender, EventArgs e)
        {
            if (Session["UserId"] == null)
            {
                Response.Redirect("~/Login", true);
                return;
            }
            string strRights;
            Session["AccessRight"] = clsCryptography.Encrypt(GeneralFunction.UserRighs.TryGetValue(objGeneralFunction.GetFormTitle(), out strRights) ? strRights : "000000");
        }

        /// <summary>
        /// The signed-in user, the current branch, and the branches the user may change to.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                lblUserName.Text = Session["UserName"].ToString();
                lblBranchName.Text = Session["BranchName"].ToString();
                List<SqlParameter> prm = new List<SqlParameter>();
                prm.Add(objGeneralFunction.GetSqlParameter("@AccessibleCompanyIds", Session["AccessibleCompanyId"].ToString(), SqlDbType.NVarChar, 1000, ParameterDirection.Input));
                prm.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["BranchId"].ToString(), SqlDbType.NVarChar, 50, ParameterDirection.Input));
                rptBranch.DataSource = new CALVIVIO_DataLayer().GetDataSet("App_Company_Accesible_List", prm.ToArray(), "").Tables[0];
                rptBranch.DataBind();
            }
        }
    }
}
