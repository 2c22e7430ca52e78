/*
 * Saves a login with the disable box ticked through the back end's SecureAreaLogin page, then
 * confirms both the stored Hide flag and a refused service login. Next it opens that login's grid
 * row for editing, clears the box and saves. It ends by confirming the flag is 0 again and the
 * same password now logs in. LogsIn posts JSON as a page script would and unwraps the nested
 * result.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>048's public login (PortalAdmin/tool/UserAccount.asmx/Login) of a login that 001's SecureAreaLogin saved
    /// with "login disabled" ticked (CONT_Data_ContactLogin.Hide): refused until the box is cleared again.</summary>
    public class Part_048_DisabledLogin_Tests
    {
        /// <summary>
        /// The page lists and edits the logins of contact 101; the test reloads it for each step.
        /// </summary>
        const string Logins = "ContentUpdate/tool/address/SecureAreaLogin.aspx?ContactID=101";

        static bool LogsIn(string user, string password)
        {
            using (var client = Client())
            {
                var request = new HttpRequestMessage(HttpMethod.Post, "PortalAdmin/tool/UserAccount.asmx/Login")
                {
                    Content = new StringContent(new JavaScriptSerializer().Serialize(new { username = user, password, formDefId = 1, languageId = 0 }),
                        Encoding.UTF8, "application/json")
                };
                // The service answers only pages from an allowed host, so the request names a
                // local login page as its referrer.
                request.Headers.Referrer = new Uri("http://127.0.0.1/login.aspx");
                var json = new JavaScriptSerializer();
                // The answer's "d" member holds the method's result as a JSON string, so it is
                // parsed twice; Html first fails the test on any status but 200.
                string d = (string)json.Deserialize<Dictionary<string, object>>(Html(client.SendAsync(request).Result))["d"];
                return (bool)json.Deserialize<Dictionary<string, object>>(d)["result"];
            }
        }

        [Fact]
        public void DisabledLoginIsRefusedUntilEnabledAgain()
        {
            string user = Unique("carla") + "@example.com";
            using (var client = Admin())
            {
                // PostBack starts from the page's own fields, so only the new login's values and
                // the pressed save button are set here.
                Html(PostBack(client, Logins, "ddlForm", "1", "txtUserName", user, "txtPassword", "Portal2024", "txtConfirmPassword", "Portal2024",
                    "ddlStatus", "1", "chkDisable", "on", "btnSave", "x"));
                Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT Hide FROM CONT_Data_ContactLogin WHERE Username = @u", "@u", user)));
                Assert.False(LogsIn(user, "Portal2024"));

                // the login's row edited and saved with the box cleared
                string page = Html(client.GetAsync(Logins).Result), id = Convert.ToString(Scalar(
                    "SELECT CONT_Data_ContactLogin_id FROM CONT_Data_ContactLogin WHERE Username = @u", "@u", user));
                var f = Fields(page);
                // Finds the grid row whose cell holds this login's id and takes the first
                // EditButton name after it; Singleline lets the match span the row's lines, and
                // posting that name imitates a click.
                f[Regex.Match(page, "<td>" + id + "</td>.*?name=\"(grdSecureLogin\\$ctl\\d+\\$EditButton)\"", RegexOptions.Singleline).Groups[1].Value] = "Bearbeiten";
                // The answer shows the row in edit mode, and its fields replace the old ones.
                f = Fields(Html(client.PostAsync(Logins, new FormUrlEncodedContent(f)).Result));
                Assert.Equal("on", f["chkDisable"]);
                // Fields keeps only checked boxes, so leaving chkDisable out posts the box
                // cleared, as a browser would.
                f.Remove("chkDisable");
                f["btnSave"] = "x";
                Html(client.PostAsync(Logins, new FormUrlEncodedContent(f)).Result);
            }
            Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT Hide FROM CONT_Data_ContactLogin WHERE Username = @u", "@u", user)));
            Assert.True(LogsIn(user, "Portal2024"));
        }
    }
}
