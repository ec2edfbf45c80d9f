/*
 * Builds the sidebar menu HTML for the signed-in user's group and fills the static
 * GeneralFunction.UserRighs with each leaf row's page name and access value. Menu rows come from
 * an XML file under ~/CALVIVIO named by Session["UserId"] when that file exists; otherwise
 * App_ProjectMenu_List supplies them and they are written to that file for later loads.
 * PopulateMenu then walks the rows from the top-level entries, whose MenuGroup is "0", recursing
 * into rows whose MenuGroup equals a parent's MenuCode.
 */
namespace TalveNor.User_Controls
{
    #region NameSpaces
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.IO;
    using System.Linq;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Xml;
    using System.Web.UI.WebControls;
    using System.Text;
    #endregion
    public partial class ucMenu : System.Web.UI.UserControl
    {
        #region Page Level Variables
        GeneralFunction objGeneralFunction = new GeneralFunction();
        #endregion
        #region Page Events
        #region Page Load
        // Procedure to load every page
        protected void Page_Load(object sender, EventArgs e)
        {
            // The menu and UserRighs are built only on the first load, not on postbacks.
            if (!IsPostBack)
            {
                GetMenuDataSet();
            }
        }
        #endregion
        #endregion
        #region UserDefinedFunctions
        private void GetMenuDataSet()
        {
            DataSet ds = new DataSet();
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();

            // UserRighs is cleared before loading, so it stays empty when no menu rows are found.
            GeneralFunction.UserRighs.Clear();

            if (!File.Exists(Server.MapPath("~/CALVIVIO/" + Session["UserId"].ToString() + ".xml")))
            {
                List<SqlParameter> prm = new List<SqlParameter>();
                // Needs Session["UserId"] and Session["UserGroupId"], which the login control sets
                // on a successful login; MenuLock is passed as a fixed 0.
                prm.Add(objGeneralFunction.GetSqlParameter("@UserGroupId", Session["UserGroupId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                prm.Add(objGeneralFunction.GetSqlParameter("@MenuLock", 0, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                ds = objDAL.GetDataSet("App_ProjectMenu_List",prm.ToArray(),objDAL.strDBDatabaseName);
                if (ds == null) return;
                if (ds.Tables[0].Rows.Count == 0) return;
                // The cached file is written only when the CALVIVIO folder already exists, and a
                // write failure is ignored, so without the file the next first load queries the
                // database again.
                if (Directory.Exists(Server.MapPath("~/CALVIVIO")))
                {
                    try
                    {
                        ds.Tables[0].WriteXml(Server.MapPath("~/CALVIVIO/" + Session["UserId"].ToString() + ".xml"));
                    }
                    catch (Exception ex)
                    {

                    }
                }
            }
            else
            {
                XmlDocument xml = new XmlDocument();
                xml.Load(Server.MapPath("~/CALVIVIO/" + Session["UserId"].ToString() + ".xml"));
                XmlNodeReader xnr = new XmlNodeReader(xml);
                DataSet ds1 = new DataSet();
                ds.ReadXml(xnr);
                xnr.Close();
                if (ds == null) return;
                if (ds.Tables[0].Rows.Count == 0) return;
            }
            // Top-level rows have MenuGroup '0'; each one with children becomes its own side-menu
            // list in the output.
            DataRow[] ROLevelMenus = ds.Tables[0].Select("MenuGroup = '0'");
            StringBuilder HTMLOutput = new StringBuilder();
            lblMenu.Text = PopulateMenu(ROLevelMenus, ds.Tables[0], HTMLOutput).ToString();
            StringBuilder HTMLOutput1 = new StringBuilder();

        }
        /// <summary>
        /// Appends HTML for each row to sb and returns its text. A child call gets a fresh
        /// StringBuilder, and the caller appends the returned text, so nested items land inside the
        /// parent's child_menu list.
        /// </summary>
        private string PopulateMenu(DataRow[] menu, DataTable table, StringBuilder sb)
        {
            if (menu.Length > 0)
            {
                foreach (DataRow dr in menu)
                {
                    DataRow[] ChildMenu = table.Select("MenuGroup= '" + dr["MenuCode"].ToString() + "'");

                    // A row whose MenuGroup equals its own MenuCode would find itself as a child;
                    // treating it as a leaf keeps it from recursing forever. Example: MenuCode
                    // "10" with MenuGroup "0", plus two rows with MenuGroup "10", gives one
                    // side-menu block holding two links.
                    if ((ChildMenu.Length > 0) && (dr["MenuGroup"].ToString() != dr["MenuCode"].ToString()))
                    {
                        if (dr["MenuGroup"].ToString() == "0")
                        {
                            sb.AppendLine("<ul class='nav side-menu'>");
                            sb.AppendLine("<li>");
                            sb.Append("<a><i class='" + dr["MenuImagePath"].ToString() + "'></i>" + dr["MenuName"].ToString() + "<span class='fa fa-chevron-down'></span></a>");
                            sb.AppendLine("<ul class='nav child_menu'>");
                        }
                        else
                        {
                            sb.AppendLine("<li>");
                            sb.Append("<a>" + dr["MenuName"].ToString() + "<span class='fa fa-chevron-down'></span></a>");
                            sb.AppendLine("<ul class='nav child_menu'>");
                            sb.AppendLine("<li class='sub_menu'>");
                        }
                        StringBuilder newSB = new StringBuilder();
                        sb.Append(PopulateMenu(ChildMenu, table, newSB));
                        if (dr["MenuGroup"].ToString() == "0")
                        {
                            sb.AppendLine("</ul>");
                            sb.Append("</li>");
                            sb.AppendLine("</ul>");
                        }
                        else
                        {
                            sb.Append("</li>");
                            sb.AppendLine("</ul>");
                            sb.Append("</li>");
                        }
                    }
                    else
                    {
                        try
                        {
                            // Only leaf rows add an access entry; an exception from Add is ignored
                            // and rendering continues.
                            GeneralFunction.UserRighs.Add(dr["MenuPageName"].ToString(), dr["MenuAccess"].ToString());
                        }
                        catch (Exception ex1)
                        {

                        }
                        // Top-level leaves are rendered only when MenuPageName is
                        // "Company_Information"; other top-level leaves still get their UserRighs
                        // entry but no HTML.
                        if (dr["MenuGroup"].ToString() != "0")
                        {
                            sb.AppendLine("<li><a href='" + dr["MenuPageName"].ToString() + "'>" + dr["MenuName"].ToString() + "</a></li>");
                        }
                        else
                        {
                            
                            if (dr["MenuPageName"].ToString() == "Company_Information")
                            {
                                sb.AppendLine("<ul class='nav side-menu'>");
                                sb.AppendLine("<li>");
                                sb.Append("<a href='" + dr["MenuPageName"].ToString() + "'><i class='" + dr["MenuImagePath"].ToString() + "'></i>" + dr["MenuName"].ToString() + "</a>");
                                sb.Append("</li>");
                                sb.AppendLine("</ul>");
                            }
                        }
                    }

                }
            }
            return sb.ToString();
        }

        #endregion
    }
}
