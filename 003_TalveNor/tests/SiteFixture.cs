using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

// Each test class starts its own site on the one port: the classes run one after the other.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace TalveNor.Tests
{
    /// <summary>
    /// Starts the site on 127.0.0.1:8080 (or the port in ICDAS_SITE_PORT) with the xsp4 stand-in, as
    /// the README's start command does, and stops it after the tests. The database must be running
    /// (the test command starts it).
    /// </summary>
    public sealed class SiteFixture : IDisposable
    {
        public static readonly string Port = Environment.GetEnvironmentVariable("ICDAS_SITE_PORT") ?? "8080";
        public static readonly string BaseUrl = "http://127.0.0.1:" + Port + "/";
        private readonly Process xsp;

        public SiteFixture()
        {
            string site = SitePath();
            xsp = Process.Start(new ProcessStartInfo("mono", Path.Combine(site, "bin", "Xsp4Host.exe") + " --address 127.0.0.1 --port " + Port + " --nonstop --root " + site)
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardError = true,
            });
            xsp.OutputDataReceived += (s, e) => { };
            xsp.ErrorDataReceived += (s, e) => { };
            xsp.BeginOutputReadLine();
            xsp.BeginErrorReadLine();
            for (int i = 0; i < 100; i++)
            {
                try
                {
                    using (new TcpClient("127.0.0.1", int.Parse(Port))) return;
                }
                catch (SocketException)
                {
                    Thread.Sleep(200);
                }
            }
            throw new InvalidOperationException("the site did not start");
        }

        /// <summary>A path in the site's folder (003_TalveNor/src), which the tests' folder lies under.</summary>
        public static string SitePath(params string[] parts)
        {
            string root = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(root, "003_TalveNor", "src"))) root = Path.GetDirectoryName(root);
            return Path.Combine(new[] { root, "003_TalveNor", "src" }.Concat(parts).ToArray());
        }

        /// <summary>GET without following redirects.</summary>
        public HttpWebResponse Get(string path)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(BaseUrl + path);
            request.AllowAutoRedirect = false;
            request.Timeout = 120000;
            return Respond(request);
        }

        /// <summary>Sends the request (a POST of the form's fields when there is a form) and gives its response, an error status too.</summary>
        public static HttpWebResponse Respond(HttpWebRequest request, IDictionary<string, string> form = null)
        {
            if (form != null)
            {
                byte[] data = Encoding.UTF8.GetBytes(string.Join("&", form.Select(f => WebUtility.UrlEncode(f.Key) + "=" + WebUtility.UrlEncode(f.Value))));
                request.Method = "POST";
                request.ContentType = "application/x-www-form-urlencoded";
                using (Stream stream = request.GetRequestStream()) stream.Write(data, 0, data.Length);
            }
            try
            {
                return (HttpWebResponse)request.GetResponse();
            }
            catch (WebException ex) when (ex.Response != null)
            {
                return (HttpWebResponse)ex.Response;
            }
        }

        /// <summary>The form of a postback of the page: its hidden fields (view state, event validation), the event target and the fields given.</summary>
        public static Dictionary<string, string> PostBackForm(string page, string target, string[] fields)
        {
            Dictionary<string, string> form = Regex.Matches(page, "<input type=\"hidden\" name=\"(__\\w+)\" id=\"__\\w+\" value=\"([^\"]*)\"")
                .Cast<Match>().ToDictionary(m => m.Groups[1].Value, m => WebUtility.HtmlDecode(m.Groups[2].Value));
            form["__EVENTTARGET"] = target;
            form["__EVENTARGUMENT"] = string.Empty;
            for (int i = 0; i < fields.Length; i += 2) form[fields[i]] = fields[i + 1];
            return form;
        }

        public void Dispose()
        {
            if (!xsp.HasExited) xsp.Kill();
            xsp.WaitForExit(5000);
        }
    }
}
