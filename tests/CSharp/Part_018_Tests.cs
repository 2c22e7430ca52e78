using System;
using System.Collections.Generic;
using System.Net.Http;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>018 Vote.asmx on the public site (/WebServices/Vote.asmx), as the voting page's script calls it: JSONP
    /// by GET (LoadVotingPages, CheckVotingPagePermission, LoadExistingVotes) and the votes by POST (SaveVotes,
    /// Questions="question,answer,value|..."); only requests referred from a host in the VOTE setting AllowHost are
    /// answered. A voting page is a page with a container that holds a ContactVoting object (class 75).</summary>
    public class Part_018_Tests
    {
        const string Service = "WebServices/Vote.asmx/";

        /// <summary>A published voting page under a new parent page, its voting open until dateTo; returns
        /// (parent page, voting page, question 1, its answer, question 2).</summary>
        static int[] VotingPage(string dateTo)
        {
            int parent = NewObj("votes", 3, 3);
            int page = NewObj("vote", 3, parent, 3);
            int container = NewObj("content", 4, page);
            int voting = NewObj("voting", 75, container);
            SetProperty(voting, "DateTo", dateTo);
            int question1 = NewObj("q1", 44, container);
            int answer = NewObj("a1", 45, question1);
            int question2 = NewObj("q2", 44, container);
            return new[] { parent, page, question1, answer, question2 };
        }

        static int Contact()
        {
            return Convert.ToInt32(Scalar("INSERT INTO NL_CONTACT (firstname, surname, email, fk_language_id) VALUES ('Vera', 'Votant', @e, 0); SELECT last_insert_rowid()",
                "@e", Guid.NewGuid().ToString("N").Substring(0, 8) + "@example.com"));
        }

        static string Call(string method, int contact, int page, string referrer = "http://127.0.0.1/vote.aspx", Dictionary<string, string> post = null)
        {
            using (var client = Site.Client())
            {
                var request = new HttpRequestMessage(post == null ? HttpMethod.Get : HttpMethod.Post,
                    Service + method + (post == null ? "?contactId=" + contact + "&pageId=" + page + "&callback=vote.cb" : ""));
                if (post != null) request.Content = new FormUrlEncodedContent(post);
                request.Headers.Referrer = new Uri(referrer);
                return client.SendAsync(request).Result.Content.ReadAsStringAsync().Result;
            }
        }

        static string Save(int contact, int page, string questions, string referrer = "http://127.0.0.1/vote.aspx")
        {
            return Call("SaveVotes", 0, 0, referrer, new Dictionary<string, string> {
                { "contactId", contact.ToString() }, { "pageId", page.ToString() }, { "Questions", questions } });
        }

        [Fact]
        public void VotesSavedAreLoadedBackCountedAndReplacedByTheNextVote()
        {
            var v = VotingPage("2099-12-31");
            int contact = Contact();
            Assert.Equal("vote.cb({AlreadyVoted: 0, IsActive: '1', Editable: '1', CategoryMatch: 1, Status: 3})", Call("CheckVotingPagePermission", contact, v[1]));

            Assert.Equal("({result: true})", Save(contact, v[1], v[2] + "," + v[3] + ",|" + v[4] + ",0,Sehr gut"));
            Assert.Equal("vote.cb({ Contacts: {\"" + contact + "\" : {firstname: \"Vera\", surname: \"Votant\" }}, Questions: { \"" + v[2] + "\": [{ answerId:" + v[3] +
                ", answerValue: \"\", contactId: " + contact + " }], \"" + v[4] + "\": [{ answerId:0, answerValue: \"Sehr gut\", contactId: " + contact + " }]}})",
                Call("LoadExistingVotes", contact, v[1]));
            Assert.Equal("vote.cb([\t{ obj_id: '" + v[1] + "', count: '1', status: '3', date_to: '2099-12-31' }])", Call("LoadVotingPages", contact, v[0]));
            Assert.StartsWith("vote.cb({AlreadyVoted: 1,", Call("CheckVotingPagePermission", contact, v[1]));

            // voting again replaces the answer to that question
            Save(contact, v[1], v[4] + ",0,Gut");
            Assert.Equal(2L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM VOTE_Data_Vote WHERE fk_obj_id_page = @p", "@p", v[1])));
            Assert.Equal("Gut", Scalar("SELECT answerValue FROM VOTE_Data_Vote WHERE fk_obj_id_page = @p AND fk_obj_id_question = @q", "@p", v[1], "@q", v[4]));

            // an answer with quotes is loaded back as a script string
            Save(contact, v[1], v[4] + ",0,Sehr \"gut\"");
            Assert.Contains("answerValue: \"Sehr \\\"gut\\\"\"", Call("LoadExistingVotes", contact, v[1]));
        }

        [Fact]
        public void RequestsReferredFromAnotherHostAreNotAnswered()
        {
            var v = VotingPage("");
            int contact = Contact();
            Assert.Equal("", Save(contact, v[1], v[4] + ",0,x", "http://elsewhere.example/vote.aspx"));
            Assert.Equal("", Call("LoadExistingVotes", contact, v[1], "http://elsewhere.example/vote.aspx"));
            Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM VOTE_Data_Vote WHERE fk_obj_id_page = @p", "@p", v[1])));
        }

        [Fact]
        public void EndedVotingOnAPageOfAnotherTopicIsNeitherActiveNorEditableAndAnUnknownPageHasNoPermission()
        {
            var v = VotingPage("2020-01-31");
            int contact = Contact();
            Scalar("INSERT INTO NL_OBJ_CATEGORIES_TOPICS (fk_obj_id, fk_categories_topics_id, checked) VALUES (@o, 1, 1)", "@o", v[1]);
            Assert.Equal("vote.cb({AlreadyVoted: 0, IsActive: '0', Editable: '0', CategoryMatch: 0, Status: 3})", Call("CheckVotingPagePermission", contact, v[1]));
            // a page the contact may not see is not listed
            Assert.Equal("vote.cb([])", Call("LoadVotingPages", contact, v[0]));
            Assert.Equal("vote.cb({})", Call("CheckVotingPagePermission", contact, 987654));
        }
    }
}
