/*
 * Covers three steps of the data service, each driven through the site's endpoints with Post and
 * Get and then checked in the database with Scalar: a directory sync run twice, a publish that
 * sends the syncs waiting in the log, and a saved document showing up in its list's preview. The
 * first test needs its two syncs in order: the first creates the domain row whose id the inserted
 * user needs, and the second must hide that user. Membership in the "Intranet" xUnit collection
 * keeps these tests from running in parallel with the other tests of that collection.
 */
using System;
using Xunit;
using static Tests.Part_029_Data_Tests;
using static Tests.Site;

namespace Tests
{
    /// <summary>002's DataService and procedures behind 029's exchange: the directory sync (Data/SyncAd from the intranet
    /// stand-in stubs/Intranet), the sync a publish sends when one waits, a document's entry in its list.</summary>
    [Collection("Intranet")]
    public class Part_002_Tests
    {
        [Fact]
        public void SyncAd_SavesGroupsUsersAndMemberships_AndHidesWhatTheDirectoryNoLongerHolds()
        {
            // The first sync runs before the domain id is read, so the domain row and the
            // directory's users exist by then.
            Assert.Contains("\"IsSuccess\":true", Post("Data/SyncAd"));
            int domain = Convert.ToInt32(Scalar("SELECT CONT_Data_ADDomain_id FROM CONT_Data_ADDomain WHERE Name = 'INTRANET'"));
            // Adds a user that the directory does not hold, visible (Hide 0), so the next sync has
            // something to hide.
            Scalar("INSERT INTO CONT_Data_ADUsers (fk_CORE_Base_Client_id, fk_CONT_Data_ADDomain_id, sAMAccountName, name, Hide) VALUES (0, @d, 'gone', 'Gone User', 0)", "@d", domain);

            // The second sync must keep the directory's users visible and set Hide on every user
            // it no longer finds.
            Assert.Contains("\"IsSuccess\":true", Post("Data/SyncAd"));
            // A count of exactly one visible row also shows that repeated syncs do not add a
            // second row for the same account.
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM CONT_Data_ADUsers WHERE sAMAccountName = 'amuster' AND Hide = 0")));
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT Hide FROM CONT_Data_ADUsers WHERE sAMAccountName = 'gone'")));
            // Group nesting sits in the relation table: the row's child group is Editors and its
            // parent column holds Staff, and it must still be visible after the second sync.
            Assert.Equal("Staff", Scalar(@"SELECT p.name FROM CONT_Data_ADUserGroupRelation r JOIN CONT_Data_ADGroup p ON p.CONT_Data_ADGroup_id = r.fk_CONT_Data_ADGroup_id_Parent
                JOIN CONT_Data_ADGroup g ON g.CONT_Data_ADGroup_id = r.fk_CONT_Data_ADGroup_id WHERE g.name = 'Editors' AND r.Hide = 0"));
            // A user's membership uses the same table: the user column is set, and the parent
            // group column holds the group the user belongs to.
            Assert.Equal("Editors", Scalar(@"SELECT g.name FROM CONT_Data_ADUserGroupRelation r JOIN CONT_Data_ADGroup g ON g.CONT_Data_ADGroup_id = r.fk_CONT_Data_ADGroup_id_Parent
                JOIN CONT_Data_ADUsers u ON u.CONT_Data_ADUsers_id = r.fk_CONT_Data_ADUsers_id WHERE u.sAMAccountName = 'amuster'"));
        }

        [Fact]
        public void PublishFullProp_SendsTheSyncsThatWait_AndTheIntranetReportsOnTheNewest()
        {
            // NewId inserts a waiting sync (Status 0) and returns its id, so the test can follow
            // this one row.
            int waiting = NewId("INSERT INTO UNDA_Log_SyncBase (fk_CONT_Data_Contact_id, Status, Date_Created) VALUES (1, 0, GETDATE())");
            Get("Data/PublishFullProp?objId=2903");
            // The row that was waiting before the publish must now hold status 1.
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT Status FROM UNDA_Log_SyncBase WHERE UNDA_Log_SyncBase_id = @d", "@d", waiting)));
            // The row with the highest id, the newest, must hold 3, the status the test name links
            // to the intranet's report.
            Assert.Equal(3L, Convert.ToInt64(Scalar("SELECT Status FROM UNDA_Log_SyncBase WHERE UNDA_Log_SyncBase_id = (SELECT MAX(UNDA_Log_SyncBase_id) FROM UNDA_Log_SyncBase)")));
            // No row may stay at 0: every waiting sync is sent, including any left by other tests.
            Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM UNDA_Log_SyncBase WHERE Status = 0")));
        }

        [Fact]
        public void SavedDocument_EntersItsListInTheLanguage_AndKeepsItsList()
        {
            // The field values go as indexed form keys (Fields[0].FieldKey and so on), so the
            // model binder fills the first entry of the Fields list.
            Assert.Contains("\"IsSuccess\":true", Post("Content/SaveProperties", "ClientId", "0", "ObjWebId", "2", "ObjId", "2905", "ObjPageId", "2905",
                "ClassId", "9", "LanguageId", "3", "Fields[0].FieldKey", "CoFi_ContentName", "Fields[0].FieldType", "Textbox", "Fields[0].StringValue", "Annual report"));
            // The preview of list 2904 in language 3, first page of five, sorted by filename
            // descending, must contain the document's file as link text.
            Assert.Contains(">jahresbericht.pdf</a>", Get("Data/PreviewDocument?languageId=3&listId=2904&index=0&size=5&sortBy=filename desc"));
            // Exactly one link row between document and list: saving again keeps the document in
            // its list and does not add a second entry.
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM UNDA_Data_Publish_ListDocument WHERE fk_UNDA_Data_Obj_Id_Document = 2905 AND fk_UNDA_Data_Obj_id_List = 2904")));
        }
    }
}
