/*
 * Sends mails through SendMessage with no SMTP server and checks the .eml files that land in the
 * configured pickup folder. The static constructor resolves that folder once, and MailsTo reads it
 * back by recipient. The tests cover an HTML mail to two recipients, failures that only set Error,
 * and a mail archived to the database. The last two tests read the archive back through Messages
 * and Message and search it by date.
 */
using System;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Net.Configuration;
using Renmenex.MessageHandler;
using Xunit;

namespace Tests
{
    /// <summary>041 SendMessage as its callers use it: no SmtpServer is set, so each mail lands in the pickup folder
    /// that the test's config names in system.net/mailSettings (a relative one counts from the base folder).</summary>
    public class Part_041_Tests
    {
        static readonly string Pickup;

        static Part_041_Tests()
        {
            var smtp = (SmtpSection)ConfigurationManager.GetSection("system.net/mailSettings/smtp");
            // Path.Combine returns the configured path unchanged when it is rooted; a relative one
            // such as "mail" ends up under the base directory.
            Pickup = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, smtp.SpecifiedPickupDirectory.PickupDirectoryLocation);
            // Creating the folder up front keeps Directory.GetFiles in MailsTo from throwing
            // before the first mail has been written.
            Directory.CreateDirectory(Pickup);
        }

        static string[] MailsTo(string address)
        {
            // Files from earlier runs stay in the folder, so the match is on the whole "To: "
            // header line, and each test uses its own random id in the address.
            return Directory.GetFiles(Pickup, "*.eml").Select(File.ReadAllText)
                .Where(m => m.Contains("To: " + address + "\r\n")).ToArray();
        }

        [Fact]
        public void HtmlMailGoesOncePerRecipientWithDisguisedSenderRestoredAndEntitiesDecoded()
        {
            // Eight hex characters of a new Guid keep this run's addresses apart from every mail
            // already in the folder.
            string id = Guid.NewGuid().ToString("N").Substring(0, 8);
            // as 048 EmailHelper sends the password link; the sender as a page writes it disguised (webmaster@example.com)
            var mail = new SendMessage
            {
                HTML = true,
                Sender = "L_moc__elpmaxe--retsambew",
                SenderAlias = "Web",
                Subject = "Ihr &quot;Zugang&quot; " + id,
                Body = "<p>Hello</p>\n<p>[url]</p>".Replace("[url]", "http://127.0.0.1/activate/" + id),
                Recipient = "anna" + id + "@example.com; ben" + id + "@example.com",
                Owner = "shop"
            };
            // The two addresses joined by "; " are expected in exactly one file each, not as one
            // mail to both.
            mail.Send();

            Assert.False(mail.Error, mail.ErrorMessage);
            string anna = Assert.Single(MailsTo("anna" + id + "@example.com"));
            Assert.Single(MailsTo("ben" + id + "@example.com"));
            Assert.Contains("From: \"Web\" <webmaster@example.com>\r\n", anna);
            Assert.Contains("Subject: Ihr \"Zugang\" " + id + "\r\n", anna);
            Assert.Contains("Owner: c2hvcA==\r\n", anna);
            Assert.Contains("text/html", anna);
            // The body's "\n" is written to the file as "\r\n".
            Assert.Contains("<p>Hello</p>\r\n<p>http://127.0.0.1/activate/" + id + "</p>", anna);
        }

        [Fact]
        public void NoMailWithoutRecipientAndABadSenderOnlySetsError()
        {
            string id = Guid.NewGuid().ToString("N").Substring(0, 8);
            var noRecipient = new SendMessage { Sender = "info@example.com", Recipient = "", Subject = "s", Body = "b" };
            noRecipient.Send();
            // An empty recipient leaves Error false rather than counting as a failure.
            Assert.False(noRecipient.Error);

            var badSender = new SendMessage { Sender = "no address", Recipient = "carl" + id + "@example.com", Subject = "s", Body = "b" };
            badSender.Send();
            Assert.True(badSender.Error);
            Assert.NotEqual("", badSender.ErrorMessage);
            // A sender that is no address makes Send write no file for the recipient.
            Assert.Empty(MailsTo("carl" + id + "@example.com"));
        }

        [Fact]
        public void SavedMailIsArchivedUnreadAndTheOverviewMarksItOpened()
        {
            string id = Guid.NewGuid().ToString("N").Substring(0, 8);
            var mail = new SendMessage
            {
                IsSavedToDB = true, ConnString = Site.Dsn, Text = true,
                Sender = "info@example.com", Recipient = "dora" + id + "@example.com",
                Subject = "Anmeldung " + id, Body = "Danke", Form = "NLRegistration", Owner = "shop"
            };
            mail.Send();
            Assert.False(mail.Error, mail.ErrorMessage);
            Assert.Single(MailsTo("dora" + id + "@example.com"));

            // 007 MessageOverview: search the archive, then open the mail (status 3 -> 5)
            var found = new Messages { ConnString = Site.Dsn, Recipient = "dora" + id, Status = 3 };
            // The recipient is given without its domain and still finds exactly the one archived
            // mail.
            found.Search();
            Message saved = Assert.Single(found);
            Assert.Equal("Anmeldung " + id, saved.Subject);
            // A mail sent with Text = true is archived with format id 2.
            Assert.Equal(2, saved.MailFormatID);

            var message = new Message { ConnString = Site.Dsn, ID = saved.ID };
            message.Load();
            message.Status = 5;
            message.Save();
            var opened = new Messages { ConnString = Site.Dsn, ID = saved.ID };
            opened.Search();
            Assert.Equal(5, Assert.Single(opened).Status);
            Assert.Equal("NLRegistration", opened[0].Form);
        }

        [Fact]
        public void SearchUpToTodayFindsTheMailOfToday()
        {
            string id = Guid.NewGuid().ToString("N").Substring(0, 8);
            // The row's created time is the current local time, so the search must still find it
            // when DateTo is today at midnight.
            Site.Scalar("INSERT INTO FORM_SENT_MESSAGES (recipient, status, created) VALUES (@r, 3, datetime('now', 'localtime'))", "@r", "eva" + id + "@example.com");
            var today = new Messages { ConnString = Site.Dsn, Recipient = "eva" + id, DateFrom = DateTime.Today, DateTo = DateTime.Today };
            today.Search();
            Assert.Single(today);
        }
    }
}
