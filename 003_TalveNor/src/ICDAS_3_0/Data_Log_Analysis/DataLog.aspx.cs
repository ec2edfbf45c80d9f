/*
 * Lets a user view, chart, print and sign off logged sensor data for one piece of equipment. The
 * BookType route value decides which controls are shown or locked, which review/approve filter is
 * sent to the report query, and which report route opens. On first load the page sets a default
 * date range and fills the equipment list. Picking equipment loads its log date span and builds
 * the parameter-type list, and for RVDL and AVDL it presets the dates from the pending logs. Print
 * stores report settings in Session keyed by book type and opens a report window; Graph draws a
 * chart image from EquipmentMasterLog's result; Save checks credentials before posting a review or
 * approval. The optional DBType route value picks a main, archive or history database name, and
 * Session flags record that choice around the equipment, log and report reads.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using System.Net.Mail;
using System.Configuration;
using System.Web.UI.DataVisualization.Charting;
using System.Data.SqlClient;
using System.IO;
using iTextSharp.text.pdf;
using System.Data.OleDb;
using System.Drawing;
using System.Drawing.Imaging;
using System.Web.UI.HtmlControls;
using System.Globalization;
using System.Web.Script.Serialization;



namespace TalveNor.ICDAS_3_0.Data_Log_Analysis
{
    public partial class DataLog : System.Web.UI.Page
    {
        /// <summary>
        /// Shared helper used for the form title, for building SQL parameters and for alert
        /// scripts. A new instance is created with each request's page object.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();
        protected void Page_Load(object sender, EventArgs e)
        {
            // Set on every request, postbacks included, because Page_Load runs before click
            // handlers and ReviewApprove, btnPrint_Click and ddlEquipment_SelectedIndexChanged
            // build titles and messages from lblFormTitle.Text.
            lblFormTitle.Text = objGeneralFunction.GetFormTitle();

            if (!IsPostBack)
            {
                // Only on first load: the range runs from the first day of the current month to
                // today, written as dd-MM-yyyy. Every Substring-based date conversion on this page
                // expects that layout. Only the date text is kept; hour and minute come from the
                // drop-downs.
                DateTime currentTime = DateTime.Now;
                DateTime firstDayOfMonth = new DateTime(currentTime.Year, currentTime.Month, 1);
                txtFromDate.Text = firstDayOfMonth.ToString("dd-MM-yyyy");
                txtTodate.Text = DateTime.Now.ToString("dd-MM-yyyy");

                // Equipment_Populate binds the list with a placeholder at index 0, which later
                // handlers treat as no equipment chosen. DesignByBookType then fills the report
                // types and locks date controls according to BookType.
                Equipment_Populate();
                DesignByBookType();
            }
            
            // Runs on every request, after any first-load setup. ddlEquipment_SelectedIndexChanged
            // re-enables Print and Graph later in the same request, so it calls AccessRight again
            // to reapply the limits.
            AccessRight();
            // Page_Load runs after posted values are loaded and before click handlers, so this
            // overwrites whatever was typed. CheckUserPassword therefore starts from the session's
            // LoginName, and a missing LoginName entry throws here.
            txtUsername.Text = Session["LoginName"].ToString();
        }

        /// <summary>
        /// Decrypts the session's rights string and treats single characters as flags. A '0' at
        /// index 5 disables Print and Graph, and a '0' at index 3 disables Save. A null or empty
        /// result leaves every button as it is. A string shorter than six characters throws at the
        /// first Substring, and the catch then leaves all buttons unchanged, Save included.
        /// </summary>
        protected void AccessRight()
        {
            try
            {
                var HR = clsCryptography.Decrypt(Session["AccessRight"].ToString());

                if (HR == null || HR == string.Empty)
                {
                    return;
                }
                // For example, a rights string whose sixth character is '0' and fourth is '1'
                // disables the two report buttons but keeps Save enabled; the two checks are
                // independent.
                if (HR.Substring(5, 1) == "0")
                {
                    btnPrint.Enabled = false;
                    btnGraph.Enabled = false;
                }
                if (HR.Substring(3, 1) == "0")
                    btnSave.Enabled = false;
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// The review or approval is posted only when CheckUserPassword returns true. That method
        /// shows its own alert for a wrong password or a failed validation, but returns false
        /// silently when either box is empty.
        /// </summary>
        protected void btnSave_Click(object sender, EventArgs e)
        {
            if (CheckUserPassword())
            {
                ReviewApprove();
            }
        }

        #region--ReviewApprove

        /// <summary>
        /// Posts a review or an approval for the selected equipment over the chosen date range
        /// through a stored procedure. It reads the output message and id, and on success reloads
        /// the pending-log state so the date controls move on. Any exception, such as a malformed
        /// date box or a missing route or session value, is caught, and nothing is posted or shown.
        /// </summary>
        private void ReviewApprove()
        {
            string ReviewApprove = string.Empty;

            try
            {

                // RVDL posts 'R'; every other book type, AVDL included, posts 'A'.
                if (Page.RouteData.Values["BookType"].ToString() == "RVDL")
                    ReviewApprove = "R";
                else
                    ReviewApprove = "A";

                // Reorders the dd-MM-yyyy text to yyyy/MM/dd and appends the hour and minute
                // drop-down values. For example, 'DD-MM-YYYY' with 08 and 30 becomes 'YYYY/MM/DD
                // 08:30'. Text shorter than ten characters makes Substring throw, and the catch
                // ends the method.
                string fromDate = txtFromDate.Text.Substring(6, 4).ToString() + "/" + txtFromDate.Text.Substring(3, 2).ToString() + "/" + txtFromDate.Text.Substring(0, 2).ToString() + " " + ddlFromHours.SelectedValue + ":" + ddlFromMins.SelectedValue;
                string toDate = txtTodate.Text.Substring(6, 4).ToString() + "/" + txtTodate.Text.Substring(3, 2).ToString() + "/" + txtTodate.Text.Substring(0, 2).ToString() + " " + ddlToHrs.SelectedValue + ":" + ddlToMins.SelectedValue;

                string sMessage = string.Empty;
                long iReturn = 0;

                List<SqlParameter> paramList = new List<SqlParameter>();

                // The data-layer object is used as constructed. Unlike the read paths, no DBType
                // database choice is applied before this call.
                CALVIVIO_DataLayer objclsdataaccess = new CALVIVIO_DataLayer();

                paramList.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                paramList.Add(objGeneralFunction.GetSqlParameter("@Equipment", ddlEquipment.SelectedValue, SqlDbType.BigInt, 0, ParameterDirection.Input));
                // The log type is fixed to 'D' on this page, and the review/approve flag goes in
                // the next parameter.
                paramList.Add(objGeneralFunction.GetSqlParameter("@LogType", "D", SqlDbType.VarChar, 3, ParameterDirection.Input));
                paramList.Add(objGeneralFunction.GetSqlParameter("@ReviewedApproved", ReviewApprove, SqlDbType.VarChar, 5, ParameterDirection.Input));

                // The signer is taken from the session login name, not from the text box.
                paramList.Add(objGeneralFunction.GetSqlParameter("@sssUserId", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                paramList.Add(objGeneralFunction.GetSqlParameter("@FromDate", fromDate, SqlDbType.DateTime, 0, ParameterDirection.Input));
                paramList.Add(objGeneralFunction.GetSqlParameter("@ToDate", toDate, SqlDbType.DateTime, 0, ParameterDirection.Input));
                // The comment comes from an HTML textarea, so it is read through InnerText; the
                // parameter is sized at 255 characters.
                paramList.Add(objGeneralFunction.GetSqlParameter("@LoginComments", txtComments.InnerText.ToString(), SqlDbType.NVarChar, 255, ParameterDirection.Input));

                // Both output parameters are declared with the locals' starting values. ExecuteSP
                // then returns their results through the out arguments, overwriting sMessage and
                // iReturn.
                paramList.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", sMessage, SqlDbType.NVarChar, 255, ParameterDirection.Output));
                paramList.Add(objGeneralFunction.GetSqlParameter("@ReturnId", iReturn, SqlDbType.BigInt, 0, ParameterDirection.Output));

                objclsdataaccess.ExecuteSP("EquipmentMasterLogReviewApprove_Manage", paramList.ToArray(), out sMessage, out iReturn);

                // A positive ReturnId counts as success; zero or less only shows the returned
                // message. On success the equipment change handler is re-run with null arguments,
                // so for RVDL and AVDL it reloads the earliest, and for AVDL the latest, pending
                // log time, or switches to the no-pending view.
                if (iReturn > 0)
                {
                    objGeneralFunction.BootBoxAlert(sMessage, this.Page);
                    ddlEquipment_SelectedIndexChanged(null, null);

                    // After a review, the To end is moved to today at 23:59. For RVDL the
                    // equipment handler only refills the From end, so the To end would otherwise
                    // keep its previous value.
                    if (ReviewApprove == "R")
                    {
                        txtTodate.Text = DateTime.Now.ToString("dd-MM-yyyy");
                        ddlToHrs.SelectedValue = "23";
                        ddlToMins.SelectedValue = "59";
                    }
                }
                else
                {
                    objGeneralFunction.BootBoxAlert(sMessage, this.Page);
                }
            }
            catch
            {
            }
        }
        #endregion--

        /// <summary>
        /// Returns true only when both boxes are filled and the password passes one of two checks.
        /// For sessions with LoginType '1', unless the name is 'admin', the encrypted password is
        /// compared with the encrypted value held in Session. Otherwise the encrypted name and
        /// password go to the login-validation procedure, and a positive ReturnId means success.
        /// </summary>
        private bool CheckUserPassword()
        {
            bool bChecked = false;
            List<SqlParameter> paramList = new List<SqlParameter>();

            CALVIVIO_DataLayer objclsdataaccess = new CALVIVIO_DataLayer();

            string sMessage = string.Empty;
            long iReturn = 0;


            // Uses the non-short-circuit &, so both comparisons run. If either box is empty the
            // method returns false without any alert.
            if (txtUsername.Text != "" & txtPassword.Text != "")
            {
                // Because Page_Load refills txtUsername from the session, the 'admin' case depends
                // on who is logged in rather than on what was typed.
                if (Session["LoginType"].ToString() == "1" && txtUsername.Text != "admin")
                {
                    // This compares ciphertexts, so a match needs Encrypt to produce the same
                    // output each time for the same input.
                    if (Session["LDAPLoginPassword"].ToString() != clsCryptography.Encrypt(txtPassword.Text))
                    {
                        objGeneralFunction.BootBoxAlert("INVALID LOGIN PASSWORD", this.Page);
                        bChecked = false;
                    }
                    else
                    {
                        bChecked = true;
                    }
                }
                else
                {
                    string LoginName = txtUsername.Text;
                    string LoginPassword = txtPassword.Text;

                    // A fresh list replaces the one created at the top of the method. That first
                    // list is not filled on the LoginType '1' path either.
                    paramList = new List<SqlParameter>();

                    paramList.Add(objGeneralFunction.GetSqlParameter("@txtValidateLoginName", clsCryptography.Encrypt(LoginName), SqlDbType.NVarChar, 50, ParameterDirection.Input));
                    paramList.Add(objGeneralFunction.GetSqlParameter("@txtLoginPassword", clsCryptography.Encrypt(LoginPassword), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    paramList.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.VarChar, 255, ParameterDirection.Output));
                    paramList.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));
                    DataSet dsUser = new DataSet();

                    objclsdataaccess = new CALVIVIO_DataLayer();

                    objclsdataaccess.ExecuteSP("UserMaster_LoginValidation", paramList.ToArray(), out sMessage, out iReturn);

                    // Only a positive id from the procedure passes; otherwise its message is shown
                    // and bChecked stays false.
                    if (iReturn > 0)
                    {
                        bChecked = true;
                    }
                    else
                    {
                        objGeneralFunction.BootBoxAlert(sMessage, this.Page);
                    }
                }
            }

            return bChecked;
        }

        #region--Methods

        /// <summary>
        /// Fills ddlReportType and sets which date and time controls can be edited, based on the
        /// BookType route value. A missing BookType throws inside the try, and the catch leaves the
        /// controls as they were.
        /// </summary>
        private void DesignByBookType()
        {
            try
            {
                // dvValidation starts visible and each recognised book type hides it. An
                // unrecognised BookType leaves it visible and ddlReportType empty.
                dvValidation.Visible = true;                
                string bookType = Page.RouteData.Values["BookType"].ToString();
                ddlReportType.Items.Clear();

                // VDL, VRDL and VADL offer both report types. btnPrint_Click turns SelectedValue
                // '1' into the summary report title and stores the value as the log type.
                if (bookType == "VDL" || bookType == "VRDL" || bookType == "VADL")
                {
                    ddlReportType.Items.Add(new ListItem("Data Log", "0"));
                    ddlReportType.Items.Add(new ListItem("Data Log Summary", "1"));

                    ddlReportType.DataBind();
                    ddlReportType.SelectedIndex = 0;
                    dvValidation.Visible = false;
                }
                else if (bookType == "RVDL")
                {
                    // RVDL locks the From date and time because ddlEquipment_SelectedIndexChanged
                    // fills them from the earliest pending log. The To end stays editable, and the
                    // Graph button is hidden.
                    ddlReportType.Items.Add(new ListItem("Data Log", "0"));

                    txtFromDate.Enabled = false;
                    ddlFromHours.Enabled = false;
                    ddlFromMins.Enabled = false;
                    btnGraph.Visible = false;
                    dvValidation.Visible = false;
                }
                else if (bookType == "AVDL")
                {
                    // AVDL locks both ends of the range, which ddlEquipment_SelectedIndexChanged
                    // fills from the earliest and latest pending log times it loads.
                    ddlReportType.Items.Add(new ListItem("Data Log", "0"));

                    txtFromDate.Enabled = false;
                    txtTodate.Enabled = false;
                    ddlFromHours.Enabled = false;
                    ddlFromMins.Enabled = false;
                    ddlToHrs.Enabled = false;
                    ddlToMins.Enabled = false;
                    btnGraph.Visible = false;
                    dvValidation.Visible = false;
                }
            }
            catch { }

        }

        /// <summary>
        /// Chooses the database for the current route and records the choice in Session. The
        /// data-layer object is local, so only the Session entries outlast the call. All three
        /// flags are cleared first and then at most one is set: DBType '1' sets the archive name,
        /// '2' the history name, and a missing DBType the decrypted configured name. Any other
        /// DBType value leaves all three null.
        /// </summary>
        private void CheckDB()
        {
            CALVIVIO_DataLayer objclsdataaccess = new CALVIVIO_DataLayer();
            Session["IsMainDatabase"] = null;
            Session["IsArchiveDatabase"] = null;
            Session["IsHistoryDatabase"] = null;

            if (Page.RouteData.Values["DBType"] != null)
            {
                if (Page.RouteData.Values["DBType"].ToString() == "1")
                {
                    objclsdataaccess.strDBDatabaseName = objclsdataaccess.strDBDatabaseName_Archive;
                    Session["IsArchiveDatabase"] = objclsdataaccess.strDBDatabaseName;
                }
                else if (Page.RouteData.Values["DBType"].ToString() == "2")
                {
                    objclsdataaccess.strDBDatabaseName = objclsdataaccess.strDBDatabaseName_History;
                    Session["IsHistoryDatabase"] = objclsdataaccess.strDBDatabaseName;
                }
            }
            else
            {
                objclsdataaccess.strDBDatabaseName = clsCryptography.Decrypt(ConfigurationManager.AppSettings["DBDatabaseName"].ToString());
                Session["IsMainDatabase"] = objclsdataaccess.strDBDatabaseName;

            }
        }
        #endregion

        #region--Events Controls

        /// <summary>
        /// Validates the selection, makes sure the report query returns rows, stores the report
        /// settings in Session and opens the report route for the current book type in a new
        /// window. Exceptions are caught and nothing is opened.
        /// </summary>
        protected void btnPrint_Click(object sender, EventArgs e)
        {
            try
            {
                // CheckDB sets the Session database flags before EquipmentMasterLog reads data.
                // Unlike btnGraph_Click, this handler does not clear the flags afterwards.
                CheckDB();
               
                if (ddlEquipment.SelectedIndex == 0)
                {
                    objGeneralFunction.BootBoxAlert("PLEASE SELECT EQUIPMENT", this.Page);                    
                    return;
                }
               
                // EquipmentMasterLog returns an empty DataSet when its query throws, so zero
                // tables and zero rows both count as no data. Each of these two checks runs the
                // report query separately.
                if (EquipmentMasterLog().Tables.Count == 0)
                {
                    objGeneralFunction.BootBoxAlert("NO DATA AVAILABLE", this.Page);                                      
                    return;
                }

                if (EquipmentMasterLog().Tables[0].Rows.Count==0)
                {
                    objGeneralFunction.BootBoxAlert("NO DATA AVAILABLE", this.Page);
                    return;
                }

                // For the review and approve book types this shows dvValidation, which
                // DesignByBookType and ddlEquipment_SelectedIndexChanged hide for them.
                if (Page.RouteData.Values["BookType"].ToString() == "RVDL" || Page.RouteData.Values["BookType"].ToString() == "AVDL")
                {
                    dvValidation.Visible = true;
                }

                string bookType = Page.RouteData.Values["BookType"].ToString();

                // Same dd-MM-yyyy to 'yyyy/MM/dd HH:mm' conversion as in ReviewApprove, using the
                // current drop-down times.
                string fromDate = txtFromDate.Text.Substring(6, 4).ToString() + "/" + txtFromDate.Text.Substring(3, 2).ToString() + "/" + txtFromDate.Text.Substring(0, 2).ToString() + " " + ddlFromHours.SelectedValue + ":" + ddlFromMins.SelectedValue;
                string toDate = txtTodate.Text.Substring(6, 4).ToString() + "/" + txtTodate.Text.Substring(3, 2).ToString() + "/" + txtTodate.Text.Substring(0, 2).ToString() + " " + ddlToHrs.SelectedValue + ":" + ddlToMins.SelectedValue;

                // Keys are prefixed with the book type, for example VDLEquipment or
                // RVDLReportFromDate, so settings for different book types sit side by side in
                // Session. The EquipmentName entry holds the ListItem object itself, not its text.
                Session[bookType + "Equipment"] = ddlEquipment.SelectedValue;
                Session[bookType + "EquipmentName"] = ddlEquipment.SelectedItem;
                Session[bookType + "ReportFromDate"] = fromDate;
                Session[bookType + "ReportToDate"] = toDate;
                Session[bookType + "Duration"] = ddlDuration.SelectedValue;
                Session[bookType + "ParameterType"] = ddlParameterType.SelectedValue;
                // Report type '1' gives a title ending in 'Log Summary Report'; any other value
                // gives the title plus 'Report'.
                if (ddlReportType.SelectedValue == "1")
                    Session[bookType + "ReportType"] = lblFormTitle.Text + " Log Summary Report";
                else
                    Session[bookType + "ReportType"] = lblFormTitle.Text + " Report";
                Session[bookType + "LogType"] = ddlReportType.SelectedValue;

                // Each of the five book types opens its own report route through a client script
                // registered under 'windowKey'. Any other BookType opens nothing, although the
                // Session entries are still written.
                if (Page.RouteData.Values["BookType"].ToString() == "VDL")
                    ScriptManager.RegisterClientScriptBlock(this.Page, this.Page.GetType(), "windowKey", "window.open('ViewDataLogPdfReport');", true);
                else if (Page.RouteData.Values["BookType"].ToString() == "VRDL")
                    ScriptManager.RegisterClientScriptBlock(this.Page, this.Page.GetType(), "windowKey", "window.open('ViewReviewedDataLogPdfReport');", true);
                else if (Page.RouteData.Values["BookType"].ToString() == "VADL")
                    ScriptManager.RegisterClientScriptBlock(this.Page, this.Page.GetType(), "windowKey", "window.open('ViewApprovedDataLogPdfReport');", true);

                else if (Page.RouteData.Values["BookType"].ToString() == "RVDL")
                    ScriptManager.RegisterClientScriptBlock(this.Page, this.Page.GetType(), "windowKey", "window.open('ReviewDataLogPdfReport');", true);
                else if (Page.RouteData.Values["BookType"].ToString() == "AVDL")
                    ScriptManager.RegisterClientScriptBlock(this.Page, this.Page.GetType(), "windowKey", "window.open('ApproveDataLogPdfReport');", true);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Needs a chosen equipment, fetches the log through EquipmentMasterLog and passes it to
        /// BindGraph only when the first table has rows. Also runs from btnRefresh_Click and
        /// btnReset_Click with null arguments. After any fetch, the three Session database flags
        /// set by CheckDB and EquipmentMasterLog are cleared again, whether or not a chart was
        /// drawn.
        /// </summary>
        protected void btnGraph_Click(object sender, EventArgs e)
        {
            CheckDB();
            if (ddlEquipment.SelectedIndex == 0)
            {
                objGeneralFunction.BootBoxAlert("SELECT EQUIPMENT TO VIEW GRAPH!!!", this.Page);               
            }
            else
            {

                DataSet dsEquipment = new DataSet();
                dsEquipment = EquipmentMasterLog();
                if (dsEquipment.Tables.Count > 0)
                {
                    if (dsEquipment.Tables[0].Rows.Count > 0)
                    {
                        BindGraph(dsEquipment);
                    }
                    else
                    {
                        objGeneralFunction.BootBoxAlert("NO DATA AVAILABLE", this.Page);                                               
                    }
                }
                else
                {
                    objGeneralFunction.BootBoxAlert("NO DATA AVAILABLE", this.Page);
                   
                }
                Session["IsMainDatabase"] = null;
                Session["IsArchiveDatabase"] = null;
                Session["IsHistoryDatabase"] = null;
            }
        }

        /// <summary>
        /// Builds a line chart from the log data and saves it as a PNG shown in imgChart. Table 0
        /// must supply LogDateTime, ParameterNo, 'Equipment Type', SensorValue1..n and
        /// SensorLowerValue1/SensorUpperValue1. Table 2 must have a row for each plotted parameter
        /// name, with an HTML colour in its fourth column. Series are bound by column name, and the
        /// data comes from DataSource, which is set near the end.
        /// </summary>
        private void BindGraph(DataSet myDataset)
        {
            // The log panel is hidden and the graph panel shown before drawing, so they stay
            // swapped even if drawing fails; btnBack_Click swaps them back.
            dtLogPnl.Visible = false;
            pnlGraph.Visible = true;


            Chart myChart = new Chart();
            ChartArea ChartArea = new ChartArea("MainArea");

            myChart.Height = new Unit(370);
            myChart.Width = new Unit(720);

            try
            {
                // Titles are drawn only when the first chkHeader item is selected. They show the
                // company, the equipment, and the LogDateTime of the first and last rows, so the
                // span shown relies on the rows arriving in time order.
                if (chkHeader.SelectedIndex == 0)
                {
                    try
                    {

                        myChart.Titles.Add("MyGraphTittles1");
                        myChart.Titles.Add("MyGraphTittles2");

                        myChart.Titles[0].Text = "Company Name: " + Session["CompanyName"].ToString() + " Equipment Name: " + ddlEquipment.SelectedItem.ToString();
                        myChart.Titles[1].Text = "Records From: " + Convert.ToDateTime(myDataset.Tables[0].Rows[0]["LogDateTime"].ToString()).ToString("dd-MM-yyyy HH:mm:ss") + " Record To: " + Convert.ToDateTime(myDataset.Tables[0].Rows[myDataset.Tables[0].Rows.Count - 1]["LogDateTime"].ToString()).ToString("dd-MM-yyyy HH:mm:ss");

                        myChart.Titles[0].Docking = Docking.Top;
                        myChart.Titles[1].Docking = Docking.Top;
                    }
                    catch (Exception)
                    {
                        // Building the titles fails if, for example, the CompanyName session entry
                        // or a LogDateTime value is missing. The chart is then abandoned, and
                        // because rows exist the error image is shown instead.
                        if (myDataset.Tables[0].Rows.Count > 0)
                        {
                            imgChart.ImageUrl = "~\\Images\\dataset-error.png";
                        }
                        else
                        {
                            imgChart.Visible = false;
                            lblNoGraph.Visible = true;
                            lblNoGraph.Text = "No Records Available!!!";
                            btnPrintGraph.Enabled = false;
                        }
                        return;
                    }
                }

                // ParameterNo from the first row sets how many SensorValue columns are read and
                // sizes the min/max arrays. A value that cannot be read ends drawing with no
                // message.
                int ParameterNo = 0;
                try
                {
                    ParameterNo = Convert.ToInt32(myDataset.Tables[0].Rows[0]["ParameterNo"].ToString());
                }
                catch (Exception)
                {
                    return;
                }

                // iseriesIterator and i number the temperature and humidity series separately.
                // iPosition and row are each legend's X and Y as percentages of the chart,
                // starting near the bottom at 80. temp keeps the unhalved ParameterNo for the DC
                // loops.
                int iseriesIterator = 1;
                int i = 1;
                double[] dchamberMinTemp = new double[ParameterNo];
                double[] dchamberMaxTemp = new double[ParameterNo];
                float iPosition = 0;
                float row = 80;
                string ParameterName = string.Empty;
                int temp = ParameterNo;

                // CI, TC, SHC and DC match anywhere in the type text, but PS must match exactly.
                // These types plot temperature columns only; every other type goes to the
                // alternating temperature/humidity branch further down.
                if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("CI") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString() == "PS" || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("TC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("SHC") || myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                {
                    // For DC, ParameterNo is halved, and temp is halved too unless 'Both' (index
                    // 2) is selected. For example, ParameterNo 4 with Both gives outer loop 1..4
                    // and inner loop 1..2, naming series Chamber{n}Temperature{k}, with k
                    // restarting at 1 for each chamber.
                    if (myDataset.Tables[0].Rows[0]["Equipment Type"].ToString().Contains("DC"))
                    {
                        ParameterNo = (ParameterNo / 2);
                        if (ddlParameterType.SelectedIndex != 2)
                        {
                            temp = (temp / 2);
                        }

                        for (int ChamberNo = 1; ChamberNo <= temp; ChamberNo++)
                        {
                            for (int j = 1; j <= ParameterNo; j++)
                            {
                                if (ddlParameterType.SelectedIndex != 2)
                                {
                                    ParameterName = ddlParameterType.SelectedItem.Text.ToString() + iseriesIterator;
                                }
                                else
                                    ParameterName = "Chamber" + ChamberNo.ToString() + "Temperature" + iseriesIterator.ToString();

                                // Compute returns DBNull for an all-null column, and its string
                                // form is empty; that case is turned into "0" before conversion,
                                // so such a column counts as 0 in the axis range.
                                dchamberMinTemp[ChamberNo - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + ChamberNo.ToString() + "])", "").ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + ChamberNo.ToString() + "])", ""));
                                dchamberMaxTemp[ChamberNo - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + ChamberNo.ToString() + "])", "").ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + ChamberNo.ToString() + "])", ""));

                                myChart.Series.Add(ParameterName);
                                myChart.Series[ParameterName].BorderWidth = 1;
                                // The colour row is found by the name 'Chamber{n} Temperature{k}',
                                // with a space. A missing row throws at [0], and the outer catch
                                // then shows the exception text.
                                myChart.Series[ParameterName].Color = ColorTranslator.FromHtml(myDataset.Tables[2].Select("ParameterName = 'Chamber" + ChamberNo.ToString() + " Temperature" + iseriesIterator.ToString() + "'")[0][3].ToString());
                                myChart.Series[ParameterName].XAxisType = AxisType.Primary;
                                myChart.Series[ParameterName].XValueType = ChartValueType.DateTime;
                                myChart.Series[ParameterName].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                                myChart.Series[ParameterName].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + ChamberNo.ToString()].ToString();
                                myChart.Series[ChamberNo - 1].ChartType = SeriesChartType.Line;

                                myChart.Legends.Add(new Legend(ParameterName));
                                myChart.Series[ParameterName].Legend = ParameterName;
                                myChart.Series[ParameterName].IsVisibleInLegend = true;

                                // DC legends are 25 wide and step 22, wrapping once X reaches 90.
                                // That places five per row at X 0, 22, 44, 66 and 88, and each new
                                // row sits 3 lower.
                                if (iPosition >= 90)
                                {
                                    iPosition = 0;
                                    row += 3;
                                }
                                myChart.Legends[ParameterName].Position = new ElementPosition(iPosition, row, 25, 3);

                                iPosition = iPosition + 22;
                                iseriesIterator++;
                            }
                            iseriesIterator = 1;
                        }
                    }
                    else
                    {
                        // One series per sensor column, named Temperature{n} with legend
                        // Temperature-{n}. Legends step 18 and wrap at 90, so five fit per row, at
                        // X 0, 18, 36, 54 and 72.
                        for (int ChamberNo = 1; ChamberNo <= ParameterNo; ChamberNo++)
                        {
                            dchamberMinTemp[ChamberNo - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + ChamberNo.ToString() + "])", "").ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + ChamberNo.ToString() + "])", ""));
                            dchamberMaxTemp[ChamberNo - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + ChamberNo.ToString() + "])", "").ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + ChamberNo.ToString() + "])", ""));

                            myChart.Series.Add("Temperature" + ChamberNo.ToString());
                            myChart.Series["Temperature" + ChamberNo.ToString()].BorderWidth = 1;
                            myChart.Series["Temperature" + ChamberNo.ToString()].Color = ColorTranslator.FromHtml(myDataset.Tables[2].Select("ParameterName = 'Temperature" + ChamberNo.ToString() + "'")[0][3].ToString());
                            myChart.Series["Temperature" + ChamberNo.ToString()].XAxisType = AxisType.Primary;
                            myChart.Series["Temperature" + ChamberNo.ToString()].XValueType = ChartValueType.DateTime;
                            myChart.Series["Temperature" + ChamberNo.ToString()].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                            myChart.Series["Temperature" + ChamberNo.ToString()].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + ChamberNo.ToString()].ToString();
                            myChart.Series[ChamberNo - 1].ChartType = SeriesChartType.Line;
                            myChart.Legends.Add(new Legend("Temperature-" + ChamberNo.ToString()));
                            myChart.Series["Temperature" + ChamberNo.ToString()].Legend = "Temperature-" + ChamberNo.ToString();
                            myChart.Series[iseriesIterator - 1].ChartType = SeriesChartType.Line;
                            myChart.Series["Temperature" + ChamberNo.ToString()].IsVisibleInLegend = true;

                            if (iPosition >= 90)
                            {
                                iPosition = 0;
                                row += 3;
                            }
                            myChart.Legends["Temperature-" + ChamberNo.ToString()].Position = new ElementPosition(iPosition, row, 19, 3);
                            iPosition = iPosition + 18;
                        }
                    }
                }
                else
                {
                    // Sensor columns alternate, odd for temperature and even for humidity. With
                    // value '2' (Both) and ParameterNo 4, columns 1 and 3 become Temperature1 and
                    // Temperature2, and columns 2 and 4 become Humidity1 and Humidity2. Value '0'
                    // plots only the odd columns, and value '1' only the even ones.
                    for (int ChamberNo = 1; ChamberNo <= ParameterNo; ChamberNo++)
                    {
                        // The min and max of every column feed the axis range, including columns
                        // whose series is not drawn for the chosen parameter type.
                        dchamberMinTemp[ChamberNo - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MIN([SensorValue" + ChamberNo.ToString() + "])", "").ToString() == "" ? "0" : myDataset.Tables[0].Compute("MIN([SensorValue" + ChamberNo.ToString() + "])", ""));
                        dchamberMaxTemp[ChamberNo - 1] = Convert.ToDouble(myDataset.Tables[0].Compute("MAX([SensorValue" + ChamberNo.ToString() + "])", "").ToString() == "" ? "0" : myDataset.Tables[0].Compute("MAX([SensorValue" + ChamberNo.ToString() + "])", ""));

                        if (ChamberNo % 2 != 0 && (ddlParameterType.SelectedValue == "0" || ddlParameterType.SelectedValue == "2"))
                        {
                            myChart.Series.Add("Temperature" + iseriesIterator.ToString());
                            myChart.Series["Temperature" + iseriesIterator.ToString()].BorderWidth = 1;
                            myChart.Series["Temperature" + iseriesIterator.ToString()].Color = ColorTranslator.FromHtml(myDataset.Tables[2].Select("ParameterName = 'Temperature" + iseriesIterator.ToString() + "'")[0][3].ToString());
                            myChart.Series["Temperature" + iseriesIterator.ToString()].XAxisType = AxisType.Primary;
                            myChart.Series["Temperature" + iseriesIterator.ToString()].YAxisType = AxisType.Primary;
                            myChart.Series["Temperature" + iseriesIterator.ToString()].XValueType = ChartValueType.DateTime;
                            myChart.Series["Temperature" + iseriesIterator.ToString()].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                            myChart.Series["Temperature" + iseriesIterator.ToString()].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + ChamberNo.ToString()].ToString();
                            if (ddlParameterType.SelectedValue == "2")
                            {
                                myChart.Series[ChamberNo - 1].ChartType = SeriesChartType.Line;
                            }
                            else
                            {
                                myChart.Series[iseriesIterator - 1].ChartType = SeriesChartType.Line;
                            }
                            myChart.Legends.Add(new Legend("Temperature-" + iseriesIterator.ToString()));
                            myChart.Series["Temperature" + iseriesIterator.ToString()].Legend = "Temperature-" + iseriesIterator.ToString();
                            myChart.Series["Temperature" + iseriesIterator.ToString()].IsVisibleInLegend = true;

                            // Legends here step 25 and wrap at 100, so four fit per row at X 0,
                            // 25, 50 and 75. A temperature wrap moves the row down 3.
                            if (iPosition >= 100)
                            {
                                iPosition = 0;
                                row += 3;
                            }
                            myChart.Legends["Temperature-" + iseriesIterator.ToString()].Position = new ElementPosition(iPosition, row, 25, 3);
                            iseriesIterator++;
                            iPosition = iPosition + 25;
                        }
                        else if ((ChamberNo % 2 == 0 && ddlParameterType.SelectedValue == "1") || ddlParameterType.SelectedValue == "2")
                        {
                            myChart.Series.Add("Humidity" + i.ToString());
                            myChart.Series["Humidity" + i.ToString()].BorderWidth = 1;
                            myChart.Series["Humidity" + i.ToString()].Color = ColorTranslator.FromHtml(myDataset.Tables[2].Select("ParameterName = 'Humidity" + i.ToString() + "'")[0][3].ToString());
                            myChart.Series["Humidity" + i.ToString()].XAxisType = AxisType.Primary;
                            myChart.Series["Humidity" + i.ToString()].YAxisType = AxisType.Primary;
                            myChart.Series["Humidity" + i.ToString()].XValueType = ChartValueType.DateTime;
                            myChart.Series["Humidity" + i.ToString()].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                            myChart.Series["Humidity" + i.ToString()].YValueMembers = myDataset.Tables[0].Columns["SensorValue" + ChamberNo.ToString()].ToString();
                            if (ddlParameterType.SelectedValue == "2")
                            {
                                myChart.Series[ChamberNo - 1].ChartType = SeriesChartType.Line;
                            }
                            else
                            {
                                myChart.Series[i - 1].ChartType = SeriesChartType.Line;
                            }
                            myChart.Legends.Add(new Legend("Humidity-" + i.ToString()));
                            myChart.Series["Humidity" + i.ToString()].Legend = "Humidity-" + i.ToString();
                            myChart.Series["Humidity" + i.ToString()].IsVisibleInLegend = true;

                            // A wrap triggered by a humidity legend moves the row down 5, not 3.
                            if (iPosition >= 100)
                            {
                                iPosition = 0;
                                row += 5;
                            }
                            myChart.Legends["Humidity-" + i.ToString()].Position = new ElementPosition(iPosition, row, 25, 3);
                            i++;
                            iPosition = iPosition + 25;
                        }
                    }
                }

                #region---
                // The limit lines take each row's first lower and upper limit columns and are
                // drawn thicker, at width 2. Their legends are 15 wide and continue on the same
                // position counters as the sensor legends.
                myChart.Series.Add("LowerLimit");
                myChart.Series["LowerLimit"].BorderWidth = 2;
                myChart.Series["LowerLimit"].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                myChart.Series["LowerLimit"].YValueMembers = myDataset.Tables[0].Columns["SensorLowerValue1"].ToString();
                myChart.Series["LowerLimit"].ChartType = SeriesChartType.Line;

                myChart.Legends.Add(new Legend("LowerLimit"));
                myChart.Series["LowerLimit"].Legend = "LowerLimit";
                myChart.Series["LowerLimit"].IsVisibleInLegend = true;

                if (iPosition >= 100)
                {
                    iPosition = 0;
                    row += 3;
                }
                myChart.Legends["LowerLimit"].Position = new ElementPosition(iPosition, row, 15, 3);

                iPosition = iPosition + 15;

                myChart.Series.Add("UpperLimit");
                myChart.Series["UpperLimit"].BorderWidth = 2;
                myChart.Series["UpperLimit"].XValueMember = myDataset.Tables[0].Columns["LogDateTime"].ToString();
                myChart.Series["UpperLimit"].YValueMembers = myDataset.Tables[0].Columns["SensorUpperValue1"].ToString();
                myChart.Series["UpperLimit"].ChartType = SeriesChartType.Line;

                myChart.Legends.Add(new Legend("UpperLimit"));
                myChart.Series["UpperLimit"].Legend = "UpperLimit";
                myChart.Series["UpperLimit"].IsVisibleInLegend = true;

                // When the upper-limit legend wraps, it restarts at X 10 rather than 0.
                if (iPosition >= 100)
                {
                    iPosition = 10;
                    row += 3;
                }
                myChart.Legends["UpperLimit"].Position = new ElementPosition(iPosition, row, 15, 3);
                iPosition = iPosition + 15;
                #endregion
                // The secondary Y axis is switched on with labels so that user limits can target
                // it through ddlAxis. Both axes receive a range below.
                ChartArea.AxisY2.Enabled = AxisEnabled.True;
                ChartArea.AxisY2.LabelStyle.Enabled = true;

                // If either limit box has text, user limits are used: ddlAxis '0' applies them to
                // the primary Y axis, and any other value to the secondary one. A box that is
                // empty or not a number falls back to the readings, lowest minus 5 and highest
                // plus 5. For example, readings from 3.5 to 8 give a fallback range of -1.5 to 13.
                if (txtLowerLimit.Text != "" || txtUpperLimit.Text != "")
                {
                    if (ddlAxis.SelectedValue == "0")
                    {
                        try
                        {
                            ChartArea.AxisY.Minimum = Convert.ToDouble(txtLowerLimit.Text);
                        }
                        catch (Exception)
                        {
                            ChartArea.AxisY.Minimum = dchamberMinTemp.Min() - 5;
                        }
                        try
                        {
                            ChartArea.AxisY.Maximum = Convert.ToDouble(txtUpperLimit.Text);
                        }
                        catch (Exception)
                        {
                            ChartArea.AxisY.Maximum = dchamberMaxTemp.Max() + 5;
                        }
                    }
                    else
                    {
                        try
                        {
                            ChartArea.AxisY2.Minimum = Convert.ToDouble(txtLowerLimit.Text);
                        }
                        catch (Exception)
                        {
                            ChartArea.AxisY2.Minimum = dchamberMinTemp.Min() - 5;
                        }
                        try
                        {
                            ChartArea.AxisY2.Maximum = Convert.ToDouble(txtUpperLimit.Text);
                        }
                        catch (Exception)
                        {
                            ChartArea.AxisY2.Maximum = dchamberMaxTemp.Max() + 5;
                        }
                    }
                }
                else
                {
                    // With no user limits, both axes span the wider of the first row's limit
                    // values and the readings, padded by 5. For example, a lower limit of 2 and a
                    // lowest reading of 3.5 give a minimum of -3, while an upper limit of 8 and a
                    // highest reading of 9 give a maximum of 14.
                    if (Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerValue1"].ToString()) < dchamberMinTemp.Min())                    
                    {
                        ChartArea.AxisY.Minimum = Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerValue1"].ToString()) - 5;
                        ChartArea.AxisY2.Minimum = Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorLowerValue1"].ToString()) -5;
                    }
                    else
                    {
                        ChartArea.AxisY.Minimum = dchamberMinTemp.Min() - 5;
                        ChartArea.AxisY2.Minimum = dchamberMinTemp.Min() - 5;
                    }

                    if (Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperValue1"].ToString()) > dchamberMaxTemp.Max())                    
                    {
                        ChartArea.AxisY.Maximum = Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperValue1"].ToString()) + 5;
                        ChartArea.AxisY2.Maximum = Convert.ToDouble(myDataset.Tables[0].Rows[0]["SensorUpperValue1"].ToString()) + 5;
                    }
                    else
                    {
                        ChartArea.AxisY.Maximum = dchamberMaxTemp.Max() + 5;
                        ChartArea.AxisY2.Maximum = dchamberMaxTemp.Max() + 5;
                    }
                }

                myChart.ChartAreas.Add(ChartArea);
                myChart.ChartAreas["MainArea"].AxisX.LabelStyle.Format = "dd-MM-yyyy HH:mm";
                myChart.ChartAreas["MainArea"].AxisX.LabelStyle.Font = new Font("Arial", 7);
                myChart.ChartAreas["MainArea"].AxisX.MajorGrid.LineWidth = 0;
                myChart.ChartAreas["MainArea"].AxisY.MajorGrid.LineWidth = 0;
                myChart.ChartAreas["MainArea"].AxisY2.MajorGrid.LineWidth = 0;
                myChart.ChartAreas["MainArea"].AxisX.LabelStyle.Angle = -15;
                // The plot takes 85% by 60% of the chart, starting 8% from the left and 5% from
                // the top, which leaves the lower band for legend rows that start at 80.
                myChart.ChartAreas["MainArea"].InnerPlotPosition = new ElementPosition(8, 5, 85, 60);

                myChart.DataSource = myDataset.Tables[0];

                // The file name carries the current time down to the second. The GraphImages
                // folder is emptied, removed and recreated before saving, so only the image just
                // drawn remains there.
                string strImageName = "WebImage" + DateTime.Now.ToString("dd_MM_yyyy_HH_mm_ss") + ".png";
                string dir = Server.MapPath("~/GraphImages/");
                if (System.IO.Directory.Exists(dir))
                {
                    foreach (string fileName in System.IO.Directory.GetFiles(dir))
                    {
                        System.IO.File.Delete(fileName);
                    }
                    System.IO.Directory.Delete(dir);
                }
                System.IO.Directory.CreateDirectory(dir);
                string strNewPath = Server.MapPath("~/GraphImages/" + strImageName);
                myChart.SaveImage(strNewPath);
                // The URL is relative and climbs two folders from the page's address to reach
                // GraphImages.
                imgChart.ImageUrl = "..\\..\\GraphImages\\" + strImageName;
                imgChart.DataBind();


            }
            catch (Exception ex)
            {
                // Any failure while building or saving the chart, including a missing colour row
                // or column, shows the full exception text through AlertUser.
                objGeneralFunction.AlertUser(ex.ToString(), this.Page);
               
            }
        }
        #endregion

        #region--Functions
        /// <summary>
        /// Loads the branch's equipment into ddlEquipment after making the same DBType database
        /// choice as CheckDB. The first result column becomes the item value and the second its
        /// text. A 'Select Equipment' entry at index 0 marks no selection, which the print, graph
        /// and equipment-change handlers test for. Any error leaves the list as it was, with no
        /// message.
        /// </summary>
        private void Equipment_Populate()
        {
            try
            {
                List<SqlParameter> paramList = new List<SqlParameter>();

                CALVIVIO_DataLayer objclsdataaccess = new CALVIVIO_DataLayer();
                Session["IsMainDatabase"] = null;
                Session["IsArchiveDatabase"] = null;
                Session["IsHistoryDatabase"] = null;

                if (Page.RouteData.Values["DBType"] != null)
                {
                    if (Page.RouteData.Values["DBType"].ToString() == "1")
                    {
                        objclsdataaccess.strDBDatabaseName = objclsdataaccess.strDBDatabaseName_Archive;
                        Session["IsArchiveDatabase"] = objclsdataaccess.strDBDatabaseName;
                    }
                    else if (Page.RouteData.Values["DBType"].ToString() == "2")
                    {
                        objclsdataaccess.strDBDatabaseName = objclsdataaccess.strDBDatabaseName_History;
                        Session["IsHistoryDatabase"] = objclsdataaccess.strDBDatabaseName;
                    }
                }
                else
                {
                    objclsdataaccess.strDBDatabaseName = clsCryptography.Decrypt(ConfigurationManager.AppSettings["DBDatabaseName"].ToString());
                    Session["IsMainDatabase"] = objclsdataaccess.strDBDatabaseName;

                }
                paramList.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));

                DataSet dsEquipment = objclsdataaccess.GetDataSet("EquipmentMaster_Department_Populate", paramList.ToArray(), "");
                ddlEquipment.DataSource = dsEquipment;
                ddlEquipment.DataTextField = dsEquipment.Tables[0].Columns[1].ColumnName;
                ddlEquipment.DataValueField = dsEquipment.Tables[0].Columns[0].ColumnName;
                ddlEquipment.DataBind();
                ddlEquipment.Items.Insert(0, "Select Equipment");
                ddlEquipment.SelectedIndex = 0;
            }
            catch
            {
            }
        }

        /// <summary>
        /// Resets the layout for the selected equipment, loads its log date span and rebuilds the
        /// parameter-type list. For RVDL and AVDL it presets the date range from pending logs, or
        /// shows the no-pending view when there are none. ReviewApprove also calls it after a
        /// successful save. Any error is caught and leaves the controls in whatever state they had
        /// reached.
        /// </summary>
        protected void ddlEquipment_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // Starts by restoring the normal layout and enabling Print and Graph, then calls
                // AccessRight so the access limits still apply after this re-enable.
                dvDataLog.Visible = true;
                NoDataLog.Visible = false;
                dvValidation.Visible = true;
                btnPrint.Enabled = true;
                btnGraph.Enabled = true;
                AccessRight();
                if (Page.RouteData.Values["BookType"].ToString() == "VRDL" || Page.RouteData.Values["BookType"].ToString() == "VADL" || Page.RouteData.Values["BookType"].ToString() == "VDL")
                    dvValidation.Visible = false;

                // ReviewedApprovedStatus is 1 only for AVDL; every other book type sends 0.
                int ReviewApproveOption = 0;
                if (Page.RouteData.Values["BookType"].ToString() == "AVDL")
                    ReviewApproveOption = 1;

                // With the placeholder selected, only dvValidation is hidden and the
                // parameter-type list is left as it was.
                if (ddlEquipment.SelectedIndex > 0)
                {
                    ddlParameterType.Enabled = true;
                    List<SqlParameter> paramList = new List<SqlParameter>();

                    CALVIVIO_DataLayer objclsdataaccess = new CALVIVIO_DataLayer();
                    Session["IsMainDatabase"] = null;
                    Session["IsArchiveDatabase"] = null;
                    Session["IsHistoryDatabase"] = null;

                    if (Page.RouteData.Values["DBType"] != null)
                    {
                        if (Page.RouteData.Values["DBType"].ToString() == "1")
                        {
                            objclsdataaccess.strDBDatabaseName = objclsdataaccess.strDBDatabaseName_Archive;
                            Session["IsArchiveDatabase"] = objclsdataaccess.strDBDatabaseName;
                        }
                        else if (Page.RouteData.Values["DBType"].ToString() == "2")
                        {
                            objclsdataaccess.strDBDatabaseName = objclsdataaccess.strDBDatabaseName_History;
                            Session["IsHistoryDatabase"] = objclsdataaccess.strDBDatabaseName;
                        }
                    }
                    else
                    {
                        objclsdataaccess.strDBDatabaseName = clsCryptography.Decrypt(ConfigurationManager.AppSettings["DBDatabaseName"].ToString());
                        Session["IsMainDatabase"] = objclsdataaccess.strDBDatabaseName;

                    }
                    paramList.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", ddlEquipment.SelectedValue, SqlDbType.BigInt, 0, ParameterDirection.Input));
                    paramList.Add(objGeneralFunction.GetSqlParameter("@ReviewedApprovedStatus", ReviewApproveOption, SqlDbType.TinyInt, 0, ParameterDirection.Input));

                    DataSet dsEquipment = objclsdataaccess.GetDataSet("EquipmentMasterLog_LogDateTime_Populate", paramList.ToArray(), "");


                    // Only the review and approve book types depend on pending logs. With none,
                    // the log area is replaced by a 'NO PENDING' message built from the form
                    // title, and Print and Graph are disabled.
                    if (Page.RouteData.Values["BookType"].ToString() == "AVDL" || Page.RouteData.Values["BookType"].ToString() == "RVDL")
                    {
                        if (dsEquipment.Tables.Count > 0 && dsEquipment.Tables[0].Rows.Count > 0)
                        {
                            try
                            {
                                // MINLogDateTime is reformatted as dd-MM-yyyy HH:mm and split at
                                // the space and the colon into date text, hour and minute. For
                                // example, 'DD-MM-YYYY 07:45' gives hour '07' and minute '45'. If
                                // a part is not an item in its drop-down, setting SelectedValue
                                // throws and the catch shows the no-pending view.
                                string Fdate = Convert.ToDateTime(dsEquipment.Tables[0].Rows[0]["MINLogDateTime"].ToString()).ToString("dd-MM-yyyy HH:mm");

                                // RVDL (option 0) refills only the From end; AVDL (option 1)
                                // refills both ends from the MIN and MAX log times.
                                if (ReviewApproveOption == 0)
                                {

                                    txtFromDate.Text = Fdate.Split(' ')[0].ToString().ToString();
                                    ddlFromHours.SelectedValue = Fdate.Split(' ')[1].ToString().Split(':')[0].ToString();
                                    ddlFromMins.SelectedValue = Fdate.Split(' ')[1].ToString().Split(':')[1].ToString();
                                }
                                else
                                {
                                    string Tdate = Convert.ToDateTime(dsEquipment.Tables[0].Rows[0]["MAXLogDateTime"].ToString()).ToString("dd-MM-yyyy HH:mm");

                                    txtFromDate.Text = Fdate.Split(' ')[0].ToString().ToString();
                                    ddlFromHours.SelectedValue = Fdate.Split(' ')[1].ToString().Split(':')[0].ToString();
                                    ddlFromMins.SelectedValue = Fdate.Split(' ')[1].ToString().Split(':')[1].ToString();

                                    txtTodate.Text = Tdate.Split(' ')[0].ToString().ToString();
                                    ddlToHrs.SelectedValue = Tdate.Split(' ')[1].ToString().Split(':')[0].ToString();
                                    ddlToMins.SelectedValue = Tdate.Split(' ')[1].ToString().Split(':')[1].ToString();
                                }
                                dvValidation.Visible = false;
                            }
                            catch (Exception ex)
                            {
                                dvDataLog.Visible = false;
                                NoDataLog.Visible = true;
                                dvValidation.Visible = false;
                                btnGraph.Enabled = false;
                                btnPrint.Enabled = false;
                                noDatalogMsg.InnerText = "NO PENDING " + lblFormTitle.Text.ToUpper();
                                return;
                            }
                        }
                        else
                        {
                            dvDataLog.Visible = false;
                            NoDataLog.Visible = true;
                            dvValidation.Visible = false;
                            btnGraph.Enabled = false;
                            btnPrint.Enabled = false;
                            noDatalogMsg.InnerText = "NO PENDING " + lblFormTitle.Text.ToUpper();
                            return;
                        }
                    }

                    // The parameter-type list is rebuilt from the equipment type in table 1. CI,
                    // TC, SHC, PS, VO, LO, and any type containing CO whose Type lacks 'H', get
                    // Temperature only. DC gets two chambers plus Both, and every other type gets
                    // Temperature, Humidity and Both, with Both selected. BindGraph reads value
                    // '2', or index 2, as Both.
                    ddlParameterType.Items.Clear();

                    if (dsEquipment.Tables[1].Rows[0]["EquipmentType"].ToString() == "CI" || dsEquipment.Tables[1].Rows[0]["EquipmentType"].ToString() == "TC" || dsEquipment.Tables[1].Rows[0]["EquipmentType"].ToString() == "SHC" || dsEquipment.Tables[1].Rows[0]["EquipmentType"].ToString() == "PS" || dsEquipment.Tables[1].Rows[0]["EquipmentType"].ToString() == "VO" || dsEquipment.Tables[1].Rows[0]["EquipmentType"].ToString() == "LO" || (dsEquipment.Tables[1].Rows[0]["EquipmentType"].ToString().Contains("CO") && !dsEquipment.Tables[1].Rows[0]["Type"].ToString().Contains("H")))
                    {
                        ddlParameterType.Items.Add(new ListItem("Temperature", "0"));
                        ddlParameterType.SelectedValue = "0";
                        ddlParameterType.DataBind();

                    }
                    else if (dsEquipment.Tables[1].Rows[0]["EquipmentType"].ToString() == "DC")
                    {
                        ddlParameterType.Items.Add(new ListItem("Chamber 1 Temperature", "0"));
                        ddlParameterType.Items.Add(new ListItem("Chamber 2 Temperature", "1"));
                        ddlParameterType.Items.Add(new ListItem("Both", "2"));
                        ddlParameterType.SelectedValue = "2";
                        ddlParameterType.DataBind();

                    }
                    else
                    {
                        ddlParameterType.Items.Add(new ListItem("Temperature", "0"));
                        ddlParameterType.Items.Add(new ListItem("Humidity", "1"));
                        ddlParameterType.Items.Add(new ListItem("Both", "2"));
                        ddlParameterType.SelectedValue = "2";
                        ddlParameterType.DataBind();
                    }
                }
                else
                {
                    dvValidation.Visible = false;
                }

            }
            catch
            {
            }
        }

        /// <summary>
        /// Redraws the chart with the current limit, axis and header settings.
        /// </summary>
        protected void btnRefresh_Click(object sender, EventArgs e)
        {
            btnGraph_Click(null, null);
        }

        /// <summary>
        /// Clears both limit boxes so BindGraph falls back to the limits and readings for the axis
        /// range, selects the first header option so titles are drawn, and redraws.
        /// </summary>
        protected void btnReset_Click(object sender, EventArgs e)
        {
            txtLowerLimit.Text = string.Empty;
            txtUpperLimit.Text = string.Empty;

            chkHeader.SelectedIndex = 0;
            btnGraph_Click(null, null);
        }

        /// <summary>
        /// Opens PrintGraphReport.aspx in a new window with the current graph settings in its query
        /// string. Each value is encrypted separately, and the dates travel as one 'from|to' pair
        /// in yyyy/MM/dd HH:mm form. A missing DBType is sent as an encrypted empty string.
        /// </summary>
        protected void btnPrintGraph_Click(object sender, EventArgs e)
        {
            if (ddlEquipment.SelectedIndex == 0)
            {
                objGeneralFunction.BootBoxAlert("SELECT EQUIPMENT TO VIEW GRAPH !!!", this.Page);               
            }
            else
            {
                try
                {
                    // ParseExact needs the box to match dd-MM-yyyy exactly; any other text throws,
                    // and the catch opens nothing.
                    DateTime dtfromdate = DateTime.ParseExact(txtFromDate.Text, "dd-MM-yyyy", CultureInfo.InvariantCulture);
                    // The parsed date is written back as yyyy/MM/dd with the drop-down hour and
                    // minute added, the same shape as the Substring conversions elsewhere.
                    string FromDate = Convert.ToDateTime(dtfromdate).ToString("yyyy/MM/dd") + " " + ddlFromHours.SelectedValue + ":" + ddlFromMins.SelectedValue;
                    DateTime dttodate = DateTime.ParseExact(txtTodate.Text, "dd-MM-yyyy", CultureInfo.InvariantCulture);
                    string ToDate = Convert.ToDateTime(dttodate).ToString("yyyy/MM/dd") + " " + ddlToHrs.SelectedValue + ":" + ddlToMins.SelectedValue;

                    string URL = "DBType=" + clsCryptography.Encrypt(Page.RouteData.Values["DBType"] == null ? string.Empty : Page.RouteData.Values["DBType"].ToString())
                        + "&BookType=" + clsCryptography.Encrypt(Page.RouteData.Values["BookType"].ToString())
                        + "&Date=" + clsCryptography.Encrypt(FromDate + "|" + ToDate)
                        + "&Equipment=" + clsCryptography.Encrypt(ddlEquipment.SelectedValue)
                        + "&EquipmentName=" + clsCryptography.Encrypt(ddlEquipment.SelectedItem.Text)
                        + "&Duration=" + clsCryptography.Encrypt(ddlDuration.SelectedValue)
                        + "&UL=" + clsCryptography.Encrypt(txtUpperLimit.Text)
                        + "&LL=" + clsCryptography.Encrypt(txtLowerLimit.Text)
                        + "&Axis=" + clsCryptography.Encrypt(ddlAxis.SelectedValue)
                        + "&ParamType=" + clsCryptography.Encrypt(ddlParameterType.SelectedValue);
                       

                    // Registered as a startup script under 'windowkey', so the window opens once
                    // the returned page has loaded.
                    ScriptManager.RegisterStartupScript(this.Page, this.Page.GetType(), "windowkey", "window.open('ICDAS_3_0/Data_Log_Analysis/PrintGraphReport.aspx?" + URL + "');", true);                  
                }
                catch (Exception ex)
                {
                }
            }
        }
        /// <summary>
        /// Hides the graph panel and shows the log panel again; the saved image and settings are
        /// left as they are.
        /// </summary>
        protected void btnBack_Click(object sender, EventArgs e)
        {
            pnlGraph.Visible = false;
            dtLogPnl.Visible = true;
        }

       
        #endregion

        #region--Function
        /// <summary>
        /// Runs the report query for the selected equipment and date range on the database chosen
        /// by DBType. It sets the matching Session flag without clearing the other two first.
        /// BookType maps to a review/approve number: VDL and RVDL send 0, VRDL and AVDL send 1,
        /// VADL sends 2, and any other book type sends an empty string. Any exception returns an
        /// empty DataSet, which callers treat as no data.
        /// </summary>
        private DataSet EquipmentMasterLog()
        {
            try
            {
                CALVIVIO_DataLayer objclsdataaccess = new CALVIVIO_DataLayer();

                string ApporveType = string.Empty;

                if (Page.RouteData.Values["DBType"] != null)
                {
                    if (Page.RouteData.Values["DBType"].ToString() == "1")
                    {
                        objclsdataaccess.strDBDatabaseName = objclsdataaccess.strDBDatabaseName_Archive;
                        Session["IsArchiveDatabase"] = objclsdataaccess.strDBDatabaseName;
                    }
                    else if (Page.RouteData.Values["DBType"].ToString() == "2")
                    {
                        objclsdataaccess.strDBDatabaseName = objclsdataaccess.strDBDatabaseName_History;
                        Session["IsHistoryDatabase"] = objclsdataaccess.strDBDatabaseName;
                    }
                }
                else
                {
                    objclsdataaccess.strDBDatabaseName = clsCryptography.Decrypt(ConfigurationManager.AppSettings["DBDatabaseName"].ToString());
                    Session["IsMainDatabase"] = objclsdataaccess.strDBDatabaseName;

                }

                if (Page.RouteData.Values["BookType"].ToString() == "VDL")
                    ApporveType = "0";
                else if (Page.RouteData.Values["BookType"].ToString() == "VRDL")
                    ApporveType = "1";
                else if (Page.RouteData.Values["BookType"].ToString() == "VADL")
                    ApporveType = "2";
                else if (Page.RouteData.Values["BookType"].ToString() == "RVDL")
                    ApporveType = "0";
                else if (Page.RouteData.Values["BookType"].ToString() == "AVDL")
                    ApporveType = "1";

                // Same dd-MM-yyyy to 'yyyy/MM/dd HH:mm' conversion as ReviewApprove. A malformed
                // box throws here and leads to the empty DataSet.
                string FromDate = txtFromDate.Text.Substring(6, 4).ToString() + "/" + txtFromDate.Text.Substring(3, 2).ToString() + "/" + txtFromDate.Text.Substring(0, 2).ToString() + " " + ddlFromHours.SelectedValue + ":" + ddlFromMins.SelectedValue;
                string ToDate = txtTodate.Text.Substring(6, 4).ToString() + "/" + txtTodate.Text.Substring(3, 2).ToString() + "/" + txtTodate.Text.Substring(0, 2).ToString() + " " + ddlToHrs.SelectedValue + ":" + ddlToMins.SelectedValue;
                List<SqlParameter> paramList = new List<SqlParameter>();


                DataSet dsEquipment = new DataSet();

                paramList.Add(objGeneralFunction.GetSqlParameter("@ReportFromDate", FromDate, SqlDbType.DateTime, 0, ParameterDirection.Input));
                paramList.Add(objGeneralFunction.GetSqlParameter("@ReportToDate", ToDate, SqlDbType.DateTime, 0, ParameterDirection.Input));
                // Receives the selected item's value, the id taken from the first column of the
                // equipment list, not its display text.
                paramList.Add(objGeneralFunction.GetSqlParameter("@EquipmentName", ddlEquipment.SelectedValue, SqlDbType.VarChar, 10, ParameterDirection.Input));
                paramList.Add(objGeneralFunction.GetSqlParameter("@FilterParameter", string.Empty, SqlDbType.VarChar, 100, ParameterDirection.Input));
                paramList.Add(objGeneralFunction.GetSqlParameter("@Duration", ddlDuration.SelectedValue, SqlDbType.VarChar, 10, ParameterDirection.Input));
                paramList.Add(objGeneralFunction.GetSqlParameter("@ReviewApproveType", ApporveType, SqlDbType.Int, 0, ParameterDirection.Input));
                // OrderBy is sent as 0. BindGraph's title reads the first and last rows as the
                // start and end of the range.
                paramList.Add(objGeneralFunction.GetSqlParameter("@OrderBy", 0, SqlDbType.TinyInt, 0, ParameterDirection.Input));

                dsEquipment = objclsdataaccess.GetDataSet("EquipmentMasterLog_rpt", paramList.ToArray(), "");

                return dsEquipment;
            }
            catch (Exception ex)
            {
                return new DataSet();
            }
        }
        #endregion
    }
}
