/*
 * Reads and writes content properties and published list documents by calling stored procedures
 * through Dapper on one injected connection. Writes that create rows get the new id back through
 * an Int32 output parameter, which is read only after Execute returns. SaveProperties sets the
 * order of a save. In an intranet environment the command goes to XML. Otherwise a history log
 * entry is written first, and its id is passed to each later save. Then the properties row is
 * saved, and only when that returns a positive id are contents, the publish list page and settings
 * saved against it.
 */
using Dapper;
using Renmenex.ContentProperty.Domain.Code;
using Renmenex.ContentProperty.Domain.Dto;
using Renmenex.ContentProperty.Domain.Setting;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace Renmenex.ContentProperty.Services
{
	public partial class ContentPropertyService : IContentPropertyService
	{
		/// <summary>
		/// Every query and save in this class uses this connection; Dapper opens a closed
		/// connection for the call and closes it again afterwards.
		/// </summary>
		private IDbConnection _dbConnection;
		private IBaseContentPropertyService _baseContentPropertyService;
		private readonly IXmlService _xmlService;

		public ContentPropertyService(IDbConnection dbConnection, IBaseContentPropertyService baseContentPropertyService, IXmlService xmlService)
		{
			_dbConnection = dbConnection;
			_baseContentPropertyService = baseContentPropertyService;

			_xmlService = xmlService;
		}
		public int InsertHistoryLog(int objPageId, int userId)
		{
			var parameters = new DynamicParameters();
			parameters.Add("@ObjPageId", objPageId);
			parameters.Add("@UserId", userId);
			parameters.Add("@NewId", dbType: DbType.Int32, direction: ParameterDirection.Output);

			_dbConnection.Execute("udsp_UNDA_Insert_Data_HistoryLog", parameters,
				commandType: CommandType.StoredProcedure);

			return parameters.Get<int>("@NewId");
		}
		public int SavePublishDocument(PublishListDocumentDto dto)
		{
			// A null dto or a document id of zero or less never reaches the database and returns
			// 0, so 0 means nothing was saved.
			if (dto == null || dto.ObjIdDocument <= 0) return 0;

			var parameters = new DynamicParameters();
			parameters.Add("@ClientId", dto.ClientId);
			parameters.Add("@ObjId_List", dto.ObjIdList);
			parameters.Add("@ObjId_Document", dto.ObjIdDocument);
			parameters.Add("@UploadOrigin", dto.UploadOrigin);
			parameters.Add("@FileType", dto.FileType);
			parameters.Add("@FileSize", dto.FileSize);
			parameters.Add("@FileDate", dto.FileDate);
			parameters.Add("@Version", dto.Version);
			parameters.Add("@UsePdfBrowser", dto.UsePdfBrowser);
			parameters.Add("@LanguageId", dto.LanguageId);
			parameters.Add("@FileName", dto.FileName);
			parameters.Add("@FilePath", dto.FilePath);
			parameters.Add("@Legend", dto.Legend);
			parameters.Add("@UserId", dto.UserId);
			parameters.Add("@PublishListDocumentId", dbType: DbType.Int32, direction: ParameterDirection.Output);

			_dbConnection.Execute("udsp_UNDA_Data_Save_Publish_ListDocument", parameters,
				commandType: CommandType.StoredProcedure);

			return parameters.Get<int>("@PublishListDocumentId");
		}
		public List<PublishListDocumentDto> GetPublishDocumentToSync(int clientId, List<int> objIdDocument)
		{
			// Returns null rather than an empty list when no ids are given, so callers must check
			// for null.
			if (objIdDocument == null || !objIdDocument.Any()) return null;

			var parameters = new DynamicParameters();
			parameters.Add("@ClientId", clientId);
			// The ids travel as one comma-separated string, for example [12, 7, 30] becomes
			// "12,7,30"; splitting it is up to the procedure.
			parameters.Add("@ObjId_Documents", string.Join(",", objIdDocument));

			return _dbConnection.Query<PublishListDocumentDto>("udsp_UNDA_Data_Get_PublishListDocument_ToSync", parameters, commandType: CommandType.StoredProcedure).ToList();
		}

		public void SaveProperties(SaveObjContentPropertiesCommand command)
		{
			// The environment check picks the storage: an intranet save goes only to XML, and none
			// of the database saves below run.
			var isIntranet = SettingHelper.IsIntranetEnvironmentRunning();
			if (isIntranet)
			{
				SavePropertiesIntoXml(command);
			}
			else
			{
				// The history log row is written first because its id is passed to each save that
				// follows.
				var historyLogId = InsertHistoryLog(command.ObjPageId, command.ContactId);
				var objContentPropertiesId = SaveObjContentProperties(command, historyLogId);

				// When the returned id is 0 (for instance when no property data could be built
				// from the fields), contents, publish list page and settings are all skipped.
				if (objContentPropertiesId > 0)
				{
					SaveObjContents(command, objContentPropertiesId, historyLogId);

					SavePublishListPage(command, historyLogId);
					SaveSettings(command, objContentPropertiesId, historyLogId);
				}
			}
		}
		public ResultList<PublishListDocumentDto> GetByCriteria(GetPublishDocumentByCriteriaCommand command)
		{
			var result = new ResultList<PublishListDocumentDto>();

			var parameters = new DynamicParameters();
			parameters.Add("@ClientId", command.ClientId);
			parameters.Add("@ContactId", command.ContactId);
			parameters.Add("@ObjId_List", command.ObjIdList);
			parameters.Add("@LanguageId", command.LanguageId);
			parameters.Add("@isAscending", command.IsAscending);
			parameters.Add("@sortField", command.SortField);
			parameters.Add("@pageIndex", command.PageIndex);
			parameters.Add("@pageSize", command.PageSize);
			parameters.Add("@Total", dbType: DbType.Int32, direction: ParameterDirection.Output);

			result.Items = _dbConnection.Query<PublishListDocumentDto>("udsp_UNDA_Data_Get_PublishListDocuments_ByCriteria", parameters, commandType: CommandType.StoredProcedure).ToList();
			// The output parameter is read after the rows have been fetched, because its value
			// only becomes available once the query has completed.
			result.Total = parameters.Get<int>("@Total");
			// PageSize is copied from the command, not returned by the database.
			result.PageSize = command.PageSize;

			return result;
		}
		public PublishListDocumentDto GetById(GetDocumentByIdCommand command)
		{
			var parameters = new DynamicParameters();
			parameters.Add("@ClientId", command.ClientId);
			parameters.Add("@ContactId", command.ContactId);
			parameters.Add("@ObjId_Document", command.ObjIdDocument);
			parameters.Add("@LanguageId", command.LanguageId);

			// FirstOrDefault yields null when no document matches and drops any extra rows.
			return _dbConnection.Query<PublishListDocumentDto>("udsp_UNDA_Data_Get_PublishListDocument_ByObjIdDocument", parameters, commandType: CommandType.StoredProcedure).FirstOrDefault();
		}
		public int SaveObjContentProperties(SaveObjContentPropertiesCommand command, int historyLogId)
		{
			var result = 0;
			// The field values are first turned into typed property data; if that gives null, no
			// procedure is called and 0 is returned.
			var objPropertyData = MakeContentObjPropertyData(command.Fields);
			if (objPropertyData != null)
			{
				var parameters = new DynamicParameters();
				parameters.Add("@ClientId", command.ClientId);
				parameters.Add("@ObjId", command.ObjId);
				parameters.Add("@FilesId", command.FilesId);
				parameters.Add("@ImagesId", objPropertyData.ImagesId);
				parameters.Add("@IsSelectionDefinition", command.IsSelectionDefinition);
				parameters.Add("@LanguageId", command.LanguageId);
				parameters.Add("@ContentName", objPropertyData.ContentName);
				// Title, introduction and introduction image are always sent as null from this
				// method.
				parameters.Add("@ContentTitle", null);
				parameters.Add("@ContentIntroduction", null);
				parameters.Add("@ImageIdIntroduction", null);
				parameters.Add("@ContentStatusId", objPropertyData.ContentStatusId);
				parameters.Add("@EditorContentStatusId", objPropertyData.EditorContentStatusId);
				parameters.Add("@ContentClassificationId", objPropertyData.ContentClassificationId);
				parameters.Add("@ContentPriorityId", objPropertyData.ContentPriorityId);
				parameters.Add("@DatePropCreate", objPropertyData.DatePropertyCreate);
				parameters.Add("@DatePropLastModify", objPropertyData.DatePropertyLastModify);
				parameters.Add("@DatePropLastModifyDisplay", objPropertyData.DatePropertyLastModifyDisplay);
				parameters.Add("@DateContent", objPropertyData.DateContent);
				parameters.Add("@DateValidFrom", objPropertyData.DateValidFrom);
				parameters.Add("@DateValidTo", objPropertyData.DateValidTo);
				parameters.Add("@DateArchive", objPropertyData.DateArchive);
				parameters.Add("@DateAppointmentFrom", objPropertyData.DateAppointmentFrom);
				parameters.Add("@DateAppointmentTo", objPropertyData.DateAppointmentTo);
				parameters.Add("@AppointmentTypeId", objPropertyData.AppointmentTypeId);
				parameters.Add("@AppointmentInvitationTypeId", objPropertyData.AppointmentInvitationTypeId);
				parameters.Add("@DateToDoBegin", objPropertyData.DateToDoBegin);
				parameters.Add("@DateToDoEnd", objPropertyData.DateToDoEnd);
				parameters.Add("@SwitchToDoClosed", objPropertyData.SwitchToDoClosed);
				parameters.Add("@DateToDoClosed", objPropertyData.DateToDoClosed);
				parameters.Add("@UserIdClosed", objPropertyData.UserIdClosed);
				parameters.Add("@SwitchDelete", objPropertyData.SwitchDelete);
				// A delete date is stored only when the delete switch is on; with SwitchDelete
				// false, a DateDelete that is set is still sent as null.
				parameters.Add("@DateDelete", objPropertyData.SwitchDelete ? objPropertyData.DateDelete : null);
				parameters.Add("@SwitchArchive", objPropertyData.SwitchArchive);
				parameters.Add("@DeleteExpired", objPropertyData.DeleteExpired);
				// The version is sent only for archived content; when SwitchArchive is false it is
				// sent as 0 whatever Version holds.
				parameters.Add("@Version", objPropertyData.SwitchArchive ? objPropertyData.Version : 0);
				parameters.Add("@ContactLoginIdAuthor", objPropertyData.ContactLoginIdAuthor);
				parameters.Add("@FreeMeetingPlace", objPropertyData.FreeMeetingPlace);
				parameters.Add("@HistoryLogId", historyLogId);
				parameters.Add("@UserId", command.ContactId);
				parameters.Add("@ObjContentPropertiesId", dbType: DbType.Int32, direction: ParameterDirection.Output);

				_dbConnection.Execute("udsp_UNDA_Save_Data_ObjContent_Properties", parameters, commandType: CommandType.StoredProcedure);

				// The new or updated properties id comes back through the output parameter and
				// decides whether SaveProperties continues with the dependent saves.
				result = parameters.Get<int>("@ObjContentPropertiesId");
			}
			return result;
		}
		/// <summary>
		/// Saves the individual access rights of one field. The contact ids and contact login group
		/// ids selected in that field go in as two separate values, along with the field's
		/// structure id and the shared history log id.
		/// </summary>
		private void SaveObjAccessRightIndividual(SaveObjContentPropertiesCommand command, FieldDto field, int historyLogId)
		{
			// Zugriffsrechte
			var selectedDataContactIds = GetContentIds(field, PropertyContentType.Contact);
			var selectedContactLoginGroupIds = GetContentIds(field, PropertyContentType.ContactLoginGroup);

			var parametersAccess = new DynamicParameters();
			parametersAccess.Add("@ClientId", command.ClientId);
			parametersAccess.Add("@ObjWebId", command.ObjWebId);
			parametersAccess.Add("@ObjId", command.ObjId);
			parametersAccess.Add("@ContactId", command.ContactId);
			// The single group id is sent as 0, while the selected groups travel in
			// @SelectedContactLoginGroupIds.
			parametersAccess.Add("@ContactLoginGroupId", 0);
			parametersAccess.Add("@SelectedDataContactIds", selectedDataContactIds);
			parametersAccess.Add("@SelectedContactLoginGroupIds", selectedContactLoginGroupIds);
			parametersAccess.Add("@StructureId", field.StructureId);
			// The history log id links these access-right changes to the same history entry as the
			// other saves of the request.
			parametersAccess.Add("@HistoryLogId", historyLogId);

			_dbConnection.Execute("udsp_UNDA_Save_UNDA_Data_Obj_AccessRights_Individual", parametersAccess, commandType: CommandType.StoredProcedure);
		}
	}
}
