/*
 * Fills web UI property detail rows with their values, data sources and default values, maps field
 * DTOs onto a content value record, and builds delimited id strings from field contents.
 * SetDetailValues drives the detail path. For each detail it loads values, from XML when the
 * intranet setting is on and from GetContentPropertyValues otherwise. It then attaches code data
 * sources, field-specific contact, origin and right sources, and finally default values.
 * SavePropertiesIntoXml runs only in intranet mode: it loads or creates the full XML property,
 * merges the mapped field data into it and writes it back. GetContentIds, GetContents, JoinRights
 * and CorrectAccessRights turn a field's contents into id strings.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Dapper;
using Renmenex.ContentProperty.Domain;
using Renmenex.ContentProperty.Domain.Dto;
using Renmenex.ContentProperty.Domain.Base;
using Renmenex.ContentProperty.Domain.Code;
using Renmenex.ContentProperty.Domain.Xml;
using Renmenex.ContentProperty.Services.Dto;
using System.Data;
using Renmenex.ContentProperty.Domain.Setting;

namespace Renmenex.ContentProperty.Services
{
    public partial class ContentPropertyService : IContentPropertyService
    {
        #region Web UI
        #region Detail
        /// <summary>
        /// Picks extra data sources by field key, with three groups. Person and rights-user fields
        /// get group types and contacts from the command. Origin fields get group types, origins
        /// freshly queried from the base service, and contact logins. The rights-user-group field
        /// gets group types, the rights list and contacts. Any other key leaves the detail
        /// unchanged. For the matched keys, command.ContactDataSources must be set.
        /// </summary>
        private void SetDetailDataSources(SetDetailValuesCommand command, PropertyDetail detail)
        {
            if (detail.PropertyFieldKey == FieldKey.CoFi_Author ||
                detail.PropertyFieldKey == FieldKey.CoFi_Publisher ||
                detail.PropertyFieldKey == FieldKey.CoFi_Responsible ||
                detail.PropertyFieldKey == FieldKey.CoFi_RightsUserGroupRoleBased ||
                detail.PropertyFieldKey == FieldKey.CoFi_RightsUserContent ||
                detail.PropertyFieldKey == FieldKey.CoFi_InvitedPerson ||
                detail.PropertyFieldKey == FieldKey.CoFi_OptionalPerson)
            {
                detail.GroupTypeDataSource = command.ContactDataSources.GroupTypes;
                detail.ContactDataSource = command.ContactDataSources.Contacts;
            }
            else if (detail.PropertyFieldKey == FieldKey.CoFi_ContentOrigin ||
                     detail.PropertyFieldKey == FieldKey.CoFi_ContentOrigin_Pending)
            {
                // The origin query runs once for every origin detail in the list; the results are
                // not shared between details.
                var contentOrigins = _baseContentPropertyService.GetContentOrigins(new GetBaseContentPropertyCommand
                {
                    ClientId = command.ClientId,
                    ContactId = command.ContactId,
                    LanguageId = command.LanguageId,
                    ObjWebId = command.ObjWebId
                });
                var dataSource = _baseContentPropertyService.MakeContentPropertyDataSource(contentOrigins, PropertyContentType.Origin);

                detail.GroupTypeDataSource = command.ContactDataSources.GroupTypes;
                detail.OriginDataSource = dataSource;
                detail.ContactLoginDataSource = command.ContactDataSources.ContactLogins;
            }
            else if (detail.PropertyFieldKey == FieldKey.CoFi_RightsUserGroup)
            {
                detail.GroupTypeDataSource = command.ContactDataSources.GroupTypes;
                detail.RightDataSource = _baseContentPropertyService.GetRights(command.ClientId, command.LanguageId);
                //The same with Author, Publisher, Responsible. But this fields not have DataSource
                detail.ContactDataSource = command.ContactDataSources.Contacts;
            }
        }

        /// <summary>
        /// A null list does nothing. For each detail the steps run in a fixed order: values, code
        /// data source, field-specific sources, then default values. The defaults step reads the
        /// Values assigned first, so moving it earlier would leave defaults unloaded.
        /// </summary>
        public void SetDetailValues(SetDetailValuesCommand propCommand, List<PropertyDetail> propertyDetails)
        {
            if (propertyDetails != null)
            {
                // Built once outside the loop and reused as the code-lookup command for every
                // detail.
                var codeCommand = new GetCodeContentPropertyCommand
                {
                    ClientId = propCommand.ClientId,
                    ObjWebId = propCommand.ObjWebId,
                    LanguageId = propCommand.LanguageId
                };
                propertyDetails.ForEach(p =>
                {
                    // Evaluated again for each detail, using the command's client id, so all
                    // details of one call follow the same branch only if that setting does not
                    // change mid-loop.
                    if (SettingHelper.IsIntranetEnvironmentRunning(propCommand.ClientId))
                    {
                        p.Values = XmlContentHelper.GetContentPropertyValues(_baseContentPropertyService, propCommand, p.PropertyFieldKey, p.ContactLoginRole);
                    }
                    else
                    {
                        // A fresh value command is created per detail. It carries the object, file
                        // and image ids and the selection-definition flag, which the XML branch
                        // does not copy here.
                        var valCommand = new GetContentPropertyValueCommand
                        {
                            ClientId = propCommand.ClientId,
                            ObjId = propCommand.ObjId,
                            FilesId = propCommand.FilesId,
                            ImagesId = propCommand.ImagesId,
                            ObjWebId = propCommand.ObjWebId,
                            LanguageId = propCommand.LanguageId,
                            IsSelectionDefinition = propCommand.IsSelectionDefinition
                        };
                        p.Values = GetContentPropertyValues(valCommand, p.PropertyFieldKey);
                    }
                    // Assigned for every detail, whatever its field key, before the field-specific
                    // sources are added.
                    p.DataSource = _baseContentPropertyService.GetCodeContentProperties(codeCommand, p.PropertyFieldKey);
                    SetDetailDataSources(propCommand, p);
                    SetDetailDefaultValue(p);
                });
            }
        }

        /// <summary>
        /// Applies only to a non-null detail with a positive Id and one of the listed content type,
        /// origin, project, theme, dossier, tag or meeting place keys. The pending variants are
        /// included, except for meeting place.
        /// </summary>
        private void SetDetailDefaultValue(PropertyDetail detail)
        {
            if (detail != null && detail.Id > 0 &&
                (
                 detail.PropertyFieldKey == FieldKey.CoFi_ContentType ||
                 detail.PropertyFieldKey == FieldKey.CoFi_ContentType_Pending ||
                 detail.PropertyFieldKey == FieldKey.CoFi_ContentOrigin ||
                 detail.PropertyFieldKey == FieldKey.CoFi_ContentOrigin_Pending ||
                 detail.PropertyFieldKey == FieldKey.CoFi_ContentProject ||
                 detail.PropertyFieldKey == FieldKey.CoFi_ContentProject_Pending ||
                 detail.PropertyFieldKey == FieldKey.CoFi_ContentTheme ||
                 detail.PropertyFieldKey == FieldKey.CoFi_ContentTheme_Pending ||
                 detail.PropertyFieldKey == FieldKey.CoFi_ContentDossier ||
                 detail.PropertyFieldKey == FieldKey.CoFi_ContentDossier_Pending ||
                 detail.PropertyFieldKey == FieldKey.CoFi_ContentTag ||
                 detail.PropertyFieldKey == FieldKey.CoFi_ContentTag_Pending ||
                 detail.PropertyFieldKey == FieldKey.CoFi_ContentMeetingPlace
                ))
            {
                //Set default values
                var ids = detail.Values != null && detail.Values.Any() ? detail.Values.Select(v => v.DetailDefaultValuesId).ToList() : null;
                // The id list keeps one entry per value in value order, duplicates included. When
                // Values is null or empty, null is passed instead of an empty list.
                detail.DetailDefaultValues = GetDetailDefaultValuesByIds(ids);
            }
        }
        #endregion
        #endregion

        #region Data mapping
        /// <summary>
        /// Runs the sync-base log procedure for the given contact. Any exception is caught and
        /// discarded, so the caller gets no sign of failure.
        /// </summary>
        public void InsertLogSyncBase(int contactId)
        {
            try
            {
                _dbConnection.Execute("udsp_UNDA_Log_Insert_SyncBase", new { QST_ContactId = contactId }, commandType: CommandType.StoredProcedure);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Reads the procedure's single scalar as a bool. Any exception makes the method return
        /// false, so sync is reported as not allowed.
        /// </summary>
        public bool CheckAllowSync()
        {
            try
            {
                return _dbConnection.ExecuteScalar<Boolean>("udsp_UNDA_Log_CheckToAllowSync", null, commandType: CommandType.StoredProcedure);
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Returns null for a null or empty list. Otherwise it creates one record and copies each
        /// DTO's typed value into the property matching its field key. Keys not listed are ignored.
        /// If a key repeats, the last DTO wins.
        /// </summary>
        private ContentObjValueDto MakeContentObjPropertyData(List<FieldDto> dtos)
        {
            ContentObjValueDto data = null;
            if (dtos != null && dtos.Any())
            {
                data = new ContentObjValueDto();
                dtos.ForEach(dto =>
                {
                    switch (dto.FieldKey)
                    {
                        case FieldKey.CoFi_ContentName:
                            data.ContentName = dto.StringValue;
                            break;
                        case FieldKey.CoFi_Version:
                            // A value that cannot be parsed leaves versionValue at 0, so Version
                            // becomes 0. For example "3" gives 3, while "abc" or null gives 0.
                            int versionValue;
                            int.TryParse(dto.StringValue, out versionValue);
                            data.Version = versionValue;
                            break;
                        case FieldKey.CoFi_ContentFreeMeetingPlace:
                            data.FreeMeetingPlace = dto.StringValue;
                            break;
                        // The id, boolean and date cases copy IntValue, BooleanValue or
                        // DateTimeValue as they are; only Version is converted from a string.
                        case FieldKey.CoFi_EditorStatus:
                            data.EditorContentStatusId = dto.IntValue;
                            break;
                        case FieldKey.CoFi_ContentStatus:
                            data.ContentStatusId = dto.IntValue;
                            break;
                        case FieldKey.CoFi_Classification:
                            data.ContentClassificationId = dto.IntValue;
                            break;
                        case FieldKey.CoFi_Priority:
                            data.ContentPriorityId = dto.IntValue;
                            break;
                        case FieldKey.CoFi_AppointmentType:
                            data.AppointmentTypeId = dto.IntValue;
                            break;
                        case FieldKey.CoFi_InvitationType:
                            data.AppointmentInvitationTypeId = dto.IntValue;
                            break;
                        case FieldKey.CoFi_SwitchDelete:
                            data.SwitchDelete = dto.BooleanValue;
                            break;
                        case FieldKey.CoFi_SwitchArchive:
                            data.SwitchArchive = dto.BooleanValue;
                            break;
                        case FieldKey.CoFi_ToDo_SwitchClose:
                            data.SwitchToDoClosed = dto.BooleanValue;
                            break;
                        case FieldKey.CoFi_DeleteExpired:
                            data.DeleteExpired = dto.BooleanValue;
                            break;
                        case FieldKey.CoFi_DateToDo_Closed:
                            data.DateToDoClosed = dto.DateTimeValue;
                            break;
                        case FieldKey.CoFi_Date_AppointmentFrom:
                            data.DateAppointmentFrom = dto.DateTimeValue;
                            break;
                        case FieldKey.CoFi_Date_AppointmentTo:
                            data.DateAppointmentTo = dto.DateTimeValue;
                            break;
                        case FieldKey.CoFi_DateCreate:
                            data.DatePropertyCreate = dto.DateTimeValue;
                            break;
                        case FieldKey.CoFi_DateLastModify:
                            data.DatePropertyLastModify = dto.DateTimeValue;
                            break;
                        case FieldKey.CoFi_DateLastModify_Display:
                            data.DatePropertyLastModifyDisplay = dto.DateTimeValue;
                            break;
                        case FieldKey.CoFi_DateContent:
                            data.DateContent = dto.DateTimeValue;
                            break;
                        case FieldKey.CoFi_DateValidFrom:
                            data.DateValidFrom = dto.DateTimeValue;
                            break;
                        case FieldKey.CoFi_DateValidTo:
                            data.DateValidTo = dto.DateTimeValue;
                            break;
                        case FieldKey.CoFi_DateToDo_Begin:
                            data.DateToDoBegin = dto.DateTimeValue;
                            break;
                        case FieldKey.CoFi_DateToDo_End:
                            data.DateToDoEnd = dto.DateTimeValue;
                            break;
                        case FieldKey.CoFi_DateDelete:
                            data.DateDelete = dto.DateTimeValue;
                            break;
                        case FieldKey.CoFi_DateArchive:
                            data.DateArchive = dto.DateTimeValue;
                            break;
                        default:
                            break;
                    }
                });
            }
            return data;
        }
        #endregion

        #region Update

        #region Others
        /// <summary>
        /// Runs the delete procedure for the client and meeting place. It returns the integers from
        /// the procedure's result rows, one per row, in the order they arrive.
        /// </summary>
        public List<int> DeleteByMeetingPlace(int clientId, int meetingPlaceId)
        {
            var ids = _dbConnection.Query<int>("udsp_UNDA_Delete_ByMeetingPlace",
                    new
                    {
                        QSP_ClientId = clientId,
                        QSP_MeetingPlaceId = meetingPlaceId
                    }, commandType: CommandType.StoredProcedure).ToList();

            return ids;
        }

        #endregion
        #endregion

        #region Xml
        #region Add
        /// <summary>
        /// The intranet check uses client id 0, not the command's client. propertyData may be null
        /// when the command has no fields. A missing ObjId becomes 0. When no stored property
        /// exists, a new empty one is filled instead. The field XML ids returned by the merge are
        /// needed by MakeObjContentsForXml, so the merge must run before it and both before the
        /// save.
        /// </summary>
        private void SavePropertiesIntoXml(SaveObjContentPropertiesCommand command)
        {
            if (!SettingHelper.IsIntranetEnvironmentRunning(0)) return;
            var propertyData = MakeContentObjPropertyData(command.Fields);
            var objId = command.ObjId ?? 0;
            var fullContentProperty = _xmlService.LoadProperty(objId, command.IsSelectionDefinition, command.ParentPageId) ?? new ObjFullPropertyDto();
            var fieldXmlIds = XmlContentHelper.MakePropertiesDataForXml(fullContentProperty, propertyData, command);
            MakeObjContentsForXml(fullContentProperty, command, fieldXmlIds);
            _xmlService.SavePropertyToXml(fullContentProperty, command.IsSelectionDefinition, command.ParentPageId);
        }
        #endregion

        /// <summary>
        /// For the rights-user-group field, each content becomes "id-rights" or just "id", and
        /// these are joined with "#". For example, id 5 with rights [1,2] and id 7 without rights
        /// gives "5-1,2#7"; ids are not deduplicated on this path. For other fields, distinct ids
        /// are joined with commas, so 3,3,4 gives "3,4". No matching contents gives "".
        /// </summary>
        private static string GetContentIds(FieldDto field, PropertyContentType? type = null, LoginRole? role = null)
        {
            var ids = "";
            var contents = GetContents(field, type, role);
            if (field.FieldKey == FieldKey.CoFi_RightsUserGroup)
            {
                var idAndRights = contents.Select(c => c.RightIds != null && c.RightIds.Any() ? string.Format("{0}-{1}", c.ContentId, JoinRights(c.RightIds)) : string.Format("{0}", c.ContentId)).ToList();
                ids = idAndRights.Any() ? string.Join("#", idAndRights) : "";
            }
            else
            {
                var idList = contents.Select(c => c.ContentId).Distinct().ToList();
                ids = idList.Any() ? string.Join(",", idList) : "";
            }

            return ids;
        }

        /// <summary>
        /// Returns an empty list when the field or its contents are null or empty. Contents with Id
        /// 0 are dropped. A null type or role means no filter on that attribute. Only the
        /// rights-user-group field has its AccessRights text parsed into right ids.
        /// </summary>
        private static List<ContentDto> GetContents(FieldDto field, PropertyContentType? type = null, LoginRole? role = null)
        {
            var contentDtos = new List<ContentDto>();
            if (field != null && field.Contents != null && field.Contents.Any())
            {
                // Filtering happens before the rights branch, so type and role limits apply to
                // both branches.
                var contents = field.Contents.Where(c => c.Id != 0 && (type == null || type == c.Type) && (role == null || role == c.Role)).ToList();
                if (field.FieldKey == FieldKey.CoFi_RightsUserGroup)
                {
                    contents.ForEach(c =>
                    {
                        var contentDto = new ContentDto { ContentId = c.Id, RightIds = CorrectAccessRights(c.AccessRights) };
                        contentDtos.Add(contentDto);
                    });
                }
                else
                {
                    contents.ForEach(c =>
                    {
                        var contentDto = new ContentDto { ContentId = c.Id };
                        contentDtos.Add(contentDto);
                    });
                }
            }

            return contentDtos;
        }

        /// <summary>
        /// Null or empty rights give "", otherwise the ids joined with commas, such as [1,2] giving
        /// "1,2".
        /// </summary>
        private static string JoinRights(List<int> rights)
        {
            return (rights != null && rights.Any()) ? string.Join(",", rights) : "";
        }

        /// <summary>
        /// Parses a comma-separated list and keeps positive integers in first-seen order. Pieces
        /// that fail to parse, zero, negatives and repeats are skipped. Blank or null input gives
        /// an empty list. For example "4,x,4,-1,2" gives [4,2].
        /// </summary>
        private static List<int> CorrectAccessRights(string accessRights)
        {
            List<int> ids = new List<int>();

            if (!string.IsNullOrWhiteSpace(accessRights))
            {
                var result = accessRights.Split(',');
                if (result != null && result.Any())
                {
                    foreach (var item in result)
                    {
                        var id = 0;
                        if (int.TryParse(item, out id) && id > 0 && !ids.Contains(id))
                        {
                            ids.Add(id);
                            // When 100 is accepted, every other id is removed and parsing stops,
                            // so the result is exactly [100]. For example "3,100,5" gives [100]
                            // and the 5 is never read.
                            if (id == 100)
                            {
                                ids.RemoveAll(r => r != 100);
                                break;
                            }
                        }
                    }
                }
            }

            return ids;
        }
        #endregion
    }
}
