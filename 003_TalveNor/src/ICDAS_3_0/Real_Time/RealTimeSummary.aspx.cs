/*
 * Builds a real-time summary page with one card per piece of equipment in the session's branch.
 * Each card shows online status, pending alarms, and set and present values for up to two
 * parameters. Page_Load renders the cards on first load and each timer tick renders them again,
 * both through BindRealTimeSummaryPage. That method gets the equipment list from
 * GetRealTimeDataset, alarm counts from a second stored procedure, and present values from a
 * per-equipment XML file whose ParameterLastValue fields are decrypted with clsCryptography. The
 * cards are built as HTML strings and joined into the dvGridview div, with the last readable XML
 * data kept in ViewState as a fallback.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data.SqlClient;
using System.Data;
using System.IO;
using System.Xml.XPath;

namespace TalveNor.ICDAS_3_0.Real_Time
{
    public partial class RealTimeSummary : System.Web.UI.Page
    {
        /// <summary>
        /// Shared helper, used here to read the form title and to build each SqlParameter passed to
        /// the stored procedures.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();

        /// <summary>
        /// Builds the cards only on the first request. Later refreshes come through tmr_Tick, so a
        /// postback alone does not rebuild them here.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            // Any exception from the title lookup or the first bind is swallowed, so the page
            // still renders with whatever was set before the failure.
            try
            {
                if (!IsPostBack)
                {
                    lblFormTitle.Text = objGeneralFunction.GetFormTitle();
                    BindRealTimeSummaryPage();
                }
            }
            catch
            {
            }
        }

        DataSet GetRealTimeDataset()
        {
            CALVIVIO_DataLayer calvivioLayer = new CALVIVIO_DataLayer();
            calvivioLayer.ClearSessionDB();

            List<SqlParameter> ListSqlParams = new List<SqlParameter>();
            DataSet ds = new DataSet();
            DataSet dsEquipmentMaster = new DataSet();

            try
            {
                // Both values go in as BigInt input parameters. Session["BranchId"] must be
                // present, because a null session value throws in ToString and falls into the
                // catch below.
                ListSqlParams.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", 0, SqlDbType.BigInt, 0, ParameterDirection.Input));
                ListSqlParams.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                ds = calvivioLayer.GetDataSet("EquipmentMaster_RealTimeSummary", ListSqlParams.ToArray(), "");
            }
            catch
            {

            }
            // On any failure this is still the empty DataSet created above, which has no tables at
            // all.
            return ds;
        }

        /// <summary>
        /// Builds the full card markup for every equipment row and assigns it to dvGridview. It
        /// needs the first table from GetRealTimeDataset, because ds.Tables[0] is read with no
        /// check that the table exists.
        /// </summary>
        void BindRealTimeSummaryPage()
        {
            DataSet ds = new DataSet();
            DataSet dsAlarms = new DataSet();
            ds = GetRealTimeDataset();
            CALVIVIO_DataLayer calvivioLayer = new CALVIVIO_DataLayer();
            calvivioLayer.ClearSessionDB();
            List<SqlParameter> ListSqlParams = new List<SqlParameter>();
            // This call sits outside any try block, so a missing BranchId or a failing procedure
            // propagates to Page_Load or tmr_Tick.
            ListSqlParams.Add(objGeneralFunction.GetSqlParameter("@BranchId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
            // The alarm rows are later read by the same index as the equipment rows. Both result
            // sets must therefore list equipment in the same order, and this one must have at
            // least as many rows.
            dsAlarms = calvivioLayer.GetDataSet("EquipmentMaster_HomePage_Display", ListSqlParams.ToArray(), "");

            string stringXmlScreenContent = string.Empty;
            string stringInnerHtml = string.Empty;
            string stringHTMLDesign = "0";

            // With no equipment rows, dvGridview is not assigned at all, so it keeps whatever
            // content it already had.
            if (ds.Tables[0].Rows.Count > 0)
            {
                for (int rowCount = 0; rowCount < ds.Tables[0].Rows.Count; rowCount++)
                {
                    // Reset for each equipment row, so each card starts from an empty string.
                    stringHTMLDesign = string.Empty;
                    try
                    {
                        DataSet dsXml = new DataSet();
                        DataRow[] rowsETemp = null;
                        DataRow[] rowsEhumidity = null;

                        try
                        {
                            // Each equipment's readings are in
                            // ~/XMLData/REALTIME/<EquipmentMasterId>_REALTIME.xml. For
                            // EquipmentMasterId 17, for example, the file is 17_REALTIME.xml.
                            dsXml.ReadXml(Server.MapPath("~/XMLData/REALTIME/" + ds.Tables[0].Rows[rowCount]["EquipmentMasterId"].ToString() + "_REALTIME.xml"));
                            // Stores the dataset in ViewState by row position, not by equipment
                            // id. A later fallback therefore only finds the right data if the
                            // equipment list keeps the same order between requests.
                            this.ViewState["EquipmentInXML" + rowCount] = dsXml;
                        }

                        catch (Exception ex)
                        {
                            // The fallback when the file can't be read. On the first request, or
                            // when no earlier copy was stored for this position, dsXml becomes
                            // null and the cards show Fetching.
                            dsXml = (DataSet)this.ViewState["EquipmentInXML" + rowCount];
                            if (dsXml != null)
                            {
                                // Each cached reading is encrypted again, so that the decrypt loop
                                // below treats cached data and freshly read file data the same
                                // way.
                                for (int i = 0; i < dsXml.Tables[0].Rows.Count; i++)
                                {
                                    try
                                    {
                                        // A reading that fails to encrypt is left as it is; the
                                        // empty catch moves on to the next row.
                                        string value = dsXml.Tables[0].Rows[i]["ParameterLastValue"].ToString();
                                        value = clsCryptography.Encrypt(value);
                                        dsXml.Tables[0].Rows[i]["ParameterLastValue"] = value;
                                    }
                                    catch
                                    {

                                    }
                                }
                            }

                        }
                        // Turns every ParameterLastValue back into plain text before any lookup or
                        // comparison. A row that fails to decrypt keeps its stored text.
                        if (dsXml != null)
                        {
                            for (int i = 0; i < dsXml.Tables[0].Rows.Count; i++)
                            {
                                try
                                {
                                    string value = dsXml.Tables[0].Rows[i]["ParameterLastValue"].ToString();
                                    value = clsCryptography.Decrypt(value);
                                    dsXml.Tables[0].Rows[i]["ParameterLastValue"] = value;
                                }
                                catch
                                {

                                }
                            }
                        }


                        //   HTML DESIGN STRING   //
                        stringHTMLDesign = "<div class=\"col-lg-4 col-md-6 col-xs-12\" style=\"margin-top:10px;min-height:330px; overflow-x: hidden; overflow-y: hidden;\">";
                        stringHTMLDesign += "<div class=\"panel-info panelbody\">";
                        stringHTMLDesign += "<div class=\"panel-heading\" style=\"background:#01783f;\">";
                        stringHTMLDesign += "<div class=\"row\">";
                        stringHTMLDesign += "<div class=\"col-xs-12 text-center\">";
                        // Every value taken from the database or the XML file is HTML-encoded
                        // before it goes into the markup. Only the fixed tags and styles are
                        // written raw.
                        stringHTMLDesign += "<span style=\"font-size:13px;font-weight:bold;color:#ffffff;\" >" + HttpUtility.HtmlEncode(ds.Tables[0].Rows[rowCount]["EquipmentName"].ToString()) + "</span>";
                        stringHTMLDesign += "</div>";
                        stringHTMLDesign += "</div>";
                        stringHTMLDesign += "</div>";
                        stringHTMLDesign += "<div class=\"panel-content\" style=\"background:#cdf9e4;  padding:0 10px;\">";
                        stringHTMLDesign += "<div class=\"row\" style=\"border-top: 1px solid #95d6b7;padding-top: 10px;\" >";
                        stringHTMLDesign += "<p class=\"col-lg-6 col-xs-6\" style=\"font-size:12px;\">Status</p>";

                        stringHTMLDesign += "<p class=\"col-lg-6 col-xs-6\">";
                        // A status of "1" picks the offline-status image. Any other value,
                        // including an empty one, picks the online-status image.
                        if (ds.Tables[0].Rows[rowCount]["EquipmentOnlineStatus"].ToString() == "1")
                        {
                            stringHTMLDesign += "<input type=\"Image\" runat = \"server\" src=\"Images/offline-status.gif\" style=\"vertical-align:middle;\" /><span style=\"font-size:13px;font-weight:bold;\"></span></p></div>";
                        }
                        else
                        {
                            stringHTMLDesign += "<input type=\"Image\" runat = \"server\" src=\"Images/online-status.gif\" style=\"vertical-align:middle;\" /><span style=\"font-size:13px;font-weight:bold;\"></span></p></div>";
                        }


                        stringHTMLDesign += "<div class=\"row\" style=\"border-top: 1px solid #95d6b7;padding-top: 10px;\">";
                        stringHTMLDesign += "<p class=\"col-lg-6 col-xs-6\" style=\"font-size:12px;\" >Pending Alarm</p>";
                        stringHTMLDesign += "<p class=\"col-lg-6 col-xs-6\">";
                        // Only the exact text "0000" counts as no alarms. Any other text, such as
                        // "0003", shows the pending-alarm image with the count in brackets.
                        if (dsAlarms.Tables[0].Rows[rowCount]["ALCount"].ToString() == "0000")
                        {
                            stringHTMLDesign += "<input type=\"image\" id=\"ImgAlarm_" + HttpUtility.HtmlEncode(dsAlarms.Tables[0].Rows[rowCount]["EquipmentMasterId"].ToString()) + "\" runat = \"server\" src=\"Images/no-alarms.gif\" style=\"vertical-align:middle;\" />";
                        }
                        else
                        {
                            // The input's id is ImgAlarm_ followed by the equipment id, which is
                            // what getDetails receives. The trailing return false stops the image
                            // input from submitting the form.
                            stringHTMLDesign += "<input type=\"image\" id=\"ImgAlarm_" + HttpUtility.HtmlEncode(dsAlarms.Tables[0].Rows[rowCount]["EquipmentMasterId"].ToString()) + "\" runat = \"server\" src=\"Images/pending-alarm.gif\" title=\"CLICK TO VIEW ALARMS\" style=\"vertical-align:middle;\" OnClick =\"getDetails(this.id);return false;\" />" +
                                                     "<span style=\"font-size:13px;font-weight:bold;\">(" + HttpUtility.HtmlEncode(dsAlarms.Tables[0].Rows[rowCount]["ALCount"].ToString()) + ")</span>";
                        }

                        stringHTMLDesign += "</p>";
                        stringHTMLDesign += "</div>";

                        stringHTMLDesign += "<div class=\"row\" style=\"border-top: 1px solid #95d6b7;padding-top: 10px;\" >";
                        stringHTMLDesign += "<p class=\"col-lg-6 col-xs-6\">Parameter</p>";
                        stringHTMLDesign += "<p class=\"col-lg-3 col-xs-3 \">SV</p>";
                        stringHTMLDesign += "<p class=\"col-lg-3 col-xs-3\" style=\"text-align:center\" >PV</p></div>";

                        // Blank set values are replaced with "0.0" in the fetched row itself. The
                        // dataset is fetched again on every bind, so the change only lasts for
                        // this render.
                        if (ds.Tables[0].Rows[rowCount]["TempratureSetValue"].ToString() == "")
                            ds.Tables[0].Rows[rowCount]["TempratureSetValue"] = "0.0";

                        if (ds.Tables[0].Rows[rowCount]["HumiditySetValue"].ToString() == "")
                            ds.Tables[0].Rows[rowCount]["HumiditySetValue"] = "0.0";


                        /////Parameter 1

                        if (ds.Tables[0].Rows[rowCount]["ParameterName1"].ToString() == "Chamber1 Temperature1")
                            ds.Tables[0].Rows[rowCount]["ParameterName1"] = "Chamber 1";

                        // The second name is renamed here, before its row is written further down.
                        if (ds.Tables[0].Rows[rowCount]["ParameterName2"].ToString() == "Chamber2 Temperature1")
                            ds.Tables[0].Rows[rowCount]["ParameterName2"] = "Chamber 2";

                        if (dsXml != null)
                        {
                            // The filter compares EquipmentMasterParameterId as text, for example
                            // EquipmentMasterParameterId = '42'. Zero matches give an empty array,
                            // which is different from the null used when there is no XML data.
                            rowsETemp = dsXml.Tables[0].Select("EquipmentMasterParameterId = '" + ds.Tables[0].Rows[rowCount]["ParameterId1"].ToString() + "'");
                        }
                        else
                        {
                            rowsETemp = null;
                        }
                        stringHTMLDesign += "<div class=\"row\" style=\"border-top: 1px solid #95d6b7;padding-top: 10px;\" >";
                        stringHTMLDesign += "<p class=\"col-lg-6 col-xs-6\">" + HttpUtility.HtmlEncode(ds.Tables[0].Rows[rowCount]["ParameterName1"].ToString()) + "</p>";
                        stringHTMLDesign += "<p class=\"col-lg-3 col-xs-3  \">" + HttpUtility.HtmlEncode(ds.Tables[0].Rows[rowCount]["TempratureSetValue"].ToString()) + "</p>";

                        // A null array means no XML data was available at all, and the cell shows
                        // Fetching. An empty array means the data has no reading for this
                        // parameter.
                        if (rowsETemp != null)
                        {

                            // Limits are checked only when at least one of them is set. If only
                            // one is set, only that limit is compared. For example, a value of
                            // 42.5 with limits 20 and 40 is shown in red.
                            if (ds.Tables[0].Rows[rowCount]["TempratureUpperLimit"].ToString() != string.Empty || ds.Tables[0].Rows[rowCount]["TempratureLowerLimit"].ToString() != string.Empty)
                            {
                                // The row and cell are closed in the same string because this row
                                // has no further cells.
                                if (rowsETemp.Length != 0)
                                {
                                    if ((ds.Tables[0].Rows[rowCount]["TempratureUpperLimit"].ToString() != string.Empty && Convert.ToDouble(rowsETemp[0]["ParameterLastValue"].ToString()) > Convert.ToDouble(ds.Tables[0].Rows[rowCount]["TempratureUpperLimit"].ToString())) || (ds.Tables[0].Rows[rowCount]["TempratureLowerLimit"].ToString() != string.Empty && Common.ConvertToDouble(rowsETemp[0]["ParameterLastValue"].ToString()) < Common.ConvertToDouble(ds.Tables[0].Rows[rowCount]["TempratureLowerLimit"].ToString())))
                                        stringHTMLDesign += "<div class=\"col-lg-3 col-xs-3 \"><p  style=\"background-color:#e63333;color:white;text-align:center\">" + HttpUtility.HtmlEncode(rowsETemp[0]["ParameterLastValue"].ToString()) + "</p></div></div>";
                                    else
                                        stringHTMLDesign += "<div class=\"col-lg-3 col-xs-3 \" ><p style=\"text-align:center\">" + HttpUtility.HtmlEncode(rowsETemp[0]["ParameterLastValue"].ToString()) + "</p></div></div>";
                                }
                                else
                                {
                                    // When limits are set but the data has no reading for this
                                    // parameter, a red 0.0 is shown.
                                    stringHTMLDesign += "<div class=\"col-lg-3 col-xs-3 \"><p  style=\"background-color:#e63333;color:white;text-align:center\">0.0</p></div></div>";
                                }
                            }
                            else
                            {
                                // With no limits set and no matching reading, 0.0 is shown.
                                stringHTMLDesign += "<div class=\"col-lg-3 col-xs-3 \" ><p style=\"text-align:center\">" + (rowsETemp.Length != 0 ? HttpUtility.HtmlEncode(rowsETemp[0]["ParameterLastValue"].ToString()) : "0.0") + "</p></div></div>";
                            }
                        }
                        else
                        {
                            stringHTMLDesign += "<div class='col-lg-3 col-xs-3 '><p  style='background-color:#e63333;color:white;text-align:center'>Fetching</p></div></div>";
                        }


                        // Errors in the second parameter are caught here, so a bad value turns
                        // into a blank row rather than losing the whole card.
                        try
                        {
                            // Only the HC, PSH, CO2 and DC equipment groups get a second parameter
                            // row. Any other group gets the blank spacer row below.
                            if (ds.Tables[0].Rows[rowCount]["EquipmentTypeGroup"].ToString() == "HC" || ds.Tables[0].Rows[rowCount]["EquipmentTypeGroup"].ToString() == "PSH" || ds.Tables[0].Rows[rowCount]["EquipmentTypeGroup"].ToString() == "CO2" || ds.Tables[0].Rows[rowCount]["EquipmentTypeGroup"].ToString() == "DC")
                            {
                                if (dsXml != null)
                                {
                                    rowsEhumidity = dsXml.Tables[0].Select("EquipmentMasterParameterId = '" + ds.Tables[0].Rows[rowCount]["ParameterId2"].ToString() + "'");
                                }
                                else
                                {
                                    rowsEhumidity = null;
                                }
                                stringHTMLDesign += "<div class=\"row\" style=\"border-top: 1px solid #95d6b7;padding-top: 10px;\">";
                                stringHTMLDesign += "<p class=\"col-lg-6 col-xs-6\">" + HttpUtility.HtmlEncode(ds.Tables[0].Rows[rowCount]["ParameterName2"].ToString()) + "</p>";
                                stringHTMLDesign += "<p class=\"col-lg-3 col-xs-3\">" + HttpUtility.HtmlEncode(ds.Tables[0].Rows[rowCount]["HumiditySetValue"].ToString()) + "</p>";
                                // Unlike the first parameter, a null array and an empty match are
                                // handled alike here.
                                if (rowsEhumidity != null && rowsEhumidity.Length != 0)
                                {
                                    // A missing reading shows Fetching, as a missing file does.
                                    if (ds.Tables[0].Rows[rowCount]["HumidityUpperLimit"].ToString() != string.Empty || ds.Tables[0].Rows[rowCount]["HumidityLowerLimit"].ToString() != string.Empty)
                                    {
                                        // Example: with HumidityUpperLimit 60, an empty lower
                                        // limit and a reading of 65.2, only the upper test runs
                                        // and the value is shown in red. A reading of 55 is shown
                                        // plain.
                                        if ((ds.Tables[0].Rows[rowCount]["HumidityUpperLimit"].ToString() != string.Empty && Convert.ToDouble(rowsEhumidity[0]["ParameterLastValue"].ToString()) > Convert.ToDouble(ds.Tables[0].Rows[rowCount]["HumidityUpperLimit"].ToString())) || (ds.Tables[0].Rows[rowCount]["HumidityLowerLimit"].ToString() != string.Empty && Convert.ToDouble(rowsEhumidity[0]["ParameterLastValue"].ToString()) < Convert.ToDouble(ds.Tables[0].Rows[rowCount]["HumidityLowerLimit"].ToString())))
                                            stringHTMLDesign += "<div class=\"col-lg-3 col-xs-3 \"><p  style=\"background-color:#e63333;color:white;text-align:center\">" + HttpUtility.HtmlEncode(rowsEhumidity[0]["ParameterLastValue"].ToString()) + "</p></div>";
                                        else
                                            stringHTMLDesign += "<div class=\"col-lg-3 col-xs-3 \" ><p style=\"text-align:center\">" + HttpUtility.HtmlEncode(rowsEhumidity[0]["ParameterLastValue"].ToString()) + "</p></div>";
                                    }
                                    else
                                    {
                                        stringHTMLDesign += "<div class=\"col-lg-3 col-xs-3 \" ><p style=\"text-align:center\">" + HttpUtility.HtmlEncode(rowsEhumidity[0]["ParameterLastValue"].ToString()) + "</p></div>";
                                    }
                                }
                                else
                                {
                                    stringHTMLDesign += "<div class='col-lg-3 col-xs-3 '><p  style='background-color:#e63333;color:white;text-align:center'>Fetching</p></div>";
                                }

                                // Closes the second parameter row. The value cells above do not
                                // close it themselves.
                                stringHTMLDesign += "</div>";
                            }
                            else
                            {
                                // A row of non-breaking spaces, so that cards without a second
                                // parameter have the same number of rows as those with one.
                                stringHTMLDesign += "<div class=\"row\">";
                                stringHTMLDesign += "<p class=\"col-lg-6 col-xs-6\">&nbsp;</p>";
                                stringHTMLDesign += "<p class=\"col-lg-3 col-xs-3\">&nbsp;</p>";
                                stringHTMLDesign += "<div class=\"col-lg-3\" ><p>&nbsp;</p></div>";
                                stringHTMLDesign += "</div>";
                            }
                        }
                        catch (Exception ex)
                        {

                            stringHTMLDesign += "<div class=\"row\">";
                            stringHTMLDesign += "<p class=\"col-lg-6 col-xs-6\">&nbsp;</p>";
                            stringHTMLDesign += "<p class=\"col-lg-3 col-xs-3\">&nbsp;</p>";
                            stringHTMLDesign += "<div class=\"col-lg-3\" ><p>&nbsp;</p></div>";
                            stringHTMLDesign += "</div>";
                        }
                        ///End of Parameter 2

                        stringHTMLDesign += "<div class=\"clearfix\"></div>";
                        // Closes, in order, the panel-content div, the panel-info div and the
                        // outer column div opened at the start of the card.
                        stringHTMLDesign += "</div>";
                        stringHTMLDesign += "</div>";
                        stringHTMLDesign += "</div>";
                    }
                    catch (Exception ex)
                    {
                        stringHTMLDesign = string.Empty;
                    }
                    // When a card throws, its half-built markup is discarded and the card is
                    // left out.
                    stringInnerHtml += stringHTMLDesign;
                }

                // Replaces the whole content of the div, so cards from an earlier tick are not
                // kept.
                dvGridview.InnerHtml = stringInnerHtml;
            }
        }

        /// <summary>
        /// A simpler card builder: it has no ViewState fallback, no alarm row and no try around
        /// each decrypt. When the equipment's XML file can't be read, continue skips that card
        /// entirely. It assigns dvGridview even when there are no rows, which leaves the div empty.
        /// </summary>
        void BindRealTimeSummaryPage_bak()
        {
            DataSet ds = new DataSet();
            ds = GetRealTimeDataset();
            string stringInnerHtml = string.Empty;
            if (ds.Tables[0].Rows.Count > 0)
            {
                for (int rowCount = 0; rowCount < ds.Tables[0].Rows.Count; rowCount++)
                {
                    string stringHTMLDesign = string.Empty;


                    try
                    {
                        DataSet dsXml = new DataSet();
                        try
                        {
                            dsXml.ReadXml(Server.MapPath("~/XMLData/REALTIME/" + ds.Tables[0].Rows[rowCount]["EquipmentMasterId"].ToString() + "_REALTIME.xml"));
                        }
                        catch (Exception ex)
                        {
                            // The continue leaves this iteration before the append at the end of
                            // the loop, so nothing is added for this equipment.
                            continue;
                        }

                        DataRow[] rowsETemp, rowsEhumidity;
                        DateTime FILEDATE = File.GetLastWriteTime(Server.MapPath("~/XMLData/REALTIME/" + ds.Tables[0].Rows[rowCount]["EquipmentMasterId"].ToString() + "_REALTIME.xml"));


                        // A reading that fails to decrypt throws to the outer catch here, because
                        // this loop has no try of its own.
                        for (int i = 0; i < dsXml.Tables[0].Rows.Count; i++)
                        {
                            string value = dsXml.Tables[0].Rows[i]["ParameterLastValue"].ToString();
                            value = clsCryptography.Decrypt(value);
                            dsXml.Tables[0].Rows[i]["ParameterLastValue"] = value;
                        }

                        //   HTML DESIGN STRING   //
                        stringHTMLDesign = "<div class=\"col-lg-3 col-md-6 col-xs-12\" style=\"margin-top:10px;min-height: 220px;\">";
                        stringHTMLDesign += "<div class=\"panelbody panel-info\">";

                        stringHTMLDesign += "<div class=\"panel-heading\" style=\"background:#01783f\">";
                        stringHTMLDesign += "<div class=\"row\">";
                        stringHTMLDesign += "<div class=\"col-xs-12 text-center\">";
                        stringHTMLDesign += "<span style=\"font-size:14px;font-weight:bold;color:white;\" >" + HttpUtility.HtmlEncode(ds.Tables[0].Rows[rowCount]["EquipmentName"].ToString()) + "</span>";
                        stringHTMLDesign += "</div>";
                        stringHTMLDesign += "</div>";
                        stringHTMLDesign += "</div>";

                        stringHTMLDesign += "<div class=\"panel-footer\" style=\"background:#cdf9e4\">";
                        stringHTMLDesign += "<div class=\"row\">";
                        stringHTMLDesign += "<p class=\" col-lg-6 col-xs-6\">Status</p>";
                        stringHTMLDesign += "<span class=\"col-lg-6 col-xs-6\">";
                        if (ds.Tables[0].Rows[rowCount]["EquipmentOnlineStatus"].ToString() == "1")
                        {
                            stringHTMLDesign += "<input type=\"Image\" runat = \"server\" src=\"Images/offline-status.gif\"style=\"vertical-align:middle;\" /><span style=\"font-size:13px;font-weight:bold;\"></span></span></div>";
                        }
                        else
                        {
                            stringHTMLDesign += "<input type=\"Image\" runat = \"server\" src=\"Images/online-status.gif\" style=\"vertical-align:middle;\" /><span style=\"font-size:13px;font-weight:bold;\"></span></span></div>";
                        }

                        stringHTMLDesign += "<div class=\"row\" style=\"border-top: 1px solid #95d6b7;padding-top: 10px;\">";
                        stringHTMLDesign += "<p class=\"col-lg-6 col-xs-6 \">Parameter</p>";
                        stringHTMLDesign += "<p class=\"col-lg-3 col-xs-3 \">SV</p>";
                        stringHTMLDesign += "<p class=\"col-lg-3 col-xs-3 \" style=\"text-align:center\" >PV</p></div>";

                        if (ds.Tables[0].Rows[rowCount]["TempratureSetValue"].ToString() == "")
                            ds.Tables[0].Rows[rowCount]["TempratureSetValue"] = "0.0";

                        if (ds.Tables[0].Rows[rowCount]["HumiditySetValue"].ToString() == "")
                            ds.Tables[0].Rows[rowCount]["HumiditySetValue"] = "0.0";


                        /////Parameter 1
                        rowsETemp = dsXml.Tables[0].Select("EquipmentMasterParameterId = '" + ds.Tables[0].Rows[rowCount]["ParameterId1"].ToString() + "'");

                        stringHTMLDesign += "<div class=\"row\" style=\"border-top: 1px solid #95d6b7;padding-top: 10px;\">";
                        if (ds.Tables[0].Rows[rowCount]["ParameterName1"].ToString() == "Chamber1 Temperature1")
                            ds.Tables[0].Rows[rowCount]["ParameterName1"] = "Chamber 1";


                        if (ds.Tables[0].Rows[rowCount]["ParameterName2"].ToString() == "Chamber2 Temperature1")
                            ds.Tables[0].Rows[rowCount]["ParameterName2"] = "Chamber 2";

                        stringHTMLDesign += "<p class=\"col-lg-6 col-xs-6\">" + HttpUtility.HtmlEncode(ds.Tables[0].Rows[rowCount]["ParameterName1"].ToString()) + "</p>";
                        stringHTMLDesign += "<p class=\"col-lg-3 col-xs-3  \">" + HttpUtility.HtmlEncode(ds.Tables[0].Rows[rowCount]["TempratureSetValue"].ToString()) + "</p>";
                        if (ds.Tables[0].Rows[rowCount]["TempratureUpperLimit"].ToString() != string.Empty || ds.Tables[0].Rows[rowCount]["TempratureLowerLimit"].ToString() != string.Empty)
                        {
                            // rowsETemp[0] is read without a length check, so a parameter with no
                            // matching reading throws into the outer catch.
                            if (Convert.ToDouble(rowsETemp[0]["ParameterLastValue"].ToString()) > Convert.ToDouble(ds.Tables[0].Rows[rowCount]["TempratureUpperLimit"].ToString()) || Convert.ToDouble(rowsETemp[0]["ParameterLastValue"].ToString()) < Convert.ToDouble(ds.Tables[0].Rows[rowCount]["TempratureLowerLimit"].ToString()))
                                stringHTMLDesign += "<div class=\"col-lg-3 col-xs-3 \" ><p style=\"background-color:red;color:white;text-align:center\">" + HttpUtility.HtmlEncode(rowsETemp[0]["ParameterLastValue"].ToString()) + "</p></div></div>";
                            else
                                stringHTMLDesign += "<div class=\"col-lg-3 col-xs-3 \" ><p>" + HttpUtility.HtmlEncode(rowsETemp[0]["ParameterLastValue"].ToString()) + "</p></div></div>";
                        }
                        else
                        {
                            stringHTMLDesign += "<div class=\"col-lg-3 col-xs-3 \" ><p>" + HttpUtility.HtmlEncode(rowsETemp[0]["ParameterLastValue"].ToString()) + "</p></div></div>";
                        }

                        if (ds.Tables[0].Rows[rowCount]["EquipmentTypeGroup"].ToString() == "HC" || ds.Tables[0].Rows[rowCount]["EquipmentTypeGroup"].ToString() == "PSH" || ds.Tables[0].Rows[rowCount]["EquipmentTypeGroup"].ToString() == "CO2" || ds.Tables[0].Rows[rowCount]["EquipmentTypeGroup"].ToString() == "DC")
                        {
                            rowsEhumidity = dsXml.Tables[0].Select("EquipmentMasterParameterId = '" + ds.Tables[0].Rows[rowCount]["ParameterId2"].ToString() + "'");
                            stringHTMLDesign += "<div class=\"row\" style=\"border-top: 1px solid #95d6b7;padding-top: 10px;\">";
                            stringHTMLDesign += "<p class=\"col-lg-6 col-xs-6\">" + HttpUtility.HtmlEncode(ds.Tables[0].Rows[rowCount]["ParameterName2"].ToString()) + "</p>";
                            stringHTMLDesign += "<p class=\"col-lg-3 col-xs-3\">" + HttpUtility.HtmlEncode(ds.Tables[0].Rows[rowCount]["HumiditySetValue"].ToString()) + "</p>";

                            if (ds.Tables[0].Rows[rowCount]["HumidityUpperLimit"].ToString() != string.Empty || ds.Tables[0].Rows[rowCount]["HumidityLowerLimit"].ToString() != string.Empty)
                            {
                                if (Convert.ToDouble(rowsEhumidity[0]["ParameterLastValue"].ToString()) > Convert.ToDouble(ds.Tables[0].Rows[rowCount]["HumidityUpperLimit"].ToString()) || Convert.ToDouble(rowsEhumidity[0]["ParameterLastValue"].ToString()) < Convert.ToDouble(ds.Tables[0].Rows[rowCount]["HumidityLowerLimit"].ToString()))
                                    stringHTMLDesign += "<div class=\"col-lg-3 col-xs-3\" ><p style=\"background-color:red;color:white;text-align:center\">" + HttpUtility.HtmlEncode(rowsEhumidity[0]["ParameterLastValue"].ToString()) + "</p></div></div>";
                                else
                                    stringHTMLDesign += "<div class=\"col-lg-3 col-xs-3\" ><p>" + HttpUtility.HtmlEncode(rowsEhumidity[0]["ParameterLastValue"].ToString()) + "</p></div></div>";
                            }
                            else
                            {
                                stringHTMLDesign += "<div class=\"col-lg-3 col-xs-3\" ><p>" + HttpUtility.HtmlEncode(rowsEhumidity[0]["ParameterLastValue"].ToString()) + "</p></div></div>";
                            }
                        }
                        else
                        {
                            stringHTMLDesign += "<div class=\"row\">";
                            stringHTMLDesign += "<p class=\"col-lg-6 col-xs-6\">&nbsp;</p>";
                            stringHTMLDesign += "<p class=\"col-lg-3 col-xs-3\">&nbsp;</p>";
                            stringHTMLDesign += "<div class=\"col-lg-3\" ><p>&nbsp;</p></div>";
                            stringHTMLDesign += "</div>";
                        }/////End of Parameter 2

                        stringHTMLDesign += "<div class=\"clearfix\"></div>";
                        stringHTMLDesign += "</div>";
                        stringHTMLDesign += "</div>";
                        stringHTMLDesign += "</div>";
                    }
                    catch
                    {
                    }

                    // The outer catch above is empty and does not reset the string, so markup
                    // built before an exception is still appended here.
                    stringInnerHtml += stringHTMLDesign;
                }
            }

            dvGridview.InnerHtml = stringInnerHtml;
        }

        /// <summary>
        /// Called on each tick of the page's timer to rebuild all cards from fresh data.
        /// </summary>
        protected void tmr_Tick(object sender, EventArgs e)
        {
            // The timer is switched off during the rebuild. If BindRealTimeSummaryPage throws, the
            // line that re-enables it never runs and the timer stays off.
            tmr.Enabled = false;
            BindRealTimeSummaryPage();
            tmr.Enabled = true;
        }
    }
}
