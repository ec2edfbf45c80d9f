/*
 * Builds a live diagnosis view of equipment and server service status from XML files under
 * ~/XMLData, using SQL for the group list, the branch's equipment ids and last-log times. The
 * first load fills the group dropdown and binds both grids; after that, Timer1 ticks, dropdown
 * changes and button clicks all rebuild the grids through ddlCommGroup_SelectedIndexChanged. The
 * equipment grid reads SystemDiagnosis_<group>.xml and keeps only the session branch's equipment,
 * while the service grid reads SystemDiagnosis_Server.xml. Reset blanks status columns in those
 * files, and the restart buttons queue a request through insertintoWriteXML and turn the timer on.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.IO;
using System.Data;
using System.Data.SqlClient;

namespace TalveNor.ICDAS_3_0.Administrator
{
    public partial class SystemDiagnosis : System.Web.UI.Page
    {
        /// <summary>
        /// Helper instances for the page; several methods declare a local CALVIVIO_DataLayer of the
        /// same name, which hides this field inside them.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();
        CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();

        /// <summary>
        /// Control references matched by ID to the page markup; wzMain's active step decides which
        /// restart button is usable, and Timer1 drives the periodic refresh.
        /// </summary>
        protected global::System.Web.UI.UpdatePanel upnlwzSystemDiagnosis;
        protected global::System.Web.UI.WebControls.HiddenField hdnRecordId;
        protected global::System.Web.UI.WebControls.HiddenField hdnRecordIds;
        protected global::System.Web.UI.WebControls.HiddenField hdnRowIndex;
        protected global::System.Web.UI.WebControls.HiddenField hdnBusinessUnitId;
        protected global::System.Web.UI.WebControls.HiddenField hdnBranchId;
        protected global::System.Web.UI.WebControls.HiddenField hdnCompanyCode;
        protected global::System.Web.UI.WebControls.HiddenField hdnComments;
        protected global::System.Web.UI.WebControls.HiddenField div_position;
        protected global::System.Web.UI.WebControls.HiddenField div_position1;
        protected global::System.Web.UI.WebControls.Label lblFormTitle;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep1;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep2;
        protected global::System.Web.UI.UpdatePanel UpdtPnlWzApplication;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvmain;
        protected global::System.Web.UI.WebControls.Button btnStartStop;
        protected global::System.Web.UI.WebControls.Button btnReset;
        protected global::System.Web.UI.WebControls.Button btnRestartServerService;
        protected global::System.Web.UI.WebControls.DropDownList ddlCommGroup;
        protected global::System.Web.UI.WebControls.Button btnRestartLocalService;
        protected global::System.Web.UI.WebControls.Wizard wzMain;
        protected global::System.Web.UI.WebControls.WizardStep Step0;
        protected global::System.Web.UI.HtmlControls.HtmlTable tblHeader0;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvScroll;
        protected global::System.Web.UI.WebControls.GridView grdEqiupmentStatus;
        protected global::System.Web.UI.WebControls.WizardStep Step1;
        protected global::System.Web.UI.HtmlControls.HtmlTable tblHeader;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvScroll1;
        protected global::System.Web.UI.WebControls.GridView grdServiceStatus;
        protected global::System.Web.UI.Timer Timer1;

        #region All Events

        /// <summary>
        /// Gives the active wizard step's navigation anchor the class selected and every other
        /// step's anchor the class disabled. Anchors are looked up by ID in the master page's
        /// ContentPlaceHolder1, so step index i maps to aStep(i+1), e.g. step 0 to aStep1. A step
        /// with no matching anchor makes the lookup return null, and the resulting error is
        /// reported under the name wzMain_ActiveStepChanged.
        /// </summary>
        protected void SetStepHighlight()
        {
            try
            {
                // Set Navigation Link according to Active step
                for (int i = 0; i < wzMain.WizardSteps.Count; i++)
                {
                    HtmlAnchor anchor = (HtmlAnchor)(this.Master.FindControl("ContentPlaceHolder1").FindControl("aStep" + (i + 1).ToString()));

                    if (wzMain.ActiveStepIndex == i)
                    {
                        anchor.Attributes.Add("class", "selected");
                    }
                    else
                    {
                        anchor.Attributes.Add("class", "disabled");
                    }
                }
            }
            catch (Exception ex)
            {
                objGeneralFunction.GenerateError(this.Page, "wzMain_ActiveStepChanged", ex.Message);
            }
        }

        /// <summary>
        /// On first load the company list is cached, the dropdown is filled and preselected, and
        /// the grids are bound at once by calling the dropdown handler directly with null
        /// arguments. The handler reads ddlCommGroup.SelectedValue, so the dropdown has to be bound
        /// before it runs.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                ViewStateCommGroup();
                PopulateDropdown();
                btnRestartServerService.Enabled = false;
                ddlCommGroup_SelectedIndexChanged(null, null);
            }
            else
            {
                string strValidationGroup = string.Empty;
                // On every postback the browser is asked to run afterpostback() and
                // afterpostback1(). Separate keys are needed because a second block registered
                // under the same type and key is ignored.
                ScriptManager.RegisterClientScriptBlock(this.Page, this.GetType(), "CallJS", "afterpostback();", true);
                ScriptManager.RegisterClientScriptBlock(this.Page, this.GetType(), "CallJS1", "afterpostback1();", true);
            }
        }

        /// <summary>
        /// Step index 1 is the service step. There, only the server restart is allowed and the
        /// group dropdown is locked. Any other step allows only the local restart, which works on
        /// the selected group.
        /// </summary>
        protected void wzMain_ActiveStepChanged(object sender, EventArgs e)
        {
            if (wzMain.ActiveStepIndex == 1)
            {
                btnRestartLocalService.Enabled = false;
                btnRestartServerService.Enabled = true;
                ddlCommGroup.Enabled = false;
            }
            else
            {
                btnRestartLocalService.Enabled = true;
                btnRestartServerService.Enabled = false;
                ddlCommGroup.Enabled = true;
            }
            SetStepHighlight();
        }

        /// <summary>
        /// Fills ddlCommGroup from CommGroup_Populate. The parameter is the default branch id,
        /// followed by the accessible company ids when the session has any, joined with a comma
        /// (e.g. "5" and "8,9" give "5,8,9"). Column 1 of the result is the text and column 0 the
        /// value. "Select Group" is then put at index 0, so SelectedIndex 0 means no group
        /// everywhere on the page. Any error, including a session CompanyCode that matches no item,
        /// is swallowed and leaves the list as far as it got.
        /// </summary>
        protected void PopulateDropdown()
        {
            try
            {
                DataSet dtCommGroup = new DataSet();
                CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
                List<SqlParameter> sqlpara = new List<SqlParameter>();

                if (Session["AccessibleCompanyId"].ToString() != string.Empty)
                {
                    sqlpara.Add(objGeneralFunction.GetSqlParameter("@AccessibleCompanyIds", Session["DefaultBranchId"].ToString() + "," + Session["AccessibleCompanyId"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                }
                else
                {
                    sqlpara.Add(objGeneralFunction.GetSqlParameter("@AccessibleCompanyIds", Session["DefaultBranchId"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                }



                dtCommGroup = objCALVIVIO_DataLayer.GetDataSet("CommGroup_Populate", sqlpara.ToArray(), "");

                ddlCommGroup.DataSource = dtCommGroup;
                ddlCommGroup.DataTextField = dtCommGroup.Tables[0].Columns[1].ColumnName;
                ddlCommGroup.DataValueField = dtCommGroup.Tables[0].Columns[0].ColumnName;
                ddlCommGroup.DataBind();
                ddlCommGroup.Items.Insert(0, "Select Group");
                ddlCommGroup.SelectedValue = Session["CompanyCode"].ToString();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Loads level-2 companies from App_Company_List with an empty record key and stores the
        /// whole DataSet in ViewState under CommGroupList, so it travels with the page between
        /// postbacks. Errors are swallowed and leave that key unset.
        /// </summary>
        protected void ViewStateCommGroup()
        {
            try
            {
                CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
                DataSet dsCommGroup = new DataSet();
                List<SqlParameter> CommGroupPara = new List<SqlParameter>();

                CommGroupPara.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", string.Empty, SqlDbType.NVarChar, 500, ParameterDirection.Input));
                CommGroupPara.Add(objGeneralFunction.GetSqlParameter("@CompanyLevel", 2, SqlDbType.BigInt, 0, ParameterDirection.Input));

                dsCommGroup = objCALVIVIO_DataLayer.GetDataSet("App_Company_List", CommGroupPara.ToArray(), "");

                ViewState["CommGroupList"] = dsCommGroup;
            }
            catch
            {
            }
        }

        /// <summary>
        /// Each tick rebuilds both grids from the current XML files, so new status appears only
        /// while Timer1 is enabled.
        /// </summary>
        protected void Timer1_Tick(object sender, EventArgs e)
        {
            ddlCommGroup_SelectedIndexChanged(null, null);
        }

        /// <summary>
        /// The button's own text holds the state. START turns the timer on, relabels the button
        /// STOP and calls GeneralFunction.RestartService; STOP only turns the timer off.
        /// </summary>
        protected void btnStartStop_Click(object sender, EventArgs e)
        {
            if (btnStartStop.Text == "START")
            {
                Timer1.Enabled = true;
                btnStartStop.ToolTip = "Stop Diagnosis";
                btnStartStop.Text = "STOP";
                objGeneralFunction.RestartService();
            }
            else
            {
                Timer1.Enabled = false;
                btnStartStop.ToolTip = "Start Diagnosis";
                btnStartStop.Text = "START";
            }
        }

        /// <summary>
        /// Blanks the status text in the XML file behind the visible data. With a group selected,
        /// that is the five status columns of every row in the group's file; with none selected, it
        /// is the Service Step Value column of the server file. The file is rewritten before
        /// binding, so later timer refreshes also read the blank values. A missing file, or one
        /// with no table, throws, and its message is shown as an alert instead of the success text.
        /// </summary>
        protected void btnReset_Click(object sender, EventArgs e)
        {
            CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
            string strSPName = string.Empty;

            try
            {
                if (ddlCommGroup.SelectedIndex > 0)
                {
                    DataSet ds = new DataSet();
                    ds.ReadXml(Server.MapPath("~/XMLData/LOCAL_SERVICE_STATUS/SystemDiagnosis_" + ddlCommGroup.SelectedValue + ".xml"));
                    if (ds.Tables[0].Rows.Count > 0)
                    {
                        for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                        {
                            ds.Tables[0].Rows[i]["ServiceStatus"] = string.Empty;
                            ds.Tables[0].Rows[i]["LogStatus"] = string.Empty;
                            ds.Tables[0].Rows[i]["AlarmLogsStatus"] = string.Empty;
                            ds.Tables[0].Rows[i]["RealTime"] = string.Empty;
                            ds.Tables[0].Rows[i]["BioMetric"] = string.Empty;
                            // Marks the edited row as unchanged; WriteXml below writes the current
                            // values.
                            ds.Tables[0].AcceptChanges();
                        }

                        ds.WriteXml(Server.MapPath("~/XMLData/LOCAL_SERVICE_STATUS/SystemDiagnosis_" + ddlCommGroup.SelectedValue + ".xml"));
                        grdEqiupmentStatus.DataSource = ds;
                        grdEqiupmentStatus.DataBind();
                    }
                    else
                    {
                        grdEqiupmentStatus.DataSource = null;
                        grdEqiupmentStatus.DataBind();
                    }
                }
                else
                {
                    DataSet ds = new DataSet();
                    ds.ReadXml(Server.MapPath("~/XMLData/SERVER_SERVICE_STATUS/SystemDiagnosis_Server.xml"));
                    if (ds.Tables[0].Rows.Count > 0)
                    {
                        for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                        {
                            ds.Tables[0].Rows[i]["Service Step Value"] = string.Empty;
                            ds.Tables[0].AcceptChanges();
                        }

                        ds.WriteXml(Server.MapPath("~/XMLData/SERVER_SERVICE_STATUS/SystemDiagnosis_Server.xml"));
                        grdServiceStatus.DataSource = ds;
                        grdServiceStatus.DataBind();
                    }
                    else
                    {
                        grdServiceStatus.DataSource = null;
                        grdServiceStatus.DataBind();
                    }
                }

                // Reset also turns auto refresh on and labels the button STOP, but leaves its
                // tooltip unchanged.
                Timer1.Enabled = true;
                btnStartStop.Text = "STOP";
                objGeneralFunction.BootBoxAlert("EQUIPMENT RESET SUCCESSFULLY", this.Page);
            }
            catch (Exception ex)
            {
                objGeneralFunction.BootBoxAlert(ex.Message, this.Page);
            }
            finally
            {
                objCALVIVIO_DataLayer = null;
            }
        }

        protected void btnRestartServerService_Click(object sender, EventArgs e)
        {
            // The timer starts before the request is queued, so refreshing continues even if
            // insertintoWriteXML throws; that exception is swallowed and no alert is shown.
            Timer1.Enabled = true;
            btnStartStop.Text = "STOP";
            try
            {
                // CommGroupCode :- 0 since restrating service is only on server level so this is constant
                // FunctionCode :- SSR (SERVICE SERVER RESTART)
                // FunctionCode :- LSR (LOCAL SERVICE RESTART)
                objGeneralFunction.insertintoWriteXML("0", "0", "", "", "", "RESTART SERVER SERVICE", "1", "SSR", "", hdnCompanyCode.Value);
                objGeneralFunction.BootBoxAlert("SERVER SERVICE WILL BE RESTART IN FEW MINUTES...", this.Page);
            }
            catch (Exception ex)
            {

            }
        }

        protected void btnRestartLocalService_Click(object sender, EventArgs e)
        {
            string strBranchList = string.Empty;
            // A local restart targets the selected group, so at index 0 (Select Group) nothing is
            // queued and the timer is not started; the user is asked to choose a group instead.
            if (ddlCommGroup.SelectedIndex > 0)
            {
                Timer1.Enabled = true;
                btnStartStop.Text = "STOP";
                try
                {
                    // CommGroupCode :- 0 since restrating service is only on server level so this is constant
                    // FunctionCode :- SSR (SERVICE SERVER RESTART)
                    // FunctionCode :- LSR (LOCAL SERVICE RESTART)
                    objGeneralFunction.insertintoWriteXML("0", "0", "", "", "", "RESTART LOCAL SERVICE", "1", "LSR", "", ddlCommGroup.SelectedValue);
                    objGeneralFunction.BootBoxAlert("LOCAL SERVICE WILL BE RESTART IN FEW MINUTES...", this.Page);
                }
                catch (Exception ex)
                {

                }
            }
            else
            {
                objGeneralFunction.BootBoxAlert("FIRST SELECT COMM.GROUP FROM BELOW DROPDOWN TO RESTART LOCAL SERVICE", this.Page);
            }
        }

        /// <summary>
        /// Enables or disables all action controls together: start/stop, reset, both restarts, the
        /// dropdown, and the wizard's Next and Previous buttons. Next is taken from the start
        /// navigation template and Previous from the finish one. If either is not found, the as
        /// cast gives null and setting Enabled throws. The local wzMain hides the field of the same
        /// name.
        /// </summary>
        protected void ButtonAccess(bool IsAccess)
        {
            ContentPlaceHolder MC = (ContentPlaceHolder)this.Page.Master.FindControl("ContentPlaceHolder1");
            Wizard wzMain = (Wizard)MC.FindControl("wzMain");
            Button btnNext = objGeneralFunction.GetControlFromWizard(wzMain, GeneralFunction.WizardNavigationTempContainer.StartNavigationTemplateContainerID, "btnNext") as Button;
            Button btnPrevious = objGeneralFunction.GetControlFromWizard(wzMain, GeneralFunction.WizardNavigationTempContainer.FinishNavigationTemplateContainerID, "btnPrevious") as Button;
            if (IsAccess)
            {
                btnStartStop.Enabled = true;
                btnReset.Enabled = true;
                btnRestartLocalService.Enabled = true;
                btnRestartServerService.Enabled = true;
                btnNext.Enabled = true;
                btnPrevious.Enabled = true;
                ddlCommGroup.Enabled = true;
            }
            else
            {
                btnStartStop.Enabled = false;
                btnReset.Enabled = false;
                btnRestartLocalService.Enabled = false;
                btnRestartServerService.Enabled = false;
                btnNext.Enabled = false;
                btnPrevious.Enabled = false;
                ddlCommGroup.Enabled = false;
            }
        }

        #endregion All Events

        /// <summary>
        /// Rebuilds both grids. The group's file is read only if it exists, so with no file the
        /// DataSet has no tables and the equipment grid is emptied and hidden. Index 0 also empties
        /// the grid but leaves dvScroll as it was. The service grid is then bound from
        /// SystemDiagnosis_Server.xml on every path. Any exception, including one rethrown by
        /// GetAllEquipmentList, is swallowed and ends the rebuild at that point.
        /// </summary>
        protected void ddlCommGroup_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                DataSet dsEquipment = new DataSet();
                DataSet dsService = new DataSet();
                DataTable dtbl = new DataTable();
                string strEquipmentMasterIds = string.Empty;
                if (File.Exists(Server.MapPath("~/XMLData/LOCAL_SERVICE_STATUS/SystemDiagnosis_" + ddlCommGroup.SelectedValue + ".xml")))
                {
                    dsEquipment.ReadXml(Server.MapPath("~/XMLData/LOCAL_SERVICE_STATUS/SystemDiagnosis_" + ddlCommGroup.SelectedValue + ".xml"));
                }
                if (ddlCommGroup.SelectedIndex > 0)
                {
                    if (dsEquipment.Tables.Count > 0)
                    {
                        // Only rows with non-empty status text get a time, so a row blanked by
                        // Reset stays blank. If a last log is found, "ONLINE" becomes "ONLINE", a
                        // newline, then " LAST LOG DATETIME : " and the time as yyyy-MM-dd
                        // HH:mm:ss. If none is found, the label is appended with no time and no
                        // newline. These changes stay in memory and are not written back to the
                        // file.
                        for (int i = 0; i < dsEquipment.Tables[0].Rows.Count; i++)
                        {
                            if (dsEquipment.Tables[0].Rows[i]["LogStatus"].ToString() != string.Empty)
                            {
                                if (EquipmentLastDataLogFromSQL(Convert.ToInt32(dsEquipment.Tables[0].Rows[i]["EquipmentMasterId"])) != string.Empty)
                                {
                                    dsEquipment.Tables[0].Rows[i]["LogStatus"] = dsEquipment.Tables[0].Rows[i]["LogStatus"].ToString() + System.Environment.NewLine + " LAST LOG DATETIME : " + Convert.ToDateTime(EquipmentLastDataLogFromSQL(Convert.ToInt32(dsEquipment.Tables[0].Rows[i]["EquipmentMasterId"]))).ToString("yyyy-MM-dd HH:mm:ss");
                                }
                                else
                                {
                                    dsEquipment.Tables[0].Rows[i]["LogStatus"] = dsEquipment.Tables[0].Rows[i]["LogStatus"].ToString() + " LAST LOG DATETIME : ";
                                }
                            }

                            // Same rule for the alarm status, using the last alarm-log time.
                            if (dsEquipment.Tables[0].Rows[i]["AlarmLogsStatus"].ToString() != string.Empty)
                            {
                                if (EquipmentLastAlarmLogFromSQL(Convert.ToInt32(dsEquipment.Tables[0].Rows[i]["EquipmentMasterId"])) != string.Empty)
                                {
                                    dsEquipment.Tables[0].Rows[i]["AlarmLogsStatus"] = dsEquipment.Tables[0].Rows[i]["AlarmLogsStatus"].ToString() + System.Environment.NewLine + " LAST LOG DATETIME : " + Convert.ToDateTime(EquipmentLastAlarmLogFromSQL(Convert.ToInt32(dsEquipment.Tables[0].Rows[i]["EquipmentMasterId"]))).ToString("yyyy-MM-dd HH:mm:ss");
                                }
                                else
                                {
                                    dsEquipment.Tables[0].Rows[i]["AlarmLogsStatus"] = dsEquipment.Tables[0].Rows[i]["AlarmLogsStatus"].ToString() + " LAST LOG DATETIME : ";
                                }
                            }
                        }

                        // Rows are then limited to the session branch's equipment. Ids 3, 7 and 12
                        // give the filter EquipmentMasterId in (3,7,12), and ToTable copies only
                        // matching rows into the bound table. An empty id list instead empties and
                        // hides the grid.
                        strEquipmentMasterIds = GetAllEquipmentList();
                        if (strEquipmentMasterIds == string.Empty)
                        {
                            grdEqiupmentStatus.DataSource = null;
                            grdEqiupmentStatus.DataBind();
                            dvScroll.Visible = false;
                        }
                        else
                        {
                            dtbl = new DataView(dsEquipment.Tables[0], "EquipmentMasterId in (" + strEquipmentMasterIds + ")", string.Empty, DataViewRowState.CurrentRows).ToTable();
                            grdEqiupmentStatus.DataSource = dtbl;
                            grdEqiupmentStatus.DataBind();
                            dvScroll.Visible = true;
                        }
                    }
                    else
                    {
                        grdEqiupmentStatus.DataSource = null;
                        grdEqiupmentStatus.DataBind();
                        dvScroll.Visible = false;
                    }
                }
                else
                {
                    grdEqiupmentStatus.DataSource = null;
                    grdEqiupmentStatus.DataBind();
                }

                if (File.Exists(Server.MapPath("~/XMLData/SERVER_SERVICE_STATUS/SystemDiagnosis_Server.xml")))
                {
                    dsService.ReadXml(Server.MapPath("~/XMLData/SERVER_SERVICE_STATUS/SystemDiagnosis_Server.xml"));
                }
                if (dsService.Tables.Count > 0)
                {
                    grdServiceStatus.DataSource = dsService;
                    grdServiceStatus.DataBind();
                }
                else
                {
                    grdServiceStatus.DataSource = null;
                    grdServiceStatus.DataBind();
                }
            }
            catch (Exception ex)
            {

            }
        }

        /// <summary>
        /// Returns the Equipmentmasterid values from EquipmentMaster_Populate for the session
        /// BranchId with status 0, joined by commas (rows 3, 7 and 12 give "3,7,12"); no rows give
        /// an empty string. The column is read as Int64, and any error is rethrown to the caller.
        /// </summary>
        protected string GetAllEquipmentList()
        {
            CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
            List<SqlParameter> sqlpara = new List<SqlParameter>();
            DataSet dsEquipmentMaster = new DataSet();
            string EquipmentMasterIds = string.Empty;
            try
            {
                sqlpara.Add(objGeneralFunction.GetSqlParameter("@EquipmentStatus", 0, SqlDbType.BigInt, 0, ParameterDirection.Input));
                sqlpara.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                dsEquipmentMaster = objCALVIVIO_DataLayer.GetDataSet("EquipmentMaster_Populate", sqlpara.ToArray(), "");

                if (dsEquipmentMaster.Tables[0].Rows.Count > 0)
                {
                    EquipmentMasterIds = string.Join(",", dsEquipmentMaster.Tables[0].AsEnumerable().Select(x => x.Field<Int64>("Equipmentmasterid").ToString()).ToArray());
                }
            }
            catch (Exception)
            {
                throw;
            }
            return EquipmentMasterIds;
        }

        /// <summary>
        /// Returns the first row's LogDateTime from EquipmentMasterLog_LastLogDateTime as text. It
        /// returns an empty string when there is no row, when the value is null, or when the query
        /// fails, since errors are swallowed. The caller treats empty text as no log and otherwise
        /// parses it with Convert.ToDateTime.
        /// </summary>
        protected string EquipmentLastDataLogFromSQL(int EquipmentMasterId)
        {
            string DateTime = string.Empty;
            try
            {
                CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
                DataSet dsEquilastlogdatefromSQL = new DataSet();
                List<SqlParameter> sqVolumeSummarylPara = new List<SqlParameter>();
                sqVolumeSummarylPara.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", EquipmentMasterId, SqlDbType.BigInt, 0, ParameterDirection.Input));
                dsEquilastlogdatefromSQL = objCALVIVIO_DataLayer.GetDataSet("EquipmentMasterLog_LastLogDateTime", sqVolumeSummarylPara.ToArray(), "");
                if (dsEquilastlogdatefromSQL.Tables[0].Rows.Count > 0)
                {
                    DateTime = dsEquilastlogdatefromSQL.Tables[0].Rows[0]["LogDateTime"].ToString();
                }
            }
            catch
            {
            }
            return DateTime;
        }

        /// <summary>
        /// Same lookup for alarms, reading AlarmLogDateTime from
        /// EquipmentMasterAlarmLog_LastLogDateTime; empty text again means no time was found or the
        /// query failed.
        /// </summary>
        protected string EquipmentLastAlarmLogFromSQL(int EquipmentMasterId)
        {
            string DateTime = string.Empty;
            try
            {
                CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();
                DataSet dsEquiAlarmlastlogdatefromSQL = new DataSet();
                List<SqlParameter> sqVolumeSummarylPara = new List<SqlParameter>();
                sqVolumeSummarylPara.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", EquipmentMasterId, SqlDbType.BigInt, 0, ParameterDirection.Input));
                dsEquiAlarmlastlogdatefromSQL = objCALVIVIO_DataLayer.GetDataSet("EquipmentMasterAlarmLog_LastLogDateTime", sqVolumeSummarylPara.ToArray(), "");
                if (dsEquiAlarmlastlogdatefromSQL.Tables[0].Rows.Count > 0)
                {
                    DateTime = dsEquiAlarmlastlogdatefromSQL.Tables[0].Rows[0]["AlarmLogDateTime"].ToString();
                }
            }
            catch
            {
            }
            return DateTime;
        }

    }
}
