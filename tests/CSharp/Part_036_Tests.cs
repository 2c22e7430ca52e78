using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Web;
using Renmenex.Contact;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>036 Renmenex.Contact as its callers use it (005 User.Contact, 019's public forms through Address,
    /// 001's contact editor), on the database at CU_DSN with the seed's contacts Anna (1) and Ben (2, her child).</summary>
    public class Part_036_Tests
    {
        static Part_036_Tests()
        {
            // 036's DB and 005's Utility keep the DSN of the first read; read it from the test config before a
            // test makes a page request, after which Mono reads the settings of a web.config instead
            Assert.NotEqual("; ", DB.Connection);
            Assert.NotEqual("", Renmenex.ContentUpdate.Utility.ConnString);
        }

        static void SaveNew(Contact contact)
        {
            // a new contact is saved inside a page request (AddNew looks at the session); outside one, Mono's
            // ConfigurationManager would look for a web.config
            HttpContext.Current = new HttpContext(new HttpRequest("", "http://127.0.0.1/", ""), new HttpResponse(new StringWriter()));
            try { contact.Save(); }
            finally { HttpContext.Current = null; }
        }

        [Fact]
        public void UserContactLoadsTheSeededContactAndAnUnknownIdLoadsNothing()
        {
            // 005 User.Contact: New Renmenex.Contact.Contact(contactId.ToString)
            var anna = new Contact("1");
            Assert.Equal("1", anna.ContactID);
            Assert.Equal("Anna", anna.FirstName);
            Assert.Equal("anna.muster@example.com", anna.Email);
            Assert.False(anna.TestRecipient);

            var nobody = new Contact("99999");
            Assert.Equal("", nobody.ContactID);
        }

        [Fact]
        public void ContactSearchByNameLoadsTheOneMatchOrNothing()
        {
            // 001 AddressControl: fields of the search mask set on a Contact, then Search()
            var search = new Contact { SurName = "Beisp", ContactTypeID = "1", ContactStatus = "3" };
            Assert.Equal(1, search.Search().Tables[0].Rows.Count);
            Assert.Equal("Ben", search.FirstName);

            var none = new Contact { SurName = "Niemand", ContactTypeID = "1", ContactStatus = "3" };
            Assert.Equal(0, none.Search().Tables[0].Rows.Count);
            Assert.Equal("", none.ContactID);
        }

        [Fact]
        public void RegistrationSavesANewContactWithCodeAndPublicHash()
        {
            // 019 NewsletterRegistration: GetContactID "0" -> new contact with a password from Address, Save
            string email = "reg" + Guid.NewGuid().ToString("N").Substring(0, 8) + "@example.com";
            var address = new Address();
            Assert.Equal("0", address.GetContactID(email));
            Assert.True(address.CheckISNewUser(email));

            var contact = new Contact { FirstName = "Carla", SurName = "Neu", Email = email, LanguageID = "0", ContactStatus = "3", ContactTypeID = "1" };
            contact.Password = address.getPassword();
            SaveNew(contact);

            string id = address.GetContactID(email);
            Assert.NotEqual("0", id);
            Assert.Equal(id, contact.ContactID);
            Assert.False(address.CheckISNewUser(email));
            var loaded = new Contact(id);
            Assert.Equal("Neu", loaded.SurName);
            Assert.NotEqual("", loaded.Code);

            // the public hash made on save finds the contact again (Contact.SearchByHashValue, ::1 counts as 127.0.0.1)
            string hash = Convert.ToString(Scalar("SELECT Hash FROM CONT_Data_ContactPublicAccessHash WHERE fk_CONT_Data_Contact_id = @id", new SqlParameter("@id", int.Parse(id))));
            var byHash = new Contact();
            byHash.SearchByHashValue(hash, "::1");
            Assert.Equal(id, byHash.ContactID);
        }

        [Fact]
        public void CategoryOptInIsNeededOnlyForTopicsNotYetSubscribed()
        {
            // 019 InfoFormPage / NewsletterRegistration: CheckUserCategoriesOptIn, then subscribe the topics
            string email = "ben.beispiel@example.com";
            var address = new Address();
            Assert.False(address.CheckUserCategoriesOptIn(email, "2"));
            Assert.True(address.CheckUserCategoriesOptIn(email, "2,1"));
            Assert.True(address.CheckUserCategoriesOptIn("nobody@example.com", "2"));

            int ben = int.Parse(address.GetContactID(email));
            Utility.SaveContactCategoryTopics(ben, new List<int> { 1 }, true, 1, 0);
            Assert.False(address.CheckUserCategoriesOptIn(email, "2,1"));
            Utility.SaveContactCategoryTopics(ben, new List<int> { 1 }, false, 1, 0);
            Assert.DoesNotContain(1, Utility.GetCategoriesTopicsIdByContact(ben.ToString()));
        }

        [Fact]
        public void DoubleOptInSubscriptionWaitsForConfirmationOnlyForTheRulesTopics()
        {
            // 019 PublicCategories.saveCategories in double opt-in mode: the topics are saved unconfirmed, then the
            // form's notification rule records the subscriptions that wait for the confirmation
            var contact = new Contact { FirstName = "Eva", SurName = "Doi", Email = "doi" + Guid.NewGuid().ToString("N").Substring(0, 8) + "@example.com", LanguageID = "0", ContactStatus = "2", ContactTypeID = "1" };
            SaveNew(contact);
            int id = int.Parse(contact.ContactID);
            var topics = new List<int> { 1, 3 };
            Utility.SaveContactCategoryTopics(id, topics, false, 2, 0);

            Assert.True(SubscriptionNotification.InsertContactCategorySubscriptionNotification(2, id, topics, true, 1, 1, new List<int>()));
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM CONT_Data_ContactCatSubscriptionNotification WHERE fk_contact_id = @id AND Confirmed = 0", new SqlParameter("@id", id))));
            Assert.Equal(3L, Convert.ToInt64(Scalar("SELECT fk_categories_topics_id FROM CONT_Data_ContactCatSubscriptionNotification WHERE fk_contact_id = @id", new SqlParameter("@id", id))));
            Assert.Empty(Utility.GetCategoriesTopicsIdByContact(id.ToString()));

            // a form without a notification rule records nothing
            Assert.False(SubscriptionNotification.InsertContactCategorySubscriptionNotification(1, id, topics, false, 1, 1, new List<int>()));
        }

        [Fact]
        public void AContactAddedOutsideARequestIsSaved()
        {
            // a background job saves a new contact with no page request (HttpContext.Current null)
            string email = "job" + Guid.NewGuid().ToString("N").Substring(0, 8) + "@example.com";
            var contact = new Contact { FirstName = "Jana", SurName = "Job", Email = email, LanguageID = "0", ContactStatus = "3", ContactTypeID = "1" };
            contact.Save();
            Assert.Equal(contact.ContactID, new Address().GetContactID(email));
        }

        [Fact]
        public void AnUnconfirmedSubscriptionIsAnUncheckedTopicOfTheContact()
        {
            // Contact.Topics after a double opt-in registration saved the topic unconfirmed
            var contact = new Contact { FirstName = "Tina", SurName = "Topic", Email = "top" + Guid.NewGuid().ToString("N").Substring(0, 8) + "@example.com", LanguageID = "0", ContactStatus = "2", ContactTypeID = "1" };
            SaveNew(contact);
            int id = int.Parse(contact.ContactID);
            Utility.SaveContactCategoryTopics(id, new List<int> { 1 }, false, 2, 0);
            var topics = new Topics(id);
            Assert.NotEmpty(topics);
            Assert.DoesNotContain(topics, t => t.Checked);
            Utility.SaveContactCategoryTopics(id, new List<int> { 1 }, true, 2, 0);
            Assert.All(new Topics(id), t => Assert.True(t.Checked));
        }

        [Fact]
        public void AChangedPartnerFlagIsListedAmongTheChangesToApprove()
        {
            // 001 PendingContactChanges: the contact beside an entry of its history, the rows that differ
            var contact = new Contact { FirstName = "Paul", SurName = "Partner", Email = "par" + Guid.NewGuid().ToString("N").Substring(0, 8) + "@example.com", LanguageID = "0", ContactStatus = "3", ContactTypeID = "1" };
            SaveNew(contact);
            var edited = new Contact(contact.ContactID);
            edited.Partner = true;
            edited.Save();
            int id = int.Parse(contact.ContactID);
            int entry = Convert.ToInt32(Scalar("SELECT MAX(_CUB_log_NL_CONTACT_id) FROM _CUB_log_NL_CONTACT WHERE fk_contact_id = @id", new SqlParameter("@id", id)));
            var change = new PendingContactChange();
            change.LoadPendingContactChange(id, entry);
            Assert.Contains(change.GetDifferentListValues(), v => v.valueInformation.LabelIdentifier == "Partner");
            Assert.DoesNotContain(change.GetDifferentListValues(), v => v.valueInformation.LabelIdentifier == "TestRecipient");
        }

        [Fact]
        public void AnOfferWithoutADateIsSaved()
        {
            // 001 OffertInfo: an empty date field leaves OfferDate unset
            string notice = "Angebot " + Guid.NewGuid().ToString("N").Substring(0, 8);
            new Offer { ContactID = 2, OfferTypeID = 1, OfferStatusID = 1, ProjectTypeID = 1, ResponsibleID = 1, Notice = notice }.Save();
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM CR_OFFER WHERE notice = @n AND offerdate IS NULL", new SqlParameter("@n", notice))));
        }

        [Fact]
        public void WebLoginFindsTheContactOnlyWithItsPassword()
        {
            // 019 WebLogin: Address.CheckUserEMail(user, password) gives the contact id or "0"
            var address = new Address();
            Assert.Equal("1", address.CheckUserEMail("anna", "Anna2024"));
            Assert.Equal("1", address.CheckUserEMail("anna.muster@example.com", "Anna2024"));
            Assert.Equal("0", address.CheckUserEMail("anna", "wrong"));
        }

        [Fact]
        public void EditingAContactKeepsTheOldVersionInTheHistory()
        {
            // 001 contact editor: load, change, Save (Update with a history entry of the version before)
            string email = "edit" + Guid.NewGuid().ToString("N").Substring(0, 8) + "@example.com";
            var contact = new Contact { FirstName = "Dora", SurName = "Alt", Email = email, City = "Basel", LanguageID = "0", ContactStatus = "3", ContactTypeID = "1" };
            SaveNew(contact);

            var edited = new Contact(contact.ContactID);
            edited.City = "Zürich";
            edited.Save();

            Assert.Equal("Zürich", new Contact(contact.ContactID).City);
            Assert.Equal("Basel", Convert.ToString(Scalar("SELECT city FROM _CUB_log_NL_CONTACT WHERE fk_contact_id = @id ORDER BY version DESC",
                new SqlParameter("@id", int.Parse(contact.ContactID)))));
        }

        [Fact]
        public void ActivitiesOfAContactListTheSavedOnesAndNotTheDeleted()
        {
            // 001 activity tab: Activity.Save from the form, Activities.Load for the list, Delete (status 0)
            string notice = "Anruf " + Guid.NewGuid().ToString("N").Substring(0, 8);
            new Activity { ContactID = 2, ActivityTypeID = 1, ActivityStatusID = 1, ProjectTypeID = 1, ResponsibleID = 1, OwnerID = 1, ActivityDate = DateTime.Today, Notice = notice }.Save();

            var list = new Activities { ContactID = 2, LanguageID = 3 };
            list.Load();
            var saved = Assert.Single(list, a => a.Notice == notice);
            Assert.Equal("Phone call", saved.ActivityType);
            Assert.Equal("open", saved.ActivityStatus);

            saved.Delete();
            list = new Activities { ContactID = 2, LanguageID = 3 };
            list.Load();
            Assert.DoesNotContain(list, a => a.Notice == notice);
        }

        [Fact]
        public void CourseRegistrationSubscribesTheContactOnceAndCountsIt()
        {
            // 013's course settings of a lesson letter object, then 019 CourseRegistration and the course overview
            int courseId = 100000 + new Random().Next(100000);
            new Course { CourseID = courseId, IntervalCourse = 2, IntervalVisible = true, HourCourse = 1, HourVisible = true, Status = 3 }.saveCourse();

            var course = new Course { CourseID = courseId };
            course.searchCourse();
            Assert.Equal(2, course.IntervalCourse);
            Assert.Equal("0", course.checkCourseContact(courseId, 2));
            course.ContactID = 2; course.IntervalContact = 2; course.HourContact = 1; course.LastSend = DateTime.Now;
            course.saveCourseContact();
            Assert.NotEqual("0", course.checkCourseContact(courseId, 2));
            Assert.Equal("0", course.checkCourse(courseId + 1));

            var lesson = new Lesson { LessonID = courseId };
            lesson.LessonResults();
            Assert.Equal("1", lesson.LessonActiv);
        }

        [Fact]
        public void MailTextsGreetTheContactBySalutationOrWithTheLanguagesDefault()
        {
            // 005 ArchiveNewsletterPdf and 019's mails: Utility.ReplaceContact(contactId, text, url, formId)
            const string text = "[Particulars], [FirstName] [LastName] <[Email]>";
            Assert.Equal("Sehr geehrte Frau Muster, Anna Muster <anna.muster@example.com>", Utility.ReplaceContact(1, text, "", ""));

            var contact = new Contact { FirstName = "Finn", SurName = "Ohne", Email = "finn@example.com", LanguageID = "3", ContactStatus = "3", ContactTypeID = "1" };
            SaveNew(contact);
            Assert.Equal("Dear Sir or Madam, Finn Ohne <finn@example.com>", Utility.ReplaceContact(int.Parse(contact.ContactID), text, "", ""));
        }

        [Fact]
        public void ContactCategoriesListTheTopicsWithTheContactsSubscriptionsChecked()
        {
            // 001 ContactCategories: Categories.Load for a contact and language, a block per category
            var categories = new Categories { LanguageID = "3", ContactID = "1" };
            categories.Load();
            Assert.Equal(2, categories.CategoryList.Tables[0].Rows.Count);
            var checkedTopics = categories.TopicList.Tables[0].Select("checked = 1");
            Assert.Equal(2, checkedTopics.Length);
            Assert.Contains(checkedTopics, r => r["Topic"].ToString() == "Seminars");

            // 019's topic boxes of a form page (the start page offers all three, "Produkte" preselected for a new contact)
            var ben = new CategoriesTopics(3, 3, 0, 0, 2, false);
            Assert.Equal(new[] { "Products", "Fairs", "Seminars" }, ben.Select(t => t.Topic).ToArray());
            Assert.Equal(new[] { "Fairs" }, ben.Where(t => t.TopicChecked).Select(t => t.Topic).ToArray());
            Assert.Equal(new[] { "Produkte" }, new CategoriesTopics(0, 3, 0, 0, 0, false).Where(t => t.TopicChecked).Select(t => t.Topic).ToArray());

            // 019 InfoFormPage ParentRelation, read back by the contact editor
            new Address().saveParentRelation("1", "2");
            Assert.Equal("(1) ", new Contact().getParentRelation("2"));
        }
    }
}
