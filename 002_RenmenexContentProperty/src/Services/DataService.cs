/*
 * Moves data between the CU database and the front end through Dapper queries on one injected
 * connection. Export methods find entity classes by their Table attribute and read whole tables,
 * while ImportTrackData builds INSERT statements from the same attributes. Publish methods build
 * their DTOs from several queries that share an optional filter for hidden rows. Sync log rows
 * move from Ready to Sent in SyncBaseCode, and the front end later reports on them through
 * PublishStatus. The directory methods add or update domains, groups, users and membership
 * relations; a relation is stored only when its parent group is already saved.
 */
namespace Renmenex.ContentProperty.Services
{
    using Dapper;
    using Domain.Data;
    using Domain.Dto;
    using Services.Dto;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;

    /// <summary>
    /// The data exchange between the back end and the intranet/front end (IDataService) on the
    /// CU database. Methods that nothing calls (PublishObjData, GetPublishZip, LoadContentPageList,
    /// CleanBeforeImport) throw NotImplementedException.
    /// </summary>
    public class DataService : IDataService
    {
        /// <summary>
        /// Shared by every method; each call runs straight on it, so opening and transactions are
        /// left to Dapper and the caller.
        /// </summary>
        private readonly IDbConnection _dbConnection;

        public DataService(IDbConnection dbConnection)
        {
            _dbConnection = dbConnection;
        }

        #region Sync
        /// <summary>
        /// The rows of every table of the entity classes in Domain.Code, one SyncDto a table.
        /// </summary>
        public List<SyncDto> ExportCode() { return Export(t => t.Namespace == typeof(Domain.Code.CodeRights).Namespace); }
        public List<SyncDto> ExportBase() { return Export(t => t.Namespace == typeof(Domain.Base.BaseAddressList).Namespace); }
        /// <summary>
        /// The contact tables (CONT_*) of the entity classes in Domain.Data.
        /// </summary>
        public List<SyncDto> ExportContact() { return Export(t => t.Namespace == typeof(DataADUsers).Namespace && TableOf(t).StartsWith("CONT_")); }

        /// <summary>
        /// Scans this assembly, not the database schema, so a table is exported only if an entity
        /// class carries a Table attribute and passes the filter; classes are ordered by class
        /// name.
        /// </summary>
        private List<SyncDto> Export(Func<Type, bool> select)
        {
            // The non-generic Dapper Query maps each row to the entity type t, so Data holds boxed
            // entity objects of that type.
            return typeof(DataService).Assembly.GetTypes().Where(t => TableOf(t) != null && select(t)).OrderBy(t => t.Name)
                .Select(t => new SyncDto { FullClassName = t.FullName, ClassName = t.Name, TableName = TableOf(t),
                    Data = _dbConnection.Query(t, "SELECT * FROM [" + TableOf(t) + "]").ToList() }).ToList();
        }

        /// <summary>
        /// Null when the type has no Table attribute; callers use that null to skip types that are
        /// not entities.
        /// </summary>
        private static string TableOf(Type type)
        {
            var table = (System.ComponentModel.DataAnnotations.Schema.TableAttribute)System.Attribute.GetCustomAttribute(type, typeof(System.ComponentModel.DataAnnotations.Schema.TableAttribute));
            return table == null ? null : table.Name;
        }

        /// <summary>
        /// Adds the rows to the table of their entity class, a column for each property but the table's
        /// auto-numbered key (its name and "_id"), which the database gives.
        /// </summary>
        private void Insert<T>(List<T> rows)
        {
            // A null or empty list writes nothing, so ImportTrackData can pass absent lists
            // without checking them.
            if (rows == null || rows.Count == 0) return;
            // The key property is found by name: for a table named X, a property named X_id is
            // left out so the database can number the row.
            var properties = typeof(T).GetProperties().Where(p => p.Name != TableOf(typeof(T)) + "_id").ToArray();
            // A Column attribute renames the SQL column, while the parameter still uses the
            // property name, so both names line up through the Zip below.
            var columns = properties.Select(p => (System.ComponentModel.DataAnnotations.Schema.ColumnAttribute)System.Attribute.GetCustomAttribute(p, typeof(System.ComponentModel.DataAnnotations.Schema.ColumnAttribute)));
            // Passing the list makes Dapper run the INSERT once per row; a class with properties P
            // and Q and a column attribute naming P as "Col" gives INSERT INTO [T] ([Col], [Q])
            // VALUES (@P, @Q).
            _dbConnection.Execute(string.Format("INSERT INTO [{0}] ({1}) VALUES ({2})", TableOf(typeof(T)),
                string.Join(", ", properties.Zip(columns, (p, c) => "[" + (c == null ? p.Name : c.Name) + "]")), string.Join(", ", properties.Select(p => "@" + p.Name))), rows);
        }
        #endregion

        #region Published
        /// <summary>
        /// The pages that the content list publishes (only the detail page where detailId is
        /// given), with the access rows of those pages and their rights.
        /// </summary>
        public PageAccessDto PublishListData(int listId, int detailId)
        {
            // A detailId of 0 switches the page filter off and returns every visible page of the
            // list; any other value keeps only that page.
            var pages = _dbConnection.Query<DataPublishListPage>(
                "SELECT * FROM UNDA_Data_Publish_ListPage WHERE fk_UNDA_Data_Obj_id_List = @listId AND (@detailId = 0 OR fk_UNDA_Data_Obj_id_Page = @detailId) AND Hide = 0",
                new { listId, detailId }).ToList();
            // Distinct keeps a page that appears in several rows, for example once per language,
            // from being sent to the access query twice.
            var accesses = LoadAccesses(pages.Select(p => p.fk_UNDA_Data_Obj_id_Page).Distinct().ToList(), false);
            return new PageAccessDto { Pages = pages, Accesses = accesses, AccessRights = LoadAccessRights(accesses, false) };
        }

        /// <summary>
        /// withHidden is sent as a bit; true returns hidden rows too, and false treats a NULL Hide
        /// as visible.
        /// </summary>
        private List<DataObjAccess> LoadAccesses(List<int> objIds, bool withHidden)
        {
            // Dapper expands IN @objIds into one parameter per id; an empty list matches no rows.
            return _dbConnection.Query<DataObjAccess>("SELECT * FROM UNDA_Data_Obj_Access WHERE fk_UNDA_Data_Obj_id IN @objIds AND (@withHidden = 1 OR COALESCE(Hide, 0) = 0)",
                new { objIds, withHidden }).ToList();
        }

        private List<DataObjAccessRights> LoadAccessRights(List<DataObjAccess> accesses, bool withHidden)
        {
            // The rights are looked up by the ids of the access rows already loaded, so they
            // follow the same hidden filter as those rows.
            var accessIds = accesses.Select(a => a.UNDA_Data_Obj_Access_id).ToList();
            return _dbConnection.Query<DataObjAccessRights>("SELECT * FROM UNDA_Data_Obj_AccessRights WHERE fk_UNDA_Data_Obj_Access_id IN @accessIds AND (@withHidden = 1 OR COALESCE(Hide, 0) = 0)",
                new { accessIds, withHidden }).ToList();
        }
        public PageAccessDto PublishObjData(int rootObjId) { throw new NotImplementedException("PublishObjData"); }
        /// <summary>
        /// Non-XML calls get only visible rows.
        /// </summary>
        public ObjFullPropertyDto PublishObjFullData(int objId) { return PublishObjFullData(objId, false); }
        /// <summary>
        /// All property rows of the object (selection definition and page values) with their
        /// languages, contents and accesses; for the XML export the hidden rows too.
        /// </summary>
        public ObjFullPropertyDto PublishObjFullData(int objId, bool exportXml)
        {
            // Property rows use Hide = 0, so a NULL Hide is left out here, while the content and
            // access queries treat NULL as visible.
            var properties = _dbConnection.Query<DataObjContentProperties>(
                "SELECT * FROM UNDA_Data_ObjContent_Properties WHERE fk_UNDA_Data_Obj_id = @objId AND (@exportXml = 1 OR Hide = 0)", new { objId, exportXml }).ToList();
            // These ids key every content table below; if the object has no property rows, each
            // content list comes back empty.
            var ids = properties.Select(p => p.UNDA_Data_ObjContent_Properties_id).ToList();
            // Accesses hang on the object itself, not on its property rows.
            var accesses = LoadAccesses(new List<int> { objId }, exportXml);
            return new ObjFullPropertyDto
            {
                Properties = properties,
                PropertiesLangs = Contents<DataObjContentPropertiesLang>(ids, exportXml),
                AppointmentInviteds = Contents<DataObjContentAppointmentInvited>(ids, exportXml),
                AppointmentOptionals = Contents<DataObjContentAppointmentOptional>(ids, exportXml),
                Authors = Contents<DataObjContentAuthor>(ids, exportXml),
                Dossiers = Contents<DataObjContentDossiers>(ids, exportXml),
                Origins = Contents<DataObjContentOrigin>(ids, exportXml),
                Projects = Contents<DataObjContentProjects>(ids, exportXml),
                Publishers = Contents<DataObjContentPublisher>(ids, exportXml),
                Responsibles = Contents<DataObjContentResponsible>(ids, exportXml),
                Tags = Contents<DataObjContentTags>(ids, exportXml),
                Themes = Contents<DataObjContentThemes>(ids, exportXml),
                Types = Contents<DataObjContentType>(ids, exportXml),
                MeetingPlaces = Contents<DataObjContentMeetingPlace>(ids, exportXml),
                Accesses = accesses,
                AccessRights = LoadAccessRights(accesses, exportXml)
            };
        }

        /// <summary>
        /// Each T must carry a Table attribute and have fk_UNDA_Data_ObjContent_Properties_id and
        /// Hide columns, since the SQL is built from its table name.
        /// </summary>
        private List<T> Contents<T>(List<int> propertiesIds, bool withHidden)
        {
            return _dbConnection.Query<T>("SELECT * FROM [" + TableOf(typeof(T)) + "] WHERE fk_UNDA_Data_ObjContent_Properties_id IN @propertiesIds AND (@withHidden = 1 OR COALESCE(Hide, 0) = 0)",
                new { propertiesIds, withHidden }).ToList();
        }

        /// <summary>
        /// The documents of a document list, one row a language.
        /// </summary>
        public List<DataPublishListDocument> PublishDocumentList(int clientId, int objId)
        {
            // The inner join drops a document that has no visible language row and repeats a
            // document once for each visible language.
            return _dbConnection.Query<DataPublishListDocument>(@"SELECT d.*, l.fk_CORE_Code_Language_id, l.FileName, l.FilePath, l.Legend
 FROM UNDA_Data_Publish_ListDocument d JOIN UNDA_Data_Publish_ListDocument_Lang l ON l.fk_UNDA_Data_Publish_ListDocument_Id = d.UNDA_Data_Publish_ListDocument_Id AND l.Hide = 0
 WHERE d.fk_CORE_Base_Client_id = @clientId AND d.fk_UNDA_Data_Obj_id_List = @objId AND d.Hide = 0", new { clientId, objId }).ToList();
        }

        /// <summary>
        /// The front end reports how far it came with the data that SyncBaseCode made.
        /// </summary>
        public bool PublishStatus(int dataId, CommandStatus status)
        {
            // Returns false when no log row has that id, so the front end can tell that an unknown
            // data id was ignored.
            return _dbConnection.Execute("UPDATE UNDA_Log_SyncBase SET Status = @status, Date_Modified = GETDATE() WHERE UNDA_Log_SyncBase_id = @dataId",
                new { dataId, status = (int)status }) > 0;
        }
        public string GetPublishZip(int dataId) { throw new NotImplementedException("GetPublishZip"); }
        #endregion

        #region Content
        public List<ContentPageDto> LoadContentPageList(int objId, int clientId, int objClassId) { throw new NotImplementedException("LoadContentPageList"); }
        /// <summary>
        /// The pages of a content list as its publish list holds them (in the language), with
        /// the saved properties of each; the newest content first.
        /// </summary>
        public List<PageContentItem> LoadContentPageListWithAllProperties(int objId, int clientId, int objClassId, int contactId, int languageId)
        {
            // The title uses the content title, then the content name, then the list page title,
            // with blanks counting as missing: a title of '' and a name of 'Report' give 'Report'.
            // Dates also prefer the saved property over the list page value. Left joins keep pages
            // that have no saved properties, and they are sorted by the derived PublishDate.
            return _dbConnection.Query<PageContentItem>(@"SELECT o.obj_id AS ObjId, o.objname AS PageName, COALESCE(NULLIF(l.ContentTitle, ''), NULLIF(l.ContentName, ''), lp.Title) AS Title,
 l.ContentName, l.ContentTitle, l.ContentIntroduction, l.ContentName AS ShortDesc, l.ContentIntroduction AS [Desc],
 COALESCE(p.Date_Content, lp.Date_Content, lp.Date_Created) AS PublishDate, p.Date_Content AS DateContent,
 COALESCE(p.Date_ValidFrom, lp.Date_ValidFrom) AS DateValidFrom, COALESCE(p.Date_ValidTo, lp.Date_ValidTo) AS DateValidTo,
 COALESCE(p.Date_AppointmentFrom, lp.Date_AppointmentFrom) AS DateAppointmentFrom, COALESCE(p.Date_AppointmentTo, lp.Date_AppointmentTo) AS DateAppointmentTo,
 p.Date_PropCreate AS DatePropertyCreate, p.Date_PropLastModify AS DatePropertyLastModify, p.FreeMeetingPlace
 FROM UNDA_Data_Publish_ListPage lp
 JOIN OBJ o ON o.obj_id = lp.fk_UNDA_Data_Obj_id_Page AND o.obj_class_id = @objClassId
 LEFT JOIN UNDA_Data_ObjContent_Properties p ON p.fk_UNDA_Data_Obj_id = lp.fk_UNDA_Data_Obj_id_Page AND p.fk_CORE_Base_Client_id = lp.fk_CORE_Base_Client_id AND p.isSelectionDefinition = 0 AND p.Hide = 0
 LEFT JOIN UNDA_Data_ObjContent_Properties_Lang l ON l.fk_UNDA_Data_ObjContent_Properties_id = p.UNDA_Data_ObjContent_Properties_id AND l.fk_CORE_Code_Language_id = lp.fk_CORE_Code_Language_id
 WHERE lp.fk_UNDA_Data_Obj_id_List = @objId AND lp.fk_CORE_Base_Client_id = @clientId AND lp.fk_CORE_Code_Language_id = @languageId AND lp.Hide = 0
 ORDER BY PublishDate DESC", new { objId, clientId, objClassId, languageId }).ToList();
        }
        /// <summary>
        /// The other pages whose properties share a theme, tag, project or dossier with the page.
        /// </summary>
        public List<int> LoadRelatedPages(int pageObjId)
        {
            // One SELECT per kind is joined by UNION, which also drops duplicate page ids; for
            // "Tags" the query uses UNDA_Data_ObjContent_Tags and fk_UNDA_Base_ContentTags_id, so
            // each kind's tables must follow that naming. A page is related when one of its
            // visible content rows points to the same base entry as a visible content row of
            // another page's visible property row.
            var sql = string.Join(" UNION ", new[] { "Themes", "Tags", "Projects", "Dossiers" }.Select(k => string.Format(
                @"SELECT p2.fk_UNDA_Data_Obj_id FROM UNDA_Data_ObjContent_Properties p1
 JOIN UNDA_Data_ObjContent_{0} c1 ON c1.fk_UNDA_Data_ObjContent_Properties_id = p1.UNDA_Data_ObjContent_Properties_id AND COALESCE(c1.Hide, 0) = 0
 JOIN UNDA_Data_ObjContent_{0} c2 ON c2.fk_UNDA_Base_Content{0}_id = c1.fk_UNDA_Base_Content{0}_id AND COALESCE(c2.Hide, 0) = 0
 JOIN UNDA_Data_ObjContent_Properties p2 ON p2.UNDA_Data_ObjContent_Properties_id = c2.fk_UNDA_Data_ObjContent_Properties_id AND p2.isSelectionDefinition = 0 AND p2.Hide = 0
 WHERE p1.fk_UNDA_Data_Obj_id = @pageObjId AND p1.isSelectionDefinition = 0 AND p1.Hide = 0 AND p2.fk_UNDA_Data_Obj_id <> @pageObjId", k)));
            return _dbConnection.Query<int>(sql, new { pageObjId }).ToList();
        }
        #endregion

        #region Sync Data
        /// <summary>
        /// The newest sync that InsertLogSyncBase asked for (a new one where none waits) is sent with
        /// the older ones that wait: its id is the data id that the front end reports on.
        /// </summary>
        public int SyncBaseCode()
        {
            // Takes the highest Ready id; with Ready rows 4, 7 and 9 it picks 9. When none is
            // Ready, a new Ready row with contact 0 is inserted and its identity becomes the data
            // id.
            var dataId = _dbConnection.ExecuteScalar<int?>("SELECT MAX(UNDA_Log_SyncBase_id) FROM UNDA_Log_SyncBase WHERE Status = @ready", new { ready = (int)CommandStatus.Ready })
                ?? _dbConnection.ExecuteScalar<int>("INSERT INTO UNDA_Log_SyncBase (fk_CONT_Data_Contact_id, Status, Date_Created) VALUES (0, @ready, GETDATE()); SELECT SCOPE_IDENTITY()", new { ready = (int)CommandStatus.Ready });
            // Marks every Ready row up to that id as Sent, so rows 4, 7 and 9 all become Sent; a
            // Ready row with a higher id stays Ready.
            _dbConnection.Execute("UPDATE UNDA_Log_SyncBase SET Status = @sent, Date_Modified = GETDATE() WHERE Status = @ready AND UNDA_Log_SyncBase_id <= @dataId",
                new { sent = (int)CommandStatus.Sent, ready = (int)CommandStatus.Ready, dataId });
            return dataId;
        }

        /// <summary>
        /// Adds the front end's tracking rows (sessions, loads, views, downloads, searches) to the
        /// log tables as they come.
        /// </summary>
        public bool ImportTrackData(TrackingDataDto data)
        {
            // Only a null DTO returns false; null lists inside it are skipped by Insert.
            if (data == null) return false;
            Insert(data.ListSession);
            Insert(data.ListDownload);
            Insert(data.ListInfo);
            Insert(data.ListLoad);
            Insert(data.ListSearch);
            Insert(data.ListView);
            Insert(data.ListViewFlashNews);
            return true;
        }

        /// <summary>
        /// Takes over the user access rows of another installation: a row of the same client,
        /// contact and object is updated, any other row is added.
        /// </summary>
        public bool ImportObjUserAccessData(DataObjUserAccessDto data)
        {
            // Rows are processed one by one, and an UPDATE or INSERT that fails stops the loop and
            // leaves the rows before it saved.
            if (data == null || data.ObjUserAccess == null) return false;
            foreach (var access in data.ObjUserAccess)
            {
                // Matches on client, contact and object, and copies every field from the incoming
                // row, Hide included.
                var updated = _dbConnection.Execute(@"UPDATE UNDA_Data_Obj_UserAccess SET [Load] = @Load, Date_Load = @Date_Load,
 [View] = @View, Date_View = @Date_View, Download = @Download, Date_Download = @Date_Download, Confirmed = @Confirmed,
 Date_Confirmed = @Date_Confirmed, Hide = @Hide, Date_Modified = @Date_Modified, UserID_Modified = @UserID_Modified
 WHERE fk_CORE_Base_Client_id = @fk_CORE_Base_Client_id AND fk_CONT_Data_Contact_id = @fk_CONT_Data_Contact_id AND fk_UNDA_Data_Obj_id = @fk_UNDA_Data_Obj_id", access);
                // Zero affected rows means no row with that key exists yet, so the row is inserted
                // with its own creation fields.
                if (updated == 0)
                {
                    _dbConnection.Execute(@"INSERT INTO UNDA_Data_Obj_UserAccess (fk_CORE_Base_Client_id, fk_CONT_Data_Contact_id, fk_UNDA_Data_Obj_id,
 [Load], Date_Load, [View], Date_View, Download, Date_Download, Confirmed, Date_Confirmed, Hide, Date_Created, UserID_Created, Date_Modified, UserID_Modified)
 VALUES (@fk_CORE_Base_Client_id, @fk_CONT_Data_Contact_id, @fk_UNDA_Data_Obj_id, @Load, @Date_Load, @View, @Date_View, @Download, @Date_Download,
 @Confirmed, @Date_Confirmed, @Hide, @Date_Created, @UserID_Created, @Date_Modified, @UserID_Modified)", access);
                }
            }
            return true;
        }
        #endregion

        #region CU Setting
        public string GetCUSetting(string cukey)
        {
            // Returns null when no row has that key.
            return _dbConnection.ExecuteScalar<string>("SELECT cu_value FROM cu_Settings WHERE cu_key = @cukey", new { cukey });
        }
        #endregion

        #region AD User
        /// <summary>
        /// A directory user by its account name in the domain, added or updated, with a relation
        /// to each group of the domain that it is a member of.
        /// </summary>
        public int SaveAdUser(AdUserDto user, int domainId, int clientId, int userId)
        {
            var args = new { user.sAMAccountName, user.distinguishedName, user.objectCategory, user.email, user.giveName, user.sn, user.mailNickname, user.name, domainId, clientId, userId };
            // A user is known by client, domain and account name; the other fields can change
            // between imports.
            var id = _dbConnection.ExecuteScalar<int?>("SELECT CONT_Data_ADUsers_id FROM CONT_Data_ADUsers WHERE fk_CORE_Base_Client_id = @clientId AND fk_CONT_Data_ADDomain_id = @domainId AND sAMAccountName = @sAMAccountName", args);
            // Updating also sets Hide back to 0, so a user hidden by AdGroupUserDelete becomes
            // visible again when the directory lists it once more.
            if (id.HasValue)
                _dbConnection.Execute(@"UPDATE CONT_Data_ADUsers SET distinguishedName = @distinguishedName, objectCategory = @objectCategory, email = @email, giveName = @giveName,
 sn = @sn, mailNickname = @mailNickname, name = @name, Hide = 0, Date_Modified = GETDATE(), UserID_Modified = @userId WHERE CONT_Data_ADUsers_id = @id", new { user.distinguishedName, user.objectCategory, user.email, user.giveName, user.sn, user.mailNickname, user.name, userId, id });
            else
                id = _dbConnection.ExecuteScalar<int>(@"INSERT INTO CONT_Data_ADUsers (fk_CORE_Base_Client_id, fk_CONT_Data_ADDomain_id, sAMAccountName, distinguishedName, objectCategory, email, giveName, sn, mailNickname, name, Hide, Date_Created, UserID_Created)
 VALUES (@clientId, @domainId, @sAMAccountName, @distinguishedName, @objectCategory, @email, @giveName, @sn, @mailNickname, @name, 0, GETDATE(), @userId); SELECT SCOPE_IDENTITY()", args);
            // A group id of 0 marks the relation as a user membership. Relations are added only
            // for groups that are already saved, so groups have to be saved before their users.
            SaveRelations(user.memberOf, 0, id.Value, domainId, clientId, userId);
            return id.Value;
        }

        public int SaveAdGroup(AdGroupDto group, int domainId, int clientId, int userId)
        {
            var args = new { group.sAMAccountName, group.distinguishedName, group.objectCategory, group.cn, group.name, domainId, clientId, userId };
            // Looked up like users; an updated group is made visible again through Hide = 0.
            var id = _dbConnection.ExecuteScalar<int?>("SELECT CONT_Data_ADGroup_id FROM CONT_Data_ADGroup WHERE fk_CORE_Base_Client_id = @clientId AND fk_CONT_Data_ADDomain_id = @domainId AND sAMAccountName = @sAMAccountName", args);
            if (id.HasValue)
                _dbConnection.Execute(@"UPDATE CONT_Data_ADGroup SET distinguishedName = @distinguishedName, objectCategory = @objectCategory, cn = @cn, name = @name, Hide = 0,
 Date_Modified = GETDATE(), UserID_Modified = @userId WHERE CONT_Data_ADGroup_id = @id", new { group.distinguishedName, group.objectCategory, group.cn, group.name, userId, id });
            else
                id = _dbConnection.ExecuteScalar<int>(@"INSERT INTO CONT_Data_ADGroup (fk_CORE_Base_Client_id, fk_CONT_Data_ADDomain_id, sAMAccountName, distinguishedName, objectCategory, cn, name, Hide, Date_Created, UserID_Created)
 VALUES (@clientId, @domainId, @sAMAccountName, @distinguishedName, @objectCategory, @cn, @name, 0, GETDATE(), @userId); SELECT SCOPE_IDENTITY()", args);
            // Memberships are not stored here; SaveAdGroupRelation adds them once the parent
            // groups exist.
            return id.Value;
        }

        /// <summary>
        /// The id of the domain of that name, added where it is new.
        /// </summary>
        public int SaveGetAdDomain(int domainId, int clienId, int userId, string domainName)
        {
            var args = new { domainId, clienId, userId, domainName };
            // Matches within the client either by id or by name, so a domainId of 0 with a known
            // name returns the saved domain. The insert ignores domainId and returns the new
            // identity.
            return _dbConnection.ExecuteScalar<int?>("SELECT CONT_Data_ADDomain_id FROM CONT_Data_ADDomain WHERE fk_CORE_Base_Client_id = @clienId AND (CONT_Data_ADDomain_id = @domainId OR Name = @domainName)", args)
                ?? _dbConnection.ExecuteScalar<int>("INSERT INTO CONT_Data_ADDomain (fk_CORE_Base_Client_id, Name, Hide, Date_Created, UserID_Created) VALUES (@clienId, @domainName, 0, GETDATE(), @userId); SELECT SCOPE_IDENTITY()", args);
        }

        /// <summary>
        /// Nests the group in each group of the domain that it is a member of.
        /// </summary>
        public void SaveAdGroupRelation(AdGroupDto adGroupDto, int domainId, int clientId, int userId)
        {
            // A group that has not been saved through SaveAdGroup yields null and gets no
            // relations.
            var groupId = _dbConnection.ExecuteScalar<int?>("SELECT CONT_Data_ADGroup_id FROM CONT_Data_ADGroup WHERE fk_CORE_Base_Client_id = @clientId AND fk_CONT_Data_ADDomain_id = @domainId AND sAMAccountName = @sAMAccountName",
                new { clientId, domainId, adGroupDto.sAMAccountName });
            // A user id of 0 marks these rows as group-in-group relations.
            if (groupId.HasValue) SaveRelations(adGroupDto.memberOf, groupId.Value, 0, domainId, clientId, userId);
        }

        /// <summary>
        /// A relation row for each distinguished name of memberOf that names a group of the
        /// domain: the parent group, and the member group or user.
        /// </summary>
        private void SaveRelations(List<string> memberOf, int groupId, int adUserId, int domainId, int clientId, int userId)
        {
            // A null memberOf adds nothing.
            foreach (var dn in memberOf ?? new List<string>())
            {
                // The SELECT inserts one row only when a group with that distinguished name exists
                // in the domain, so a name from another domain or an unsaved group is dropped. NOT
                // EXISTS skips a pair that already has a visible row, so repeated runs add nothing
                // new.
                _dbConnection.Execute(@"INSERT INTO CONT_Data_ADUserGroupRelation (fk_CORE_Base_Client_id, fk_CONT_Data_ADGroup_id_Parent, fk_CONT_Data_ADGroup_id, fk_CONT_Data_ADUsers_id, ADReference, Hide, Date_Created, UserID_Created)
 SELECT @clientId, g.CONT_Data_ADGroup_id, @groupId, @adUserId, @dn, 0, GETDATE(), @userId FROM CONT_Data_ADGroup g
 WHERE g.fk_CORE_Base_Client_id = @clientId AND g.fk_CONT_Data_ADDomain_id = @domainId AND g.distinguishedName = @dn AND NOT EXISTS (SELECT 1 FROM CONT_Data_ADUserGroupRelation r
 WHERE r.fk_CONT_Data_ADGroup_id_Parent = g.CONT_Data_ADGroup_id AND r.fk_CONT_Data_ADGroup_id = @groupId AND r.fk_CONT_Data_ADUsers_id = @adUserId AND r.Hide = 0)",
                    new { clientId, domainId, groupId, adUserId, dn, userId });
            }
        }

        /// <summary>
        /// The users and groups that the directory no longer holds are hidden, with their
        /// relations.
        /// </summary>
        public void AdGroupUserDelete(int clientId, int domainId, int userId, List<int> adUsers, List<int> adGroups)
        {
            var args = new { clientId, domainId, userId, adUsers, adGroups };
            // Ids are checked against client and domain, so ids from another domain are left
            // alone; an empty list hides nothing.
            _dbConnection.Execute("UPDATE CONT_Data_ADUsers SET Hide = 1, Date_Modified = GETDATE(), UserID_Modified = @userId WHERE fk_CORE_Base_Client_id = @clientId AND fk_CONT_Data_ADDomain_id = @domainId AND CONT_Data_ADUsers_id IN @adUsers", args);
            _dbConnection.Execute("UPDATE CONT_Data_ADGroup SET Hide = 1, Date_Modified = GETDATE(), UserID_Modified = @userId WHERE fk_CORE_Base_Client_id = @clientId AND fk_CONT_Data_ADDomain_id = @domainId AND CONT_Data_ADGroup_id IN @adGroups", args);
            // Hides every relation in which a listed user or group appears, whether as the member
            // or as the parent.
            _dbConnection.Execute(@"UPDATE CONT_Data_ADUserGroupRelation SET Hide = 1, Date_Modified = GETDATE(), UserID_Modified = @userId WHERE fk_CORE_Base_Client_id = @clientId
 AND (fk_CONT_Data_ADUsers_id IN @adUsers OR fk_CONT_Data_ADGroup_id IN @adGroups OR fk_CONT_Data_ADGroup_id_Parent IN @adGroups)", args);
        }

        public Dictionary<int, string> ListUsers(int clientId, int domainId)
        {
            // Keyed by id, the listing holds only visible users, and a NULL Hide counts as
            // visible.
            return _dbConnection.Query("SELECT CONT_Data_ADUsers_id AS Id, name FROM CONT_Data_ADUsers WHERE fk_CORE_Base_Client_id = @clientId AND fk_CONT_Data_ADDomain_id = @domainId AND COALESCE(Hide, 0) = 0",
                new { clientId, domainId }).ToDictionary(r => (int)r.Id, r => (string)r.name);
        }

        public Dictionary<int, string> ListGroups(int clientId, int domainId)
        {
            return _dbConnection.Query("SELECT CONT_Data_ADGroup_id AS Id, name FROM CONT_Data_ADGroup WHERE fk_CORE_Base_Client_id = @clientId AND fk_CONT_Data_ADDomain_id = @domainId AND COALESCE(Hide, 0) = 0",
                new { clientId, domainId }).ToDictionary(r => (int)r.Id, r => (string)r.name);
        }
        #endregion

        /// <summary>
        /// objIds is a comma separated list; what is no number is skipped.
        /// </summary>
        public List<DataObjUserAccess> GetUserAccesses(int clientId, string objIds)
        {
            // Zero is dropped along with text that is not a number: "12, x,0,7" gives 12 and 7.
            var ids = (objIds ?? "").Split(',').Select(s => { int i; return int.TryParse(s.Trim(), out i) ? i : 0; }).Where(i => i != 0).ToList();
            // With no usable ids the query is not run at all.
            if (!ids.Any()) return new List<DataObjUserAccess>();
            return _dbConnection.Query<DataObjUserAccess>(
                "SELECT * FROM UNDA_Data_Obj_UserAccess WHERE fk_CORE_Base_Client_id = @clientId AND fk_UNDA_Data_Obj_id IN @ids",
                new { clientId, ids }).ToList();
        }

        /// <summary>
        /// The CU object that an imported front-end page or file was mapped to (ImportObjectXml
        /// SaveMapping), 0 when there is none.
        /// </summary>
        public int GetObjIdByFrontendId(int clientId, string frontendId)
        {
            // Hidden mappings are ignored, so after CleanUpFrontendMapping this returns 0 for that
            // object.
            return _dbConnection.ExecuteScalar<int?>(
                "SELECT fk_UNDA_Data_Obj_id FROM UNDA_Data_Obj_Frontend_Mapping WHERE fk_CORE_Base_Client_id = @clientId AND fk_UNDA_Data_Obj_id_frontend = @frontendId AND Hide = 0",
                new { clientId, frontendId }) ?? 0;
        }

        /// <summary>
        /// Once the properties of a page are saved on the CU side, its front-end mapping is done.
        /// </summary>
        public void CleanUpFrontendMapping(int clientId, int objId)
        {
            // Hides every mapping of the object in the client rather than deleting it.
            _dbConnection.Execute("UPDATE UNDA_Data_Obj_Frontend_Mapping SET Hide = 1 WHERE fk_CORE_Base_Client_id = @clientId AND fk_UNDA_Data_Obj_id = @objId",
                new { clientId, objId });
        }

        public void CleanBeforeImport(int clientId, int parentObjid) { throw new NotImplementedException("CleanBeforeImport"); }
        public void UpdateLastUser(int pageId, int lastUserId)
        {
            // Stamps the page with the user and the database server time.
            _dbConnection.Execute("UPDATE OBJ SET last_user = @lastUserId, modified = GETDATE() WHERE obj_id = @pageId", new { pageId, lastUserId });
        }
    }
}
