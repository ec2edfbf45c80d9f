/*
 * Runs a database backup as a three-step wizard and keeps a small status log in an XML file.
 * Moving to step 1 starts Timer1 and calls databaseBackup, which writes a .bak file to
 * BackupLocalPath from the ApplicationSetup_ListData settings and, if BackupRemotePath is set,
 * copies it there under a dated name. When the timer ticks it moves the wizard to step 2, where
 * UpdateBackupXML reads lblBackupMsg to decide whether to mark the log rows DONE or to reset them
 * to PENDING. Each outcome is recorded through UserAuditTrail. The download button streams the
 * undated local .bak file back to the browser.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace TalveNor.ICDAS_3_0.Administrator
{
    public partial class Backup : System.Web.UI.Page
    {
        /// <summary>
        /// Instance data layer used by databaseBackup; it is created at the start of each run and
        /// set to null in the finally block.
        /// </summary>
        private CALVIVIO_DataLayer DAL;
        private string ReturnMessage = String.Empty;
        #region GeneralFunction
        GeneralFunction objGeneralFunction = new GeneralFunction();
        #endregion

        protected void Page_Load(object sender, EventArgs e)
        {
            // Runs on every request, postbacks included, so the Next button's enabled state is set
            // again each time.
            AccessRights();
            lblFormTitle.Text = objGeneralFunction.GetFormTitle();
            if (!IsPostBack)
            {
                try
                {
                    CALVIVIO_DataLayer DAL = new CALVIVIO_DataLayer();
                    SqlParameter[] _p = new SqlParameter[1];
                    _p[0] = new SqlParameter("@ApplicationSetupId", SqlDbType.BigInt);
                    _p[0].Value = "1";

                    DataSet ds = DAL.GetDataSet("ApplicationSetup_ListData", _p, "");
                    DAL = null;
                    ds.Dispose();

                    BindGridviewDatabase();
                }
                catch (Exception ex)
                {
                }
            }
        }

        /// <summary>
        /// Decrypts the session access-right string and, only for application version 3.0.1,
        /// disables btnStepNext1 when its fourth character is "0". If there is no session value,
        /// the button is left as it is; any exception from the session lookup or the Substring call
        /// is caught and dropped.
        /// </summary>
        protected void AccessRights()
        {
            try
            {
                if (Session["AccessRight"] == null)
                    return;


                string strAccessRight = clsCryptography.Decrypt(Session["AccessRight"].ToString());
                if (Session["ApplicationVersion"].ToString() == "3.0.1")
                {

                    if (strAccessRight.Substring(3, 1) == "0")
                        btnStepNext1.Enabled = false;
                }



            }
            catch (Exception ex)
            {

            }




        }


        protected void wzMain_ActiveStepChanged(object sender, EventArgs e)
        {
            // Hides the wizard's built-in navigation buttons on every step change, so only
            // btnStepNext1 and the timer move the wizard forward.
            wzMain.StepNextButtonStyle.CssClass = "hidden";
            wzMain.StepPreviousButtonStyle.CssClass = "hidden";

            if (wzMain.ActiveStepIndex == 1)
            {
                // The timer's first tick moves the wizard to step 2, so enabling it here schedules
                // the status update that follows this backup.
                Timer1.Enabled = true;
                databaseBackup();
            }
            if (wzMain.ActiveStepIndex == 2)
            {
                // This depends on lblBackupMsg still holding the text databaseBackup set during
                // step 1, because UpdateBackupXML checks that text to decide success.
                UpdateBackupXML();
                lblMsg.Text = "Database Backup Request sent. Kindly check after sometime";
            }
        }

        /// <summary>
        /// Builds the step string as a trail of digits that shows how far the backup got, and puts
        /// it in error messages. For example, step is "1" after the path check; if
        /// NewDatabaseBackup then throws, the inner catch appends "16" and the user sees "116 ----
        /// " followed by the exception message.
        /// </summary>
        private void databaseBackup()
        {
            DAL = new CALVIVIO_DataLayer();
            DataSet dsConfigData = null;
            string backupFileName = string.Empty;
            string step = string.Empty;
            try
            {
                dsConfigData = DAL.GetDataSetSql("Execute ApplicationSetup_ListData");

                // If the configured local folder cannot be reached, the method stops here: it logs
                // LBCKUPFAILF, hides the download link and shows the path with doubled backslashes
                // collapsed to single ones.
                if (!System.IO.Directory.Exists(dsConfigData.Tables[0].Rows[0]["BackupLocalPath"].ToString()))
                {
                    lblBackupMsg.Attributes.Add("Style", "Color:Red");
                    lblBackupMsg.Text = "Unable to connect to the Local path - " + dsConfigData.Tables[0].Rows[0]["BackupLocalPath"].ToString().Replace("\\\\", "\\");
                    btnDownload.Visible = false;
                    UserAuditTrail("LBCKUPFAILF");
                    return;
                }

                step += "1";

                if (dsConfigData.Tables[0].Rows[0]["BackupLocalPath"].ToString().Trim() != "")
                {
                    try
                    {
                        #region Local Database Backup
                        string serverPath = dsConfigData.Tables[0].Rows[0]["BackupLocalPath"].ToString();
                         hdnBackupPath.Value = serverPath;
                        
                        // NewDatabaseBackup returns the full path of the file it wrote through
                        // backupFileName; an empty string there means no file was reported.
                        DAL.NewDatabaseBackup(serverPath, out backupFileName);

                        step += "2";
                        if (backupFileName != "")
                        {
                            lblBackupMsg.Attributes.Add("Style", "Color:Green");
                            lblBackupMsg.Text = "Database Backup Successfully at " + backupFileName.Replace("\\\\", "\\") + "\".";
                            UserAuditTrail("LBCKUPF");

                            // Stays on step 1 after a successful local backup, so the timer tick
                            // is what moves the wizard on.
                            wzMain.ActiveStepIndex = 1;
                            lblFormTitle.Text = "Download Backup";
                            step += "3";
                        }
                        step += "4";

                        #endregion Local Database Backup

                        // The remote copy is tried only when the reported local file really exists
                        // on disk; otherwise the user sees a local-failure alert.
                        if (File.Exists(backupFileName))
                        {
                            step += "5";
                            if (dsConfigData.Tables[0].Rows[0]["BackupRemotePath"].ToString() != string.Empty)
                            {
                                step += "6";
                                // Builds the remote name as the remote path, a backslash, the
                                // decrypted database name, then day-month-year with no zero
                                // padding, so day 5 of month 3 gives "-5-3-" followed by the year
                                // and ".bak".
                                string remoteFileName = dsConfigData.Tables[0].Rows[0]["BackupRemotePath"].ToString() + "\\" + clsCryptography.Decrypt(ConfigurationManager.AppSettings["DBDatabaseName"].ToString()) + "-" + Convert.ToString(DateTime.Today.Day) + "-" + Convert.ToString(DateTime.Today.Month) + "-" + Convert.ToString(DateTime.Today.Year) + ".bak";

                                step += "7";
                                if (File.Exists(remoteFileName))
                                {
                                    try
                                    {
                                        step += "8";
                                        // Sets the attributes back to Normal before deleting, so a
                                        // read-only file left by an earlier copy can still be
                                        // removed; a failure here is logged but the copy below is
                                        // still attempted.
                                        System.IO.File.SetAttributes(remoteFileName, System.IO.FileAttributes.Normal);
                                        System.IO.File.Delete(remoteFileName);

                                        step += "9";
                                    }
                                    catch (Exception exec)
                                    {
                                        step += "10";
                                        UserAuditTrail("RBCKUPFAILF");
                                        lblBackupMsg.Text = objGeneralFunction.ReplaceASC(exec.Message);
                                        step += "11";
                                    }
                                }

                                #region Remote Database Backup
                                try
                                {
                                    step += "12";
                                    // The overwrite flag is true, so the copy can still succeed
                                    // when the delete above failed.
                                    File.Copy(backupFileName, remoteFileName, true);
                                    UserAuditTrail("RBCKUPF");
                                    step += "13";
                                    lblBackupMsg.Text = "PLEASE CHECK FILE AT " + serverPath + " AND " + remoteFileName;
                                    lblBackupMsg.Text = " Remote Database Backup Successfully at " + serverPath.Replace("\\\\", "\\") + "\".";

                                }
                                catch (Exception exec)
                                {
                                    step += "14";
                                    UserAuditTrail("RBCKUPFAILF");
                                }

                                #endregion Remote Database Backup
                            }
                        }
                        else
                        {
                            step += "15";
                            objGeneralFunction.BootBoxAlert(objGeneralFunction.ReplaceASC("LOCAL DATABASE BACKUP FAILED"), this.Page);
                        }
                    }
                    catch (Exception exec)
                    {
                        step += "16";
                        lblBackupMsg.Attributes.Add("Style", "Color:Red");
                        UserAuditTrail("LBCKUPFAILF");
                        lblBackupMsg.Text = objGeneralFunction.ReplaceASC(step + " ---- " + exec.Message);


                        objGeneralFunction.BootBoxAlert(step + " ---- " + exec.Message, this.Page);
                    }
                }
                else
                {
                    lblBackupMsg.Attributes.Add("Style", "Color:Red");
                    lblBackupMsg.Text = objGeneralFunction.ReplaceASC("PLEASE ENTER DATABASE PATH... ");
                }
            }
            catch (Exception exec)
            {
                lblBackupMsg.Attributes.Add("Style", "Color:Red");
                lblBackupMsg.Text = objGeneralFunction.ReplaceASC(step + " ---- " + exec.Message);
            }
            finally
            {
                // Clears the shared DAL field on every exit path, including the early return when
                // the path cannot be reached.
                DAL = null;
            }
        }

        protected void btnDownload_Click(object sender, EventArgs e)
        {
            // Reads the local backup folder again instead of using hdnBackupPath, so the download
            // works on a postback of its own.
            CALVIVIO_DataLayer DAL = new CALVIVIO_DataLayer();
            DataSet dsConfigData = DAL.GetDataSetSql("Execute ApplicationSetup_ListData");
            string backupPath = dsConfigData.Tables[0].Rows[0]["BackupLocalPath"].ToString();
            DAL = null;
            dsConfigData.Dispose();

            // Looks for <database name>.bak without the date suffix that the remote copy uses.
            System.IO.FileInfo file = new System.IO.FileInfo(backupPath + "\\" + clsCryptography.Decrypt(ConfigurationManager.AppSettings["DBDatabaseName"].ToString()) + ".bak");
          
            if (file.Exists)
            {
                System.IO.FileStream fs = File.Open(file.FullName, System.IO.FileMode.Open);
                // Loads the whole file into memory, then writes it as an attachment with an
                // explicit Content-Length; Response.Close then ends the connection instead of
                // letting the rest of the page render.
                byte[] btFile = new byte[fs.Length];
                fs.Read(btFile, 0, (int)fs.Length);
                fs.Close();
                Response.Clear();
                Response.BufferOutput = false;
                Response.AddHeader("Content-Disposition", "attachment; filename=" + file.Name);
                Response.AddHeader("Content-Length", btFile.Length.ToString());
                Response.ContentType = "application/octet-stream";
                Response.BinaryWrite(btFile);
                Response.Close();
            }
            else
                objGeneralFunction.AlertUser("FILE DOES NOT EXIST", this.Page);
        }

        protected void Timer1_Tick(object sender, EventArgs e)
        {
            // Disabling the timer first makes it fire only once for each backup run.
            Timer1.Enabled = false;
            wzMain.ActiveStepIndex = 2;
        }

        /// <summary>
        /// Rewrites ~/XMLData/DBBackup.xml based on the backup result and does nothing if the file
        /// is missing. On success it stamps every row DONE with the current time and shows the rows
        /// in the grid. Otherwise it replaces the file with one LOCAL and one REMOTE row, both
        /// PENDING, and clears the grid.
        /// </summary>
        protected void UpdateBackupXML()
        {
            DataSet ds = new DataSet();

            if (File.Exists(Server.MapPath("~/XMLData/DBBackup.xml")))
            {
                ds.ReadXml(Server.MapPath("~/XMLData/DBBackup.xml"));

                // The substring also matches the remote message " Remote Database Backup
                // Successfully at", so either a local or a remote success counts as DONE.
                if (ds.Tables[0].Rows.Count > 0 && lblBackupMsg.Text.Contains("Database Backup Successfully at"))
                {
                    for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                    {
                        ds.Tables[0].Rows[i]["LogDateTime"] = DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss");
                        ds.Tables[0].Rows[i]["ProcessDateTime"] = string.Empty;
                        ds.Tables[0].Rows[i]["Status"] = "DONE";
                        ds.Tables[0].AcceptChanges();
                    }

                    ds.WriteXml(Server.MapPath("~/XMLData/DBBackup.xml"));

                    grdBackupProcess.DataSource = ds;
                    grdBackupProcess.DataBind();
                }
                else
                {
                    DataRow dRow;
                    DataTable dt = new DataTable();
                    DataSet dsTemp = new DataSet();

                    dt.Columns.Add("DataBaseType");
                    dt.Columns.Add("LogDateTime");
                    dt.Columns.Add("ProcessDateTime");
                    dt.Columns.Add("Status");

                    dRow = dt.NewRow();
                    dRow["DataBaseType"] = "LOCAL DATABASE";
                    dRow["LogDateTime"] = DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss");
                    dRow["ProcessDateTime"] = "";
                    dRow["Status"] = "PENDING";
                    dt.Rows.Add(dRow);

                    dRow = dt.NewRow();
                    dRow["DataBaseType"] = "REMOTE DATABASE";
                    dRow["LogDateTime"] = DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss");
                    dRow["ProcessDateTime"] = "";
                    dRow["Status"] = "PENDING";
                    dt.Rows.Add(dRow);

                    dsTemp.Tables.Add(dt);
                    dsTemp.WriteXml(Server.MapPath("~/XMLData/DBBackup.xml"));

                    grdBackupProcess.DataSource = null;
                    grdBackupProcess.DataBind();

                }
            }
        }

        /// <summary>
        /// Shows the XML log rows on first load; an empty first table binds null so the grid shows
        /// nothing.
        /// </summary>
        protected void BindGridviewDatabase()
        {
            DataSet ds = new DataSet();

            ds.ReadXml(Server.MapPath("~/XMLData/DBBackup.xml"));

            if (ds.Tables[0].Rows.Count > 0)
            {
                grdBackupProcess.DataSource = ds;
                grdBackupProcess.DataBind();
            }
            else
            {
                grdBackupProcess.DataSource = null;
                grdBackupProcess.DataBind();
            }
        }

        /// <summary>
        /// Writes one audit code (LBCKUPF, LBCKUPFAILF, RBCKUPF or RBCKUPFAILF) through
        /// App_UserMaster_AuditTrail, using the session BranchId as CompanyId and LoginName for
        /// both the user name and the name. If it fails, the user sees an alert and the backup flow
        /// goes on.
        /// </summary>
        protected void UserAuditTrail(string strAuditTrail)
        {
            try
            {
                #region User Audit Trail
                List<SqlParameter> _p = new List<SqlParameter>();
                CALVIVIO_DataLayer DAL = new CALVIVIO_DataLayer();

                _p.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                _p.Add(objGeneralFunction.GetSqlParameter("@txtUserName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                _p.Add(objGeneralFunction.GetSqlParameter("@Name", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                _p.Add(objGeneralFunction.GetSqlParameter("@AuditTrail", strAuditTrail, SqlDbType.NVarChar, 500, ParameterDirection.Input));
                _p.Add(objGeneralFunction.GetSqlParameter("@TableName", string.Empty, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                DAL.ExecuteSP("App_UserMaster_AuditTrail", _p.ToArray());
                #endregion
            }
            catch (Exception exSQL)
            {
                objGeneralFunction.BootBoxAlert("BACKUP RECORD NOT INSERTED AT THIS MOMENT", this.Page);
            }

        }
    }
}
