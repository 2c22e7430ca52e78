/*
 * Drives the secure pages login service through Call, which posts JSON with a referrer and unwraps
 * the result. The helpers chain into the flows under test: NewUser, Register, then MailedHash
 * reads the last mail to the user from FORM_SENT_MESSAGES so its link hash can activate the login
 * or reset its password. The facts cover registration, password rules, lockout after failed
 * logins, resetting or directly changing a password, and the referrer host check. Each fact makes
 * its own random user, so the facts share no accounts.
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
    /// <summary>048's secure pages login service (/PortalAdmin/tool/UserAccount.asmx), called as a page's script calls
    /// a [ScriptService]: JSON in, {"d": "&lt;json&gt;"} out, from a page of a host in SecurePagesLogin_AllowHost.
    /// Seed (db/seed.sql, 048): form 1's password rule (8 to 19 characters, a digit and a lower-case letter, not one
    /// of the last 3, 3 failed logins lock) and the mail texts of securemail_common.</summary>
    public class Part_048_Tests
    {
        /// <summary>
        /// Method names are appended to this path, which is relative to the client's base address.
        /// </summary>
        const string Service = "PortalAdmin/tool/UserAccount.asmx/";

        /// <summary>
        /// Returns the parsed result, or null when the service answers an empty "d" or "null".
        /// </summary>
        static Dictionary<string, object> Call(string method, object args, string referrer = "http://127.0.0.1/login.aspx")
        {
            using (var client = Site.Client())
            {
                var request = new HttpRequestMessage(HttpMethod.Post, Service + method)
                {
                    Content = new StringContent(new JavaScriptSerializer().Serialize(args), Encoding.UTF8, "application/json")
                };
                request.Headers.Referrer = new Uri(referrer);
                var answer = client.SendAsync(request).Result;
                string text = answer.Content.ReadAsStringAsync().Result;
                // Anything but 200 fails here with the response body as the message, so a null
                // result never means an HTTP error.
                Assert.True(answer.StatusCode == HttpStatusCode.OK, text);
                var json = new JavaScriptSerializer();
                string d = (string)json.Deserialize<Dictionary<string, object>>(text)["d"];
                // A refused referrer or an unknown form comes back as null rather than a
                // dictionary; the host and rule facts assert on this.
                return d == "" || d == "null" ? null : json.Deserialize<Dictionary<string, object>>(d);
            }
        }

        static object Scalar(string sql, string user) { return Site.Scalar(sql, "@u", user); }

        // the hash of the link in the last mail to the user
        static string MailedHash(string user)
        {
            // The newest mail comes first, so ExecuteScalar gives the body of the last mail sent.
            var body = (string)Scalar("SELECT body FROM FORM_SENT_MESSAGES WHERE recipient = @u ORDER BY email_id DESC", user);
            // With no mail, or no hash in it, this gives "" rather than throwing.
            return Regex.Match(body ?? "", "hash=([a-z0-9]+)").Groups[1].Value;
        }

        /// <summary>
        /// Eight hex characters of a new Guid keep every run's usernames apart.
        /// </summary>
        static string NewUser() { return "u" + Guid.NewGuid().ToString("N").Substring(0, 8) + "@example.com"; }

        static Dictionary<string, object> Register(string user, string pwd)
        {
            // categoryTopicId "1,2" subscribes the new contact to two topics; the count check in
            // the first fact relies on this.
            return Call("Register", new { salutationId = 1, username = user, pwd, name = "Muster", vorName = "Anna", categoryTopicId = "1,2", formDefId = 1, dimensionId = 0 });
        }

        static Dictionary<string, object> Login(string user, string password)
        {
            return Call("Login", new { username = user, password, formDefId = 1, languageId = 3 });
        }

        static string ActiveUser(string pwd)
        {
            string user = NewUser();
            Register(user, pwd);
            // Registration mails a hash that Activate needs before any login can succeed.
            Assert.Equal(true, Call("Activate", new { username = user, hashCode = MailedHash(user) })["result"]);
            return user;
        }

        [Fact]
        public void RegisterMailsTheActivationLinkAndOnlyItsHashActivatesTheLogin()
        {
            string user = NewUser();
            Assert.Equal(false, Call("CheckUserExists", new { username = user, formDefId = 1 })["result"]);
            var registered = Register(user, "geheim123");
            // Register reports 1 or 0 as a number, while Login and Activate report true or false.
            Assert.Equal(1, registered["result"]);
            Assert.True((int)registered["loginContactId"] > 0);
            Assert.Equal(true, Call("CheckUserExists", new { username = user, formDefId = 1 })["result"]);
            // Both topics named at registration are stored as checked rows for the new contact.
            Assert.Equal(2L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM NL_CONTACT_CATEGORIES_TOPICS t JOIN NL_CONTACT c ON c.contact_id = t.fk_contact_id WHERE c.email = @u AND t.checked = 1", user)));
            string hash = MailedHash(user);
            Assert.NotEqual("", hash);

            // Before activation even the right password is refused.
            Assert.Equal(false, Login(user, "geheim123")["result"]);
            Assert.Equal(false, Call("Activate", new { username = user, hashCode = "wrong" })["result"]);
            var activated = Call("Activate", new { username = user, hashCode = hash });
            Assert.Equal(true, activated["result"]);
            // Activation also names the page to go to, here the site root.
            Assert.Equal("/", activated["url"]);

            var login = Login(user, "geheim123");
            Assert.Equal(true, login["result"]);
            Assert.Equal(user, login["email"]);
            Assert.True((int)login["loginContactId"] > 0);
            Assert.Equal(false, Login(user, "falsch123")["result"]);

            // the new contact has a code as 036 makes it: its profile link opens, one with another code does not
            string contact = Scalar("SELECT contact_id FROM NL_CONTACT WHERE email = @u", user).ToString(), code = (string)Scalar("SELECT code FROM NL_CONTACT WHERE email = @u", user);
            // The contact's code is 10 to 13 lower-case letters or digits.
            Assert.Matches("^[a-z0-9]{10,13}$", code);
            using (var client = Site.Client())
            {
                Assert.Contains("value=\"" + user + "\"", Site.Html(client.GetAsync("nlpro.aspx?fi=2&ci=" + contact + "&co=" + code).Result));
                // The client does not follow redirects, so the Location header shows where a wrong
                // code is sent.
                Assert.Contains("er.aspx?msg=hash", client.GetAsync("nlpro.aspx?fi=2&ci=" + contact + "&co=x" + code).Result.Headers.Location.ToString());
            }
        }

        [Fact]
        public void RegisterRefusesAPasswordAgainstTheRuleAndATakenUsername()
        {
            string user = NewUser();
            var refused = Register(user, "kurz1");
            // "kurz1" has 5 characters, under the rule's minimum of 8, so nothing is stored.
            Assert.Equal(0, refused["result"]);
            Assert.Equal(false, Call("CheckUserExists", new { username = user, formDefId = 1 })["result"]);
            // "nurbuchstaben" is long enough but has no digit.
            Assert.Equal(0, Register(user, "nurbuchstaben")["result"]);

            Assert.Equal(1, Register(user, "geheim123")["result"]);
            // Once the username is taken, a second registration is refused even with a password
            // that meets the rule.
            Assert.Equal(0, Register(user, "anders456")["result"]);
        }

        [Fact]
        public void FailedLoginsLockTheAccount()
        {
            string user = ActiveUser("geheim123");
            // The first three wrong passwords are each refused without reporting a lock.
            for (int i = 0; i < 3; i++) Assert.Equal(false, Login(user, "falsch123")["accountLocked"]);
            // The fourth try, with the right password, is refused because the three failures
            // locked the account.
            var locked = Login(user, "geheim123");
            Assert.Equal(false, locked["result"]);
            Assert.Equal(true, locked["accountLocked"]);
            Assert.Equal("Your account is locked.", locked["message"]);
            // A locked account cannot ask for a reset mail either.
            Assert.Equal(false, Call("RequestPassword", new { username = user, formDefId = 1, languageId = 3 })["result"]);
        }

        [Fact]
        public void RequestPasswordMailsAResetLinkWhoseHashSavesANewPassword()
        {
            string user = ActiveUser("geheim123");
            // A username that was never registered gets no reset mail.
            Assert.Equal(false, Call("RequestPassword", new { username = NewUser(), formDefId = 1, languageId = 3 })["result"]);
            var asked = Call("RequestPassword", new { username = user, formDefId = 1, languageId = 3 });
            Assert.Equal(true, asked["result"]);
            Assert.Equal("", asked["message"]);
            string hash = MailedHash(user);
            // The mail links back to login.aspx with the username and the same hash.
            Assert.Contains("/login.aspx?username=" + user + "&hash=" + hash, (string)Scalar("SELECT body FROM FORM_SENT_MESSAGES WHERE recipient = @u ORDER BY email_id DESC", user));
            Assert.Equal(true, Call("ValidateRequest", new { username = user, hashCode = hash })["result"]);
            Assert.Equal(false, Call("ValidateRequest", new { username = user, hashCode = "wrong" })["result"]);

            // one of the last passwords, or a wrong hash, saves nothing
            Assert.Equal(false, Call("SavePassword", new { username = user, password = "geheim123", hashCode = hash, formDefId = 1, dimensionId = 0 })["result"]);
            Assert.Equal(false, Call("SavePassword", new { username = user, password = "neu45678", hashCode = "wrong", formDefId = 1, dimensionId = 0 })["result"]);
            Assert.Equal(true, Call("SavePassword", new { username = user, password = "neu45678", hashCode = hash, formDefId = 1, dimensionId = 0 })["result"]);
            // After a password is saved the hash is spent, so it no longer validates.
            Assert.Equal(false, Call("ValidateRequest", new { username = user, hashCode = hash })["result"]);

            Assert.Equal(false, Login(user, "geheim123")["result"]);
            Assert.Equal(true, Login(user, "neu45678")["result"]);
        }

        [Fact]
        public void SavePasswordDirectNeedsTheOldPassword()
        {
            string user = ActiveUser("geheim123");
            int contactId = Convert.ToInt32(Scalar("SELECT contact_id FROM NL_CONTACT WHERE email = @u", user));
            string code = (string)Scalar("SELECT code FROM NL_CONTACT WHERE email = @u", user);
            var args = new { contactId, formDefId = 1, password = "direkt999", contactCode = code, passwordOld = "falsch123" };
            // A wrong old password changes nothing, even with the right contact code.
            Assert.Equal(false, Call("SavePasswordDirect", args)["result"]);
            Assert.Equal(true, Call("SavePasswordDirect", new { contactId, formDefId = 1, password = "direkt999", contactCode = code, passwordOld = "geheim123" })["result"]);
            Assert.Equal(true, Login(user, "direkt999")["result"]);
        }

        [Fact]
        public void OnlyPagesOfAnAllowedHostAreAnsweredButThePasswordRuleIsPublic()
        {
            string user = ActiveUser("geheim123");
            // The referrer's host is not allowed, so even a valid login gets a null answer.
            Assert.Null(Call("Login", new { username = user, password = "geheim123", formDefId = 1, languageId = 3 }, "http://elsewhere.example/"));
            var rule = Call("GetPasswordRule", new { formDefId = 1, languageId = 3 }, "http://elsewhere.example/");
            // The password rule is answered to any host; Length is the rule's minimum of 8.
            Assert.Equal(8, rule["Length"]);
            Assert.Equal("The password needs 8 to 19 characters, a digit and a lower-case letter.", rule["Message"]);
            // Form 99 has no rule, so the answer is null even from an allowed host.
            Assert.Null(Call("GetPasswordRule", new { formDefId = 99, languageId = 3 }));
        }
    }
}
