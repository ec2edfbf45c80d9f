/*
 * Asks for a database restore and waits for its result. A restore request is an EquipmetWrite
 * entry appended to XMLData/EquipmentWrite.xml with SettingParameterType "DRBD" and Status
 * "PENDING". Once the wizard reaches step 1, Timer1 polls that file and reads the newest DRBD
 * entry. DONE runs the client redirect script, and FAILED shows the failure and a Try Again
 * button. After about fifty ticks with neither status, the page gives up the same way. Nothing on
 * this page sets DONE or FAILED; it only writes PENDING requests and reads their status.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using System.IO;
using System.Xml;

namespace TalveNor
{
    public partial class RestoreDB : System.Web.UI.Page
    {
        GeneralFunction objGeneralFunction = new GeneralFunction();
        protected void Page_Load(object sender, EventArgs e)
        {
            // A message left in Session["LoginError"] is shown in the alert label on every load.
            if (Session["LoginError"] != null)
            {
                lblAlertMessage.Text = Session["LoginError"].ToString();
            }
        }

        protected void btnLogin_Click(object sender, EventArgs e)
        {
            // Passing true ends the current response right after the redirect.
            Response.Redirect("Login", true);
        }

        protected void btnRDBLogin_Click(object sender, EventArgs e)
        {
            Response.Redirect("Login", true);
        }

        protected void btnCreateDatabase_Click(object sender, EventArgs e)
        {
            // Writes one PENDING restore request; polling begins when the wizard moves to step 1.
            insertintoWriteXML();
        }

        protected void btnTryAgain_Click(object sender, EventArgs e)
        {
            // Each retry appends a new PENDING request. The newest DRBD entry is the one polled,
            // so an older FAILED entry no longer decides the outcome. The UI is then reset to the
            // loading state, and polling restarts.
            insertintoWriteXML();
            lblResponseMessage.Text = string.Empty;
            Timer1.Enabled = true;
            btnTryAgain.Visible = false;
            imgloading.Visible = true;
            imgDBRestore.Visible = false;
        }

        #region Events
        /// <summary>
        /// Wiz ACtive Step Changed event Function
        /// <param name="sender">sender.</param>
        /// <param name="e">EventArgs.</param>
        /// </summary>
        protected void wzMain_ActiveStepChanged(object sender, EventArgs e)
        {
            // The wizard's own Next and Previous buttons are hidden with the "hidden" class; the
            // page's buttons and timer move the flow along.
            wzMain.StepNextButtonStyle.CssClass = "hidden";
            wzMain.StepPreviousButtonStyle.CssClass = "hidden";

            #region Restoring Database
            // Step index 1 is the restoring step, so polling starts only once the user reaches it.
            if (wzMain.ActiveStepIndex == 1)
            {
                btnRDBLogin.Visible = true;
                Timer1.Enabled = true;
            }
            #endregion
        }

        #region Timer1_Tick
        /// <summary>
        /// Timer tick Event.recursion to get Data form XMl 
        /// <param name="sender">sender.</param>
        /// <param name="e">EventArgs.</param>
        /// </summary>
        protected void Timer1_Tick(object sender, EventArgs e)
        {
            try
            {
                DataSet dsData = new DataSet();
                // The whole file is read again on each tick, so status changes written between
                // ticks are picked up.
                dsData.ReadXml(Server.MapPath("~/XMLData/EquipmentWrite.xml"));
                // Every restore request carries type DRBD. Other entry types in the same file are
                // ignored.
                DataRow[] rSatus = dsData.Tables[0].Select("SettingParameterType = 'DRBD'");

                if (rSatus.Length != 0)
                {
                    // The last matching row is the most recently appended request, so only the
                    // newest attempt decides the outcome.
                    if (rSatus[rSatus.Length - 1]["Status"].ToString() == "DONE")
                    {
                        
                        // Redirection to the home page is left to the client function
                        // RediretToHomePage, run after this partial postback.
                        ScriptManager.RegisterStartupScript(this, this.GetType(), "alert", "RediretToHomePage();", true);
                        btnTryAgain.Visible = false;
                        imgDBRestore.Visible = false;
                        Timer1.Enabled = false;
                        imgloading.Visible = false;
                        return;
                    }
                    else if (rSatus[rSatus.Length - 1]["Status"].ToString() == "FAILED")
                    {                       
                        // On FAILED, the request's StatusDescription is shown below the alert, and
                        // the Try Again button is shown.
                        objGeneralFunction.BootBoxAlert("CAN NOT RESTORE DATABASE, PLEASE TRY AGAIN", this.Page);
                        lblResponseMessage.Text = rSatus[rSatus.Length - 1]["StatusDescription"].ToString();
                        imgDBRestore.Visible = true;
                        btnTryAgain.Visible = true;
                        Timer1.Enabled = false;
                        imgloading.Visible = false;
                        // Clearing the counter gives the next retry a full set of ticks.
                        this.ViewState["TimerCount"] = null;
                        return;
                    }
                }
                // The counter lives in ViewState, so it survives each timer postback. The first
                // tick without a final status stores "1", and each later one adds 1. On the tick
                // that finds "51" (51 > 50), polling stops, which is the 52nd tick without DONE or
                // FAILED. PENDING rows and a missing DRBD row both count.
                if (this.ViewState["TimerCount"] == null)
                {
                    this.ViewState["TimerCount"] = "1";
                }
                else if (this.ViewState["TimerCount"] != null)
                {
                    if (Convert.ToInt16(this.ViewState["TimerCount"]) > 50)
                    {                       
                        // On timeout, the newest request's description is shown if one exists, and
                        // an empty text otherwise.
                        lblResponseMessage.Text = rSatus.Length != 0 ? rSatus[rSatus.Length - 1]["StatusDescription"].ToString() : string.Empty;
                        imgDBRestore.Visible = true;
                        btnTryAgain.Visible = true;
                        Timer1.Enabled = false;
                        imgloading.Visible = false;
                        objGeneralFunction.BootBoxAlert("CAN NOT RESTORE DATABASE, PLEASE TRY AGAIN", this.Page);
                        this.ViewState["TimerCount"] = null;
                    }
                    else
                    {
                        this.ViewState["TimerCount"] = (Convert.ToInt16(this.ViewState["TimerCount"]) + 1).ToString();
                    }
                }
                
            }
            catch
            {

            }
        }
        #endregion
        #endregion

        #region Functions
        #region insertintoWriteXML
        /// <summary>
        /// To write or create XMl
        /// </summary>
        protected void insertintoWriteXML()
        {
            // Every exception is swallowed, so if writing fails no request is added and the
            // polling simply times out.
            try
            {
                // If the file exists, a new entry is appended to it. Otherwise a new file is
                // created with a single entry.
                if (System.IO.File.Exists(System.Web.HttpContext.Current.Server.MapPath("~/XMLData/EquipmentWrite.xml")))
                {
                    string strPath = System.Web.HttpContext.Current.Server.MapPath("~/XMLData/EquipmentWrite.xml");
                    XmlDocument xmlDoc = new XmlDocument();
                    xmlDoc.XmlResolver = null;
                    xmlDoc.Load(strPath);
                    // The appended element carries the same names in the same order as
                    // AddColumnsForXML, so new and existing files hold entries of one shape.
                    XmlNode xsets = xmlDoc.CreateNode(XmlNodeType.Element, "EquipmetWrite", null);
                    XmlNode node1 = xmlDoc.CreateElement("EquipmentMasterWriteId");
                    node1.InnerText = string.Empty;

                    XmlNode node2 = xmlDoc.CreateElement("EquipmentMasterId");
                    node2.InnerText = string.Empty;

                    XmlNode node3 = xmlDoc.CreateElement("EquipmentName");
                    node3.InnerText = string.Empty;

                    XmlNode node4 = xmlDoc.CreateElement("EquipmentId");
                    node4.InnerText = string.Empty;

                    XmlNode node5 = xmlDoc.CreateElement("EquipmentType");
                    node5.InnerText = string.Empty;

                    XmlNode node6 = xmlDoc.CreateElement("LogDatetime");
                    // The entry's timestamp is written as day-month-year with 24-hour time.
                    node6.InnerText = System.DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss");

                    XmlNode node7 = xmlDoc.CreateElement("SettingParameterLabel");
                    node7.InnerText = string.Empty;

                    XmlNode node8 = xmlDoc.CreateElement("SettingParameterValue");
                    node8.InnerText = string.Empty;

                    XmlNode node9 = xmlDoc.CreateElement("SettingParameterType");
                    // "DRBD" and "PENDING" are the values Timer1_Tick filters on and then waits to
                    // see change.
                    node9.InnerText = "DRBD";

                    XmlNode node10 = xmlDoc.CreateElement("Status");
                    node10.InnerText = "PENDING";

                    XmlNode node11 = xmlDoc.CreateElement("StatusDescription");
                    node11.InnerText = string.Empty;

                    XmlNode node12 = xmlDoc.CreateElement("CompanyId");
                    node12.InnerText = string.Empty;

                    XmlNode node13 = xmlDoc.CreateElement("CompanyCode");
                    node13.InnerText = string.Empty;

                    XmlNode node15 = xmlDoc.CreateElement("ModbusAddress");
                    node15.InnerText = string.Empty;

                    xsets.AppendChild(node1);
                    xsets.AppendChild(node2);
                    xsets.AppendChild(node3);
                    xsets.AppendChild(node4);
                    xsets.AppendChild(node5);
                    xsets.AppendChild(node6);
                    xsets.AppendChild(node7);
                    xsets.AppendChild(node8);
                    xsets.AppendChild(node9);
                    xsets.AppendChild(node10);
                    xsets.AppendChild(node11);
                    xsets.AppendChild(node12);
                    xsets.AppendChild(node13);
                    xsets.AppendChild(node15);
                    // The entry goes under the document's root element, after every earlier entry,
                    // which makes it the newest for Timer1_Tick.
                    xmlDoc.DocumentElement.AppendChild(xsets);
                    xmlDoc.Save(strPath);

                }
                else
                {
                    DataSet newDataset = new DataSet();
                    DataTable newTable = new DataTable("EquipmetWrite");
                    // The array's positions match the column order from AddColumnsForXML. Position
                    // 5 is LogDatetime, 8 is SettingParameterType and 9 is Status. Both must keep
                    // the same length of fourteen, or the copy loop below throws, and the catch
                    // swallows it.
                    string[] strRow = new string[14] { string.Empty, string.Empty, string.Empty, string.Empty, string.Empty,
                    System.DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss"), string.Empty, string.Empty, "DRBD", "PENDING", string.Empty,
                    string.Empty, string.Empty, string.Empty };
                    AddColumnsForXML(newTable);
                    newTable.Rows.Add();
                    // Fills the single row column by column from strRow, by index.
                    for (int Columns_Count = 0; Columns_Count < newTable.Columns.Count; Columns_Count++)
                    {
                        newTable.Rows[0][Columns_Count] = strRow[Columns_Count];

                    }
                    newTable.AcceptChanges();
                    newDataset.Tables.Add(newTable);
                    XmlTextWriter writer = new XmlTextWriter(System.Web.HttpContext.Current.Server.MapPath("~/XMLData/EquipmentWrite.xml"), System.Text.Encoding.UTF8);
                    writer.Formatting = System.Xml.Formatting.Indented;
                    for (int i = 0; i < newTable.Rows.Count; i++)
                    {
                        for (int x = 0; x < newTable.Columns.Count; x++)
                        {
                            writer.WriteElementString(newTable.Columns[x].ColumnName, newTable.Rows[i][x].ToString());
                        }
                    }
                    writer.Close();
                    // DataSet.WriteXml replaces the file with a NewDataSet root holding one
                    // EquipmetWrite element. That root is what the append branch and Timer1_Tick
                    // later work with.
                    newDataset.WriteXml(System.Web.HttpContext.Current.Server.MapPath("~/XMLData/EquipmentWrite.xml"));
                }

            }
            catch
            {

            }
        }
        #endregion
        #region AddColumnsForXML
        /// <summary>
        /// Add Column to DataTable to Write To XML.
        /// </summary>
        /// <param name="dt">Instance of DataTable</param>
        protected void AddColumnsForXML(DataTable dt)
        {
            // The columns are untyped strings whose names and order become the XML element order;
            // keep them in step with strRow and the append branch.
            dt.Columns.Add("EquipmentMasterWriteId");
            dt.Columns.Add("EquipmentMasterId");
            dt.Columns.Add("EquipmentName");
            dt.Columns.Add("EquipmentId");
            dt.Columns.Add("EquipmentType");
            dt.Columns.Add("LogDatetime");
            dt.Columns.Add("SettingParameterLabel");
            dt.Columns.Add("SettingParameterValue");
            dt.Columns.Add("SettingParameterType");
            dt.Columns.Add("Status");
            dt.Columns.Add("StatusDescription");
            dt.Columns.Add("CompanyId");
            dt.Columns.Add("CompanyCode");
            dt.Columns.Add("ModbusAddress");

        }
        #endregion
        #endregion

    }
}
