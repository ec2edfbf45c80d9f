/*
 * Re-checks the signed-in user's credentials and collects a comment before the hosting page
 * continues a guarded action. Page_Load fills the login name from session, sets the button
 * caption, applies an access-right flag and, on first load, keeps the RemoveValidation setting in
 * view state. btnContinue_Click looks the user up through a stored procedure and compares the
 * encrypted password with either a session value or the stored row. A wrong password against the
 * stored row updates the attempt status. On success, or when validation is off, it raises
 * UserControlLogin with the comment text; btnNext raises UserControlNext, and LoginComments writes
 * the comment to an equipment audit trail.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace TalveNor.User_Controls
{
    public partial class ucUserValidation : System.Web.UI.UserControl
    {
        /// <summary>
        /// Helper that builds every SqlParameter in this control and shows the alert in
        /// UserAuditTrail.
        /// </summary>
        private GeneralFunction objGeneralFunction = new GeneralFunction();
        /// <summary>
        /// The host sets this before load. It is copied to view state on first load, so postbacks
        /// still see it in btnContinue_Click even if the field is back at false.
        /// </summary>
        public bool RemoveValidation = false;
        public string strButtonText;
        
        /// <summary>
        /// The event is invoked without a null check, so the host must subscribe to
        /// UserControlLogin before a successful click.
        /// </summary>
        protected void OnLoginClick(string strUserComments)
        {
            UserControlLoginArg args = new UserControlLoginArg(strUserComments);
            UserControlLogin(this, args);
        }

        /// <summary>
        /// As with OnLoginClick, the host must subscribe to UserControlNext before btnNext is
        /// clicked.
        /// </summary>
        protected void OnNextClick()
        {
            UserControlNextArg args = new UserControlNextArg();
            UserControlNext(this, args);
        }
        protected void Page_Load(object sender, EventArgs e)
        {
            // Session must hold LoginName. Posted data is loaded before Page_Load, so any posted
            // login name is replaced by the session name before click handlers run.
            txtUsername.Text = Session["LoginName"].ToString();
            if (strButtonText != string.Empty)
            {
                btnContinue.Text = strButtonText;
            }
            else
            {
                btnContinue.Text = "Save";
            }
            // Runs on every request, so the disabled state of btnContinue is applied again on each
            // postback.
            AccessRight();
            if (!IsPostBack)
            {
                // Written only on first load, because later loads may not have the field set.
                ViewState["RemoveValidation"] = RemoveValidation;
                if (RemoveValidation == true)
                {
                    // Without the required attributes the form can submit with an empty password
                    // and comment. hdnValidation records the off state.
                    txtPassword.Attributes.Remove("required");
                    txtComments.Attributes.Remove("required");
                    hdnValidation.Value = "0";
                }
              
            }
        }

        protected void AccessRight()
        {
            try
            {   
                // The decrypted string is read as a row of flag characters, and the fourth
                // character (index 3) gates the button; for example "1110" disables it. Any
                // exception, such as a missing session key or a string shorter than four
                // characters, leaves the button unchanged.
                string strDecrypted = clsCryptography.Decrypt(Session["AccessRight"].ToString());
                if (strDecrypted == null || strDecrypted == string.Empty) { return; }
                if (strDecrypted.Substring(3, 1) == "0") { btnContinue.Enabled = false; }
            }
            catch (Exception ex) { }
        }

        protected void btnContinue_Click(object sender, EventArgs e)
        {
            
            // The checks are skipped when either value is true. A missing view state entry
            // converts to false, so the checks run.
            if (!(RemoveValidation || Convert.ToBoolean(ViewState["RemoveValidation"])))
            {
              List<SqlParameter> Parm = new List<SqlParameter>();
              // The login name is encrypted before the lookup, so the procedure matches on the
              // encrypted form.
              Parm.Add(objGeneralFunction.GetSqlParameter("@txtLoginName", clsCryptography.Encrypt(txtUsername.Text), SqlDbType.NVarChar, 100, ParameterDirection.Input));

              DataSet ds = new DataSet();
              CALVIVIO_DataLayer DAL = new CALVIVIO_DataLayer();
              ds = DAL.GetDataSet("App_Users_Login", Parm.ToArray(), "");
              

              // An unknown login name records nothing and gives no attempt count.
              if (ds.Tables[0].Rows.Count == 0)
              {
                  dvMessage.Visible = true;
                  lblMessage.Text = "INVALID LOGIN NAME";
                  return;
              }
              // For login type "1", every user except "admin" is checked against a password held
              // in session instead of the database row. This branch writes UserAuditTrail and
              // never touches status or attempt counters.
              if (Session["LoginType"].ToString() == "1" &&  txtUsername.Text != "admin")
              {
                  if (Session["LDAPLoginPassword"].ToString() != clsCryptography.Encrypt(txtPassword.Text))
                  {
                      dvMessage.Visible = true;
                      lblMessage.Text = "INVALID LOGIN PASSWORD";
                      UserAuditTrail();
                      return;
                  }
                  else
                  {
                      dvMessage.Visible = false;
                  }
              }
              else
              {
                  // Status checks come before the password check, so a locked ("2") or inactive
                  // ("1") account gets no attempt recorded.
                  if (ds.Tables[0].Rows[0]["RecordStatus"].ToString() == "2")
                  {
                      dvMessage.Visible = true;
                      lblMessage.Text = "ACCOUNT LOCKED. PLEASE CONTACT ADMINISTRATOR";
                      return;
                  }

                  if (ds.Tables[0].Rows[0]["RecordStatus"].ToString() == "1")
                  {
                      dvMessage.Visible = true;
                      lblMessage.Text = "ACCOUNT NOT ACTIVE. PLEASE CONTACT ADMINISTRATOR";
                      return;
                  }

                  if (ds.Tables[0].Rows[0]["LoginPassword"].ToString() != clsCryptography.Encrypt(txtPassword.Text))
                  {
                      dvMessage.Visible = true;
                      // Uses the counts read before this update. For users other than admin, when
                      // LoginAttempt equals UserLockCount + 1 the code "LA" is sent, otherwise
                      // "IVL"; for example, UserLockCount 3 and LoginAttempt 4 send "LA". Admin
                      // always sends "IVL".
                      UpdateLoginStatus(DAL, ds.Tables[0].Rows[0]["UserName"].ToString(), txtUsername.Text.Trim() != "admin" && Convert.ToInt16(ds.Tables[0].Rows[0]["LoginAttempt"]) == Convert.ToInt16(ds.Tables[0].Rows[0]["UserLockCount"]) + 1 ? "LA" : "IVL", ds.Tables[0].Rows[0]["AuditTrail"].ToString());
                      if (txtUsername.Text.Trim() == "admin")
                      {
                          lblMessage.Text = "INVALID LOGIN PASSWORD";
                          return;

                      }
                      // Same pre-update counts with UserLockCount 3: LoginAttempt 5 shows the
                      // last-attempt warning, 4 shows the locked message, and any other value
                      // shows the plain message.
                      if (Convert.ToInt16(ds.Tables[0].Rows[0]["LoginAttempt"]) == Convert.ToInt16(ds.Tables[0].Rows[0]["UserLockCount"]) + 2)
                      {
                          lblMessage.Text = "INVALID LOGIN PASSWORD. LAST ATTEMPT FOR ACCOUNT GETTING LOCKED";
                      }
                      else if (Convert.ToInt16(ds.Tables[0].Rows[0]["LoginAttempt"]) == Convert.ToInt16(ds.Tables[0].Rows[0]["UserLockCount"]) + 1)
                      {
                          lblMessage.Text = "INVALID LOGIN PASSWORD. ACCOUNT LOCKED PLEASE CONTACT ADMINISTRATOR";
                      }
                      else
                      {
                          lblMessage.Text = "INVALID LOGIN PASSWORD";
                      }
                      return;
                  }
              }
            }
             // Reached only when validation is off or every check passed. It passes the comment
             // text to the host.
             OnLoginClick(txtComments.InnerText);
        }

        /// <summary>
        /// Sends the login name both encrypted and plain, the row's user name and the status code.
        /// It uses the caller's data layer instead of creating a new one.
        /// </summary>
        protected void UpdateLoginStatus(CALVIVIO_DataLayer objDAL, string strUserName, string strLoginType, string strAuditTrail)
        {
            List<SqlParameter> Parm = new List<SqlParameter>();
            Parm.Add(objGeneralFunction.GetSqlParameter("@txtLoginName", clsCryptography.Encrypt(txtUsername.Text), SqlDbType.NVarChar, 100, ParameterDirection.Input));
            Parm.Add(objGeneralFunction.GetSqlParameter("@strLoginName", txtUsername.Text, SqlDbType.NVarChar, 100, ParameterDirection.Input));
            Parm.Add(objGeneralFunction.GetSqlParameter("@txtUserName", strUserName, SqlDbType.NVarChar, 100, ParameterDirection.Input));
            Parm.Add(objGeneralFunction.GetSqlParameter("@LoginType", strLoginType, SqlDbType.NVarChar, 5, ParameterDirection.Input));
            Parm.Add(objGeneralFunction.GetSqlParameter("@AuditTrail", strAuditTrail, SqlDbType.TinyInt, 0, ParameterDirection.Input));
            objDAL.ExecuteSP("App_Users_Update_Login_Status", Parm.ToArray());

        }

        /// <summary>
        /// Public so the host can call it, for example from its login handler. It writes nothing
        /// unless both the name and password boxes are non-empty.
        /// </summary>
        public void LoginComments(string EquipmentMasterId)
        {
          string strParameter = "Equipment Date Time Synchronize Request Sent";
          List<SqlParameter> objSql = new List<SqlParameter>();
          CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
          string strReturnMessage = string.Empty; ;
          long intReturnVal = 0; ;
          if (txtUsername.Text != "" & txtPassword.Text != "")
          {

            string strUserNameSec = txtUsername.Text;
            string strLoginPwdSec = txtPassword.Text;


            objSql = new List<SqlParameter> { };
            objSql.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", EquipmentMasterId, SqlDbType.BigInt, 0, ParameterDirection.Input));
            objSql.Add(objGeneralFunction.GetSqlParameter("@Parameter", strParameter, SqlDbType.NVarChar, 150, ParameterDirection.Input));
            objSql.Add(objGeneralFunction.GetSqlParameter("@ParameterOldValue", string.Empty, SqlDbType.VarChar, 255, ParameterDirection.Input));
            objSql.Add(objGeneralFunction.GetSqlParameter("@ParameterNewValue", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Input));
            objSql.Add(objGeneralFunction.GetSqlParameter("@Comments", txtComments.InnerText, SqlDbType.NVarChar, 250, ParameterDirection.Input));
            objSql.Add(objGeneralFunction.GetSqlParameter("@LogDateTime", string.Empty, SqlDbType.DateTime, 255, ParameterDirection.Input));
            objDAL = new CALVIVIO_DataLayer();
            // The audit entry is recorded under the session's UserName, not the typed login name.
            objSql.Add(objGeneralFunction.GetSqlParameter("@Username", Session["UserName"].ToString(), SqlDbType.VarChar, 255, ParameterDirection.Input));
            objSql.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.VarChar, 255, ParameterDirection.Output));
            objDAL = new CALVIVIO_DataLayer();
            objDAL.ExecuteSP("EquipmentMasterAuditTrail_Manage", objSql.ToArray(), out strReturnMessage, out intReturnVal);
          }
        }

        protected void btnNext_Click(object sender, EventArgs e)
        {
            OnNextClick();
   
        }

        /// <summary>
        /// Records a "UIL" audit entry for the typed name after a failed session-password check.
        /// Any exception is shown to the user as an alert instead of being thrown.
        /// </summary>
        protected void UserAuditTrail()
        {
            try
            {
                List<SqlParameter> Parm = new List<SqlParameter>();
                CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();

                Parm.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                Parm.Add(objGeneralFunction.GetSqlParameter("@txtUserName", txtUsername.Text, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                Parm.Add(objGeneralFunction.GetSqlParameter("@Name", txtUsername.Text, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                Parm.Add(objGeneralFunction.GetSqlParameter("@AuditTrail", "UIL", SqlDbType.NVarChar, 500, ParameterDirection.Input));

                Parm.Add(objGeneralFunction.GetSqlParameter("@TableName", string.Empty, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                objDAL.ExecuteSP("App_UserMaster_AuditTrail", Parm.ToArray());
            }
            catch (Exception objEx)
            {
                objGeneralFunction.BootBoxAlert(objEx.Message.ToString(), this.Page);
            }

        }

        public event EventHandler<UserControlLoginArg> UserControlLogin;
        /// <summary>
        /// Carries the comment typed in txtComments. It is set once in the constructor and is
        /// read-only to handlers.
        /// </summary>
        public class UserControlLoginArg : EventArgs
        {
            public string strUserComments { get; private set; }
            public bool handled = true;
            public UserControlLoginArg(string strUserComments)
            {
                this.strUserComments = strUserComments;
            }
        }

        /// <summary>
        /// Raised by btnNext with no data and no credential check.
        /// </summary>
        public event EventHandler<UserControlNextArg> UserControlNext;
        public class UserControlNextArg : EventArgs
        {
            public bool handled = true;
            public UserControlNextArg()
            {
            }
        }
    }
}
