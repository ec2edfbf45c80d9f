/*
 * Shows live readings for one piece of equipment chosen from a dropdown. The first request fills
 * the dropdown from the database and can preset the selection and axis limits from the query
 * string. Choosing an equipment first checks for its realtime XML file under XMLData/REALTIME. If
 * the file exists, settings are loaded into hidden fields and the table rows and channel cells are
 * shown to match the equipment's type group. Limits are then read into the axis text boxes, and
 * chart XML is built that streams from OnlineGraphData. The hidden fields keep this state across
 * postbacks, so the timer and replot handlers can rebuild the layout without querying again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data;
using System.Data.SqlClient;
using System.IO;

namespace TalveNor.ICDAS_3_0.Real_Time
{
    public partial class RealTimeDisplay : System.Web.UI.Page
    {
        #region Declaration Part

        /// <summary>
        /// Fixed-size buffers of 120, 10, 20 and 20 entries, created fresh for every page instance.
        /// </summary>
        String[] values = new String[120];
        Decimal[] YAxisValue = new Decimal[10];
        Decimal[] YaxisTempParameters = new Decimal[20];
        Decimal[] YaxisHumidParameters = new Decimal[20];

        /// <summary>
        /// One helper instance shared by every method here to build SQL parameters, fetch the form
        /// title, translate numbers and raise alerts.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();

        #endregion

        #region Page Events
        /// <summary>
        /// Runs the setup only on the first request; on postbacks the dropdown, text boxes and
        /// hidden fields are restored from view state instead.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                lblFormTitle.Text = objGeneralFunction.GetFormTitle();
                // This call already runs the selection handler for the "Select Equipment" entry,
                // so the page starts with every realtime panel hidden.
                FiilEquipment();
                if (Request.QueryString["Eid"] != null)
                {
                    // Setting SelectedValue in code does not raise SelectedIndexChanged, so this
                    // only changes which item is selected; panels stay as they were until the user
                    // picks again.
                    ddlEquipment.SelectedValue = Convert.ToString(Request.QueryString["Eid"]);
                }
                if (Request.QueryString["PLL"] != null)
                {
                    // The four limit values are copied as raw text; they only reach the chart
                    // through TranslateNumber in CreateLineChart, and GetLowHighValue overwrites
                    // them whenever an equipment is selected.
                    txtPLLValue.Text = Request.QueryString["PLL"].ToString();
                }
                if (Request.QueryString["PUL"] != null)
                {
                    txtPULValue.Text = Request.QueryString["PUL"].ToString();
                }
                if (Request.QueryString["SLL"] != null)
                {
                    txtSLLValue.Text = Request.QueryString["SLL"].ToString();
                }
                if (Request.QueryString["SUL"] != null)
                {
                    txtSULValue.Text = Request.QueryString["SUL"].ToString();
                }
            }


        }
        #endregion

        #region Functions

        /// <summary>
        /// Binds the equipment list for the branch held in session and resets the page to the
        /// no-selection state; any exception, including a missing BranchId in session, ends in the
        /// empty catch with the list as far as it got.
        /// </summary>
        void FiilEquipment()
        {
            try
            {
                CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
                objDataLayer.ClearSessionDB();
                List<SqlParameter> prmSqlParameter = new List<SqlParameter>();
                DataSet dbDataSet = new DataSet();
                prmSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentStatus", 0, SqlDbType.BigInt, 0, ParameterDirection.Input));
                // Session["BranchId"] must be set, since ToString on a null session entry throws
                // before the query runs.
                prmSqlParameter.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                dbDataSet = objDataLayer.GetDataSet("EquipmentMaster_Populate", prmSqlParameter.ToArray(), "");


                ddlEquipment.DataSource = dbDataSet.Tables[0];
                // Columns are taken by position, so the procedure must return the id first and the
                // display name second.
                ddlEquipment.DataTextField = dbDataSet.Tables[0].Columns[1].ToString();
                ddlEquipment.DataValueField = dbDataSet.Tables[0].Columns[0].ToString();
                ddlEquipment.DataBind();

                // This placeholder sits at index 0, which is why every handler treats
                // SelectedIndex > 0 as a real equipment.
                ddlEquipment.Items.Insert(0, "Select Equipment");
                ddlEquipment.SelectedIndex = 0;
                ddlEquipment.SelectedValue = "0";
                // Called directly with null sender and event arguments; the handler reads neither,
                // so this just applies the index-0 branch that hides the panels.
                ddlEquipment_SelectedIndexChanged(null, null);

            }
            catch
            {
            }
        }

        /// <summary>
        /// Loads per-equipment display settings into hidden fields: table 1 gives one colour and
        /// one type per parameter, and table 2 gives the version number that BindRealTime compares
        /// against 400; an exception stops the work at that point.
        /// </summary>
        void GetViewState()
        {
            try
            {
                CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
                List<SqlParameter> prmSqlParameter = new List<SqlParameter>();
                // The selected value must be numeric because it is passed as a BigInt parameter.
                prmSqlParameter.Add(objGeneralFunction.GetSqlParameter("@RecordId", ddlEquipment.SelectedValue, SqlDbType.BigInt, 0, ParameterDirection.Input));
                DataSet dbDataSet = new DataSet();
                dbDataSet = objDataLayer.GetDataSet("Get_IOStatus_RealTime", prmSqlParameter.ToArray(), "");

                // The colour and type lists are cleared so each selection starts fresh. A comma is
                // added only between entries, never at the front.
                hdnParameterColorCode.Value = string.Empty;
                hdnParameterType.Value = string.Empty;
                // The two lists are built in step from the same rows, so the nth colour always
                // pairs with the nth type; for example rows with colours A and B give "A,B".
                for (int il = 0; il < dbDataSet.Tables[1].Rows.Count; il++)
                {

                    if (hdnParameterColorCode.Value != string.Empty)
                        hdnParameterColorCode.Value = hdnParameterColorCode.Value + ",";

                    if (hdnParameterType.Value != string.Empty)
                        hdnParameterType.Value = hdnParameterType.Value + ",";

                    hdnParameterColorCode.Value = hdnParameterColorCode.Value + dbDataSet.Tables[1].Rows[il]["ParameterColorCode"].ToString();
                    hdnParameterType.Value = hdnParameterType.Value + dbDataSet.Tables[1].Rows[il]["ParameterType"].ToString();

                }
                // Only the first row of table 2 is read; if that table is empty this throws and
                // the catch leaves hdnVersion with its previous value.
                hdnVersion.Value = dbDataSet.Tables[2].Rows[0]["Version"].ToString();

            }
            catch
            {
            }
        }

        #endregion

        #region Grid Events

        /// <summary>
        /// Handles an equipment pick and also the reset call from FiilEquipment. A real pick loads
        /// settings, lays out rows and cells, fills limits, builds the chart and asks the browser
        /// to run GetChart(). The placeholder hides every realtime panel.
        /// </summary>
        protected void ddlEquipment_SelectedIndexChanged(object sender, EventArgs e)
        {

            // Humidity starts hidden on every call and is shown again only for the dual-value type
            // groups further down.
            trHumidity.Visible = false;
            if (ddlEquipment.SelectedIndex > 0)
            {
                ChannelRow.Visible = true;
                tblRealTime.Visible = true;
                trTemperature.Visible = true;
                hdnEquipmentMasterId.Value = ddlEquipment.SelectedValue;

                // The file name is the equipment id plus a suffix, for example id 15 maps to
                // ~/XMLData/REALTIME/15_REALTIME.xml; without that file nothing is queried and
                // only an alert is shown.
                if (File.Exists(Server.MapPath("~/XMLData/REALTIME/" + ddlEquipment.SelectedValue + "_REALTIME.xml")))
                {
                    // Must run before BindRealTime, which converts hdnVersion to an integer to
                    // decide on the extra alarm columns.
                    GetViewState();
                    CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
                    List<SqlParameter> prmSqlParameter = new List<SqlParameter>();
                    DataSet dbDataSet = new DataSet();
                    prmSqlParameter.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", ddlEquipment.SelectedValue, SqlDbType.BigInt, 0, ParameterDirection.Input));
                    prmSqlParameter.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                    prmSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentStatus", 2, SqlDbType.BigInt, 0, ParameterDirection.Input));
                    // The first row of this list supplies the type group and the number of active
                    // channels that the layout below depends on; an empty result makes Rows[0]
                    // throw.
                    dbDataSet = objDataLayer.GetDataSet("EquipmentMaster_List", prmSqlParameter.ToArray(), "");
                    hdnEquipTypeGroup.Value = dbDataSet.Tables[0].Rows[0]["EquipmentTypeGroup"].ToString();
                    hdnActiveChannel.Value = dbDataSet.Tables[0].Rows[0]["ActiveChannel"].ToString();
                    dbDataSet.Dispose();
                    divRealtime.Visible = true;
                    // The chart literal stays hidden here and is shown by tmrRealTimeDisplay_Tick
                    // on the next tick.
                    LitLine.Visible = false;

                    // Order matters: BindRealTime needs the hidden fields set above, and
                    // GetLowHighValue fills the limit text boxes that CreateLineChart reads for
                    // the axis range.
                    BindRealTime();
                    GetLowHighValue();
                    // The chart and its feed (OnlineGraphData reads Session["EquipmentId"]) follow the pick.
                    CreateLineChart();

                    tblRealTime.Visible = true;


                    // All eight channel columns (indices 0 to 7) are hidden first so a previous
                    // equipment with more channels leaves nothing visible; the cells cr, temp and
                    // humid with each index must exist, or FindControl returns null and setting
                    // Visible throws.
                    for (int il = 0; il < 8; il++)
                    {
                        ContentPlaceHolder myContentPlaceHolder = this.Page.Master.FindControl("ContentPlaceHolder1") as ContentPlaceHolder;
                        HtmlTableCell clCell = myContentPlaceHolder.FindControl("cr" + il.ToString()) as HtmlTableCell;
                        clCell.Visible = false;
                        HtmlTableCell tmCell = myContentPlaceHolder.FindControl("temp" + il.ToString()) as HtmlTableCell;
                        tmCell.Visible = false;
                        HtmlTableCell hdCell = myContentPlaceHolder.FindControl("humid" + il.ToString()) as HtmlTableCell;
                        hdCell.Visible = false;
                    }

                    // Single-value groups: CI, TC, SHC, LO and VO match anywhere in the code, but
                    // PS must match exactly, so a group of PSH falls through to the dual branch.
                    if (hdnEquipTypeGroup.Value.ToString().Contains("CI") || hdnEquipTypeGroup.Value.ToString() == "PS" || hdnEquipTypeGroup.Value.ToString().Contains("TC") || hdnEquipTypeGroup.Value.ToString().Contains("SHC") || hdnEquipTypeGroup.Value.ToString().Contains("LO") || hdnEquipTypeGroup.Value.ToString().Contains("VO"))
                    {
                        trTemperature.Visible = true;
                        // One column per active channel, for example ActiveChannel 3 shows cr0 to
                        // cr2 with temp0 to temp2; each index shown needs its cells to exist.
                        for (int il = 0; il < Convert.ToInt32(hdnActiveChannel.Value); il++)
                        {
                            ContentPlaceHolder myContentPlaceHolder = this.Page.Master.FindControl("ContentPlaceHolder1") as ContentPlaceHolder;
                            HtmlTableCell clCell = myContentPlaceHolder.FindControl("cr" + il.ToString()) as HtmlTableCell;
                            clCell.Visible = true;
                            HtmlTableCell tmCell = myContentPlaceHolder.FindControl("temp" + il.ToString()) as HtmlTableCell;
                            tmCell.Visible = true;
                        }
                    }
                    else
                    {
                        trTemperature.Visible = true;
                        trHumidity.Visible = true;

                        // Dual-value groups pair temperature and humidity, so the channel count is
                        // halved with integer division, for example 6 shows columns 0 to 2 and 5
                        // shows columns 0 and 1.
                        for (int il = (Convert.ToInt32(hdnActiveChannel.Value)) / 2, xx = 0; xx < il; xx++)
                        {
                            ContentPlaceHolder myContentPlaceHolder = this.Page.Master.FindControl("ContentPlaceHolder1") as ContentPlaceHolder;
                            HtmlTableCell clCell = myContentPlaceHolder.FindControl("cr" + xx.ToString()) as HtmlTableCell;
                            clCell.Visible = true;
                            HtmlTableCell tmCell = myContentPlaceHolder.FindControl("temp" + xx.ToString()) as HtmlTableCell;
                            tmCell.Visible = true;
                            HtmlTableCell hdCell = myContentPlaceHolder.FindControl("humid" + xx.ToString()) as HtmlTableCell;
                            hdCell.Visible = true;
                        }
                    }
                    // Registered through ScriptManager so GetChart() also runs after partial
                    // postbacks; the fixed key means one registration per response.
                    ScriptManager.RegisterStartupScript(Page, Page.GetType(), "myJsFn", "GetChart();", true);
                }
                else
                {
                    objGeneralFunction.BootBoxAlert("DATA IS NOT AVAILABLE", this.Page);
                }
            }
            else
            {
                // The placeholder hides all realtime tables and the chart.
                divRealtime.Visible = false;
                trTemperature.Visible = false;
                trHumidity.Visible = false;
                tblSetting.Visible = false;
                tblUpperLower.Visible = false;
                LitLine.Visible = false;
                tempMsg.Visible = false;
            }



        }


        /// <summary>
        /// Sets row, header and cell visibility from hdnEquipTypeGroup and hdnVersion alone, so it
        /// can be rerun by the timer and replot button without database calls, as long as an
        /// earlier selection filled those fields.
        /// </summary>
        private void BindRealTime()
        {
            // Headers are reset on every call so the DC renaming below does not carry over to
            // another equipment.
            TempHeader.InnerText = "Temperature";
            HumHeader.InnerText = "Humidity";

            // Same single-value test as in the selection handler; the else branch also shows the
            // humidity settings and the second pair of limit cells.
            if (hdnEquipTypeGroup.Value.ToString().Contains("CI") || hdnEquipTypeGroup.Value.ToString() == "PS" || hdnEquipTypeGroup.Value.ToString().Contains("TC") || hdnEquipTypeGroup.Value.ToString().Contains("SHC") || hdnEquipTypeGroup.Value.ToString().Contains("LO") || hdnEquipTypeGroup.Value.ToString().Contains("VO"))
            {
                trTemperature.Visible = true;
                trHumidity.Visible = false;
                trHumidSetting.Visible = false;
                tdSLL.Visible = false;
                tdSUL.Visible = false;

            }
            else
            {
                trTemperature.Visible = true;
                trHumidity.Visible = true;
                trHumidSetting.Visible = true;
                tdSLL.Visible = true;
                tdSUL.Visible = true;
            }
            // DC is a dual-value group whose two series are headed as two chambers instead of
            // temperature and humidity.
            if (hdnEquipTypeGroup.Value == "DC")
            {
                TempHeader.InnerText = "Chamber 1";
                HumHeader.InnerText = "Chamber 2";

            }

            // The settings and limit tables follow the realtime table, which the selection handler
            // makes visible before calling this.
            if (tblRealTime.Visible)
            {
                tblSetting.Visible = true;
                tblUpperLower.Visible = true;
            }
            else
            {
                tblSetting.Visible = false;
                tblUpperLower.Visible = false;
            }
            // Soak time cells show only for TC groups; humidity settings are hidden again for
            // them.
            if (hdnEquipTypeGroup.Value.Contains("TC"))
            {
                tdST.Visible = true;
                tdTempST.Visible = true;
                tdEST.Visible = true;
                tdTempEST.Visible = true;
                trHumidSetting.Visible = false;

            }
            else
            {
                tdST.Visible = false;
                tdTempST.Visible = false;
                tdTempEST.Visible = false;
                tdEST.Visible = false;
            }

            // hdnVersion must hold an integer: an empty or non-numeric value makes Convert.ToInt32
            // throw, which btnReplot_Click catches and tmrRealTimeValues_Tick does not.
            if (Convert.ToInt32(hdnVersion.Value) > 400)
            {
                tdLLA.Visible = true;
                tdHHA.Visible = true;
                tdTempLLA.Visible = true;
                tdTempHHA.Visible = true;
                tdHumidLLA.Visible = true;
                tdHumidHHA.Visible = true;
            }
            else
            {
                tdLLA.Visible = false;
                tdHHA.Visible = false;
                tdTempLLA.Visible = false;
                tdTempHHA.Visible = false;
                tdHumidLLA.Visible = false;
                tdHumidHHA.Visible = false;
            }



        }

        /// <summary>
        /// Reads the equipment's realtime XML, decrypts each stored last value back into its row,
        /// and looks up the rows of myDataset table 1 that share the parameter's
        /// EquipmentMasterParameterId.
        /// </summary>
        void BindRealTimeValues(DataSet myDataset)
        {
            tblRealTime.Visible = true;

            string id = string.Empty;
            string parametervalue = string.Empty;


            // A two-column table of type and decimal value, built here and kept local to the
            // method.
            DataTable dtCleanSource = new System.Data.DataTable();
            dtCleanSource.Columns.Add("ParameterType", typeof(String));
            dtCleanSource.Columns.Add("ParameterValue", typeof(Decimal));


            // With no real selection the id falls back to "0", which points at 0_REALTIME.xml.
            if (ddlEquipment.SelectedIndex > 0)
                id = ddlEquipment.SelectedValue;
            else
                id = "0";


            DataSet parameterdataset1 = new DataSet();

            try
            {
                // Any read or parse failure of the XML file returns quietly, leaving only the
                // realtime table made visible above.
                parameterdataset1.ReadXml(Server.MapPath("~/XMLData/REALTIME/" + id + "_REALTIME.xml"));
            }
            catch (Exception)
            {
                return;
            }


            if (parameterdataset1.Tables.Count > 0)
            {

                for (int ik = 0; ik < parameterdataset1.Tables[0].Rows.Count; ik++)
                {
                    // Values in the file are stored encrypted; the decrypted text replaces the
                    // original in the in-memory row so later reads see plain values.
                    parametervalue = parameterdataset1.Tables[0].Rows[ik]["ParameterLastValue"].ToString();
                    parametervalue = clsCryptography.Decrypt(parametervalue);

                    parameterdataset1.Tables[0].Rows[ik]["ParameterLastValue"] = parametervalue;



                    Decimal[] PYAxisValue = new Decimal[120];

                    Decimal[] SYAxisValue = new Decimal[120];


                    DataRow[] dr;
                    // The id is placed unquoted in the Select filter, so it must be numeric for
                    // the expression to parse.
                    dr = myDataset.Tables[1].Select("EquipmentMasterParameterId = " + parameterdataset1.Tables[0].Rows[ik]["EquipmentMasterParameterId"]);


                }

            }
            else
            {

            }
        }



        #endregion

        #region RealTime

        /// <summary>
        /// Rebuilds the layout for the current equipment after the user changes the limit text
        /// boxes; exceptions are caught so a bad hidden value does not break the page.
        /// </summary>
        protected void btnReplot_Click(object sender, EventArgs e)
        {
            try
            {
                if (ddlEquipment.SelectedIndex > 0)
                {

                    BindRealTime();

                }
            }
            catch { }

        }

        /// <summary>
        /// Reveals the chart once the first tick arrives, since the selection handler renders it
        /// hidden, and hides the temporary message.
        /// </summary>
        protected void tmrRealTimeDisplay_Tick(object sender, EventArgs e)
        {
            LitLine.Visible = true;

            tempMsg.Visible = false;
        }

        /// <summary>
        /// Builds the streaming chart XML for the selected equipment. The browser chart fetches its
        /// data from OnlineGraphData every 3 seconds, so the datasets are left empty here. The axis
        /// range comes from the limit text boxes, and nothing is rendered when the equipment has no
        /// parameters.
        /// </summary>
        private void CreateLineChart()
        {
            string id = string.Empty;
            String sTempLineChart;
            int total;
            String Humid = "";
            int ik;
            CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
            List<SqlParameter> prmSqlParameter = new List<SqlParameter>();
            if (ddlEquipment.SelectedIndex > 0)
                id = ddlEquipment.SelectedValue;
            else
                id = "0";



            // An empty parameter name with axis 2 is passed to the list procedure; each returned
            // row is one plotted series carrying its name, unit, axis and colour.
            prmSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", id, SqlDbType.BigInt, 0, ParameterDirection.Input));
            prmSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ParameterName", "", SqlDbType.VarChar, 100, ParameterDirection.Input));
            prmSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ParameterAxis", 2, SqlDbType.TinyInt, 0, ParameterDirection.Input));

            DataSet dbDataSet = new DataSet();
            dbDataSet = objDataLayer.GetDataSet("EquipmentMasterParameter_ListData", prmSqlParameter.ToArray(), "");

            total = dbDataSet.Tables[0].Rows.Count;
            // With no parameter rows, LitLine and Session["EquipmentId"] keep their previous
            // contents.
            if (total > 0)
            {
                Session["EquipmentId"] = ddlEquipment.SelectedValue;

                String TempValue = dbDataSet.Tables[0].Rows[0]["ParameterUnit"].ToString();

                // Dual-axis groups (HC or PSH or CO2 anywhere in the code, or exactly DC) take the
                // secondary unit from the second row, so they need at least two parameter rows or
                // Rows[1] throws.
                if (hdnEquipTypeGroup.Value.ToString().Contains("HC") || hdnEquipTypeGroup.Value.ToString() == "DC" || hdnEquipTypeGroup.Value.ToString().Contains("PSH") || hdnEquipTypeGroup.Value.ToString().Contains("CO2"))
                {
                    Humid = dbDataSet.Tables[0].Rows[1]["ParameterUnit"].ToString();
                }
                // The chart polls the OnlineGraphData URL every 3 seconds and keeps 30 points on
                // screen.
                sTempLineChart = "<chart  manageResize='1' bgAlpha='0,0' canvasBgAlpha='0' palette='3'  dataStreamURL='OnlineGraphData' refreshInterval='3' numberPrefix=''";


                sTempLineChart = sTempLineChart + @"SNumberPrefix='' setAdaptiveYMin='1' setAdaptiveSYMin='1' xAxisName=' ' showRealTimeValue='0' realTimeValuePadding='0' labelDisplay='Rotate' ";
                sTempLineChart = sTempLineChart + @"slantLabels='1' numDisplaySets='30' labelStep='1' numvdivlines='5' showAlternateHGridColor='0' xAxisNamePadding='30' ";
                if (hdnEquipTypeGroup.Value.ToString().Contains("HC") || hdnEquipTypeGroup.Value.ToString() == "DC" || hdnEquipTypeGroup.Value.ToString().Contains("PSH") || hdnEquipTypeGroup.Value.ToString().Contains("CO2"))
                {
                    // Primary axis range comes from the P text boxes and secondary from the S text
                    // boxes, each passed through TranslateNumber first; single-axis charts use
                    // only the P pair.
                    sTempLineChart = sTempLineChart + @" pyAxisName='" + TempValue + "' syAxisName='" + Humid + "' PYAxisMinValue='" + objGeneralFunction.TranslateNumber(txtPLLValue.Text) + "' PYAxisMaxValue='" + objGeneralFunction.TranslateNumber(txtPULValue.Text) + "' SYAxisMinValue='" + objGeneralFunction.TranslateNumber(txtSLLValue.Text) + @"' SYAXisMaxValue='" + objGeneralFunction.TranslateNumber(txtSULValue.Text) + @"'";
                }
                else
                {
                    sTempLineChart = sTempLineChart + @" yAxisName='" + TempValue + "'  showAlternateHGridColor='0' YAxisMinValue='" + objGeneralFunction.TranslateNumber(txtPLLValue.Text) + "' YAXisMaxValue='" + objGeneralFunction.TranslateNumber(txtPULValue.Text) + @"'";
                }
                sTempLineChart = sTempLineChart + @" >";

                // Each parameter row becomes one empty dataset in query order; in dual charts axis
                // "0" plots against the primary axis and any other value against the secondary,
                // for example temperature on 0 and humidity on 1.
                for (ik = 0; ik < total; ik++)
                {
                    if (hdnEquipTypeGroup.Value.ToString().Contains("HC") || hdnEquipTypeGroup.Value.ToString() == "DC" || hdnEquipTypeGroup.Value.ToString().Contains("PSH") || hdnEquipTypeGroup.Value.ToString().Contains("CO2"))
                    {
                        if (dbDataSet.Tables[0].Rows[ik]["ParameterAxis"].ToString() == "0")
                        {
                            sTempLineChart = sTempLineChart + @"<dataset seriesName='" + dbDataSet.Tables[0].Rows[ik]["ParameterName"].ToString() + "' showValues='0' anchorAlpha='0' lineThickness='2'  parentYAxis='P' color='" + dbDataSet.Tables[0].Rows[ik]["ParameterColorCode"].ToString() + "'></dataset>";
                        }
                        else
                        {
                            sTempLineChart = sTempLineChart + @"<dataset seriesName='" + dbDataSet.Tables[0].Rows[ik]["ParameterName"].ToString() + "' showValues='0' anchorAlpha='0' lineThickness='2'  parentYAxis='S' color='" + dbDataSet.Tables[0].Rows[ik]["ParameterColorCode"].ToString() + "'></dataset>";
                        }
                    }
                    else
                    {
                        sTempLineChart = sTempLineChart + @"<dataset seriesName='" + dbDataSet.Tables[0].Rows[ik]["ParameterName"].ToString() + "' showValues='0' anchorAlpha='0' lineThickness='2'  parentYAxis='P' color='" + dbDataSet.Tables[0].Rows[ik]["ParameterColorCode"].ToString() + "'></dataset>";
                    }
                }

                // The style block applies a 14-point font to the caption and the realtime value.
                sTempLineChart += "<styles>";
                sTempLineChart += "<definition>";
                sTempLineChart += "<style type='font' name='captionFont' size='14' /> ";
                sTempLineChart += "</definition>";
                sTempLineChart += "<application>";
                sTempLineChart += "<apply toObject='Caption' styles='captionFont' /> ";
                sTempLineChart += "<apply toObject='Realtimevalue' styles='captionFont' /> ";
                sTempLineChart += "</application>";
                sTempLineChart += "</styles>";
                sTempLineChart += "</chart >";

                // Dual charts use the dual-Y realtime movie and single charts the plain one; both
                // render at full width and 400 pixels high under the id myNext1.
                if (hdnEquipTypeGroup.Value.ToString().Contains("HC") || hdnEquipTypeGroup.Value.ToString() == "DC" || hdnEquipTypeGroup.Value.ToString().Contains("PSH") || hdnEquipTypeGroup.Value.ToString().Contains("CO2"))
                {

                    LitLine.Text = FusionCharts.RenderChartHTML("../../FusionCharts/RealTimeLineDY.swf", "", sTempLineChart.ToString(), "myNext1", "100%", "400", false);
                }
                else
                {

                    LitLine.Text = FusionCharts.RenderChartHTML("../../FusionCharts/RealTimeLine.swf", "", sTempLineChart.ToString(), "myNext1", "100%", "400", false);
                }




            }
        }

        /// <summary>
        /// Reapplies the visibility rules on each tick from the hidden fields alone; the database
        /// is not queried again.
        /// </summary>
        protected void tmrRealTimeValues_Tick(object sender, EventArgs e)
        {
            BindRealTime();
        }

        /// <summary>
        /// Builds a chart like CreateLineChart but without a data stream URL, filling each dataset
        /// with values from the realtime XML file instead, and uses the session screen width for
        /// the chart size.
        /// </summary>
        protected void NewLineChart()
        {
            string id = string.Empty;
            String sTempLineChart;

            String Humid = "";
            DataSet fileDataSet = new DataSet();

            if (ddlEquipment.SelectedIndex > 0)
            {
                id = ddlEquipment.SelectedValue;
                // Only a real selection reads the XML, so with the placeholder fileDataSet has no
                // tables and every dataset is written empty.
                fileDataSet.ReadXml(Server.MapPath("~/XMLData/REALTIME/" + id + "_REALTIME.xml"));
            }
            else
                id = "0";

            // The file's last write time decides below whether its values are recent enough to
            // plot.
            DateTime LastIoTime = File.GetLastWriteTime(Server.MapPath("~/XMLData/REALTIME/" + id + "_REALTIME.xml"));

            DataSet dbDataSet = new DataSet();

            CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
            List<SqlParameter> prmSqlParameter = new List<SqlParameter>();


            prmSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", id, SqlDbType.BigInt, 0, ParameterDirection.Input));
            prmSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ParameterName", "", SqlDbType.VarChar, 100, ParameterDirection.Input));

            prmSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ParameterAxis", 2, SqlDbType.TinyInt, 0, ParameterDirection.Input));


            dbDataSet = objDataLayer.GetDataSet("EquipmentMasterParameter_ListData", prmSqlParameter.ToArray(), "");

            // Same parameter query and same dual-axis rule as CreateLineChart, including the need
            // for a second row in dual groups.
            if (dbDataSet.Tables[0].Rows.Count > 0)
            {
                Session["EquipmentId"] = ddlEquipment.SelectedValue;

                String TempValue = dbDataSet.Tables[0].Rows[0]["ParameterUnit"].ToString();

                if (hdnEquipTypeGroup.Value.ToString().Contains("HC") || hdnEquipTypeGroup.Value.ToString() == "DC" || hdnEquipTypeGroup.Value.ToString().Contains("PSH") || hdnEquipTypeGroup.Value.ToString().Contains("CO2"))
                {
                    Humid = dbDataSet.Tables[0].Rows[1]["ParameterUnit"].ToString();
                }

                sTempLineChart = "<chart manageResize='1' bgAlpha='0,0' canvasBgAlpha='0' palette='3' refreshInterval='3' numberPrefix=''";


                // Attributes match the streaming chart except that no data URL is given, so the
                // points written here are all the chart shows.
                sTempLineChart = sTempLineChart + @"SNumberPrefix='' setAdaptiveYMin='1' setAdaptiveSYMin='1' xAxisName=' ' showRealTimeValue='0' realTimeValuePadding='0' labelDisplay='Rotate' slantLabels='1' numDisplaySets='30' labelStep='1' numvdivlines='5' showAlternateHGridColor='0' xAxisNamePadding='30' ";
                if (hdnEquipTypeGroup.Value.ToString().Contains("HC") || hdnEquipTypeGroup.Value.ToString() == "DC" || hdnEquipTypeGroup.Value.ToString().Contains("PSH") || hdnEquipTypeGroup.Value.ToString().Contains("CO2"))
                {
                    sTempLineChart = sTempLineChart + @" pyAxisName='" + TempValue + "' syAxisName='" + Humid + "' PYAxisMinValue='" + objGeneralFunction.TranslateNumber(txtPLLValue.Text) + "' PYAxisMaxValue='" + objGeneralFunction.TranslateNumber(txtPULValue.Text) + "' SYAxisMinValue='" + objGeneralFunction.TranslateNumber(txtSLLValue.Text) + @"' SYAXisMaxValue='" + objGeneralFunction.TranslateNumber(txtSULValue.Text) + @"'";
                }
                else
                {
                    sTempLineChart = sTempLineChart + @" yAxisName='" + TempValue + "'  showAlternateHGridColor='0' YAxisMinValue='" + objGeneralFunction.TranslateNumber(txtPLLValue.Text) + "' YAXisMaxValue='" + objGeneralFunction.TranslateNumber(txtPULValue.Text) + @"'";
                }
                sTempLineChart = sTempLineChart + @" >";


                for (int ik = 0; ik < dbDataSet.Tables[0].Rows.Count; ik++)
                {
                    if (hdnEquipTypeGroup.Value.ToString().Contains("HC") || hdnEquipTypeGroup.Value.ToString() == "DC" || hdnEquipTypeGroup.Value.ToString().Contains("PSH") || hdnEquipTypeGroup.Value.ToString().Contains("CO2"))
                    {
                        if (dbDataSet.Tables[0].Rows[ik]["ParameterAxis"].ToString() == "0")
                        {
                            sTempLineChart = sTempLineChart + @"<dataset seriesName='" + dbDataSet.Tables[0].Rows[ik]["ParameterName"].ToString() + "' showValues='0' anchorAlpha='0' lineThickness='2'  parentYAxis='P' color='" + dbDataSet.Tables[0].Rows[ik]["ParameterColorCode"].ToString() + "'>";

                        }
                        else
                        {
                            sTempLineChart = sTempLineChart + @"<dataset seriesName='" + dbDataSet.Tables[0].Rows[ik]["ParameterName"].ToString() + "' showValues='0' anchorAlpha='0' lineThickness='2'  parentYAxis='S' color='" + dbDataSet.Tables[0].Rows[ik]["ParameterColorCode"].ToString() + "'>";
                        }
                    }
                    else
                    {
                        sTempLineChart = sTempLineChart + @"<dataset seriesName='" + dbDataSet.Tables[0].Rows[ik]["ParameterName"].ToString() + "' showValues='0' anchorAlpha='0' lineThickness='2'  parentYAxis='P' color='" + dbDataSet.Tables[0].Rows[ik]["ParameterColorCode"].ToString() + "'>";

                    }
                    // The file's rows are matched to parameters by position, so the XML must list
                    // parameters in the same order as the query.
                    if (fileDataSet.Tables.Count > 0)
                    {
                        for (int il = 0; il < fileDataSet.Tables[0].Rows.Count; il++)
                        {
                            // If the file was last written more than 10 minutes before now
                            // (Date_Diff with "m"), zeros are plotted in place of the stored
                            // values; for example a file written 12 minutes ago gives 0.0 points.
                            if (objGeneralFunction.Date_Diff(LastIoTime.ToString(), DateTime.Now.ToString(), "m") > 10)
                            {
                                String value = "0.0";
                                sTempLineChart = sTempLineChart + @"<set value='" + value + "' />";
                            }
                            else
                            {
                                // Stored values are encrypted and are decrypted before being
                                // written into the chart.
                                String value = clsCryptography.Decrypt(fileDataSet.Tables[0].Rows[ik]["ParameterLastValue"].ToString());
                                sTempLineChart = sTempLineChart + @"<set value='" + value + "' />";
                            }
                        }
                    }
                    sTempLineChart += "</dataset>";

                }

                if (hdnEquipTypeGroup.Value.ToString().Contains("HC") || hdnEquipTypeGroup.Value.ToString() == "DC" || hdnEquipTypeGroup.Value.ToString().Contains("PSH") || hdnEquipTypeGroup.Value.ToString().Contains("CO2"))
                {

                    // Width is the session SWidth minus 300, for example 1366 gives 1066,
                    // converted through Int16; height stays 400.
                    LitLine.Text = FusionCharts.RenderChart("../../FusionCharts/RealTimeLineDY.swf", "", sTempLineChart.ToString(), "myNext1", (Convert.ToString(Convert.ToInt16(Session["SWidth"]) - 300)), "400", false, false);
                }
                else
                {

                    LitLine.Text = FusionCharts.RenderChart("../../FusionCharts/RealTimeLine.swf", "", sTempLineChart.ToString(), "myNext1", (Convert.ToString(Convert.ToInt16(Session["SWidth"]) - 300)), "400", false, false);
                }


            }
        }



        /// <summary>
        /// Fills the set value and limit cells and the chart's axis text boxes from the equipment's
        /// first EquipmentMaster_List row. Any exception ends in the empty catch, and fields not
        /// yet reached keep their previous values.
        /// </summary>
        protected void GetLowHighValue()
        {
            try
            {


                CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
                List<SqlParameter> prmSqlParameter = new List<SqlParameter>();
                DataSet dbDataSet = new DataSet();
                // Same procedure and parameters as the selection handler, so the row matches the
                // one that supplied hdnEquipTypeGroup.
                prmSqlParameter.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", ddlEquipment.SelectedValue, SqlDbType.BigInt, 0, ParameterDirection.Input));
                prmSqlParameter.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                prmSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentStatus", 2, SqlDbType.BigInt, 0, ParameterDirection.Input));
                dbDataSet = objDataLayer.GetDataSet("EquipmentMaster_List", prmSqlParameter.ToArray(), "");
                // Soak time and elapsed soak time are shown only for TC groups, matching the cells
                // BindRealTime reveals.
                if (hdnEquipTypeGroup.Value.Contains("TC"))
                {
                    tdTempST.InnerText = dbDataSet.Tables[0].Rows[0]["SoakTime"].ToString();
                    tdTempEST.InnerText = dbDataSet.Tables[0].Rows[0]["ElaspsedSoakTime"].ToString();
                }
                // Humidity values are written for every group; for single-value groups their row
                // stays hidden.
                tdTempSV.InnerText = dbDataSet.Tables[0].Rows[0]["TempratureSetValue"].ToString();
                tdTempLA.InnerText = dbDataSet.Tables[0].Rows[0]["TempratureLowerLimit"].ToString();
                tdTempHA.InnerText = dbDataSet.Tables[0].Rows[0]["TempratureUpperLimit"].ToString();
                tdHumidSV.InnerText = dbDataSet.Tables[0].Rows[0]["HumiditySetValue"].ToString();
                tdHumidLA.InnerText = dbDataSet.Tables[0].Rows[0]["HumidityLowerLimit"].ToString();
                tdHumidHA.InnerText = dbDataSet.Tables[0].Rows[0]["HumidityUpperLimit"].ToString();
                // The version check reads this row directly rather than hdnVersion; above 400 the
                // outer alarm limits are both displayed and used as the chart range.
                if (Convert.ToInt32(dbDataSet.Tables[0].Rows[0]["Version"]) > 400)
                {
                    tdTempLLA.InnerText = dbDataSet.Tables[0].Rows[0]["TempratureLowerLowerLimit"].ToString();
                    tdHumidLLA.InnerText = dbDataSet.Tables[0].Rows[0]["HumidityLowerLowerLimit"].ToString();
                    tdTempHHA.InnerText = dbDataSet.Tables[0].Rows[0]["TempratureUpperUpperLimit"].ToString();
                    tdHumidHHA.InnerText = dbDataSet.Tables[0].Rows[0]["HumidityUpperUpperLimit"].ToString();

                    // These writes replace any limits passed in the query string once an equipment
                    // is selected, for example lower-lower -5 and upper-upper 45 give a primary
                    // axis from -5 to 45.
                    txtPLLValue.Text = dbDataSet.Tables[0].Rows[0]["TempratureLowerLowerLimit"].ToString().Trim();
                    txtPULValue.Text = dbDataSet.Tables[0].Rows[0]["TempratureUpperUpperLimit"].ToString().Trim();

                    // Dual groups range the secondary axis on humidity; single groups copy the
                    // temperature range into it so both pairs agree.
                    if (hdnEquipTypeGroup.Value.ToString().Contains("HC") || hdnEquipTypeGroup.Value.ToString() == "DC" || hdnEquipTypeGroup.Value.ToString().Contains("PSH") || hdnEquipTypeGroup.Value.ToString().Contains("CO2"))
                    {
                        txtSLLValue.Text = dbDataSet.Tables[0].Rows[0]["HumidityLowerLowerLimit"].ToString().Trim();
                        txtSULValue.Text = dbDataSet.Tables[0].Rows[0]["HumidityUpperUpperLimit"].ToString().Trim();
                    }
                    else
                    {
                        txtSLLValue.Text = dbDataSet.Tables[0].Rows[0]["TempratureLowerLowerLimit"].ToString().Trim();
                        txtSULValue.Text = dbDataSet.Tables[0].Rows[0]["TempratureUpperUpperLimit"].ToString().Trim();
                    }
                }
                else
                {

                    // At version 400 or below only the inner limits exist, so they set the chart
                    // range, with the same humidity or temperature choice for the secondary pair.
                    txtPLLValue.Text = dbDataSet.Tables[0].Rows[0]["TempratureLowerLimit"].ToString().Trim();
                    txtPULValue.Text = dbDataSet.Tables[0].Rows[0]["TempratureUpperLimit"].ToString().Trim();

                    if (hdnEquipTypeGroup.Value.ToString().Contains("HC") || hdnEquipTypeGroup.Value.ToString() == "DC" || hdnEquipTypeGroup.Value.ToString().Contains("PSH") || hdnEquipTypeGroup.Value.ToString().Contains("CO2"))
                    {
                        txtSLLValue.Text = dbDataSet.Tables[0].Rows[0]["HumidityLowerLimit"].ToString().Trim();
                        txtSULValue.Text = dbDataSet.Tables[0].Rows[0]["HumidityUpperLimit"].ToString().Trim();
                    }
                    else
                    {
                        txtSLLValue.Text = dbDataSet.Tables[0].Rows[0]["TempratureLowerLimit"].ToString().Trim();
                        txtSULValue.Text = dbDataSet.Tables[0].Rows[0]["TempratureUpperLimit"].ToString().Trim();
                    }
                }

            }
            catch
            {

            }
        }
        #endregion
    }
}
