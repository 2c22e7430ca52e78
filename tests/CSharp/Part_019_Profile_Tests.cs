/*
 * Exercises the public newsletter and course pages over HTTP. Most tests register a contact with a
 * unique address, then pass the contact's id and code in the query string to the profile,
 * unsubscription, password, forward, double opt-in, login and course pages. Results are checked in
 * three places: the returned HTML, rows read back through Site.Scalar, and .eml files read from
 * the mail folder under the run directory. Register, WithTopics, Contact, Topics and Mail are the
 * shared helpers. Two tests change shared data (a long mail text, a form's field visibility) and
 * restore it in finally blocks.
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
    /// <summary>019's profile (nlpro.aspx) beyond the address: its topics (p=2), the one-click unsubscription (p=98), the
    /// profile link (p=11), the password reminder (p=9) and the forward of a newsletter (p=5, the seeded delivery 19001);
    /// the double opt-in confirmation of nldoi.aspx, the front-end logins (login.aspx, NewsletterLoginPage.aspx),
    /// the seeded course 19760 (cr.aspx, cm.aspx, cn.aspx, cs.aspx) and the advisor's nlregInternal.aspx
    /// (form 1 open to 127.0.0.1).
    /// Labels, delivery and course: db/seed.sql, block 019.</summary>
    public class Part_019_Profile_Tests
    {
        // a contact registered through form fi with the topics; returns "ci=..&co=.."
        static string Register(HttpClient client, int fi, string email, params string[] topics)
        {
            // Starts from the fields of the fetched registration page, then overwrites the name,
            // address and save button values.
            var f = Site.Fields(Site.Html(client.GetAsync("nlreg.aspx?fi=" + fi).Result));
            f["NLRegistration1$txbFirstName"] = "Pia"; f["NLRegistration1$txbSurName"] = "Tester";
            f["NLRegistration1$txbEmail"] = email; f["NLRegistration1$butSave"] = "Speichern";
            // A dictionary holds one value per key, but each chosen topic must be posted as its
            // own CatTopicID pair. So the key is removed here, and WithTopics adds one pair per
            // topic.
            f.Remove("CatTopicID");
            // Found means the registration was accepted. The contact is then looked up by its
            // unique address rather than read from the redirect.
            Assert.Equal(HttpStatusCode.Found, client.PostAsync("nlreg.aspx?fi=" + fi, new FormUrlEncodedContent(WithTopics(f, topics))).Result.StatusCode);
            // Example: contact id 42 with code abc gives ci=42&co=abc, which callers append to a
            // page URL.
            return "ci=" + Contact(email, "contact_id") + "&co=" + Contact(email, "code");
        }

        static List<KeyValuePair<string, string>> WithTopics(Dictionary<string, string> f, params string[] topics)
        {
            // Turning the dictionary into a list of pairs allows repeated keys, which a checkbox
            // group needs.
            var list = f.ToList();
            foreach (string t in topics) list.Add(new KeyValuePair<string, string>("CatTopicID", t));
            return list;
        }

        /// <summary>
        /// Convert.ToString turns a null or DBNull result into an empty string. The course address
        /// test relies on this when city is not yet set.
        /// </summary>
        static string Contact(string email, string column) { return Convert.ToString(Site.Scalar("SELECT " + column + " FROM NL_CONTACT WHERE email = @e", "@e", email)); }

        static string Topics(string email)
        {
            // The inner ORDER BY sorts the rows before group_concat joins them as topic:checked
            // pairs. Topics 1 and 2 ticked and 3 unticked read as 1:1,2:1,3:0. A contact with no
            // topic rows yields an empty string.
            return Convert.ToString(Site.Scalar("SELECT group_concat(fk_categories_topics_id || ':' || checked) FROM (SELECT t.* FROM NL_CONTACT_CATEGORIES_TOPICS t " +
                "INNER JOIN NL_CONTACT c ON c.contact_id = t.fk_contact_id WHERE c.email = @e ORDER BY t.fk_categories_topics_id)", "@e", email));
        }

        static string Mail(string to, string subject)
        {
            // CU_RUN names the run directory, with run as the fallback. Messages are read as .eml
            // files from its mail folder.
            string pickup = Path.Combine(Environment.GetEnvironmentVariable("CU_RUN") ?? "run", "mail");
            // SingleOrDefault gives null when no message matches and throws if two do, so each To
            // and Subject pair must occur once. The trailing CRLF makes the header match exactly,
            // so an address does not also match a longer one that starts with it.
            return Directory.GetFiles(pickup, "*.eml").Select(File.ReadAllText)
                .SingleOrDefault(m => m.Contains("To: " + to + "\r\n") && m.Contains("Subject: " + subject + "\r\n"));
        }

        [Fact]
        public void ProfileTopicsAreChangedAndUnchosenOnesUnsubscribed()
        {
            // A unique address per test keeps the Contact, Topics and Mail lookups to this test's
            // own contact and messages.
            string email = Site.Unique("topics") + "@example.com";
            using (var client = Site.Client())
            {
                // Registers with topics 1 and 3, then opens the topics view (p=2) of the profile
                // with the returned credentials.
                string url = "nlpro.aspx?" + Register(client, 1, email, "1", "3") + "&fi=1&p=2";
                var f = Site.Fields(Site.Html(client.GetAsync(url).Result));
                f.Remove("CatTopicID"); f["NLCategories1$SaveButton"] = "Speichern";
                // Posting topics 1 and 2 ticks topic 2 and leaves topic 3 out. The save answers
                // 200 rather than redirecting.
                Assert.Equal(HttpStatusCode.OK, client.PostAsync(url, new FormUrlEncodedContent(WithTopics(f, "1", "2"))).Result.StatusCode);
            }
            // Topic 3 keeps its row with checked 0, so leaving a topic out unsubscribes it instead
            // of deleting it.
            Assert.Equal("1:1,2:1,3:0", Topics(email));
        }

        [Fact]
        public void OneClickUnsubscribeEndsTheSubscriptionAndAWrongCodeChangesNothing()
        {
            string email = Site.Unique("oneclick") + "@example.com";
            using (var client = Site.Client())
            {
                string contact = Register(client, 1, email, "1", "2");
                // Only the code is wrong here, and the page redirects to er.aspx.
                var wrong = client.GetAsync("nlpro.aspx?ci=" + Contact(email, "contact_id") + "&co=wrong&fi=1&p=98").Result;
                Assert.Contains("er.aspx", wrong.Headers.Location.OriginalString);
                // The Location starts with a slash, so the slash is trimmed to resolve the path
                // against the client's base address.
                Assert.Contains("Der Link zu Ihrem Profil ist nicht mehr gültig.", Site.Html(client.GetAsync(wrong.Headers.Location.OriginalString.TrimStart('/')).Result));
                // The status is still 3, as it was after registration, so the refused link changed
                // nothing.
                Assert.Equal("3", Contact(email, "fk_contactstatus_id"));

                Assert.Contains("Sie sind abgemeldet.", Site.Html(client.GetAsync("nlpro.aspx?" + contact + "&fi=1&p=98").Result));
            }
            // With the right code, one request sets the status to 9, unticks every topic and mails
            // the confirmation.
            Assert.Equal("9", Contact(email, "fk_contactstatus_id"));
            Assert.Equal("1:0,2:0", Topics(email));
            Assert.NotNull(Mail(email, "Ihre Abmeldung"));
        }

        [Fact]
        public void ProfileLinkIsMailedToARegisteredAddressOnly()
        {
            string email = Site.Unique("link") + "@example.com", unknown = Site.Unique("nobody") + "@example.com";
            using (var client = Site.Client())
            {
                Register(client, 1, email, "1");
                // After sending, the form's address field is gone, which the DoesNotContain check
                // confirms.
                string sent = Site.Html(Site.PostBack(client, "nlpro.aspx?fi=1&p=11", "NLProfilLink1$txbEmail", email, "NLProfilLink1$butSave", "Senden"));
                Assert.Contains("Wir haben Ihnen den Link zu Ihrem Profil gesandt.", sent);
                Assert.DoesNotContain("NLProfilLink1$txbEmail", sent);
                // The mail body is quoted-printable. Removing soft line breaks (= followed by
                // CRLF) and turning =3D back into = restores the link before it is searched.
                Assert.Contains("nlpro.aspx?co=" + Contact(email, "code") + "&ci=" + Contact(email, "contact_id") + "&fi=1",
                    Mail(email, "Ihr Profil-Link").Replace("=\r\n", "").Replace("=3D", "="));

                string refused = Site.Html(Site.PostBack(client, "nlpro.aspx?fi=1&p=11", "NLProfilLink1$txbEmail", unknown, "NLProfilLink1$butSave", "Senden"));
                Assert.Contains("Diese E-Mail-Adresse ist nicht angemeldet.", refused);
                // The refused request shows the address field again, so the visitor can retry.
                Assert.Contains("NLProfilLink1$txbEmail", refused);
            }
            // Mail returns null, so no message went to the unknown address.
            Assert.Null(Mail(unknown, "Ihr Profil-Link"));
        }

        [Fact]
        public void PasswordReminderIsMailedAndAnEmptyAddressIsRefused()
        {
            string email = Site.Unique("pwd") + "@example.com";
            using (var client = Site.Client())
            {
                Register(client, 1, email, "1");
                string sent = Site.Html(Site.PostBack(client, "nlpro.aspx?fi=1&p=9", "NLPasswordForgotten1$txbEmail", email, "NLPasswordForgotten1$butSave", "Senden"));
                // The confirmation text and the mail file are both checked for the registered
                // address.
                Assert.Contains("Falls die Adresse angemeldet ist", sent);
                Assert.NotNull(Mail(email, "Ihr Passwort"));

                string empty = Site.Html(Site.PostBack(client, "nlpro.aspx?fi=1&p=9", "NLPasswordForgotten1$txbEmail", "", "NLPasswordForgotten1$butSave", "Senden"));
                // An empty address gets no confirmation text. There is no mail check, because an
                // empty recipient cannot be looked up.
                Assert.DoesNotContain("Falls die Adresse angemeldet ist", empty);
            }
        }

        [Fact]
        public void PasswordIsChangedWithTheRightOldPasswordOnly()
        {
            string email = Site.Unique("pwchange") + "@example.com";
            using (var client = Site.Client())
            {
                // p=8 is the password view of the profile.
                string url = "nlpro.aspx?" + Register(client, 1, email, "1") + "&fi=1&p=8";
                string page = Site.Html(client.GetAsync(url).Result);
                Assert.Contains("Bisheriges Passwort", page);
                Assert.Contains("type=\"password\" name=\"NLPassword1$txbPasswordNew\"", page);
                Assert.Contains("value=\"Speichern\"", page);
                // the profile's link with the contact's hash sets a password without the old one
                string hash = string.Concat(System.Security.Cryptography.MD5.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(
                    "CI" + Contact(email, "contact_id") + "CO" + Contact(email, "code"))).Select(b => b.ToString("x2")));
                // ch is the lowercase hex MD5 of CI plus contact id plus CO plus code, encoded as
                // UTF-8. For id 42 and code abc the hashed text is CI42COabc. With it, the page
                // saves a new password without the old one.
                Site.Html(Site.PostBack(client, url + "&ch=" + hash, "NLPassword1$txbPasswordNew", "Erstes2024",
                    "NLPassword1$txbPasswordControl", "Erstes2024", "NLPassword1$butSave", "Speichern"));
                // The password column holds the text exactly as entered.
                Assert.Equal("Erstes2024", Contact(email, "password"));

                // Without ch, the old password is required, and a wrong one leaves the stored
                // value unchanged.
                string wrong = Site.Html(Site.PostBack(client, url, "NLPassword1$txbPasswordOld", "falsch", "NLPassword1$txbPasswordNew", "Zweites2024",
                    "NLPassword1$txbPasswordControl", "Zweites2024", "NLPassword1$butSave", "Speichern"));
                Assert.Contains("Das bisherige Passwort ist falsch.", wrong);
                Assert.Equal("Erstes2024", Contact(email, "password"));
                string saved = Site.Html(Site.PostBack(client, url, "NLPassword1$txbPasswordOld", "Erstes2024", "NLPassword1$txbPasswordNew", "Zweites2024",
                    "NLPassword1$txbPasswordControl", "Zweites2024", "NLPassword1$butSave", "Speichern"));
                Assert.Contains("Ihr Passwort ist gespeichert.", saved);
            }
            Assert.Equal("Zweites2024", Contact(email, "password"));
        }

        [Fact]
        public void NewsletterIsForwardedWithALinkToItsCopy()
        {
            string email = Site.Unique("fwd") + "@example.com", friend = Site.Unique("friend") + "@example.com";
            using (var client = Site.Client())
            {
                // p=5 is the forward view, and nd names the seeded delivery.
                string contact = Register(client, 1, email, "1"), url = "nlpro.aspx?" + contact + "&fi=1&p=5&nd=19001";
                // its copy in the browser (005 Mail.MailLink), an unknown delivery sent to er.aspx
                Assert.Contains("die Neuheiten des Monats.", Site.Html(client.GetAsync("mc.aspx?nd=19001&" + contact).Result));
                // An unknown delivery id redirects to er.aspx.
                Assert.EndsWith("/er.aspx", client.GetAsync("mc.aspx?nd=99999&" + contact).Result.Headers.Location.OriginalString);
                string sent = Site.Html(Site.PostBack(client, url, "NLForward1$RecipientTextBox", friend, "NLForward1$SubjectTextBox", "Empfehlung",
                    "NLForward1$butSend", "Senden"));
                Assert.Contains("Der Newsletter ist weitergeleitet.", sent);
                // the older forward page of the same delivery (fm.aspx, NewsletterForward)
                Site.PostBack(client, "fm.aspx?nd=19001&" + contact, "NewsletterForward1$RecipientTextBox", friend,
                    "NewsletterForward1$SubjectTextBox", "Tipp", "NewsletterForward1$butSend", "Senden");
            }
            // The older forward page puts the sender's address in parentheses after the subject.
            Assert.NotNull(Mail(friend, "Tipp (" + email + ")"));
            using (var client = Site.Client())
                Assert.Equal(new Uri(Site.BaseUrl + "/mail/attachement/Newsletter_19001.html"), client.GetAsync("cp.aspx?ni=19001").Result.Headers.Location);
            string mail = Mail(friend, "Empfehlung");
            Assert.NotNull(mail);
            // Soft line breaks are removed so that the link is not split across lines.
            Assert.Contains("/mail/attachement/Newsletter_19001.html", mail.Replace("=\r\n", ""));
            // The copy on disk lies under the root site's folder in the run directory. Its text
            // contains the recommendation note.
            string copy = Path.Combine(Environment.GetEnvironmentVariable("CU_RUN") ?? "run", "sites", "root", "mail", "attachement", "Newsletter_19001.html");
            Assert.Contains("Dieser Newsletter wurde Ihnen empfohlen.", File.ReadAllText(copy));
        }

        [Fact]
        public void DoubleOptInPageConfirmsThePendingTopics()
        {
            // form 2's mail text (LONGTEXT 19067) with the newsletter link [NLDoubleOptInURL] (036 Utility) to nldoi.aspx
            string email = Site.Unique("doi2") + "@example.com", text = Convert.ToString(Site.Scalar("SELECT [value] FROM LONGTEXT WHERE obj_prop_value_id = 19067"));
            // The placeholder in form 2's mail text is swapped, so the mailed link points at
            // nldoi.aspx. The finally block puts the original text back even when an assert fails.
            Site.Scalar("UPDATE LONGTEXT SET [value] = @t WHERE obj_prop_value_id = 19067", "@t", text.Replace("[DoubleOptInURL]", "[NLDoubleOptInURL]"));
            try
            {
                using (var client = Site.Client())
                {
                    Register(client, 2, email, "2");
                    string code = Contact(email, "code"), id = Contact(email, "contact_id");
                    // Before confirmation, topic 2 is stored unticked.
                    Assert.Equal("2:0", Topics(email));
                    string link = Site.BaseUrl + "/nldoi.aspx?co=" + code + "&ci=" + id + "&fi=2";
                    // The subject is matched in its Q-encoded Windows-1252 form. The body is
                    // unfolded as in the other mail checks.
                    Assert.Contains(link, Mail(email, "=?Windows-1252?Q?Bitte=20best=E4tigen=20Sie=20Ihre=20Anmeldung?=").Replace("=\r\n", "").Replace("=3D", "="));
                    // a wrong code is refused
                    Assert.EndsWith("/er.aspx", client.GetAsync("nldoi.aspx?co=wrong&ci=" + id + "&fi=2").Result.Headers.Location.OriginalString);
                    // A wrong code leaves the pending topic unticked.
                    Assert.Equal("2:0", Topics(email));
                    string page = Site.Html(client.GetAsync(link).Result);
                    Assert.Contains("<div id=\"TextP\">Vielen Dank, Ihre Anmeldung ist bestätigt.</div>", page);
                    // the link to the profile, with its text
                    Assert.Matches("<a id=\"lnkProfile\" href=\"/nlpro.aspx\\?co=\\w+&amp;ci=\\d+&amp;fi=2\">Zu Ihrem Profil</a>", page);
                }
            }
            finally { Site.Scalar("UPDATE LONGTEXT SET [value] = @t WHERE obj_prop_value_id = 19067", "@t", text); }
            // After confirmation the status is 3 and topic 2 is ticked. These checks run after the
            // finally block, on rows that the restore does not touch.
            Assert.Equal("3", Contact(email, "fk_contactstatus_id"));
            Assert.Equal("2:1", Topics(email));
        }

        [Fact]
        public void LoginPageLandsOnTheStartPageAndAWrongPasswordStays()
        {
            using (var client = Site.Client())
            {
                string login = Site.Html(client.GetAsync("login.aspx").Result);
                // The title pattern allows whitespace around the text, so layout changes do not
                // break the match.
                Assert.Matches("<title>\\s*Anmelden\\s*</title>", login);
                Assert.Contains("type=\"password\" name=\"WebLogin1$PasswordTextBox\"", login);
                var wrong = Site.PostBack(client, "login.aspx", "WebLogin1$UserTextBox", "extranet", "WebLogin1$PasswordTextBox", "falsch",
                    "WebLogin1$LoginButton", "Login");
                Assert.Contains("Benutzername oder Passwort ist falsch.", Site.Html(wrong));
                var done = Site.PostBack(client, "login.aspx", "WebLogin1$UserTextBox", "extranet", "WebLogin1$PasswordTextBox", "Extranet2024",
                    "WebLogin1$LoginButton", "Login");
                // A successful login answers Found. The page it points to redirects again, to the
                // start template, and that second Location is only read, not followed.
                Assert.Equal(HttpStatusCode.Found, done.StatusCode);
                var start = client.GetAsync(done.Headers.Location.OriginalString.TrimStart('/')).Result;
                Assert.Contains("templates/start.aspx", start.Headers.Location.OriginalString);
            }
        }

        [Fact]
        public void CourseIsBookedItsLessonArchivedAndTheNextLessonAskedFor()
        {
            string email = Site.Unique("course") + "@example.com";
            using (var client = Site.Client())
            {
                var booked = Site.PostBack(client, "cr.aspx?p=1-0-0-19760", "CourseRegistration1$txbEmail", email,
                    "CourseRegistration1$txbSurName", "Kurs", "CourseRegistration1$txbFirstName", "Karl", "CourseRegistration1$butSave", "x");
                // p joins a view number, contact id, code and course or lesson id with dashes.
                // Before the contact exists, the middle parts are 0.
                Assert.EndsWith("cr.aspx?p=2-0-0-19760", booked.Headers.Location.OriginalString);
                string p = Contact(email, "contact_id") + "-" + Contact(email, "code") + "-19761";
                // sendImmediately is false right after booking. The final check shows that it is
                // true after the cn.aspx request.
                Assert.False(Convert.ToBoolean(Site.Scalar("SELECT sendImmediately FROM NL_COURSE_CONTACT WHERE fk_course_id = 19760 AND fk_contact_id = @c", "@c", Contact(email, "contact_id"))));

                Assert.Contains("willkommen zum Newsletter-Kurs.", Site.Html(client.GetAsync("cm.aspx?p=" + p).Result));
                Assert.Equal(HttpStatusCode.OK, client.GetAsync("cn.aspx?p=" + p).Result.StatusCode);
                // Appending x to the code makes it wrong, so cn.aspx redirects to er.aspx.
                Assert.Contains("er.aspx", client.GetAsync("cn.aspx?p=" + p.Replace("-19761", "x-19761")).Result.Headers.Location.OriginalString);
            }
            Assert.True(Convert.ToBoolean(Site.Scalar("SELECT sendImmediately FROM NL_COURSE_CONTACT WHERE fk_course_id = 19760 AND fk_contact_id = @c", "@c", Contact(email, "contact_id"))));
        }

        [Fact]
        public void CoursePagesShowTheirPartsAndSaveTheAddress()
        {
            string email = Site.Unique("kursadr") + "@example.com";
            using (var client = Site.Client())
            {
                Site.PostBack(client, "cr.aspx?p=1-0-0-19760", "CourseRegistration1$txbEmail", email, "CourseRegistration1$ddlSalutationID", "2",
                    "CourseRegistration1$txbSurName", "Kurs", "CourseRegistration1$txbFirstName", "Kira", "CourseRegistration1$butSave", "x");
                Assert.Equal("2", Contact(email, "fk_salutation_id"));
                // Callers put the view number in front: 2 gives the absence form, 4 the course
                // list and 1 the address.
                string p = "-" + Contact(email, "contact_id") + "-" + Contact(email, "code") + "-19760";
                Assert.Contains("CourseAbsence1_FromTextBox", Site.Html(client.GetAsync("cs.aspx?p=2" + p).Result));
                string list = Site.Html(client.GetAsync("cs.aspx?p=4" + p).Result);
                Assert.Contains("Diese Kurse haben Sie besucht:", list);
                Assert.Matches("<title>\\s*Newsletter-Kurs\\s*</title>", list);

                // an empty mandatory field is refused with its caption; the address is saved and shown again
                string refused = Site.Html(Site.PostBack(client, "cs.aspx?p=1" + p, "CourseAddress1$txbSurName", "", "CourseAddress1$txbCity", "Thun",
                    "CourseAddress1$butSave", "Speichern"));
                // The empty surname is listed by its caption, and the city posted with it is not
                // saved.
                Assert.Contains("<li>Nachname</li>", refused);
                Assert.Equal("", Contact(email, "city"));
                string saved = Site.Html(Site.PostBack(client, "cs.aspx?p=1" + p, "CourseAddress1$txbCity", "Thun", "CourseAddress1$ddlSalutationID", "1",
                    "CourseAddress1$butSave", "Speichern"));
                Assert.Contains("Ihre Angaben sind gespeichert.", saved);
                Assert.Equal("Thun", Contact(email, "city"));
                Assert.Equal("1", Contact(email, "fk_salutation_id"));
                // The saved city is shown again when the address view is reopened.
                Assert.Contains("value=\"Thun\"", Site.Html(client.GetAsync("cs.aspx?p=1" + p).Result));
            }
        }

        [Fact]
        public void OlderRegistrationAndAddressPagesShowTheirTopicsAndFields()
        {
            using (var client = Site.Client())
            {
                string contact = Register(client, 1, Site.Unique("old") + "@example.com", "1");
                Assert.Contains("name=\"CatTopicID\"", Site.Html(client.GetAsync("RegistrationPage.aspx?fi=1").Result));
                Assert.Contains("NewsletterAddress1$txbEmail", Site.Html(client.GetAsync("ua.aspx?" + contact).Result));
                // form 1's salutation is asked while FormFields shows it, and not once it hides it
                string[] forms = { "nlreg.aspx?fi=1", "RegistrationPage.aspx?fi=1", "ua.aspx?" + contact };
                // asks looks for the salutation drop-down's name followed by a closing quote. That
                // matches on every page, whatever the control prefix.
                Func<string, bool> asks = url => Site.Html(client.GetAsync(url).Result).Contains("$ddlSalutationID\"");
                Assert.All(forms, url => Assert.True(asks(url)));
                const string fields = "ContentUpdate/tool/address/FormFields.aspx?form=1&obj_id=";
                using (var admin = Site.Admin())
                    try
                    {
                        // With the checkbox value null, the save hides the salutation for form 1.
                        // The finally block posts on to show it again, even when an assert fails.
                        Site.PostBack(admin, fields, "FieldsList2$dgdPerson$ctl01$ckbField1", null, "FieldsList2$butSave", "x");
                        Assert.All(forms, url => Assert.False(asks(url)));
                    }
                    finally { Site.PostBack(admin, fields, "FieldsList2$dgdPerson$ctl01$ckbField1", "on", "FieldsList2$butSave", "x"); }
                // uu.aspx: its title and menu; the question comes after "Newsletter abbestellen" only, Cancel takes it back
                string uu = Site.Html(client.GetAsync("uu.aspx?" + contact).Result);
                Assert.Contains("value=\"Newsletter abbestellen\"", uu);
                Assert.Matches("<title>\\s*Abmelden\\s*</title>", uu);
                Assert.Contains(">Themen</a></li>", uu);
                Assert.DoesNotContain("NewsletterDischarge1$DischargeOKButton", uu);
                // The unsubscribe button only asks the question. The answer has the confirm
                // question in place of the unsubscribe button.
                string asked = Site.Html(client.PostAsync("uu.aspx?" + contact, new FormUrlEncodedContent(Site.Form(uu, "NewsletterDischarge1$NewsletterButton", "x"))).Result);
                Assert.Contains("Möchten Sie sich wirklich abmelden?", asked);
                Assert.DoesNotContain("value=\"Newsletter abbestellen\"", asked);
                // The NOK button takes the question back without unsubscribing and returns to the
                // first view.
                string back = Site.Html(client.PostAsync("uu.aspx?" + contact, new FormUrlEncodedContent(Site.Form(asked, "NewsletterDischarge1$DischargeNOKButton", "x"))).Result);
                Assert.DoesNotContain("NewsletterDischarge1$DischargeOKButton", back);
                Assert.Contains("value=\"Newsletter abbestellen\"", back);
            }
        }

        [Fact]
        public void NewsletterLoginRefusesAWrongPasswordAndMailsTheLoginData()
        {
            string email = Site.Unique("nllogin") + "@example.com";
            using (var client = Site.Client())
            {
                string url = "NewsletterLoginPage.aspx?" + Register(client, 1, email, "1");
                string page = Site.Html(client.GetAsync(url).Result);
                Assert.Matches("<title>\\s*Anmelden\\s*</title>", page);
                Assert.Contains("type=\"password\" name=\"NewsletterLogin1$PasswordTextBox\"", page);
                string wrong = Site.Html(Site.PostBack(client, url, "NewsletterLogin1$PasswordTextBox", "falsch", "NewsletterLogin1$LoginButton", "Anmelden"));
                Assert.Contains("Das Passwort ist falsch.", wrong);
                // A wrong password mails nothing. The login data are mailed only by the send
                // button posted next.
                Assert.Null(Mail(email, "Ihre Anmeldedaten"));
                Site.Html(Site.PostBack(client, url, "NewsletterLogin1$SendOKButton", "Anmeldedaten senden"));
            }
            Assert.NotNull(Mail(email, "Ihre Anmeldedaten"));
        }

        [Fact]
        public void CourseIsCancelledAfterItsQuestionKeepingItsSettings()
        {
            string email = Site.Unique("kursab") + "@example.com";
            // Interval, hour and status are joined with |, so one scalar compares all three.
            // Booking with interval 2 and hour 2 gives 2|2|3.
            const string settings = "SELECT lesson_interval || '|' || lesson_hour || '|' || status FROM NL_COURSE_CONTACT WHERE fk_course_id = 19760 AND fk_contact_id = @c";
            using (var client = Site.Client())
            {
                Site.PostBack(client, "cr.aspx?p=1-0-0-19760", "CourseRegistration1$txbEmail", email, "CourseRegistration1$txbSurName", "Kurs",
                    "CourseRegistration1$txbFirstName", "Kai", "CourseRegistration1$IntervalDropDown", "2", "CourseRegistration1$HourDropDown", "2",
                    "CourseRegistration1$butSave", "x");
                Assert.Equal("2|2|3", Convert.ToString(Site.Scalar(settings, "@c", Contact(email, "contact_id"))));
                string url = "cs.aspx?p=3-" + Contact(email, "contact_id") + "-" + Contact(email, "code") + "-19760";
                string page = Site.Html(client.GetAsync(url).Result);
                Assert.DoesNotContain("CourseProperties1$DischargeOKButton", page);
                // the question hides the settings (not posted with its OK), which the cancellation stores as they were
                string asked = Site.Html(client.PostAsync(url, new FormUrlEncodedContent(Site.Form(page, "CourseProperties1$DeleteButton", "x"))).Result);
                Assert.Contains("Möchten Sie den Kurs wirklich abbestellen?", asked);
                Assert.DoesNotContain("CourseProperties1$IntervalDropDown", asked);
                var done = client.PostAsync(url, new FormUrlEncodedContent(Site.Form(asked, "CourseProperties1$DischargeOKButton", "x"))).Result;
                Assert.Equal(HttpStatusCode.Found, done.StatusCode);
            }
            // Only the status changes, to 9. The interval and hour stay as booked.
            Assert.Equal("2|2|9", Convert.ToString(Site.Scalar(settings, "@c", Contact(email, "contact_id"))));
        }

        [Fact]
        public void InternalRegistrationOpensOnlyFromAnAllowedAddress()
        {
            using (var client = Site.Client())
            {
                string allowed = Site.Html(client.GetAsync("nlregInternal.aspx?fi=1").Result);
                Assert.Contains("Anmeldung durch den Kundenberater", allowed);
                Assert.Contains("NLRegistration1$txbEmail", allowed);
                Assert.Contains("NLRegistration1$txtEmailSearch", allowed);
                string open = Site.Html(client.GetAsync("nlreg.aspx?fi=1").Result);
                // The public registration page of the same form has no search field and no second
                // save button.
                Assert.DoesNotContain("NLRegistration1$txtEmailSearch", open);
                Assert.DoesNotContain("NLRegistration1$butSave2", open);
                // Form 2 is refused for the same client, so only form 1 opens from this address.
                string refused = Site.Html(client.GetAsync("nlregInternal.aspx?fi=2").Result);
                Assert.Contains("Diese Seite ist nur im internen Netz erreichbar.", refused);
                Assert.DoesNotContain("NLRegistration1$txbEmail", refused);
            }
        }
    }
}
