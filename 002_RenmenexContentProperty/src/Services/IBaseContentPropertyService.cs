/*
 * Declares lookups for base content properties, expressions, contacts, logins, groups, code
 * properties, group types and rights. Its Make* members take the same list types that the Get*
 * members return and convert them to DataSourceDto lists or a GroupTypeTree list.
 */
namespace Renmenex.ContentProperty.Services
{
    using Domain.Base;
    using Domain.Dto;
    using System.Collections.Generic;

    public interface IBaseContentPropertyService
    {
        List<BaseContentProperty> GetContentTypes(GetBaseContentPropertyCommand propertyCommand);
        List<BaseContentProperty> GetContentThemes(GetBaseContentPropertyCommand propertyCommand);
        List<BaseContentProperty> GetContentMeetingPlaces(GetBaseContentPropertyCommand propertyCommand);
        List<BaseContentProperty> GetContentTags(GetBaseContentPropertyCommand propertyCommand);
        List<BaseContentProperty> GetContentProjects(GetBaseContentPropertyCommand propertyCommand);
        List<BaseContentProperty> GetContentDossiers(GetBaseContentPropertyCommand propertyCommand);
        List<BaseContentProperty> GetContentOrigins(GetBaseContentPropertyCommand propertyCommand);
        /// <summary>
        /// Unlike the typed Get* lookups, this one returns DataSourceDto items directly and takes a
        /// FieldKey alongside the command.
        /// </summary>
        List<DataSourceDto> GetBaseContentDataSource(GetBaseContentPropertyCommand propertyCommand, Domain.Code.FieldKey fieldKey);
        List<BaseContentExpressionProperty> GetContentExpressionLinks(GetBaseContentExpressionCommand command);
        List<BaseContentExpressionProperty> GetContentExpressionGlossary(GetBaseContentExpressionCommand command);
        List<ContactDto> GetContacts(GetContactCommand command);
        List<ContactLoginDto> GetContactLogins(GetContactLoginCommand command);
        List<ContactLoginGroupDto> GetContactLoginGroups(GetContactLoginGroupCommand command);
        /// <summary>
        /// This also takes a FieldKey but returns ContentPropertyValueDto items.
        /// GetCodeContentPropertyFields needs only a language id.
        /// </summary>
        List<ContentPropertyValueDto> GetCodeContentProperties(GetCodeContentPropertyCommand command, Domain.Code.FieldKey fieldKey);
        List<ContentPropertyFieldDto> GetCodeContentPropertyFields(int languageId);
        List<GroupTypeDto> GetGroupTypes(int clientId, int languageId);
        List<RightDto> GetRights(int clientId, int languageId);
        /// <summary>
        /// PropertyContentType.Basic and Dossier both equal None, so passing either one is the same
        /// call as passing None.
        /// </summary>
        List<DataSourceDto> MakeContentPropertyDataSource(List<BaseContentProperty> properties, Domain.Code.PropertyContentType type);
        List<DataSourceDto> MakeContactsDataSource(List<ContactDto> contacts);
        List<DataSourceDto> MakeContactLoginsDataSource(List<ContactLoginDto> contactLogins);
        List<DataSourceDto> MakeContactLoginGroupsDataSource(List<ContactLoginGroupDto> contactLoginGroups);
        List<GroupTypeTree> MakeGroupTypeTree(List<ContactLoginGroupDto> contactLoginGroups);
        /// <summary>
        /// The id parameter is typed object, so a value-type id arrives boxed.
        /// </summary>
        string CombindContentIds(object id, Domain.Code.PropertyContentType type);
    }
}
