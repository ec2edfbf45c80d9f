/*
 * Polls for the outcome of a pending login and finishes it. On each timer tick, the page looks up
 * the row for the session's LoginName in XMLData/UserValidation.xml. A FAILED status records a
 * status code through UpdateLoginStatus, removes the row with RemoveFromXML and redirects to Login
 * with a message in Session["LoginValidationError"]. A DONE status consumes the row, loads the
 * user's details from App_Users_Login into the session and redirects to Main. If no status has
 * been written yet, nothing happens and the next tick tries again. Attempt counts come from the
 * shared GeneralFunction.DSUSerLogin data set.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Xml;
using System.IO;

namespace TalveNor
{
    public partial class LoginValidation : System.Web.UI.Page
    {
        GeneralFunction objGeneralFunction = new GeneralFunction();
        CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();

        protected void Page_Load(object sender, EventArgs e)
        {
            
        }
        #region Events
        #region tmrValidation_Tick
        /// <summary>
        /// Timer Tick Event For Validating User.
        /// <param name="sender">Object Instance of tmrValidation_Tick.</param>
        /// <param name="e">EventArgs of tmrValidation_Tick.</param>
        /// </summary>
        protected void tmrValidation_Tick(object sender, EventArgs e)
        {
            DataSet dsData = new DataSet();
            DataSet dsLog = new DataSet();
            // dsLog is the shared GeneralFunction.DSUSerLogin data set. Its first row supplies
            // LoginAttempt, UserLockCount, UserName and AuditTrail for the FAILED branches below.
            dsLog = GeneralFunction.DSUSerLogin;
            try
            {
                // Without a login name there is nothing to look up, so the user goes straight back
                // to Login. btnRedirect_Click performs that same redirect.
                if (Session["LoginName"] == null)
                {
                    Session["LoginValidationError"] = "UNABLE TO VERIFY LOGIN NAME";
                    btnRedirect_Click(null, null);
                    return;
                }
                else if (Session["LoginName"].ToString() == string.Empty)
                {
                    Session["LoginValidationError"] = "UNABLE TO VERIFY LOGIN NAME";
                    // Redirect with false does not stop execution, so the return is what ends this
                    // tick.
                    Response.Redirect("Login", false);
                    return;
                }
                DataSet dsValidation = new DataSet();
                // The file is read again on every tick, so a status written to it between ticks is
                // seen on the next one.
                dsValidation.ReadXml(Server.MapPath("XMLData/UserValidation.xml"));
                if (dsValidation == null)
                {
                    if (Session["LoginName"].ToString() == string.Empty)
                    {
                        Session["LoginValidationError"] = "UNABLE TO READ USER VALIDATION";
                        Response.Redirect("Login", false);
                        return;
                    }
                }
                else if (dsValidation.Tables[0].Rows.Count > 0)
                {
                    // Single quotes are doubled so that the name is a valid DataTable.Select
                    // string literal. For example, O'Neil becomes 'O''Neil'.
                    DataRow[] drValidation = dsValidation.Tables[0].Select("LoginName = '" + Session["LoginName"].ToString().Replace("'", "''") + "'");
                    if (drValidation == null)
                    {
                        Session["LoginValidationError"] = "UNABLE TO FIND  USER FOR VALIDAITON";
                        Response.Redirect("Login", false);
                        return;
                    }
                    else if (drValidation.Length == 0)
                    {
                        Session["LoginValidationError"] = "UNABLE TO FIND  USER FOR VALIDAITON";
                        Response.Redirect("Login", false);
                        return;
                    }
                    // FAILED takes one of three branches, chosen by how LoginAttempt compares with
                    // UserLockCount.
                    if (drValidation[0]["LoginStatus"].ToString() == "FAILED")
                    {
                        // Example: with UserLockCount 3, attempt 5 gives the last-attempt warning
                        // and code "IVLLD". Attempt 4 gives the locked message and code "LA". Any
                        // other count gives the generic message. Neither of the first two branches
                        // returns, but the DONE check below cannot match a FAILED row.
                        if (Convert.ToInt16(dsLog.Tables[0].Rows[0]["LoginAttempt"]) == Convert.ToInt16(dsLog.Tables[0].Rows[0]["UserLockCount"]) + 2)
                        {
                            Session["LoginValidationError"] = "INVALID LOGIN PASSWORD, LAST ATTEMPT FOR ACCOUNT GETTING LOCKED";
                            RemoveFromXML(drValidation[0]["LoginName"].ToString());
                            Response.Redirect("Login", false);
                            // Because the redirect above was issued with false, this status update
                            // still runs after it.
                            UpdateLoginStatus(objDAL, dsLog.Tables[0].Rows[0]["UserName"].ToString(), "IVLLD", dsLog.Tables[0].Rows[0]["AuditTrail"].ToString());

                        }
                        else if (Convert.ToInt16(dsLog.Tables[0].Rows[0]["LoginAttempt"]) == Convert.ToInt16(dsLog.Tables[0].Rows[0]["UserLockCount"]) + 1)
                        {
                            Session["LoginValidationError"] = "INVALID LOGIN PASSWORD, ACCOUNT LOCKED PLEASE CONTACT ADMINISTRATOR";
                            // The "LA" code and the session's AuditTrail value from dsLog are sent
                            // for this user name.
                            UpdateLoginStatus(objDAL, dsLog.Tables[0].Rows[0]["UserName"].ToString(), "LA", dsLog.Tables[0].Rows[0]["AuditTrail"].ToString());
                            RemoveFromXML(drValidation[0]["LoginName"].ToString());
                            Response.Redirect("Login", false);
                            
                        }
                        else
                        {
                            // In this fallback the XML login name is used as the user name, and
                            // "0" is sent as the audit value.
                            Session["LoginValidationError"] = "UNABLE TO VERIFY USER FOR VALIDAITON";
                            UpdateLoginStatus(objDAL, drValidation[0]["LoginName"].ToString(), "IVLLD", "0");
                            RemoveFromXML(drValidation[0]["LoginName"].ToString());
                            Response.Redirect("Login", false);
                            return;
                        }
                    }
                    // DONE is the only status that completes the login; any other value leaves the
                    // timer running.
                    if (drValidation[0]["LoginStatus"].ToString() == "DONE")
                    {
                        // The timer is stopped first so that later ticks cannot repeat the login
                        // steps while the redirect is in progress.
                        tmrValidation.Enabled = false;
                        // The password from the XML row is kept in the session only in encrypted
                        // form.
                        Session["LDAPLoginPassword"] = clsCryptography.Encrypt(drValidation[0]["LoginPassword"].ToString());
                        // Removing the row means a later tick cannot find it again and process it
                        // a second time.
                        RemoveFromXML(drValidation[0]["LoginName"].ToString());
                        #region Get User Details
                        List<SqlParameter> parammeter = new List<SqlParameter>();
                        // Users are looked up by the encrypted login name, the same form used by
                        // the logout and status procedures.
                        parammeter.Add(objGeneralFunction.GetSqlParameter("@txtLoginName", clsCryptography.Encrypt(Session["LoginName"].ToString()), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        dsValidation = objDAL.GetDataSet("App_Users_Login", parammeter.ToArray(), "");
                        if(dsValidation.Tables[0].Rows.Count == 0)
                        {
                            Session["LoginValidationError"] = "UNABLE TO INDENTIFY ICDAS LOCAL USER";
                            RemoveFromXML(drValidation[0]["LoginStatus"].ToString());
                            Response.Redirect("Login", false);
                            return;
                        }
                        // Records status "VL" for the matched user before the session fields are
                        // filled.
                        UpdateLoginStatus(objDAL, dsValidation.Tables[0].Rows[0]["UserName"].ToString(), "VL", "0");
                        Session["UserId"] = dsValidation.Tables[0].Rows[0]["UserId"].ToString();
                        Session["UserName"] = dsValidation.Tables[0].Rows[0]["UserName"].ToString();
                        Session["UserGroupId"] = dsValidation.Tables[0].Rows[0]["UserGroupId"].ToString();
                        Session["CompanyName"] = dsValidation.Tables[0].Rows[0]["CompanyName"].ToString();
                        Session["CompanyId"] = dsValidation.Tables[0].Rows[0]["CompanyId"].ToString();
                        Session["BusinessUnitName"] = dsValidation.Tables[0].Rows[0]["BusinessUnitName"].ToString();
                        // The Default* entries start equal to the current business unit and branch
                        // values, so both are available later if the current ones are changed.
                        Session["DefaultBusinessUnitName"] = dsValidation.Tables[0].Rows[0]["BusinessUnitName"].ToString();
                        Session["BusinessUnitId"] = dsValidation.Tables[0].Rows[0]["BusinessUnitId"].ToString();
                        Session["BranchName"] = dsValidation.Tables[0].Rows[0]["BranchName"].ToString();
                        Session["BranchId"] = dsValidation.Tables[0].Rows[0]["BranchId"].ToString();
                        Session["DefaultBranchName"] = dsValidation.Tables[0].Rows[0]["BranchName"].ToString();
                        Session["DefaultBranchId"] = dsValidation.Tables[0].Rows[0]["BranchId"].ToString();
                        Session["AccessibleCompanyId"] = dsValidation.Tables[0].Rows[0]["AccessibleCompanyId"].ToString();
                        Session["AuditTrail"] = dsValidation.Tables[0].Rows[0]["AuditTrail"].ToString();                        
                        Session["CompanyCode"] = dsValidation.Tables[0].Rows[0]["CompanyCode"].ToString();
                        Session["LoginType"] = dsValidation.Tables[0].Rows[0]["LoginType"].ToString();
                        if (!File.Exists("~/CALVIVIO/" + Session["UserId"].ToString() + ".xml"))
                        {
                            try
                            {
                                File.Delete(Server.MapPath("~/CALVIVIO/" + Session["UserId"].ToString() + ".xml"));
                            }
                            catch
                            { }

                        }
                        dsValidation.Dispose();
                        #endregion                        
                        // The first row of App_ApplicationSetup, if there is one, supplies
                        // ApplicationVersion for the session.
                        dsData = objDAL.GetDataSetSql("select * from App_ApplicationSetup");
                        if (dsData.Tables[0].Rows.Count > 0)
                        {
                            Session["ApplicationVersion"] = dsData.Tables[0].Rows[0]["ApplicationVersion"].ToString();
                        }
                        // Redirect with false; this is the last step of a successful login.
                        Response.Redirect("Main", false);
                    }
                }
              
            }
            catch (Exception ex)
            {
                // Any exception stops polling and returns the user to Login without setting a
                // message here.
                tmrValidation.Enabled = false;
                Response.Redirect("Login", false);
            }
        }
        #endregion
        #region btnRedirect_Click
        /// <summary>
        /// Direct Redirect Button Click
        /// <param name="sender">Object Instance of btnRedirect_Click.</param>
        /// <param name="e">EventArgs of btnRedirect_Click.</param>
        /// </summary>
        protected void btnRedirect_Click(object sender, EventArgs e)
        {
            // Also called directly from the tick handler, with null arguments, when no login name
            // is in the session.
            Response.Redirect("Login", false);
            
        }
        #endregion
        #endregion
        #region Functions
        #region RemoveFromXML
        /// <summary>
        /// Function to Remove User Login Nmae
        /// <param name="strLoginName">strLoginName.</param>
        /// </summary>
        protected void RemoveFromXML(string strLoginName)
        {
            // If the file is missing, nothing is removed.
            if (File.Exists(Server.MapPath("XMLData/UserValidation.xml")))
            {
                XmlDocument xmlDoc = new XmlDocument();
                // With a null resolver, the load does not fetch any external resources that the
                // XML refers to.
                xmlDoc.XmlResolver = null;
                xmlDoc.Load(Server.MapPath("XMLData/UserValidation.xml"));
                XmlNode root = xmlDoc.SelectSingleNode("//NewDataSet");
                //Select the container Node you want to modify:
                XmlNodeList chil = root.SelectNodes("UserData");
                for (int i = 0; i < chil.Count; i++)
                {
                    // The comparison is exact and case-sensitive against each UserData element's
                    // LoginName text.
                    if (chil[i].SelectSingleNode("LoginName").InnerText.Equals(strLoginName))
                    {
                        root.RemoveChild(chil[i]);
                        // The document is saved after each removal, so every match is written to
                        // disk as soon as it is removed.
                        xmlDoc.Save(Server.MapPath("XMLData/UserValidation.xml"));
                    }
                }
            }
        }
        #endregion
        #region UpdateLoginStatus
        /// <summary>
        /// Function to Update User Login Status if Failed
        /// <param name="objDAL">Instance of DAL Object.</param>
        /// <param name="strUserName">UserName.</param>
        /// <param name="strLoginType">Login Type.</param>
        /// <param name="strAuditTrail">Audit Trail.</param>
        /// </summary>
        protected void UpdateLoginStatus(CALVIVIO_DataLayer objDAL,string strUserName,string strLoginType,string strAuditTrail)
        {
            // Any exception is swallowed, so a failed status update never interrupts the caller's
            // redirect.
            try
            {
                List<SqlParameter> parammeter = new List<SqlParameter>();
                // The login name is always taken from the session, encrypted and plain, whatever
                // strUserName the caller passes.
                parammeter.Add(objGeneralFunction.GetSqlParameter("@txtLoginName", clsCryptography.Encrypt(Session["LoginName"].ToString()), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                parammeter.Add(objGeneralFunction.GetSqlParameter("@strLoginName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                parammeter.Add(objGeneralFunction.GetSqlParameter("@txtUserName", strUserName, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                parammeter.Add(objGeneralFunction.GetSqlParameter("@LoginType", strLoginType, SqlDbType.NVarChar, 5, ParameterDirection.Input));
                parammeter.Add(objGeneralFunction.GetSqlParameter("@AuditTrail", strAuditTrail, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                // The procedure receives the login name pair, strUserName, strLoginType and
                // strAuditTrail.
                objDAL.ExecuteSP("App_Users_Update_Login_Status", parammeter.ToArray());
            }
            catch(Exception ex)
            {

            }

        }
        #endregion
        #endregion
    }
}
