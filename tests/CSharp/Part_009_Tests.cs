/*
 * Exercises two login controls over HTTP on the seeded pages. Account registers a new username and
 * activates it through the account web service, reading the activation hash from the confirmation
 * mail stored in FORM_SENT_MESSAGES, so the account exists before any login. Call posts each
 * service method as JSON and fails the test unless it answers 200. Login posts the extranet form's
 * fields through the caller's client, which the first test uses with a wrong and then a right
 * password; the second test only reads the login box page.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;
using Xunit;

namespace Tests
{
    /// <summary>009's login controls on the seeded web's template pages: the secure-pages login LoginForm.ascx on
    /// templates/extranet.aspx (page "extranet", 4490; its accounts through 048's UserAccount.asmx), the small login
    /// box Login_Net.ascx on templates/loginbox.aspx (4491), both with the labels of LoginContainerPublic.</summary>
    public class Part_009_Tests
    {
        // a secure-pages account registered and activated through 048's service; returns its username
        static string Account(string password)
        {
            // The username is also the mail recipient that the next query searches for, so both
            // must match exactly.
            string user = Site.Unique("sec") + "@example.com";
            Call("Register", new { salutationId = 1, username = user, pwd = password, name = "Muster", vorName = "Eva", categoryTopicId = "1", formDefId = 1, dimensionId = 0 });
            // The descending email_id order puts the newest mail to this recipient first, which is
            // the confirmation just sent.
            var body = (string)Site.Scalar("SELECT body FROM FORM_SENT_MESSAGES WHERE recipient = @u ORDER BY email_id DESC", "@u", user);
            // The hash is the run of lowercase letters and digits after hash= in the mail body, so
            // Activate can only follow Register.
            Call("Activate", new { username = user, hashCode = Regex.Match(body, "hash=([a-z0-9]+)").Groups[1].Value });
            return user;
        }

        static void Call(string method, object args)
        {
            using (var client = Site.Client())
            {
                var request = new HttpRequestMessage(HttpMethod.Post, "PortalAdmin/tool/UserAccount.asmx/" + method)
                {
                    Content = new StringContent(new JavaScriptSerializer().Serialize(args), Encoding.UTF8, "application/json")
                };
                request.Headers.Referrer = new Uri("http://127.0.0.1/login.aspx");
                // Any status other than 200 fails the test here, so Account returns only after
                // both service calls were accepted.
                Assert.Equal(HttpStatusCode.OK, client.SendAsync(request).Result.StatusCode);
            }
        }

        static HttpResponseMessage Login(HttpClient client, string user, string password)
        {
            return client.PostAsync("templates/extranet.aspx?Page_id=4490", new FormUrlEncodedContent(new Dictionary<string, string> {
                { "LoginToDo", "1" }, { "LoginUsername", user }, { "LoginPassword", password } })).Result;
        }

        [Fact]
        public void ExtranetPageLogsInASecurePagesAccountAndRefusesAWrongPassword()
        {
            string user = Account("geheim123");
            using (var client = Site.Client())
            {
                Assert.Contains("Benutzername", Site.Html(client.GetAsync("templates/extranet.aspx?Page_id=4490").Result));
                string refused = Site.Html(Login(client, user, "falsch123"));
                Assert.Contains("Login nicht erfolgreich.", refused);

                var done = Login(client, user, "geheim123");
                // The right password answers 302 Found pointing back at the extranet page, while
                // the wrong one above renders the page with the failure text.
                Assert.Equal(HttpStatusCode.Found, done.StatusCode);
                Assert.Contains("templates/extranet.aspx", done.Headers.Location.OriginalString);
            }
        }

        // on a first visit: the box makes the session state that the site's login (CULogin) makes too
        [Fact]
        public void LoginBoxPageShowsThePublicLoginLabels()
        {
            using (var client = Site.Client())
            {
                string page = Site.Html(client.GetAsync("templates/loginbox.aspx?Page_id=4491").Result);
                Assert.Contains("Benutzername", page);
                Assert.Contains("name=\"LoginNet$itbLoginUserName\"", page);
                Assert.DoesNotContain("trLoginMessage", page);
            }
        }
    }
}
