/*
 * Runs stored procedures and SQL text against SQL Server, opening a new connection for each call
 * from the "ICDAS" connection string with its catalog replaced by the instance's database name or
 * by one passed in. Most queries go through Fill into a DataSet and non-queries through Execute.
 * Both build their command with Command, which turns null parameter values into DBNull and removes
 * the time limit. The database name is fixed when an instance is constructed, from the session's
 * archive and history flags, and ClearSessionDB resets both the instance and the session. Output
 * values are read back from the caller's own SqlParameter objects after execution, and
 * string-driven helpers turn search definitions and route rows into parameters and routes.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Web;
using System.Web.Routing;
using System.Web.UI;
using System.Web.UI.WebControls;
using TalveNor;

/// <summary>
/// The site's data layer: stored procedures and SQL over System.Data.SqlClient. The server comes
/// from the connection string "ICDAS" in web.config; the database is strDBDatabaseName (the
/// encrypted appSetting DBDatabaseName, or the archive or history database while a report the
/// report builder opened for them is running: Session IsArchiveDatabase / IsHistoryDatabase).
/// </summary>
public class CALVIVIO_DataLayer
{
    /// <summary>
    /// The catalog used by every call that passes no database name of its own. It is public, so a
    /// caller can point one instance elsewhere before making its calls.
    /// </summary>
    public string strDBDatabaseName;
    /// <summary>
    /// Derived by suffix from the decrypted main name: a main name "Plant" gives "Plant_Archive"
    /// and "Plant_History".
    /// </summary>
    public string strDBDatabaseName_Archive;
    public string strDBDatabaseName_History;

    /// <summary>
    /// The appSetting is decrypted again for each instance, and the session is read only here. An
    /// instance keeps the database it chose even if the flags change later in the request.
    /// </summary>
    public CALVIVIO_DataLayer()
    {
        string strMain = clsCryptography.Decrypt(ConfigurationManager.AppSettings["DBDatabaseName"]);
        strDBDatabaseName_Archive = strMain + "_Archive";
        strDBDatabaseName_History = strMain + "_History";
        strDBDatabaseName = strMain;
        // The archive flag is tested first, so when both flags are set the archive wins. Outside a
        // request Session is null, the ?[] yields null, and the main name stays.
        if (Session?["IsArchiveDatabase"] != null) strDBDatabaseName = strDBDatabaseName_Archive;
        else if (Session?["IsHistoryDatabase"] != null) strDBDatabaseName = strDBDatabaseName_History;
    }

    /// <summary>
    /// Null when there is no current HttpContext or the handler has no session state.
    /// </summary>
    private static System.Web.SessionState.HttpSessionState Session => HttpContext.Current?.Session;

    /// <summary>Back to the main database for this page and the ones after it.</summary>
    public void ClearSessionDB()
    {
        // The instance field is reset first, so this page's later calls use the main database even
        // when there is no session to update.
        strDBDatabaseName = clsCryptography.Decrypt(ConfigurationManager.AppSettings["DBDatabaseName"]);
        if (Session == null) return;
        Session["IsArchiveDatabase"] = null;
        Session["IsHistoryDatabase"] = null;
        // With both flags cleared, instances built afterwards in this session pick the main name
        // in their constructor.
        Session["IsMainDatabase"] = strDBDatabaseName;
    }

    private SqlConnection Open(string strDatabase)
    {
        // Only InitialCatalog is replaced; the server, credentials and pooling options come from
        // the "ICDAS" entry. If that entry is missing, ConnectionStrings returns null and this
        // line throws.
        SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder(ConfigurationManager.ConnectionStrings["ICDAS"].ConnectionString);
        // A null or empty strDatabase falls back to this instance's strDBDatabaseName.
        builder.InitialCatalog = string.IsNullOrEmpty(strDatabase) ? strDBDatabaseName : strDatabase;
        SqlConnection conn = new SqlConnection(builder.ConnectionString);
        // The connection is returned open, and the caller owns it and must dispose it.
        conn.Open();
        return conn;
    }

    private static SqlCommand Command(SqlConnection conn, string strText, SqlParameter[] parameters, CommandType type)
    {
        // A CommandTimeout of 0 makes SqlClient wait without limit, so long procedures and the
        // backup below are not cut off.
        SqlCommand cmd = new SqlCommand(strText, conn) { CommandType = type, CommandTimeout = 0 };
        if (parameters != null)
            foreach (SqlParameter p in parameters)
            {
                // SqlClient treats a parameter whose Value is null as not supplied, so null is
                // replaced with DBNull. This changes the caller's SqlParameter object itself.
                if (p.Value == null) p.Value = DBNull.Value;
                cmd.Parameters.Add(p);
            }
        return cmd;
    }

    private DataSet Fill(string strText, SqlParameter[] parameters, CommandType type, string strDatabase)
    {
        using (SqlConnection conn = Open(strDatabase))
        using (SqlDataAdapter adapter = new SqlDataAdapter(Command(conn, strText, parameters, type)))
        {
            DataSet ds = new DataSet();
            // Each result set becomes one table, named Table, Table1 and so on.
            adapter.Fill(ds);
            // A SqlParameter can belong to only one command's collection at a time. Clearing it
            // here lets the caller reuse the same objects in a later call.
            adapter.SelectCommand.Parameters.Clear();
            return ds;
        }
    }

    public DataSet GetDataSet(string strProcedure, SqlParameter[] parameters, string strDatabase)
    {
        return Fill(strProcedure, parameters, CommandType.StoredProcedure, strDatabase);
    }

    public DataSet GetDataSet(string strProcedure)
    {
        return GetDataSet(strProcedure, null, null);
    }

    public DataSet GetDataSetSql(string strSql, params SqlParameter[] parameters)
    {
        return Fill(strSql, parameters, CommandType.Text, null);
    }

    public DataTable GetDataTable(string strProcedure, SqlParameter[] parameters, string strDatabase)
    {
        // Only the first result set is kept. A procedure that returns none makes Tables[0] throw.
        return GetDataSet(strProcedure, parameters, strDatabase).Tables[0];
    }

    /// <summary>The reader closes its connection when it is closed.</summary>
    public SqlDataReader GetDataReader(string strProcedure, SqlParameter[] parameters)
    {
        // On success the connection is not disposed here. CommandBehavior.CloseConnection closes
        // it when the reader is closed or disposed, so every caller must do one of these.
        SqlConnection conn = Open(null);
        try
        {
            return Command(conn, strProcedure, parameters, CommandType.StoredProcedure).ExecuteReader(CommandBehavior.CloseConnection);
        }
        catch
        {
            // When building or executing the command fails, nothing else holds the connection, so
            // it is disposed before the exception goes on.
            conn.Dispose();
            throw;
        }
    }

    private int Execute(string strText, SqlParameter[] parameters, CommandType type)
    {
        // Open receives null, so the statement runs against this instance's database.
        using (SqlConnection conn = Open(null))
        {
            SqlCommand cmd = Command(conn, strText, parameters, type);
            // For statements other than INSERT, UPDATE and DELETE, or under SET NOCOUNT ON,
            // SqlClient returns -1 here rather than a row count.
            int intRows = cmd.ExecuteNonQuery();
            // The parameters are removed from the command, but their Value properties, including
            // filled outputs, stay readable through the caller's array.
            cmd.Parameters.Clear();
            return intRows;
        }
    }

    /// <summary>
    /// The name match ignores case and returns the first match's Value, whatever its direction.
    /// When no parameter has that name, the result is null.
    /// </summary>
    private static object Output(SqlParameter[] parameters, string strName)
    {
        foreach (SqlParameter p in parameters)
            if (string.Equals(p.ParameterName, strName, StringComparison.OrdinalIgnoreCase)) return p.Value;
        return null;
    }

    public void ExecuteSP(string strProcedure, SqlParameter[] parameters)
    {
        Execute(strProcedure, parameters, CommandType.StoredProcedure);
    }

    /// <summary>Runs the procedure and reads its outputs @ReturnMessage and @ReturnId.</summary>
    public void ExecuteSP(string strProcedure, SqlParameter[] parameters, out string strReturnMessage, out long lngReturnId)
    {
        // The caller's array must hold @ReturnMessage and @ReturnId as output parameters. If one
        // is absent, the result falls back to "" or 0.
        Execute(strProcedure, parameters, CommandType.StoredProcedure);
        // Convert.ToString turns both null and DBNull into an empty string.
        strReturnMessage = Convert.ToString(Output(parameters, "@ReturnMessage"));
        object objId = Output(parameters, "@ReturnId");
        // A missing or DB-null id gives 0. Any other value, including a numeric string, is
        // converted to long.
        lngReturnId = objId == null || objId == DBNull.Value ? 0 : Convert.ToInt64(objId);
    }

    public void ExecuteSP(string strProcedure, SqlParameter[] parameters, out string strReturnMessage, out int intReturnId)
    {
        long lngReturnId;
        ExecuteSP(strProcedure, parameters, out strReturnMessage, out lngReturnId);
        // In the default unchecked context the cast keeps only the low 32 bits. An id of
        // 4294967297, for example, arrives as 1.
        intReturnId = (int)lngReturnId;
    }

    public void ExecuteNonQuery(string strProcedure, SqlParameter[] parameters, out int intRecordCount)
    {
        // The count follows the -1 rule described in Execute.
        intRecordCount = Execute(strProcedure, parameters, CommandType.StoredProcedure);
    }

    public int ExecuteNonQuery(string strProcedure, SqlParameter[] parameters, string strDatabase)
    {
        return Execute(strProcedure, parameters, CommandType.StoredProcedure);
    }

    public int ExcuteNonSQL(string strSql, string strDatabase)
    {
        return Execute(strSql, null, CommandType.Text);
    }

    public bool Check_SQLConnection(string strDatabase)
    {
        try
        {
            // The connection is opened and disposed at once, which only tests reaching the server
            // with that catalog.
            using (Open(strDatabase)) return true;
        }
        catch
        {
            // Any exception from Open gives false: an unreachable server, an unknown catalog or a
            // missing "ICDAS" entry.
            return false;
        }
    }

    /// <summary>The search definition of a search code: SearchQuery, SearchColumns, SearchDelete.</summary>
    public DataSet GetProjectSearchDataSet(string strSearchCode)
    {
        try
        {
            return GetDataSet("App_ProjectSearch_List", new[] { new SqlParameter("@SearchCode", strSearchCode) }, null);
        }
        catch
        {
            // Any failure becomes null, so callers have to test for null before reading Tables.
            return null;
        }
    }

    /// <summary>
    /// A value of a search definition: sssName is Session["Name"], the ID of a control on the page
    /// its value, anything else the value itself.
    /// </summary>
    public object GetSQLParameterValue(string strValue, Page page)
    {
        // The prefix test is case-sensitive: "sssBranchId" reads Session["BranchId"], while
        // "SSSBranchId" is treated as a control ID or a literal. A null strValue throws here.
        if (strValue.StartsWith("sss")) return page.Session[strValue.Substring(3)];
        Control control = FindControl(page, strValue);
        // HiddenField is tested first, and ListControl before the general ITextControl, so a list
        // returns its SelectedValue.
        if (control is HiddenField) return ((HiddenField)control).Value;
        if (control is ListControl) return ((ListControl)control).SelectedValue;
        if (control is ITextControl) return ((ITextControl)control).Text;
        // When no control has that ID, the text itself is the value. A literal that happens to
        // match a control ID is read from that control instead.
        return strValue;
    }

    private static Control FindControl(Control parent, string strId)
    {
        // The search is depth-first with parents before children, and the first match in page
        // order wins. Unlike Control.FindControl, it also looks inside naming containers.
        if (string.IsNullOrEmpty(strId)) return null;
        foreach (Control child in parent.Controls)
        {
            if (child.ID == strId) return child;
            Control found = FindControl(child, strId);
            if (found != null) return found;
        }
        return null;
    }

    public SqlDbType GetSQLDataType(string strType)
    {
        // Parsing ignores case, so "nvarchar" gives NVarChar. An unknown name throws
        // ArgumentException.
        return (SqlDbType)Enum.Parse(typeof(SqlDbType), strType, true);
    }

    /// <summary>I input, O output, IO input and output, or the direction's own name.</summary>
    public ParameterDirection GetSQLParameterDirection(string strDirection)
    {
        // The short codes are matched after trimming and upper-casing, so " io " gives
        // InputOutput. Other text, such as "ReturnValue", is parsed as the enum name ignoring case
        // and throws if it is none.
        switch (strDirection.Trim().ToUpper())
        {
            case "I": return ParameterDirection.Input;
            case "O": return ParameterDirection.Output;
            case "IO": return ParameterDirection.InputOutput;
            default: return (ParameterDirection)Enum.Parse(typeof(ParameterDirection), strDirection, true);
        }
    }

    /// <summary>
    /// Runs a search definition's delete, "procedure#name|value|type|size|direction,...", and
    /// returns its @ReturnMessage ("" when it failed).
    /// </summary>
    public string ExecuteDeleteData(string strData)
    {
        try
        {
            // Example: "App_Item_Delete#ItemId|42|BigInt|8|I" runs App_Item_Delete with @ItemId as
            // BigInt, size 8, input, value "42". Text without '#' makes parts[1] throw, which the
            // catch turns into "".
            string[] parts = strData.Split('#');
            List<SqlParameter> parameters = new List<SqlParameter>();
            foreach (string strParameter in parts[1].Split(','))
            {
                string[] p = strParameter.Split('|');
                // Each parameter needs five '|' fields; fewer make an index throw, and so does a
                // size that is not an integer. The "@" is added here, so names in the definition
                // carry none.
                SqlParameter parameter = new SqlParameter("@" + p[0], GetSQLDataType(p[2]), Convert.ToInt32(p[3]));
                parameter.Direction = GetSQLParameterDirection(p[4]);
                // The value stays a string, and SqlClient converts it to the declared type when
                // the command runs.
                parameter.Value = p[1];
                parameters.Add(parameter);
            }
            if (Output(parameters.ToArray(), "@ReturnMessage") == null)
                parameters.Add(new SqlParameter("@ReturnMessage", SqlDbType.NVarChar, 500) { Direction = ParameterDirection.Output });
            // ToArray copies the list but not the SqlParameter objects, so the next line reads the
            // output value that the execution set.
            Execute(parts[0], parameters.ToArray(), CommandType.StoredProcedure);
            return Convert.ToString(Output(parameters.ToArray(), "@ReturnMessage"));
        }
        catch
        {
            // Every failure gives "", and so does a procedure that leaves @ReturnMessage null, so
            // callers cannot tell the two apart.
            return string.Empty;
        }
    }

    /// <summary>Backs the main database up into the folder; the file's path comes back.</summary>
    public void NewDatabaseBackup(string strFolder, out string strBackupFile)
    {
        // The backup uses this instance's current database name, so while an archive or history
        // flag chose the database, that database is the one backed up. SQL Server opens the path
        // on its own machine, so strFolder must exist there.
        strBackupFile = Path.Combine(strFolder, strDBDatabaseName + ".bak"); // the name the page downloads
        SqlParameter[] parameters = { new SqlParameter("@DatabaseName", strDBDatabaseName), new SqlParameter("@BackupFile", strBackupFile) };
        // BACKUP DATABASE accepts variables for the name and the file. WITH INIT overwrites the
        // backup sets already in that file.
        Execute("BACKUP DATABASE @DatabaseName TO DISK = @BackupFile WITH INIT", parameters, CommandType.Text);
    }

    /// <summary>
    /// Registers the site's routes from App_ProjectRoute_List: RouteName, RouteUrl, PhysicalFile
    /// and RouteDefaults ("Key=Value;Key=Value", e.g. SearchCode and Access).
    /// </summary>
    public void RegisterRoutes(RouteCollection routes, string strProjectId)
    {
        // This call is not wrapped in a try/catch, so a database failure here reaches the caller.
        DataSet ds = GetDataSet("App_ProjectRoute_List", new[] { new SqlParameter("@ProjectId", strProjectId) }, null);
        foreach (DataRow row in ds.Tables[0].Rows)
        {
            RouteValueDictionary defaults = new RouteValueDictionary();
            // "SearchCode=ABC;Access=R" gives SearchCode "ABC" and Access "R". Empty pieces are
            // skipped. A piece with no '=' becomes both key and value, because IndexOf returns -1
            // and Substring(0) is the whole piece.
            foreach (string strPair in row["RouteDefaults"].ToString().Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                defaults[strPair.Split('=')[0]] = strPair.Substring(strPair.IndexOf('=') + 1);
            // With false, the route does not check whether the user may request the physical
            // file's URL. Two rows with the same RouteName make MapPageRoute throw, and the
            // earlier rows stay registered.
            routes.MapPageRoute(row["RouteName"].ToString(), row["RouteUrl"].ToString(), row["PhysicalFile"].ToString(), false, defaults);
        }
    }
}

/// <summary>The same data layer under the name some pages use.</summary>
public class DSIT_DataLayer : CALVIVIO_DataLayer
{
}
