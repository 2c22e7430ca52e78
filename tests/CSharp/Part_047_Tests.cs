using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using Xunit;

namespace Tests
{
    /// <summary>047 Renmenex.SessionState through the front-end login of 009 (CULogin on /CULogin/_Default.aspx):
    /// the box posts LoginUsername/LoginPassword, CUSessionState logs the contact in (_udsp_HandleLogin) and is kept
    /// in the session; the next request of a logged-in session gets the forms ticket and goes on to ReturnUrl.
    /// Seeded contact (db/seed.sql, 047): extranet / extranet@example.com, password Extranet2024; form 47 locks
    /// after three failed logins.</summary>
    public class Part_047_Tests
    {
        const string LoginPage = "CULogin/_Default.aspx?ReturnUrl=%2fCULogin%2fGetFile.aspx";

        static HttpResponseMessage Post(HttpClient client, string kind, string user, string password, string formId = "0")
        {
            var form = new FormUrlEncodedContent(new Dictionary<string, string> {
                { "LoginToDo", "1" }, { "LoginKind", kind }, { "LoginCheckCategoryFormId", formId },
                { "LoginUsername", user }, { "LoginPassword", password } });
            return client.PostAsync(LoginPage, form).Result;
        }

        // a failed login through form 47, and the login page that follows it
        static string Attempt(HttpClient client, string password)
        {
            Post(client, "1", "extranet", password, "47");
            return client.GetAsync(LoginPage).Result.Content.ReadAsStringAsync().Result;
        }

        static bool HasTicket(CookieContainer cookies)
        {
            return cookies.GetCookies(new System.Uri(Site.BaseUrl + "/")).Cast<Cookie>().Any(c => c.Name.EndsWith("AUTH") && c.Value != "");
        }

        [Fact]
        public void WrongLoginIsRefusedAndRightLoginKeepsTheUserInTheSession()
        {
            var cookies = new CookieContainer();
            using (var client = Site.Client(false, cookies))
            {
                Assert.Equal(HttpStatusCode.OK, client.GetAsync(LoginPage).Result.StatusCode);

                Assert.Equal(HttpStatusCode.Found, Post(client, "1", "extranet", "wrong").StatusCode);
                var refused = client.GetAsync(LoginPage).Result;
                Assert.Equal(HttpStatusCode.OK, refused.StatusCode);
                string page = refused.Content.ReadAsStringAsync().Result;
                Assert.Contains("trLoginMessage", page);
                Assert.Contains("LoginPassword", page);
                Assert.False(HasTicket(cookies));

                Assert.Equal(HttpStatusCode.Found, Post(client, "1", "extranet", "Extranet2024").StatusCode);
                var loggedIn = client.GetAsync(LoginPage).Result;
                Assert.Equal(HttpStatusCode.Found, loggedIn.StatusCode);
                Assert.Equal("/CULogin/GetFile.aspx", loggedIn.Headers.Location.OriginalString);
                Assert.True(HasTicket(cookies));
            }

            // LoginKind other than 1: by e-mail
            cookies = new CookieContainer();
            using (var client = Site.Client(false, cookies))
            {
                Post(client, "0", "EXTRANET@example.com", "Extranet2024");
                Assert.Equal(HttpStatusCode.Found, client.GetAsync(LoginPage).Result.StatusCode);
                Assert.True(HasTicket(cookies));
            }
        }

        [Fact]
        public void LoginFormLocksAfterThreeFailedLoginsInARow()
        {
            Site.Scalar("DELETE FROM NL_CONTACT_LOGINFORM WHERE fk_form_id = 47");
            // a right login clears the count of failed ones
            using (var client = Site.Client())
            {
                Assert.Contains("trLoginMessage", Attempt(client, "wrong1"));
                Attempt(client, "wrong2");
                Post(client, "1", "extranet", "Extranet2024", "47");
                Assert.Equal(HttpStatusCode.Found, client.GetAsync(LoginPage).Result.StatusCode);
            }
            var cookies = new CookieContainer();
            using (var client = Site.Client(false, cookies))
            {
                Attempt(client, "wrong3");
                Assert.DoesNotContain("trLockLoginMessage", Attempt(client, "wrong4"));
                string page = Attempt(client, "wrong5");
                Assert.Contains("trLockLoginMessage", page);
                Assert.Contains("Ihr Zugang ist nach zu vielen Fehlversuchen gesperrt.", page);

                // locked: the right password is refused too
                Post(client, "1", "extranet", "Extranet2024", "47");
                Assert.Equal(HttpStatusCode.OK, client.GetAsync(LoginPage).Result.StatusCode);
                Assert.False(HasTicket(cookies));
            }
        }
    }
}
