/*
 * Records a logout for a signed-in user and then sends the browser to default.aspx. When the
 * session holds a UserId, two stored procedures are called in order. The first is
 * App_Users_Login_Temp_List with LogType "LogOut", which gets the login name both encrypted and
 * plain. The second is App_UserMaster_AuditTrail with "ULOGOUT". The session is then abandoned. A
 * request without a UserId skips all of this and is only redirected.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data.SqlClient;
using System.Data;

namespace TalveNor
{
    public partial class LogOut : System.Web.UI.Page
    {
        GeneralFunction objGeneralFunction = new GeneralFunction();
        Global objGloble = new Global();
        protected void Page_Load(object sender, EventArgs e)
        {

            // Only a signed-in session carries UserId, so anonymous hits do no database work and
            // are simply redirected.
            if (Session["UserId"] != null)
            {
                //LogOut usage
                try
                {
                    CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
                    List<SqlParameter> parammeter = new List<SqlParameter>();
                    string Msg = string.Empty;
                    long ID = 0;
                    // Common.StrLogOut reads "LogOut" while both procedure calls run. The reset
                    // sits inside the try, so if either call throws, the value stays "LogOut".
                    Common.StrLogOut = "LogOut";
                    // The same session login name goes out twice: encrypted as @LoginName and
                    // plain as @strLoginName.
                    parammeter.Add(objGeneralFunction.GetSqlParameter("@LoginName", clsCryptography.Encrypt(Session["LoginName"].ToString()), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    parammeter.Add(objGeneralFunction.GetSqlParameter("@strLoginName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    parammeter.Add(objGeneralFunction.GetSqlParameter("@LogType", "LogOut", SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    parammeter.Add(objGeneralFunction.GetSqlParameter("@SessionTime", 0, SqlDbType.SmallInt, 0, ParameterDirection.Input));
                    parammeter.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 500, ParameterDirection.Output));
                    parammeter.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));
                    // The output message and id from the logout call are read into Msg and ID;
                    // nothing below uses them.
                    objDAL.ExecuteSP("App_Users_Login_Temp_List", parammeter.ToArray(), out Msg, out ID);
                    objDAL = null;
                    objDAL = new CALVIVIO_DataLayer();
                    List<SqlParameter> parammeter1 = new List<SqlParameter>();
                    parammeter1.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                    parammeter1.Add(objGeneralFunction.GetSqlParameter("@txtUserName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    parammeter1.Add(objGeneralFunction.GetSqlParameter("@Name", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    parammeter1.Add(objGeneralFunction.GetSqlParameter("@AuditTrail", "ULOGOUT", SqlDbType.NVarChar, 500, ParameterDirection.Input));
                    parammeter1.Add(objGeneralFunction.GetSqlParameter("@TableName", string.Empty, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    objDAL.ExecuteSP("App_UserMaster_AuditTrail", parammeter1.ToArray());
                    // This reset is reached only when both procedure calls succeed.
                    Common.StrLogOut = string.Empty;
                }
                catch
                { }
                // The catch is empty, so the session is abandoned even when the logging calls
                // fail.
                Session.Abandon();
            }
            // Passing false means the current request is not aborted; the redirect runs whether or
            // not a session existed.
            Response.Redirect("default.aspx", false);
        }
    }
}
