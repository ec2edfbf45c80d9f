/*
 * Builds the filter form for one of several audit-trail PDF reports, chosen by the BookType route
 * value, and passes the user's choices to the report page through session state. On the first
 * request DesignByBookType picks the format list, hides unused sections and loads the equipment
 * and parameter lists, and FillDepartmentList fills the branch drop-down. FillEquipmentList,
 * FillParameterList and BindUserList each pick the main, archive or history database from the
 * DBType route value, and each records that choice in the same three session flags. btnPrint_Click
 * checks the parameter count and the date range, writes every filter into session keys prefixed
 * with the BookType, and then opens the matching report in a new browser window. A modal user grid
 * lets the user copy selected names into the user text box before printing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using System.Configuration;

using System.Data.SqlClient;

using System.Security.Cryptography;





namespace TalveNor.ICDAS_3_0.App_Reports
{
    public partial class ReportBuilder : System.Web.UI.Page
    {

        /// <summary>
        /// Helper instance shared by all handlers on this page for the form title, SQL parameter
        /// building, reading check-box lists and showing alert boxes.
        /// </summary>
        private GeneralFunction objGeneralFunction = new GeneralFunction();


        /// <summary>
        /// The title is set on every request, but defaults and lists are filled only on the first
        /// request, so postbacks keep the user's selections. AccessRight runs on every request and
        /// reapplies the print button's enabled state.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {

            lblFormTitle.Text = objGeneralFunction.GetFormTitle();

            if (!IsPostBack)
            {
                try
                {
                    // This runs before FillDepartmentList. The equipment query it triggers
                    // therefore uses whatever department selection exists at that moment, and
                    // falls back to the session branch values unless an item past index 0 is
                    // selected.
                    DesignByBookType();
                    DateTime FirstDay = System.DateTime.Now;
                    DateTime FirstDayOfMonth = new DateTime(FirstDay.Year, FirstDay.Month, 1);

                    // The dd-MM-yyyy format is required because btnPrint_Click slices this text by
                    // fixed positions: day at 0, month at 3 and year at 6. The default range runs
                    // from the first of the current month to today.
                    txtFromDate.Text = FirstDayOfMonth.ToString("dd-MM-yyyy");
                    txtTodate.Text = System.DateTime.Now.ToString("dd-MM-yyyy");

                    FillDepartmentList();
                }
                catch
                {

                }
            }
            // Runs after the first-load block so it applies on postbacks too.
            AccessRight();
        }

        /// <summary>
        /// Each recognised BookType adds its format choices to ddlFormats, hides the sections that
        /// report does not use, and loads the lists it does use. Sections that are not hidden keep
        /// their markup visibility. An unrecognised value leaves ddlFormats empty. The third
        /// ListItem argument is the enabled flag, not the selected flag.
        /// </summary>
        private void DesignByBookType()
        {
            try
            {
              // If the route has no BookType, the exception is swallowed by the empty catch below
              // and the form keeps its markup state.
              string BookType= this.Page.RouteData.Values["BookType"].ToString();
              
                ddlFormats.Items.Clear();

                if (BookType == "UAT")
                {
                    ddlFormats.Items.Add(new ListItem("Date Wise", "D", true));
                    ddlFormats.Items.Add(new ListItem("User Wise", "U"));

                    dvEquipmentList.Visible = false;
                    dvStatus.Visible = false;
                    dvdropdwnAlarmEvent.Visible = false;
                    pnlEmail.Visible = false;
                    pnlSMS.Visible = false;

                    // UAT loads parameters but hides the equipment section, so btnPrint_Click
                    // stores no equipment for it.
                    FillParameterList();

                }
                else if (BookType == "CAT")
                {
                    ddlFormats.Items.Add(new ListItem("Date Wise", "D", true));
                    ddlFormats.Items.Add(new ListItem("User Wise", "U"));

                    dvEquipmentList.Visible = false;
                    dvParameterList.Visible = false;
                    dvStatus.Visible = false;
                    dvdropdwnAlarmEvent.Visible = false;
                    pnlEmail.Visible = false;
                    pnlSMS.Visible = false;
                    // CAT hides the parameter, equipment and order-by sections and loads no lists.
                    pnlOrderBy.Visible = false;

                }
                else if (BookType == "EAT")
                {
                    ddlFormats.Items.Add(new ListItem("Date Wise", "D", true));
                    ddlFormats.Items.Add(new ListItem("Equipment Wise", "E"));
                    ddlFormats.Items.Add(new ListItem("User Wise", "U"));

                    dvStatus.Visible = false;
                    dvdropdwnAlarmEvent.Visible = false;
                    pnlEmail.Visible = false;
                    pnlSMS.Visible = false;

                    FillParameterList();

                    FillEquipmentList();

                }
                else if (BookType == "EMAT")
                {

                    ddlFormats.Items.Add(new ListItem("Date Wise", "D", true));
                    ddlFormats.Items.Add(new ListItem("Equipment Wise", "E"));
                    // The "S" value here is what ddlFormats_SelectedIndexChanged checks to hide
                    // the email message row for EMAT.
                    ddlFormats.Items.Add(new ListItem("System Email", "S"));


                    dvParameterList.Visible = false;
                    divDepartment.Visible = false;
                    divUserName.Visible = false;
                    dvStatus.Visible = false;
                    dvdropdwnAlarmEvent.Visible = false;
                    pnlSMS.Visible = false;

                    FillEquipmentList();
                }
                else if (BookType == "SMSAT")
                {

                    ddlFormats.Items.Add(new ListItem("Date Wise", "D"));
                    ddlFormats.Items.Add(new ListItem("Equipment Wise", "E"));
                    // Same "S" value as EMAT. The email-row check in
                    // ddlFormats_SelectedIndexChanged tests only EMAT, so it does not apply here.
                    ddlFormats.Items.Add(new ListItem("System SMS", "S"));


                    dvParameterList.Visible = false;
                    divDepartment.Visible = false;
                    divUserName.Visible = false;
                    dvStatus.Visible = false;
                    dvdropdwnAlarmEvent.Visible = false;
                    pnlEmail.Visible = false;

                    FillEquipmentList();
                }
                else if (BookType == "AAT")
                {
                    ddlFormats.Items.Add(new ListItem("Date Wise", "D", true));
                    ddlFormats.Items.Add(new ListItem("Equipment Wise", "E"));
                    ddlFormats.Items.Add(new ListItem("User Wise", "U"));

                    dvStatus.Visible = false;

                    // AAT is the only type that turns the alarm-type drop-down on. btnPrint_Click
                    // stores its value only when an item past index 0 is chosen.
                    dvdropdwnAlarmEvent.Visible = true;
                    pnlEmail.Visible = false;
                    pnlSMS.Visible = false;
                    FillEquipmentList();
                    FillParameterList();
                }
                else if (BookType == "ATR")
                {
                    ddlFormats.Items.Add(new ListItem("Date Wise", "D", true));

                    dvStatus.Visible = false;

                    dvdropdwnAlarmEvent.Visible = false;
                    pnlEmail.Visible = false;
                    pnlSMS.Visible = false;
                    divUserName.Visible = false;
                    pnlOrderBy.Visible = false;

                    FillEquipmentList();
                    FillParameterList();

                }
                else if (BookType == "RAAT")
                {
                    // RAAT has a single format with value "0" and shows the status radio list,
                    // whose value btnPrint_Click stores as Status.
                    ddlFormats.Items.Add(new ListItem("Reviewed/Approved Trail", "0"));


                    dvStatus.Visible = true;
                    divDepartment.Visible = false;
                    divUserName.Visible = false;
                    dvdropdwnAlarmEvent.Visible = false;
                    dvParameterList.Visible = false;

                    pnlEmail.Visible = false;
                    pnlSMS.Visible = false;

                    FillEquipmentList();
                }

            }
            catch
            {

            }
        }
        /// <summary>
        /// Decrypts the session access string and disables printing when its character at index 5
        /// is "0". A missing session entry, or a string shorter than six characters, throws. The
        /// empty catch then leaves the button as the markup set it.
        /// </summary>
        protected void AccessRight()
        {
            try
            {
                string UACDetails = clsCryptography.Decrypt(Session["AccessRight"].ToString());

                if (UACDetails == null && UACDetails == string.Empty)
                    return;

                if (UACDetails.Substring(5, 1) == "0")
                {
                    btnPrint.Enabled = false;
                }

            }
            catch (Exception ex)
            {


            }
        }

        #region "BIND BOXES" EVENT ===============================
        /// <summary>
        /// Loads the equipment check-box list for the chosen branch or branches from the database
        /// selected by the route's DBType.
        /// </summary>
        private void FillEquipmentList()
        {
            try
            {

                CALVIVIO_DataLayer objClsDLayer = new CALVIVIO_DataLayer();
               
                List<SqlParameter> objSqlPara1;
                objSqlPara1 = new List<SqlParameter>();
                // The flags are cleared first so only the database chosen on this call is marked.
                // A DBType other than "1" or "2" leaves all three null and keeps the data layer's
                // default database name.
                Session["IsMainDatabase"] = null;
                Session["IsArchiveDatabase"] = null;
                Session["IsHistoryDatabase"] = null;



                if (this.Page.RouteData.Values["DBType"] != null)
                {
                    if (this.Page.RouteData.Values["DBType"].ToString() == "1")
                    {
                        objClsDLayer.strDBDatabaseName = objClsDLayer.strDBDatabaseName_Archive;
                        Session["IsArchiveDatabase"] = objClsDLayer.strDBDatabaseName;
                    }
                    else if (this.Page.RouteData.Values["DBType"].ToString() == "2")
                    {
                        objClsDLayer.strDBDatabaseName = objClsDLayer.strDBDatabaseName_History;
                        Session["IsHistoryDatabase"] = objClsDLayer.strDBDatabaseName;
                    }
                }
                else
                {
                    objClsDLayer.strDBDatabaseName = clsCryptography.Decrypt(ConfigurationManager.AppSettings["DBDatabaseName"].ToString());
                    Session["IsMainDatabase"] = objClsDLayer.strDBDatabaseName;
                }

                // SelectedIndex > 0 skips index 0. That is "ALL" when accessible companies exist,
                // or the default branch alone otherwise, and either case falls back to session
                // values. Example: BranchId "7" with AccessibleCompanyId "9,12" sends "7,9,12".
                if (ddlDepartmentList.SelectedIndex > 0)
                {
                    objSqlPara1.Add(objGeneralFunction.GetSqlParameter("@BranchId", ddlDepartmentList.SelectedValue, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                }
                else
                {
                    if (Session["AccessibleCompanyId"] != null)
                    {
                        if (Session["AccessibleCompanyId"].ToString() != string.Empty)
                        {
                            objSqlPara1.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString() + "," + Session["AccessibleCompanyId"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        }
                        else
                        {
                            objSqlPara1.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        }
                    }
                    else
                    {
                        objSqlPara1.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    }
                }

                // Binding uses column 1 as text and column 0 as value by position, so the
                // procedure's column order decides what is shown and what is kept.
                DataSet objDS_4_20 = objClsDLayer.GetDataSet("EquipmentMaster_Department_Populate", objSqlPara1.ToArray(), "");

                lstEquipmentList.DataSource = objDS_4_20;
                lstEquipmentList.DataTextField = objDS_4_20.Tables[0].Columns[1].ColumnName;
                lstEquipmentList.DataValueField = objDS_4_20.Tables[0].Columns[0].ColumnName;
                lstEquipmentList.DataBind();

                objDS_4_20.Dispose();
                objClsDLayer = null;




            }
            catch
            {

            }
        }

        /// <summary>
        /// Fills the parameter check-box list from a lookup procedure chosen by BookType. It is
        /// called only for UAT, EAT, AAT and ATR. Any other type leaves ProcName empty. No
        /// parameters are sent, so the list is not filtered by branch.
        /// </summary>
        private void FillParameterList()
        {
            string BookType = this.Page.RouteData.Values["BookType"].ToString();

            string ProcName = string.Empty;
            CALVIVIO_DataLayer objClsDLayer = new CALVIVIO_DataLayer();

            try
            {

                Session["IsMainDatabase"] = null;
                Session["IsArchiveDatabase"] = null;
                Session["IsHistoryDatabase"] = null;



                if (this.Page.RouteData.Values["DBType"] != null)
                {
                    if (this.Page.RouteData.Values["DBType"].ToString() == "1")
                    {
                        objClsDLayer.strDBDatabaseName = objClsDLayer.strDBDatabaseName_Archive;
                        Session["IsArchiveDatabase"] = objClsDLayer.strDBDatabaseName;
                    }
                    else if (this.Page.RouteData.Values["DBType"].ToString() == "2")
                    {
                        objClsDLayer.strDBDatabaseName = objClsDLayer.strDBDatabaseName_History;
                        Session["IsHistoryDatabase"] = objClsDLayer.strDBDatabaseName;
                    }
                }
                else
                {
                    objClsDLayer.strDBDatabaseName = clsCryptography.Decrypt(ConfigurationManager.AppSettings["DBDatabaseName"].ToString());
                    Session["IsMainDatabase"] = objClsDLayer.strDBDatabaseName;
                }


                if (BookType == "UAT")
                {
                    ProcName = "App_AuditTrail_Lookup_Populate";
                }
                else if (BookType == "EAT")
                {
                    ProcName = "EquipmentMasterAuditTrail_LookUp_Populate";
                }
                else if (BookType == "AAT" || BookType == "ATR")
                {
                    ProcName = "AlarmAuditTrail_LookUp_Populate";
                }

                List<SqlParameter> objSqlPara1;
                objSqlPara1 = new List<SqlParameter>();

                DataSet objDS_4_21 = objClsDLayer.GetDataSet(ProcName, objSqlPara1.ToArray(), "");

                lstParameterList.DataSource = objDS_4_21;
                lstParameterList.DataTextField = objDS_4_21.Tables[0].Columns[1].ColumnName;
                lstParameterList.DataValueField = objDS_4_21.Tables[0].Columns[0].ColumnName;
                lstParameterList.DataBind();
                lstParameterList.Dispose();

                objDS_4_21.Dispose();
                objClsDLayer = null;




            }
            catch
            {

            }


        }
        #endregion ==============================================

        protected void wzMain_ActiveStepChanged(object sender, EventArgs e)
        {

        }


        /// <summary>
        /// Validates the form, copies every filter into BookType-prefixed session keys, and opens
        /// the matching report window. Any exception ends the handler through the empty catch, with
        /// no window opened.
        /// </summary>
        protected void btnPrint_Click(object sender, EventArgs e)
        {
            try
            {
                int counter = 0;
                string callbackparameter = string.Empty;

                // Comma-joined values of the checked parameters, with stray leading and trailing
                // commas removed.
                string _Dd = objGeneralFunction.GetSelectedCheckBoxListValue(lstParameterList).TrimStart(',').TrimEnd(',');


                // Splitting an empty string yields one element, so no selection counts as 1.
                // Twenty-one checked items give 21, which triggers the alert below.
                counter = _Dd.Split(',').Count();

                if (counter > 20)
                {
                    objGeneralFunction.BootBoxAlert("CAN NOT SELECT MORE THAN 20 PARAMETER", this.Page);
                    return;
                }

                string BookType = this.Page.RouteData.Values["BookType"].ToString();
                Session["HeaderNote"] = string.Empty;
                // Prefixing every key with BookType gives each report type its own set of session
                // values.
                Session[BookType + "ReportName"] = lblFormTitle.Text + " " + ddlFormats.SelectedItem.Text;
                Session[BookType + "GroupBy"] = ddlFormats.SelectedValue;


                Session[BookType + "ReportType"] = string.Empty;
                Session[BookType + "ReportType"] = ddlFormats.SelectedValue;

               
                // Same branch rule as FillEquipmentList: an explicit department past index 0, else
                // BranchId plus any accessible company ids.
                if (ddlDepartmentList.SelectedIndex > 0)
                {
                    Session[BookType + "ReportBranchId"] = ddlDepartmentList.SelectedValue;
                }
                else
                {
                    if (Session["AccessibleCompanyId"] != null)
                    {
                        if (Session["AccessibleCompanyId"].ToString() != string.Empty)
                        {
                            Session[BookType + "ReportBranchId"] = Session["BranchId"].ToString() + "," + Session["AccessibleCompanyId"].ToString();
                        }
                        else
                        {
                            Session[BookType + "ReportBranchId"] = Session["BranchId"].ToString();
                        }
                    }
                    else
                    {
                        Session[BookType + "ReportBranchId"] = Session["BranchId"].ToString();
                    }
                }

                //------------------------FROM DATE-----------------------

                string d1 = txtFromDate.Text.Substring(6, 4).ToString() + "/"
                                + txtFromDate.Text.Substring(3, 2).ToString() + "/"
                                + txtFromDate.Text.Substring(0, 2).ToString() + " " + ddlFromHours.SelectedValue + ":" + ddlFromMins.SelectedValue;

                //------------------------TO DATE-----------------------

                string d2 = txtTodate.Text.Substring(6, 4).ToString() + "/"
                     + txtTodate.Text.Substring(3, 2).ToString() + "/"
                     + txtTodate.Text.Substring(0, 2).ToString() + " " + ddlToHrs.SelectedValue + ":" + ddlToMins.SelectedValue;

                // d1 and d2 (built above) reorder the dd-MM-yyyy text into yyyy/MM/dd followed by
                // the hour and minute drop-downs, parsed here by Convert.ToDateTime. Text shorter
                // than ten characters makes Substring throw, and the handler then stops silently.
                if (!IsValidDateRange(Convert.ToDateTime(d1), Convert.ToDateTime(d2)))
                {
                    objGeneralFunction.BootBoxAlert("Invalid Date Range...", this.Page);
                    return;
                }
                // Stored as the built strings, not as DateTime values.
                Session[BookType + "ReportFromDate"] = d1;

                Session[BookType + "ReportToDate"] = d2;




                // Holds the comma list filled by btnSave_Click, or whatever the user typed.
                Session[BookType + "UserList"] = txtUserName.Text.Trim();

                // Reset first so values from an earlier print do not remain when a section is
                // hidden or nothing is selected.
                Session[BookType + "EquipmentList"] = string.Empty;
                Session[BookType + "EquipmentName"] = string.Empty;
                Session[BookType + "AlarmType"] = string.Empty;

                if (lstEquipmentList.Visible)
                {
                    for (int i = 0; i < lstEquipmentList.Items.Count; i++)
                    {
                        if (lstEquipmentList.Items[i].Selected)
                        {
                            // Items[i].ToString() gives the item Text, and only the part before
                            // the first '/' is appended. Two selected items yield "A,B", built
                            // with no leading comma.
                            if (Session[BookType + "EquipmentList"] == null || Session[BookType + "EquipmentList"].ToString() == "")
                                Session[BookType + "EquipmentList"] = lstEquipmentList.Items[i].ToString().Split('/')[0].ToString();
                            else
                                Session[BookType + "EquipmentList"] = Session[BookType + "EquipmentList"].ToString() + "," + lstEquipmentList.Items[i].ToString().Split('/')[0].ToString();

                            // This key collects the item Values (column 0 of the equipment data),
                            // not the text.
                            if (Session[BookType + "EquipmentName"] == null || Session[BookType + "EquipmentName"].ToString() == "")
                                Session[BookType + "EquipmentName"] = lstEquipmentList.Items[i].Value;
                            else
                                Session[BookType + "EquipmentName"] = Session[BookType + "EquipmentName"].ToString() + "," + lstEquipmentList.Items[i].Value;
                        }
                    }
                }

                Session[BookType + "Status"] = string.Empty;
                // Only RAAT shows dvStatus, so the other types store an empty status.
                if (dvStatus.Visible) Session[BookType + "Status"] = rdbtnStatus.SelectedValue;

                Session[BookType + "FilterParameter"] = string.Empty;
                // Stored only when the list is visible. The 20-item check above ran regardless of
                // visibility.
                if (lstParameterList.Visible) Session[BookType + "FilterParameter"] = objGeneralFunction.GetSelectedCheckBoxListNameReportBulder(lstParameterList);

                Session[BookType + "ReviewApproveType"] =string.Empty;

                // Index 0 of the alarm drop-down leaves AlarmType empty.
                if (ddlAlarmType.SelectedIndex > 0)
                {
                    Session[BookType + "AlarmType"] = ddlAlarmType.SelectedValue;
                }

                Session[BookType + "ReviewApproveType"] = "1";

                Session[BookType + "EmailStatus"] = string.Empty;
                Session[BookType + "EmailMsg"] = string.Empty;
                Session[BookType + "EmailSubject"] = string.Empty;
                Session[BookType + "EmailToAddress"] = string.Empty;

                // dvEmailMsg.Visible is the server-side flag, not the CSS class set in
                // ddlFormats_SelectedIndexChanged. The message is therefore captured even when
                // that row is hidden in the browser.
                if (pnlEmail.Visible)
                {
                    Session[BookType + "EmailStatus"] = rdbtnEmailStatus.SelectedValue;
                    if (dvEmailMsg.Visible) Session[BookType + "EmailMsg"] = txtEmailMsg.Text;
                    Session[BookType + "EmailSubject"] = txtEmailSubject.Text;
                    Session[BookType + "EmailToAddress"] = txtEmailAddress.Text;
                }


                Session[BookType + "SMSStatus"] = string.Empty;
                Session[BookType + "SMSMsg"] = string.Empty;
                if (pnlSMS.Visible)
                {
                    Session[BookType + "SMSStatus"] = rdbtnSMSStatus.SelectedValue;
                    Session[BookType + "SMSMsg"] = txtSMSMsg.Text;
                }

                // Defaults to "0". Only a choice past the first radio item overrides it.
                Session[BookType + "OrderBy"] = "0";
                if (rdBtnOrderBy.SelectedIndex > 0) Session[BookType + "OrderBy"] = rdBtnOrderBy.SelectedValue;


                // ScriptManager registration makes window.open run after the partial postback
                // inside the update panel. The relative page name resolves against the current
                // URL. Only one branch runs, so the shared "windowKey" never clashes.
                if (this.Page.RouteData.Values["BookType"].ToString() == "UAT")
                    ScriptManager.RegisterClientScriptBlock(this.Page, this.Page.GetType(), "windowKey", "window.open('UserAuditTrailPdfReport');", true);

                else if (this.Page.RouteData.Values["BookType"].ToString() == "EAT")
                    ScriptManager.RegisterClientScriptBlock(this.Page, this.Page.GetType(), "windowKey", "window.open('EquipmentAuditTrailPdfReport');", true);

                else if (this.Page.RouteData.Values["BookType"].ToString() == "EMAT")
                    ScriptManager.RegisterClientScriptBlock(this.Page, this.Page.GetType(), "windowKey", "window.open('EmailAuditTrailPdfReport');", true);
                else if (this.Page.RouteData.Values["BookType"].ToString() == "SMSAT")
                    ScriptManager.RegisterClientScriptBlock(this.Page, this.Page.GetType(), "windowKey", "window.open('SMSAuditTrailPdfReport');", true);
                else if (this.Page.RouteData.Values["BookType"].ToString() == "AAT")
                    ScriptManager.RegisterClientScriptBlock(this.Page, this.Page.GetType(), "windowKey", "window.open('AlarmAuditTrailPdfReport');", true);
                else if (this.Page.RouteData.Values["BookType"].ToString() == "ATR")
                    ScriptManager.RegisterClientScriptBlock(this.Page, this.Page.GetType(), "windowKey", "window.open('AlarmLogTrendPdfReport');", true);
                else if (this.Page.RouteData.Values["BookType"].ToString() == "RAAT")
                    ScriptManager.RegisterClientScriptBlock(this.Page, this.Page.GetType(), "windowKey", "window.open('ReviewedApprovedAuditTrailPdfReport');", true);
                else if (this.Page.RouteData.Values["BookType"].ToString() == "CAT")
                    ScriptManager.RegisterClientScriptBlock(this.Page, this.Page.GetType(), "windowKey", "window.open('CombinedAuditTrailPdfReport');", true);

              
            }


            catch
            {

            }



        }




        /// <summary>
        /// Accepts a span of at most 365 days when both years have 365 days, and at most 366
        /// otherwise.
        /// </summary>
        protected bool IsValidDateRange(DateTime FromDate, DateTime ToDate)
        {
            bool IsValid = false;
            try
            {
                DateTime FromYearDec = new DateTime(FromDate.Year, 12, 31);
                DateTime FromYearJan = new DateTime(FromDate.Year, 1, 1);
                TimeSpan FromYearDaysTS = FromYearDec - FromYearJan;

                // December 31 minus January 1 is 364 or 365 days, so adding one gives the year
                // length, 365 or 366.
                int FromYearDays = FromYearDaysTS.Days + 1;

                DateTime ToYearDec = new DateTime(ToDate.Year, 12, 31);
                DateTime ToYearJan = new DateTime(ToDate.Year, 1, 1);
                TimeSpan ToYearDaysTS = ToYearDec - ToYearJan;

                int ToYearDays = ToYearDaysTS.Days + 1;
                // Math.Abs lets a reversed range pass. TimeSpan.Days drops partial days, so 365
                // days and 23 hours counts as 365.
                float days = Convert.ToSingle(Math.Abs((FromDate - ToDate).Days).ToString());

                // Example: FromYearDays 365 and ToYearDays 366 use the 366 limit, so a 366-day
                // span passes and a 367-day span fails.
                if (FromYearDays == 365 && ToYearDays == 365)
                {
                    if (days <= 365)
                    {
                        IsValid = true;
                    }
                }
                else
                {
                    if (days <= 366)
                    {
                        IsValid = true;
                    }
                }

                return IsValid;
            }
            catch
            {
                // Any exception reports the range as invalid.
                return IsValid;

            }
        }
        /// <summary>
        /// Toggles the email message row with a CSS class, so it is hidden in the browser while
        /// dvEmailMsg.Visible stays unchanged.
        /// </summary>
        protected void ddlFormats_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.Page.RouteData.Values["BookType"].ToString() == "EMAT" && ddlFormats.SelectedValue == "S")
                dvEmailMsg.Attributes.Add("class", "hidden");
            else
                dvEmailMsg.Attributes.Add("class", "row");
        }
        

        /// <summary>
        /// Reloads the equipment list so it matches the newly chosen department.
        /// </summary>
        protected void ddlDepartmentList_SelectedIndexChanged(object sender, EventArgs e)
        {
            FillEquipmentList();
        }
        /// <summary>
        /// Clears only the parameter selection; the list items stay.
        /// </summary>
        protected void btnlstParameterListRefresh_Click(object sender, EventArgs e)
        {
            lstParameterList.ClearSelection();
        }
        /// <summary>
        /// Clears only the equipment selection; the list items stay.
        /// </summary>
        protected void btnlstEquipmentList_Click(object sender, EventArgs e)
        {
            lstEquipmentList.ClearSelection();
        }
        private void SelectedIndexChanged(object sender, User_Controls.ucDropDown.DropDownChangeArgs e)
        {

        }
        /// <summary>
        /// Fills the department drop-down from the accessible-company procedure and the session
        /// default branch.
        /// </summary>
        protected void FillDepartmentList()
        {
            CALVIVIO_DataLayer objClsDLayer = new CALVIVIO_DataLayer();

            try
            {
                ddlDepartmentList.Items.Clear();
                DataSet ds = new DataSet();
                List<SqlParameter> objSqlParameter;
                objSqlParameter = new List<SqlParameter>();




                    // Both session values are sent as text: the accessible ids as a list of up to
                    // 1000 characters, and the current branch as CompanyId.
                    objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@AccessibleCompanyIds", Session["AccessibleCompanyId"].ToString(), SqlDbType.NVarChar, 1000, ParameterDirection.Input));
                    objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["BranchId"].ToString(), SqlDbType.NVarChar, 50, ParameterDirection.Input));
                    ds = objClsDLayer.GetDataSet("App_Company_Accesible_List", objSqlParameter.ToArray(), "");

                    if (Session["AccessibleCompanyId"] != null)
                    {
                        if (Session["AccessibleCompanyId"].ToString() != string.Empty)
                        {
                            // "ALL" with value "0" sits at index 0, which is why the SelectedIndex
                            // > 0 checks elsewhere treat it as no explicit department.
                            ddlDepartmentList.Items.Add(new ListItem("ALL", "0", true));
                            ddlDepartmentList.Items.Add(new ListItem(Session["DefaultBranchName"].ToString(), Session["DefaultBranchId"].ToString(), true));
                            for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                            {

                                ddlDepartmentList.Items.Add(new ListItem(ds.Tables[0].Rows[i]["BranchName"].ToString(), ds.Tables[0].Rows[i]["BranchId"].ToString(), true));
                            }



                        }
                        else
                        {
                            // With no accessible companies, the default branch alone sits at index
                            // 0, so it too counts as no explicit department elsewhere.
                            ddlDepartmentList.Items.Add(new ListItem(Session["DefaultBranchName"].ToString(), Session["DefaultBranchId"].ToString(), true));


                        }

                    }
                    else
                    {
                        ddlDepartmentList.Items.Add(new ListItem(Session["DefaultBranchName"].ToString(), Session["DefaultBranchId"].ToString(), true));
                    }

                    ds.Dispose();
                    objSqlParameter.Clear();

                



            }
            catch
            {

            }
        }


        #region UserList ==============

        /// <summary>
        /// Loads users for the chosen department or accessible branches into the modal grid, using
        /// the same DBType database choice as the list loaders.
        /// </summary>
        public void BindUserList()
        {
            CALVIVIO_DataLayer DBConnection = new CALVIVIO_DataLayer();
            List<SqlParameter> _objParameter = new List<SqlParameter>();
            DataSet objDS = new DataSet();

            try
            {

                DBConnection = new CALVIVIO_DataLayer();
                _objParameter = new List<SqlParameter>();
                objDS = new DataSet();

                Session["IsMainDatabase"] = null;
                Session["IsArchiveDatabase"] = null;
                Session["IsHistoryDatabase"] = null;



                if (this.Page.RouteData.Values["DBType"] != null)
                {
                    if (this.Page.RouteData.Values["DBType"].ToString() == "1")
                    {
                        DBConnection.strDBDatabaseName = DBConnection.strDBDatabaseName_Archive;
                        Session["IsArchiveDatabase"] = DBConnection.strDBDatabaseName;
                    }
                    else if (this.Page.RouteData.Values["DBType"].ToString() == "2")
                    {
                        DBConnection.strDBDatabaseName = DBConnection.strDBDatabaseName_History;
                        Session["IsHistoryDatabase"] = DBConnection.strDBDatabaseName;
                    }
                }
                else
                {
                    DBConnection.strDBDatabaseName = clsCryptography.Decrypt(ConfigurationManager.AppSettings["DBDatabaseName"].ToString());
                    Session["IsMainDatabase"] = DBConnection.strDBDatabaseName;
                }



                // When no department past index 0 is chosen and AccessibleCompanyId is null, no
                // @CompanyId parameter is added at all.
                if (ddlDepartmentList.SelectedIndex > 0)
                {
                    _objParameter.Add(objGeneralFunction.GetSqlParameter("@CompanyId", ddlDepartmentList.SelectedValue, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                }
                else
                {
                    if (Session["AccessibleCompanyId"] != null)
                    {
                        if (Session["AccessibleCompanyId"].ToString() != string.Empty)
                        {
                            _objParameter.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["BranchId"] + "," + Session["AccessibleCompanyId"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                        }
                        else
                        {
                            _objParameter.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["BranchId"], SqlDbType.NVarChar, 100, ParameterDirection.Input));

                        }
                    }

                }


                // The grid binds to the first table of the returned DataSet. Cell 1 is decrypted
                // per row in grdUserList_RowDataBound.
                objDS = DBConnection.GetDataSet("App_Users_Department_Populate", _objParameter.ToArray(), "");
                grdUserList.DataSource = objDS;
                grdUserList.DataBind();
            }
            catch
            {

            }
        }

        /// <summary>
        /// Converting Encode Value in Grid view User id to Decode  
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void grdUserList_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            // Decrypting here means the grid shows plain text, and btnSave_Click reads that same
            // decrypted text from cell 1.
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                e.Row.Cells[1].Text = clsCryptography.Decrypt(e.Row.Cells[1].Text);

            }
        }

        /// <summary>
        /// Copies the cell-1 text of each checked grid row into txtUserName as a comma list, which
        /// btnPrint_Click stores as UserList.
        /// </summary>
        protected void btnSave_Click(object sender, EventArgs e)
        {
            try
            {
                txtUserName.Text = string.Empty; ;
                // Example: rows holding "u1" and "u3" checked give "u1,u3,", and the trailing
                // comma is trimmed below. No checked rows leave the box empty.
                for (int i = 0; i < grdUserList.Rows.Count; i++)
                {
                    CheckBox chkSelect = (CheckBox)grdUserList.Rows[i].FindControl("chkRecordId");
                    if (chkSelect.Checked)
                    {
                        txtUserName.Text += grdUserList.Rows[i].Cells[1].Text + ",";
                    }
                }

                txtUserName.Text = txtUserName.Text.TrimEnd(','); ;
            }
            catch
            { }
        }

        /// <summary>
        /// Binding before Show makes the modal open with a fresh list for the current department.
        /// </summary>
        protected void lbtUserList_Click1(object sender, EventArgs e)
        {
            BindUserList();
            modUserList.Show();
        }
        protected void cbxSelectParameterList_CheckedChanged(object sender, EventArgs e)
        {
            // Sets every parameter item to match the select-all box, so unchecking it clears them
            // all.
            if (cbxSelectParameterList.Checked)
                lstParameterList.Items.Cast<ListItem>().Select(i => i).ToList<ListItem>().ForEach(i => i.Selected = true);
            else
                lstParameterList.Items.Cast<ListItem>().Select(i => i).ToList<ListItem>().ForEach(i => i.Selected = false);
        }
        protected void cbxlstEquipmentList_CheckedChanged(object sender, EventArgs e)
        {
            // Sets every equipment item to match the select-all box, in the same way as the
            // parameter list.
            if (cbxlstEquipmentList.Checked)
                lstEquipmentList.Items.Cast<ListItem>().Select(i => i).ToList<ListItem>().ForEach(i => i.Selected = true);
            else
                lstEquipmentList.Items.Cast<ListItem>().Select(i => i).ToList<ListItem>().ForEach(i => i.Selected = false);
        }


        #endregion
    }
}
