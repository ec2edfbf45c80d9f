/*
 * Application-wide event handlers: startup registers routes through the data layer, each request
 * adds a session entry when session state exists, and unhandled errors are sorted by exception
 * kind and appended to an XML log file. Both writers follow the same sequence: create the file
 * with an empty ApplicationError root if absent, load it whole, append an ApplicationLog element
 * holding a timestamp, the session id and the text, then save. Only ApplicationErrorUpdate holds
 * the lock while doing so, and only insertintoWriteXML swallows failures.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.SessionState;
using System.Xml;
using System.Xml.Linq;

namespace TalveNor
{
    public partial class Global : System.Web.HttpApplication
    {
        /// <summary>
        /// App-relative path, resolved through Server.MapPath at each use.
        /// </summary>
        private const string ApplicationErrorFilePath = "~/CALVIVIO/Application_Error.xml";
        // Requests failing together take turns at the error file.
        private static readonly object ApplicationErrorLock = new object();

        CALVIVIO_DataLayer objDAL = new CALVIVIO_DataLayer();
        GeneralFunction objGeneralFunction = new GeneralFunction();
        protected void Application_Start(object sender, EventArgs e)
        {
            // Adds routes to the global RouteTable once per application start; the "1" argument is
            // passed through as is.
            objDAL.RegisterRoutes(System.Web.Routing.RouteTable.Routes, "1");
        }

        protected void Session_Start(object sender, EventArgs e)
        {

        }

        protected void Application_BeginRequest(object sender, EventArgs e)
        {

            // Session state is normally not yet loaded at BeginRequest, so this check keeps the
            // Add from running on a null session.
            if (System.Web.HttpContext.Current.Session != null)
            {
                System.Web.HttpContext.Current.Session.Add("IsMainDatabase", new object());
            }
        }

        protected void Application_AuthenticateRequest(object sender, EventArgs e)
        {
        }

        protected void Application_Error(object sender, EventArgs e)
        {
            // This marker is written before the exception is inspected, so most errors yield two
            // entries; for example, a filtered HttpException leaves one and a null exception
            // leaves two.
            ApplicationErrorUpdate("Error Occured");

            string strError = string.Empty;
            Exception ex = Server.GetLastError();
            if (ex == null)
            {
                ApplicationErrorUpdate("Error is Null");
            }
            else
            {
                // Exact type comparison, so classes derived from HttpException skip this branch
                // and fall to the later ones.
                if (ex.GetType() == typeof(HttpException))
                {
                    // Messages containing either substring end the handler after only the first
                    // marker entry.
                    if (ex.Message.Contains("NoCatch") || ex.Message.Contains("maxUrlLength"))
                        return;
                    strError = ex.Message.ToString();
                    ApplicationErrorUpdate("HttpException" + System.Environment.NewLine + objGeneralFunction.ReplaceASC(strError));
                }
                else if (ex.InnerException is System.Web.UI.ViewStateException)
                {
                    strError = ex.Message.ToString();
                    ApplicationErrorUpdate("ViewStateException" + System.Environment.NewLine + objGeneralFunction.ReplaceASC(strError));
                }
                else
                {
                    // The inner exception's ToString carries type, message and stack trace, so it
                    // is preferred over the outer message.
                    if (ex.InnerException != null)
                        strError = ex.InnerException.ToString();
                    else
                        strError = ex.Message;
                    ApplicationErrorUpdate("InnerException" + System.Environment.NewLine + objGeneralFunction.ReplaceASC(strError));
                }
                strError = Request.Url.ToString() + System.Environment.NewLine + "Error Message: -" + (strError);
            }                    
        }

        private void ApplicationErrorUpdate(string strError)
        {
            // The create, load, append and save steps all run inside the lock, so two failing
            // requests cannot load the same file and overwrite each other's entry.
            lock (ApplicationErrorLock)
            {
                // The empty root is written first so that the Load and Element lookup below always
                // find an ApplicationError element.
                if (!System.IO.File.Exists(Server.MapPath(ApplicationErrorFilePath)))
                {
                    XmlTextWriter dsoWriter = new XmlTextWriter(Server.MapPath(ApplicationErrorFilePath), System.Text.Encoding.UTF8);
                    dsoWriter.WriteStartDocument(true);
                    dsoWriter.Formatting = Formatting.Indented;
                    dsoWriter.Indentation = 2;
                    dsoWriter.WriteStartElement("ApplicationError");
                    dsoWriter.WriteEndElement();
                    dsoWriter.WriteEndDocument();
                    dsoWriter.Close();
                }

                // The whole file is read and rewritten for every entry, so each write costs more
                // as the log grows.
                XDocument xDoc = XDocument.Load(Server.MapPath(ApplicationErrorFilePath));
                XElement root = xDoc.Element("ApplicationError");

                string SessionId = string.Empty;
                try
                {
                    // HttpApplication.Session throws when no session is available, and the entry
                    // is then logged with an empty session id.
                    SessionId = Session.SessionID.ToString();
                }
                catch (Exception ex)
                { }

                // Local server time in year-first format.
                root.Add(new XElement("ApplicationLog",
                        new XElement("LogDateTime", DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss")),
                        new XElement("SessionId", SessionId),
                        new XElement("ErrorLog", strError)));

                xDoc.Save(Server.MapPath(ApplicationErrorFilePath)); 
            }
        }

        protected void Session_End(object sender, EventArgs e)
        {

        }

        protected void Application_End(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Same append sequence as ApplicationErrorUpdate, but without the lock and with a
        /// day-first timestamp, so entries in the shared file can mix two date formats.
        /// </summary>
        public void insertintoWriteXML(string strErrorDesc)
        {
            try
            {
                string ssss = "";

                if (!System.IO.File.Exists(Server.MapPath(ApplicationErrorFilePath)))
                {
                    XmlTextWriter dsoWriter = new XmlTextWriter(Server.MapPath(ApplicationErrorFilePath), System.Text.Encoding.UTF8);
                    dsoWriter.WriteStartDocument(true);
                    dsoWriter.Formatting = Formatting.Indented;
                    dsoWriter.Indentation = 2;
                    dsoWriter.WriteStartElement("ApplicationError");
                    dsoWriter.WriteEndElement();
                    dsoWriter.WriteEndDocument();
                    dsoWriter.Close();
                }

                try
                {
                    ssss = Session.SessionID;
                }
                catch (Exception ex)
                {
                }

                XDocument xDoc = XDocument.Load(Server.MapPath(ApplicationErrorFilePath));
                XElement root = xDoc.Element("ApplicationError");
                root.Add(new XElement("ApplicationLog",
                        new XElement("LogDateTime", DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss")),
                        new XElement("SessionId", ssss),
                        new XElement("ErrorLog", strErrorDesc)));
                xDoc.Save(Server.MapPath(ApplicationErrorFilePath));
            }
            catch
            {
            }
        }
    }
}
