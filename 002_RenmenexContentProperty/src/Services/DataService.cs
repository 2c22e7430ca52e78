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
    /// CU database. Methods whose tables and rules the code does not show throw
    /// NotImplementedException.
    /// </summary>
    public class DataService : IDataService
    {
        private readonly IDbConnection _dbConnection;

        public DataService(IDbConnection dbConnection)
        {
            _dbConnection = dbConnection;
        }

        #region Sync
        public List<SyncDto> ExportCode() { throw new NotImplementedException("ExportCode"); }
        public List<SyncDto> ExportBase() { throw new NotImplementedException("ExportBase"); }
        public List<SyncDto> ExportContact() { throw new NotImplementedException("ExportContact"); }
        #endregion

        #region Published
        public PageAccessDto PublishListData(int listId, int detailId) { throw new NotImplementedException("PublishListData"); }
        public PageAccessDto PublishObjData(int rootObjId) { throw new NotImplementedException("PublishObjData"); }
        public ObjFullPropertyDto PublishObjFullData(int objId) { return PublishObjFullData(objId, false); }
        public ObjFullPropertyDto PublishObjFullData(int objId, bool exportXml) { throw new NotImplementedException("PublishObjFullData"); }
        public List<DataPublishListDocument> PublishDocumentList(int clientId, int objId) { throw new NotImplementedException("PublishDocumentList"); }
        public bool PublishStatus(int dataId, CommandStatus status) { throw new NotImplementedException("PublishStatus"); }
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
            return _dbConnection.Query<PageContentItem>(@"SELECT o.obj_id AS ObjId, o.objname AS PageName, COALESCE(l.ContentTitle, l.ContentName, lp.Title) AS Title,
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
        public List<int> LoadRelatedPages(int pageObjId) { throw new NotImplementedException("LoadRelatedPages"); }
        #endregion

        #region Sync Data
        public int SyncBaseCode() { throw new NotImplementedException("SyncBaseCode"); }
        public bool ImportTrackData(TrackingDataDto data) { throw new NotImplementedException("ImportTrackData"); }

        /// <summary>
        /// Takes over the user access rows of another installation: a row of the same client,
        /// contact and object is updated, any other row is added.
        /// </summary>
        public bool ImportObjUserAccessData(DataObjUserAccessDto data)
        {
            if (data == null || data.ObjUserAccess == null) return false;
            foreach (var access in data.ObjUserAccess)
            {
                var updated = _dbConnection.Execute(@"UPDATE UNDA_Data_Obj_UserAccess SET [Load] = @Load, Date_Load = @Date_Load,
 [View] = @View, Date_View = @Date_View, Download = @Download, Date_Download = @Date_Download, Confirmed = @Confirmed,
 Date_Confirmed = @Date_Confirmed, Hide = @Hide, Date_Modified = @Date_Modified, UserID_Modified = @UserID_Modified
 WHERE fk_CORE_Base_Client_id = @fk_CORE_Base_Client_id AND fk_CONT_Data_Contact_id = @fk_CONT_Data_Contact_id AND fk_UNDA_Data_Obj_id = @fk_UNDA_Data_Obj_id", access);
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
            return _dbConnection.ExecuteScalar<string>("SELECT cu_value FROM cu_Settings WHERE cu_key = @cukey", new { cukey });
        }
        #endregion

        #region AD User
        public int SaveAdUser(AdUserDto user, int domainId, int clientId, int userId) { throw new NotImplementedException("SaveAdUser"); }
        public int SaveAdGroup(AdGroupDto group, int domainId, int clientId, int userId) { throw new NotImplementedException("SaveAdGroup"); }
        public int SaveGetAdDomain(int domainId, int clienId, int userId, string domainName) { throw new NotImplementedException("SaveGetAdDomain"); }
        public void SaveAdGroupRelation(AdGroupDto adGroupDto, int domainId, int clientId, int userId) { throw new NotImplementedException("SaveAdGroupRelation"); }
        public void AdGroupUserDelete(int clientId, int domainId, int userId, List<int> adUsers, List<int> adGroups) { throw new NotImplementedException("AdGroupUserDelete"); }
        public Dictionary<int, string> ListUsers(int clientId, int domainId) { throw new NotImplementedException("ListUsers"); }
        public Dictionary<int, string> ListGroups(int clientId, int domainId) { throw new NotImplementedException("ListGroups"); }
        #endregion

        /// <summary>
        /// objIds is a comma separated list; what is no number is skipped.
        /// </summary>
        public List<DataObjUserAccess> GetUserAccesses(int clientId, string objIds)
        {
            var ids = (objIds ?? "").Split(',').Select(s => { int i; return int.TryParse(s.Trim(), out i) ? i : 0; }).Where(i => i != 0).ToList();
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
            return _dbConnection.ExecuteScalar<int?>(
                "SELECT fk_UNDA_Data_Obj_id FROM UNDA_Data_Obj_Frontend_Mapping WHERE fk_CORE_Base_Client_id = @clientId AND fk_UNDA_Data_Obj_id_frontend = @frontendId AND Hide = 0",
                new { clientId, frontendId }) ?? 0;
        }

        /// <summary>
        /// Once the properties of a page are saved on the CU side, its front-end mapping is done.
        /// </summary>
        public void CleanUpFrontendMapping(int clientId, int objId)
        {
            _dbConnection.Execute("UPDATE UNDA_Data_Obj_Frontend_Mapping SET Hide = 1 WHERE fk_CORE_Base_Client_id = @clientId AND fk_UNDA_Data_Obj_id = @objId",
                new { clientId, objId });
        }

        public void CleanBeforeImport(int clientId, int parentObjid) { throw new NotImplementedException("CleanBeforeImport"); }
        public void UpdateLastUser(int pageId, int lastUserId)
        {
            _dbConnection.Execute("UPDATE OBJ SET last_user = @lastUserId, modified = GETDATE() WHERE obj_id = @pageId", new { pageId, lastUserId });
        }
    }
}
