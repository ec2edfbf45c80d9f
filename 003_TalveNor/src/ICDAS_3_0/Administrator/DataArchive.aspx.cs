/*
 * Runs a data archive for one department. On first load the department list is filled from
 * App_Company_Populate, with a placeholder row at index 0. Choosing a department reads its archive
 * month from App_Company_List and shows a cutoff date on the first of that month. The Archive
 * button sends that date and the department id to Database_Sync and shows the returned message.
 * Access flags can disable the button.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;

namespace TalveNor.ICDAS_3_0.Administrator
{
    public partial class DataArchive : System.Web.UI.Page
    {
        GeneralFunction objGeneralFunction = new GeneralFunction();
        protected void Page_Load(object sender, EventArgs e)
        {
            AccessRights();
            if (!IsPostBack)
            {
                lblFormTitle.Text = objGeneralFunction.GetFormTitle();
                PopulateDepartment();
            }
        }
        /// <summary>
        /// Only under the version checked below does a "0" at index 3 of the access string disable
        /// archiving. A missing session entry returns early, and any exception is swallowed.
        /// </summary>
        protected void AccessRights()
        {
            try
            {
                if (Session["AccessRight"] == null) return;
                string strAccessRights = clsCryptography.Decrypt(Session["AccessRight"].ToString());

                if (Session["ApplicationVersion"].ToString() == "3.0.1")
                {
                    if (strAccessRights.Substring(3, 1) == "0")
                        btnArchiveButton.Enabled = false;
                }
            }
            catch (Exception) { }
        }
        private void PopulateDepartment()
        {
            try
            {
                List<SqlParameter> spars = new List<SqlParameter>();
                DataSet dtTable = new DataSet();
                CALVIVIO_DataLayer objDb = new CALVIVIO_DataLayer();
                objDb.ClearSessionDB();

                // Level 4 asks for the department entries. The result needs the id in its first
                // column and the name in its second, because the placeholder row and both bindings
                // use those positions.
                spars.Add(objGeneralFunction.GetSqlParameter("@CompanyLevel", "4", SqlDbType.TinyInt, 0, ParameterDirection.Input));
                dtTable = objDb.GetDataSet("App_Company_Populate", spars.ToArray(), "");

                // The placeholder has value 0 at index 0, which both handlers below treat as no
                // selection. If anything in this method throws, the error is swallowed and the
                // list stays unbound.
                DataRow row = dtTable.Tables[0].NewRow();
                row[dtTable.Tables[0].Columns[0].ColumnName] = 0;
                row[dtTable.Tables[0].Columns[1].ColumnName] = "Select Department Name ";
                dtTable.Tables[0].Rows.InsertAt(row, 0);

                ddlDepartmentName.DataSource = dtTable;
                ddlDepartmentName.DataTextField = dtTable.Tables[0].Columns[1].ColumnName;
                ddlDepartmentName.DataValueField = dtTable.Tables[0].Columns[0].ColumnName;
                ddlDepartmentName.DataBind();
            }
            catch { }
        }
        protected void ddlDepartmentName_SelectedIndexChanged(object sender, EventArgs e)
        {
            string strcompanyid = ddlDepartmentName.SelectedValue;
            // Level 3 is sent together with the department id to look up its archive month.
            int companylevel = 3;

            if (ddlDepartmentName.SelectedIndex > 0)
            {
                List<SqlParameter> SQLParameters = new List<SqlParameter>();
                CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
                SqlDataReader reader = null;

                try
                {
                    SQLParameters.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", strcompanyid, SqlDbType.BigInt, 0, ParameterDirection.Input));
                    SQLParameters.Add(objGeneralFunction.GetSqlParameter("@CompanyLevel", companylevel, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                    reader = objDataLayer.GetDataReader("App_Company_List", SQLParameters.ToArray());
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            // Builds the text "01-", then the name from GetMonthName for the
                            // AchiveMonth column, then "-" and getArchieveYear. If several rows
                            // come back, the last one wins.
                            txtDataArchiveDate.Text = "01-" + objGeneralFunction.GetMonthName(Convert.ToInt16(reader["AchiveMonth"]), true).ToString() + "-" + objGeneralFunction.getArchieveYear();
                        }
                    }


                }
                catch (Exception)
                {
                    throw;
                }
                finally
                {
                    reader.Close();
                    objDataLayer = null;
                }
            }
            else
            {
                // Picking the placeholder clears the date so no stale value is left showing.
                txtDataArchiveDate.Text = string.Empty;
            }
        }

        protected void btnArchiveButton_Click(object sender, EventArgs e)
        {
            string strRecordStatusDescription = string.Empty;
            int logNewId = 0;
            try
            {
                // Index 0 is the placeholder, so archiving never runs without a real department.
                if (ddlDepartmentName.SelectedIndex == 0)
                {
                    objGeneralFunction.BootBoxAlert("PLEASE SELECT DEPARTMENT NAME FIRST", this.Page);
                    return;
                }

                List<SqlParameter> SQLParameters = new List<SqlParameter>();
                CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
                SQLParameters.Add(objGeneralFunction.GetSqlParameter("@CompanyId", ddlDepartmentName.SelectedValue, SqlDbType.BigInt, 0, ParameterDirection.Input));
                // The cutoff is the end of the shown day: the date text plus " 23:59" is parsed
                // and reformatted as yyyy-MMM-dd HH:mm. Empty or unparseable text throws here and
                // is caught below.
                SQLParameters.Add(objGeneralFunction.GetSqlParameter("@LogDateTime", Convert.ToDateTime(txtDataArchiveDate.Text + " 23:59").ToString("yyyy-MMM-dd HH:mm"), SqlDbType.DateTime, 0, ParameterDirection.Input));
                SQLParameters.Add(objGeneralFunction.GetSqlParameter("@Username", Session["LoginName"].ToString(), SqlDbType.NVarChar, 200, ParameterDirection.Input));
                SQLParameters.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.NVarChar, 200, ParameterDirection.Output));
                SQLParameters.Add(objGeneralFunction.GetSqlParameter("@ReturnId", logNewId, SqlDbType.BigInt, 0, ParameterDirection.Output));



                objDataLayer.ExecuteSP("Database_Sync", SQLParameters.ToArray(), out strRecordStatusDescription, out logNewId);
                // The message in strRecordStatusDescription is shown as it is.
                objGeneralFunction.BootBoxAlert(strRecordStatusDescription, this.Page);

            }
            catch
            {
                // Every failure in this handler, not only a bad date, shows this same message.
                objGeneralFunction.BootBoxAlert("DATA ARCHIVE COULD NOT BE COMPLETED. PLEASE CHECK THE ARCHIVE DATE AND TRY AGAIN", this.Page);
            }
        }
    }
}
