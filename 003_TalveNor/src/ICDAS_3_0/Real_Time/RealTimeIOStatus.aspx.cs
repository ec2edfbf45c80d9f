/*
 * Lets a user pick an equipment item from a list filtered by the session's branch, then shows that
 * equipment's live input and output states and its real-time channel readings. Choosing an
 * equipment, or each timer tick that replays the same handler, reads the equipment's type group
 * into a hidden field. It then loads the IO and parameter definitions into ViewState and reads
 * per-equipment XML files whose value columns are decrypted and matched against those definitions.
 * IO rows are split into an input list, an output list or single labels, and parameter values
 * become table cells under a generated channel header. The definitions must be in ViewState before
 * the bind methods run, and BindRealTimeValues runs after the default row layout is set, so it
 * decides which rows end up visible.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Data.SqlClient;

namespace TalveNor.ICDAS_3_0.Real_Time
{
    public class RealTimeIOStatus : System.Web.UI.Page
    {
        /// <summary>
        /// Each protected control field is wired by ASP.NET to the server control with the same ID
        /// in the page markup. Most of the real-time labels below are filled by BindIOStatusTables,
        /// matched by exact IO name.
        /// </summary>
        protected UpdatePanel upnlwzRealTimeIOStatus;
        protected HiddenField hdnEquipTypeGroup;
        protected Label lblFormTitle;
        protected DropDownList ddlEquipment;
        protected UpdatePanel upnlIOStatus;
        protected System.Web.UI.Timer tmrIOStatus;
        protected HtmlGenericControl dvImg;
        protected HtmlImage ImgWait;
        protected HtmlGenericControl dvNoIOdataAvailable;
        protected HtmlGenericControl dvInputStatus;
        protected DataList dlInputStatus;
        protected HtmlGenericControl dvOuputStatus;
        protected DataList dlOutputList;
        protected HtmlGenericControl dvRealTimeValue;
        protected HtmlTable tblRealTime;
        protected HtmlTableRow ChannelRow;
        protected HtmlTableRow trTemperature;
        protected HtmlTableCell tdTemperature;
        protected Label lblTemperature;
        protected UpdatePanel upnlTemperature;
        protected HtmlTableRow trRealTimeTemp;
        protected HtmlTableRow trHumidity;
        protected HtmlTableCell tdHumdity;
        protected Label lblHumidity;
        protected UpdatePanel upnlHumidity;
        protected HtmlTableRow trRealTimeHumid;
        protected HtmlTableRow trThaw;
        protected HtmlTableCell tdSetValue;
        protected UpdatePanel upnlSetValue;
        protected Label lblSetValue;
        protected HtmlTableCell tdSoakTime;
        protected UpdatePanel upnlSoakTime;
        protected Label lblSoakTime;
        protected HtmlTableCell tdElaspsedSoakTime;
        protected UpdatePanel upnlElaspsedSoakTime;
        protected Label lblElaspsedSoakTime;
        protected HtmlTableRow trPhotoStability;
        protected HtmlTableCell tdSetLux;
        protected UpdatePanel upnlSetLux;
        protected Label lblSetLux;
        protected HtmlTableCell tdRealLux;
        protected UpdatePanel upnlRealLux;
        protected Label lblRealLux;
        protected HtmlTableCell tdSetUV;
        protected UpdatePanel upnlSetUV;
        protected Label lblSetUV;
        protected HtmlTableCell tdRealUV;
        protected UpdatePanel upnlRealUV;
        protected Label lblRealUV;
        protected HtmlTableRow trSCH;
        protected HtmlTableCell tdSetSpeed;
        protected UpdatePanel upnlSetSpeed;
        protected Label lblSetSpeed;
        protected HtmlTableCell tdMeasuredSpeed;
        protected UpdatePanel upnlMeasuredSpeed;
        protected Label lblMeasuredSpeed;
        protected HtmlTableCell tdSetTime;
        protected UpdatePanel upnlSetTime;
        protected Label lblSetTime;
        protected HtmlTableCell tdElapsedTime;
        protected UpdatePanel upnlElapsedTime;
        protected Label lblElapsedTime;
        protected HtmlTableCell tdShakerStatus;
        protected UpdatePanel upnlShakerStatus;
        protected Label lblShakerStatus;
        protected HtmlTableRow trCycle;
        protected HtmlTableCell tdCycleStatus;
        protected UpdatePanel upnlCycleStatus;
        protected Label lblCycleStatus;
        protected HtmlTableCell tdCycleRunSP;
        protected UpdatePanel upnlCycleRunSP;
        protected Label lblCycleRun;

        /// <summary>
        /// Used by every method here to build SqlParameter objects; Page_Load also uses it for the
        /// form title.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();
        /// <summary>
        /// Starts at 0 because each request gets a new page instance. BindRealTimeValues adds one
        /// for every temperature value it renders, and BindRealTime then reads it to add one CH-n
        /// header cell per value.
        /// </summary>
        int ChannelCount = 0;
        /// <summary>
        /// Only BindRealTimeHumidity sets this; nothing else here reads it.
        /// </summary>
        int HumidityChannelCount = 0;
        /// <summary>
        /// On the first request only, sets the title and fills the equipment list. Postbacks rely
        /// on view state to keep the list, so refilling it would reset the selection. Any exception
        /// is swallowed, which leaves the page with whatever was set before the failure.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                if (!IsPostBack)
                {
                    lblFormTitle.Text = objGeneralFunction.GetFormTitle();
                    FiilEquipment();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Runs Get_IOStatus_RealTime for the selected equipment id and keeps the whole DataSet in
        /// ViewState. Tables[0] holds the IO definitions (IOStatusId, IOName, IOType) used by
        /// BindIOStatusTables. Tables[1] holds the parameter definitions
        /// (EquipmentMasterParameterId, ParameterType) used by BindRealTimeValues. If the call
        /// throws, the ViewState entry keeps its earlier value, or stays null on a first selection.
        /// </summary>
        private void GetEquipmentIOStatus_RealTime()
        {
            try
            {
                CALVIVIO_DataLayer dalQueries = new CALVIVIO_DataLayer();
                List<SqlParameter> objparam = new List<SqlParameter>();
                objparam.Add(objGeneralFunction.GetSqlParameter("@RecordId", ddlEquipment.SelectedValue, SqlDbType.BigInt, 0, ParameterDirection.Input));
                DataSet dsEquipmentIOStatus = new DataSet();
                dsEquipmentIOStatus = dalQueries.GetDataSet("Get_IOStatus_RealTime", objparam.ToArray(), "");
                ViewState["IOStatus_RealTime"] = dsEquipmentIOStatus;
            }
            catch
            {
            }
        }

        private void FiilEquipment()
        {
            try
            {
                CALVIVIO_DataLayer dalQueries = new CALVIVIO_DataLayer();
                dalQueries.ClearSessionDB();
                List<SqlParameter> objparam = new List<SqlParameter>();
                DataSet dtbl = new DataSet();
                objparam.Add(objGeneralFunction.GetSqlParameter("@EquipmentStatus", 0, SqlDbType.BigInt, 0, ParameterDirection.Input));
                objparam.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                dtbl = dalQueries.GetDataSet("EquipmentMaster_Populate", objparam.ToArray(), "");
                ddlEquipment.DataSource = dtbl.Tables[0];
                ddlEquipment.DataTextField = dtbl.Tables[0].Columns[1].ToString();
                ddlEquipment.DataValueField = dtbl.Tables[0].Columns[0].ToString();
                ddlEquipment.DataBind();
                // Inserting the placeholder at index 0 after binding is what lets the selection
                // handler treat SelectedIndex > 0 as a real equipment.
                ddlEquipment.Items.Insert(0, "Select Equipment");
            }
            catch
            {
            }
        }

        /// <summary>
        /// Also called by tmr_Tick with null arguments, which this handler never reads. Every
        /// refresh therefore queries the database again and rebuilds both tables.
        /// </summary>
        protected void ddlEquipment_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                if (ddlEquipment.SelectedIndex > 0)
                {
                    dvInputStatus.Visible = true;
                    dvOuputStatus.Visible = true;
                    dvRealTimeValue.Visible = true;


                    CALVIVIO_DataLayer dalQueries = new CALVIVIO_DataLayer();
                    List<SqlParameter> objparam = new List<SqlParameter>();
                    DataSet dsEquipment = new DataSet();
                    objparam.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", ddlEquipment.SelectedValue, SqlDbType.BigInt, 0, ParameterDirection.Input));
                    objparam.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                    objparam.Add(objGeneralFunction.GetSqlParameter("@EquipmentStatus", 2, SqlDbType.BigInt, 0, ParameterDirection.Input));
                    // @EquipmentStatus is 2 here but 0 when the list is filled. Only the first
                    // row's EquipmentTypeGroup is used.
                    dsEquipment = dalQueries.GetDataSet("EquipmentMaster_List", objparam.ToArray(), "");
                    // If the query returns no rows, Rows[0] throws and the catch skips all
                    // binding, but the three panels have already been made visible above.
                    hdnEquipTypeGroup.Value = dsEquipment.Tables[0].Rows[0]["EquipmentTypeGroup"].ToString();
                    // Must come before the two bind calls, because both read the DataSet this call
                    // stores in ViewState.
                    GetEquipmentIOStatus_RealTime();
                    BindIOStatusTables();
                    BindRealTime();
                }
                else
                {
                    dvInputStatus.Visible = false;
                    dvOuputStatus.Visible = false;
                    dvRealTimeValue.Visible = false;
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Sets the default row layout for the selected equipment. BindRealTimeValues runs
        /// afterwards and hides the thaw and humidity rows again,
        /// re-showing only those it finds a reason for, so the layout that ends up on the page is
        /// the one left by that method.
        /// </summary>
        private void BindRealTime()
        {
            try
            {
                trTemperature.Visible = true;
                trHumidity.Visible = false;
                trThaw.Visible = false;
                trSCH.Visible = false;
                trPhotoStability.Visible = false;
                trCycle.Visible = false;

                CALVIVIO_DataLayer dalQueries = new CALVIVIO_DataLayer();
                List<SqlParameter> objparam = new List<SqlParameter>();
                // Can be null if the IO query has never succeeded. BindRealTimeValues then fails
                // on every row inside its own per-row catch, so no values are shown.
                DataSet myDataset = (DataSet)ViewState["IOStatus_RealTime"];
                // These are substring tests checked in order, so a group code holding several
                // markers takes the first branch that matches. The shaker test looks for "SHC", so
                // "PSH" reaches the PS branch.
                if (hdnEquipTypeGroup.Value.ToString().Contains("SHC"))
                {
                    trHumidity.Visible = false;
                    trSCH.Visible = true;
                }
                else if (hdnEquipTypeGroup.Value.ToString().Contains("TC"))
                {
                    trThaw.Visible = true;
                    trCycle.Visible = true;

                }
                else if (hdnEquipTypeGroup.Value.ToString().Contains("HC"))
                {
                    trTemperature.Visible = true;
                    trHumidity.Visible = true;
                }
                else if (hdnEquipTypeGroup.Value.ToString().Contains("PS"))
                {
                    trPhotoStability.Visible = true;
                }
                // Must run before the header loop below, because it is what raises ChannelCount.
                BindRealTimeValues(myDataset);

                HtmlTableCell tdBlank = new HtmlTableCell();

                // Builds the header from the count just raised. For example, three rows of type T
                // or T1 in the XML give header cells CH-1, CH-2 and CH-3. A missing XML file
                // leaves the count at 0 and adds no header cells.
                for (int i = 1; i <= ChannelCount; i++)
                {
                    tdBlank = new HtmlTableCell();
                    tdBlank.InnerText = "CH-" + i.ToString();
                    tdBlank.Attributes.Add("style", "width: 10%; border: 0px solid; height: 30px;");
                    ChannelRow.Cells.Add(tdBlank);
                }


            }
            catch
            {
            }
        }

        /// <summary>
        /// Reads ~/XMLData/REALTIME/{equipment id}_REALTIME.xml. Each row is matched to its
        /// parameter definition, temperature values are added to the temperature row, and humidity
        /// or second-chamber values go to the humidity row, depending on the type group. A missing
        /// or unreadable file returns at once. By then the thaw and humidity rows have already been
        /// hidden.
        /// </summary>
        private void BindRealTimeValues(DataSet myDataset)
        {
            tblRealTime.Visible = true;

            trThaw.Visible = false;
            trHumidity.Visible = false;

            DataSet dsRealTimeXML = new DataSet();
            try
            {
                dsRealTimeXML.ReadXml(Server.MapPath("~/XMLData/REALTIME/" + ddlEquipment.SelectedValue + "_REALTIME.xml"));
            }
            catch (Exception ex)
            {

                return;
            }
            if ((dsRealTimeXML.Tables.Count > 0) && (dsRealTimeXML.Tables[0].Rows.Count > 0))
            {
                for (int i = 0; i < dsRealTimeXML.Tables[0].Rows.Count; i++)
                {
                    try
                    {
                        // The stored value is decrypted and written back into the row, and the
                        // plain value is what goes into every cell below.
                        string strValue = dsRealTimeXML.Tables[0].Rows[i]["ParameterLastValue"].ToString();
                        strValue = clsCryptography.Decrypt(strValue);
                        dsRealTimeXML.Tables[0].Rows[i]["ParameterLastValue"] = strValue;

                        // Matching compares the id as text. A row with no matching definition
                        // skips all the branches below.
                        DataRow[] dr = myDataset.Tables[1].Select("EquipmentMasterParameterId = '" + dsRealTimeXML.Tables[0].Rows[i]["EquipmentMasterParameterId"] + "'");
                        if (dr.Count<DataRow>() > 0)
                        {

                            // T and T1 both go to the temperature row. The label is set on each
                            // match, so the last matching row decides whether it reads CHAMBER 1
                            // or TEMPERATURE.
                            if ((dr[0]["ParameterType"].ToString() == "T") || (dr[0]["ParameterType"].ToString() == "T1"))
                            {
                                HtmlTableCell tdBlank = new HtmlTableCell();
                                tdBlank.InnerText = strValue;
                                tdBlank.Attributes.Add("style", "width: 10%; height: 30px;");
                                trRealTimeTemp.Cells.Add(tdBlank);
                                ChannelCount++;

                                if (dr[0]["ParameterType"].ToString() == "T1")
                                {
                                    lblTemperature.Text = "CHAMBER 1";
                                }
                                else
                                {
                                    lblTemperature.Text = "TEMPERATURE";
                                }
                            }
                            // This test sits outside the else-if chain below. Take a "PSH" group:
                            // this block runs, "DC" does not match, and the empty "SH" branch then
                            // takes the row, so only H values reach the humidity row.
                            if (hdnEquipTypeGroup.Value.ToString().Contains("PSH"))
                            {
                                trHumidity.Visible = true;
                                lblHumidity.Text = "HUMIDITY";
                                if (dr[0]["ParameterType"].ToString() == "H")
                                {
                                    HtmlTableCell tdBlankH = new HtmlTableCell();
                                    tdBlankH.InnerText = strValue;
                                    tdBlankH.Attributes.Add("style", "width: 10%; height: 30px;");
                                    trRealTimeHumid.Cells.Add(tdBlankH);
                                }
                            }
                            // For DC groups the humidity row is reused for the second chamber and
                            // collects T2 values. The row is shown once any XML row matches a
                            // definition, even if no T2 rows exist.
                            if (hdnEquipTypeGroup.Value.ToString().Contains("DC"))
                            {
                                trHumidity.Visible = true;
                                lblHumidity.Text = "CHAMBER 2";
                                if (dr[0]["ParameterType"].ToString() == "T2")
                                {
                                    HtmlTableCell tdBlankH = new HtmlTableCell();
                                    tdBlankH.InnerText = strValue;
                                    tdBlankH.Attributes.Add("style", "width: 10%; height: 30px;");
                                    trRealTimeHumid.Cells.Add(tdBlankH);
                                }

                            }
                            else if (hdnEquipTypeGroup.Value.ToString().Contains("SH"))
                            { }

                            else if (hdnEquipTypeGroup.Value.ToString().Contains("HC"))
                            {
                                trHumidity.Visible = true;
                                lblHumidity.Text = "HUMIDITY";
                                if (dr[0]["ParameterType"].ToString() == "H")
                                {
                                    HtmlTableCell tdBlankH = new HtmlTableCell();
                                    tdBlankH.InnerText = strValue;
                                    tdBlankH.Attributes.Add("style", "width: 10%; height: 30px;");
                                    trRealTimeHumid.Cells.Add(tdBlankH);
                                }

                            }
                            else if (hdnEquipTypeGroup.Value.ToString().Contains("CO2"))
                            {
                                trHumidity.Visible = true;
                                lblHumidity.Text = "HUMIDITY";
                                if (dr[0]["ParameterType"].ToString() == "H")
                                {
                                    HtmlTableCell tdBlankH = new HtmlTableCell();
                                    tdBlankH.InnerText = strValue;
                                    tdBlankH.Attributes.Add("style", "width: 10%; height: 30px;");
                                    trRealTimeHumid.Cells.Add(tdBlankH);
                                }

                            }
                            else if (hdnEquipTypeGroup.Value.ToString().Contains("TC"))
                            {
                                trThaw.Visible = true;

                            }
                        }

                    }
                    catch
                    {
                    }

                }
            }
        }

        private void BindIOStatusTables()
        {
            dvInputStatus.Visible = true;
            dvOuputStatus.Visible = true;
            dvNoIOdataAvailable.Visible = false;
            CALVIVIO_DataLayer dalQueries = new CALVIVIO_DataLayer();
            try
            {
                DataSet dsMasterList = (DataSet)ViewState["IOStatus_RealTime"];

                string strFilepath = Server.MapPath("~/XMLData/IOSTATUS/" + ddlEquipment.SelectedValue + "_IOSTATUS.xml");

                DataSet dsEquipmentIOStatus = new DataSet();
                dsEquipmentIOStatus.ReadXml(strFilepath);
                DataTable dt = new DataTable();
                DataTable dt1 = new DataTable();
                // Both tables are empty clones with the file's schema, so the rows added below fit
                // their columns.
                dt = dsEquipmentIOStatus.Tables[0].Clone();
                dt1 = dsEquipmentIOStatus.Tables[0].Clone();
                if (dsEquipmentIOStatus.Tables[0].Rows.Count > 0)
                {

                    for (int i = 0; i < dsEquipmentIOStatus.Tables[0].Rows.Count; i++)
                    {
                        try
                        {
                            string strValue = dsEquipmentIOStatus.Tables[0].Rows[i]["LastIOValue"].ToString();
                            strValue = clsCryptography.Decrypt(strValue);
                            dsEquipmentIOStatus.Tables[0].Rows[i]["LastIOValue"] = strValue;
                            // If no definition matches, dr[0] throws, the per-row catch skips this
                            // row, and the loop moves on.
                            DataRow[] dr = dsMasterList.Tables[0].Select("IOStatusId='" + dsEquipmentIOStatus.Tables[0].Rows[i]["IOStatusId"] + "'");
                            // The id column is replaced by the IO name before the row is copied,
                            // so the data lists show names rather than ids.
                            dsEquipmentIOStatus.Tables[0].Rows[i]["IOStatusId"] = dr[0]["IOName"].ToString();
                            if (dr[0]["IOType"].ToString() == "I")
                            {
                                dt.NewRow();
                                // Rows.Add with the ItemArray creates a new row in the clone from
                                // the already rewritten values, which are the name and the
                                // decrypted value.
                                dt.Rows.Add(dsEquipmentIOStatus.Tables[0].Rows[i].ItemArray);
                            }
                            if (dr[0]["IOType"].ToString() == "O")
                            {
                                dt1.NewRow();
                                dt1.Rows.Add(dsEquipmentIOStatus.Tables[0].Rows[i].ItemArray);
                            }
                            // R rows are not listed. Instead their value goes to a label chosen by
                            // exact IO name; for example, an IOName of "SET LUX" sets lblSetLux. A
                            // name not in this list is ignored.
                            if (dr[0]["IOType"].ToString() == "R")
                            {
                                if (dr[0]["IOName"].ToString() == "SET VALUE") lblSetValue.Text = strValue;
                                if (dr[0]["IOName"].ToString() == "SOAK TIME") lblSoakTime.Text = strValue;
                                if (dr[0]["IOName"].ToString() == "ELAPSED SOAK TIME") lblElaspsedSoakTime.Text = strValue;
                                if (dr[0]["IOName"].ToString() == "RUN") lblCycleStatus.Text = strValue;
                                if (dr[0]["IOName"].ToString() == "SP") lblCycleRun.Text = strValue;
                                if (dr[0]["IOName"].ToString() == "REAL LUX") lblRealLux.Text = strValue;
                                if (dr[0]["IOName"].ToString() == "REAL UV") lblRealUV.Text = strValue;
                                if (dr[0]["IOName"].ToString() == "SET LUX") lblSetLux.Text = strValue;
                                if (dr[0]["IOName"].ToString() == "SET UV") lblSetUV.Text = strValue;
                                if (dr[0]["IOName"].ToString() == "MEASURED SPEED") lblMeasuredSpeed.Text = strValue;
                                if (dr[0]["IOName"].ToString() == "ELAPSED TIME") lblElapsedTime.Text = strValue;
                                if (dr[0]["IOName"].ToString() == "SET SPEED") lblSetSpeed.Text = strValue;
                                if (dr[0]["IOName"].ToString() == "SET TIME") lblSetTime.Text = strValue;
                                if (dr[0]["IOName"].ToString() == "STATUS") lblShakerStatus.Text = strValue;
                            }
                            dsEquipmentIOStatus.Tables[0].Rows[i]["IOStatusId"] = dr[0]["IOName"].ToString();
                        }
                        catch
                        {
                        }
                    }
                }
                // Runs even when the file has no rows, which binds empty lists rather than showing
                // the no-data panel.
                dlInputStatus.DataSource = dt;
                dlInputStatus.DataBind();
                dlOutputList.DataSource = dt1;
                dlOutputList.DataBind();
            }
            catch (Exception ex)
            {
                dvInputStatus.Visible = false;
                dvOuputStatus.Visible = false;
                dvNoIOdataAvailable.Visible = true;
            }
        }

        /// <summary>
        /// Shows the wait image, reruns the full selection refresh, then blocks the request thread
        /// for 5000 ms before hiding the image. Both visibility changes happen in the same request,
        /// so the image is already hidden when the response is rendered.
        /// </summary>
        protected void tmr_Tick(object sender, EventArgs e)
        {
            dvImg.Visible = true;
            ddlEquipment_SelectedIndexChanged(null, null);
            System.Threading.Thread.Sleep(5000);
            dvImg.Visible = false;
        }

        /// <summary>
        /// Filters parameter definitions to ParameterType H and adds one cell per row from
        /// ParameterRealValue, which is used as stored, with no decryption. The filter stays set on
        /// Tables[1].DefaultView after the call. ToTable builds a new table on each loop test and
        /// each read.
        /// </summary>
        private void BindRealTimeHumidity(DataSet myDataset)
        {
            myDataset.Tables[1].DefaultView.RowFilter = "ParameterType='H'";
            for (int i = 0; i < myDataset.Tables[1].DefaultView.ToTable().Rows.Count; i++)
            {
                HtmlTableCell tdBlank = new HtmlTableCell();
                tdBlank.InnerText = myDataset.Tables[1].DefaultView.ToTable().Rows[i]["ParameterRealValue"].ToString();
                tdBlank.Attributes.Add("style", "width: 10%; height: 30px;");
                trRealTimeHumid.Cells.Add(tdBlank);
            }
            HumidityChannelCount = myDataset.Tables[1].DefaultView.ToTable().Rows.Count;
        }

        /// <summary>
        /// Reads ~/XMLData/{equipment id}_IOSTATUS.xml against the ViewState key "IOStatus". It
        /// binds every row to the input list without splitting by IOType. Any exception, including
        /// a row with no matching definition, is rethrown to the caller.
        /// </summary>
        private void BindInputStatusTable()
        {
            CALVIVIO_DataLayer dalQueries = new CALVIVIO_DataLayer();
            string strFilepath = Server.MapPath("~/XMLData/" + ddlEquipment.SelectedValue + "_IOSTATUS.xml");
            try
            {
                DataSet dsMasterList = (DataSet)ViewState["IOStatus"];

                DataSet dsEquipmentIOStatus = new DataSet();

                dsEquipmentIOStatus.ReadXml(strFilepath);
                if (dsEquipmentIOStatus.Tables[0].Rows.Count > 0)

                {
                    for (int i = 0; i < dsEquipmentIOStatus.Tables[0].Rows.Count; i++)
                    {
                        string strValue = dsEquipmentIOStatus.Tables[0].Rows[i]["LastIOValue"].ToString();
                        strValue = clsCryptography.Decrypt(strValue);
                        dsEquipmentIOStatus.Tables[0].Rows[i]["LastIOValue"] = strValue;
                        DataRow[] dr = dsMasterList.Tables[0].Select("IOStatusId='" + dsEquipmentIOStatus.Tables[0].Rows[i]["IOStatusId"] + "'");
                        dsEquipmentIOStatus.Tables[0].Rows[i]["IOStatusId"] = dr[0]["IOName"].ToString();
                    }
                }
                dlInputStatus.DataSource = dsEquipmentIOStatus.Tables[0];
                dlInputStatus.DataBind();
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Colours each input cell by its label text. Exactly OFF, OPEN or LOW (case-sensitive)
        /// gets the first style, and any other text, including empty, gets the second.
        /// </summary>
        protected void dlInputStatus_ItemDataBound(object sender, DataListItemEventArgs e)
        {
            Label lbl = (Label)e.Item.FindControl("lblInputValue");
            HtmlTableCell td = (HtmlTableCell)e.Item.FindControl("tdInputValue");
            if (lbl.Text == "OFF" || lbl.Text == "OPEN" || lbl.Text == "LOW")
            {
                td.Attributes.Add("style", "background-color:#ff4b4b;color:white");
            }
            else
            {
                td.Attributes.Add("style", "background-color:#28a067;color:white");
            }
        }

        /// <summary>
        /// Loads output IO rows from EquipmentIOStatus_ListData for the selected equipment and its
        /// type group, which is passed as NVarChar of size 5. It binds them to the output list, or
        /// hides both lists and shows the no-data panel when no table or no rows come back.
        /// </summary>
        private void BindOutputStatusTable()
        {
            CALVIVIO_DataLayer dalQueries = new CALVIVIO_DataLayer();
            List<SqlParameter> objparam = new List<SqlParameter>();
            DataSet dsOutputList = new DataSet();
            objparam.Add(objGeneralFunction.GetSqlParameter("@IOType", "O", SqlDbType.NVarChar, 5, ParameterDirection.Input));
            objparam.Add(objGeneralFunction.GetSqlParameter("@EquipmentTypeGroup", hdnEquipTypeGroup.Value, SqlDbType.NVarChar, 5, ParameterDirection.Input));
            objparam.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", ddlEquipment.SelectedValue, SqlDbType.BigInt, 0, ParameterDirection.Input));
            dsOutputList = dalQueries.GetDataSet("EquipmentIOStatus_ListData", objparam.ToArray(), "");
            if (dsOutputList.Tables.Count > 0 && dsOutputList.Tables[0].Rows.Count > 0)
            {
                dlOutputList.DataSource = dsOutputList.Tables[0];
                dlOutputList.DataBind();
                dvNoIOdataAvailable.Visible = false;
            }
            else
            {
                dvInputStatus.Visible = false;
                dvOuputStatus.Visible = false;
                dvNoIOdataAvailable.Visible = true;
            }
        }

        /// <summary>
        /// Uses the same text rule as dlInputStatus_ItemDataBound: exactly OFF, OPEN or LOW gets
        /// the first style, and anything else gets the second.
        /// </summary>
        protected void dlOutputList_ItemDataBound(object sender, DataListItemEventArgs e)
        {
            Label lbl = (Label)e.Item.FindControl("lblOutputValue");
            HtmlTableCell td = (HtmlTableCell)e.Item.FindControl("tdOutputValue");
            if (lbl.Text == "OFF" || lbl.Text == "OPEN" || lbl.Text == "LOW")
            {
                td.Attributes.Add("style", "background-color:#ff4b4b;color:white");
            }
            else
            {
                td.Attributes.Add("style", "background-color:#28a067;color:white");
            }
        }
    }
}
