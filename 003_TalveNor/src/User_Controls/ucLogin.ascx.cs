/*
 * Renders and processes a login form in two postbacks. The button click only keeps the typed
 * password, shows a loading image and starts tmrLogin, and the timer's tick then runs the whole
 * check against the database. The tick checks the SQL connection and any still-active session,
 * then loads the user row and rejects locked or inactive accounts. It then hands users other than
 * "admin" and "Guest" to LoginValidation when the setup row's LoginType is "1", or else compares
 * the encrypted password and, on success, fills Session with user, company, business unit and
 * branch values before redirecting to Main. Failed password checks write an audit record through
 * UpdateLoginStatus, and every failure shows a message in dvMessage.
 */
namespace TalveNor.User_Controls
{
    #region NameSpaces
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.IO;
    using System.Linq;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Xml;
    #endregion
    public partial class ucLogin : System.Web.UI.UserControl
    {
        #region Public Variables 
        /// <summary>
        /// Page_Load compares these three flags with exactly "N": only that value hides the
        /// matching div, so "n", "No" or an empty string leave it visible.
        /// </summary>
        public string strDisplayRemembermer = "Y";                  // Variable for enabling or disabling RememberMe Information
        public string strDisplayForgotPassword = "N";               // Variable for enabling or disabling Forgot Password Information
        public string strDisplayRegistration = "N";                 // Variable for enabling or disabling New Registration Information
        #endregion
        #region Page Level Variables
        /// <summary>
        /// Helper instance used to build every SqlParameter in this control and to read the version
        /// mode; one is created per control instance.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();
        #endregion
        #region Page Events
        #region Page Load
        // Procedure to load every page
        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                if (strDisplayRemembermer == "N") divRememberMe.Visible = false;
                if (strDisplayForgotPassword == "N") divForgotPassword.Visible = false;
                if (strDisplayRegistration == "N") divRegistration.Visible = false;
                // ICDAS_VER() returning 0 shows the plain version text; any other value adds
                // "Light".
                if (objGeneralFunction.ICDAS_VER() == 0)
                {
                    lblVersion.Text = "Version : 3.0";
                }
                else
                {
                    lblVersion.Text = "Version : 3.0 Light";
                }
                // A non-empty Session["LoginValidationError"] is shown only on the first load, not
                // on postbacks. If the key exists but holds an empty string, dvMessage keeps the
                // visibility its markup gives it; only a missing key hides it explicitly.
                if (!IsPostBack)
                {
                    if (Session["LoginValidationError"] != null)
                    {
                        if (Session["LoginValidationError"].ToString() != string.Empty)
                        {
                            lblMessage.Text = Session["LoginValidationError"].ToString();
                            dvMessage.Visible = true;
                        }
                    }
                    else dvMessage.Visible = false;
                    txtLoginName.Focus();
                }
            }
            catch
            {

            }
        }
        #endregion
        #endregion
        #region Control Events
        // Procedure To Handle Login Button Press Event Occurs while pressing LOGIN button
        protected void btnLogin_Click(object sender, EventArgs e)
        {
            // Copying the text into the value attribute makes the box render it back after the
            // postback; the failure paths in tmrLogin_Tick remove this attribute so the box comes
            // back empty.
            txtPassword.Attributes.Add("value", txtPassword.Text);
            dvMessage.Visible = false;
            divImage.Visible = true;
            // The actual login runs in tmrLogin_Tick on the timer's postback, after this response
            // has shown the loading image.
            tmrLogin.Enabled = true;
        }

        // Procedure To Create LoginName,Password and DomainInformation into XML File
        protected void CreateXMLEntry(string strLoginName,string strPassword,string strDomainInformation)
        {
            // Any exception in this method is swallowed; tmrLogin_Tick redirects to
            // LoginValidation whether or not the entry was written.
            try
            {
                // Each call appends one UserData entry with LoginStatus "PENDING" to this file;
                // this method only appends, so repeated logins under the same name add repeated
                // entries.
                string strPath = Server.MapPath("~/XMLData/UserValidation.xml");
                DataSet DS = new DataSet();
                DS.Tables.Add();
                DS.Tables[0].Columns.Add("LoginName");
                DS.Tables[0].Columns.Add("LoginPassword");
                DS.Tables[0].Columns.Add("DomainName");
                DS.Tables[0].Columns.Add("LoginStatus");
                // When the file is missing, writing the empty four-column table creates it with a
                // root element, which the append at the end of the method needs as
                // DocumentElement.
                if (!File.Exists(strPath))
                {
                    if (!Directory.Exists(Server.MapPath("~/XMLData"))) Directory.CreateDirectory(Server.MapPath("~/XMLData"));
                    DS.Tables[0].WriteXml(strPath);
                }
                XmlDocument xDocument = new XmlDocument();
                xDocument.Load(strPath);
                XmlElement xParent = xDocument.CreateElement("UserData");
                XmlElement LoginName = xDocument.CreateElement("LoginName");
                LoginName.InnerText = strLoginName;
                XmlElement Password = xDocument.CreateElement("LoginPassword");
                Password.InnerText = strPassword;
                XmlElement DomainName = xDocument.CreateElement("DomainName");
                DomainName.InnerText = strDomainInformation;
                XmlElement LoginStatus = xDocument.CreateElement("LoginStatus");
                LoginStatus.InnerText = "PENDING";
                xParent.AppendChild(LoginName);
                xParent.AppendChild(Password);
                xParent.AppendChild(DomainName);
                xParent.AppendChild(LoginStatus);
                xDocument.DocumentElement.AppendChild(xParent);
                xDocument.Save(strPath);
            }
            catch
            {

            }
        }
        // Updates Login Status Into Login_Audit Table for Tracing Purpose
        protected void UpdateLoginStatus(CALVIVIO_DataLayer objDAL, string strUserName, string strLoginType,string strAuditTrail)
        {
            // Errors are swallowed, so an audit failure does not stop the login flow that called
            // it. The login name is read from txtLoginName rather than from the parameters and is
            // sent both encrypted and plain; the callers pass "IVL", "LA" or "VL" as strLoginType,
            // within the 5-character parameter size.
            try
            {
                List<SqlParameter> prm = new List<SqlParameter>();
                prm.Add(objGeneralFunction.GetSqlParameter("@txtLoginName", clsCryptography.Encrypt(txtLoginName.Text), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                prm.Add(objGeneralFunction.GetSqlParameter("@strLoginName", txtLoginName.Text, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                prm.Add(objGeneralFunction.GetSqlParameter("@txtUserName", strUserName, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                prm.Add(objGeneralFunction.GetSqlParameter("@LoginType", strLoginType, SqlDbType.NVarChar, 5, ParameterDirection.Input));
                prm.Add(objGeneralFunction.GetSqlParameter("@AuditTrail", strAuditTrail, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                objDAL.ExecuteSP("App_Users_Update_Login_Status", prm.ToArray());
            }
            catch
            {

            }
        }
        // Remember your user name and password in cookies in client browser
        protected void RememberMe()
        {
            try
            {
                // With the box checked, LoginName and Password go into the Userinfo cookie,
                // expiring 30 days from now, reusing the request's cookie when there is one.
                // Unchecked, those two values are removed from an existing cookie and it is sent
                // back; with no cookie, nothing is sent.
                if (chkRememberMe.Checked)
                {
                    if (Request.Cookies["Userinfo"] != null)
                    {
                        HttpCookie myCookie = Request.Cookies["Userinfo"];
                        // On an existing cookie the "UserName" key is removed along with
                        // "Password" before the new values are set, so a cookie that held UserName
                        // drops it in favour of LoginName.
                        myCookie.Values.Remove("UserName");
                        myCookie.Values.Remove("Password");
                        myCookie.Values["LoginName"] = txtLoginName.Text.Trim();
                        myCookie.Values["Password"] = txtPassword.Text.Trim();
                        myCookie.Expires = DateTime.Now.AddDays(30);
                        Response.Cookies.Add(myCookie);
                    }
                    else
                    {
                        HttpCookie myCookie = new HttpCookie("Userinfo");
                        myCookie.Values["LoginName"] = txtLoginName.Text.Trim();
                        myCookie.Values["Password"] = txtPassword.Text.Trim();
                        myCookie.Expires = DateTime.Now.AddDays(30);
                        Response.Cookies.Add(myCookie);
                    }
                }
                else
                {
                    if (Request.Cookies["Userinfo"] != null)
                    {
                        HttpCookie myCookie = Request.Cookies["Userinfo"];
                        myCookie.Values.Remove("LoginName");
                        myCookie.Values.Remove("Password");
                        Response.Cookies.Add(myCookie);
                    }
                }
            }
            catch
            {

            }
        }

        #endregion
        protected void tmrLogin_Tick(object sender, EventArgs e)
        {
            try
            {
                // Disabling the timer first keeps it from firing another login postback while this
                // one runs or after the page re-renders.
                tmrLogin.Enabled = false;
                DataSet DS = new DataSet();
                DataSet dsResult = new DataSet();
                CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
                // When the database cannot be reached, the user is sent to RestoreDB instead of
                // seeing a message.
                if (!objDAL.Check_SQLConnection(null))
                {
                    this.Page.Response.Redirect("RestoreDB", true);
                    return;
                }
                List<SqlParameter> lstParam = new List<SqlParameter>();
                string strMessage = string.Empty;
                long lngReturnId = 0;
                // The procedure reports through @ReturnId. A value above 0 is shown as a
                // still-active or wrongly ended session, and the login stops before any password
                // check or audit record.
                lstParam.Add(objGeneralFunction.GetSqlParameter("@LoginName", clsCryptography.Encrypt(txtLoginName.Text), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                lstParam.Add(objGeneralFunction.GetSqlParameter("@strLoginName", txtLoginName.Text, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                lstParam.Add(objGeneralFunction.GetSqlParameter("@LogType", "LogIn", SqlDbType.NVarChar, 100, ParameterDirection.Input));                          // Login Type is For LogIn
                lstParam.Add(objGeneralFunction.GetSqlParameter("@SessionTime", 10, SqlDbType.SmallInt, 0, ParameterDirection.Input));
                lstParam.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 500, ParameterDirection.Output));
                lstParam.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));       
                objDAL.ExecuteSP("App_Users_Login_Temp_List", lstParam.ToArray(), out strMessage, out lngReturnId);
                if (lngReturnId > 0)
                {
                    dvMessage.Visible = true;
                    divImage.Visible = false;
                    txtPassword.Attributes.Remove("value");
                    lblMessage.Text = "YOUR LAST SESSION WAS TERMINATED INCORRECTLY OR IS CURRENTLY ACTIVE. PLEASE TRY LOGGING IN AGAIN AFTER SOME TIME.";
                    return;
                }
                objDAL = null;
                objDAL = new CALVIVIO_DataLayer();
                List<SqlParameter> prm = new List<SqlParameter>();
                prm.Add(objGeneralFunction.GetSqlParameter("@txtLoginName", clsCryptography.Encrypt(txtLoginName.Text), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                dsResult = objDAL.GetDataSet("App_Users_Login", prm.ToArray(),"");
                // DSUSerLogin is reached through the type name, so it is static and shared by
                // every request in the application; it is overwritten on each attempt, including
                // those that fail below.
                GeneralFunction.DSUSerLogin = dsResult;
                // With no row for the encrypted login name the attempt ends here; no audit record
                // is written, since UpdateLoginStatus is not called.
                if (dsResult.Tables[0].Rows.Count == 0)
                {
                    dvMessage.Visible = true;
                    lblMessage.Text = "INVALID LOGIN NAME";
                    divImage.Visible = false;
                    txtLoginName.Focus();
                    return;
                }
                else if (dsResult.Tables[0].Rows[0]["RecordStatus"].ToString() == "2")
                {
                    dvMessage.Visible = true;
                    txtPassword.Attributes.Remove("value");
                    lblMessage.Text = "ACCOUNT LOCKED, PLEASE CONTACT ADMINISTRATOR";
                    divImage.Visible = false;
                    return;
                }
                else if (dsResult.Tables[0].Rows[0]["RecordStatus"].ToString() == "1")
                {
                    dvMessage.Visible = true;
                    txtPassword.Attributes.Remove("value");
                    lblMessage.Text = "ACCOUNT NOT ACTIVE, PLEASE CONTACT ADMINISTRATOR";
                    divImage.Visible = false;
                    return;
                }
                objDAL = new CALVIVIO_DataLayer();
                dsResult = objDAL.GetDataSet("App_ApplicationSetup_List");
                // An empty setup table skips the LoginType test and goes straight to the password
                // check.
                if (dsResult.Tables[0].Rows.Count > 0)
                {
                    // LoginType "1" hands every user except the exact names "admin" and "Guest"
                    // (case-sensitive, untrimmed) to LoginValidation. The credentials and the
                    // setup row's DomainInformation are appended to the XML file and
                    // Session["LoginName"] is set first, so the password check below is not
                    // reached for them.
                    if (dsResult.Tables[0].Rows[0]["LoginType"].ToString() == "1" && txtLoginName.Text != "admin" && txtLoginName.Text != "Guest")
                    {
                        CreateXMLEntry(txtLoginName.Text, txtPassword.Text, dsResult.Tables[0].Rows[0]["DomainInformation"].ToString());
                        Session["LoginName"] = txtLoginName.Text;
                        // Redirect with false does not end the response, so the explicit return is
                        // what stops the rest of this method.
                        this.Page.Response.Redirect("LoginValidation", false);
                        return;
                    }
                }
                // dsResult now holds the setup table, so the user row is fetched again with the
                // same encrypted login name before the password and lockout columns are read.
                List<SqlParameter> prm1 = new List<SqlParameter>();
                prm1.Add(objGeneralFunction.GetSqlParameter("@txtLoginName", clsCryptography.Encrypt(txtLoginName.Text), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                dsResult = objDAL.GetDataSet("App_Users_Login", prm1.ToArray(), "");
                // The stored LoginPassword is compared as a string with the encrypted input, so
                // the check relies on Encrypt giving the same output for the same text.
                if (dsResult.Tables[0].Rows[0]["LoginPassword"].ToString() != clsCryptography.Encrypt(txtPassword.Text))
                {
                    dvMessage.Visible = true;
                    // "admin", and any row whose UserName is Guest, always get the plain message
                    // and an "IVL" record, never the lockout messages; this branch also empties
                    // the TextBox text itself.
                    if (txtLoginName.Text.Trim() == "admin" || dsResult.Tables[0].Rows[0]["UserName"].ToString() == "Guest")
                    {
                        lblMessage.Text = "INVALID LOGIN PASSWORD";
                        txtPassword.Attributes.Remove("value");
                        txtPassword.Text = string.Empty;
                        divImage.Visible = false;
                        txtPassword.Focus();
                        UpdateLoginStatus(objDAL, dsResult.Tables[0].Rows[0]["UserName"].ToString(), "IVL", dsResult.Tables[0].Rows[0]["AuditTrail"].ToString());
                    }
                    else if ((Convert.ToInt16(dsResult.Tables[0].Rows[0]["LoginAttempt"]) == Convert.ToInt16(dsResult.Tables[0].Rows[0]["UserLockCount"]) + 2))
                    {

                        // Reached when LoginAttempt equals UserLockCount + 2; the next branch
                        // takes UserLockCount + 1. With UserLockCount 3, a stored LoginAttempt of
                        // 5 shows this warning and 4 shows the locked message with type "LA". Both
                        // values were read before UpdateLoginStatus records this failure.
                        lblMessage.Text = "INVALID LOGIN PASSWORD, LAST ATTEMPT FOR ACCOUNT GETTING LOCKED";
                        txtPassword.Attributes.Remove("value");
                        txtPassword.Focus();
                        divImage.Visible = false;
                        UpdateLoginStatus(objDAL, dsResult.Tables[0].Rows[0]["UserName"].ToString(), "IVL", dsResult.Tables[0].Rows[0]["AuditTrail"].ToString());
                    }
                    else if ((Convert.ToInt16(dsResult.Tables[0].Rows[0]["LoginAttempt"]) == Convert.ToInt16(dsResult.Tables[0].Rows[0]["UserLockCount"]) + 1))
                    {
                        lblMessage.Text = "INVALID LOGIN PASSWORD, ACCOUNT LOCKED PLEASE CONTACT ADMINISTRATOR";
                        txtPassword.Attributes.Remove("value");
                        divImage.Visible = false;
                        UpdateLoginStatus(objDAL, dsResult.Tables[0].Rows[0]["UserName"].ToString(), "LA", dsResult.Tables[0].Rows[0]["AuditTrail"].ToString());
                    }
                    else
                    {
                        // Any other attempt count gives the plain message and an "IVL" record.
                        lblMessage.Text = "INVALID LOGIN PASSWORD";
                        txtPassword.Attributes.Remove("value");
                        divImage.Visible = false;
                        txtPassword.Focus();
                        UpdateLoginStatus(objDAL, dsResult.Tables[0].Rows[0]["UserName"].ToString(), "IVL", dsResult.Tables[0].Rows[0]["AuditTrail"].ToString());
                    }
                    // Every failed-password branch returns here, so no Session values are set for
                    // it.
                    return;
                }
                // Rows with UserName "Guest" skip both password-age checks.
                if (dsResult.Tables[0].Rows[0]["UserName"].ToString() != "Guest")
                {
                    // A null LastPasswordChange sends the user to ChangePassword with only UserId,
                    // UserName, LoginName and AuditTrail in Session; the fuller set of values
                    // below is not written on this path.
                    if (dsResult.Tables[0].Rows[0]["LastPasswordChange"] == DBNull.Value)
                    {
                        Session["UserId"] = dsResult.Tables[0].Rows[0]["UserId"].ToString();
                        Session["UserName"] = dsResult.Tables[0].Rows[0]["UserName"].ToString();
                        Session["LoginName"] = txtLoginName.Text.ToString();
                        Session["AuditTrail"] = dsResult.Tables[0].Rows[0]["AuditTrail"].ToString();
                        Response.Redirect("ChangePassword", true);
                        dsResult.Dispose();
                        return;
                    }
                    else if ((DateTime.Now - Convert.ToDateTime(dsResult.Tables[0].Rows[0]["LastPasswordChange"])).TotalDays >= Convert.ToInt64(dsResult.Tables[0].Rows[0]["AppPasswordFrequency"]))
                    {
                        // Reached when the days since LastPasswordChange reach
                        // AppPasswordFrequency: with a frequency of 90, a change 90.2 days ago
                        // redirects here and one 89.9 days ago continues to Main.
                        Session["UserId"] = dsResult.Tables[0].Rows[0]["UserId"].ToString();
                        Session["UserName"] = dsResult.Tables[0].Rows[0]["UserName"].ToString();
                        Session["LoginName"] = txtLoginName.Text.ToString();
                        Session["AuditTrail"] = dsResult.Tables[0].Rows[0]["AuditTrail"].ToString();
                        dsResult.Dispose();
                        Response.Redirect("ChangePassword", true);
                        return;
                    }
                }
                // Only a fully successful login gets the "VL" audit record, written before Session
                // is filled.
                UpdateLoginStatus(objDAL, dsResult.Tables[0].Rows[0]["UserName"].ToString(), "VL", dsResult.Tables[0].Rows[0]["AuditTrail"].ToString());
                Session["UserId"] = dsResult.Tables[0].Rows[0]["UserId"].ToString();
                Session["UserName"] = dsResult.Tables[0].Rows[0]["UserName"].ToString();
                Session["LoginName"] = txtLoginName.Text.ToString();
                Session["UserGroupId"] = dsResult.Tables[0].Rows[0]["UserGroupId"].ToString();
                Session["CompanyName"] = dsResult.Tables[0].Rows[0]["CompanyName"].ToString();
                Session["CompanyId"] = dsResult.Tables[0].Rows[0]["CompanyId"].ToString();
                // Business unit and branch are stored twice, as current and Default keys, both
                // starting from the same column of the user row.
                Session["BusinessUnitName"] = dsResult.Tables[0].Rows[0]["BusinessUnitName"].ToString() ;
                Session["DefaultBusinessUnitName"] = dsResult.Tables[0].Rows[0]["BusinessUnitName"].ToString();
                Session["BusinessUnitId"] = dsResult.Tables[0].Rows[0]["BusinessUnitId"].ToString();
                Session["BranchName"] = dsResult.Tables[0].Rows[0]["BranchName"].ToString();
                Session["BranchId"] = dsResult.Tables[0].Rows[0]["BranchId"].ToString();
                Session["DefaultBranchName"] = dsResult.Tables[0].Rows[0]["BranchName"].ToString();
                Session["DefaultBranchId"] = dsResult.Tables[0].Rows[0]["BranchId"].ToString();
                Session["AccessibleCompanyId"] = dsResult.Tables[0].Rows[0]["AccessibleCompanyId"].ToString();
                Session["AuditTrail"] = dsResult.Tables[0].Rows[0]["AuditTrail"].ToString();
                Session["CompanyCode"] = dsResult.Tables[0].Rows[0]["CompanyCode"].ToString();
                Session["LoginType"] = dsResult.Tables[0].Rows[0]["LoginType"].ToString();
                // ApplicationVersion comes from a direct query on App_ApplicationSetup; when the
                // table is empty that session key is left as it was.
                DS = objDAL.GetDataSetSql("select * from App_ApplicationSetup");
                if (DS.Tables[0].Rows.Count > 0)
                {
                    Session["ApplicationVersion"] = DS.Tables[0].Rows[0]["ApplicationVersion"].ToString();
                }
                if (!File.Exists("~/CALVIVIO/" + Session["UserId"].ToString() + ".xml"))
                {
                    try
                    {
                        File.Delete(Server.MapPath("~/CALVIVIO/" + Session["UserId"].ToString() + ".xml"));
                    }
                    catch
                    {

                    }
                }
                dsResult.Dispose();
                // Redirect with false lets the method return normally, since nothing follows it.
                this.Page.Response.Redirect("Main", false);
            }
            catch (Exception Ex)
            {
                // An exception in any step above is traced and shown as one generic message, with
                // the loading image hidden and the password attribute removed.
                System.Diagnostics.Trace.TraceError(Ex.ToString());
                divImage.Visible = false;
                dvMessage.Visible = true;
                txtPassword.Attributes.Remove("value");
                lblMessage.Text = "UNABLE TO PROCESS LOGIN, PLEASE TRY AGAIN";
            }
        }
    }
}
