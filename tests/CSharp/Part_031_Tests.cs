/*
 * Exercises the survey application's Web API, MVC pages and reports over HTTP, checking status
 * codes, headers, HTML and database rows. Most calls go through the shared logged-in client
 * Browser, so they all run as one user. Send builds each request under the Survey prefix with an
 * optional JSON body. Json asserts success and parses the body, and List and NewId build on Json
 * to read arrays and the ids of created rows. Several tests add pages, answers and published
 * versions to survey 1 and leave them in place, so counts are taken relative to the state before
 * each change.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Web.Script.Serialization;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>031 Renmenex.SurveyManagement.UI (with its data layer 022) over HTTP at /Survey: the survey editor's Web API
    /// (surveys, pages, questions, answers, settings), the survey results list, the MVC pages and the error log of
    /// its exception filter, on the database at CU_DSN (the seed's survey 1 "Kundenzufriedenheit").</summary>
    public class Part_031_Tests
    {
        /// <summary>/Survey runs as the user logged in at /ContentUpdate (the applications share the login cookie).</summary>
        static readonly HttpClient Browser = Site.Admin();

        /// <summary>
        /// The path is relative, so Browser's base address supplies the host. A null json sends no
        /// body, which is how the GET and DELETE calls go.
        /// </summary>
        static HttpResponseMessage Send(HttpMethod method, string path, string json = null)
        {
            var request = new HttpRequestMessage(method, "Survey/" + path);
            if (json != null) request.Content = new StringContent(json, Encoding.UTF8, "application/json");
            return Browser.SendAsync(request).Result;
        }

        /// <summary>
        /// The body is read before the status check, so a failure message shows both the status
        /// number and the server's text.
        /// </summary>
        static object Json(HttpResponseMessage response)
        {
            string body = response.Content.ReadAsStringAsync().Result;
            Assert.True(response.IsSuccessStatusCode, (int)response.StatusCode + " " + body);
            // DeserializeObject yields dictionaries for JSON objects and object arrays for JSON
            // arrays, which the casts throughout the tests rely on.
            return new JavaScriptSerializer().DeserializeObject(body);
        }

        /// <summary>
        /// Expects a JSON array whose elements are all objects; Cast throws on any element that is
        /// not a dictionary.
        /// </summary>
        static List<Dictionary<string, object>> List(string path)
            => ((IEnumerable)Json(Send(HttpMethod.Get, path))).Cast<Dictionary<string, object>>().ToList();

        /// <summary>
        /// Requires 201 Created, then reads the new key under Id, or else under id; if neither is
        /// present, the lookup throws.
        /// </summary>
        static int NewId(HttpResponseMessage response)
        {
            Assert.Equal(HttpStatusCode.Created, response.StatusCode);
            var created = (Dictionary<string, object>)Json(response);
            return Convert.ToInt32(created.ContainsKey("Id") ? created["Id"] : created["id"]);
        }

        [Fact]
        public void Surveys_AreCreatedRenamedAndDeleted_PerLanguage()
        {
            int id = NewId(Send(HttpMethod.Post, "api/Surveys/InsertSurvey?languageId=0", "{\"SurveyName\":\"Umfrage031\",\"TemplatePath\":\"Survey.cshtml\"}"));
            // The survey must record the admin's contact id as its creator, which ties the API
            // call to the shared login.
            Assert.Equal(Scalar("SELECT contact_id FROM CU_CONTACT WHERE username = 'admin'"),
                Scalar("SELECT UserID_Created FROM SURVEY_Base_Survey WHERE SURVEY_Base_Survey_id = @id", "@id", id));
            Assert.Contains(List("api/Surveys/LoadSurvey?languageId=0"), s => Convert.ToInt32(s["Id"]) == id && (string)s["SurveyName"] == "Umfrage031");

            // Renaming with languageId 3 answers 204 and changes only the English name; the next
            // two lines check that language 0 keeps the original name.
            Assert.Equal(HttpStatusCode.NoContent, Send(HttpMethod.Post, "api/Surveys/UpdateSurvey?id=" + id + "&languageId=3", "{\"SurveyName\":\"Survey031\"}").StatusCode);
            Assert.Equal("Survey031", List("api/Surveys/LoadSurvey?languageId=3").Single(s => Convert.ToInt32(s["Id"]) == id)["SurveyName"]);
            Assert.Equal("Umfrage031", List("api/Surveys/LoadSurvey?languageId=0").Single(s => Convert.ToInt32(s["Id"]) == id)["SurveyName"]);

            Assert.True(Send(HttpMethod.Delete, "api/Surveys/DeleteSurvey?id=" + id).IsSuccessStatusCode);
            Assert.DoesNotContain(List("api/Surveys/LoadSurvey?languageId=0"), s => Convert.ToInt32(s["Id"]) == id);
        }

        [Fact]
        public void Editor_BuildsAPageWithAQuestionAndAssignsAnswers()
        {
            // Counted before the insert, because the new page must take position count+1; with two
            // pages, for example, it lands at 3.
            int pages = List("api/SurveyStructures/GetBySurveyId?surveyId=1&languageId=0").Count;
            int structureId = NewId(Send(HttpMethod.Post, "api/SurveyStructures/InsertSurveyStructure?languageId=0", "{\"StructureName\":\"Seite 2\",\"surveyId\":1,\"ImageFolderPath\":\"s1\"}"));
            var structure = List("api/SurveyStructures/GetBySurveyId?surveyId=1&languageId=0").Single(s => Convert.ToInt32(s["Id"]) == structureId);
            // Only the folder name s1 is sent, but the stored path comes back rooted under
            // ~/SurveyImages.
            Assert.Equal("~/SurveyImages/s1", structure["ImageFolderPath"]);
            Assert.Equal(pages + 1, Convert.ToInt32(structure["Position"]));

            int questionId = NewId(Send(HttpMethod.Post, "api/Questions/InsertQuestion?languageId=0", "{\"structureId\":" + structureId + ",\"QuestionName\":\"Wie oft?\",\"QuestionTypeId\":1}"));
            Assert.Equal("Wie oft?", List("api/Questions/GetByStructureId?structureId=" + structureId + "&languageId=0").Single()["QuestionName"]);

            string name = "Oft" + Guid.NewGuid().ToString("N").Substring(0, 6);
            // The random name lets the name filter below match exactly this answer among the
            // answers of survey 1.
            int answerId = NewId(Send(HttpMethod.Post, "api/Answers/InsertAnswer?languageId=0&surveyId=1", "{\"AnswerName\":\"" + name + "\",\"AnswerTypeId\":1}"));
            var open = Send(HttpMethod.Get, "api/Answers/GetAnswersNotAssignToQuestion?questionId=" + questionId + "&languageId=0&answerName=" + name);
            // The TotalRows header holds, as a string, the number of unassigned answers matching
            // the filter: 1 before the assignment and 0 after it.
            Assert.Equal("1", open.Headers.GetValues("TotalRows").Single());
            Assert.Equal(answerId, Convert.ToInt32(((object[])Json(open)).Cast<Dictionary<string, object>>().Single()["Id"]));

            // The body is a JSON array of answer ids.
            Assert.True(Send(HttpMethod.Post, "api/Questions/AssignAnswers?questionId=" + questionId, "[" + answerId + "]").IsSuccessStatusCode);
            var children = (Dictionary<string, object>)Json(Send(HttpMethod.Get, "api/Questions/GetByParentId?parentId=" + questionId + "&languageId=0"));
            Assert.Equal(name, ((object[])children["Answers"]).Cast<Dictionary<string, object>>().Single()["AnswerName"]);
            Assert.Equal("0", Send(HttpMethod.Get, "api/Answers/GetAnswersNotAssignToQuestion?questionId=" + questionId + "&languageId=0&answerName=" + name).Headers.GetValues("TotalRows").Single());
        }

        [Fact]
        public void PageImage_IsUploadedIntoTheSurveyImageFolder()
        {
            // Short arbitrary content that is uploaded, then fetched back and compared byte for
            // byte.
            var gif = new byte[] { 0x47, 0x49, 0x46, 0x38, 0x39, 0x61, 1, 0, 1, 0, 0, 0, 0, 0x3B };
            string file = "logo" + Guid.NewGuid().ToString("N").Substring(0, 6) + ".gif";
            // Three parts: the image's name and description as JSON under imageObj, the target
            // structure id, and the file under a random name.
            var form = new MultipartFormDataContent();
            form.Add(new StringContent("{\"Name\":\"Logo\",\"Description\":\"Firmenlogo\"}"), "imageObj");
            form.Add(new StringContent("1"), "structureId");
            form.Add(new ByteArrayContent(gif), "file", file);
            HttpResponseMessage response;
            response = Browser.PostAsync("Survey/api/SurveyStructures/UploadStructureImage?languageId=0", form).Result;
            var created = (Dictionary<string, object>)Json(response);
            // The returned Url places the file in a folder for survey 1 and language 0.
            Assert.Equal("/Survey/SurveyImages/survey1/0/" + file, created["Url"]);

            var images = (Dictionary<string, object>)Json(Send(HttpMethod.Get, "api/SurveyStructures/LoadStructureTextsAndImages?structureId=1&languageId=0"));
            Assert.Contains(((object[])images["Images"]).Cast<Dictionary<string, object>>(), i => (string)i["FileName"] == file && (string)i["Description"] == "Firmenlogo");
            // Site.Client carries no login, as the redirect test shows, so the uploaded file must
            // be served without it. TrimStart makes the URL relative to the client's base address.
            using (var client = Site.Client())
                Assert.Equal(gif, client.GetByteArrayAsync(((string)created["Url"]).TrimStart('/')).Result);
        }

        [Fact]
        public void Dependencies_OfAPage_FormATreeOfGroups()
        {
            // A fresh page keeps this dependency tree apart from any groups on the seed's pages.
            int pageId = NewId(Send(HttpMethod.Post, "api/SurveyStructures/InsertSurveyStructure?languageId=0", "{\"StructureName\":\"Nur bei Bewertung\",\"surveyId\":1,\"ImageFolderPath\":\"s1\"}"));
            // The tree has three levels: a root group on the page, a type 2 group under it, and a
            // leaf tying question 1 and answer 1 to that group.
            int root = NewId(Send(HttpMethod.Post, "api/SurveyStructures/CreateRootDependencyGroup?structureId=" + pageId, "{\"GroupTypeId\":1}"));
            int group = NewId(Send(HttpMethod.Post, "api/Surveys/CreateDependencyGroup", "{\"ParentId\":" + root + ",\"GroupTypeId\":2}"));
            int dependency = NewId(Send(HttpMethod.Post, "api/Surveys/AddNewDependency", "{\"ParentId\":" + group + ",\"SurveyQuestionId\":1,\"SurveyAnswerId\":1}"));

            // The root comes back as one object, with groups and dependencies nested in Children
            // arrays.
            var tree = (Dictionary<string, object>)Json(Send(HttpMethod.Get, "api/SurveyStructures/LoadDependencies?structureId=" + pageId));
            Assert.Equal(root, Convert.ToInt32(tree["Id"]));
            var sub = ((object[])tree["Children"]).Cast<Dictionary<string, object>>().Single();
            Assert.Equal(2, Convert.ToInt32(sub["GroupTypeId"]));
            var leaf = ((object[])sub["Children"]).Cast<Dictionary<string, object>>().Single();
            Assert.Equal(dependency, Convert.ToInt32(leaf["Id"]));
            Assert.Equal(1, Convert.ToInt32(leaf["SurveyAnswerId"]));

            // Deleting the middle group takes its leaf with it, leaving the root with no children.
            Assert.True(Send(HttpMethod.Delete, "api/Surveys/DeleteDependencyGroup?id=" + group).IsSuccessStatusCode);
            Assert.Empty((object[])((Dictionary<string, object>)Json(Send(HttpMethod.Get, "api/SurveyStructures/LoadDependencies?structureId=" + pageId)))["Children"]);
        }

        [Fact]
        public void Settings_AreSavedPerLanguage_OverTheDefaults()
        {
            // Only settings 4 and 1 are sent for language 3; the other entries returned afterwards
            // come from the defaults.
            Assert.True(Send(HttpMethod.Post, "api/Surveys/SaveSurveySettings?surveyId=1&languageId=3", "[{\"Id\":4,\"Value\":\"FTP\"},{\"Id\":1,\"Value\":\"ftp.example.com\"}]").IsSuccessStatusCode);
            var english = List("api/Surveys/LoadSurveySettings?surveyId=1&languageId=3");
            // Nine settings come back, the two saved ones included, so saving adds no extra
            // entries.
            Assert.Equal(9, english.Count);
            Assert.Equal("FTP", english.Single(s => Convert.ToInt32(s["Id"]) == 4)["Value"]);
            Assert.Equal("ftp.example.com", english.Single(s => Convert.ToInt32(s["Id"]) == 1)["Value"]);
            // Language 0 still shows SMB for setting 4, so the language 3 save left it alone.
            Assert.Equal("SMB", List("api/Surveys/LoadSurveySettings?surveyId=1&languageId=0").Single(s => Convert.ToInt32(s["Id"]) == 4)["Value"]);
        }

        [Fact]
        public void SurveyResults_ListsSurveysByNameFilter_WithTheTotal()
        {
            // strwhere joins a field name and a search term with a dollar sign, and the term
            // matches part of the name.
            var found = List("api/SurveyResults?langID=0&strwhere=" + Uri.EscapeDataString("SurveyName$zufrieden"));
            Assert.Equal("Kundenzufriedenheit", found.Single(s => Convert.ToInt32(s["Id"]) == 1)["SurveyName"]);
            // Each row carries the overall total in TotalRow, which here must equal the number of
            // rows returned.
            Assert.Equal(found.Count, Convert.ToInt32(found[0]["TotalRow"]));
            // A term containing a single quote must simply find nothing.
            Assert.Empty(List("api/SurveyResults?langID=0&strwhere=" + Uri.EscapeDataString("SurveyName$kein'name")));
        }

        [Fact]
        public void Report_GivesThePagesQuestionsAndAnswers_WithShareAndAverage()
        {
            // Published version 1 has one page; langId 3 selects the English texts.
            var page = List("api/SurveyReportResults/Report?surveyOnlineId=1&langId=3").Single();
            Assert.Equal("Your opinion", page["Name"]);
            var rating = ((object[])page["Children"]).Cast<Dictionary<string, object>>().First();
            Assert.Equal("How satisfied are you?", rating["Name"]);
            // With the seed's single respondent, the average is 3.0, and the one person who chose
            // the answer makes a share of 100.
            Assert.Equal(3.0, Convert.ToDouble(rating["Average"]));
            var answer = ((object[])rating["Children"]).Cast<Dictionary<string, object>>().Single();
            Assert.Equal(1, Convert.ToInt32(answer["Persion"]));
            Assert.Equal(100.0, Convert.ToDouble(answer["Cal"]));
            // Filtering by progress state 1 must leave no participants on the first question.
            var started = List("api/SurveyReportResults/Report?surveyOnlineId=1&langId=3&progressStateId=1").Single();
            Assert.Equal(0, Convert.ToInt32(((object[])started["Children"]).Cast<Dictionary<string, object>>().First()["TotalPersonTakePart"]));
        }

        [Fact]
        public void LineChart_CountsTheRespondentsPerDay_WithTheDatesLeftOut()
        {
            var chart = List("api/SurveyDateLineChart/GetListLineChart?surveyId=1&langId=0");
            // Dates come back as day.month.year strings. Days without respondents are left out, so
            // only the seed's day is looked up.
            Assert.Equal(1, Convert.ToInt32(chart.Single(p => (string)p["StartDate"] == "03.02.2024")["PersonCount"]));
        }

        [Fact]
        public void ResultSummary_ShowsTheAnswersOfTheRespondent()
        {
            // Summary 1 renders each question's label followed by the answer the respondent gave.
            string html = Send(HttpMethod.Get, "SurveyGeneral/SurverResultSummary/1").Content.ReadAsStringAsync().Result;
            Assert.Contains("Bewertung: 3", html);
            Assert.Contains("Ihr Vorschlag: Schnellere Lieferung", html);
        }

        [Fact]
        public void Publish_WritesTheSurveyPage_AndANewPublishedVersion_WhichKeepsWhatWasPublished()
        {
            string name = "Weiss nicht " + Guid.NewGuid().ToString("N").Substring(0, 6);
            int answerId = NewId(Send(HttpMethod.Post, "api/Answers/InsertAnswer?languageId=0&surveyId=1", "{\"AnswerName\":\"" + name + "\",\"AnswerTypeId\":1}"));
            Assert.True(Send(HttpMethod.Post, "api/Questions/AssignAnswers?questionId=2", "[" + answerId + "]").IsSuccessStatusCode);
            // Versions are counted before publishing, so the check holds whatever earlier runs
            // have published.
            long versions = Convert.ToInt64(Scalar("SELECT COUNT(*) FROM SURVEY_Base_SurveyOnline WHERE fk_SURVEY_Base_Survey_id = 1"));
            Assert.Equal(HttpStatusCode.OK, Send(HttpMethod.Get, "SurveyGeneral/PublishSurvey?surveyId=1").StatusCode);
            Assert.Equal(versions + 1, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM SURVEY_Base_SurveyOnline WHERE fk_SURVEY_Base_Survey_id = 1")));
            string page = Send(HttpMethod.Get, "SurveyOnline/survey.html").Content.ReadAsStringAsync().Result;
            Assert.Contains("<h1>Kundenzufriedenheit</h1>", page);
            Assert.Contains("value=\"3\" /> sehr", page);
            Assert.Contains(name, page);
            // The highest online id right after publishing is read as version A; b is read the
            // same way after the second publish.
            long a = Convert.ToInt64(Scalar("SELECT MAX(SURVEY_Base_SurveyOnline_id) FROM SURVEY_Base_SurveyOnline"));

            // version B: the question renamed, the answer deleted; A keeps both, and a result given to A is reported under A
            Assert.Equal(HttpStatusCode.NoContent, Send(HttpMethod.Post, "api/Questions/UpdateQuestion?id=2&languageId=0", "{\"QuestionName\":\"Was fehlt Ihnen?\",\"QuestionTypeId\":3}").StatusCode);
            Assert.True(Send(HttpMethod.Post, "api/Answers/DeleteAnswers", "[" + answerId + "]").IsSuccessStatusCode);
            Assert.Equal(HttpStatusCode.OK, Send(HttpMethod.Get, "SurveyGeneral/PublishSurvey?surveyId=1").StatusCode);
            long b = Convert.ToInt64(Scalar("SELECT MAX(SURVEY_Base_SurveyOnline_id) FROM SURVEY_Base_SurveyOnline"));
            page = Send(HttpMethod.Get, "SurveyOnline/survey.html").Content.ReadAsStringAsync().Result;
            Assert.Contains("Was fehlt Ihnen?", page);
            Assert.DoesNotContain(name, page);
            // Rendering version A by its id must still show the old question text and the answer
            // deleted since.
            page = Send(HttpMethod.Get, "SurveyGeneral/GenerateSurveyOnline?id=" + a + "&languageId=0&surveyId=1&resultSummary=false").Content.ReadAsStringAsync().Result;
            // The rendered page encodes the umlaut as an entity, which is turned back before
            // comparing.
            Assert.Contains("Was können wir besser machen?", page.Replace("&#246;", "ö"));
            Assert.Contains(name, page);

            // Site.NewId, not this class's NewId, is used here. It inserts a result summary for
            // version A, and the next line records the deleted answer for question 2 under it.
            int summary = Site.NewId("INSERT INTO SURVEY_Data_SurveyResultSummary (fk_SURVEY_Base_SurveyOnline_id, fk_SURVEY_Base_Survey_id, fk_SURVEY_Code_SurveyProgressState_id, fk_Language_id, Started_Date) VALUES (@a, 1, 2, 0, GETDATE())", "@a", a);
            Scalar("INSERT INTO SURVEY_Data_SurveyResult (fk_SURVEY_Data_SurveyResultSummary_id, fk_SURVEY_Base_Question_id, fk_SURVEY_Base_Answer_id, SurveyValue, Answered_Date) VALUES (@s, 2, @x, '1', GETDATE())", "@s", summary, "@x", answerId);
            // Fetches a version's report and picks question 2 by MainQuestionId across all pages,
            // since that id is the same in every version.
            Func<long, Dictionary<string, object>> reported = version => List("api/SurveyReportResults/Report?surveyOnlineId=" + version + "&langId=0")
                .SelectMany(p => ((object[])p["Children"]).Cast<Dictionary<string, object>>()).Single(q => Convert.ToInt32(q["MainQuestionId"]) == 2);
            var question = reported(a);
            Assert.Equal("Was können wir besser machen?", question["Name"]);
            Assert.Equal(1, Convert.ToInt32(((object[])question["Children"]).Cast<Dictionary<string, object>>().Single(x => (string)x["Name"] == name)["Persion"]));
            question = reported(b);
            Assert.Equal("Was fehlt Ihnen?", question["Name"]);
            // The result belongs to A, so B reports no participants for the renamed question and
            // no longer lists the deleted answer.
            Assert.Equal(0, Convert.ToInt32(question["TotalPersonTakePart"]));
            Assert.DoesNotContain(((object[])question["Children"]).Cast<Dictionary<string, object>>(), x => (string)x["Name"] == name);
        }

        [Fact]
        public void ExcelMatrix_HoldsTheRespondentAndTheAnswers()
        {
            // Sets a company on summary 1 so that the export has a value for its company column.
            Scalar("UPDATE SURVEY_Data_SurveyResultSummary SET Adr_Company = 'Beispiel AG' WHERE SURVEY_Data_SurveyResultSummary_id = 1");
            var response = Send(HttpMethod.Get, "api/SurveyReportWithContact/ExprtToExcelMatrix?surveyOnlineID=1&langId=0");
            Assert.Equal("application/vnd.ms-excel", response.Content.Headers.ContentType.MediaType);
            // Decoded as ASCII, which is enough to find the plain-ASCII values checked below.
            string text = Encoding.ASCII.GetString(response.Content.ReadAsByteArrayAsync().Result);
            Assert.Contains("anna@example.com", text);
            Assert.Contains("Schnellere Lieferung", text);
            // the respondent's row is written cell by cell under Anrede, Nachname, Vorname, Firma, ...: the company, and
            // the last name before the first name
            Assert.Contains("Beispiel AG", text);
            // Comparing the IndexOf positions checks the order in which the two names are written.
            Assert.True(text.IndexOf("Muster") < text.IndexOf("Anna"), "last name before first name");
        }

        [Fact]
        public void ExportToPdf_TitlesTheReportWithTheSurveyNameAsWritten()
        {
            // The POST must answer 1. The GET that follows has an empty input yet must return the
            // posted name and HTML, so the two calls have to run in this order.
            Assert.Equal(1, Convert.ToInt32(Json(Send(HttpMethod.Post, "api/SurveyExportToPdf", "{\"surveyName\":\"Umfrage <2024>\",\"html\":\"<p>Ergebnis</p>\",\"summaryid\":\"0\",\"langId\":\"0\"}"))));
            var response = Send(HttpMethod.Get, "api/SurveyExportToPdf/ExportToPDF?input=");
            string text = Encoding.ASCII.GetString(response.Content.ReadAsByteArrayAsync().Result);
            // The angle brackets in the name must appear as written, not encoded.
            Assert.Contains("Survey result for Umfrage <2024>", text);
            Assert.Contains("Ergebnis", text);
        }

        [Fact]
        public void Pages_ShowTheEditorAndTheProgressStates_InTheLanguage()
        {
            string page = Send(HttpMethod.Get, "SurveyManagement/Surveys?lang=3").Content.ReadAsStringAsync().Result;
            // The lang query value must reach the page as its data-language-id attribute.
            Assert.Contains("data-language-id=\"3\"", page);
            var states = List("SurveyGeneral/GetListProgressState?langId=3");
            // The progress states must come back in this order, with their English names.
            Assert.Equal(new[] { "Started", "Finished" }, states.Select(s => (string)s["ProgressStateName"]).ToArray());
        }

        [Fact]
        public void NotLoggedIn_IsSentToTheBackEndsLogin()
        {
            // Unlike Browser, this client carries no login cookie.
            using (var client = Site.Client())
            {
                var response = client.GetAsync("Survey/SurveyManagement/Surveys").Result;
                // Expects a 302 to the back end's login page, with the requested address in
                // ReturnUrl.
                Assert.Equal(HttpStatusCode.Found, response.StatusCode);
                Assert.StartsWith("/ContentUpdate/tool/Login.aspx?ReturnUrl=", response.Headers.Location.OriginalString);
            }
        }

        [Fact]
        public void ResultSummary_OfAnUnknownResult_FailsAndIsLogged()
        {
            // Log rows for this controller and action are counted before and after, so earlier
            // entries do not matter; the failing request must add exactly one.
            const string logged = "SELECT COUNT(*) FROM devLog WHERE Class = 'SurveyGeneralController' AND Attributes = 'SurverResultSummary'";
            long before = Convert.ToInt64(Scalar(logged));
            Assert.Equal(HttpStatusCode.InternalServerError, Send(HttpMethod.Get, "SurveyGeneral/SurverResultSummary/99999").StatusCode);
            Assert.Equal(before + 1, Convert.ToInt64(Scalar(logged)));
        }
    }
}
