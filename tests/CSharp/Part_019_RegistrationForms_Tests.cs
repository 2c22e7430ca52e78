/*
 * Drives the public registration pages over HTTP against the running site, then checks what they
 * did by querying the contact tables through Site.Scalar and by reading the .eml files the site
 * writes to its mail pickup folder. Post fetches a page's fields and posts them back with one
 * CatTopicID entry per ticked topic. Register builds on Post to create a contact and returns its
 * contact_id, which, together with the code column, makes the ci/co query strings that the
 * address, profile and opt-in pages take. Each test uses a fresh address from Site.Unique, so rows
 * and mails from earlier runs don't match. Where the folder may already hold matching mails, the
 * counts are taken relative to a count made before.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using Xunit;

namespace Tests
{
    /// <summary>019's address page (ua.aspx), the post-in forms (RegistrationFormPage.aspx and its kin, posted from another
    /// site), the older registration page (RegistrationPage.aspx), the advisor's save on nlregInternal.aspx, the pending registrations (NLRegPendingSubscription.aspx), the profile link's address (label nl_common_A_1 formularurl) for an e-mail with "_"
    /// (036's LIKE [_]), the course booking's mail and texts, and login.aspx's "send login data" (036 Address.CheckUserEMail).
    /// Labels: db/seed.sql, block 019.</summary>
    public class Part_019_RegistrationForms_Tests
    {
        /// <summary>
        /// The column name is concatenated into the SQL, so only fixed column names from these
        /// tests go in. Convert.ToString turns a missing row (a null scalar) or a NULL value into
        /// "", which tests compare against to prove nothing was stored.
        /// </summary>
        static string Contact(string email, string column) { return Convert.ToString(Site.Scalar("SELECT " + column + " FROM NL_CONTACT WHERE email = @e", "@e", email)); }

        // the mails to that address in the pickup folder of the site's run, quoted-printable undone
        static IEnumerable<string> Mails(string to)
        {
            // CU_RUN names the site's run directory; without it a relative "run" folder is used,
            // resolved against the current directory.
            string pickup = Path.Combine(Environment.GetEnvironmentVariable("CU_RUN") ?? "run", "mail");
            // The To header is matched together with its CRLF, so an address that is only the
            // start of a longer one doesn't match. Joining soft line breaks and turning =3D back
            // into '=' lets assertions find whole URLs that quoted-printable had split or escaped;
            // other =XX escapes stay as they are.
            return Directory.GetFiles(pickup, "*.eml").Select(File.ReadAllText).Where(m => m.Contains("To: " + to + "\r\n"))
                .Select(m => m.Replace("=\r\n", "").Replace("=3D", "="));
        }

        /// <summary>
        /// SingleOrDefault gives null when there is no such mail and throws when two mails to the
        /// address share the subject, so a test that expects a mail to be sent again counts with
        /// Mails instead.
        /// </summary>
        static string Mail(string to, string subject) { return Mails(to).SingleOrDefault(m => m.Contains("Subject: " + subject + "\r\n")); }

        // the registration form at url, posted as a browser does with the topics ticked (fields and button as given)
        static HttpResponseMessage Post(HttpClient client, string url, string[] topics, params string[] values)
        {
            // Site.Fields yields one value per field name, so the topic checkboxes are dropped
            // here and re-added below as repeated CatTopicID pairs.
            var f = Site.Fields(Site.Html(client.GetAsync(url).Result));
            f.Remove("CatTopicID");
            // values come in name/value pairs that overwrite or add to the page's fields; an odd
            // count would index past the end.
            for (int i = 0; i < values.Length; i += 2) f[values[i]] = values[i + 1];
            var list = f.ToList();
            foreach (string t in topics) list.Add(new KeyValuePair<string, string>("CatTopicID", t));
            return client.PostAsync(url, new FormUrlEncodedContent(list)).Result;
        }

        /// <summary>
        /// A 302 Found is the sign of a successful save; the returned contact_id lets callers build
        /// the ci parameter of the contact's links.
        /// </summary>
        static string Register(HttpClient client, int fi, string email)
        {
            Assert.Equal(HttpStatusCode.Found, Post(client, "nlreg.aspx?fi=" + fi, new[] { "1" }, "NLRegistration1$txbFirstName", "Pia",
                "NLRegistration1$txbSurName", "Tester", "NLRegistration1$txbEmail", email, "NLRegistration1$butSave", "Speichern").StatusCode);
            return Contact(email, "contact_id");
        }

        /// <summary>
        /// The first postback posts the surname empty and must be refused; the second does not name
        /// the surname field, and it must be saved.
        /// </summary>
        [Fact]
        public void AddressPageSavesTheAddressAndRefusesAnEmptyMandatoryField()
        {
            string email = Site.Unique("ua") + "@example.com";
            using (var client = Site.Client())
            {
                // The address page finds the contact by its id (ci) and checks its code (co), both
                // read back from the row that Register created.
                string url = "ua.aspx?ci=" + Register(client, 1, email) + "&co=" + Contact(email, "code");
                string refused = Site.Html(Site.PostBack(client, url, "NewsletterAddress1$txbCity", "Thun", "NewsletterAddress1$txbSurName", "",
                    "NewsletterAddress1$butSave", "Speichern"));
                // The surname validator's element appears in the answer only when that validator
                // has failed.
                Assert.Contains("id=\"NewsletterAddress1_rfvSurName\"", refused);
                // "" covers both an empty and a NULL city, since Contact maps both to "".
                Assert.Equal("", Contact(email, "city"));
                Site.Html(Site.PostBack(client, url, "NewsletterAddress1$txbCity", "Thun", "NewsletterAddress1$ddlSalutationID", "1", "NewsletterAddress1$butSave", "Speichern"));
                Assert.Equal("Thun", Contact(email, "city"));
                Assert.Equal("1", Contact(email, "fk_salutation_id"));
            }
        }

        [Fact]
        public void OlderRegistrationPageStoresTheSalutationOneOrTheChosenAndRefusesAnEmptyEmail()
        {
            const string R = "NewsletterRegistration1$";
            // One address is registered without a salutation and one with salutation 2; both share
            // the unique first name used for the count below.
            string name = Site.Unique("Olga"), none = Site.Unique("old") + "@example.com", frau = Site.Unique("old") + "@example.com";
            using (var client = Site.Client())
            {
                // A null salutation stands for no choice; further down, 1 is expected as the
                // stored salutation for it.
                Func<string, string, HttpResponseMessage> register = (email, salutation) => Site.PostBack(client, "RegistrationPage.aspx?fi=1",
                    R + "txbFirstName", name, R + "txbSurName", "Alt", R + "txbEmail", email, R + "ddlSalutationID", salutation, "CatTopicID", "1", R + "butSave", "x");
                // With the e-mail empty, the page lists E-Mail among the missing fields. The count
                // goes by first name because there is no address to look the contact up by.
                Assert.Contains("<li>E-Mail</li>", Site.Html(register("", null)));
                Assert.Equal(0L, Convert.ToInt64(Site.Scalar("SELECT COUNT(*) FROM NL_CONTACT WHERE firstname = @n", "@n", name)));
                Assert.Equal(HttpStatusCode.Found, register(none, null).StatusCode);
                Assert.Equal(HttpStatusCode.Found, register(frau, "2").StatusCode);
            }
            // Each pair is an address and the salutation id it must have been stored with.
            foreach (var c in new[] { new[] { none, "1" }, new[] { frau, "2" } })
            {
                Assert.Equal(c[1], Contact(c[0], "fk_salutation_id"));
                // A group_concat of exactly "1" means topic 1 is the only checked topic row of the
                // contact.
                Assert.Equal("1", Convert.ToString(Site.Scalar("SELECT group_concat(fk_categories_topics_id) FROM NL_CONTACT_CATEGORIES_TOPICS " +
                    "WHERE fk_contact_id = @c AND checked = 1", "@c", Contact(c[0], "contact_id"))));
                Assert.NotNull(Mail(c[0], "Ihre Newsletter-Anmeldung"));
            }
        }

        [Fact]
        public void PostInFormsStoreTheContactMailItAndSendTheVisitorOn()
        {
            // Each post-in page takes plain field names rather than control names and is posted to
            // directly, without a prior GET, the way a form on another site would post it, so no
            // viewstate goes along.
            foreach (string form in new[] { "RegistrationFormPage", "NewsletterPostRedirectPage", "InfoFormPage", "nlregexternal", "NewsletterSignupPage" })
            {
                string email = Site.Unique("postin") + "@example.com";
                using (var client = Site.Client())
                {
                    var posted = client.PostAsync(form + ".aspx?fi=1", new FormUrlEncodedContent(new Dictionary<string, string> {
                        { "newsletter", "1" }, { "Email", email }, { "FirstName", "Pia" }, { "SurName", "Post" }, { "CatTopicID", "1" }, { "submit", "x" } })).Result;
                    // This page answers with a page of its own instead of a redirect.
                    if (form == "NewsletterSignupPage")
                    {
                        // its page's form posts the fields on to the redirect (user_reg_redirect URL)
                        string page = Site.Html(posted);
                        // The &amp; is how the action's query string appears in the HTML.
                        Assert.Contains("<form action=\"nlreg.aspx?fi=1&amp;p=2\" method=\"post\">", page);
                        Assert.Contains("<input type=\"hidden\" name=\"Email\" value=\"" + email + "\">", page);
                        // The submit button is the page's own input, so it must not also be
                        // forwarded as a hidden field.
                        Assert.DoesNotContain("<input type=\"hidden\" name=\"submit\"", page);
                        Assert.Contains("<input type=\"submit\" name=\"submit\" value=\"Weiter\" />", page);
                    }
                    else Assert.EndsWith("/nlreg.aspx?fi=1&p=2", posted.Headers.Location.OriginalString);
                    // Form 1 stores the same status, 3, that a registration through nlreg.aspx on
                    // form 1 stores.
                    Assert.Equal("3", Contact(email, "fk_contactstatus_id"));
                    Assert.NotNull(Mail(email, "Ihre Newsletter-Anmeldung"));
                    // its address page opens (the contact's country 0, the empty choice)
                    Assert.Contains(email, Site.Html(client.GetAsync("ua.aspx?ci=" + Contact(email, "contact_id") + "&co=" + Contact(email, "code")).Result));
                }
            }
        }

        [Fact]
        public void AdvisorSavesANewContactAndAnEmptySurnameIsRefused()
        {
            string email = Site.Unique("advisor") + "@example.com", empty = Site.Unique("noname") + "@example.com";
            using (var client = Site.Client())
            {
                // butSave2 is this page's save button. With the surname empty, no contact must be
                // created, which shows as "" for its contact_id.
                Site.Html(Post(client, "nlregInternal.aspx?fi=1", new[] { "1" }, "NLRegistration1$txbFirstName", "Udo",
                    "NLRegistration1$txbSurName", "", "NLRegistration1$txbEmail", empty, "NLRegistration1$butSave2", "Speichern"));
                Assert.Equal("", Contact(empty, "contact_id"));
                Site.Html(Post(client, "nlregInternal.aspx?fi=1", new[] { "1", "3" }, "NLRegistration1$txbFirstName", "Vera",
                    "NLRegistration1$txbSurName", "Berater", "NLRegistration1$txbEmail", email, "NLRegistration1$butSave2", "Speichern"));
            }
            Assert.Equal("3", Contact(email, "fk_contactstatus_id"));
            // The inner query sorts the topic ids, so the concatenation of topics 1 and 3 reads
            // "1,3".
            Assert.Equal("1,3", Convert.ToString(Site.Scalar("SELECT group_concat(fk_categories_topics_id) FROM (SELECT fk_categories_topics_id " +
                "FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @c AND checked = 1 ORDER BY 1)", "@c", Contact(email, "contact_id"))));
        }

        [Fact]
        public void PendingRegistrationIsListedAndItsOptInMailSentAgain()
        {
            string email = Site.Unique("pending") + "@example.com";
            using (var client = Site.Client())
            {
                // Form 2 leaves the registration pending, so the contact appears in that form's
                // list.
                string id = Register(client, 2, email);
                string page = Site.Html(client.GetAsync("NLRegPendingSubscription.aspx?fi=2").Result);
                Assert.Contains("<input type=\"checkbox\" name=\"contactId\" value=\"" + id + "\" />", page);
                string link = "/doi.aspx?co=" + Contact(email, "code") + "&ci=" + id + "&fi=2";
                // Exactly one mail holds the opt-in link: the one sent at registration.
                Assert.Single(Mails(email), m => m.Contains(link));
                Site.Html(Site.PostBack(client, "NLRegPendingSubscription.aspx?fi=2", "contactId", id, "butSend", "Aktivierungslink senden"));
                // Ticking the contact and pressing send sends the same link once more, so two
                // mails now contain it.
                Assert.Equal(2, Mails(email).Count(m => m.Contains(link)));
                // a registration confirmed since the list was opened gets no activation mail from it
                var stale = Site.Fields(page);
                stale["contactId"] = id; stale["butSend"] = "Aktivierungslink senden";
                // Substring(1) drops the leading slash, so the confirmation link resolves against
                // the client's base address.
                Site.Html(Site.PostBack(client, link.Substring(1), "ActivButton", "Aktivieren"));
                Site.Html(client.PostAsync("NLRegPendingSubscription.aspx?fi=2", new FormUrlEncodedContent(stale)).Result);
                // Any doi.aspx link is counted, so the stale post must have sent no opt-in mail at
                // all.
                Assert.Equal(2, Mails(email).Count(m => m.Contains("/doi.aspx?")));
                // a form without pending registrations says so
                Assert.Contains("Es gibt keine offenen Anmeldungen.", Site.Html(client.GetAsync("NLRegPendingSubscription.aspx?fi=1").Result));
            }
        }

        [Fact]
        public void ProfileLinkOfAnAddressWithAnUnderscoreOpensTheProfile()
        {
            // In a SQL LIKE pattern, "_" matches any single character, so an address containing it
            // could also match addresses that differ at that spot.
            string email = Site.Unique("under_") + "@example.com";
            using (var client = Site.Client())
            {
                string id = Register(client, 1, email);
                // The same address with x in place of "_" would match an unescaped LIKE. It must
                // be answered as not registered.
                string other = Site.Html(Site.PostBack(client, "nlpro.aspx?fi=1&p=11", "NLProfilLink1$txbEmail", email.Replace("_", "x"), "NLProfilLink1$butSave", "Senden"));
                Assert.Contains("Diese E-Mail-Adresse ist nicht angemeldet.", other);
                Site.Html(Site.PostBack(client, "nlpro.aspx?fi=1&p=11", "NLProfilLink1$txbEmail", email, "NLProfilLink1$butSave", "Senden"));
                // The link is absolute, with the site's base URL, as the mail carries it.
                string link = Site.BaseUrl + "/nlpro.aspx?co=" + Contact(email, "code") + "&ci=" + id + "&fi=1";
                Assert.Contains(link, Mail(email, "Ihr Profil-Link"));
                Assert.Contains(email, Site.Html(client.GetAsync(link).Result));
            }
        }

        [Fact]
        public void CourseBookingMailsFromItsSenderAndShowsItsThanks()
        {
            string email = Site.Unique("kurs") + "@example.com";
            using (var client = Site.Client())
            {
                // A booking with the surname empty must be refused by the surname validator.
                string refused = Site.Html(Site.PostBack(client, "cr.aspx?p=1-0-0-19760", "CourseRegistration1$txbEmail", email,
                    "CourseRegistration1$txbSurName", "", "CourseRegistration1$txbFirstName", "Karl", "CourseRegistration1$butSave", "Anmelden"));
                Assert.Contains("id=\"CourseRegistration1_rfvSurName\"", refused);
                var booked = Site.PostBack(client, "cr.aspx?p=1-0-0-19760", "CourseRegistration1$txbEmail", email,
                    "CourseRegistration1$txbSurName", "Kurs", "CourseRegistration1$txbFirstName", "Karl", "CourseRegistration1$butSave", "Anmelden");
                // A successful booking redirects, and the thanks text is on the page it redirects
                // to.
                Assert.Contains("Vielen Dank für Ihre Anmeldung zum Kurs.", Site.Html(client.GetAsync(booked.Headers.Location).Result));
                string mail = Mail(email, "Ihre Kursanmeldung");
                Assert.Contains("From: \"Renmenex Kurs\" <kurs@example.com>", mail);
                // The link in the mail is built from the booked contact's id and code and the
                // course id 19760.
                Assert.Contains(Site.BaseUrl + "/cs.aspx?p=3-" + Contact(email, "contact_id") + "-" + Contact(email, "code") + "-19760", mail);
                Assert.Contains("Nächste Lektion", Site.Html(client.GetAsync("cn.aspx?p=" + Contact(email, "contact_id") + "-" + Contact(email, "code") + "-19761").Result));
                // booked again: the contact keeps one booking of the course
                Site.PostBack(client, "cr.aspx?p=1-0-0-19760", "CourseRegistration1$txbEmail", email,
                    "CourseRegistration1$txbSurName", "Kurs", "CourseRegistration1$txbFirstName", "Karl", "CourseRegistration1$butSave", "Anmelden");
                // The second booking must not add a second row for the same course and contact.
                Assert.Equal(1L, Convert.ToInt64(Site.Scalar("SELECT COUNT(*) FROM NL_COURSE_CONTACT WHERE fk_course_id = 19760 AND fk_contact_id = @c", "@c", Contact(email, "contact_id"))));
            }
        }

        [Fact]
        public void LoginDataAreMailedOnlyForTheUsersOwnAddress()
        {
            // the seed's contact Anna (user anna, password Anna2024)
            Func<string, int> sentTo = to => Mails(to).Count(m => m.Contains("Subject: Ihre Anmeldedaten\r\n") && m.Contains("Ihr Passwort: Anna2024")
                && m.Contains("From: \"Renmenex Newsletter\" <newsletter@example.com>"));
            // The pickup folder keeps earlier mails, so the counts before the request are the base
            // for the checks at the end.
            int anna = sentTo("anna.muster@example.com"), ben = sentTo("ben.beispiel@example.com");
            using (var client = Site.Client())
            {
                string url = "login.aspx";
                // Posting the link button as __EVENTTARGET is the postback that opens the "send
                // login data" panel.
                var panel = client.PostAsync(url, new FormUrlEncodedContent(Site.Form(Site.Html(client.GetAsync(url).Result),
                    "__EVENTTARGET", "WebLogin1$SendLinkButton", "__EVENTARGUMENT", ""))).Result;
                string form = Site.Html(panel);
                Assert.Contains("WebLogin1$SendEMailTextBox", form);
                // A user name with an address that isn't that user's must be answered with the
                // mismatch message, and no mail may go to either address.
                string wrong = Site.Html(client.PostAsync(url, new FormUrlEncodedContent(Site.Form(form, "WebLogin1$SendUserTextBox", "anna",
                    "WebLogin1$SendEMailTextBox", "ben.beispiel@example.com", "WebLogin1$SendOKButton", "Senden"))).Result);
                Assert.Contains("Benutzername und E-Mail-Adresse passen nicht zusammen.", wrong);
                string sent = Site.Html(client.PostAsync(url, new FormUrlEncodedContent(Site.Form(form, "WebLogin1$SendUserTextBox", "anna",
                    "WebLogin1$SendEMailTextBox", "anna.muster@example.com", "WebLogin1$SendOKButton", "Senden"))).Result);
                Assert.Contains("Wir haben Ihnen Ihre Anmeldedaten gesandt.", sent);
            }
            // Exactly one more mail, to the user's own address.
            Assert.Equal(anna + 1, sentTo("anna.muster@example.com"));
            Assert.Equal(ben, sentTo("ben.beispiel@example.com"));
        }
    }
}
