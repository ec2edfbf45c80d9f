/*
 * Exposes web methods that let a client exchange equipment data with the server in two ways:
 * through the data layer (reading lists, inserting logs and updating records) and through XML
 * files kept under an XMLData folder. The database methods build a list of SqlParameter through
 * GetSqlParameter, pass it with a command name to the data layer, and usually return the DataSet
 * only when its first table has rows. The file methods share a few files. EquipmentWrite.xml holds
 * write requests whose Status moves from PENDING to DONE, FAILED or a caller value.
 * UserValidation.xml holds login requests with a LoginStatus column, and the REALTIME folder holds
 * per-equipment files read by ReadXML and GetUpdatedXYPlot. Methods that build a file path from
 * caller input check it with IsWithinFolder before touching the disk, and caught errors turn into
 * null, 0 or an empty string.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Services;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Xml;
using System.Xml.Linq;
using System.Web.Script.Serialization;
using System.Data.SqlClient;

namespace TalveNor.Web_Service
{
    /// <summary>
    /// Summary description for WebService
    /// </summary>
    [WebService(Namespace = "http://tempuri.org/")]
    [WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
    [System.ComponentModel.ToolboxItem(false)]
    [System.Web.Script.Services.ScriptService]
    public class EquipmentWebService : System.Web.Services.WebService
    {
        /// <summary>
        /// Shared helper instance, used to build SqlParameter objects and to write log entries.
        /// </summary>
        GeneralFunction objGeneralFunction = new GeneralFunction();

        /// <summary>
        /// Resolves both paths to absolute form and tests whether the first lies at or below the
        /// second. For example, a base of C:\site\XMLData and a path of
        /// C:\site\XMLData\REALTIME\5_REALTIME.xml give true. The path C:\site\XMLDataOld\x gives
        /// false. A path equal to the base also gives true.
        /// </summary>
        internal static bool IsWithinFolder(string strPath, string strBaseDir)
        {
            char chSeparator = System.IO.Path.DirectorySeparatorChar;
            // Each path is stripped of trailing separators and given exactly one. Without that
            // final separator, the sibling folder XMLDataOld would pass the prefix test against
            // XMLData.
            string strFull = System.IO.Path.GetFullPath(strPath).TrimEnd(chSeparator) + chSeparator;
            string strBase = System.IO.Path.GetFullPath(strBaseDir).TrimEnd(chSeparator) + chSeparator;
            // The comparison ignores case, so XMLData and xmldata count as the same folder.
            return strFull.StartsWith(strBase, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Gets the equipment details.
        /// </summary>
        /// <param name="CompanyId">The company identifier.</param>
        /// <param name="EquipmentMasterId">The equipment master identifier.</param>
        /// <returns></returns>
        [WebMethod]
        public DataSet GetEquipmentDetails(string CompanyId, string EquipmentMasterId)
        {
            // Reads equipment rows for a company by sending both arguments as NVarChar(100) inputs
            // to the command named EquipmentMaster_List_Service.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                List<SqlParameter> objSqlParameter = new List<SqlParameter>();
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@CompanyId", CompanyId, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", EquipmentMasterId, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                DataSet dsEquipmentList = objDAL.GetDataSet("EquipmentMaster_List_Service", objSqlParameter.ToArray(), "");
                // Only a first table with at least one row is returned. An empty table and a
                // caught exception both give null, so a null reply does not tell the caller which
                // of the two happened.
                if (dsEquipmentList.Tables[0].Rows.Count > 0)
                    return dsEquipmentList;    //If Returns datas->Return Dataset
                else
                    return null;               //Return object with nothing
            }
            catch (Exception ex)
            {
                // The exception is dropped without logging, and the caller receives the same null
                // as for an empty result.
                return null;                   //Return object with nothing
            }
        }

        /// <summary>
        /// Gets the alarm look up code.
        /// </summary>
        /// <param name="EquipmentTypeGroup">The equipment type group.</param>
        /// <param name="CommCode">The company code.</param>
        /// <returns></returns>
        [WebMethod]
        public DataSet GetAlarmLookUpCode(string EquipmentTypeGroup, string CommCode)
        {
            // Looks up alarm codes for an equipment type group. The argument named CommCode is
            // sent under the parameter name @CompanyCode.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                List<SqlParameter> objSqlParameter = new List<SqlParameter>();
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentTypeGroup", EquipmentTypeGroup, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@CompanyCode", CommCode, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                DataSet dsEquipmentMasterAlarmLookUpList = objDAL.GetDataSet("EquipmentMasterAlarmLookUp_Service", objSqlParameter.ToArray(), "");
                // Same rule as the other read methods: rows are returned, while an empty first
                // table gives null.
                if (dsEquipmentMasterAlarmLookUpList.Tables[0].Rows.Count > 0)
                    return dsEquipmentMasterAlarmLookUpList;    //If Returns datas->Return Dataset
                else
                    return null;               //Return object with nothing
            }
            catch (Exception ex)
            {
                return null;                   //Return object with nothing
            }
        }

        /// <summary>
        /// Gets the activation key.
        /// </summary>
        /// <param name="Id">The identifier.</param>
        /// <param name="SoftKey">The soft key.</param>
        /// <returns></returns>
        [WebMethod]
        public DataSet GetActivationKey(string Id, string SoftKey)
        {
            // Sends the record key and soft key to the Company_Activation command and returns its
            // rows. @hdnRecordKeyId is declared with size 10, narrower than the 100 used for
            // SoftKey and for most other parameters in this service.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                List<SqlParameter> objSqlParameter = new List<SqlParameter>();
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@hdnRecordKeyId", Id, SqlDbType.NVarChar, 10, ParameterDirection.Input));
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@SoftKey", SoftKey, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                DataSet dsLogin = objDAL.GetDataSet("Company_Activation", objSqlParameter.ToArray(), "");
                if (dsLogin.Tables[0].Rows.Count > 0)
                    return dsLogin;    //If Returns datas->Return Dataset
                else
                    return null;       //Return object with nothing
            }
            catch (Exception Ex)
            {
                return null;           //Return object with nothing
            }
        }

        /// <summary>
        /// Gets the activation key deatils.
        /// </summary>
        /// <param name="Id">The identifier.</param>
        /// <param name="strValue">The string value.</param>
        /// <returns></returns>
        [WebMethod]
        public DataSet GetActivationKeyDeatils(string Id, string strValue)
        {
            // Runs Company_Activation_Update as a non-query rather than a read. It then wraps the
            // integer reported through the out argument in a DataSet, because the web method
            // returns a DataSet.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                DataSet Ds = new DataSet();
                DataTable dt = new DataTable();
                dt.Columns.Add("ActivationKey");                                    //Declare Table and columns
                // Starts at 0; the data layer's out argument overwrites it with the reported
                // value.
                int intUsageStatus = 0;                                             //Declare Return object
                List<SqlParameter> objSqlParameter = new List<SqlParameter>();
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@hdnRecordKeyId", Id, SqlDbType.NVarChar, 10, ParameterDirection.Input));
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@strValue", strValue, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                objDAL.ExecuteNonQuery("Company_Activation_Update", objSqlParameter.ToArray(), out intUsageStatus);      //Save the activation key
                // The ActivationKey column was added without a type, so it holds strings. An out
                // value of 1 is stored as the text "1" in the single row.
                DataRow dr = dt.NewRow();                                                                                 //Assigning datatable
                dr["ActivationKey"] = intUsageStatus;          //Assigning result to row
                dt.Rows.Add(dr);                                                            //Add row to datatable  
                Ds.Tables.Add(dt);                                                          //Add table to dataset
                // A call that reaches this point returns this one-row set whatever number was
                // reported; only an exception yields null.
                return Ds;
            }
            catch (Exception Ex)
            {
                return null;           //Return object with nothing
            }
        }

        /// <summary>
        /// Writes to XML.
        /// </summary>
        /// <param name="myDataSet">My data set.</param>
        /// <returns></returns>
        [WebMethod]
        public string WriteToXML(DataSet myDataSet)
        {
            string strType = string.Empty;
            // Type comes from the first row before the try block. A dataset with no rows or no
            // Type column therefore raises an exception to the caller here instead of returning
            // null.
            strType = myDataSet.Tables[0].Rows[0]["Type"].ToString();
            // Removing the Type column keeps it out of the written XML; its value only picks the
            // folder and the file name.
            myDataSet.Tables[0].Columns.Remove("Type");
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                // Files land in XMLData\<Type>\<EquipmentMasterId>_<Type>.xml, with both values
                // taken from the first row. For example, Type REALTIME with EquipmentMasterId 12
                // gives XMLData\REALTIME\12_REALTIME.xml.
                string strBaseDir = Server.MapPath(@"..\XMLData");
                // Both the folder and the full file path must resolve inside XMLData. A Type or id
                // that climbs out with ..\ segments returns null before any directory is created.
                if (!IsWithinFolder(Server.MapPath(@"..\XMLData\" + strType), strBaseDir) || !IsWithinFolder(Server.MapPath(@"..\XMLData\" + strType + @"\" + myDataSet.Tables[0].Rows[0]["EquipmentMasterId"] + "_" + strType + ".xml"), strBaseDir))
                    return null;
                // When the type folder is missing, it is created first and the file is written
                // into it.
                if (System.IO.Directory.Exists(Server.MapPath(@"..\XMLData\" + strType)) == false)                                   //If XML directory doesnot exists
                {
                    System.IO.Directory.CreateDirectory(Server.MapPath(@"..\XMLData\" + strType));                                   //Create new XML directory                                   
                    if (System.IO.File.Exists(Server.MapPath(@"..\XMLData\" + strType + @"\" + myDataSet.Tables[0].Rows[0]["EquipmentMasterId"] + "_" + strType + ".xml")) == false)        //If XML File doesnot exists->Create an XML file and add datas
                    {
                        // CreateText followed by Close leaves an empty file. WriteXml on the next
                        // line then replaces it with the whole dataset.
                        System.IO.File.CreateText(Server.MapPath(@"..\XMLData\" + strType + @"\" + myDataSet.Tables[0].Rows[0]["EquipmentMasterId"] + "_" + strType + ".xml")).Close();
                        myDataSet.WriteXml(Server.MapPath(@"..\XMLData\" + strType + @"\" + myDataSet.Tables[0].Rows[0]["EquipmentMasterId"] + "_" + strType + ".xml"));
                    }
                }
                else
                {
                    // The folder already exists; only the file may be missing.
                    if (System.IO.File.Exists(Server.MapPath(@"..\XMLData\" + strType + @"\" + myDataSet.Tables[0].Rows[0]["EquipmentMasterId"] + "_" + strType + ".xml")) == false)             //If XML File doesnot exists->Create an XML file and add datas
                    {
                        System.IO.File.CreateText(Server.MapPath(@"..\XMLData\" + strType + @"\" + myDataSet.Tables[0].Rows[0]["EquipmentMasterId"] + "_" + strType + ".xml")).Close();
                        myDataSet.WriteXml(Server.MapPath(@"..\XMLData\" + strType + @"\" + myDataSet.Tables[0].Rows[0]["EquipmentMasterId"] + "_" + strType + ".xml"));
                    }
                    else                                                  //If XML File exists
                    {
                        // WriteXml replaces the file's contents rather than appending. The file
                        // therefore holds only the latest dataset sent for that equipment and
                        // type.
                        myDataSet.WriteXml(Server.MapPath(@"..\XMLData\" + strType + @"\" + myDataSet.Tables[0].Rows[0]["EquipmentMasterId"] + "_" + strType + ".xml"));                                //Write to existing XML File
                    }
                }
                // Success also returns null, so the string result carries no outcome for the
                // caller.
                return null;
            }
            catch (Exception Ex)
            {
                return null;           //Return object with nothing
            }
        }

        /// <summary>
        /// Services the XML.
        /// </summary>
        /// <param name="myDataSet">My data set.</param>
        /// <returns></returns>
        [WebMethod]
        public DataSet ServiceXML(DataSet myDataSet)
        {
            // Saves service step values to a file under XMLData named after the incoming first
            // table. It merges into the existing file when there is one, and otherwise creates the
            // file from the incoming data.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            DataSet dsServer = new DataSet();
            try
            {
                // When the XMLData folder itself is missing, nothing is written and null is
                // returned.
                if (System.IO.Directory.Exists(Server.MapPath(@"..\XMLData")) == true)                              //If XML directory exists
                {
                    // The file name is the TableName plus .xml; for example, a table named Pump1
                    // maps to XMLData\Pump1.xml. A name that resolves outside XMLData returns
                    // null.
                    if (!IsWithinFolder(Server.MapPath(@"..\XMLData\" + myDataSet.Tables[0].TableName + ".xml"), Server.MapPath(@"..\XMLData")))
                        return null;
                    if (System.IO.File.Exists(Server.MapPath(@"..\XMLData\" + myDataSet.Tables[0].TableName + ".xml")) == true)    //Write to XML function
                    {
                        dsServer.ReadXml(Server.MapPath(@"..\XMLData\" + myDataSet.Tables[0].TableName + ".xml"));                     //Read XML file
                        // Rows are matched by position, not by key. Row n of the incoming table
                        // updates row n of the stored file. An incoming table with more rows than
                        // the file makes the index fail, and the catch returns null.
                        for (int intLoop = 0; intLoop < myDataSet.Tables[0].Rows.Count; intLoop++)                    //Loop through 
                        {
                            // Only the Service Step Value column is copied; the other stored
                            // columns keep the values read from disk.
                            dsServer.Tables[0].Rows[intLoop]["Service Step Value"] = myDataSet.Tables[0].Rows[intLoop]["Service Step Value"];       //Updated read dataset
                        }
                        // The file is written once, after the loop. A failure part way through
                        // therefore leaves the file as it was.
                        dsServer.WriteXml(Server.MapPath(@"..\XMLData\" + myDataSet.Tables[0].TableName + ".xml"));                   //write to XML
                    }
                    else                                                  //XML file doesnot exists
                    {
                        // With no existing file, the incoming dataset is written as it stands,
                        // including every column.
                        System.IO.File.CreateText(Server.MapPath(@"..\XMLData\" + myDataSet.Tables[0].TableName + ".xml")).Close();    //Create file in XML directory
                        myDataSet.WriteXml(Server.MapPath(@"..\XMLData\" + myDataSet.Tables[0].TableName + ".xml"));                   //write to file                    
                    }
                }
                return null;                          //Return object with nothing
            }
            catch (Exception Ex)
            {
                return null;                          //Return object with nothing
            }
        }

        /// <summary>
        /// Equipments the status XML.
        /// </summary>
        /// <param name="Type">The type.</param>
        /// <param name="Status">The status.</param>
        /// <param name="Id">The identifier.</param>
        /// <returns></returns>
        [WebMethod]
        public String EquipmentStatusXML(string Type, string Status, string Id)
        {
            // Sets the online status flag of one equipment row by running SQL text built from the
            // parsed id.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            DataSet dsEquipmentMaster = new DataSet();
            try
            {
                long lngEquipmentMasterId;
                // Only an Id that parses as a long reaches the SQL text, so the statement contains
                // digits rather than caller text. For example, "42" gives Where EquipmentMasterId
                // = 42, while "4a" returns null without running anything.
                if (!long.TryParse(Id, out lngEquipmentMasterId))                                   //Accept numeric identifiers only
                    return null;
                // The comparison is exact and case-sensitive. "Offline" writes
                // EquipmentOnlineStatus = 1, while any other text, including "offline" or null,
                // writes 0.
                if (Status == "Offline")                                                            //Update equipment status flag
                {
                    objDAL.ExcuteNonSQL("Update EquipmentMaster Set EquipmentOnlineStatus = 1 Where EquipmentMasterId = " + lngEquipmentMasterId, null);
                }
                else
                {
                    objDAL.ExcuteNonSQL("Update EquipmentMaster Set EquipmentOnlineStatus = 0 Where EquipmentMasterId = " + lngEquipmentMasterId, null);
                }
                // Both branches and the catch return null, so the caller learns nothing about the
                // update.
                return null;                                                                        //Return object with nothing
            }
            catch (Exception Ex)
            {
                return null;                                                                        //Return object with nothing
            }
        }

        /// <summary>
        /// Updates the user authentication.
        /// </summary>
        /// <param name="myDataSet">My data set.</param>
        /// <returns></returns>
        [WebMethod]
        public DataSet UpdateUserValidationXML(DataSet myDataSet)
        {
            // Completes pending login requests in UserValidation.xml by copying group and branch
            // details from the first incoming row into them.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            DataSet dsServer = new DataSet();
            try
            {
                if (System.IO.Directory.Exists(Server.MapPath(@"..\XMLData")) == true)                                            //If XML directory exists
                {
                    if (System.IO.File.Exists(Server.MapPath(@"..\XMLData\UserValidation.xml")) == true)                             //Write to XML function
                    {
                        dsServer.ReadXml(Server.MapPath(@"..\XMLData\UserValidation.xml"));                                          //Read XML file
                        for (int intLoop = 0; intLoop < dsServer.Tables[0].Rows.Count; intLoop++)                                       //Loop through 
                        {
                            // ReadXml without a schema loads values as strings, so object.Equals
                            // is an exact, case-sensitive text match with PENDING.
                            if (object.Equals(dsServer.Tables[0].Rows[intLoop]["LoginStatus"], "PENDING"))                              //If Status Flag update == PENDING 
                            {
                                // Every pending row receives the values of the first incoming row;
                                // other incoming rows are not read.
                                dsServer.Tables[0].Rows[intLoop]["UserGroupId"] = myDataSet.Tables[0].Rows[0]["UserGroupId"];          //Update user group ID
                                dsServer.Tables[0].Rows[intLoop]["BranchId"] = myDataSet.Tables[0].Rows[0]["BranchId"];                //Update branch ID 
                                dsServer.Tables[0].Rows[intLoop]["BranchName"] = myDataSet.Tables[0].Rows[0]["BranchName"];            //Update branch Name
                                dsServer.Tables[0].Rows[intLoop]["LoginStatus"] = "DONE";                                               //Update status flag to DONE
                            }
                        }
                        // The file is saved once, after all pending rows are marked DONE.
                        dsServer.WriteXml(Server.MapPath(@"..\XMLData\UserValidation.xml"));                                        //write to XML                      
                    }
                    else
                    {
                        // A missing UserValidation.xml returns null without creating it.
                        return null;                                                                                                    //Return object with nothing                                    
                    }
                }
                return null;                                                                                                            //Return object with nothing
            }
            catch (Exception Ex)
            {
                return null;                                                                                                            //Return object with nothing
            }
        }

        /// <summary>
        /// Updates the user validation status.
        /// </summary>
        /// <param name="DomainName">Name of the domain.</param>
        /// <param name="LoginName">Name of the login.</param>
        /// <param name="LoginPassword">The login password.</param>
        /// <param name="Value">The value.</param>
        /// <returns></returns>
        [WebMethod]
        public DataSet UpdateUserValidationStatus(string DomainName, string LoginName, string LoginPassword, string Value)
        {
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            DataSet dsServer = new DataSet();
            // Declared outside the try block so the catch block knows which row was being
            // processed when the failure happened.
            int intLoop = 0;
            try
            {
                // When the file is missing, dsServer has no tables, so Tables[0] below throws. The
                // catch guard then skips writing.
                if (System.IO.File.Exists(Server.MapPath(@"..\XMLData\UserValidation.xml")) == true)                                     //Write to XML function
                    dsServer.ReadXml(Server.MapPath(@"..\XMLData\UserValidation.xml"));                                                  //Read XML file
                for (intLoop = 0; intLoop < dsServer.Tables[0].Rows.Count; intLoop++)                                                   //Loop through 
                {
                    if (dsServer.Tables[0].Rows.Count > 0)                                                                                  //Check if datas exist
                    {
                        // A row matches only when the domain, login name and password all equal
                        // the arguments as exact strings.
                        if (object.Equals(dsServer.Tables[0].Rows[intLoop]["DomainName"], DomainName) && object.Equals(dsServer.Tables[0].Rows[intLoop]["LoginName"], LoginName) && object.Equals(dsServer.Tables[0].Rows[intLoop]["LoginPassword"], LoginPassword))   //Check if data match the object
                        {
                            // The LoginStatus of every matching row is set to the caller's Value
                            // text.
                            dsServer.Tables[0].Rows[intLoop]["LoginStatus"] = Value;                                                        //Update status flag                    
                            dsServer.Tables[0].AcceptChanges();                                                                             //Update dataset
                            // The file is saved after each match. Earlier matches stay on disk
                            // even if a later row fails.
                            dsServer.WriteXml(Server.MapPath(@"..\XMLData\UserValidation.xml"));                                         //write to XML
                        }
                    }
                }
                return null;                                                                                                                //Return object with nothing
            }
            catch (Exception Ex)
            {
                // The catch block marks only the row the loop was on. The guard makes sure that a
                // table exists and that the index is still inside it before touching the row.
                if (dsServer.Tables.Count > 0 && dsServer.Tables[0].Rows.Count > intLoop)                                                   //Check if the row being updated exists
                {
                    // The failed row is recorded as FAILED and saved, so readers of
                    // UserValidation.xml can see the outcome.
                    dsServer.Tables[0].Rows[intLoop]["LoginStatus"] = "FAILED";                                                               //Update its Status Flag to Failed
                    dsServer.Tables[0].AcceptChanges();                                                                                     //Update dataset
                    dsServer.WriteXml(Server.MapPath(@"..\XMLData\UserValidation.xml"));                                                 //Write to XML
                }
                return null;                                                                                                                //Return object with nothing
            }
        }

        /// <summary>
        /// Reads the XML.
        /// </summary>
        /// <param name="EquipmentMasterId">The equipment master identifier.</param>
        /// <returns></returns>
        [WebMethod]
        public DataSet ReadXML(string EquipmentMasterId)
        {
            // Returns the realtime snapshot file of one equipment from XMLData\REALTIME.
            DataSet dsServer = new DataSet();
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                if (System.IO.Directory.Exists(Server.MapPath(@"..\XMLData\REALTIME")) == true)
                {
                    // The id maps to REALTIME\<id>_REALTIME.xml; for example, 12 gives
                    // REALTIME\12_REALTIME.xml. An id that resolves outside the REALTIME folder
                    // returns null.
                    if (!IsWithinFolder(Server.MapPath(@"..\XMLData\REALTIME\" + EquipmentMasterId + "_REALTIME.xml"), Server.MapPath(@"..\XMLData\REALTIME")))
                        return null;
                    if (System.IO.File.Exists(Server.MapPath(@"..\XMLData\REALTIME\" + EquipmentMasterId + "_REALTIME.xml")) == true)
                    {
                        dsServer.ReadXml(Server.MapPath(@"..\XMLData\REALTIME\" + EquipmentMasterId + "_REALTIME.xml"));
                    }
                    // When the file is missing, no table exists, Tables[0] throws, and the catch
                    // returns null. A missing file and an empty file both end as null.
                    if (dsServer.Tables[0].Rows.Count > 0)                  //If Returns datas->Return Dataset
                        return dsServer;
                    else
                        return null;                       //Return object with nothing
                }
                else
                {
                    return null;                       //Return object with nothing
                }
            }
            catch (Exception Ex)
            {
                return null;                           //Return object with nothing
            }
        }

        /// <summary>
        /// Users the validation XML.
        /// </summary>
        /// <param name="MasterId">The master identifier.</param>
        /// <returns></returns>
        [WebMethod]
        public DataSet UserValidationXml(string MasterId)
        {
            // Returns the whole UserValidation.xml contents, with no filtering by the MasterId
            // argument.
            DataSet dsServer = new DataSet();
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                if (System.IO.Directory.Exists(Server.MapPath(@"..\XMLData")) == true)
                {
                    if (System.IO.File.Exists(Server.MapPath(@"..\XMLData\UserValidation.xml")) == true)
                    {
                        dsServer.ReadXml(Server.MapPath(@"..\XMLData\UserValidation.xml"));
                        // Writes the fixed text test1 to the log on each successful read.
                        objGeneralFunction.WriteLogFile("test1");
                    }
                    // A missing file leaves no table, so this line throws and the catch logs the
                    // error and returns null.
                    if (dsServer.Tables[0].Rows.Count > 0)                  //If Returns datas->Return Dataset
                        return dsServer;
                    else
                        return null;                       //Return object with nothing
                }
                else
                {
                    return null;                       //Return object with nothing
                }
            }
            catch (Exception Ex)
            {
                // Errors are logged with the prefix UJ- before null is returned.
                objGeneralFunction.WriteLogFile("UJ-" + Ex.ToString());
                return null;                           //Return object with nothing
            }
        }

        /// <summary>
        /// Gets the LDAP details.
        /// </summary>
        /// <param name="UserGroup">The user group.</param>
        /// <returns></returns>
        [WebMethod]
        public DataSet GetLDAPDetails(string UserGroup)
        {
            // Fetches the rows of the LDAP_Service command for one user group.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                List<SqlParameter> objSqlParameter = new List<SqlParameter>();
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@UserGroup", UserGroup, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                DataSet dsLDAPUserGroup = objDAL.GetDataSet("LDAP_Service", objSqlParameter.ToArray(), "");
                if (dsLDAPUserGroup.Tables[0].Rows.Count > 0)
                    return dsLDAPUserGroup;    //If Returns datas->Return Dataset
                else
                    return null;       //Return object with nothing
            }
            catch (Exception Ex)
            {
                return null;           //Return object with nothing
            }
        }


        /// <summary>
        /// Gets the equipment parameters.
        /// </summary>
        /// <param name="EquipmentMasterId">The equipment master identifier.</param>
        /// <param name="ParameterAxis">The parameter axis.</param>
        /// <returns></returns>
        [WebMethod]
        public DataSet GetEquipmentParameters(string EquipmentMasterId, string ParameterAxis)
        {
            // Fetches parameter rows for one equipment and axis from
            // EquipmentMasterParameter_ListData_Service.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                List<SqlParameter> objSqlParameter = new List<SqlParameter>();
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", EquipmentMasterId, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ParameterAxis", ParameterAxis, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                DataSet dsEquipmentParameter = objDAL.GetDataSet("EquipmentMasterParameter_ListData_Service", objSqlParameter.ToArray(), "");
                if (dsEquipmentParameter.Tables[0].Rows.Count > 0)
                    return dsEquipmentParameter;    //If Returns datas->Return Dataset
                else
                    return null;       //Return object with nothing
            }
            catch (Exception Ex)
            {
                return null;           //Return object with nothing
            }
        }

        /// <summary>
        /// Inserts the data log.
        /// </summary>
        /// <param name="EquipmentMasterId">The equipment master identifier.</param>
        /// <param name="XmlData">The XML data.</param>
        /// <returns></returns>
        [WebMethod]
        public int InsertDataLog(string EquipmentMasterId, string XmlData)
        {
            // Passes one equipment's log data, as XML text, to the
            // EquipmentMasterLogManage_Service command.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                int intRecordCount = 0;
                List<SqlParameter> objSqlParameter = new List<SqlParameter>();
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", EquipmentMasterId, SqlDbType.NVarChar, 10, ParameterDirection.Input));
                // XmlData is typed as Xml with size -1, the value used for unbounded types, so the
                // whole document is sent.
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@xml", XmlData, SqlDbType.Xml, -1, ParameterDirection.Input));
                // @ReturnId is an output BigInt whose starting value is 0.
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));
                // The returned integer is whatever the data layer reports through its out
                // argument. A caught exception returns 0 as well, so a 0 result does not separate
                // failure from a zero report.
                objDAL.ExecuteNonQuery("EquipmentMasterLogManage_Service", objSqlParameter.ToArray(), out intRecordCount);
                return intRecordCount;
            }
            catch (Exception Ex)
            {
                return 0;              //Return 0
            }
        }

        /// <summary>
        /// Inserts the running hours.
        /// </summary>
        /// <param name="XmlData">The XML data.</param>
        /// <returns></returns>
        [WebMethod]
        public String InsertRunningHours(string XmlData)
        {
            // Sends running-hours XML to EquipmentMasterRunningHours_Service. It returns an empty
            // string on success and null when an exception is caught.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                List<SqlParameter> objSqlParameter = new List<SqlParameter>();
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@xml", XmlData, SqlDbType.Xml, -1, ParameterDirection.Input));
                objDAL.ExecuteNonQuery("EquipmentMasterRunningHours_Service", objSqlParameter.ToArray(), null);
                return string.Empty;
            }
            catch (Exception ex)
            {
                return null;           //Return object with nothing
            }
        }

        /// <summary>
        /// Inserts the alarm log.
        /// </summary>
        /// <param name="EquipmentMasterId">The equipment master identifier.</param>
        /// <param name="XmlData">The XML data.</param>
        /// <returns></returns>
        [WebMethod]
        public int InsertAlarmLog(string EquipmentMasterId, string XmlData)
        {
            // Same flow as InsertDataLog but against EquipmentMasterAlarmLogManage_Service,
            // returning the reported integer or 0 on a caught exception.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                int intRecordCount = 0;
                List<SqlParameter> objSqlParameter = new List<SqlParameter>();
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentMasterId", EquipmentMasterId, SqlDbType.NVarChar, 10, ParameterDirection.Input));
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@xml", XmlData, SqlDbType.Xml, -1, ParameterDirection.Input));
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));
                objDAL.ExecuteNonQuery("EquipmentMasterAlarmLogManage_Service", objSqlParameter.ToArray(), out intRecordCount);
                return intRecordCount;
            }
            catch (Exception Ex)
            {
                return 0;              //Return 0
            }
        }

        /// <summary>
        /// Equipments the XML et update.
        /// </summary>
        /// <param name="PLCCode">The PLC code.</param>
        /// <param name="EquipmentMasterId">The equipment master identifier.</param>
        /// <param name="Status">The status.</param>
        /// <param name="strCompanyCode">The company code.</param>
        /// <returns></returns>
        [WebMethod]
        public string EquipmentXMLETUpdate(string PLCCode, string EquipmentMasterId, string Status, string strCompanyCode)
        {
            // Resolves the equipment type for a PLC code. It then completes matching pending ET
            // write requests in EquipmentWrite.xml with that type and the caller's status.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                string strEquipmentType = "";                                        //Define variables
                DataSet dsServer = new DataSet();
                List<SqlParameter> objSqlParameter = new List<SqlParameter>();
                // @EquipmentType is sent as the empty string held in strEquipmentType, so PLCCode
                // is the only caller value in the lookup.
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentType", strEquipmentType, SqlDbType.NVarChar, 10, ParameterDirection.Input));
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentPLCCode", PLCCode, SqlDbType.NVarChar, 10, ParameterDirection.Input));
                DataSet dsEquipmentType = objDAL.GetDataSet("EquipmentType_List", objSqlParameter.ToArray(), "");
                // With no lookup rows, the method returns null without reading or writing the
                // file.
                if (dsEquipmentType.Tables[0].Rows.Count > 0)
                {
                    string xml = dsEquipmentType.GetXml().ToString();               //Get system XML File
                    if (System.IO.File.Exists(Server.MapPath(@"..\XMLData\EquipmentWrite.xml")) == true)  //Write to XML function
                    {
                        dsServer.ReadXml(Server.MapPath(@"..\XMLData\EquipmentWrite.xml"));				//Read XML File
                        for (int intLoop = 0; intLoop < dsServer.Tables[0].Rows.Count; intLoop++)           //Loop through to get the datas from XML File
                        {
                            // A request matches when its EquipmentMasterId, SettingParameterType
                            // ET, CompanyCode and PENDING status all match as exact strings.
                            if (object.Equals(dsServer.Tables[0].Rows[intLoop]["EquipmentMasterId"], EquipmentMasterId) && object.Equals(dsServer.Tables[0].Rows[intLoop]["SettingParameterType"], "ET") && object.Equals(dsServer.Tables[0].Rows[intLoop]["CompanyCode"], strCompanyCode) && object.Equals(dsServer.Tables[0].Rows[intLoop]["Status"], "PENDING"))  //.Loop if there is write action for Equipment type
                            {
                                // The type always comes from the first lookup row, even if the
                                // lookup returned several.
                                dsServer.Tables[0].Rows[intLoop]["EquipmentType"] = dsEquipmentType.Tables[0].Rows[0]["EquipmentType"].ToString();      //Update Fields
                                dsServer.Tables[0].Rows[intLoop]["Status"] = Status;                                                                        //Update status flag
                                // The file is saved after each matching row, so every match is on
                                // disk as soon as it is changed.
                                dsServer.WriteXml(Server.MapPath(@"..\XMLData\EquipmentWrite.xml"));                                                    //Write to XML
                            }
                        }
                        // SUCCESS is returned whenever the file exists, even when no request
                        // matched.
                        return "SUCCESS";                   //Return object with SUCCESS string
                    }
                    else
                    {
                        return null;                        //Return object with nothingg
                    }
                }
                else
                {
                    return null;                            //Return object with null
                }
            }
            catch (Exception Ex)
            {
                return null;                                //Return object with null
            }
        }

        /// <summary>
        /// Saves the XML file.
        /// </summary>
        /// <param name="EquipmentMasterId">The equipment master identifier.</param>
        /// <param name="XmlData">The XML data.</param>
        /// <param name="strFolderType">Type of the string folder.</param>
        /// <returns></returns>
        [WebMethod]
        public int SaveXMlFile(string EquipmentMasterId, string XmlData, string strFolderType)
        {
            // Stores caller XML text as a file under XMLData\<strFolderType>, except that
            // SYSTEM_DIAGNOSIS is redirected to LOCAL_SERVICE_STATUS. It returns 1 on success and
            // 0 on any failure. These paths start with ~/, which MapPath resolves from the
            // application root. The ..\XMLData paths in other methods resolve from the folder of
            // the requested service file, so both name the same folder only when the service sits
            // one level below the root.
            try
            {
                string strPath = string.Empty;
                string strDirPath;
                bool blnCreate = true;
                XmlDocument xmlDoc = new XmlDocument();

                strDirPath = Server.MapPath("~/XMLData/" + strFolderType);
                if (strFolderType == "SYSTEM_DIAGNOSIS")
                {
                    // SYSTEM_DIAGNOSIS files are sent to a fixed folder, so that folder type never
                    // gets a folder of its own.
                    strDirPath = Server.MapPath("~/XMLData/LOCAL_SERVICE_STATUS");
                }
                // A folder type that climbs out of XMLData returns 0 before anything is created.
                if (!IsWithinFolder(strDirPath, Server.MapPath("~/XMLData")))
                {
                    return 0;
                }
                if (!System.IO.Directory.Exists(strDirPath))
                {
                    try
                    {
                        System.IO.Directory.CreateDirectory(strDirPath);
                    }
                    catch (Exception IoEx)
                    {
                        // A failed directory creation clears blnCreate, and the method then
                        // returns 0 instead of attempting the save.
                        blnCreate = false;
                    }
                }
                if (blnCreate)
                {
                    // File names follow <id>_<type>.xml. For example, id 7 with type ALARM gives
                    // XMLData/ALARM/7_ALARM.xml, while SYSTEM_DIAGNOSIS gives
                    // LOCAL_SERVICE_STATUS/SystemDiagnosis_7.xml.
                    strPath = Server.MapPath("~/XMLData/" + strFolderType + "/" + EquipmentMasterId + "_" + strFolderType + ".xml");
                    if (strFolderType == "SYSTEM_DIAGNOSIS")
                    {
                        strPath = Server.MapPath("~/XMLData/LOCAL_SERVICE_STATUS/SystemDiagnosis_" + EquipmentMasterId + ".xml");
                    }
                    // The id is part of the file name, so the file is checked again against its
                    // own folder.
                    if (!IsWithinFolder(strPath, strDirPath))
                    {
                        return 0;
                    }
                    try
                    {
                        // The text is parsed before Save. Malformed XmlData returns 0 and leaves
                        // any existing file unchanged.
                        xmlDoc.LoadXml(XmlData);
                        xmlDoc.Save(strPath);
                        // Save replaces an existing file, so the file holds only the latest
                        // document.
                        return 1;
                    }
                    catch (Exception ex)
                    {
                        return 0;
                    }
                }
                else
                {
                    return 0;
                }
            }
            catch (Exception Ex)
            {
                return 0;
            }

        }

        #region IO Status
        /// <summary>
        /// Gets the status of the IO.
        /// </summary>
        /// <param name="EquipmentTypeGroup">The equipment type group.</param>
        /// <returns></returns>
        [WebMethod]
        public DataSet GetIOStatusDefaultValue(string EquipmentTypeGroup)
        {
            // Fetches default IO status rows for an equipment type group from IOStatus_Service.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                List<SqlParameter> objSqlParameter = new List<SqlParameter>();
                objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@EquipmentTypeGroup", EquipmentTypeGroup, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                DataSet dsIOStatus = objDAL.GetDataSet("IOStatus_Service", objSqlParameter.ToArray(), "");
                if (dsIOStatus.Tables[0].Rows.Count > 0)
                    return dsIOStatus;     //If Returns datas->Return Dataset
                else
                    return null;              //Return object with nothing
            }
            catch (Exception ex)
            {
                return null;              //Return object with nothing
            }
        }
        #endregion

        #region New Service XML Read Write

        /// <summary>
        /// Defines the method to Get the Server XML File
        /// </summary>
        /// <param name="CompanyId">The company identifier.</param>
        /// <returns></returns>
        [WebMethod]
        public DataSet GetServerXMLFile(string CompanyId)
        {
            // Returns pending write requests from EquipmentWrite.xml, either for one company or,
            // when the id is "0", the whole file.
            DataSet dsServer = new DataSet();
            DataSet dsData = new DataSet();
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                if (System.IO.File.Exists(Server.MapPath(@"..\XMLData\EquipmentWrite.xml")))
                {
                    dsServer.ReadXml(Server.MapPath(@"..\XMLData\EquipmentWrite.xml"));
                    // A missing file, a file without tables and a file without rows all return
                    // null.
                    if (dsServer != null && dsServer.Tables.Count > 0 && dsServer.Tables[0].Rows.Count > 0)
                    {
                        // The text "0" means no company filter, and every row is returned whatever
                        // its status.
                        if (CompanyId != "0")
                        {
                            try
                            {
                                
                                // Only rows whose CompanyCode equals CompanyId and whose Status is
                                // PENDING are copied into a new table. CopyToDataTable throws when
                                // nothing matches, so no matching rows ends in the inner catch and
                                // returns null.
                                dsData.Tables.Add(dsServer.Tables[0].Select("CompanyCode='" + CompanyId + "' AND Status='PENDING'").CopyToDataTable());
                                return dsData;
                            }
                            catch (Exception ex)
                            {
                                objGeneralFunction.WriteLogFile("GetServerXMLFile" + ex.ToString());
                                // The failure is logged in two places: the general log and the
                                // daily XML error file, tagged with the company id.
                                WriteErrorLogFile(ex.Message, "GetServerXMLFile:-" + CompanyId);
                                return null;
                            }
                        }
                        else
                        {
                            // The unfiltered set includes rows in every status, not just PENDING
                            // ones.
                            return dsServer;
                        }
                    }
                    else
                    {
                        return null;
                    }
                }
                else
                {
                    return null;
                }
            }
            catch (Exception Ex)
            {
                WriteErrorLogFile(Ex.ToString(), "");
                return null;
            }
            finally
            {
                // The finally block runs on every path, including the returns above.
                if (dsServer != null)
                    dsServer.Dispose();
                if (dsData != null)
                    dsData.Dispose();
            }

        }

        /// <summary>
        /// Defines the method to Get the Server Diagnosis File
        /// </summary>
        /// <param name="CompanyId">The company identifier.</param>
        /// <returns></returns>
        [WebMethod]
        public string GetServerDiagnosisFile(string CompanyId)
        {
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                DataSet dsServer = new DataSet();
                int intLoop = 0;
                if (System.IO.File.Exists(Server.MapPath(@"..\XMLData\SERVER_SERVICE_STATUS\SystemDiagnosis_Server.xml")))
                    dsServer.ReadXml(Server.MapPath(@"..\XMLData\SERVER_SERVICE_STATUS\SystemDiagnosis_Server.xml"));
                else
                    return null;
                // A file without any table makes Tables[0] throw, and the catch returns null.
                if (dsServer.Tables[0].Rows.Count > 0)
                {
                  // GetXml serializes the whole dataset, so every table in the file is included,
                  // not just the first.
                  return dsServer.GetXml().ToString();
                }
                else
                {
                    // An empty first table still returns the serialized XML when it is not an
                    // empty string.
                    if (dsServer.GetXml().ToString() != "")
                        return dsServer.GetXml().ToString();
                    else
                        return null;
                }
            }
            catch (Exception Ex)
            {
                return null;
            }
        }

        /// <summary>
        /// Defines the method to Write Server XML File
        /// </summary>
        /// <param name="myDataSet">My data set.</param>
        /// <returns></returns>
        [WebMethod]
        public String WriteServerXMLFile(DataSet myDataSet)
        {
            // Appends each incoming row as a new request element to EquipmentWrite.xml. It returns
            // SUCCESS when all rows are saved, and an empty string otherwise.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                if (System.IO.File.Exists(Server.MapPath(@"..\XMLData\EquipmentWrite.xml")) == true)                                     //Write to XML function
                {
                    // This path is resolved from the application root, while the existence check
                    // above uses ..\XMLData from the service folder.
                    string xmlPath = HttpContext.Current.Server.MapPath("~/XMLData/EquipmentWrite.xml");           //XML file path
                    for (int intLoop = 0; intLoop < myDataSet.Tables[0].Rows.Count; intLoop++)                                                   //Loop through 
                    {
                        try
                        {
                            XmlDocument doc = new XmlDocument();
                            // The document is reloaded for each row, so each save already contains
                            // the elements added for earlier rows.
                            doc.Load(xmlPath);
                            // Other methods read this file with DataSet.ReadXml, which groups
                            // repeated elements into tables by element name. The name given here
                            // decides which table the new entry joins.
                            XmlNode newElem = doc.CreateNode(XmlNodeType.Element, "EquipmetWrite", "");

                            XmlNode childElement1 = doc.CreateElement("EquipmentMasterWriteId");
                            // Each value is read by column name. An incoming table that lacks any
                            // of these columns throws, and the row fails.
                            childElement1.InnerText = myDataSet.Tables[0].Rows[intLoop]["EquipmentMasterWriteId"].ToString();

                            XmlNode childElement2 = doc.CreateElement("EquipmentMasterId");
                            childElement2.InnerText = myDataSet.Tables[0].Rows[intLoop]["EquipmentMasterId"].ToString();

                            XmlNode childElement3 = doc.CreateElement("EquipmentName");
                            childElement3.InnerText = myDataSet.Tables[0].Rows[intLoop]["EquipmentName"].ToString();

                            XmlNode childElement4 = doc.CreateElement("EquipmentId");
                            childElement4.InnerText = myDataSet.Tables[0].Rows[intLoop]["EquipmentId"].ToString();

                            XmlNode childElement5 = doc.CreateElement("EquipmentType");
                            childElement5.InnerText = myDataSet.Tables[0].Rows[intLoop]["EquipmentType"].ToString();

                            XmlNode childElement6 = doc.CreateElement("LogDatetime");
                            childElement6.InnerText = myDataSet.Tables[0].Rows[intLoop]["LogDatetime"].ToString();

                            XmlNode childElement7 = doc.CreateElement("SettingParameterLabel");
                            childElement7.InnerText = myDataSet.Tables[0].Rows[intLoop]["SettingParameterLabel"].ToString();

                            XmlNode childElement8 = doc.CreateElement("SettingParameterValue");
                            childElement8.InnerText = myDataSet.Tables[0].Rows[intLoop]["SettingParameterValue"].ToString();

                            XmlNode childElement9 = doc.CreateElement("SettingParameterType");
                            childElement9.InnerText = myDataSet.Tables[0].Rows[intLoop]["SettingParameterType"].ToString();

                            XmlNode childElement10 = doc.CreateElement("Status");
                            childElement10.InnerText = myDataSet.Tables[0].Rows[intLoop]["Status"].ToString();

                            XmlNode childElement11 = doc.CreateElement("StatusDescription");
                            // New entries always start with an empty StatusDescription;
                            // UpdateEquipmentXML fills it later.
                            childElement11.InnerText = "";

                            XmlNode childElement12 = doc.CreateElement("CompanyId");
                            childElement12.InnerText = myDataSet.Tables[0].Rows[intLoop]["CompanyId"].ToString();

                            XmlNode childElement13 = doc.CreateElement("CompanyCode");
                            childElement13.InnerText = myDataSet.Tables[0].Rows[intLoop]["CompanyCode"].ToString();

                            XmlNode childElement14 = doc.CreateElement("ModbusAddress");
                            childElement14.InnerText = myDataSet.Tables[0].Rows[intLoop]["ModbusAddress"].ToString();

                            newElem.AppendChild(childElement1);
                            newElem.AppendChild(childElement2);
                            newElem.AppendChild(childElement3);
                            newElem.AppendChild(childElement4);
                            newElem.AppendChild(childElement5);
                            newElem.AppendChild(childElement6);
                            newElem.AppendChild(childElement7);
                            newElem.AppendChild(childElement8);
                            newElem.AppendChild(childElement9);
                            newElem.AppendChild(childElement10);
                            newElem.AppendChild(childElement11);
                            newElem.AppendChild(childElement12);
                            newElem.AppendChild(childElement13);
                            newElem.AppendChild(childElement14);
                            // The new element goes last under the document root, after all
                            // existing entries.
                            doc.DocumentElement.AppendChild(newElem);
                            doc.Save(xmlPath);
                        }
                        catch
                        {
                            // A failing row returns an empty string, but rows saved before it stay
                            // in the file. For example, with three rows where the third lacks
                            // ModbusAddress, the first two remain.
                            return "";
                        }
                    }
                    // SUCCESS is also returned for an empty incoming table, which adds nothing.
                    return "SUCCESS";
                }
                else
                {
                    // A missing EquipmentWrite.xml returns an empty string and is not created.
                    return "";
                }
            }
            catch (Exception Ex)
            {
                return "";
            }
        }

        /// <summary>
        /// Defines the method to Delete the Server XML File
        /// </summary>
        /// <param name="Id">The identifier.</param>
        /// <returns></returns>
        [WebMethod]
        public string DeleteServerXMLFile(string Id)
        {
            // Removes from EquipmentWrite.xml every request whose EquipmentMasterId equals Id and
            // whose SettingParameterType is EI.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            DataSet dsServer = new DataSet();
            try
            {
                int intLoop = 0;
                if (System.IO.File.Exists(Server.MapPath(@"..\XMLData\EquipmentWrite.xml")) == true)                                       //Write to XML function
                {
                    dsServer.ReadXml(Server.MapPath(@"..\XMLData\EquipmentWrite.xml"));                                                  //Read XML file
                    // Delete followed by AcceptChanges removes the row and shifts the later rows
                    // down, so the loop runs from the last index. For example, with matches at
                    // rows 1 and 2 of four, deleting 2 moves row 3 down, and the loop goes on at 1
                    // without skipping anything.
                    for (intLoop = dsServer.Tables[0].Rows.Count - 1; intLoop >= 0; intLoop--)                                             //Loop through, last row first
                    {
                        if (object.Equals(dsServer.Tables[0].Rows[intLoop]["EquipmentMasterId"], Id) && object.Equals(dsServer.Tables[0].Rows[intLoop]["SettingParameterType"], "EI"))   //Check if data match the object EquipmentId
                        {
                            dsServer.Tables[0].Rows[intLoop].Delete();                                                                  //Delete in Datatable
                            dsServer.Tables[0].AcceptChanges();                                                                         //Update Dataset                            
                            // The file is saved after each deletion, so removals already made stay
                            // on disk if a later row fails.
                            dsServer.WriteXml(Server.MapPath(@"..\XMLData\EquipmentWrite.xml"));                                     //write to XML
                        }
                    }
                }
                else
                    return null;                                                                                                            //Return object with nothing
                // SUCCESS is returned even when no row matched.
                return "SUCCESS";                                                                                                           //Return passed value
            }
            catch (Exception Ex)
            {
                return null;                                                                                                                //Return object with nothing
            }
        }

        /// <summary>
        /// Defines the method to Update the Equipment Master
        /// </summary>
        /// <param name="myDataSet">My data set.</param>
        /// <returns></returns>
        [WebMethod]
        public DataSet EquipmentMasterUpdate(DataSet myDataSet)
        {
            // Updates an equipment record from name and value pairs, then marks the matching
            // pending EIR request in EquipmentWrite.xml as DONE and returns the command's output.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            DataSet dsServer = new DataSet();
            try
            {
                int intLoop = 0;
                List<SqlParameter> objSqlParameter = new List<SqlParameter>();
                if (System.IO.File.Exists(Server.MapPath(@"..\XMLData\EquipmentWrite.xml")) == true)                                     //Write to XML function
                    dsServer.ReadXml(Server.MapPath(@"..\XMLData\EquipmentWrite.xml"));                                                  //Read XML file
                for (intLoop = 0; intLoop < myDataSet.Tables[0].Rows.Count; intLoop++)                                                     //Loop through 
                {
                    // Each incoming row becomes one parameter named after its Name column. For
                    // example, Name EquipmentMasterId with Values 12 becomes @EquipmentMasterId =
                    // 12. Every value is sent as NVarChar(100).
                    objSqlParameter.Add(objGeneralFunction.GetSqlParameter("@" + myDataSet.Tables[0].Rows[intLoop]["Name"], myDataSet.Tables[0].Rows[intLoop]["Values"], SqlDbType.NVarChar, 100, ParameterDirection.Input));        //Update stored procedure array
                }
                // The update runs before the file is examined. It also runs when
                // EquipmentWrite.xml is missing; Tables[0] then throws afterwards, and the catch
                // returns null.
                DataSet dsOutput = objDAL.GetDataSet("EquipmentMaster_Update_Service", objSqlParameter.ToArray(), "");                 //Update the Equipment Master
                for (int intLoopChild = 0; intLoopChild < dsServer.Tables[0].Rows.Count; intLoopChild++)                               //Loop through 
                {
                    if (dsServer.Tables[0].Rows.Count > 0)                                                                                  //Check if datas exist
                    {
                        // The first incoming row's Values cell is taken as the equipment id, so
                        // that pair must come first. object.Equals needs that cell to be a string
                        // with exactly the file's text.
                        if (object.Equals(dsServer.Tables[0].Rows[intLoopChild]["EquipmentMasterId"], myDataSet.Tables[0].Rows[0]["Values"]) && object.Equals(dsServer.Tables[0].Rows[intLoopChild]["SettingParameterType"], "EIR") && object.Equals(dsServer.Tables[0].Rows[intLoopChild]["Status"], "PENDING"))   //Check if data match the object
                        {
                            dsServer.Tables[0].Rows[intLoopChild]["Status"] = "DONE";                                                       //Update the Status
                            dsServer.Tables[0].AcceptChanges();                                                                             //Update the dataset to clear the cache
                            dsServer.WriteXml(Server.MapPath(@"..\XMLData\EquipmentWrite.xml"));                                         //Write to XML
                            // The method returns after the first match, so only one pending EIR
                            // request per call is marked DONE.
                            return dsOutput;
                        }
                    }
                }
                // Without a matching request, the method returns null even though the update above
                // has already run.
                return null;                                                                                                                //Return object with null
            }
            catch (Exception Ex)
            {
                if (dsServer.Tables.Count > 0 && dsServer.Tables[0].Rows.Count > 0)                                                                                  //Check if data exist
                {
                    // On failure, the first row of the file is marked FAILED, whichever request
                    // was being handled.
                    dsServer.Tables[0].Rows[0]["Status"] = "FAILED";                                                                        //Update Status Flag to Failed
                    dsServer.Tables[0].AcceptChanges();                                                                                     //Update dataset
                    dsServer.WriteXml(Server.MapPath(@"..\XMLData\EquipmentWrite.xml"));                                                 //Write to XML
                }
                return null;                                                                                                                //Return object with nothing
            }
        }

        /// <summary>
        /// Defines the method to Update the Equipment XML
        /// </summary>
        /// <param name="EquipmentMasterId">The equipment master identifier.</param>
        /// <param name="Type">The type.</param>
        /// <param name="strStatus">The string status.</param>
        /// <param name="StatusDescription">The status description.</param>
        /// <returns></returns>
        [WebMethod]
        public DataSet UpdateEquipmentXML(string EquipmentMasterId, string Type, string strStatus, string StatusDescription)
        {
            // Sets the status and description of pending requests in EquipmentWrite.xml that match
            // an equipment id and a SettingParameterType.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            DataSet dsServer = new DataSet();
            try
            {
                if (System.IO.File.Exists(Server.MapPath(@"..\XMLData\EquipmentWrite.xml")) == true)                                      //Write to XML function
                    dsServer.ReadXml(Server.MapPath(@"..\XMLData\EquipmentWrite.xml"));                                                  //Read XML file
                // A missing or empty file skips the loop, and the method returns null without
                // writing.
                if (dsServer != null && dsServer.Tables.Count > 0 && dsServer.Tables[0].Rows.Count > 0)
                {
                    for (int intLoop = 0; intLoop < dsServer.Tables[0].Rows.Count; intLoop++)                                               //Loop through 
                    {
                        if (dsServer.Tables[0].Rows.Count > 0)                                                                              //Check if datas exist
                        {
                            // A row matches when its EquipmentMasterId and SettingParameterType
                            // equal the arguments and its Status is still PENDING. Rows already
                            // completed are left alone.
                            if (object.Equals(dsServer.Tables[0].Rows[intLoop]["EquipmentMasterId"], EquipmentMasterId) && object.Equals(dsServer.Tables[0].Rows[intLoop]["SettingParameterType"], Type) && object.Equals(dsServer.Tables[0].Rows[intLoop]["Status"], "PENDING"))   //Check if data match the object
                            {
                                dsServer.Tables[0].Rows[intLoop]["Status"] = strStatus;                                                     //Update Status Column                    
                                // The description holds the caller's message for this status, for
                                // example an error text.
                                dsServer.Tables[0].Rows[intLoop]["StatusDescription"] = StatusDescription;                                  //Update Error Message
                                dsServer.Tables[0].AcceptChanges();                                                                         //Update dataset
                                // The file is saved after each match, and every matching row is
                                // updated, not just the first.
                                dsServer.WriteXml(Server.MapPath(@"..\XMLData\EquipmentWrite.xml"));                                     //Write to XML
                            }
                        }
                    }
                }
                return null;
            }
            catch (Exception Ex)
            {
                // The exception is logged before the file is touched.
                objGeneralFunction.WriteLogFile("Webservice" + Ex.ToString());
                if (dsServer.Tables[0].Rows.Count > 0)                                                                                      //Check if data exist
                {
                    // On failure, the first row of the file is marked FAILED, whichever request
                    // was being handled.
                    dsServer.Tables[0].Rows[0]["Status"] = "FAILED";                                                                        //Update Status Flag to Failed
                    dsServer.Tables[0].AcceptChanges();                                                                                     //Update dataset
                    dsServer.WriteXml(Server.MapPath(@"..\XMLData\EquipmentWrite.xml"));                                                 //Write to XML
                }
                return null;                                                                                                                //Return object with nothing
            }
        }

        /// <summary>
        /// Defines the method to Get the Updated XY PLOT
        /// </summary>
        /// <param name="Id">The identifier.</param>
        /// <returns></returns>
        [WebMethod]
        public string GetUpdatedXYPlot(string Id)
        {
            // Builds the REALTIME file path from the application root and returns null when Id
            // resolves outside that folder.
            string path = System.Web.Hosting.HostingEnvironment.MapPath("~/XMLData/REALTIME/" + Id + "_REALTIME.xml");
            if (!IsWithinFolder(path, System.Web.Hosting.HostingEnvironment.MapPath("~/XMLData/REALTIME")))
                return null;
            DataSet ds = new DataSet();
            // No catch surrounds this method. A missing or unreadable file goes back to the caller
            // as a service error rather than as null.
            ds.ReadXml(path);
            // Each row's ParameterLastValue is passed through clsCryptography.Decrypt, in row
            // order, giving one string per row.
            string[] json = ds.Tables[0].Rows.Cast<DataRow>()
                        .Select(row => clsCryptography.Decrypt(row["ParameterLastValue"].ToString()))
                        .ToArray();

            JavaScriptSerializer json_serializer = new JavaScriptSerializer();
            // The strings are returned as a JSON array. For example, a file with two rows gives a
            // two-element array such as ["x","y"].
            return json_serializer.Serialize(json);
        }

        /// <summary>
        /// Defines the method to Get the XY PLOT
        /// </summary>
        /// <returns></returns>
        [WebMethod]
        public DataSet GetCommFailiure()
        {
            // Returns the newest audit row for the communication-failure alarm event.
            CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
            try
            {
                // The SQL text is fixed, with TOP 1 and a descending sort on AlarmLogDateTime. The
                // result is returned even when its table has no rows.
                DataSet dsXYPlot = objDAL.GetDataSetSql("Select TOP 1 * from [ICDAS_3_0].[dbo].[EquipmentMasterAlarmAuditTrail] where AlarmEvent = 'COMMUINICATION FAILURE' order by AlarmLogDateTime desc");
                return dsXYPlot;
            }
            catch (Exception ex)
            {
                return null;
            }
        }
    
        #endregion

        #region Write Log
        /// <summary>
        /// Defines the method to Write Log File
        /// </summary>
        /// <param name="strMsg">The string MSG.</param>
        /// <param name="strSection">The string section.</param>
        public void WriteErrorLogFile(String strMsg, String strSection)
        {
            // Adds one entry to a daily XML error file and removes the file dated seven days
            // earlier. It has no WebMethod attribute, so it is not published as a service
            // operation and is used internally only.
            XDocument xDoc;
            XmlWriter xWriter = null;
            try
            {
                // One file per day, named Error_ followed by the current date in yyyyMMdd form.
                if (!System.IO.File.Exists(Server.MapPath(@"..\XMLData\Error_" + DateTime.Now.ToString("yyyyMMdd") + ".xml")))
                {
                    XmlWriterSettings xSettings = new XmlWriterSettings();
                    xSettings.Indent = true;
                    // A new file gets an empty ErrorLog root element, so the load below always
                    // finds a root to append to.
                    xWriter = XmlWriter.Create(Server.MapPath(@"..\XMLData\Error_" + DateTime.Now.ToString("yyyyMMdd") + ".xml"));

                    xWriter.WriteStartDocument(true);
                    xWriter.WriteStartElement("ErrorLog");
                    xWriter.WriteEndElement();
                    xWriter.WriteEndDocument();
                    xWriter.Close();
                }

                // The whole file is loaded and saved again for each entry; each entry records the
                // time, the section and the message.
                xDoc = XDocument.Load(Server.MapPath(@"..\XMLData\Error_" + DateTime.Now.ToString("yyyyMMdd") + ".xml"));
                XElement NewTable = new XElement("ErrorLogFile");

                NewTable.Add(new XElement("LogDateTime", DateTime.Now.ToString()));
                NewTable.Add(new XElement("Section", strSection));
                NewTable.Add(new XElement("Error", strMsg));
                xDoc.Root.Add(NewTable);

                xDoc.Save(Server.MapPath(@"..\XMLData\Error_" + DateTime.Now.ToString("yyyyMMdd") + ".xml"));

                // Only the file stamped exactly seven days ago is deleted, so files from days when
                // nothing was logged are never removed by this step.
                if (System.IO.File.Exists(Server.MapPath(@"..\XMLData\Error_" + DateTime.Now.AddDays(-7).ToString("yyyyMMdd") + ".xml")))
                {
                    System.IO.File.Delete(Server.MapPath(@"..\XMLData\Error_" + DateTime.Now.AddDays(-7).ToString("yyyyMMdd") + ".xml"));
                }
            }
            catch (Exception ex)
            {
            }
            finally
            {
                // Disposes the writer if one was created, including when creating the file failed
                // part way.
                if (xWriter != null)
                {
                    xWriter.Dispose();
                    xWriter.Close();
                }
            }
        }
        #endregion
    }
}
