/*
 * Drives the public newsletter pages (registration, double opt-in confirmation, profile,
 * unsubscription, click and open tracking, captcha) over HTTP, then checks the database and the
 * mail pickup folder. Postback does a GET and then posts that page's hidden fields plus the given
 * pairs, so ASP.NET's viewstate and event validation go along. Register and Unique build on it,
 * one fresh address per test. Some tests first add label objects or switch on an NL_FORM setting
 * and undo this in finally, so that other tests see the seeded configuration again. The captcha
 * tests fetch the image and post the form with the same client, because captcha.aspx keeps its
 * code in the session that client's cookie belongs to.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Configuration;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;

namespace Tests
{
    /// <summary>019 Renmenex.PublicForms.UI, the public forms on "/": the newsletter registration (nlreg.aspx?fi=, its
    /// NLRegistration control), the double opt-in confirmation (doi.aspx), the profile (nlpro.aspx: address p=1,
    /// unsubscription p=3). Seeded forms (db/seed.sql, 036 and 019): 1 single opt-in (first name, surname and e-mail
    /// mandatory), 2 double opt-in; both offer the topics 1 "Produkte" and 2 "Messen", form 1 also 3 "Seminare".</summary>
    public class Part_019_Tests
    {
        /// <summary>
        /// This is the prefix of the posted names of fields inside the NLRegistration1 control;
        /// element ids use "_" in its place, as in NLRegistration1_rfvCaptcha.
        /// </summary>
        const string Reg = "NLRegistration1$";

        // GET a form, then the postback its button makes: the page's hidden fields (__VIEWSTATE, __EVENTVALIDATION)
        // with the given values.
        static HttpResponseMessage Postback(HttpClient client, string url, params string[] nameValues)
        {
            var get = client.GetAsync(url).Result;
            // Requiring 200 makes a page that redirects fail here instead of being posted to.
            Assert.Equal(HttpStatusCode.OK, get.StatusCode);
            string page = get.Content.ReadAsStringAsync().Result;
            var form = new List<KeyValuePair<string, string>>();
            // Only hidden inputs are taken, with their attributes in any order. A hidden input
            // without a name is skipped, and one without a value is sent as "", because a failed
            // match gives an empty group.
            foreach (Match input in Regex.Matches(page, "<input[^>]*type=\"hidden\"[^>]*>"))
            {
                var name = Regex.Match(input.Value, "name=\"([^\"]+)\"");
                var value = Regex.Match(input.Value, "value=\"([^\"]*)\"");
                // Values are HTML-decoded because the page writes entities such as &amp; into
                // attribute values.
                if (name.Success) form.Add(new KeyValuePair<string, string>(name.Groups[1].Value, WebUtility.HtmlDecode(value.Groups[1].Value)));
            }
            // The given pairs are appended, not merged, so a name given twice is sent twice, which
            // is how CatTopicID carries several topics.
            for (int i = 0; i < nameValues.Length; i += 2) form.Add(new KeyValuePair<string, string>(nameValues[i], nameValues[i + 1]));
            return client.PostAsync(url, new FormUrlEncodedContent(form)).Result;
        }

        static object Scalar(string sql, string value) { return Site.Scalar(sql, "@value", value); }

        static string Status(string email)
        {
            // Returns "" when the address has no row, since Convert.ToString maps a null scalar to
            // "".
            return Convert.ToString(Scalar("SELECT fk_contactstatus_id FROM NL_CONTACT WHERE email = @value", email));
        }

        /// <summary>
        /// The topics are posted as repeated CatTopicID pairs. With none given, no topic is sent.
        /// </summary>
        static HttpResponseMessage Register(HttpClient client, int form, string firstName, string email, params string[] topics)
        {
            var values = new List<string> { Reg + "txbFirstName", firstName, Reg + "txbSurName", "Tester", Reg + "txbEmail", email };
            foreach (string topic in topics) { values.Add("CatTopicID"); values.Add(topic); }
            values.Add(Reg + "butSave"); values.Add("Speichern");
            return Postback(client, "nlreg.aspx?fi=" + form, values.ToArray());
        }

        static string Unique(string name)
        {
            // The name is joined by a dot to the first 8 of the 32 hex digits of a new Guid,
            // followed by the example domain.
            return name + "." + Guid.NewGuid().ToString("N").Substring(0, 8) + "@example.com";
        }

        [Fact]
        public void RegistrationSavesAnActiveContactWithTheChosenTopics()
        {
            string email = Unique("reg");
            using (var client = Site.Client())
            {
                var saved = Register(client, 1, "Hans", email, "1", "3");
                Assert.Equal(HttpStatusCode.Found, saved.StatusCode);
                // A save redirects to the form's page 2.
                Assert.EndsWith("nlreg.aspx?fi=1&p=2", saved.Headers.Location.OriginalString);
            }
            // Form 1 is single opt-in, so the contact is stored with status 3 straight away,
            // whereas the pending status seen on form 2 is 2.
            Assert.Equal("3", Status(email));
            Assert.Equal("Hans", Scalar("SELECT firstname FROM NL_CONTACT WHERE email = @value", email));
            const string topics = "SELECT COUNT(*) FROM NL_CONTACT_CATEGORIES_TOPICS t INNER JOIN NL_CONTACT c ON c.contact_id = t.fk_contact_id WHERE c.email = @value AND t.checked = 1";
            Assert.Equal(2, Convert.ToInt32(Scalar(topics, email)));
            // The second count, restricted to ids 1 and 3, proves that the two checked rows are
            // exactly the chosen topics.
            Assert.Equal(2, Convert.ToInt32(Scalar(topics + " AND t.fk_categories_topics_id IN (1, 3)", email)));
        }

        [Fact]
        public void RegistrationWithAnEmptyMandatoryFieldOrAWrongEmailIsRefused()
        {
            string email = Unique("empty");
            using (var client = Site.Client())
            {
                // The refused form comes back with 200 and its error markers; a save would have
                // redirected.
                var refused = Register(client, 1, "", email);
                Assert.Equal(HttpStatusCode.OK, refused.StatusCode);
                string page = refused.Content.ReadAsStringAsync().Result;
                Assert.Contains("ErrorLine FirstName", page);
                Assert.Contains("NLRegistration1_titleSaveUnSuccess", page);

                // A value without an "@" must be refused as an e-mail, with its own error line.
                page = Register(client, 1, "Hans", "no-email-address").Content.ReadAsStringAsync().Result;
                Assert.Contains("ErrorLine Email", page);
            }
            Assert.Null(Scalar("SELECT contact_id FROM NL_CONTACT WHERE email = @value", email));
            Assert.Null(Scalar("SELECT contact_id FROM NL_CONTACT WHERE email = @value", "no-email-address"));
        }

        [Fact]
        public void DoubleOptInContactIsPendingUntilItConfirmsItsLink()
        {
            string email = Unique("doi");
            using (var client = Site.Client())
            {
                Assert.Equal(HttpStatusCode.Found, Register(client, 2, "Dora", email, "2").StatusCode);
                Assert.Equal("2", Status(email));
                string id = Convert.ToString(Scalar("SELECT contact_id FROM NL_CONTACT WHERE email = @value", email));
                string code = Convert.ToString(Scalar("SELECT code FROM NL_CONTACT WHERE email = @value", email));

                // a link with a wrong code goes to the error page
                var wrong = client.GetAsync("doi.aspx?ci=" + id + "&co=wrong&fi=2").Result;
                Assert.Equal(HttpStatusCode.Found, wrong.StatusCode);
                Assert.Contains("er.aspx", wrong.Headers.Location.OriginalString);
                Assert.Equal("2", Status(email));

                // Opening the link alone only shows the confirmation button; the contact is
                // confirmed by the postback that follows.
                Assert.DoesNotContain("Ihre Anmeldung ist bestätigt.", client.GetAsync("doi.aspx?ci=" + id + "&co=" + code + "&fi=2").Result.Content.ReadAsStringAsync().Result);
                var confirmed = Postback(client, "doi.aspx?ci=" + id + "&co=" + code + "&fi=2", "ActivButton", "Aktivieren");
                Assert.Equal(HttpStatusCode.OK, confirmed.StatusCode);
                string done = confirmed.Content.ReadAsStringAsync().Result;
                Assert.Contains("Sie sind angemeldet.", done);
                // After confirmation the button is gone, so the page can't be confirmed again from
                // it.
                Assert.DoesNotContain("name=\"ActivButton\"", done);
            }
            Assert.Equal("3", Status(email));
        }

        [Fact]
        public void ProfileSavesTheAddressAndUnsubscribingEndsTheSubscription()
        {
            string email = Unique("profile");
            using (var client = Site.Client())
            {
                Register(client, 1, "Paula", email, "1");
                string id = Convert.ToString(Scalar("SELECT contact_id FROM NL_CONTACT WHERE email = @value", email));
                string code = Convert.ToString(Scalar("SELECT code FROM NL_CONTACT WHERE email = @value", email));
                string profile = "nlpro.aspx?ci=" + id + "&co=" + code + "&fi=1";

                // the saved message shows after a save only, not on the page nor after a refused save
                const string savedMessage = "Ihre Angaben sind gespeichert.";
                string page = client.GetAsync(profile).Result.Content.ReadAsStringAsync().Result;
                Assert.DoesNotContain(savedMessage, page);
                // the menu: its links' texts, a link that opens its page, no item whose setting (UnsubscribeCategoryVisible) is unset
                var topics = Regex.Match(page, "id=\"CategoriesLink\" title=\"Themen\" href=\"([^\"]+)\">Themen</a>");
                Assert.True(topics.Success);
                // The linked page must be the topics page, recognised by its save button.
                Assert.Contains("NLCategories1$SaveButton", client.GetAsync(WebUtility.HtmlDecode(topics.Groups[1].Value)).Result.Content.ReadAsStringAsync().Result);
                Assert.DoesNotContain("UnsubscribeCategoryLink", page);
                // An empty surname must refuse the save and show no saved message.
                var refused = Postback(client, profile, "NLAddress1$txbFirstName", "Paulina", "NLAddress1$txbSurName", "",
                    "NLAddress1$txbEmail", email, "NLAddress1$butSave", "Speichern");
                Assert.DoesNotContain(savedMessage, refused.Content.ReadAsStringAsync().Result);
                var saved = Postback(client, profile, "NLAddress1$txbFirstName", "Paulina", "NLAddress1$txbSurName", "Tester",
                    "NLAddress1$txbEmail", email, "NLAddress1$butSave", "Speichern");
                Assert.Equal(HttpStatusCode.OK, saved.StatusCode);
                Assert.Contains(savedMessage, saved.Content.ReadAsStringAsync().Result);
                Assert.Equal("Paulina", Scalar("SELECT firstname FROM NL_CONTACT WHERE email = @value", email));

                // the question comes after "Abmelden" only; its OK ends the subscription
                Assert.DoesNotContain("NLDischarge1$DischargeOKButton", client.GetAsync(profile + "&p=3").Result.Content.ReadAsStringAsync().Result);
                string asked = Postback(client, profile + "&p=3", "NLDischarge1$NewsletterButton", "Abmelden").Content.ReadAsStringAsync().Result;
                Assert.Contains("Möchten Sie sich wirklich abmelden?", asked);
                // Site.Form takes the question page's fields and adds the OK button, so this post
                // comes from the state that page left.
                var unsubscribed = client.PostAsync(profile + "&p=3", new FormUrlEncodedContent(Site.Form(asked, "NLDischarge1$DischargeOKButton", "Ja, abmelden"))).Result;
                Assert.Equal(HttpStatusCode.Found, unsubscribed.StatusCode);
                Assert.Contains("nltnk.aspx?fi=1", unsubscribed.Headers.Location.OriginalString);
                // Unsubscribing stores status 9.
                Assert.Equal("9", Status(email));

                // the profile link of an unsubscribed contact is no longer valid
                var closed = client.GetAsync(profile).Result;
                Assert.Equal(HttpStatusCode.Found, closed.StatusCode);
                Assert.Contains("er.aspx", closed.Headers.Location.OriginalString);
            }
        }
        [Fact]
        public void NewsletterLinkClickIsCountedAndRedirectsToItsTarget()
        {
            string target = "http://www.example.com/" + Guid.NewGuid().ToString("N") + "?a=1&b=2";
            using (var client = Site.Client())
            {
                // The target's '&' are turned into '|' before escaping; the page must turn them
                // back, since the redirect goes to the unaltered target.
                var click = client.GetAsync("dr.aspx?nd=5&oi=77&ci=1&tg=" + Uri.EscapeDataString(target.Replace("&", "|"))).Result;
                Assert.Equal(HttpStatusCode.Found, click.StatusCode);
                Assert.Equal(target, click.Headers.Location.OriginalString);
            }
            // The click row must carry the nd, ci and oi values of the query as delivery, contact
            // and object, with object type 12.
            Assert.Equal("5|1|77|12", Convert.ToString(Scalar("SELECT fk_newsletterdelivery_id || '|' || fk_contact_id || '|' || fk_obj_id || '|' || obj_type FROM NL_DELIVERY_CLICKACTION WHERE target = @value", target)));

            // a short link (with the CU setting ShortUrl a delivery stores each link through 005 InsertUrl and links rd.aspx?su=)
            string shortTarget = target.Replace("?a=1", "?s=1");
            // The target is stored with &amp;, yet the redirect below must deliver the plain '&'.
            // The 21 and 19001 given here come back as object and delivery id in the click row.
            string su = Renmenex.ContentUpdate.UtilCommon.InsertUrl(shortTarget.Replace("&", "&amp;"), "Link", 21, 19001);
            using (var client = Site.Client())
                Assert.Equal(shortTarget, client.GetAsync("rd.aspx?su=" + su + "&ci=2").Result.Headers.Location.OriginalString);
            Assert.Equal("19001|2|21|12", Convert.ToString(Scalar("SELECT fk_newsletterdelivery_id || '|' || fk_contact_id || '|' || fk_obj_id || '|' || obj_type FROM NL_DELIVERY_CLICKACTION WHERE target = @value", shortTarget)));
        }

        [Fact]
        public void OpeningAMailLoadsTheTrackingImageAndCountsTheOpen()
        {
            // A random delivery-contact id makes earlier runs' opens unlikely to be counted with
            // this test's.
            string deliveryContact = new Random().Next(100000, 999999).ToString();
            using (var client = Site.Client())
            {
                // FormUrl's img.aspx, and without FormUrl the web's tool/newsletter/imgcheck.aspx (the back end's), not logged in
                foreach (string url in new[] { "img.aspx", "tool/newsletter/imgcheck.aspx" })
                {
                    var image = client.GetAsync(url + "?cdid=" + deliveryContact).Result;
                    Assert.Equal(HttpStatusCode.OK, image.StatusCode);
                    Assert.Equal("image/gif", image.Content.Headers.ContentType.MediaType);
                }
            }
            // Each of the two image URLs must record one open, hence 2.
            Assert.Equal(2, Convert.ToInt32(Scalar("SELECT COUNT(*) FROM NL_DELIVERY_OPEN WHERE fk_deliverycontact_id = @value", deliveryContact)));
        }

        // the confirmation mail a registration sends (label object nl_registration_E_<form>: Sender, Subject, Text): the
        // file in the pickup folder of the site's run (the test's config names the same one), and its archived body
        static string MailTo(string email)
        {
            // The pickup folder comes from the test's own SMTP settings, relative to the test's
            // base directory.
            var smtp = (SmtpSection)ConfigurationManager.GetSection("system.net/mailSettings/smtp");
            string pickup = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, smtp.SpecifiedPickupDirectory.PickupDirectoryLocation);
            // Null when no mail went to the address; throws if more than one did, so each test
            // that uses this sends one mail per address.
            return Directory.GetFiles(pickup, "*.eml").Select(File.ReadAllText).SingleOrDefault(m => m.Contains("To: " + email + "\r\n"));
        }

        [Fact]
        public void RegistrationSendsItsConfirmationMailToTheRegisteredAddress()
        {
            string email = Unique("mail");
            using (var client = Site.Client()) Assert.Equal(HttpStatusCode.Found, Register(client, 1, "Mia", email, "1").StatusCode);
            string mail = MailTo(email);
            Assert.NotNull(mail);
            Assert.Contains("Subject: Ihre Newsletter-Anmeldung\r\n", mail);
            Assert.Contains("<newsletter@example.com>", mail);
        }

        // a CU label object under the web (fields of class 5 with their text in language 0); returns its id
        static int Label(string name, int classId, int parent, params string[] fieldValues)
        {
            // Site.NewObj creates the label object under parent, and each name/text pair becomes a
            // field of it.
            int id = Site.NewObj(name, classId, parent, 3);
            for (int i = 0; i < fieldValues.Length; i += 2) Field(id, fieldValues[i], fieldValues[i + 1]);
            return id;
        }

        // a field of a label object, its text in language 0; returns its id
        static int Field(int label, string name, string text)
        {
            int field = Site.NewObj(name, 5, label, 3);
            // The field's text is stored in two steps: a property value for language 0 marked
            // LongText, whose new id keys the LONGTEXT row that holds the text.
            int value = Site.NewId("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, 1, 0, 'LongText')", "@o", field);
            Site.Scalar("INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES (@v, @t)", "@v", value, "@t", text);
            return field;
        }

        static int MailCount(string to)
        {
            var smtp = (SmtpSection)ConfigurationManager.GetSection("system.net/mailSettings/smtp");
            string pickup = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, smtp.SpecifiedPickupDirectory.PickupDirectoryLocation);
            // Counts files rather than picking one, so a repeated notification shows up as a
            // higher count.
            return Directory.GetFiles(pickup, "*.eml").Count(f => File.ReadAllText(f).Contains("To: " + to + "\r\n"));
        }

        [Fact]
        public void PerTopicNotificationOfAKnownContactReportsItsNewTopicOnly()
        {
            // form 1's notification per topic (label nl_registration_I_1, its list category_notification): a receiver for
            // "Newsletter-Produkte" (1) and one for "Veranstaltungen-Seminare" (3)
            string products = Unique("produkte"), seminars = Unique("seminare"), email = Unique("pertopic");
            // The notification object is created first so that finally can delete it, whatever
            // fails after this point.
            int notification = Label("nl_registration_I_1", 4, 2, "active", "1", "sender", "newsletter@example.com", "alias", "Newsletter");
            try
            {
                int list = Label("category_notification", 7, notification);
                Label("produkte", 4, list, "active", "1", "dimension", "Newsletter", "category", "Produkte", "receiver", products,
                    "subject", "Neu: Produkte", "text", "[InputData]");
                Label("seminare", 4, list, "active", "1", "dimension", "Veranstaltungen", "category", "Seminare", "receiver", seminars,
                    "subject", "Neu: Seminare", "text", "[InputData]");
                using (var client = Site.Client())
                {
                    Assert.Equal(HttpStatusCode.Found, Register(client, 1, "Nora", email, "1").StatusCode);
                    // Only topic 1 was chosen, so only its receiver gets a mail.
                    Assert.Equal(1, MailCount(products));
                    Assert.Equal(0, MailCount(seminars));
                    // registered again with one more topic: only that topic is reported
                    Assert.Equal(HttpStatusCode.Found, Register(client, 1, "Nora", email, "1", "3").StatusCode);
                    Assert.Equal(1, MailCount(products));
                    Assert.Equal(1, MailCount(seminars));
                    // again with both: neither is new (all the topics she has are read, not the last one alone)
                    Assert.Equal(HttpStatusCode.Found, Register(client, 1, "Nora", email, "3", "1").StatusCode);
                }
                Assert.Equal(1, MailCount(products));
                Assert.Equal(1, MailCount(seminars));
            }
            finally { Site.Scalar("DELETE FROM OBJ WHERE obj_id = @o", "@o", notification); }
        }

        // the code that captcha.aspx drew: each character in its cell of 21 pixels from x 6 (monospace, bold, 20), read as the
        // candidate whose dark pixels, drawn the same way, differ least from the image's in that cell
        static string ReadCaptcha(byte[] png)
        {
            using (var image = new Bitmap(new MemoryStream(png)))
            using (var font = new Font(FontFamily.GenericMonospace, 20, FontStyle.Bold))
            {
                string code = "";
                // Cells start at x 6 and step by 21 for as long as a whole cell fits. In an image
                // 132 wide, for example, they start at 6, 27, 48, 69, 90 and 111, giving six
                // characters.
                for (int x0 = 6; x0 + 21 <= image.Width; x0 += 21)
                    code += "ABCDEFGHJKLMNPQRSTUVWXYZ23456789".OrderBy(c =>
                    {
                        using (var glyph = new Bitmap(image.Width, image.Height))
                        using (var g = Graphics.FromImage(glyph))
                        {
                            // Each candidate is drawn on the same background and with the same
                            // brush, font and offset (x0, y 4) that the reading assumes
                            // captcha.aspx uses.
                            g.Clear(Color.WhiteSmoke);
                            g.DrawString(c.ToString(), font, Brushes.DarkSlateGray, x0, 4);
                            int diff = 0;
                            for (int x = x0; x < x0 + 21; x++)
                                for (int y = 0; y < image.Height; y++)
                                    if ((glyph.GetPixel(x, y).GetBrightness() < 0.4f) != (image.GetPixel(x, y).GetBrightness() < 0.4f)) diff++;
                            return diff;
                        }
                    }).First();
                return code;
            }
        }

        [Fact]
        public void RegistrationWithACaptchaIsStoredWithTheCodeOfItsImageOnly()
        {
            // form 1 asks for a captcha (nl_registration_B_1, 19004: Captcha 1): its row shows captcha.aspx, which keeps the
            // code it draws in the session
            int captcha = Field(19004, "Captcha", "1");
            string email = Unique("captcha");
            try
            {
                using (var client = Site.Client())
                {
                    Func<string> image = () =>
                    {
                        // Each fetch draws a new code into the session, so the form must be posted
                        // after the latest image is read.
                        var png = client.GetAsync("captcha.aspx").Result;
                        Assert.Equal("image/png", png.Content.Headers.ContentType.MediaType);
                        return ReadCaptcha(png.Content.ReadAsByteArrayAsync().Result);
                    };
                    Func<string, HttpResponseMessage> register = code => Postback(client, "nlreg.aspx?fi=1", Reg + "txbFirstName", "Cora",
                        Reg + "txbSurName", "Tester", Reg + "txbEmail", email, "CatTopicID", "1", Reg + "txbCaptcha", code, Reg + "butSave", "Speichern");
                    Assert.Contains("<img src=\"captcha.aspx\"", Site.Html(client.GetAsync("nlreg.aspx?fi=1").Result));
                    // Appending X makes the code wrong whatever was read, so the form must be
                    // refused and no contact stored.
                    string refused = Site.Html(register(image() + "X"));
                    Assert.Contains("id=\"NLRegistration1_rfvCaptcha\" class=\"validation\" style=\"color:Red;\">", refused);
                    Assert.Null(Scalar("SELECT contact_id FROM NL_CONTACT WHERE email = @value", email));
                    Assert.Equal(HttpStatusCode.Found, register(image()).StatusCode);
                }
                Assert.Equal("Cora", Scalar("SELECT firstname FROM NL_CONTACT WHERE email = @value", email));
            }
            finally { Site.Scalar("DELETE FROM OBJ WHERE obj_id = @o", "@o", captcha); }
        }

        [Fact]
        public void ProfileLoginTakesThePasswordWithTheCodeOfItsImageOnly()
        {
            // with NL_FORM password on, form 1's profile (nlpro.aspx) asks for the login first: NLProfilLogin, whose captcha
            // row shows captcha.aspx
            string email = Unique("profillogin");
            // The setting is changed in the shared database, so finally sets it back to 0 for the
            // other tests.
            Site.Scalar("UPDATE NL_FORM SET password = 1 WHERE form_id = 1");
            try
            {
                using (var client = Site.Client())
                {
                    Assert.Equal(HttpStatusCode.Found, Register(client, 1, "Lore", email, "1").StatusCode);
                    // The contact gets a known password to log in with.
                    Scalar("UPDATE NL_CONTACT SET password = 'Profil2024' WHERE email = @value", email);
                    string url = "nlpro.aspx?fi=1&ci=" + Scalar("SELECT contact_id FROM NL_CONTACT WHERE email = @value", email) +
                        "&co=" + Scalar("SELECT code FROM NL_CONTACT WHERE email = @value", email);
                    Func<string> image = () => ReadCaptcha(client.GetAsync("captcha.aspx").Result.Content.ReadAsByteArrayAsync().Result);
                    Func<string, HttpResponseMessage> login = code => Postback(client, url, "NLProfilLogin1$txbPassword", "Profil2024",
                        "NLProfilLogin1$txbCaptcha", code, "NLProfilLogin1$butSave", "Anmelden");
                    Assert.Contains("<img src=\"captcha.aspx\"", Site.Html(client.GetAsync(url).Result));
                    string refused = Site.Html(login(image() + "X"));
                    // A wrong code is refused with the captcha message even though the password is
                    // right.
                    Assert.Contains("class=\"validation\" style=\"color:Red;\">Bitte geben Sie den Code ein.</span>", refused);
                    // A successful login redirects.
                    Assert.Equal(HttpStatusCode.Found, login(image()).StatusCode);
                }
            }
            finally { Site.Scalar("UPDATE NL_FORM SET password = 0 WHERE form_id = 1"); }
        }

        [Fact]
        public void TopicWithAConfirmationIsStoredOnlyWhenItIsConfirmed()
        {
            // form 1's topic 3 asks for a confirmation (nl_categories_B_1, 19619: CountryConfirmCatId), whose row the page's
            // script shows while the topic is ticked
            int[] fields = { Field(19619, "CountryConfirmCatId", "3"), Field(19619, "CountryConfirmErrorMessage", "Bitte bestätigen") };
            string email = Unique("confirm");
            try
            {
                using (var client = Site.Client())
                {
                    Func<string[], HttpResponseMessage> register = confirm => Postback(client, "nlreg.aspx?fi=1", new[] { Reg + "txbFirstName", "Lea",
                        Reg + "txbSurName", "Tester", Reg + "txbEmail", email, "CatTopicID", "3", Reg + "butSave", "Speichern" }.Concat(confirm).ToArray());
                    string page = Site.Html(client.GetAsync("nlreg.aspx?fi=1").Result);
                    // The confirmation row is rendered hidden, and the script shows it while topic
                    // 3 is ticked.
                    Assert.Contains("<div id=\"CountryConfirm\" style=\"display:none\">", page);
                    Assert.Contains("if ($('#cat3').is(':checked')) {", page);
                    // Topic 3 posted without the checkbox must be refused with the configured
                    // message, and no contact may be stored.
                    string refused = Site.Html(register(new string[0]));
                    Assert.Contains("class=\"ErrorLine CountryConfirm\"", refused);
                    Assert.Contains("Bitte bestätigen</span>", refused);
                    Assert.Null(Scalar("SELECT contact_id FROM NL_CONTACT WHERE email = @value", email));
                    // "on" is the value a browser posts for a ticked checkbox.
                    Assert.Equal(HttpStatusCode.Found, register(new[] { Reg + "chkCountryConfirm", "on" }).StatusCode);
                }
                Assert.Equal(1, Convert.ToInt32(Scalar("SELECT COUNT(*) FROM NL_CONTACT_CATEGORIES_TOPICS t INNER JOIN NL_CONTACT c ON c.contact_id = t.fk_contact_id " +
                    "WHERE c.email = @value AND t.fk_categories_topics_id = 3 AND t.checked = 1", email)));
            }
            finally { foreach (int field in fields) Site.Scalar("DELETE FROM OBJ WHERE obj_id = @o", "@o", field); }
        }

        [Fact]
        public void DoubleOptInMailHoldsTheConfirmationLink()
        {
            string email = Unique("doimail");
            using (var client = Site.Client()) Assert.Equal(HttpStatusCode.Found, Register(client, 2, "Dino", email, "2").StatusCode);
            string id = Convert.ToString(Scalar("SELECT contact_id FROM NL_CONTACT WHERE email = @value", email));
            string code = Convert.ToString(Scalar("SELECT code FROM NL_CONTACT WHERE email = @value", email));
            Assert.NotNull(MailTo(email));
            // The sent mail's body is also archived, per recipient, in FORM_SENT_MESSAGES.
            string body = Convert.ToString(Scalar("SELECT body FROM FORM_SENT_MESSAGES WHERE recipient = @value", email));
            // EndsWith because the link starts with the site's host; its query string must carry
            // this contact's code and id and form 2.
            Assert.EndsWith("/doi.aspx?co=" + code + "&ci=" + id + "&fi=2", body);
        }
    }
}
