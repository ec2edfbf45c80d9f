/*
 * Answers polling requests for a live graph. It reads
 * ~/XMLData/REALTIME/<EquipmentId>_REALTIME.xml, decrypts each row's ParameterLastValue and writes
 * "&label=HH:mm:ss&value=v1|v2|" to the response.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data.SqlClient;
using System.Data;
using System.Configuration;
using System.Web.UI.DataVisualization.Charting;



namespace TalveNor.ICDAS_3_0.Real_Time
{
    public partial class OnlineGraphData : System.Web.UI.Page
    {

        /// <summary>
        /// Themes must be set in PreInit; later page events cannot change them.
        /// </summary>
        protected void Page_PreInit(object sender, EventArgs e)
        {
            this.Page.Theme = ConfigurationManager.AppSettings["ColorTheme"];
        }


        GeneralFunction objGeneralFunction = new GeneralFunction();

        public long strEquipmentMasterId;

        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {

                // An id of "0" writes nothing; a missing session value or XML file throws into the
                // empty catch, which also leaves the response empty.
                if (Session["EquipmentId"].ToString() != "0")
                {


                    #region "XML Reader (RealTime.xml)"

                    DataSet dsLive = new DataSet();
                    dsLive.ReadXml(Server.MapPath("~/XMLData/REALTIME/" + Session["EquipmentId"].ToString() + "_REALTIME.xml"));

                    string strLive = "";


                    if (dsLive.Tables.Count > 0)
                    {
                        for (int i = 0; i < dsLive.Tables[0].Rows.Count; i++)
                        {
                            string ls_ParameterLastValue = clsCryptography.Decrypt(dsLive.Tables[0].Rows[i]["ParameterLastValue"].ToString());
                            // Values are joined with a trailing pipe: two rows 5 and 7 give
                            // "5|7|".
                            strLive = strLive + (ls_ParameterLastValue) + "|";
                        }


                        Response.Write("&label=" + DateTime.Now.ToString("HH:mm:ss") + "&value=" + strLive);
                    }
                    #endregion
                }
                


            }
            catch
            {

            }
           
        }
        
    }
}
