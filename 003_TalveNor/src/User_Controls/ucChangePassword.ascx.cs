/*
 * Lets a signed-in user replace their password. Page_Load fills the login name from session. The
 * button handler checks the new password locally, then sends the encrypted old and new values to
 * App_Users_Password_Change. The checks run in a fixed order, and the first failure shows a
 * BootBox alert and stops, so only input that passes all of them reaches the database. A zero
 * return id runs RediretToHomePage in the browser, and any other value shows the status text from
 * the procedure.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Collections.Generic;

namespace TalveNor.User_Controls
{
    public partial class ucChangePassword : System.Web.UI.UserControl
    {
        /// <summary>
        /// Any value other than "Y" skips only the letter-and-digit check; the difference, match
        /// and length checks still apply.
        /// </summary>
        public string strStrongPassword = "Y";

        GeneralFunction objGeneralFunction = new GeneralFunction();

        protected void Page_Load(object sender, EventArgs e)
        {
            // CHECKING IF SESSION HAS EXPIRED 
            if (Session["LoginName"] != null)
            {
                // Page_Load runs on every request, postbacks included, so the login box is
                // refilled from session each time and any edit to it is replaced before the click
                // handler reads it.
                txtLoginName.Text = Session["LoginName"].ToString();
                txtPassword.Focus();
            }
            else
            {
                // On an expired session only the alert is raised; the form stays on the page and
                // the click handler can still run.
                objGeneralFunction.BootBoxAlert("SESSION EXPIRED. PLEASE LOGIN AGAIN", this.Page);
            }
        }

        protected void btnChangePassword_Click(object sender, EventArgs e)
        {
            // CHECK IF NEW PASSWORD IS DIFFERENT FROM EXISTING PASSWORD
            if (txtPassword.Text == txtNewPassword.Text)
            {
                objGeneralFunction.BootBoxAlert("NEW PASSWORD HAS TO BE DIFFERENT FROM EXSITING PASSWORD", this.Page);

                return;
            }

            if (txtNewPassword.Text.ToString() != txtConfirmPassword.Text.ToString())
            {
                objGeneralFunction.BootBoxAlert("NEW PASSWORD AND CONFIRM PASSWORD NEEDS TO MATCH", this.Page);

                return;
            }

            // Length counts characters as typed, so "abc1234" (7) is refused while "abcd1234" (8)
            // goes on to the strength check.
            if (txtNewPassword.Text.Length < 8)
            {
                objGeneralFunction.BootBoxAlert("PASSWORD MUST CONTAIN ATLEAST 8 CHARACTER", this.Page);

                return;
            }

            if (strStrongPassword == "Y")
            {
                // For example "abcdefgh" passes the length check but fails here for lacking a
                // digit, and "12345678" fails for lacking a letter.
                bool r = IsValidPassword(txtNewPassword.Text);
                if (!r)
                {
                    objGeneralFunction.BootBoxAlert("PASSWORD SHOULD BE ALPHA NUMERIC", this.Page);
                    return;
                }
            }

            try
            {
                // create an object of our datalayer
                CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();

                string strStatus = string.Empty;
                long lngReturnId = 0;

                List<SqlParameter> parameters = new List<SqlParameter>();

                // STORED PROCEDURE : App_Users_Password_Change
                parameters.Add(objGeneralFunction.GetSqlParameter("@txtLoginName", clsCryptography.Encrypt(txtLoginName.Text), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                parameters.Add(objGeneralFunction.GetSqlParameter("@strLoginName", txtLoginName.Text, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                // Session values are read here without null checks; if one is missing the call
                // throws, and the empty catch ends the handler with no message.
                parameters.Add(objGeneralFunction.GetSqlParameter("@txtUserName", Session["UserName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                parameters.Add(objGeneralFunction.GetSqlParameter("@txtPassword", clsCryptography.Encrypt(txtPassword.Text), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                parameters.Add(objGeneralFunction.GetSqlParameter("@txtNewPassword", clsCryptography.Encrypt(txtNewPassword.Text), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                parameters.Add(objGeneralFunction.GetSqlParameter("@AuditTrail", Session["AuditTrail"].ToString().ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
                // ExecuteSP hands back the status text and return id through its out arguments;
                // the code below treats id 0 as success.
                parameters.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.TinyInt, 0, ParameterDirection.Output));
                parameters.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));


                // EXECUTE THE PROCEDURE
                objDataLayer.ExecuteSP("App_Users_Password_Change", parameters.ToArray(), out strStatus, out lngReturnId);

                // VALIDATE IF PASSWORD WAS CHANGED SUCCESSFULLY
                if (lngReturnId == 0)
                {
                    ScriptManager.RegisterStartupScript(this, this.GetType(), "alert", "RediretToHomePage();", true);
                }
                else
                {
                    objGeneralFunction.BootBoxAlert(strStatus, this.Page);
                }
            }
            catch { }
        }

        private bool IsValidPassword(string password)
        {
            // Both scans must find a match, so the password needs at least one ASCII letter and
            // one ASCII digit; other symbols are allowed but count toward neither.
            return password.Any(c => IsLetter(c)) &&
               password.Any(c => IsDigit(c));
        }

        private static bool IsLetter(char c)
        {
            // Only the ASCII ranges a–z and A–Z qualify, so accented or non-Latin letters do not
            // meet the letter rule.
            return ((c >= 97 && c <= 122) ||
                    (c >= 65 && c <= 90));
        }

        private static bool IsDigit(char c)
        {
            return (c >= 48 && c <= 57);
        }
    }
}
