/*
 * Lets an administrator view and edit one record of application-wide settings: backup paths and
 * times, login and password rules, SMTP mail, SMS serial-port values, clock-sync times and login
 * type. Page_Load applies access rights from the session, then on first load calls
 * DisplayOperation, which fills the controls from the App_ApplicationSetup_List reader and stores
 * the record key in hdnRecordId. Saving runs SaveData, which builds hidden time strings and
 * parameters for App_ApplicationSetup_Manage, and then DisplayOperation again to reload.
 * PanelDisable and PanelEnable switch the inputs between locked and editable. The two test buttons
 * write one log row per comma-separated recipient.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using System.Data.SqlClient;

namespace TalveNor.ICDAS_3_0.Administrator
{
    public partial class ApplicationSetup : System.Web.UI.Page
    {
        /// <summary>
        /// Shared helper used for the form title, for building every SqlParameter and for showing
        /// BootBox alerts.
        /// </summary>
        private GeneralFunction objGeneralFunction = new GeneralFunction();

        /// <summary>
        /// Runs before any control event handler on the same request, so an Edit, Save or drop-down
        /// handler can change what AccessRights set here.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            // Called on postbacks as well, so the version check below locks the inputs again on
            // every request until a handler unlocks them.
            AccessRights();

            // Called on every request, before the postback check.
            CALVIVIO_DataLayer DAL = new CALVIVIO_DataLayer();
            DAL.ClearSessionDB();


            // Only the first GET loads the record; on postback the controls keep their posted and
            // view-state values.
            if (!IsPostBack)
            {
                // The SMTP password is written through the input's value attribute; it is blanked
                // here and then filled by DisplayOperation.
                txtSMTPPassword.Attributes.Add("value", "");

                lblFormTitle.Text = objGeneralFunction.GetFormTitle();

                DisplayOperation();
            }
            else
            {
                // Reads the value attribute the control already has and applies it again, so the
                // password set by DisplayOperation is rendered once more after a postback.
                string txtpwd = txtSMTPPassword.Attributes["value"];
                txtSMTPPassword.Attributes.Add("value", txtpwd);
            }
          
        }

        /// <summary>
        /// Sets Edit and Save button states from the encrypted AccessRight string in session; with
        /// no such session value it returns and leaves all buttons at their markup defaults.
        /// </summary>
        protected void AccessRights()
        {
            try
            {
                // A missing AccessRight leaves every button and input as the markup defines.
                if (Session["AccessRight"] == null)
                    return;

                // The decrypted string is read by position: the character at index 3 governs
                // saving, the character at index 2 governs editing.
                string AccessRight = clsCryptography.Decrypt(Session["AccessRight"].ToString());
                // Edit is hidden unless the version branch below shows it.
                btnEdit.Visible = false;
                // A "0" at index 3 disables Save; any other character leaves Save as it is.
                if (AccessRight.Substring(3, 1) == "0")
                    btnSave.Enabled = false;

                // For version "3.0.1" the page opens locked: Edit is shown, Save is disabled and
                // all inputs are made read-only until Edit is pressed.
                if (Session["ApplicationVersion"].ToString() == "3.0.1")
                {
                    btnEdit.Visible = true;
                    btnSave.Enabled = false;
                    PanelDisable();
                    // A "0" at index 2 keeps Edit visible but not clickable, so the inputs stay
                    // locked.
                    if (AccessRight.Substring(2, 1) == "0")
                    {
                        btnEdit.Enabled = false;
                    }
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Locks every setting input and both test-send buttons; PanelEnable reverses each step.
        /// </summary>
        protected void PanelDisable()
        {
            // Text boxes become ReadOnly, so they still render and post their values but cannot be
            // typed into.
            txtBackupLocalPath.ReadOnly = true;
            txtBackupRemotePath.ReadOnly = true;
            txtCommunicationPort.ReadOnly = true;
            txtDomainInfo.ReadOnly = true;
            txtEmailSignature.Disabled = true;
            txtEmailSMTPPort.ReadOnly = true;
            txtPasswordChange.ReadOnly = true;
            txtRestoreHistoryDBPath.ReadOnly = true;
            txtSMTPAddress.ReadOnly = true;
            txtSMTPEmail.ReadOnly = true;
            txtSMTPPassword.ReadOnly = true;
            txtSMTPUserName.ReadOnly = true;
            txtTestEmail.ReadOnly = true;
            txtTestMobileNumber.ReadOnly = true;

            // Radio lists use the server-side Enabled property.
            rblReportDisplayDateTime.Enabled = false;
            rblSMTPAuthentication.Enabled = false;
            optEmailStatus.Enabled = false;
            optSMSStatus.Enabled = false;

            // Drop-downs get the HTML disabled attribute, which disables them in the browser while
            // their server-side Enabled property is unchanged.
            ddlBiometricSynchHours.Attributes.Add("disabled", "disabled");
            ddlBiometricSynchMin.Attributes.Add("disabled", "disabled");
            ddlLoginType.Attributes.Add("disabled", "disabled");
            ddlSynchHours.Attributes.Add("disabled", "disabled");
            ddlSynchMin.Attributes.Add("disabled", "disabled");

            optBackupHours.Attributes.Add("disabled", "disabled");
            optBackupMins.Attributes.Add("disabled", "disabled");
            optBaudRate.Attributes.Add("disabled", "disabled");
            optDataBits.Attributes.Add("disabled", "disabled");
            optEmailSMTPSSL.Attributes.Add("disabled", "disabled");
            optParity.Attributes.Add("disabled", "disabled");
            optStopBits.Attributes.Add("disabled", "disabled");
            optSystemAutoLogoutTime.Attributes.Add("disabled", "disabled");
            optTestEmailHours.Attributes.Add("disabled", "disabled");
            optTestEmailMins.Attributes.Add("disabled", "disabled");
            optTestSMSMins.Attributes.Add("disabled", "disabled");
            optTestSMSTime.Attributes.Add("disabled", "disabled");
            optUserLockCount.Attributes.Add("disabled", "disabled");


            // Disabling the image buttons stops the test email and SMS handlers from being raised.
            imgbtnSendEmail.Enabled = false;
            imgbtnSendSMSEmail.Enabled = false;
           
        }

        /// <summary>
        /// Unlocks the same inputs that PanelDisable locks, removing the disabled attribute from
        /// the drop-downs.
        /// </summary>
        protected void PanelEnable()
        {
            txtBackupLocalPath.ReadOnly = false;
            txtBackupRemotePath.ReadOnly = false;
            txtCommunicationPort.ReadOnly = false;
            txtDomainInfo.ReadOnly = false;
            txtEmailSignature.Disabled = false;
            txtEmailSMTPPort.ReadOnly = false;
            txtPasswordChange.ReadOnly = false;
            txtRestoreHistoryDBPath.ReadOnly = false;
            txtSMTPAddress.ReadOnly = false;
            txtSMTPEmail.ReadOnly = false;
            txtSMTPPassword.ReadOnly = false;
            txtSMTPUserName.ReadOnly = false;
            txtTestEmail.ReadOnly = false;
            txtTestMobileNumber.ReadOnly = false;

            rblReportDisplayDateTime.Enabled = true;
            rblSMTPAuthentication.Enabled = true;

            // Removing an attribute that is absent has no effect, so this is harmless when the
            // panel was never locked.
            ddlBiometricSynchHours.Attributes.Remove("disabled");
            ddlBiometricSynchMin.Attributes.Remove("disabled");
            ddlLoginType.Attributes.Remove("disabled");
            ddlSynchHours.Attributes.Remove("disabled");
            ddlSynchMin.Attributes.Remove("disabled");
       
            // Only the two status lists are re-enabled here; PnlEmail and PnlSMS keep the Enabled
            // state set by DisplayOperation or the status handlers.
            optEmailStatus.Enabled = true;
            optSMSStatus.Enabled = true;

            optBackupHours.Attributes.Remove("disabled");
            optBackupMins.Attributes.Remove("disabled");
            optBaudRate.Attributes.Remove("disabled");
            optDataBits.Attributes.Remove("disabled");
            optEmailSMTPSSL.Attributes.Remove("disabled");
            optParity.Attributes.Remove("disabled");
            optStopBits.Attributes.Remove("disabled");
            optSystemAutoLogoutTime.Attributes.Remove("disabled");
            optTestEmailHours.Attributes.Remove("disabled");
            optTestEmailMins.Attributes.Remove("disabled");
            optTestSMSMins.Attributes.Remove("disabled");
            optTestSMSTime.Attributes.Remove("disabled");
            optUserLockCount.Attributes.Remove("disabled");


            imgbtnSendEmail.Enabled = true;
            imgbtnSendSMSEmail.Enabled = true;
            
        }

        /// <summary>
        /// Collects every setting into parameters for App_ApplicationSetup_Manage and shows the
        /// procedure's message; any exception is shown as an alert instead of being thrown.
        /// </summary>
        private void SaveData()
        {
            try
            {

                // An empty key is sent as "0".
                if (hdnRecordId.Value == string.Empty)
                    hdnRecordId.Value = "0";

                List<SqlParameter> oparam = new List<SqlParameter>();

                // Each time value is stored as today's year, two-digit month and day plus the
                // chosen hour and minute values; with hours "09" and minutes "30" the string ends
                // in " 09:30".
                hdnBackupTime.Value = System.DateTime.Now.Year.ToString() + "/" + System.DateTime.Now.Month.ToString("00") + "/" + System.DateTime.Now.Day.ToString() + " " + optBackupHours.SelectedItem.Value + ":" + optBackupMins.SelectedItem.Value;
                hdnTestEmailTime.Value = System.DateTime.Now.Year.ToString() + "/" + System.DateTime.Now.Month.ToString("00") + "/" + System.DateTime.Now.Day.ToString() + " " + optTestEmailHours.SelectedItem.Value + ":" + optTestEmailMins.SelectedItem.Value;
                hdnTestSMSTime.Value = System.DateTime.Now.Year.ToString() + "/" + System.DateTime.Now.Month.ToString("00") + "/" + System.DateTime.Now.Day.ToString() + " " + optTestSMSTime.SelectedItem.Value + ":" + optTestSMSMins.SelectedItem.Value;
                // Both MKT times are always saved at hour 0 and minute 0 of the current day.
                hdnMKTTime.Value = System.DateTime.Now.Year.ToString() + "/" + System.DateTime.Now.Month.ToString("00") + "/" + System.DateTime.Now.Day.ToString() + " " + 0 + ":" + 0;
                hdnMovingMKTTime.Value = System.DateTime.Now.Year.ToString() + "/" + System.DateTime.Now.Month.ToString("00") + "/" + System.DateTime.Now.Day.ToString() + " " + 0 + ":" + 0;
                hdnSynchRTCTime.Value = System.DateTime.Now.Year.ToString() + "/" + System.DateTime.Now.Month.ToString("00") + "/" + System.DateTime.Now.Day.ToString() + " " + ddlSynchHours.SelectedItem.Value + ":" + ddlSynchMin.SelectedItem.Value;
                hdnBioSynchRTCTime.Value = System.DateTime.Now.Year.ToString() + "/" + System.DateTime.Now.Month.ToString("00") + "/" + System.DateTime.Now.Day.ToString() + " " + ddlBiometricSynchHours.SelectedItem.Value + ":" + ddlBiometricSynchMin.SelectedItem.Value;


                // Trailing backslashes are removed and exactly one is added back to a non-empty
                // path: "D:\Backup\\" becomes "D:\Backup\", while an empty path stays empty.
                txtBackupLocalPath.Text = txtBackupLocalPath.Text.TrimEnd(new char[] { '\\' });
                txtBackupRemotePath.Text = txtBackupRemotePath.Text.TrimEnd(new char[] { '\\' });
                txtRestoreHistoryDBPath.Text = txtRestoreHistoryDBPath.Text.TrimEnd(new char[] { '\\' });

                // The later Trim calls remove only whitespace, so the single trailing backslash
                // added here reaches the parameter.
                if (txtBackupLocalPath.Text != "")
                    txtBackupLocalPath.Text = txtBackupLocalPath.Text + "\\";

                if (txtBackupRemotePath.Text != "")
                    txtBackupRemotePath.Text = txtBackupRemotePath.Text + "\\";

                if (txtRestoreHistoryDBPath.Text != "")
                    txtRestoreHistoryDBPath.Text = txtRestoreHistoryDBPath.Text + "\\";


                // The key from hdnRecordId, either "0" or the id loaded by DisplayOperation,
                // identifies the record to the procedure.
                oparam.Add(objGeneralFunction.GetSqlParameter("@hdnRecordKeyId", hdnRecordId.Value, SqlDbType.BigInt, 0, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                // Numeric settings are passed as the raw control text with a numeric SqlDbType;
                // the helper and the database convert them.
                oparam.Add(objGeneralFunction.GetSqlParameter("@PasswordFrequency", txtPasswordChange.Text.Trim().ToString(), SqlDbType.SmallInt, 0, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@BackupLocalPath", txtBackupLocalPath.Text.Trim().ToString(), SqlDbType.NVarChar, 500, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@BackupRemotePath", txtBackupRemotePath.Text.Trim().ToString(), SqlDbType.NVarChar, 500, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@HistoryRestoreDBPath", txtRestoreHistoryDBPath.Text.Trim().ToString(), SqlDbType.NVarChar, 500, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@BackupTime", hdnBackupTime.Value, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@ReportDisplayDateTime", rblReportDisplayDateTime.Text.Trim().ToString(), SqlDbType.NVarChar, 5, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@AutoLogOutTime", optSystemAutoLogoutTime.Text.Trim().ToString(), SqlDbType.SmallInt, 0, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@LoginAttempt", optUserLockCount.Text.Trim().ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@EmailSystem", optEmailStatus.Text.Trim().ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@SMTPAuthentication", rblSMTPAuthentication.Text.Trim().ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@SMTPEmail", txtSMTPEmail.Text.Trim().ToString(), SqlDbType.NVarChar, 250, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@SMTPAddress", txtSMTPAddress.Text.Trim().ToString(), SqlDbType.NVarChar, 250, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@SMTPUserName", txtSMTPUserName.Text.Trim().ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                // Only the encrypted form of the SMTP password is sent; DisplayOperation decrypts
                // it again when loading.
                oparam.Add(objGeneralFunction.GetSqlParameter("@SMTPPassword", clsCryptography.Encrypt(txtSMTPPassword.Text.Trim().ToString()), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@SMTPEmailPort", txtEmailSMTPPort.Text.Trim().ToString(), SqlDbType.SmallInt, 0, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@SMTPEmailSSL", optEmailSMTPSSL.Text.Trim().ToString(), SqlDbType.SmallInt, 0, ParameterDirection.Input));
                // txtEmailSignature is an HtmlTextArea, so its text comes from Value rather than
                // Text.
                oparam.Add(objGeneralFunction.GetSqlParameter("@EmailSignature", txtEmailSignature.Value.Trim().ToString().Trim().ToString(), SqlDbType.NVarChar, 500, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@SMSOption", optSMSStatus.Text.Trim().ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@CommunicationPort", txtCommunicationPort.Text.Trim().ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@Parity", optParity.Text.Trim().ToString(), SqlDbType.NVarChar, 5, ParameterDirection.Input));
                // Baud rate uses the selected item's display text, while the other lists use Text,
                // which for a ListControl returns the selected value.
                oparam.Add(objGeneralFunction.GetSqlParameter("@BaudRate", optBaudRate.SelectedItem.Text.Trim().ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@DataBits", optDataBits.Text.Trim().ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@StopBits", optStopBits.Text.Trim().ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@TestEmailTime", hdnTestEmailTime.Value, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@TestEmailAddress", txtTestEmail.Text.Trim().ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@TestSMSTime", hdnTestSMSTime.Value, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@TestSMSMobileNo", txtTestMobileNumber.Text.Trim().ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                 // The SMS system flag comes from a hidden field that this class never sets.
                 oparam.Add(objGeneralFunction.GetSqlParameter("@SMSSystem", hdnSMSSystem.Value.ToString(), SqlDbType.TinyInt, 0, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@MovingMKTTime", hdnMovingMKTTime.Value, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@LoginName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 20, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@LoginType", ddlLoginType.SelectedValue, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                // Domain information is sent only when a login type other than the first item is
                // chosen; for the first item an empty string is stored.
                if (ddlLoginType.SelectedIndex != 0)
                {
                    oparam.Add(objGeneralFunction.GetSqlParameter("@DomainInformation", txtDomainInfo.Text, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                }
                else
                {
                    oparam.Add(objGeneralFunction.GetSqlParameter("@DomainInformation", string.Empty, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                }
                oparam.Add(objGeneralFunction.GetSqlParameter("@SynchRTCTime", hdnSynchRTCTime.Value, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                oparam.Add(objGeneralFunction.GetSqlParameter("@BioSynchRTCTime", hdnBioSynchRTCTime.Value, SqlDbType.NVarChar, 100, ParameterDirection.Input));


                // Output parameters for the procedure's message and the new or updated id.
                oparam.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 255, ParameterDirection.Output));
                oparam.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));

                CALVIVIO_DataLayer DAL = new CALVIVIO_DataLayer();

                string strMessage = string.Empty;
                long intRecordAffected = 0;

                // The procedure's message comes back through strMessage and the row count through
                // intRecordAffected.
                DAL.ExecuteSP("App_ApplicationSetup_Manage", oparam.ToArray(), out strMessage, out intRecordAffected);

                objGeneralFunction.BootBoxAlert(strMessage, this.Page);

                // The fixed success alert is queued after the procedure's own message, whatever
                // that message says.
                objGeneralFunction.BootBoxAlert("RECORDS ADDED / UPDATED SUCCESSFULLY", this.Page);

                
            }
            catch (Exception ex)
            {
                // Any exception raised while building parameters or executing the procedure is
                // reported through its message text.
                objGeneralFunction.BootBoxAlert(ex.Message, this.Page);
            }
        }

        /// <summary>
        /// Unlocks the inputs for editing, and enables Save only when index 3 of the decrypted
        /// access string is "1".
        /// </summary>
        protected void btnEdit_Click(object sender, EventArgs e)
        {
            string AccessRight = clsCryptography.Decrypt(Session["AccessRight"].ToString());
            PanelEnable();
            // Any other character leaves Save in the state AccessRights set earlier in this
            // request.
            if (AccessRight.Substring(3, 1) == "1")
            {
                btnSave.Enabled = true;
            }
        }

        /// <summary>
        /// Saves and then reloads the settings, unless the route's Access value denies it.
        /// </summary>
        protected void btnSave_Click(object sender, EventArgs e)
        {
            // The check uses the Access route value rather than the session's AccessRight string;
            // a "0" at index 3 blocks the save.
            if ((this.Page.RouteData.Values["Access"].ToString()).Substring(3, 1) == "0")
            {
                objGeneralFunction.BootBoxAlert("ACCESS DENINED", this.Page);
            }
            else
            {
                // DisplayOperation runs after the save, so the controls show what the database now
                // holds and hdnRecordId holds the stored id.
                SaveData();
                DisplayOperation();

                // DisplayOperation writes the decrypted password into the value attribute; it is
                // read back and applied again here.
                string txtpwd = txtSMTPPassword.Attributes["value"];
                txtSMTPPassword.Attributes.Add("value", txtpwd);
            }
            
        }

        

        /// <summary>
        /// Loads the settings from App_ApplicationSetup_List into the controls; when there are
        /// several rows each one overwrites the controls, so the values of the last row remain.
        /// </summary>
        private void DisplayOperation()
        {

            // Blanked first so the attribute holds no earlier value when the reader has no rows.
            txtSMTPPassword.Attributes.Add("value", "");

            List<SqlParameter> oparam = new List<SqlParameter>();

            oparam.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", hdnRecordId.Value, SqlDbType.BigInt, 0, ParameterDirection.Input));
            CALVIVIO_DataLayer DAL = new CALVIVIO_DataLayer();

            // The reader is closed at the end of this method once every row has been read.
            SqlDataReader dr = DAL.GetDataReader("App_ApplicationSetup_List", oparam.ToArray());

            // With no rows, the controls keep their current values and only an alert is shown.
            if (dr.HasRows)
            {
                while (dr.Read())
                {

                    // Storing the key here makes the next SaveData call send this id rather than
                    // "0".
                    hdnRecordId.Value = dr["ApplicationSetupId"].ToString();

                    txtBackupLocalPath.Text = dr["BackupLocalPath"].ToString();
                    txtBackupRemotePath.Text = dr["BackupRemotePath"].ToString();
                    txtRestoreHistoryDBPath.Text = dr["HistoryRestoreDBPath"].ToString();

                    // An empty time selects "0" in both lists; otherwise the stored value is
                    // parsed and split into hour and minute.
                    if (dr["Backuptime"].ToString() == string.Empty)
                    {
                        optBackupHours.SelectedValue = "0";
                        optBackupMins.SelectedValue = "0";
                    }
                    else
                    {
                        // "HH:mm tt" yields, say, "09:30 AM"; splitting on ':' gives "09" and "30
                        // AM", and splitting the second part on a space leaves "30". The hour is
                        // two-digit and 24-hour, so the list items must use matching values.
                        string BackupTime = Convert.ToDateTime(dr["Backuptime"]).ToString("HH:mm tt");

                        string BackupHours = BackupTime.Split(new char[] { ':' })[0].ToString();
                        string BackupMins = BackupTime.Split(new char[] { ':' })[1].ToString();
                        BackupMins = BackupMins.Split(new char[] { ' ' })[0].ToString();

                        optBackupHours.SelectedValue = BackupHours;
                        optBackupMins.SelectedValue = BackupMins;
                    }

                    if (dr["SynchRTCTime"].ToString() == string.Empty)
                    {
                        ddlSynchHours.SelectedValue = "0";
                        ddlSynchMin.SelectedValue = "0";
                    }
                    else
                    {
                        string SynchRTCTime = Convert.ToDateTime(dr["SynchRTCTime"]).ToString("HH:mm tt");

                        string SynchRTCHours = SynchRTCTime.Split(new char[] { ':' })[0].ToString();
                        string SynchRTCMins = SynchRTCTime.Split(new char[] { ':' })[1].ToString();
                        SynchRTCMins = SynchRTCMins.Split(new char[] { ' ' })[0].ToString();

                        ddlSynchHours.SelectedValue = SynchRTCHours;
                        ddlSynchMin.SelectedValue = SynchRTCMins;
                    }

                    if (dr["BioSynchRTCTime"].ToString() == string.Empty)
                    {
                        ddlBiometricSynchHours.SelectedValue = "0";
                        ddlBiometricSynchMin.SelectedValue = "0";
                    }
                    else
                    {
                        string BioSynchRTCTime = Convert.ToDateTime(dr["BioSynchRTCTime"]).ToString("HH:mm tt");

                        string BioSynchRTCHours = BioSynchRTCTime.Split(new char[] { ':' })[0].ToString();
                        string BioSynchRTCMins = BioSynchRTCTime.Split(new char[] { ':' })[1].ToString();
                        BioSynchRTCMins = BioSynchRTCMins.Split(new char[] { ' ' })[0].ToString();

                        ddlBiometricSynchHours.SelectedValue = BioSynchRTCHours;
                        ddlBiometricSynchMin.SelectedValue = BioSynchRTCMins;
                    }
                    if (dr["ReportDisplayDateTime"].ToString() == string.Empty)
                    {
                        rblReportDisplayDateTime.SelectedIndex = 0;
                    }
                    else
                    {
                        // The stored number is used directly as the list index: "1" selects the
                        // second item.
                        rblReportDisplayDateTime.SelectedIndex = (int)Convert.ToInt16(dr["ReportDisplayDateTime"].ToString());
                    }

                    txtPasswordChange.Text = dr["PasswordFrequency"].ToString();

                    // An empty value leaves the current selection; the same holds for the login
                    // attempt count below.
                    if (dr["AutoLogOutTime"].ToString() != "")
                    {
                        optSystemAutoLogoutTime.SelectedValue = dr["AutoLogOutTime"].ToString();
                    }

                    if (dr["LoginAttempt"].ToString() != "")
                    {
                        optUserLockCount.SelectedValue = dr["LoginAttempt"].ToString();
                    }

                    if (dr["SMTPAuthentication"].ToString() == string.Empty)
                    {
                        rblSMTPAuthentication.SelectedIndex = 0;
                    }
                    else
                    {
                        rblSMTPAuthentication.SelectedIndex = (int)Convert.ToInt16(dr["SMTPAuthentication"].ToString());
                    }

                    if (dr["SMTPEmailSSL"].ToString() == string.Empty)
                    {
                        optEmailSMTPSSL.SelectedIndex = 0;
                    }
                    else
                    {
                        optEmailSMTPSSL.SelectedIndex = (int)Convert.ToInt16(dr["SMTPEmailSSL"].ToString());
                    }


                    // Only "0" enables the email panel and makes the signature editable; any other
                    // value, including an empty one, disables the panel, selects "1" and adds a
                    // readonly attribute.
                    if (dr["EmailSystem"].ToString() == "0")
                    {
                        PnlEmail.Enabled = true;
                        optEmailStatus.SelectedValue = "0";
                        txtEmailSignature.Attributes.Remove("Readonly");
                    }
                    else
                    {
                        PnlEmail.Enabled = false;
                        optEmailStatus.SelectedValue = "1";
                        txtEmailSignature.Attributes.Add("readonly", "");
                    }

                    // The SMS panel follows the same rule: "0" enables it, any other value
                    // disables it and selects "1".
                    if (dr["SMSOption"].ToString() == "0")
                    {
                        PnlSMS.Enabled = true;
                        optSMSStatus.SelectedValue = "0";                       

                    }
                    else
                    {
                        PnlSMS.Enabled = false;
                        optSMSStatus.SelectedValue = "1";

                    }
                    
                    txtSMTPEmail.Text  = dr["SMTPEmail"].ToString() ;
                    txtSMTPAddress.Text = dr["SMTPAddress"].ToString() ;
                    txtSMTPUserName.Text = dr["SMTPUserName"].ToString();
                    
                    // The password is decrypted and placed in both the value attribute and Text so
                    // the input shows it.
                    string pwd = clsCryptography.Decrypt(dr["SMTPPassword"].ToString());
                    txtSMTPPassword.Attributes.Add("value", pwd);
               
                    txtSMTPPassword.Text = pwd;
                   
                    txtEmailSMTPPort.Text = dr["SMTPEmailPort"].ToString()  ;
                    txtEmailSignature.Value = dr["EmailSignature"].ToString();
                    txtTestEmail.Text = dr["TestEmailAddress"].ToString();
                    // With no stored test email time, the two lists keep their current selection
                    // instead of being set to "0".
                    if (dr["TestEmailtime"].ToString() != "")
                    {
                        string TestEmailTime = Convert.ToDateTime(dr["TestEmailtime"]).ToString("HH:mm tt");

                        string TestEmailHours = TestEmailTime.Split(new char[] { ':' })[0].ToString();
                        string TestEmailMins = TestEmailTime.Split(new char[] { ':' })[1].ToString();
                        TestEmailMins = TestEmailMins.Split(new char[] { ' ' })[0].ToString();

                        optTestEmailHours.SelectedValue = TestEmailHours;
                        optTestEmailMins.SelectedValue = TestEmailMins;
                    }

                    txtCommunicationPort.Text = dr["CommunicationPort"].ToString() ;
                    if (dr["Parity"].ToString() != "")
                    {
                        optParity.SelectedValue = dr["Parity"].ToString() ;
                    }
                    if (dr["BaudRate"].ToString() != "")
                    {
                        optBaudRate.SelectedValue = dr["BaudRate"].ToString() ;
                    }
                    if (dr["DataBits"].ToString() != "")
                    {
                        optDataBits.SelectedValue = dr["DataBits"].ToString() ;
                    }
                    if (dr["StopBits"].ToString() != "")
                    {
                        optStopBits.SelectedValue = dr["StopBits"].ToString() ;
                    }
                    
                    if (dr["TestSMSMobileNo"].ToString() != "")
                    {
                        txtTestMobileNumber.Text = dr["TestSMSMobileNo"].ToString();
                    }
                    if (dr["TestSMSTime"].ToString() != "")
                    {
                        // The test SMS time is parsed in the same way as the backup time, but an
                        // empty value leaves the lists untouched.
                        string TestSMSTime = Convert.ToDateTime(dr["TestSMStime"]).ToString("HH:mm tt");

                        string TestSMSHours = TestSMSTime.Split(new char[] { ':' })[0].ToString();
                        string TestSMSMins = TestSMSTime.Split(new char[] { ':' })[1].ToString();
                        TestSMSMins = TestSMSMins.Split(new char[] { ' ' })[0].ToString();

                        optTestSMSTime.SelectedValue = TestSMSHours;
                        optTestSMSMins.SelectedValue = TestSMSMins;
                    }

                    // An empty login type selects "0"; otherwise the stored value must match one
                    // of the list's item values.
                    if (dr["LoginType"].ToString() == string.Empty)
                    {
                        ddlLoginType.SelectedValue = "0";
                    }
                    else
                    {
                        ddlLoginType.SelectedValue = dr["LoginType"].ToString();
                    }

                    if (dr["DomainInformation"].ToString() != string.Empty)
                    {
                        txtDomainInfo.Text = dr["DomainInformation"].ToString();
                    }

                    // The domain panel is shown only when the selected login type is not the first
                    // item, matching the rule SaveData uses for domain information.
                    if (ddlLoginType.SelectedIndex == 0)
                    {
                        pnlDomainInfo.Visible = false;
                    }
                    else
                    {
                        pnlDomainInfo.Visible = true;
                    }

                }

            }
            else
            {
                objGeneralFunction.BootBoxAlert("NO RECORDS TO BE DISPLAYED", this.Page);
            }

            // The reader is closed after the last row; DAL is then released.
            dr.Close();
            DAL = null;
        }

        /// <summary>
        /// Unlocks all inputs, then enables the SMS panel only when "0" is selected.
        /// </summary>
        protected void optSMSStatus_SelectedIndexChanged(object sender, EventArgs e)
        {
            PanelEnable();
            if (optSMSStatus.SelectedValue == "0")
            {
                PnlSMS.Enabled = true;

            }
            else
            {
                PnlSMS.Enabled = false;

            }
        }

        /// <summary>
        /// Same rule as for loading: "0" enables the email panel and the signature, any other value
        /// disables them; the other inputs are not unlocked here.
        /// </summary>
        protected void optEmailStatus_SelectedIndexChanged(object sender, EventArgs e)
        { 
            if (optEmailStatus.SelectedValue == "0")
            {
                PnlEmail.Enabled = true;
                txtEmailSignature.Attributes.Remove("Readonly");
            }
            else
            {
                PnlEmail.Enabled = false;
                txtEmailSignature.Attributes.Add("readonly", "");
            }
        }

        /// <summary>
        /// Writes one test email row per comma-separated address in txtTestEmail by calling
        /// EmailLog_ManageTestMail; an empty box only shows a prompt.
        /// </summary>
        protected void imgbtnSendEmail_Click(object sender, ImageClickEventArgs e)
        {
            if (txtTestEmail.Text == string.Empty)
            {
                objGeneralFunction.BootBoxAlert("PLEASE ENTER TEST EMAIL ID", this.Page);
            }
            else
            {
                CALVIVIO_DataLayer DAL = new CALVIVIO_DataLayer();
                try
                {

                    string[] arrxTestEmailId = txtTestEmail.Text.Split(new char[] { ',' });
                    for (int i = 0; i < arrxTestEmailId.Length; i++)
                    {
                        List<SqlParameter> oparam = new List<SqlParameter>();
                        // Equipment id 0 and status 0 are sent for every test row; the time is
                        // formatted like "yyyy-MMM-dd HH:mm:ss".
                        oparam.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", 0, SqlDbType.BigInt, 0, ParameterDirection.Input));
                        oparam.Add(objGeneralFunction.GetSqlParameter("@EmailDateTime", System.DateTime.Now.ToString("yyyy-MMM-dd HH:mm:ss"), SqlDbType.NVarChar, 25, ParameterDirection.Input));
                        oparam.Add(objGeneralFunction.GetSqlParameter("@EmailFromAddress", txtSMTPEmail.Text, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        oparam.Add(objGeneralFunction.GetSqlParameter("@EmailToAddress", arrxTestEmailId[i].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        oparam.Add(objGeneralFunction.GetSqlParameter("@EmailMessage", "Test message from ICDAS 3.0 " + Environment.NewLine + Session["CompanyName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        oparam.Add(objGeneralFunction.GetSqlParameter("@EmailStatus", 0, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                        oparam.Add(objGeneralFunction.GetSqlParameter("@EmailSubject", "Test mail generated by " + (string)Session["LoginName"], SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        oparam.Add(objGeneralFunction.GetSqlParameter("@LoginName", Session["LoginName"], SqlDbType.NVarChar, 100, ParameterDirection.Input));

                        DAL.ExecuteSP("EmailLog_ManageTestMail", oparam.ToArray());
                    }

                    // The alert and the clearing of the box happen only once all addresses are
                    // written; any exception ends the loop with no alert and leaves the box as
                    // entered.
                    objGeneralFunction.BootBoxAlert("TEST MAIL SENT SUCCESSFULLY", this.Page);

                    txtTestEmail.Text = "";

                }
                catch
                {
                   
                }
                finally
                {
                    DAL = null;
                }
            }
        }

        /// <summary>
        /// Writes one test SMS row per comma-separated number in txtTestMobileNumber by calling
        /// SMSLog_ManageTestSMS; an empty box only shows a prompt.
        /// </summary>
        protected void imgbtnSendSMSEmail_Click(object sender, ImageClickEventArgs e)
        {
            if (txtTestMobileNumber.Text == string.Empty)
            {
                objGeneralFunction.BootBoxAlert("PLEASE ENTER MOBILE NUMBER", this.Page);
            }
            else
            {
                CALVIVIO_DataLayer DAL = new CALVIVIO_DataLayer();
                try
                {

                    // Numbers are passed as split, including any spaces around them, and one
                    // procedure call is made per entry.
                    string[] arrxTestMobileNumber = txtTestMobileNumber.Text.Split(new char[] { ',' });
                    for (int i = 0; i < arrxTestMobileNumber.Length; i++)
                    {
                        List<SqlParameter> oparam = new List<SqlParameter>();
                        oparam.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", 0, SqlDbType.BigInt, 0, ParameterDirection.Input));
                        oparam.Add(objGeneralFunction.GetSqlParameter("@SMSDateTime", System.DateTime.Now.ToString("yyyy-MMM-dd HH:mm:ss"), SqlDbType.NVarChar, 25, ParameterDirection.Input));
                        oparam.Add(objGeneralFunction.GetSqlParameter("@MobileUserName", (string)Session["LoginName"], SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        oparam.Add(objGeneralFunction.GetSqlParameter("@MobileNo", arrxTestMobileNumber[i].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        oparam.Add(objGeneralFunction.GetSqlParameter("@SMSMessage", "Test message from ICDAS 3.0 " + Environment.NewLine + Session["CompanyName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        oparam.Add(objGeneralFunction.GetSqlParameter("@SMSStatus", 0, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                        oparam.Add(objGeneralFunction.GetSqlParameter("@LoginName", Session["LoginName"], SqlDbType.NVarChar, 100, ParameterDirection.Input));

                        string strMessage = string.Empty;
                        long intRowsAffected = 0;

                        // The returned message and row count are read but not used; a failure on
                        // any number ends the loop silently.
                        DAL.ExecuteSP("SMSLog_ManageTestSMS", oparam.ToArray(), out strMessage, out intRowsAffected);

                        
                    }

                    objGeneralFunction.BootBoxAlert("TEST SMS SENT SUCCESSFULLY", this.Page);

                    txtTestMobileNumber.Text = "";

                }
                catch
                {

                }
                finally
                {
                    DAL = null;
                }
            }
        }

        /// <summary>
        /// Changing the login type unlocks the inputs, enables Save when index 3 of the access
        /// string is "1", and shows or hides the domain panel.
        /// </summary>
        protected void ddlLoginType_SelectedIndexChanged(object sender, EventArgs e)
        {
            string AccessRight = clsCryptography.Decrypt(Session["AccessRight"].ToString());
            PanelEnable();
            if (AccessRight.Substring(3, 1) == "1")
            {
                btnSave.Enabled = true;
            }
            // The first item hides the domain field; SaveData then stores an empty domain whatever
            // the field holds.
            if (ddlLoginType.SelectedIndex == 0)
            {
                pnlDomainInfo.Visible = false;
            }
            else
            {
                pnlDomainInfo.Visible = true;
            }
        }
    }
}
