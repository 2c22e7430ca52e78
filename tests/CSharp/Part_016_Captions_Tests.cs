/*
 * Checks, logged in as the administrator, that back-end screens render non-empty captions. Caption
 * reads an input's value attribute, or otherwise the text right after the element with that id,
 * HTML-decodes and trims it, and asserts that a match exists. The first test walks a table of
 * screens and their element ids, then checks the newsletter archive's month names. The second test
 * opens a new activity row and posts an impossible date to get a validation message.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>016 Labelling.getString as the back-end screens read it: their titles, tabs, buttons and messages are
    /// the seeded UILabelling texts of language 0 (db/seed.sql, 016), driven as the administrator; the address screens'
    /// headings and buttons are 036's MASK_LABELLING texts (Renmenex.Contact.Labelling, db/seed.sql, 036).</summary>
    public class Part_016_Captions_Tests
    {
        // the text of the element of that id, or the value of the input of that id
        static string Caption(string html, string id)
        {
            // An input's caption is its value attribute. Any other element's caption is its text
            // up to the next tag, so nested markup before the text gives no match and fails the
            // assert.
            var input = Regex.Match(html, "<input[^>]*id=\"" + id + "\"[^>]*>");
            var m = input.Success ? Regex.Match(input.Value, "value=\"([^\"]*)\"") : Regex.Match(html, "id=\"" + id + "\"[^>]*>([^<]*)<");
            Assert.True(m.Success, id);
            return WebUtility.HtmlDecode(m.Groups[1].Value).Trim();
        }

        [Fact]
        public void ScreensShowACaptionOnEachTitleTabAndButton()
        {
            var screens = new Dictionary<string, string[]>
            {
                { "ContentUpdate/tool/address/FormManagement.aspx", new[] { "TitleLabel", "TabBar1_tabLink0", "btnAddNew",
                    "FormManagementEditTitle", "lblFormName", "lblPasswordLengthInt", "lblMesgError", "btnSave", "btnCancel", "btnDelete" } },
                { "ContentUpdate/tool/address/ActivityAdmin.aspx", new[] { "TitleLabel", "TabBar1_tabLink0", "TabBar1_tabLink1",
                    "TabBar1_tabLink2", "TabBar1_tabLink3" } },
                { "ContentUpdate/tool/address/SelectionDefinition.aspx", new[] { "TitleLabel", "FieldSetLegend" } },
                { "ContentUpdate/tool/FileManager.aspx", new[] { "TitleLabel", "UploadButton", "UnZipButton", "MoveButton" } },
                { "ContentUpdate/tool/address/address.aspx?ContactID=1", new[] { "AddressControl1_PersonTitleLabel",
                    "AddressControl1_AddressTitleLabel", "AddressControl1_ContactTitleLabel", "AddressControl1_InfoTitleLabel",
                    "AddressControl1_EmployeeTitleLabel", "AddressControl1_SubcompanyTitleLabel", "AddressControl1_ParentcompanyTitleLabel",
                    "AddressControl1_EmployerTitleLabel" } },
                { "ContentUpdate/tool/address/AddressLabelling.aspx", new[] { "LabellingAddress1_butSave", "LabellingAddress1_butClear" } },
            };
            using (var client = Admin())
            {
                foreach (var screen in screens)
                {
                    string html = Html(client.GetAsync(screen.Key).Result);
                    // An empty caption fails with the screen and the id in the message.
                    foreach (string id in screen.Value) Assert.False(Caption(html, id) == "", screen.Key + ": " + id + " has no caption");
                }
                // the newsletter archive's date list names each month (Month1Label .. Month12Label) before its year
                string archive = Html(client.GetAsync("ContentUpdate/tool/ArchiveNewsletter.aspx?page_id=1360&WebID=2&Lang=0").Result);
                // The first option is skipped and the second must be letters, a space and four
                // digits, such as a month name followed by a year.
                Assert.Matches("^\\p{L}+ \\d{4}$", Regex.Match(archive, "id=\"DateFromDropDownList\"[^>]*>\\s*<option[^>]*>[^<]*</option>\\s*<option[^>]*>([^<]*)<").Groups[1].Value);
            }
        }

        [Fact]
        public void AWrongDateShowsTheValidationMessage()
        {
            // The row prefix names the grid row whose date box and update button the last post
            // fills.
            const string url = "ContentUpdate/tool/address/activity.aspx?ContactID=101&tb=0", row = "ActivityOverview1$ActivityGrid$ctl02$";
            using (var client = Admin())
            {
                var f = Fields(Html(client.GetAsync(url).Result));
                // Both click coordinates of the image button are posted, as a browser submits one,
                // and the answer's fields are read back for the next post.
                f["ActivityOverview1$NewImageButton.x"] = f["ActivityOverview1$NewImageButton.y"] = "1";
                f = Fields(Html(client.PostAsync(url, new FormUrlEncodedContent(f)).Result));
                // 31 February does not exist, so the date fails validation when the update
                // button's click is posted.
                f[row + "DateTextBox"] = "31.02.2026";
                f[row + "UpdateButton"] = "Speichern";
                string html = Html(client.PostAsync(url, new FormUrlEncodedContent(f)).Result);
                var message = Regex.Match(html, "id=\"ActivityOverview1_ValidationSummary1\"[^>]*>\\s*<ul><li>([^<]*)</li>");
                // The message is the first list item of the validation summary and must not be
                // blank.
                Assert.True(message.Success && message.Groups[1].Value.Trim() != "", "no date validation message");
            }
        }
    }
}
