/*
 * Fills one drop-down list from a stored procedure, with a "Select ..." entry of value 0 at the
 * top, and reports each selection change to the host through DropDownChange. The host calls
 * PopulateDropDown first, then may preselect an entry with SelectDropDown or switch the list on or
 * off with Lock.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Threading;

namespace TalveNor.User_Controls
{
    public partial class ucDropDown : System.Web.UI.UserControl
    {
        public string strProcedureName;

        #region DROP DOWN CHANGE EVENT ARGUMENT
        public class DropDownChangeArgs : EventArgs
        {
            public string SelectedValue { get; private set; }
            public string SelectedText { get; private set; } // read-only            

            public DropDownChangeArgs(string strSelectedText, string strSelectedValue)
            {
                this.SelectedValue = strSelectedValue;
                this.SelectedText = strSelectedText;
            }
        };

        #region CHANGE - EVENTS,ROUTINES
        public event EventHandler<DropDownChangeArgs> DropDownChange;

        protected void OnChange(string SelectedText, string SelectedValue)
        {
            DropDownChangeArgs e = new DropDownChangeArgs(SelectedText, SelectedValue);

            // A host page that does not subscribe (Company) just takes the new selection.
            DropDownChange?.Invoke(this, e);
        }
        #endregion
        #endregion

        protected void Page_Load(object sender, EventArgs e)
        {
        }

        public void PopulateDropDown(string strProcedureName, List<SqlParameter> parameters, string strMessage)
        {
            DataSet dsList = new DataSet();
            CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();

            // GET THE LIST DATA
            dsList = objDataLayer.GetDataSet(strProcedureName, parameters.ToArray(),"");

            // Items are cleared before the null check, so a failed query leaves the list empty.
            ddl.Items.Clear();
            if (dsList != null)
            {
                DataRow dr = dsList.Tables[0].NewRow();

                // The first result column supplies values and the second the texts, so the result
                // needs at least two columns. With strMessage "Item", the top entry reads "Select
                // Item" with value 0.
                dr[dsList.Tables[0].Columns[0].ColumnName] = 0;
                dr[dsList.Tables[0].Columns[1].ColumnName] = "Select " + strMessage;

                dsList.Tables[0].Rows.InsertAt(dr, 0);

                ddl.DataSource = dsList;
                ddl.DataTextField = dsList.Tables[0].Columns[1].ColumnName;
                ddl.DataValueField = dsList.Tables[0].Columns[0].ColumnName;
                ddl.DataBind();
            }

            ddl.SelectedIndex = 0;
            if (dsList != null)
                dsList.Dispose();
        }

        public void SelectDropDown(string strRecordId)
        {
            // strRecordId has to match a value already in the list; the placeholder's value is
            // "0".
            ddl.SelectedValue = strRecordId;
        }

        public void Lock(bool blnStatus)
        {
            // True enables the list and false disables it, whatever the method name suggests.
            ddl.Enabled=blnStatus;
        }

        protected void ddl_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Picking the placeholder reports its "Select ..." text with value "0", and no
            // selection reports an empty text with "0", so hosts can treat "0" as no choice.
            if (ddl.SelectedIndex >= 0)
                OnChange(ddl.SelectedItem.Text, ddl.SelectedValue);
            else
                OnChange(string.Empty, "0");
        }
    }
}
