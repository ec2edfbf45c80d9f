/*
 * Drives the web site over HTTP the way a browser does, to test the administration pages.
 * AdminBrowser inserts a user row with Sql, signs in through the Login page, and keeps the session
 * cookie for every later request. Each Post rebuilds the form from the page held in Body, so calls
 * must follow the page flow: Open first, then each Post works on the page the previous call
 * returned. AdministrationTests add, find, edit and delete records through the toolbar and search
 * grid. They check the alerts and the database rows, the menu and toolbar a group's rights give, a
 * branch logo upload and the PDF print.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;

namespace TalveNor.Tests
{
    /// <summary>
    /// A browser of the master pages: every field of the form is posted back as rendered (text
    /// boxes, hidden fields, checked boxes, selected options), with the changes a user makes.
    /// Each browser signs in as a new user of the administrator group, or of the group given.
    /// </summary>
    public class AdminBrowser
    {
        /// <summary>
        /// These are the name prefixes the controls render with; for example, G is
        /// "ctl00$ContentPlaceHolder1$wzMain$ucSearchGrid$".
        /// </summary>
        public const string C = "ctl00$ContentPlaceHolder1$", W = C + "wzMain$", T = C + "ucToolBar$", G = W + "ucSearchGrid$";
        /// <summary>
        /// Every request shares this container, so the session cookie set at sign-in carries over
        /// to every later page.
        /// </summary>
        private readonly CookieContainer cookies = new CookieContainer();
        public string Body, ContentType;

        public static object Sql(string strSql, params object[] values)
        {
            using (SqlConnection conn = new SqlConnection(ConfigurationManager.ConnectionStrings["ICDAS"].ConnectionString))
            using (SqlCommand cmd = new SqlCommand(strSql, conn))
            {
                conn.Open();
                // Values bind by position as @p0, @p1 and so on, with null sent as DBNull;
                // ExecuteScalar gives the first column of the first row, or null when there is no
                // row.
                for (int i = 0; i < values.Length; i++) cmd.Parameters.AddWithValue("@p" + i, values[i] ?? DBNull.Value);
                return cmd.ExecuteScalar();
            }
        }

        /// <summary>
        /// Eight hex characters of a new GUID keep names apart between runs; Unique("a") gives a
        /// 9-character name.
        /// </summary>
        public static string Unique(string strPrefix) { return strPrefix + Guid.NewGuid().ToString("N").Substring(0, 8); }

        public AdminBrowser(string strLoginName = null, string strPassword = "Passw0rd1", string strUserGroupId = "1")
        {
            if (strLoginName == null)
            {
                // A new user row is written only when no login name is given; its group goes in
                // @p3, the last value passed.
                strLoginName = Unique("a");
                Sql("INSERT INTO App_UserMaster (CompanyId, UserGroupId, UserName, LoginName, LoginPassword, AccessibleCompanyId, LastPasswordChange) " +
                    "VALUES (1, @p3, @p0, @p1, @p2, '1', NOW())", "Admin " + strLoginName, clsCryptography.Encrypt(strLoginName), clsCryptography.Encrypt(strPassword), strUserGroupId);
            }
            LoginName = strLoginName;
            // Login is opened first so that Body holds the form whose hidden fields the first
            // postback sends back.
            Open("Login");
            Post("Login", "", "ucLogin$txtLoginName", strLoginName, "ucLogin$txtPassword", strPassword, "ucLogin$btnLogin", "Log in");
            // Sign-in counts only when this second postback, raised by the ucLogin$tmrLogin timer,
            // redirects to /Main.
            SignedIn = Post("Login", "ucLogin$tmrLogin", "ucLogin$txtLoginName", strLoginName, "ucLogin$txtPassword", strPassword) == "/Main";
            if (SignedIn) Open("Main");   // as a browser follows the sign-in: the menu drawn there gives the next pages their rights
        }

        public bool SignedIn;
        public readonly string LoginName;

        /// <summary>GET or POST; the body lands in Body, the redirect's target comes back.</summary>
        public string Send(string path, IDictionary<string, string> form = null, string fileField = null, byte[] file = null)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(SiteFixture.BaseUrl + path);
            // Redirects are not followed, so the Location header can be returned and checked.
            request.AllowAutoRedirect = false;
            request.CookieContainer = cookies;
            request.Timeout = 120000;
            // With a file, the multipart body is built by hand: a part for each form field, then
            // the file part, then the closing boundary; form must not be null here.
            if (file != null)
            {
                string boundary = "----b" + Guid.NewGuid().ToString("N");
                MemoryStream ms = new MemoryStream();
                Action<string> write = t => { byte[] d = Encoding.UTF8.GetBytes(t); ms.Write(d, 0, d.Length); };
                foreach (KeyValuePair<string, string> f in form) write("--" + boundary + "\r\nContent-Disposition: form-data; name=\"" + f.Key + "\"\r\n\r\n" + f.Value + "\r\n");
                write("--" + boundary + "\r\nContent-Disposition: form-data; name=\"" + fileField + "\"; filename=\"logo.png\"\r\nContent-Type: image/png\r\n\r\n");
                ms.Write(file, 0, file.Length);
                write("\r\n--" + boundary + "--\r\n");
                request.Method = "POST";
                request.ContentType = "multipart/form-data; boundary=" + boundary;
                using (Stream stream = request.GetRequestStream()) ms.WriteTo(stream);
            }
            // Respond gets the form only when there is no file, since the multipart body is
            // already written.
            HttpWebResponse response = SiteFixture.Respond(request, file == null ? form : null);
            ContentType = response.ContentType;
            using (response)
            using (StreamReader reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8))
            {
                Body = reader.ReadToEnd();
                // A 500 fails the test, and the message is the error page's exception heading and
                // up to 1500 characters after it.
                Assert.True(response.StatusCode != HttpStatusCode.InternalServerError, Regex.Match(Body, "<h2 class=\"exceptionMessage\">[\\s\\S]{0,1500}").Value);
                // This is null when the response is not a redirect.
                return response.Headers["Location"];
            }
        }

        public string Open(string path) { return Send(path); }

        /// <summary>A postback of the page shown: its fields, the event target and the changed fields.</summary>
        public string Post(string path, string target, params string[] fields) { return PostFile(path, target, null, null, fields); }

        /// <summary>A postback with a file in the field fileField (multipart), or without one (file null).</summary>
        public string PostFile(string path, string target, string fileField, byte[] file, params string[] fields)
        {
            Dictionary<string, string> form = new Dictionary<string, string>();
            foreach (Match m in Regex.Matches(Body, "<input[^>]*>"))
            {
                string tag = m.Value, name = Attr(tag, "name"), type = Attr(tag, "type") ?? "text";
                // A browser posts only the clicked button, so buttons are skipped here and the
                // caller names the one clicked.
                if (name == null || type == "submit" || type == "button" || type == "image") continue;
                if ((type == "checkbox" || type == "radio") && !tag.Contains("checked")) continue;
                // Unchecked boxes and radios were skipped above; a checked box without a value
                // attribute posts "on".
                form[name] = WebUtility.HtmlDecode(Attr(tag, "value") ?? (type == "checkbox" ? "on" : ""));
            }
            foreach (Match m in Regex.Matches(Body, "<select[^>]*name=\"([^\"]*)\"[^>]*>(.*?)</select>", RegexOptions.Singleline))
            {
                // This takes the selected option, or else the first option, as a browser would.
                Match o = Regex.Match(m.Groups[2].Value, "<option selected=\"selected\" value=\"([^\"]*)\"");
                if (!o.Success) o = Regex.Match(m.Groups[2].Value, "<option value=\"([^\"]*)\"");
                if (o.Success) form[m.Groups[1].Value] = WebUtility.HtmlDecode(o.Groups[1].Value);
            }
            form["__EVENTTARGET"] = target;
            // __EVENTTARGET names the control that raised the postback; it is empty when a button
            // posts by its own name, as on Login.
            form["__EVENTARGUMENT"] = string.Empty;
            // Fields come as name-value pairs that override the rendered values; an odd count
            // throws at fields[i + 1].
            for (int i = 0; i < fields.Length; i += 2) form[fields[i]] = fields[i + 1];
            return Send(path, form, fileField, file);
        }

        private static string Attr(string tag, string name)
        {
            // The leading whitespace stops an attribute name from matching the end of a longer
            // one.
            Match m = Regex.Match(tag, "\\s" + name + "=\"([^\"]*)\"");
            return m.Success ? m.Groups[1].Value : null;
        }

        /// <summary>The alerts the page raised (BootBoxAlert).</summary>
        public string Alerts { get { return string.Join("|", Regex.Matches(Body, "bootbox.alert\\('([^']*)'\\)").Cast<Match>().Select(m => m.Groups[1].Value)); } }

        /// <summary>The menu's headings and pages as drawn.</summary>
        public string[] Menu { get { return Regex.Matches(Regex.Match(Body, "id=\"ctl00_ucMneu_lblMenu\">(.*?)</span>\\s*</div>", RegexOptions.Singleline).Groups[1].Value,
            "<a[^>]*>(?:<i[^>]*></i>)?([^<]+)").Cast<Match>().Select(m => m.Groups[1].Value).ToArray(); } }

        /// <summary>The toolbar's Add, Edit, Save, Save As, Delete and Print as 1 (enabled) or 0.</summary>
        public string Toolbar { get { return string.Concat(Regex.Matches(Body, "<a id=\"ctl00_ContentPlaceHolder1_ucToolBar_btn\\w+\"([^>]*)>").Cast<Match>()
            .Select(m => m.Groups[1].Value.Contains("aspNetDisabled") ? "0" : "1")); } }

        /// <summary>
        /// When nothing matches, Groups[1].Value is empty, so this returns "".
        /// </summary>
        public string Value(string id) { return WebUtility.HtmlDecode(Regex.Match(Body, "value=\"([^\"]*)\"[^>]*name=\"" + Regex.Escape(id) + "\"").Groups[1].Value); }

        /// <summary>The search grid's rows: the row index and the texts of its cells.</summary>
        public List<string[]> Grid()
        {
            // Each row's first element is the index passed to DblclickRow; a cell holding nested
            // markup is not matched, and its text is missing.
            return Regex.Matches(Body, "<tr[^>]*ondblclick=\"DblclickRow\\((\\d+)\\);\"[^>]*>(.*?)</tr>", RegexOptions.Singleline).Cast<Match>()
                .Select(m => new[] { m.Groups[1].Value }.Concat(Regex.Matches(m.Groups[2].Value, "<td[^>]*>([^<]*)</td>").Cast<Match>().Select(c => WebUtility.HtmlDecode(c.Groups[1].Value))).ToArray())
                .ToList();
        }

        /// <summary>Searches the page's grid for the text and opens the one row found.</summary>
        public void OpenFound(string path, string strSearch)
        {
            Open(path);
            Post(path, G + "btnSearch1", G + "txtSearch", strSearch);
            List<string[]> rows = Grid();
            // Exactly one row must match, or the test fails before the row is opened.
            Assert.Single(rows);
            // The row is opened as a double-click does it: the row index goes in the hidden field
            // and btnDblclickRow is posted.
            Post(path, G + "btnDblclickRow", G + "hdnRowIndex", rows[0][0]);
        }
    }

    /// <summary>Administration masters: each page adds, finds, edits and deletes its records.</summary>
    public class AdministrationTests : IClassFixture<SiteFixture>
    {
        private const string W = AdminBrowser.W, T = AdminBrowser.T;

        /// <summary>Add with the fields, find by the search text, change one field and save, delete on the record's step.</summary>
        private static void AddFindEditDelete(string path, string strSearch, string[] add, string field, string newValue, string table, string column)
        {
            AdminBrowser b = new AdminBrowser();
            Assert.True(b.SignedIn);
            b.Open(path);
            b.Post(path, T + "btnAdd");
            b.Post(path, T + "btnSave", add);
            Assert.Contains("RECORD ADDED SUCCESSFULLY", b.Alerts);
            b.OpenFound(path, strSearch);
            // add holds name-value pairs, so the value follows the field name; for Unit Master,
            // field txtUnitNameAlias is at index 2 and "U" at index 3.
            Assert.Equal(add[Array.IndexOf(add, field) + 1], b.Value(field));
            b.Post(path, T + "btnSave", field, newValue);
            Assert.Contains("RECORD UPDATED SUCCESSFULLY", b.Alerts);
            // table and column are joined into the SQL text, and only the value is a parameter.
            Assert.Equal(1L, Convert.ToInt64(AdminBrowser.Sql("SELECT COUNT(*) FROM " + table + " WHERE " + column + " = @p0", newValue)));
            b.OpenFound(path, strSearch);
            b.Post(path, T + "btnDelete");
            Assert.Contains("1 RECORD(S) DELETED SUCCESSFULLY", b.Alerts);
            // After the delete, no row may still hold the edited value.
            Assert.Equal(0L, Convert.ToInt64(AdminBrowser.Sql("SELECT COUNT(*) FROM " + table + " WHERE " + column + " = @p0", newValue)));
        }

        [Fact]
        public void UnitMaster_AddFindEditDelete()
        {
            string strName = AdminBrowser.Unique("Unit");
            AddFindEditDelete("UnitMaster", strName, new[] { W + "txtUnitName", strName, W + "txtUnitNameAlias", "U" }, W + "txtUnitNameAlias", strName + "A", "App_UnitMaster", "UnitNameAlias");
        }

        [Fact]
        public void UnitMaster_SaveWithoutName_IsRefused()
        {
            AdminBrowser b = new AdminBrowser();
            b.Open("UnitMaster");
            b.Post("UnitMaster", T + "btnAdd");
            // The empty name must give only this alert and no other, since Equal is used rather
            // than Contains.
            b.Post("UnitMaster", T + "btnSave", W + "txtUnitName", "", W + "txtUnitNameAlias", "NoName");
            Assert.Equal("PLEASE ENTER UNIT NAME", b.Alerts);
        }

        [Fact]
        public void Currency_AddFindEditDelete()
        {
            // Unique gives 9 characters; Substring keeps "C" and seven hex characters.
            string strCode = AdminBrowser.Unique("C").Substring(0, 8);
            AddFindEditDelete("Currency", strCode, new[] { W + "txtCurrencyCode", strCode, W + "txtCurrencyName", "Name" + strCode, W + "txtCurrencyValue", "2.5" },
                W + "txtCurrencyName", "Renamed" + strCode, "App_Currency", "CurrencyName");
        }

        [Fact]
        public void UserMaster_CreatedUser_SignsIn()
        {
            string strLogin = AdminBrowser.Unique("n");
            AdminBrowser b = new AdminBrowser();
            b.Open("UserMaster");
            b.Post("UserMaster", T + "btnAdd");
            string[] fields = { W + "txtUserName", "User " + strLogin, W + "txtLoginName", strLogin, W + "txtLoginPassword", "Secret123",
                W + "ddlCompanyGroup$ddl", "1" };
            // The first save leaves out ddlUserGroup, so it must be refused.
            b.Post("UserMaster", T + "btnSave", fields);
            Assert.Equal("PLEASE SELECT ACCESS GROUP", b.Alerts);
            b.Post("UserMaster", T + "btnSave", fields.Concat(new[] { W + "ddlUserGroup$ddl", "1" }).ToArray());
            Assert.Contains("RECORD ADDED SUCCESSFULLY", b.Alerts);
            // A fresh browser signs in with the login just created, which proves the page stored a
            // usable login.
            Assert.True(new AdminBrowser(strLogin, "Secret123").SignedIn);
        }

        [Fact]
        public void Company_AddFindEditDelete()
        {
            string strName = AdminBrowser.Unique("Co");
            // Substring(2, 6) skips "Co" and takes six hex characters, so both codes are 7
            // characters, such as "K1a2b3c".
            AddFindEditDelete("CompanyMaster", strName, new[] { W + "txtCompanyName", strName, W + "txtCompanyCode", "K" + strName.Substring(2, 6),
                W + "ddlGeographicalGroup$ddl", "2" }, W + "txtCompanyCode", "R" + strName.Substring(2, 6), "App_Company", "CompanyCode");
        }

        [Fact]
        public void Branch_NeedsItsCompany_AndTakesALogo()
        {
            string strName = AdminBrowser.Unique("Br"), path = "BranchMaster";
            AdminBrowser b = new AdminBrowser();
            b.Open(path);
            b.Post(path, T + "btnAdd");
            string[] fields = { W + "txtCompanyName", strName, W + "ddlGeographicalGroup$ddl", "1" };
            b.Post(path, T + "btnSave", fields);
            Assert.Equal("PLEASE SELECT COMPANY GROUP INFO", b.Alerts);
            b.Post(path, T + "btnSave", fields.Concat(new[] { W + "ddlCompanyGroup$ddl", "1" }).ToArray());
            Assert.Contains("RECORD ADDED SUCCESSFULLY", b.Alerts);
            // The new row's BranchId gives the logo file name and the row to delete afterwards.
            string strId = Convert.ToString(AdminBrowser.Sql("SELECT BranchId FROM App_Company WHERE CompanyName = @p0 AND CompanyLevel = 3 AND GroupId = 1", strName));
            b.OpenFound(path, strName);
            // The logo upload is on the wizard's next step.
            b.Post(path, W + "StepNavigationTemplateContainerID$btnStepNext");
            byte[] png = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mNk+M9QDwADhgGAWjR9awAAAABJRU5ErkJggg==");
            // The file goes up with an empty event target, as a plain submit of the form.
            b.PostFile(path, "", AdminBrowser.C + "wzMain$fuplLogosmall", png);
            string strLogo = SiteFixture.SitePath("CompanyLogo", strId + "_Logo_Small.png");
            // The finally block removes the logo file and the branch row even when an assert
            // fails.
            try
            {
                byte[] saved = File.ReadAllBytes(strLogo);   // PNG: width and height at bytes 16 and 20 of IHDR
                // Width and height are big-endian 4-byte numbers, so {0, 0, 0, 150} twice means
                // the saved logo is 150 by 150.
                Assert.Equal(new byte[] { 0, 0, 0, 150, 0, 0, 0, 150 }, saved.Skip(16).Take(8).ToArray());
                b.Post(path, W + "btnLogoRefresh");
                Assert.Contains("CompanyLogo/" + strId + "_Logo_Small.png", b.Body);
            }
            finally { File.Delete(strLogo); AdminBrowser.Sql("DELETE FROM App_Company WHERE BranchId = @p0", strId); }
        }

        /// <summary>A new group with rights on Unit Master: its user's menu holds the Administration heading and Unit Master, with
        /// the buttons granted; an administrator's pages, opened in between, keep the full menu and rights.</summary>
        [Fact]
        public void UserGroup_AddWithRights_GivesItsUsersTheirMenu()
        {
            string strName = AdminBrowser.Unique("Grp");
            AdminBrowser b = new AdminBrowser();
            b.Open("UserGroup");
            b.Post("UserGroup", T + "btnAdd");
            b.Post("UserGroup", T + "btnSave", W + "txtGroupName", strName, W + "txtUserGroupDetails", "d");
            Assert.Contains("RECORDS ADDED / UPDATED SUCCESSFULLY", b.Alerts);
            // This finds the rights row whose cell reads AD10 and the name prefix of that row's
            // chkViewAccess box.
            Match row = Regex.Match(b.Body, ">AD10</td>.*?name=\"([^\"]*)chkViewAccess\"", RegexOptions.Singleline);
            Assert.True(row.Success);
            // Ticking view and add on that row and saving grants those rights to the new group.
            b.Post("UserGroup", T + "btnSave", row.Groups[1].Value + "chkViewAccess", "on", row.Groups[1].Value + "chkAddAccess", "on");
            Assert.Contains("RECORDS ADDED / UPDATED SUCCESSFULLY", b.Alerts);
            // The user signs in under the new group, looked up by name.
            AdminBrowser u = new AdminBrowser(null, "Passw0rd1", Convert.ToString(AdminBrowser.Sql("SELECT UserGroupId FROM App_UserGroup WHERE UserGroupName = @p0", strName)));
            Assert.Equal(new[] { "Administration", "Unit Master" }, u.Menu);
            b.Open("UnitMaster");
            // The administrator's toolbar is read before the group's user opens the page, so each
            // session keeps its own rights.
            Assert.Equal("110011", b.Toolbar);
            // The administrator's menu has one entry for each unlocked menu row.
            Assert.Equal(Convert.ToInt64(AdminBrowser.Sql("SELECT COUNT(*) FROM App_ProjectMenu WHERE MenuLock = 0")), b.Menu.Length);
            u.Open("UnitMaster");
            // Only the first position is 1, although add was also ticked.
            Assert.Equal("100000", u.Toolbar);
            // Only the group row is removed; the user created for it stays.
            AdminBrowser.Sql("DELETE FROM App_UserGroup WHERE UserGroupName = @p0", strName);
        }

        /// <summary>Print on the search step opens the PDF page, which sends the PDF on its own postback.</summary>
        [Theory]
        [InlineData("UserGroup")]
        [InlineData("UserMaster")]
        public void Print_GivesPdf(string path)
        {
            AdminBrowser b = new AdminBrowser();
            b.Open(path);
            // An empty search text fills the grid before Print is pressed.
            b.Post(path, AdminBrowser.G + "btnSearch1", AdminBrowser.G + "txtSearch", "");
            b.Post(path, T + "btnPrint");
            // Print answers with a script that opens the report page; its URL is taken from the
            // window.open call.
            string strReport = Regex.Match(b.Body, "window.open\\('([^']*)'").Groups[1].Value;
            Assert.Contains("PdfReport.aspx?", strReport);
            b.Open(strReport);
            // The PDF comes back on the report page's own postback, which the Display Report
            // button raises by its name.
            b.Post(strReport, "", "btnDisplayReport", "Display Report");
            Assert.StartsWith("application/pdf", b.ContentType);
            Assert.StartsWith("%PDF", b.Body);
        }
    }
}
