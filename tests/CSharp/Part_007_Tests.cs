/*
 * An HTML mail is archived through SendMessage into FORM_SENT_MESSAGES, and then the admin's
 * WebForms overview is driven by posting its form fields back. Each step is posted from the page
 * the previous step returned: a search by subject, the grid's Edit event to open the mail, then
 * DeleteLink and DeleteButton to delete it. After opening and after deleting, the mail's status is
 * read straight from the table (5 once opened, 9 once deleted). Each subject is unique, so every
 * search matches only the test's own mail.
 */
using System;
using System.Data.SqlClient;
using System.Text.RegularExpressions;
using Renmenex.MessageHandler;
using Xunit;
using static Tests.Part_017_Tests;
using static Tests.Site;

namespace Tests
{
    /// <summary>007's overview of the mails archived by 041 (/ContentUpdate/tool/MessageHandler/UI/MessagesOver.aspx),
    /// logged in as admin, driven as the browser does; the row's onclick posts 'Edit$n' to MessageOverview1$MessageGrid.</summary>
    public class Part_007_Tests
    {
        /// <summary>
        /// Tool comes from Part_017_Tests through using static.
        /// </summary>
        const string Over = Tool + "MessageHandler/UI/MessagesOver.aspx";

        /// <summary>an HTML mail as a public form sends it, archived unread (041 SendMessage with IsSavedToDB)</summary>
        static int Archived(string subject)
        {
            // IsSavedToDB with the site's DSN writes the mail into the database that the overview
            // reads.
            var mail = new SendMessage
            {
                IsSavedToDB = true, ConnString = Site.Dsn, HTML = true, Sender = "info@example.com",
                Recipient = "eva@example.com", Subject = subject, Body = "<p>Anfrage von <b>Eva</b></p>", Form = "Kontakt"
            };
            mail.Send();
            // On failure, the assertion message shows the sender's error text.
            Assert.False(mail.Error, mail.ErrorMessage);
            // The unique subject finds exactly this mail's id.
            return Convert.ToInt32(Scalar("SELECT email_id FROM FORM_SENT_MESSAGES WHERE subject = @s", new SqlParameter("@s", subject)));
        }

        static int Status(int id)
        {
            return Convert.ToInt32(Scalar("SELECT status FROM FORM_SENT_MESSAGES WHERE email_id = @id", new SqlParameter("@id", id)));
        }

        /// <summary>the overview filtered to one subject</summary>
        static string Search(System.Net.Http.HttpClient client, string subject)
        {
            // The first GET gives the page that the search is posted back from.
            string page = Html(client.GetAsync(Over).Result);
            // Posting the search button's name and value acts like a click on it, with the subject
            // chosen in the dropdown.
            return Html(Post(client, Over, page, "MessageOverview1$SubjectDropDown", subject, "MessageOverview1$SearchButton", "Suchen"));
        }

        [Fact]
        public void MailArchivedBy041ShowsUnreadInTheOverviewAndOpens()
        {
            // Six random characters make the subject unique, so the search returns one row.
            string subject = Unique("Kontaktanfrage ", 6);
            int id = Archived(subject);
            var client = Admin();

            string page = Search(client, subject);
            Assert.Contains("<td>info@example.com</td><td>" + subject + "</td>", page);
            // "Gefunden: 1" is the grid's row count after the search.
            Assert.Contains("MessageOverview1_GridRowInfo\">Gefunden: 1</div>", page);

            // Edit$0 opens the first grid row, which after the search is this mail.
            page = Html(Post(client, Over, page, "__EVENTTARGET", "MessageOverview1$MessageGrid", "__EVENTARGUMENT", "Edit$0"));
            Assert.Contains("MessageOverview1_MailSubjectContent\">" + subject + "</span>", page);
            Assert.Contains("MessageOverview1_MailRecipientContent\">eva@example.com</span>", page);
            // The body is shown in a frame that loads html_message.aspx with the mail's id.
            Assert.Contains("src=\"html_message.aspx?mid=" + id + "\"", page);
            // Opening the mail sets its status to 5.
            Assert.Equal(5, Status(id));
            // The body comes back as HTML, tags kept.
            Assert.Contains("<p>Anfrage von <b>Eva</b></p>", Html(client.GetAsync(Tool + "MessageHandler/UI/html_message.aspx?mid=" + id).Result));
        }

        [Fact]
        public void OpenedMailIsDeletedAfterTheQuestionAndNoLongerListedUnread()
        {
            string subject = Unique("Bestellung ", 6);
            int id = Archived(subject);
            var client = Admin();

            string page = Html(Post(client, Over, Search(client, subject), "__EVENTTARGET", "MessageOverview1$MessageGrid", "__EVENTARGUMENT", "Edit$0"));
            // DeleteLink does not delete; it shows the confirm button checked next.
            page = Html(Post(client, Over, page, "__EVENTTARGET", "MessageOverview1$DeleteLink"));
            Assert.Contains("MessageOverview1_DeleteButton", page);
            // Confirming sets status 9.
            page = Html(Post(client, Over, page, "MessageOverview1$DeleteButton", "Löschen"));
            Assert.Equal(9, Status(id));

            // an unread search for that subject finds nothing now; nor does a sender nobody used
            page = Html(Post(client, Over, page, "MessageOverview1$SubjectDropDown", subject, "MessageOverview1$StatusDropDown", "3", "MessageOverview1$SearchButton", "Suchen"));
            // With the status filter at "3", the deleted mail is no longer listed.
            Assert.DoesNotContain("<td>" + subject + "</td>", page);
            Assert.Contains("MessageOverview1_GridRowInfo\">Gefunden: 0</div>", page);
            // The subject dropdown is cleared, so only the sender filter applies, with a sender no
            // mail has.
            page = Html(Post(client, Over, page, "MessageOverview1$SubjectDropDown", "", "MessageOverview1$SenderTextBox", Unique("nobody", 6), "MessageOverview1$SearchButton", "Suchen"));
            Assert.Contains("MessageOverview1_GridRowInfo\">Gefunden: 0</div>", page);
        }
    }
}
