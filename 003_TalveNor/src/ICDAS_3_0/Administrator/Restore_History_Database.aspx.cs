/*
 * Lets an administrator request a history-database restore and shows the latest status of that
 * request. The request button logs an entry of type 'DRHD' through GeneralFunction and records a
 * 'HDBR' user audit entry. It then rereads EquipmentWrite.xml, and BindGridUsingXML shows the last
 * 'DRHD' row's time, status and description. The refresh button rereads the file on demand.
 * AccessRights runs on every load and may disable the request button.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data.SqlClient;
using System.Xml.XPath;
using System.Data;


namespace TalveNor.ICDAS_3_0.Administrator
{
    public partial class Restore_History_Database : System.Web.UI.Page
    {
        string ReturnMessage = string.Empty;
        /// <summary>
        /// Shared helper for the form title, SQL parameters, request logging and BootBox alerts;
        /// one instance is made per page object, so per request.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();

        protected void Page_Load(object sender, EventArgs e)
        {
            lblFormTitle.Text = objGeneralFunction.GetFormTitle();
            AccessRights();

            // The status labels are filled on first load only; on postback the click handlers
            // rebind after their own work.
            if (!IsPostBack)
            {
                BindGridUsingXML();
            }
        }

        protected void AccessRights()
        {
            #region  Check rights for Control
            try
            {
                // With no AccessRight in session the method returns early and the button keeps its
                // markup state.
                if (null == Session["AccessRight"])
                    return;

                string Access = clsCryptography.Decrypt(Session["AccessRight"].ToString());
                // The rights string is checked only for version "3.0.1"; there a "0" as the fourth
                // character (index 3) disables the request button. Any exception, such as a
                // missing ApplicationVersion entry, is caught and ignored, leaving the button
                // unchanged.
                if (Session["ApplicationVersion"].ToString() == "3.0.1")
                {
                    //For Save Button Control Event
                    if (Access.Substring(3, 1) == "0")
                        btnGenerateRequest.Enabled = false;
                }

            }
            catch (Exception ex)
            {

            }
            #endregion
        }

        protected void btnGenerateRequest_Click(object sender, EventArgs e)
        {
            // Order matters: the request is logged first, then the audit entry is written, and
            // only then are the labels rebound, so they reflect the file after the request has
            // been logged.
            objGeneralFunction.insertintoWriteXML("0", "", "", "", "", "History Database Restored", "", "DRHD", "", Session["CompanyCode"].ToString());
            UserAuditTrail();
            BindGridUsingXML();
        }

        protected void btnRefresh_Click(object sender, EventArgs e)
        {
            BindGridUsingXML();
        }

        protected void UserAuditTrail()
        {
            try
            {
                List<SqlParameter> ParaList = new List<SqlParameter>();
                CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
                // @CompanyId is filled from the BranchId session value, and the login name
                // supplies both user name parameters.
                ParaList.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                ParaList.Add(objGeneralFunction.GetSqlParameter("@txtUserName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                ParaList.Add(objGeneralFunction.GetSqlParameter("@Name", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                ParaList.Add(objGeneralFunction.GetSqlParameter("@AuditTrail", "HDBR", SqlDbType.NVarChar, 500, ParameterDirection.Input));
                ParaList.Add(objGeneralFunction.GetSqlParameter("@TableName", string.Empty, SqlDbType.NVarChar, 100, ParameterDirection.Input));

                objDataLayer.ExecuteSP("App_UserMaster_AuditTrail", ParaList.ToArray());

            }
            catch (Exception ex)
            {
                // A failure is shown as a BootBox alert carrying the exception message, and the
                // click handler then carries on to rebind the labels.
                objGeneralFunction.BootBoxAlert(ex.Message.ToString(), this.Page);
                return;
            }
        }

        protected void BindGridUsingXML()
        {
            CALVIVIO_DataLayer objData = new CALVIVIO_DataLayer();
            DataSet objds = new DataSet();
            try
            {
                if (System.IO.File.Exists(Server.MapPath("~/XMLData/EquipmentWrite.xml")))
                {
                    objds.ReadXml(Server.MapPath("~/XMLData/EquipmentWrite.xml"));

                    if (objds.Tables.Count > 0)
                    {
                        // Only rows of type 'DRHD' count, and the last matching row in file order
                        // is shown: with three such rows the labels read from dr[2]. A missing
                        // file, an empty data set or no matching row leaves the labels as they
                        // were.
                        DataRow[] dr = objds.Tables[0].Select("SettingParameterType = 'DRHD'");
                        if (dr.ToList().Count > 0)
                        {
                            lblWriteDateTime.Text = dr[dr.Length - 1]["LogDatetime"].ToString(); // stored as dd-MM-yyyy HH:mm:ss, which Convert.ToDateTime misreads outside day-first cultures
                            lblStatus.Text = dr[dr.Length - 1]["Status"].ToString();
                            lblStatusDecription.Text = dr[dr.Length - 1]["StatusDescription"].ToString();
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                // Any read or parse failure shows a fixed generic alert instead of the exception
                // text.
                objGeneralFunction.BootBoxAlert("ERROR EXECUTING RECORDS. PLEASE CONTACT ADMINISTRATOR", this.Page);
            }
        }

    }
}
