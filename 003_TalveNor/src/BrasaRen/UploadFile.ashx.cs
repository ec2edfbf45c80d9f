/*
 * Answers every request with the plain-text body "Hello World"; because IsReusable returns false,
 * ASP.NET creates a new handler instance for each request.
 */
namespace BrasaRen
{
    /// <summary>
    /// Summary description for UploadFile
    /// </summary>
    public class UploadFile : System.Web.IHttpHandler
    {

        public void ProcessRequest(System.Web.HttpContext context)
        {
            context.Response.ContentType = "text/plain";
            context.Response.Write("Hello World");
        }

        public bool IsReusable
        {
            get
            {
                return false;
            }
        }
    }
}
