/*
 * Declares data exchange operations: sync exports, published list, object and document data with a
 * status report, and content page loads. It also covers imports of tracking and access data, a CU
 * setting lookup, saving and deleting AD users, groups and domains, and frontend id mapping and
 * cleanup.
 */
namespace Renmenex.ContentProperty.Services
{
    using Domain.Dto;
    using System.Collections.Generic;
    using Services.Dto;
    using Domain.Data;

    /// <summary>
    /// Ready is 0, so default(CommandStatus) is Ready. The rest follow as Sent 1, Waiting 2,
    /// Finished 3 and Error 4.
    /// </summary>
    public enum CommandStatus
    {
        Ready = 0,
        Sent,
        Waiting,
        Finished,
        Error
    }
    public interface IDataService
    {
        #region Sync
        List<SyncDto> ExportCode();
        List<SyncDto> ExportBase();
        List<SyncDto> ExportContact();
        #endregion

        #region Published

        PageAccessDto PublishListData(int listId, int detailId);
        PageAccessDto PublishObjData(int rootObjId);

        /// <summary>
        /// The second overload adds an exportXml flag, and both overloads return
        /// ObjFullPropertyDto.
        /// </summary>
        ObjFullPropertyDto PublishObjFullData(int objId);
        ObjFullPropertyDto PublishObjFullData(int objId, bool exportXml);
        List<DataPublishListDocument> PublishDocumentList(int clientId, int objId);
        bool PublishStatus(int dataId, CommandStatus status);
        string GetPublishZip(int dataId);

        #endregion

        #region Content

        List<ContentPageDto> LoadContentPageList(int objId, int clientId, int objClassId);

        List<PageContentItem> LoadContentPageListWithAllProperties(int objId, int clientId, int objClassId, int contactId, int languageId);

        List<int> LoadRelatedPages(int pageObjId);

        #endregion

        #region Sync Data
        int SyncBaseCode();
        bool ImportTrackData(TrackingDataDto data);
        bool ImportObjUserAccessData(DataObjUserAccessDto data);
        #endregion

        #region CU Setting

        string GetCUSetting(string cukey);

        #endregion

        #region AD User
        int SaveAdUser(AdUserDto user, int domainId, int clientId, int userId);
        int SaveAdGroup(AdGroupDto group, int domainId, int clientId, int userId);
        int SaveGetAdDomain(int domainId, int clienId, int userId, string domainName);
        void SaveAdGroupRelation(AdGroupDto adGroupDto, int domainId, int clientId, int userId);
        /// <summary>
        /// Takes AD user ids and AD group ids as two separate int lists.
        /// </summary>
        void AdGroupUserDelete(int clientId, int domainId, int userId, List<int> adUsers, List<int> adGroups);
        /// <summary>
        /// Both list methods return dictionaries keyed by int, so each key appears at most once per
        /// result.
        /// </summary>
        Dictionary<int, string> ListUsers(int clientId, int domainId);
        Dictionary<int, string> ListGroups(int clientId, int domainId);
        #endregion
        /// <summary>
        /// objIds arrives as a single string, unlike the int lists taken elsewhere.
        /// </summary>
        List<DataObjUserAccess> GetUserAccesses(int clientId, string objIds);

        int GetObjIdByFrontendId(int clientId, string frontendId);

        void CleanUpFrontendMapping(int clientId, int objId);
        void CleanBeforeImport(int clientId, int parentObjid);
        void UpdateLastUser(int pageId, int lastUserId);
    }
}
