/*
 * Page helpers shared across the site: SQL parameter building, script alerts registered through
 * ScriptManager, a daily log file, and conversions of numbers, dates and list selections.
 * Equipment write requests pass through an XML file. insertintoWriteXML and RestartService append
 * PENDING rows, and RemoveFromWriteXML rewrites the file without the rows whose Status has
 * changed. Both sides read the file through ReadWriteXml, which supplies an empty table when the
 * file is missing or holds none. Database lookups each create a new CALVIVIO_DataLayer, so they
 * use whichever database the session flags select, and most members need HttpContext.Current and
 * so work only inside a request.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using TalveNor;

/// <summary>
/// Helpers the pages share: SQL parameters, messages to the user, the write-request file
/// ~/XMLData/EquipmentWrite.xml that the services poll, and small conversions.
/// </summary>
public class GeneralFunction
{
    /// <summary>The rows of the signed-in user (App_Users_Login).</summary>
    public static DataSet DSUSerLogin;

    /// <summary>Menu page name to access rights of the signed-in session, filled from the menu.</summary>
    public static Dictionary<string, string> UserRighs
    {
        // Created on first use and stored in the session, so later calls in the same session
        // return the same dictionary. Outside a request HttpContext.Current is null and this
        // throws.
        get { return (Dictionary<string, string>)(HttpContext.Current.Session["UserRighs"] ?? (HttpContext.Current.Session["UserRighs"] = new Dictionary<string, string>())); }
    }

    /// <summary>IDs of the Wizard's navigation template containers.</summary>
    public enum WizardNavigationTempContainer
    {
        /// <summary>
        /// GetControlFromWizard looks the container up by the member's name, so these names must
        /// match the wizard's container IDs exactly.
        /// </summary>
        StartNavigationTemplateContainerID,
        StepNavigationTemplateContainerID,
        FinishNavigationTemplateContainerID
    }

    /// <summary>
    /// Mapped against the application root on each call.
    /// </summary>
    private const string strWriteXmlPath = "~/XMLData/EquipmentWrite.xml";
    /// <summary>
    /// Rows.Add in insertintoWriteXML fills columns by position, so this order and the order of its
    /// arguments must stay the same.
    /// </summary>
    private static readonly string[] WriteXmlColumns = { "EquipmentMasterWriteId", "EquipmentMasterId", "EquipmentName", "EquipmentId",
        "EquipmentType", "LogDatetime", "SettingParameterLabel", "SettingParameterValue", "SettingParameterType", "Status",
        "StatusDescription", "CompanyId", "CompanyCode", "ModbusAddress" };

    public SqlParameter GetSqlParameter(string strName, object value, SqlDbType type, int intSize = 0, ParameterDirection direction = ParameterDirection.Input)
    {
        // A null value becomes DBNull, so the parameter is sent as SQL NULL rather than left out.
        SqlParameter parameter = new SqlParameter(strName, type) { Direction = direction, Value = value ?? DBNull.Value };
        // A size of 0 leaves Size unset, and SqlClient infers it from the value.
        if (intSize != 0) parameter.Size = intSize;
        return parameter;
    }

    private static void StartupScript(Page page, string strScript)
    {
        // ScriptManager keeps only the first script for each type and key. A new key on every call
        // lets several messages on one postback all register. The final true adds the script tags.
        ScriptManager.RegisterStartupScript(page, page.GetType(), Guid.NewGuid().ToString(), strScript, true);
    }

    public void BootBoxAlert(string strMessage, Page page)
    {
        // JavaScriptStringEncode escapes quotes, backslashes and line breaks, so the message stays
        // inside the single-quoted literal. The page must load bootbox for the alert to run.
        StartupScript(page, "bootbox.alert('" + HttpUtility.JavaScriptStringEncode(strMessage) + "');");
    }

    public void AlertUser(string strMessage, Page page)
    {
        StartupScript(page, "alert('" + HttpUtility.JavaScriptStringEncode(strMessage) + "');");
    }

    public void GenerateError(Page page, string strSection, string strMessage)
    {
        // The section name goes only to the log; the user sees the message alone.
        WriteLogFile(strSection + ": " + strMessage);
        BootBoxAlert(strMessage, page);
    }

    public void WriteLogFile(string strMessage)
    {
        try
        {
            // Any failure is swallowed, including the case of no current request, so logging does
            // not interrupt the caller, and that message is lost.
            string strFolder = HttpContext.Current.Server.MapPath("~/CALVIVIO");
            Directory.CreateDirectory(strFolder);
            // One file per local day, named LogFile_ followed by the yyyyMMdd date. Each line
            // starts with the local time and a tab.
            File.AppendAllText(Path.Combine(strFolder, "LogFile_" + DateTime.Now.ToString("yyyyMMdd") + ".txt"),
                DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + "\t" + strMessage + Environment.NewLine);
        }
        catch
        {
        }
    }

    /// <summary>Empties the text boxes and clears the selections under the control; a radio list stands on its first item.</summary>
    public void ClearControl(Control parent)
    {
        foreach (Control control in parent.Controls)
        {
            // RadioButtonList is tested before ListControl, which it derives from, so radio lists
            // go to their first item rather than to no selection. CheckBox also covers
            // RadioButton.
            if (control is TextBox) ((TextBox)control).Text = string.Empty;
            else if (control is RadioButtonList && ((RadioButtonList)control).Items.Count > 0) ((RadioButtonList)control).SelectedIndex = 0;
            else if (control is ListControl) ((ListControl)control).ClearSelection();
            else if (control is CheckBox) ((CheckBox)control).Checked = false;
            // The recursion runs for every child, matched or not, so controls nested in panels and
            // templates are cleared too.
            ClearControl(control);
        }
    }

    /// <summary>The current page's name in the menu: the last part of its address.</summary>
    public string GetFormTitle()
    {
        // "/Admin/UserMaster.aspx" gives "UserMaster.aspx", extension included. "/Admin/Reports/"
        // gives "Reports" because the trailing slash is trimmed first.
        return HttpContext.Current.Request.Path.TrimEnd('/').Split('/').Last();
    }

    /// <summary>ReportDisplayDateTime of the application setup.</summary>
    public string GetApplicationSetupDetails()
    {
        DataSet ds = new CALVIVIO_DataLayer().GetDataSet("App_ApplicationSetup_List");
        // Only the first row is read, and no rows give "".
        return ds.Tables[0].Rows.Count > 0 ? ds.Tables[0].Rows[0]["ReportDisplayDateTime"].ToString() : string.Empty;
    }

    /// <summary>The company's report header and footer notes as "header@footer".</summary>
    public string GetBranchHeadeFooterDetails(long lngBranchId)
    {
        DataSet ds = new CALVIVIO_DataLayer().GetDataSet("App_Company_ListData",
            new[] { GetSqlParameter("@CompanyId", lngBranchId, SqlDbType.BigInt), GetSqlParameter("@CompanyLevel", 0, SqlDbType.TinyInt) }, null);
        // With no company row, "@" lets a caller that splits on '@' still get an empty header and
        // footer. A note that itself contains '@' adds parts to such a split.
        if (ds.Tables[0].Rows.Count == 0) return "@";
        return ds.Tables[0].Rows[0]["HeaderNote"] + "@" + ds.Tables[0].Rows[0]["FooterNote"];
    }

    public Control GetControlFromWizard(Wizard wizard, WizardNavigationTempContainer container, string strControlId)
    {
        // A missing container gives null rather than throwing.
        Control containerControl = wizard.FindControl(container.ToString());
        return containerControl == null ? null : containerControl.FindControl(strControlId);
    }

    private static DataSet ReadWriteXml(string strPath)
    {
        DataSet ds = new DataSet();
        // ReadXml infers the table and its columns from the file, so the column order comes from
        // the file.
        if (File.Exists(strPath)) ds.ReadXml(strPath);
        // A missing file, or one with no table, gives a new table with the WriteXmlColumns, all
        // string-typed.
        if (ds.Tables.Count == 0)
        {
            DataTable table = new DataTable("EquipmetWrite");
            foreach (string strColumn in WriteXmlColumns) table.Columns.Add(strColumn);
            ds.Tables.Add(table);
        }
        return ds;
    }

    /// <summary>Adds a PENDING request to the file the services poll.</summary>
    public void insertintoWriteXML(string strEquipmentMasterWriteId, string strEquipmentMasterId, string strEquipmentName, string strEquipmentId,
        string strEquipmentType, string strSettingParameterLabel, string strSettingParameterValue, string strSettingParameterType,
        string strModbusAddress, string strCompanyCode)
    {
        string strPath = HttpContext.Current.Server.MapPath(strWriteXmlPath);
        Directory.CreateDirectory(Path.GetDirectoryName(strPath));
        DataSet ds = ReadWriteXml(strPath);
        // The company is the session's BranchId. It is "" when there is no session or no value,
        // since Convert.ToString gives "" for null.
        object objCompanyId = HttpContext.Current.Session == null ? null : HttpContext.Current.Session["BranchId"];
        // LogDatetime is local time as dd-MM-yyyy HH:mm:ss. Status starts as PENDING and
        // StatusDescription empty.
        ds.Tables[0].Rows.Add(strEquipmentMasterWriteId, strEquipmentMasterId, strEquipmentName, strEquipmentId, strEquipmentType,
            DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss"), strSettingParameterLabel, strSettingParameterValue, strSettingParameterType,
            "PENDING", string.Empty, Convert.ToString(objCompanyId), strCompanyCode, strModbusAddress);
        // The whole file is rewritten with every row, old and new.
        ds.WriteXml(strPath);
    }

    /// <summary>Drops the requests the services have finished with (no longer PENDING).</summary>
    public void RemoveFromWriteXML()
    {
        string strPath = HttpContext.Current.Server.MapPath(strWriteXmlPath);
        if (!File.Exists(strPath)) return;
        DataSet ds = ReadWriteXml(strPath);
        // Delete only marks the rows. AcceptChanges then removes them before the write, so the
        // file keeps only the PENDING rows.
        foreach (DataRow row in ds.Tables[0].Select("Status <> 'PENDING'")) row.Delete();
        ds.AcceptChanges();
        ds.WriteXml(strPath);
    }

    /// <summary>Asks the server service to restart itself (an SSR request).</summary>
    public void RestartService()
    {
        // Both ids are "0", the label names the action, "1" is the value and "SSR" the type. The
        // company code comes from the session.
        insertintoWriteXML("0", "0", "", "", "", "RESTART SERVER SERVICE", "1", "SSR", "", Convert.ToString(HttpContext.Current.Session["CompanyCode"]));
    }

    /// <summary>Makes text safe inside a script string or a one-line message.</summary>
    public string ReplaceASC(string strText)
    {
        // Apostrophes are removed and line breaks become spaces; double quotes and backslashes
        // stay. Null text throws.
        return strText.Replace("'", "").Replace("\r", " ").Replace("\n", " ");
    }

    /// <summary>A number in invariant form ("12,5" and "12.5" give "12.5"); "0" when it is none.</summary>
    public string TranslateNumber(string strNumber)
    {
        double dblValue;
        // Commas become dots first, so "12,5" gives "12.5". "1,234.5" becomes "1.234.5", which
        // fails to parse and gives "0". Null gives "0".
        return double.TryParse((strNumber ?? string.Empty).Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out dblValue)
            ? dblValue.ToString(CultureInfo.InvariantCulture) : "0";
    }

    /// <summary>Whole seconds ("s"), minutes ("m"), hours ("h") or days ("d") from the first date to the second.</summary>
    public long Date_Diff(string strFrom, string strTo, string strUnit)
    {
        // Both dates are parsed in the current culture. From 10:00 to 11:30 gives 90 for "m" or
        // any unlisted unit, and 1 for "h" because the value is truncated. With the dates swapped,
        // "h" gives -1.
        TimeSpan span = Convert.ToDateTime(strTo) - Convert.ToDateTime(strFrom);
        switch (strUnit)
        {
            case "s": return (long)span.TotalSeconds;
            case "h": return (long)span.TotalHours;
            case "d": return (long)span.TotalDays;
            default: return (long)span.TotalMinutes;
        }
    }

    public string GetMonthName(int intMonth, bool blnAbbreviated)
    {
        DateTimeFormatInfo format = CultureInfo.InvariantCulture.DateTimeFormat;
        // Names are invariant English. Month 13 gives "", and numbers outside 1 to 13 throw.
        return blnAbbreviated ? format.GetAbbreviatedMonthName(intMonth) : format.GetMonthName(intMonth);
    }

    public string getArchieveYear()
    {
        return DateTime.Now.Year.ToString();
    }

    /// <summary>The edition: 0 full, 1 light (appSetting ICDAS_VER).</summary>
    public int ICDAS_VER()
    {
        // A missing setting gives 0; a non-numeric one throws FormatException.
        return Convert.ToInt32(ConfigurationManager.AppSettings["ICDAS_VER"] ?? "0");
    }

    /// <summary>The login name of a user id.</summary>
    public string GetLoginName(string strUserId)
    {
        DataSet ds = new CALVIVIO_DataLayer().GetDataSetSql("SELECT LoginName FROM App_UserMaster WHERE UserId = @UserId",
            GetSqlParameter("@UserId", strUserId, SqlDbType.BigInt));
        // LoginName is stored encrypted and decrypted on read. No matching user gives "".
        return ds.Tables[0].Rows.Count > 0 ? clsCryptography.Decrypt(ds.Tables[0].Rows[0]["LoginName"].ToString()) : string.Empty;
    }

    private static IEnumerable<ListItem> Selected(ListControl list)
    {
        return list.Items.Cast<ListItem>().Where(item => item.Selected);
    }

    public string GetSelectedCheckBoxListValue(ListControl list)
    {
        // For example "3,7,12". No selection gives "".
        return string.Join(",", Selected(list).Select(item => item.Value));
    }

    public string GetSelectedCheckBoxListValue_UserMaster(ListControl list)
    {
        return GetSelectedCheckBoxListValue(list);
    }

    public string GetSelectedCheckBoxListNameReportBulder(ListControl list)
    {
        // The item texts are joined with commas, so a text that contains a comma cannot be split
        // back apart.
        return string.Join(",", Selected(list).Select(item => item.Text));
    }
}

/// <summary>Values the pages share.</summary>
public static class Common
{
    /// <summary>
    /// Being static, one value is shared by every request and session in the application.
    /// </summary>
    public static string StrLogOut = string.Empty;

    /// <summary>0 for text that is no number.</summary>
    public static double ConvertToDouble(string strValue)
    {
        double dblValue;
        // Parsed in the current culture with thousands separators allowed, so under en-US "12,5"
        // gives 125. Null, or text that is no number, gives 0.
        return double.TryParse(strValue, out dblValue) ? dblValue : 0;
    }
}
