/*
 * Checks the running site through the shared SiteFixture and the data layer against the site's
 * database: the root redirect, the page shown for an unknown path, and one stored procedure call.
 */
using System.Data;
using System.IO;
using System.Net;
using Xunit;

namespace TalveNor.Tests
{
    public class SiteTests : IClassFixture<SiteFixture>
    {
        private readonly SiteFixture site;

        public SiteTests(SiteFixture site)
        {
            this.site = site;
        }

        [Fact]
        public void RootPage_RedirectsToLogin()
        {
            // An empty path asks for the site root. The test needs the 302 response itself, not
            // the login page, so that its Location header can be read.
            using (HttpWebResponse response = site.Get(""))
            {
                Assert.Equal(HttpStatusCode.Found, response.StatusCode);
                Assert.EndsWith("/Login", response.Headers["Location"]);
            }
        }

        [Fact]
        public void AMissingPage_ShowsPageNotFound()
        {
            // ResponseUri is asserted below, so what decides the test is the path the request ends
            // on, not the one it asked for.
            using (HttpWebResponse response = SiteFixture.Respond((HttpWebRequest)WebRequest.Create(SiteFixture.BaseUrl + "NoSuchPage")))
            using (StreamReader reader = new StreamReader(response.GetResponseStream()))
            {
                Assert.Equal("/PageNotFound", response.ResponseUri.AbsolutePath);
                Assert.Contains("<h1>PAGE NOT FOUND</h1>", reader.ReadToEnd());
            }
        }

        [Fact]
        public void DataLayer_ReturnsAStoredProcedureResult()
        {
            GeneralFunction objGeneralFunction = new GeneralFunction();
            // Company 1 is expected as the first row of the first table. The test fails on an
            // empty result because Rows[0] throws.
            DataSet ds = new CALVIVIO_DataLayer().GetDataSet("App_Company_ListData", new[] {
                objGeneralFunction.GetSqlParameter("@CompanyId", 1, SqlDbType.BigInt, 0, ParameterDirection.Input),
                objGeneralFunction.GetSqlParameter("@CompanyLevel", 0, SqlDbType.TinyInt, 0, ParameterDirection.Input) }, "");
            Assert.Equal("ICDAS", ds.Tables[0].Rows[0]["CompanyName"]);
        }
    }
}
