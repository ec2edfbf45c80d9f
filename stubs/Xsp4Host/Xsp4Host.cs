// Stand-in for xsp4, Mono's ASP.NET development web server: Debian's mono-xsp4 4.2 fails to start
// on Mono 6.8 (TypeLoadException: Mono.Security.Protocol.Tls types are gone from Mono.Security).
// It hosts the site with System.Web's own runtime (ApplicationHost, HttpRuntime) behind an
// HttpListener, with xsp4's command line: --address A --port P --root DIR [--nonstop].
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Threading;
using System.Web;
using System.Web.Hosting;

public class Xsp4Host : MarshalByRefObject
{
    private string root;
    private HttpListener listener;

    public static void Main(string[] args)
    {
        string address = "127.0.0.1", port = "8080", root = Directory.GetCurrentDirectory();
        // Only --address, --port and --root are read, each taking the next argument. --nonstop and
        // any other argument are ignored, so the host never waits for Return to stop, unlike xsp4,
        // which stops when Return is pressed unless --nonstop is given.
        for (int i = 0; i + 1 < args.Length; i++)
        {
            if (args[i] == "--address") address = args[i + 1];
            else if (args[i] == "--port") port = args[i + 1];
            else if (args[i] == "--root") root = args[i + 1];
        }
        root = Path.GetFullPath(root);
        Console.WriteLine("Listening on address: " + address + ", port: " + port + ", root: " + root);
        while (true)
        {
            // ASP.NET unloads the site's domain when its bin or web.config changes: host it again.
            Xsp4Host host = (Xsp4Host)ApplicationHost.CreateApplicationHost(typeof(Xsp4Host), "/", root);
            host.Start("http://" + address + ":" + port + "/", root);
            try
            {
                while (host.Running) Thread.Sleep(1000);
            }
            catch (AppDomainUnloadedException)
            {
            }
        }
    }

    public bool Running { get { return listener.IsListening; } }

    public override object InitializeLifetimeService()
    {
        return null;
    }

    public void Start(string prefix, string physicalRoot)
    {
        root = physicalRoot;
        listener = new HttpListener();
        listener.Prefixes.Add(prefix);
        listener.Start();
        AppDomain.CurrentDomain.DomainUnload += (sender, e) => listener.Close();
        new Thread(() =>
        {
            try
            {
                while (listener.IsListening)
                {
                    HttpListenerContext context = listener.GetContext();
                    ThreadPool.QueueUserWorkItem(_ => HttpRuntime.ProcessRequest(new ListenerWorkerRequest(context, root)));
                }
            }
            catch (HttpListenerException)
            {
            }
        }) { IsBackground = true }.Start();
    }
}

/// <summary>One request of the listener, as System.Web's runtime asks for it.</summary>
internal class ListenerWorkerRequest : HttpWorkerRequest
{
    private readonly HttpListenerContext context;
    private readonly string root;

    public ListenerWorkerRequest(HttpListenerContext context, string root)
    {
        this.context = context;
        this.root = root;
    }

    private HttpListenerRequest Request { get { return context.Request; } }
    private HttpListenerResponse Response { get { return context.Response; } }

    /// <summary>A folder's address is its Default.aspx, as xsp4 serves it.</summary>
    public override string GetUriPath()
    {
        string path = HttpUtility.UrlDecode(Request.Url.AbsolutePath);
        return path.EndsWith("/") && File.Exists(MapPath(path + "Default.aspx")) ? path + "Default.aspx" : path;
    }

    public override string GetQueryString() { return Request.Url.Query.TrimStart('?'); }
    public override string GetRawUrl() { return Request.RawUrl; }
    public override string GetHttpVerbName() { return Request.HttpMethod; }
    // HTTP/1.0 towards System.Web, so that it leaves the framing of a response without a length
    // (chunked) to the listener rather than writing chunks itself.
    public override string GetHttpVersion() { return "HTTP/1.0"; }
    public override string GetRemoteAddress() { return Request.RemoteEndPoint.Address.ToString(); }
    public override int GetRemotePort() { return Request.RemoteEndPoint.Port; }
    public override string GetLocalAddress() { return Request.LocalEndPoint.Address.ToString(); }
    public override int GetLocalPort() { return Request.LocalEndPoint.Port; }
    public override string GetServerName() { return Request.Url.Host; }
    /// <summary>
    /// Requests are always reported as plain HTTP here, unlike xsp4, which can also serve HTTPS
    /// when started with --https.
    /// </summary>
    public override string GetProtocol() { return "http"; }
    public override string GetAppPath() { return "/"; }
    public override string GetAppPathTranslated() { return root + Path.DirectorySeparatorChar; }
    public override string GetFilePath() { return GetUriPath(); }
    public override string GetFilePathTranslated() { return MapPath(GetFilePath()); }
    public override string GetPathInfo() { return string.Empty; }

    public override string MapPath(string virtualPath)
    {
        return Path.Combine(root, virtualPath.TrimStart('/').Replace('/', Path.DirectorySeparatorChar));
    }

    public override string GetKnownRequestHeader(int index)
    {
        return Request.Headers[GetKnownRequestHeaderName(index)];
    }

    public override string GetUnknownRequestHeader(string name)
    {
        return Request.Headers[name];
    }

    public override string[][] GetUnknownRequestHeaders()
    {
        List<string[]> headers = new List<string[]>();
        foreach (string name in Request.Headers.AllKeys)
            if (GetKnownRequestHeaderIndex(name) < 0) headers.Add(new[] { name, Request.Headers[name] });
        return headers.ToArray();
    }

    public override byte[] GetPreloadedEntityBody() { return null; }
    public override bool IsEntireEntityBodyIsPreloaded() { return false; }
    public override int GetTotalEntityBodyLength() { return (int)Math.Max(Request.ContentLength64, 0); }

    public override int ReadEntityBody(byte[] buffer, int size)
    {
        return ReadEntityBody(buffer, 0, size);
    }

    public override int ReadEntityBody(byte[] buffer, int offset, int size)
    {
        return Request.InputStream.Read(buffer, offset, size);
    }

    public override void SendStatus(int statusCode, string statusDescription)
    {
        Response.StatusCode = statusCode;
        Response.StatusDescription = statusDescription;
    }

    public override void SendKnownResponseHeader(int index, string value)
    {
        SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value);
    }

    public override void SendUnknownResponseHeader(string name, string value)
    {
        if (string.Equals(name, "Content-Length", StringComparison.OrdinalIgnoreCase)) Response.ContentLength64 = long.Parse(value);
        else if (!string.Equals(name, "Keep-Alive", StringComparison.OrdinalIgnoreCase) && !string.Equals(name, "Transfer-Encoding", StringComparison.OrdinalIgnoreCase))
            Response.Headers.Add(name, value);
    }

    public override void SendResponseFromMemory(byte[] data, int length)
    {
        Response.OutputStream.Write(data, 0, length);
    }

    public override void SendResponseFromFile(string filename, long offset, long length)
    {
        using (FileStream file = File.OpenRead(filename))
        {
            file.Seek(offset, SeekOrigin.Begin);
            byte[] buffer = new byte[length < 0 ? file.Length - offset : length];
            int read = file.Read(buffer, 0, buffer.Length);
            SendResponseFromMemory(buffer, read);
        }
    }

    public override void SendResponseFromFile(IntPtr handle, long offset, long length)
    {
        throw new NotSupportedException();
    }

    public override void FlushResponse(bool finalFlush)
    {
        Response.OutputStream.Flush();
    }

    public override void EndOfRequest()
    {
        Response.Close();
    }
}
