/*
 * Wraps the content-property database reads and writes behind the service interface. Each method
 * packs its inputs into Dapper parameters, calls a stored procedure or a scalar SQL function over
 * the shared _dbConnection, and maps the rows or scalar result. The methods share only the
 * connection and the logger, and they need no particular call order. Some methods log exceptions
 * at debug level and return false or an empty list, while the others let exceptions reach the
 * caller. Lists of ids are sent to the database as one comma-joined string.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Dapper;
using Renmenex.ContentProperty.Domain.Base;
using Renmenex.ContentProperty.Domain.Code;
using Renmenex.ContentProperty.Domain.Dto;
using Renmenex.ContentProperty.Domain.Setting;
using Renmenex.ContentProperty.Domain.Xml;
using Renmenex.ContentProperty.Services.Dto;
using NLog;

namespace Renmenex.ContentProperty.Services
{
    public partial class ContentPropertyService : IContentPropertyService
    {
        /// <summary>
        /// Runs the import procedure and reports success as a bool. Any exception is logged at
        /// debug level and turned into false, so callers get no error detail.
        /// </summary>
        public bool ImportCalendarContent(ImportCalendarContentCommand command)
        {
            // Stays false unless Execute returns without throwing.
            var result = false;
            try
            {
                var parameters = new DynamicParameters();
                parameters.Add("@ClientId", command.ClientId);
                parameters.Add("@ObjWebId", command.ObjWebId);
                // The command's MeetingPlaceId is sent under the name BaseMeetingPlaceId.
                parameters.Add("@BaseMeetingPlaceId", command.MeetingPlaceId);
                parameters.Add("@ContactId", command.ContactId);
                parameters.Add("@ContactLoginGroupId", command.ContactLoginGroupId);
                parameters.Add("@LanguageId", command.LanguageId);
                parameters.Add("@HistoryLogId", command.HistoryLogId);
                parameters.Add("@PropertyBasicId", command.PropertyBasicId);
                parameters.Add("@ContentPropertiesId", command.ContentPropertiesId);
                parameters.Add("@DateAppointmentFrom", command.DateAppointmentFrom);
                parameters.Add("@DateAppointmentTo", command.DateAppointmentTo);
                parameters.Add("@ContentName", command.ContentName);

                // The affected-row count is discarded, so success means only that no exception was
                // raised.
                _dbConnection.Execute("udsp_UNDA_Import_Calendar_Content", parameters,
                    commandType: CommandType.StoredProcedure);
                result = true;
            }
            catch (Exception ex)
            {
                _logger.Debug($"ImportCalendarContent: {ex.Message}");
            }

            return result;
        }

        /// <summary>
        /// Returns one page of rows and gives the full row count through total. On failure the
        /// method returns an empty list and total stays 0.
        /// </summary>
        public List<ViewConfirmContact> GetViewConfirmContact(ViewConfirmContactCriteria criteria, out int total)
        {
            total = 0;
            var parameters = new DynamicParameters();
            parameters.Add("@ObjId", criteria.ObjId);
            parameters.Add("@ClientId", criteria.ClientId);
            parameters.Add("@pageIndex", criteria.PageIndex);
            parameters.Add("@pageSize", criteria.PageSize);
            // The procedure fills this output parameter, and its value can be read only after the
            // query has run.
            parameters.Add("@total", 0, DbType.Int32, ParameterDirection.Output);

            try
            {
                var result = _dbConnection.Query<ViewConfirmContact>("udsp_UNDA_Get_ViewConfirmContacts", parameters,
                    commandType: CommandType.StoredProcedure).ToList();
                // This is read after ToList has consumed the reader, because Dapper fills output
                // parameters only once the results are read.
                total = parameters.Get<int>("@total");

                return result;
            }
            catch (Exception ex)
            {
                _logger.Debug($"GetViewConfirmContact: {ex.Message}");
                return new List<ViewConfirmContact>();
            }
        }

        /// <summary>
        /// Returns the scalar function's integer unchanged. There is no try/catch, so database
        /// errors reach the caller.
        /// </summary>
        public int CheckDuplicateContentProperty(CheckDuplicateContentPropertyCommand command)
        {
            var parameters = new DynamicParameters();
            parameters.Add("@ClientId", command.ClientId);
            parameters.Add("@LanguageId", command.LanguageId);
            parameters.Add("@DateAppointmentFrom", command.DateAppointmentFrom);
            parameters.Add("@DateAppointmentTo", command.DateAppointmentTo);
            parameters.Add("@ContentName", command.ContentName);
            parameters.Add("@BaseMeetingPlaceId", command.MeetingPlaceId);

            // A scalar function is called through a text SELECT rather than as a stored procedure.
            // The argument order must match the function's signature.
            var sql = "select dbo.udfn_UNDA_Check_Duplicate_ContentProperty(@ClientId, @LanguageId, @DateAppointmentFrom, @DateAppointmentTo, @ContentName, @BaseMeetingPlaceId)";

            return _dbConnection.ExecuteScalar<int>(sql, parameters, commandType: CommandType.Text);
        }

        /// <summary>
        /// Converts the procedure's first column of the first row to bool. An error also yields
        /// false, so callers cannot tell it apart from "not saved".
        /// </summary>
        public bool CheckObjPropIsSaved(int objId, int clientId)
        {
            try
            {
                var result =
                    _dbConnection.ExecuteScalar<bool>("udsp_UNDA_CheckObjProp_IsSaved", new { objId, clientId },
                        commandType: CommandType.StoredProcedure);
                return result;
            }
            catch (Exception ex)
            {
                _logger.Debug($"CheckObjPropIsSaved: {ex.Message}");
                return false;
            }
        }

        /// <summary>
        /// Exceptions from the function reach the caller. The result is read as a bool.
        /// </summary>
        public bool CheckObjAcessRights(CheckObjAcessRightCommand command)
        {
            // Each right is cast to its integer value and joined, so rights with values 1, 4 and 7
            // become "1,4,7". A null or empty list sends an empty string.
            var rights = command.RightIds != null && command.RightIds.Any() ? string.Join(",", command.RightIds.Select(r => (int)r).ToList()) : "";

            var sql = "SELECT dbo.udfn_UNDA_CheckObjAcessRights(@ClientId, @ContactId, @ObjId, @Rights)";

            return _dbConnection.ExecuteScalar<bool>(sql,
                new { command.ClientId, command.ContactId, command.ObjId, Rights = rights },
                commandType: CommandType.Text);
        }

        public PropertyBasic GetPropertyBasicById(GetPropertyBasicByIdCommand command)
        {
            // SingleOrDefault yields null when no row comes back and throws when more than one row
            // comes back.
            return _dbConnection.Query<PropertyBasic>("udsp_UNDA_GetPropertyBasicById",
                new { command.PropertyBasicId, command.LanguageId }, commandType: CommandType.StoredProcedure).SingleOrDefault();
        }

        public List<PropertyStructure> GetPropertyStructureByBasic(GetPropertyStructureByBasicCommand command)
        {
            var parameters = new DynamicParameters();
            parameters.Add("@ClientId", command.ClientId);
            parameters.Add("@PropertyBasicId", command.PropertyBasicId);
            parameters.Add("@ContactId", command.ContactId);
            parameters.Add("@LanguageId", command.LanguageId);
            parameters.Add("@ObjWebId", command.ObjWebId);
            parameters.Add("@IsActive", command.IsActive);

            var result = _dbConnection.Query<PropertyStructure>("udsp_UNDA_GetPropertyStructureByPropertyBasic", parameters,
                commandType: CommandType.StoredProcedure).ToList();

            // Runs on the materialized list with the same command, after the structures are
            // loaded, to attach their details.
            SetDetailsToStructure(command, result);

            return result;
        }

        /// <summary>
        /// Uses the same parameters as the structure query, keyed by PropertyStructureId instead of
        /// PropertyBasicId.
        /// </summary>
        public List<PropertyDetail> GetPropertyDetailByStructure(GetPropertyDetailByStructureCommand command)
        {
            var parameters = new DynamicParameters();
            parameters.Add("@ClientId", command.ClientId);
            parameters.Add("@PropertyStructureId", command.PropertyStructureId);
            parameters.Add("@ContactId", command.ContactId);
            parameters.Add("@LanguageId", command.LanguageId);
            parameters.Add("@ObjWebId", command.ObjWebId);
            parameters.Add("@IsActive", command.IsActive);

            var result = _dbConnection.Query<PropertyDetail>("udsp_UNDA_GetPropertyDetailByPropertyStructure", parameters,
                commandType: CommandType.StoredProcedure).ToList();

            return result;
        }

        public ContentObjValueDto GetContentObjValues(GetContentObjValueCommand command)
        {
            // For a client running the intranet environment, values come from the XML helper and
            // the database is not queried.
            if (SettingHelper.IsIntranetEnvironmentRunning(command.ClientId))
                return XmlContentHelper.GetContentObjValues(command);

            var parameters = new DynamicParameters();
            parameters.Add("@ClientId", command.ClientId);
            parameters.Add("@ObjId", command.ObjId);
            parameters.Add("@LanguageId", command.LanguageId);
            parameters.Add("@ObjParentId", command.ObjParentId);
            parameters.Add("@IsSelectionDefinition ", command.IsSelectionDefinition);
            // Yields null when the procedure returns no row and throws if it returns more than
            // one.
            var result = _dbConnection.Query<ContentObjValueDto>("udsp_UNDA_Data_GetContentObjValues", parameters,
                commandType: CommandType.StoredProcedure).SingleOrDefault();

            return result;
        }

        public List<DetailDefaultValuesDto> GetDetailDefaultValuesByIds(List<int> ids)
        {
            // A null or empty list returns an empty result without touching the database.
            if (ids == null || !ids.Any())
                return new List<DetailDefaultValuesDto>();

            // For example, ids [3, 8, 15] are sent as "3,8,15".
            var idsString = string.Join(",", ids);

            var result = _dbConnection
                .Query<DetailDefaultValuesDto>("udsp_UNDA_GetDetailDefaultValuesByIds", new { Ids = idsString },
                    commandType: CommandType.StoredProcedure).ToList();

            return result;
        }

        /// <summary>
        /// Returns every setting row for the given content properties id. The id is passed as
        /// ObjContentPropertiesId.
        /// </summary>
        public List<ContentSettingsDto> GetContentSettings(int clientId, int contentPropertiesId)
        {
            var parameters = new DynamicParameters();
            parameters.Add("@ClientId", clientId);
            parameters.Add("@ObjContentPropertiesId", contentPropertiesId);

            return _dbConnection.Query<ContentSettingsDto>("udsp_UNDA_Data_GetContentSettings", parameters,
                commandType: CommandType.StoredProcedure).ToList();
        }

        public List<ContentSettingsDto> GetContentSettingsByObject(GetContentSettingsByObjectCommand command)
        {
            // The names of the anonymous object's properties become the procedure's parameter
            // names.
            return _dbConnection.Query<ContentSettingsDto>("udsp_UNDA_Data_GetContentSettingsByObject", new
            {
                command.ClientId,
                command.ObjId,
                command.FilesId,
                command.ImagesId,
                command.IsSelectionDefinition
            },
               commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// Deletes content for several objects in one procedure call. Nothing is thrown by this
        /// method itself, but database exceptions reach the caller.
        /// </summary>
        public void DeleteObjContentByObjIds(DeleteObjContentByObjIdCommand command)
        {
            // A null command, null ids or an empty id list returns quietly without any database
            // call.
            if (command == null || command.ObjIds == null || !command.ObjIds.Any()) return;

            var parameters = new DynamicParameters();
            parameters.Add("@ClientId", command.ClientId);
            parameters.Add("@objIds", string.Join(",", command.ObjIds));
            // The command's ContactId is passed to the procedure as UserId.
            parameters.Add("@UserId", command.ContactId);
            _dbConnection.Execute("udsp_UNDA_Delete_Data_ObjContent_By_ObjIds", parameters,
                commandType: CommandType.StoredProcedure);
        }
    }
}
