/*
 * Sends a backup file from disk to the browser as a download. The file's path comes from the
 * FilePath query value and is refused with status 403 unless both checks below pass. The download
 * is always named from the decrypted DBDatabaseName setting plus .bak, whatever the file on disk
 * is called. Any exception is shown to the user as a JavaScript alert.
 */
using System;
using System.Configuration;
using System.Web;

namespace TalveNor.ICDAS_3_0.Administrator
{
    public class DownloadFile : System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState
    {
        public void ProcessRequest(System.Web.HttpContext context)
        {
            GeneralFunction objGeneralFunction = new GeneralFunction();
            CALVIVIO_DataLayer objCALVIVIO_DataLayer = new CALVIVIO_DataLayer();

            try
            {                
                string path = context.Request.QueryString["FilePath"];
                // Only a signed-in user, and only a file in the backup folder the Backup page writes to.
                string strBackupPath = objCALVIVIO_DataLayer.GetDataSetSql("Execute ApplicationSetup_ListData").Tables[0].Rows[0]["BackupLocalPath"].ToString();
                if (context.Session["UserId"] == null || !TalveNor.Web_Service.EquipmentWebService.IsWithinFolder(path, strBackupPath))
                {
                    context.Response.StatusCode = 403;
                    return;
                }

                string strFileName = clsCryptography.Decrypt(ConfigurationManager.AppSettings["DBDatabaseName"].ToString()) + ".bak";
                System.Web.HttpResponse response = System.Web.HttpContext.Current.Response;

                // Both clears drop anything already buffered for this response, so only the
                // headers and file bytes below are sent.
                response.ClearContent();
                response.Clear();
                response.ContentType = "application/octet-stream";
                response.AddHeader("Content-Disposition", "attachment; filename=" + strFileName + ";");
                response.TransmitFile(path);
                response.Flush();
                response.End();
            }
            catch (Exception ex)
            {
                // JavaScriptStringEncode escapes quotes and line breaks in the message so it
                // cannot end the alert string early.
                context.Response.Write("<script type='text/javascript'>alert('" + HttpUtility.JavaScriptStringEncode(ex.Message) + "');</script>");
            }
        }

        /// <summary>
        /// Returns false, so ASP.NET creates a new handler for each request instead of reusing one.
        /// </summary>
        public bool IsReusable
        {
            get
            {
                return false;
            }
        }
    }
}
