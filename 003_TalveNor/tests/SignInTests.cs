/*
 * Drives sign-in the way a browser does, checking status codes, redirect targets and page markup.
 * xUnit builds a new class instance for each test, so each test's cookie container is a fresh
 * session. Send never follows redirects, which is why tests read Found and Location directly.
 * SignIn performs the button postback and then the timer-tick postback, each built from the
 * previous reply's hidden fields. Sql opens its own connection per call and returns a scalar.
 * NewUser uses it to insert a user with an encrypted login and password.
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
    /// The way in, as a user meets it: sign in (ucLogin: the button, then the timer's tick), the
    /// home page with the menu, wrong passwords and the lock-out, the forced password change, log
    /// out and the branch change. Tests that change a user's state make their own user.
    /// </summary>
    public class SignInTests : IClassFixture<SiteFixture>
    {
        private readonly SiteFixture site;
        /// <summary>
        /// All of one test's Sends share these cookies, so the sign-in session carries over to
        /// later requests.
        /// </summary>
        private readonly CookieContainer cookies = new CookieContainer();

        public SignInTests(SiteFixture site)
        {
            this.site = site;
        }

        private class Reply
        {
            public HttpStatusCode Status;
            public string Location;
            public string Body;
        }

        /// <summary>GET, or POST of the form fields, in this test's browser session; no redirect is followed.</summary>
        private Reply Send(string path, IDictionary<string, string> form = null)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(SiteFixture.BaseUrl + path);
            // Redirects are left unfollowed, so a 302 and its Location come back as they are.
            request.AllowAutoRedirect = false;
            request.CookieContainer = cookies;
            request.Timeout = 120000;
            using (HttpWebResponse response = SiteFixture.Respond(request, form))
            using (StreamReader reader = new StreamReader(response.GetResponseStream()))
                return new Reply { Status = response.StatusCode, Location = response.Headers["Location"], Body = reader.ReadToEnd() };
        }

        /// <summary>A postback of the page: its hidden fields (view state, event validation), the event target and the fields.</summary>
        private Reply PostBack(string path, Reply page, string target, params string[] fields)
        {
            return Send(path, SiteFixture.PostBackForm(page.Body, target, fields));
        }

        private Reply SignIn(string strLoginName, string strPassword)
        {
            // The first postback is built from a freshly fetched login page and presses the
            // button. The second is built from that reply, posts the timer as target, and repeats
            // the login fields.
            Reply page = PostBack("Login", Send("Login"), string.Empty,
                "ucLogin$txtLoginName", strLoginName, "ucLogin$txtPassword", strPassword, "ucLogin$btnLogin", "Log in");
            return PostBack("Login", page, "ucLogin$tmrLogin", "ucLogin$txtLoginName", strLoginName, "ucLogin$txtPassword", strPassword);
        }

        private static string LoginMessage(Reply page)
        {
            // Gives an empty string when the message label is not on the page.
            return Regex.Match(page.Body, "id=\"ucLogin_lblMessage\">([^<]*)<").Groups[1].Value;
        }

        private static object Sql(string strSql, params object[] values)
        {
            using (SqlConnection conn = new SqlConnection(ConfigurationManager.ConnectionStrings["ICDAS"].ConnectionString))
            using (SqlCommand cmd = new SqlCommand(strSql, conn))
            {
                conn.Open();
                // Values bind to @p0, @p1, ... in order. Null becomes DBNull, so a null date is
                // stored as NULL.
                for (int i = 0; i < values.Length; i++) cmd.Parameters.AddWithValue("@p" + i, values[i] ?? DBNull.Value);
                // ExecuteScalar gives the first column of the first row, or null when there are no
                // rows.
                return cmd.ExecuteScalar();
            }
        }

        /// <summary>A new active user of the administrator group in branch 1; its login name comes back.</summary>
        private static string NewUser(string strPassword, DateTime? dtLastPasswordChange, string strAccessibleCompanyId = "1")
        {
            // "u" plus 10 hex characters, fresh for each call.
            string strLoginName = "u" + Guid.NewGuid().ToString("N").Substring(0, 10);
            // A null LastPasswordChange is what makes the first sign-in redirect to ChangePassword
            // (see FirstSignIn).
            Sql("INSERT INTO App_UserMaster (CompanyId, UserGroupId, UserName, LoginName, LoginPassword, AccessibleCompanyId, LastPasswordChange) " +
                "VALUES (1, 1, @p0, @p1, @p2, @p3, @p4)", "User " + strLoginName, clsCryptography.Encrypt(strLoginName),
                clsCryptography.Encrypt(strPassword), strAccessibleCompanyId, dtLastPasswordChange);
            return strLoginName;
        }

        [Fact]
        public void SeedAdministrator_SignsIn_AndSeesTheMenuAndTheHomePage()
        {
            Reply signIn = SignIn("admin", "admin@123");
            // A successful sign-in answers with a 302 to /Main rather than a page.
            Assert.Equal(HttpStatusCode.Found, signIn.Status);
            Assert.Equal("/Main", signIn.Location);

            Reply home = Send("Main");
            Assert.Equal(HttpStatusCode.OK, home.Status);
            Assert.Contains("<li><a href='LoginChangePassword'>Change Password</a></li>", home.Body);
            Assert.Contains("id=\"ctl00_lblUserName\">Administrator<", home.Body);
            Assert.Contains("id=\"ctl00_ContentPlaceHolder1_dvGridview\"", home.Body);
            Send("LogOut");
        }

        [Fact]
        public void WrongPassword_IsRefused_AndTheRightOneThenSignsIn()
        {
            string strLoginName = NewUser("Passw0rd1", DateTime.Now);
            Reply refused = SignIn(strLoginName, "wrong1234");
            Assert.Equal(HttpStatusCode.OK, refused.Status);
            // A refused sign-in stays on the login page with status 200, and the reason is shown
            // in its label.
            Assert.Equal("INVALID LOGIN PASSWORD", LoginMessage(refused));

            Assert.Equal("/Main", SignIn(strLoginName, "Passw0rd1").Location);
        }

        [Fact]
        public void ThirdWrongPassword_LocksTheAccount()
        {
            string strLoginName = NewUser("Passw0rd1", DateTime.Now);
            // The message changes with each wrong attempt. After the third, even the right
            // password is refused.
            Assert.Equal("INVALID LOGIN PASSWORD", LoginMessage(SignIn(strLoginName, "wrong1234")));
            Assert.Equal("INVALID LOGIN PASSWORD, LAST ATTEMPT FOR ACCOUNT GETTING LOCKED", LoginMessage(SignIn(strLoginName, "wrong1234")));
            Assert.Equal("INVALID LOGIN PASSWORD, ACCOUNT LOCKED PLEASE CONTACT ADMINISTRATOR", LoginMessage(SignIn(strLoginName, "wrong1234")));
            Assert.Equal("ACCOUNT LOCKED, PLEASE CONTACT ADMINISTRATOR", LoginMessage(SignIn(strLoginName, "Passw0rd1")));
        }

        [Fact]
        public void FirstSignIn_ForcesAPasswordChange_AndTheNewPasswordSignsIn()
        {
            string strLoginName = NewUser("Passw0rd1", null);
            Reply signIn = SignIn(strLoginName, "Passw0rd1");
            Assert.Equal("/ChangePassword", signIn.Location);

            // The change form is fetched first, then posted back with the old password and the new
            // one typed twice.
            Reply changed = PostBack("ChangePassword", Send("ChangePassword"), string.Empty, "ucChangePassword$txtPassword", "Passw0rd1",
                "ucChangePassword$txtNewPassword", "Newpassw0rd", "ucChangePassword$txtConfirmPassword", "Newpassw0rd",
                "ucChangePassword$btnChangePassword", "Change Password");
            // The success reply carries a script call rather than a redirect. The function name is
            // matched exactly as the page spells it.
            Assert.Contains("RediretToHomePage();", changed.Body);
            // Logs out so the next SignIn starts from the login page again.
            Send("LogOut");

            Assert.Equal("/Main", SignIn(strLoginName, "Newpassw0rd").Location);
        }

        [Fact]
        public void LogOut_EndsTheSession()
        {
            string strLoginName = NewUser("Passw0rd1", DateTime.Now);
            Assert.Equal("/Main", SignIn(strLoginName, "Passw0rd1").Location);
            Assert.Equal(HttpStatusCode.OK, Send("Main").Status);

            // LogOut itself answers with a redirect.
            Assert.Equal(HttpStatusCode.Found, Send("LogOut").Status);
            Reply home = Send("Main");
            // With the session over, the home page redirects to /Login.
            Assert.Equal(HttpStatusCode.Found, home.Status);
            Assert.Equal("/Login", home.Location);
            // The session is over, so the user may sign in again at once.
            Assert.Equal("/Main", SignIn(strLoginName, "Passw0rd1").Location);
        }

        [Fact]
        public void ChangeBranch_MovesTheUserToAnotherBranch()
        {
            string strBranchName = "Branch " + Guid.NewGuid().ToString("N").Substring(0, 8);
            // "Branch " is 7 characters, so Substring(7) gives the 8 hex characters as the
            // branch's code.
            Sql("INSERT INTO App_Company (CompanyLevel, GroupId, CompanyCode, CompanyName) VALUES (3, 1, @p0, @p1)", strBranchName.Substring(7), strBranchName);
            string strBranchId = Sql("SELECT BranchId FROM App_Company WHERE CompanyName = @p0", strBranchName).ToString();
            // The accessible-company list "1,<new id>" grants the user both branch 1 and the new
            // branch.
            string strLoginName = NewUser("Passw0rd1", DateTime.Now, "1," + strBranchId);
            SignIn(strLoginName, "Passw0rd1");
            // The menu offers a change link for the new branch.
            Assert.Contains("href='ChangeBranch?BId=" + strBranchId + "'", Send("Main").Body);

            Reply change = Send("ChangeBranch?BId=" + strBranchId);
            Assert.Equal("/Main", change.Location);
            // After the change, the master page shows the new branch's name.
            Assert.Contains("id=\"ctl00_lblBranchName\">" + strBranchName + "<", Send("Main").Body);
        }
    }
}
