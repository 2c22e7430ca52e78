/*
 * Loads the selectable values for content property fields, builds the allow-filter option list,
 * saves settings fields and attaches details to property structures, all through Dapper calls to
 * stored procedures on the shared _dbConnection. GetContentPropertyValues builds one common
 * parameter set, adds key-specific parameters and runs the procedure chosen by the field key. For
 * the allow-filter key it instead reads the object's settings and passes them to
 * GetAllowFilterSettingValues. SaveSettings turns each settings field into a string and saves it
 * with one procedure call per field. SetDetailsToStructure reuses a single detail command and
 * changes its structure id before each lookup.
 */
namespace Renmenex.ContentProperty.Services
{
    using NLog;
    using Domain.Dto;
    using Domain.Code;
    using Domain.Base;
    using System.Data;
    using Dapper;
    using System;
    using System.Linq;
    using System.Collections.Generic;

    public partial class ContentPropertyService : IContentPropertyService
    {
        /// <summary>
        /// Picks exactly one query per field key and returns its rows as a list. Keys with no case,
        /// and CoFi_ToDoClosedBy, run no query and return null rather than an empty list, so
        /// callers must handle null.
        /// </summary>
        public List<ContentPropertyValueDto> GetContentPropertyValues(GetContentPropertyValueCommand command, FieldKey fieldKey)
        {
            // Stays null unless a matching case assigns it, which is how unhandled keys reach the
            // null return.
            List<ContentPropertyValueDto> values = null;
            // These six parameters go to every procedure below, whether or not that procedure
            // reads all of them. Cases append their extra parameters to this same object.
            var dp = new DynamicParameters();
            dp.Add("@ClientId", command.ClientId);
            dp.Add("@ObjId", command.ObjId);
            dp.Add("@LanguageId", command.LanguageId);
            dp.Add("@ObjWebId", command.ObjWebId);
            dp.Add("@FilesId", command.FilesId);
            dp.Add("@ImagesId", command.ImagesId);
            switch (fieldKey)
            {
                case FieldKey.CoFi_OptionalPerson:
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContent_AppointmentOptional_Values", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_InvitedPerson:
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContent_AppointmentInvited_Values", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                // This key is matched explicitly but runs no query, so values stays null.
                case FieldKey.CoFi_ToDoClosedBy:
                    break;
                case FieldKey.CoFi_ContentExpressionLinking:
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetExpressionLinkValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_ContentExpressionGlossary:
                    // The glossary, origin, type, theme, meeting place, tag, project, dossier,
                    // author, publisher and responsible cases, including their pending variants,
                    // add the selection-definition flag. The appointment and expression-linking
                    // cases do not.
                    dp.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetExpressionGlossaryValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_ContentOrigin:
                    dp.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContentOriginValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_ContentOrigin_Pending:
                    dp.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContentOriginPendingValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_ContentType:
                    dp.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContentTypeValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_ContentType_Pending:
                    dp.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContentTypePendingValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_ContentTheme:
                    dp.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContentThemeValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_ContentTheme_Pending:
                    dp.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContentThemePendingValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_ContentMeetingPlace:
                    dp.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContentMeetingPlaceValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_ContentTag:
                    dp.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContentTagValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_ContentTag_Pending:
                    dp.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContentTagPendingValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_ContentProject:
                    dp.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContentProjectValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_ContentProject_Pending:
                    dp.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContentProjectPendingValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_ContentDossier:
                    dp.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContentDossierValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_ContentDossier_Pending:
                    dp.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContentDossierPendingValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_Author:
                    dp.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContentAuthorValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_Publisher:
                    dp.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContentPublisherValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_Responsible:
                    dp.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetContentResponsibleValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_RightsUserGroup:
                    // Uses the same procedure as the two role-based keys below. Only the
                    // login-role flag differs: 0 here, 1 there.
                    dp.Add("@IncludeLoginRole", 0);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetObjAccessValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                // Falls through, so both keys run the identical query with the login-role flag set
                // to 1.
                case FieldKey.CoFi_RightsUserGroupRoleBased:
                case FieldKey.CoFi_RightsUserContent:
                    dp.Add("@IncludeLoginRole", 1);
                    values = _dbConnection.Query<ContentPropertyValueDto>(
                        "udsp_UNDA_Data_GetObjAccessValues", dp, commandType: CommandType.StoredProcedure).ToList();
                    break;
                case FieldKey.CoFi_Settings_AllowFilterBy:
                    // Only client, object and selection flag are copied into the settings command.
                    // The language id is applied later, when the field names are resolved.
                    var gsCommand = new GetContentSettingsByObjectCommand
                    {
                        ClientId = command.ClientId,
                        ObjId = command.ObjId,
                        IsSelectionDefinition = command.IsSelectionDefinition
                    };

                    // The result may hold several settings. GetAllowFilterSettingValues picks out
                    // the allow-filter entry itself.
                    var dtos = GetContentSettingsByObject(gsCommand);
                    values = GetAllowFilterSettingValues(dtos, command.LanguageId);
                    break;
            }

            return values;
        }

		/// <summary>
		/// The stored value is a comma-separated list of property field ids. Each id is matched
		/// against the field list for the language, and the matched id and field name become one
		/// value. Ids are kept in stored order, with unknown ids and repeats dropped. Example:
		/// value "3, 7,3,x" with fields 3 and 7 defined gives [3, 7]. The result is an empty list,
		/// never null, when the settings are null, the entry is missing or blank, or no fields
		/// exist.
		/// </summary>
		private List<ContentPropertyValueDto> GetAllowFilterSettingValues(IEnumerable<ContentSettingsDto> contentSettingsDtos, int languageId)
		{
            var propertyValues = new List<ContentPropertyValueDto>();

            var dto = contentSettingsDtos
                ?.FirstOrDefault(s => s.FieldKey == FieldKey.CoFi_Settings_AllowFilterBy);
            // A missing entry, or a value that is empty or only whitespace, skips the field lookup
            // and returns the empty list.
            if (dto != null && !string.IsNullOrWhiteSpace(dto.Value))
            {

                // The field list is fetched only after a usable value is confirmed, so blank
                // settings cost no lookup.
                var propertyFieldDtos = _baseContentPropertyService.GetCodeContentPropertyFields(languageId);
                var ids = dto.Value.Split(',').ToList();
                if (propertyFieldDtos != null && propertyFieldDtos.Any())
                {
                    ids.ForEach(id =>
                    {
                        var propertyFieldDto = propertyFieldDtos
                            .FirstOrDefault(dto1 => id.Trim().Equals(dto1.Id.ToString()));
                        // The All check keeps the first occurrence of a field and ignores later
                        // repeats of the same id.
                        if (propertyFieldDto != null && propertyValues.All(v => v.Id != propertyFieldDto.Id))
                        {
                            propertyValues.Add(new ContentPropertyValueDto
                            {
                                Id = propertyFieldDto.Id,
                                ContentValue = propertyFieldDto.FieldName
                            });
                        }

                    });
                }
                
            }
            return propertyValues;

        }

        /// <summary>
        /// Saves only the fields whose key name contains "CoFi_Settings", ignoring case. Each one
        /// is stored as a string under its enum name, with its own procedure call. Date fields and
        /// any field type not handled in the switch are saved with an empty value.
        /// </summary>
        private void SaveSettings(SaveObjContentPropertiesCommand command, int contentPropertiesId, int historyLogId)
		{
            var items = command.Fields.Where(f => f.FieldKey.ToString().IndexOf("CoFi_Settings", StringComparison.OrdinalIgnoreCase) >= 0)
				.ToList();
            items.ForEach(f =>
            {
                string val = "";
                switch (f.FieldType)
                {
                    case FieldType.Textbox:
                        val = f.StringValue;
                        break;
                    case FieldType.Checkbox:
                        // Checkboxes are stored as "1" or "0", not as boolean text.
                        val = f.BooleanValue ? "1" : "0";
                        break;
                    case FieldType.DateTime:
                        // Uses a fixed 24-hour, year-first format. A missing date is saved as an
                        // empty string rather than skipped.
                        val = f.DateTimeValue.HasValue ? f.DateTimeValue.Value.ToString("yyyy-MM-dd HH:mm:ss") : "";
                        break;
                    case FieldType.MenuTextbox:
                        List<int> ids = null;
                        // Only positive content ids are kept. Example: ids 5, 0 and 9 are saved as
                        // "5,9". This is the same comma-separated form that
                        // GetAllowFilterSettingValues splits. No contents, or no positive ids,
                        // gives an empty string.
                        if (f.Contents != null && f.Contents.Any())
                            ids = f.Contents.Where(c => c.Id > 0)
                                .Select(c => c.Id)
                                .ToList();
                        val = ids != null && ids.Any() ? string.Join(",", ids) : "";
                        break;
                    case FieldType.Date:
                        // Date fields leave the value empty, so an empty value is still written
                        // for them.
                        break;
                }

                var dp = new DynamicParameters();
                dp.Add("@ClientId", command.ClientId);
                dp.Add("@ObjContentPropertiesId", contentPropertiesId);
                // The key is sent as its enum name, so renaming an enum member changes which
                // setting row is written.
                dp.Add("@ContentPropFieldKey", f.FieldKey.ToString());
                dp.Add("@Value", val);
                dp.Add("@HistoryLogId", historyLogId);
                dp.Add("@UserId", command.ContactId);

                // Runs once per settings field, in list order. Each field is a separate database
                // call.
                _dbConnection.Execute(
                    "udsp_UNDA_Save_Data_ObjContent_Settings", dp, commandType: CommandType.StoredProcedure);
            });
		}

        /// <summary>
        /// Fills PropertyDetails on every structure in the list, changing the passed structures in
        /// place, with one detail query per structure.
        /// </summary>
        private void SetDetailsToStructure(GetPropertyStructureByBasicCommand command, List<PropertyStructure> structures)
        {
            var detailCommand = new GetPropertyDetailByStructureCommand
            {
                ClientId = command.ClientId,
                ContactId = command.ContactId,
                LanguageId = command.LanguageId,
                ObjId = command.ObjId,
                ObjWebId = command.ObjWebId,
                IsSelectionDefinition = command.IsSelectionDefinition
            };

            structures.ForEach(s =>
            {
                // One command object is shared across all iterations. Setting the id just before
                // each synchronous call is what makes each query see its own structure. Deferring
                // or parallelising these calls would let them read a changed id.
                detailCommand.PropertyStructureId = s.Id;
                s.PropertyDetails = GetPropertyDetailByStructure(detailCommand);
            });
        }
	}
}
