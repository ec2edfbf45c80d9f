/*
 * Switches the user's working branch to the id given in the BId query string, and does nothing
 * when BId is absent. It looks up App_Company_Accesible_List with that id and copies company,
 * business unit, branch and code fields from the first returned row into session. It then calls
 * UserAuditTrail if the branch name changed, and redirects to Main. The old branch name is kept in
 * a field so the audit text can describe the change. Exceptions are shown to the user as alerts.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
namespace TalveNor
{
    public class ChangeBranch : System.Web.UI.Page
    {
        GeneralFunction objGeneralFunction = new GeneralFunction();
        /// <summary>
        /// Holds the branch name from before the switch; UserAuditTrail reads it to build the "From
        /// ... To ..." text.
        /// </summary>
        string oldBranchName = string.Empty;
        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                if (Request.QueryString["BId"] != null)
                {
                    
                    List<SqlParameter> ilstSQLParam = new List<SqlParameter>();              
                    // Captured before the session values are overwritten below, and
                    // Session["BranchName"] must already exist.
                    oldBranchName = Session["BranchName"].ToString();
                    string newBranchId = Request.QueryString["BId"].ToString();
                    // The same requested id is sent both as the accessible-company list and as the
                    // company id.
                    ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@AccessibleCompanyIds", Request.QueryString["BId"].ToString(), SqlDbType.NVarChar, 1000, ParameterDirection.Input));
                    ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@CompanyId", newBranchId, SqlDbType.NVarChar, 50, ParameterDirection.Input));

                    DataSet iDataSet = new DataSet();
                    CALVIVIO_DataLayer objData = new CALVIVIO_DataLayer();

                    iDataSet = objData.GetDataSet("App_Company_Accesible_List", ilstSQLParam.ToArray(), "");
                    // If no row comes back, the session stays as it was, the name comparison below
                    // finds no change, and the user is still redirected.
                    if (iDataSet.Tables[0].Rows.Count > 0)
                    {

                        Session["CompanyName"] = iDataSet.Tables[0].Rows[0]["CompanyName"].ToString();
                        Session["CompanyId"] = iDataSet.Tables[0].Rows[0]["CompanyId"].ToString();
                        Session["BusinessUnitName"] = iDataSet.Tables[0].Rows[0]["BusinessUnitName"].ToString();
                        Session["BusinessUnitId"] = iDataSet.Tables[0].Rows[0]["BusinessUnitId"].ToString();
                        Session["BranchName"] = iDataSet.Tables[0].Rows[0]["BranchName"].ToString();
                        Session["BranchId"] = iDataSet.Tables[0].Rows[0]["BranchId"].ToString();
                        Session["CompanyCode"] = iDataSet.Tables[0].Rows[0]["CompanyCode"].ToString();
                    }
                    iDataSet.Dispose();
                    objData = null;

                    if (Session["BranchName"] != null)
                    {
                        if (Session["BranchName"].ToString() != "")
                        {
                            // An audit record is written only when the branch name actually
                            // differs, so re-selecting the current branch logs nothing.
                            if (oldBranchName != Session["BranchName"].ToString())
                            {
                                UserAuditTrail();
                            }
                        }
                    }
                    // Passing false makes Redirect return normally instead of ending the response
                    // with a thread abort inside this try block.
                    this.Page.Response.Redirect("Main", false);
                }
            }
            catch (Exception ex)
            {
                objGeneralFunction.BootBoxAlert(ex.Message.ToString(), this.Page);
            }
        }
        /// <summary>
        /// Writes one audit entry for the switch, using the new BranchId as company id and the
        /// session's LoginName. With old name A and new name B the text is "From A To B".
        /// </summary>
        protected void UserAuditTrail()
        {
            try
            {
                List<SqlParameter> ilstSQLParam = new List<SqlParameter>();
                CALVIVIO_DataLayer objData = new CALVIVIO_DataLayer();

                ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@txtUserName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@Name", "From " + oldBranchName + " To " + Session["BranchName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@AuditTrail", "USDEPT", SqlDbType.NVarChar, 500, ParameterDirection.Input));
                ilstSQLParam.Add(objGeneralFunction.GetSqlParameter("@TableName", string.Empty, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                objData.ExecuteSP("App_UserMaster_AuditTrail", ilstSQLParam.ToArray());

            }
            catch (Exception ex)
            {
                objGeneralFunction.BootBoxAlert(ex.Message.ToString(), this.Page);
            }
        }
    }
}
