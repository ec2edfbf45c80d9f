/*
 * Lets the logged-in user change their password. Page_Load fills the login name from session on
 * every request. btnSave_Click checks, in order, that the new password differs from the current
 * one, matches the confirmation and has at least 8 characters. When strStrongPassword is "Y" it
 * also requires an ASCII letter and a digit; the first failing check shows an alert and stops. If
 * all checks pass, the login name and both passwords are encrypted with clsCryptography and sent
 * to App_Users_Password_Change. A returned id of 0 counts as success, which writes an audit entry
 * and runs the client script RediretToHomePage; any other id shows the procedure's message.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;



namespace TalveNor
{
    public partial class LoginChangePassword : System.Web.UI.Page
    {
        GeneralFunction objGeneralFunction = new GeneralFunction();
        /// <summary>
        /// "Y" turns on the letter-and-digit rule checked by IsValidPassword; any other value skips
        /// that rule.
        /// </summary>
        public string strStrongPassword = "Y";

        /// <summary>
        /// Page Load Method
        /// </summary>
        /// <param name="sender">object</param>
        /// <param name="e">EventArgs</param>
        protected void Page_Load(object sender, EventArgs e)
        {           
            // Runs on every request, postbacks included, and needs Session["LoginName"] to be set.
            txtLoginName.Text = Session["LoginName"].ToString();
            txtLoginPassword.Focus();
        }

        protected void btnSave_Click(object sender, EventArgs e)
        {

            // The checks run in this order, so reusing the current password is reported even when
            // the confirmation also differs.
            if(txtLoginPassword.Text == txtNewPassword.Text)
            {
                objGeneralFunction.BootBoxAlert("NEW PASSWORD HAS TO BE DIFFERENT FROM EXSITING PASSWORD", this.Page);
                return;
            }
            else if (txtNewPassword.Text.ToString() != txtConfirmPassword.Text.ToString())
            {
                objGeneralFunction.BootBoxAlert("NEW PASSWORD AND CONFIRM PASSWORD NEEDS TO MATCH",this.Page);
                return;
            }
            else if (txtNewPassword.Text.Length < 8)
            {
                objGeneralFunction.BootBoxAlert("PASSWORD MUST CONTAIN ATLEAST 8 CHARACTER", this.Page);
                return;
            }
            else
            {
                if (strStrongPassword == "Y")
                {
                    bool isValid = IsValidPassword(txtNewPassword.Text);

                    if (!isValid)
                    {
                        objGeneralFunction.BootBoxAlert("PASSWORD SHOULD BE ALPHA NUMERIC", this.Page);
                        return;
                    }

                }
                
                
                try
                {
                    CALVIVIO_DataLayer objData = new CALVIVIO_DataLayer();
                    string strError = string.Empty;
                    long lngRecordId = 0;

                    List<SqlParameter> ilstSQLParam = new List<SqlParameter>();
                    // The login name is sent both encrypted and in plain text.
                    ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@txtLoginName", TalveNor.clsCryptography.Encrypt(txtLoginName.Text), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@strLoginName", txtLoginName.Text, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@txtUserName", Session["UserName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@txtPassword", TalveNor.clsCryptography.Encrypt(txtLoginPassword.Text), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@txtNewPassword", TalveNor.clsCryptography.Encrypt(txtNewPassword.Text), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@AuditTrail", "1", SqlDbType.TinyInt, 0, ParameterDirection.Input));
                    ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.TinyInt, 0, ParameterDirection.Output));
                    ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));

                    // lngRecordId receives the procedure's id; 0 is treated as success below.
                    objData.ExecuteSP("App_Users_Password_Change", ilstSQLParam.ToArray(), out strError, out lngRecordId);

                    // A fresh data layer object is used for the audit call.
                    objData = new CALVIVIO_DataLayer();

                    List<SqlParameter> ilstSQLParam2 = new List<SqlParameter>();

                    // The audit parameters are built in every case but are only used when the
                    // change succeeded.
                    ilstSQLParam2.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                    ilstSQLParam2.Add(objGeneralFunction.GetSqlParameter("@txtUserName",Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    ilstSQLParam2.Add(objGeneralFunction.GetSqlParameter("@Name", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));                   
                    ilstSQLParam2.Add(objGeneralFunction.GetSqlParameter("@AuditTrail", "ULOGOUT", SqlDbType.NVarChar, 500, ParameterDirection.Input));
                    ilstSQLParam2.Add(objGeneralFunction.GetSqlParameter("@TableName", string.Empty, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    // Recorded only when the password was changed: the change ends the session (RediretToHomePage).
                    if (lngRecordId == 0) objData.ExecuteSP("App_UserMaster_AuditTrail", ilstSQLParam2.ToArray());
                    if (lngRecordId == 0)
                    {
                        // Success is handed to client script instead of showing a server alert.
                        ScriptManager.RegisterStartupScript(this, this.GetType(), "alert", "RediretToHomePage();", true);
                    }
                    else
                    {
                        objGeneralFunction.BootBoxAlert(strError, this.Page);
                    }
                }
                catch (Exception ex)
                {
                    // The exception's own message is not shown; the user sees a fixed retry
                    // message.
                    objGeneralFunction.BootBoxAlert("UNABLE TO CHANGE PASSWORD. PLEASE TRY AGAIN", this.Page);
                }
                
            }
            
        }

        private bool IsValidPassword(string password)
        {
            // Both conditions must hold: "password1" passes, while "12345678" and "abcdefgh" fail.
            return password.Any(c => IsLetter(c))
                && password.Any(c => IsDigit(c));
        }

        private static bool IsLetter(char c)
        {
            // Only ASCII letters count, so accented letters do not satisfy the letter rule.
            return (c >= 'a' && c <= 'z') || (c >= 'A' && c <= 'Z');
        }

        private static bool IsDigit(char c)
        {
            // Only the ASCII digits 0 to 9 count.
            return c >= '0' && c <= '9';
        }  

    }
}
