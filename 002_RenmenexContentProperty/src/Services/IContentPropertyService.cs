/*
 * Declares content-property operations: access-right checks; reads of the property basic,
 * structure and detail; value and settings lookups; history logging; saving and deleting object
 * contents; publish documents and pages; calendar import; and sync checks.
 */
namespace Renmenex.ContentProperty.Services
{
    using Dto;
    using Domain.Base;
    using Domain.Dto;
    using Domain.Xml;
    using Services.Dto;
    using System.Collections.Generic;

    public interface IContentPropertyService
    {
        bool CheckObjAcessRights(CheckObjAcessRightCommand command);

        /// <summary>
        /// The basic read returns a single PropertyBasic, and the structure and detail reads return
        /// lists. SetDetailValues returns void and takes the same List&lt;PropertyDetail&gt; type
        /// that the detail read returns.
        /// </summary>
        PropertyBasic GetPropertyBasicById(GetPropertyBasicByIdCommand command);
        List<PropertyStructure> GetPropertyStructureByBasic(GetPropertyStructureByBasicCommand command);
        List<PropertyDetail> GetPropertyDetailByStructure(GetPropertyDetailByStructureCommand command);
        void SetDetailValues(SetDetailValuesCommand command, List<PropertyDetail> propertyDetails);

        List<ContentPropertyValueDto> GetContentPropertyValues(GetContentPropertyValueCommand command, Domain.Code.FieldKey fieldKey);
        ContentObjValueDto GetContentObjValues(GetContentObjValueCommand command);
        List<DetailDefaultValuesDto> GetDetailDefaultValuesByIds(List<int> ids);
        List<ContentSettingsDto> GetContentSettings(int clientId, int contentPropertiesId);
        List<ContentSettingsDto> GetContentSettingsByObject(GetContentSettingsByObjectCommand command);
        /// <summary>
        /// Returns an int, the same type as the historyLogId parameter of SaveObjContentProperties,
        /// SaveObjContents and SavePublishListPage.
        /// </summary>
        int InsertHistoryLog(int objPageId, int userId);
        int SavePublishDocument(PublishListDocumentDto dto);
        List<PublishListDocumentDto> GetPublishDocumentToSync(int clientId, List<int> objIdDocument);
        void SaveProperties(SaveObjContentPropertiesCommand command);
        ResultList<PublishListDocumentDto> GetByCriteria(GetPublishDocumentByCriteriaCommand command);
        PublishListDocumentDto GetById(GetDocumentByIdCommand command);
        int SaveObjContentProperties(SaveObjContentPropertiesCommand command, int historyLogId);
        /// <summary>
        /// objContentPropertiesId is an int, the type SaveObjContentProperties returns, and
        /// historyLogId is passed beside it.
        /// </summary>
        void SaveObjContents(SaveObjContentPropertiesCommand command, int objContentPropertiesId, int historyLogId);
        void DeleteObjContentByObjIds(DeleteObjContentByObjIdCommand command);
        int InsertBaseContent(InsertBaseContentCommand command);
        bool SaveObjUserAccess(int objId, int clientId, int userId);
        /// <summary>
        /// clientId defaults to 0 when the caller omits it.
        /// </summary>
        bool AllowLoadPanelContacts(int objId, int clientId = 0);
        bool ImportCalendarContent(ImportCalendarContentCommand command);
        /// <summary>
        /// Returns one list and reports total through an out parameter, which the implementation
        /// must assign before any normal return.
        /// </summary>
        List<ViewConfirmContact> GetViewConfirmContact(ViewConfirmContactCriteria criteria, out int total);
        int CheckDuplicateContentProperty(CheckDuplicateContentPropertyCommand command);
        bool CheckObjPropIsSaved(int objId, int clientId);
        void SavePublishListPage(SaveObjContentPropertiesCommand command, int historyLogId);
        void UpdatePublishListPageDetailPathToPublish(int clientId, int contactId, int pageId);
        void SaveContentPropertyLanguage(SaveContentPropertyLanguageCommand command);
        List<StructureDetailDto> GetStructureDetails(int basicId);
        void CopyPropertiesForFrontend(CopyContentPropertyCommand commandCopy);
        void InsertLogSyncBase(int contactId);
        bool CheckAllowSync();
        List<int> DeleteByMeetingPlace(int clientId, int meetingPlaceId);
    }
}
