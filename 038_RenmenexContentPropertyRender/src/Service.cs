/*
 * Reads content-rendering data from SQL Server by calling named stored procedures through Dapper
 * on one connection that the instance holds for its whole life. Each public method builds a
 * parameter set from a command object or plain ids, runs exactly one procedure, and maps the rows
 * to strings, ints, contacts or DTOs. No method calls another and nothing is cached, so the
 * methods can be called in any order. Methods without a try/catch let query errors reach the
 * caller and return an empty list when there are no rows; the wrapped ones swallow every exception
 * and return null instead. The two paging queries turn page size and sort text into the parameters
 * the list procedures take, and the newer one also falls back to defaults for page index, language
 * and missing sort text.
 */
using Dapper;
using Renmenex.ContentProperty.Render.Domain;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Linq;

namespace Renmenex.ContentProperty.Render
{
    /// <summary>
    /// Every method of one instance runs on the same IDbConnection object, so concurrent calls on a
    /// single instance share that connection.
    /// </summary>
    public class Service
    {
        /// <summary>
        /// Assigned once by a constructor and never replaced. Dapper opens a closed connection for
        /// each query and closes it again afterwards, but leaves an already open connection open.
        /// </summary>
        private IDbConnection _dbConnection;

        /// <summary>
        /// The DSN app setting, when present and non-empty, is used as the whole connection string.
        /// Only otherwise is the DSN entry under connectionStrings read, and that entry must then
        /// exist for construction to succeed.
        /// </summary>
        public Service()
        {
            if (!String.IsNullOrEmpty(ConfigurationManager.AppSettings["DSN"]))
                _dbConnection = new SqlConnection(ConfigurationManager.AppSettings["DSN"]);
            else
                _dbConnection = new SqlConnection(ConfigurationManager.ConnectionStrings["DSN"].ConnectionString);
        }

        /// <summary>
        /// Wraps the given string in a new SqlConnection; no connection to the server is made until
        /// the first query opens it.
        /// </summary>
        public Service(String connectionString)
        {
            _dbConnection = new SqlConnection(connectionString);
        }

        /// <summary>
        /// Stores the caller's connection unchanged, whatever its provider or open state. If it is
        /// already open, queries run on it without closing it. A null argument is stored too and
        /// fails only at the first query.
        /// </summary>
        public Service(IDbConnection dbConnection)
        {
            _dbConnection = dbConnection;
        }

        /// <summary>
        /// Get the properties, fields(Labels) and values of the content
        /// </summary>
        /// <param name="command">The arguments to get content</param>
        /// <returns>The properties, fields(Labels) and valeus of the content</returns>
        public ContentProperties GetContentProperties(GetContentObjValueCommand command)
        {
            // All six inputs are sent as typed Int32 or Boolean values, including zeros and false,
            // so the procedure always receives the full set.
            var param = new DynamicParameters();
            param.Add("@ClientId", command.ClientId, DbType.Int32, ParameterDirection.Input);
            param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);
            param.Add("@ObjId", command.ObjId, DbType.Int32, ParameterDirection.Input);
            param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
            param.Add("@ObjParentId", command.ObjParentId, DbType.Int32, ParameterDirection.Input);
            param.Add("@IsSelectionDefinition", command.IsSelectionDefinition, DbType.Boolean, ParameterDirection.Input);

            // SingleOrDefault returns null when the procedure yields no row and throws
            // InvalidOperationException when it yields more than one, so the procedure must return
            // at most one row for these inputs. Columns map onto ContentProperties by name.
            return _dbConnection.Query<ContentProperties>("udsp_UNDA_Data_GetContent_Properties_Render", param
              , commandType: CommandType.StoredProcedure).SingleOrDefault();
        }

        /// <summary>
        /// The anonymous object's LanguageId property becomes the procedure parameter of that name.
        /// The result is an empty list, never null, when nothing matches, and query errors
        /// propagate.
        /// </summary>
        public List<PropertyFieldDto> GetAllPropertyFields(int languageId)
        {
            return _dbConnection.Query<PropertyFieldDto>("udsp_UNDA_Code_GetContentPropFields", new
            {
                LanguageId = languageId
            }, commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// Sends PropertiesId, LanguageId and ContactId and returns one string per row, read from
        /// the first column. Query errors propagate to the caller; no rows gives an empty list.
        /// </summary>
        public List<string> GetDossiers(GetContentCommand command)
        {
            var param = new DynamicParameters();
            param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
            param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
            param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);

            return _dbConnection.Query<string>("udsp_UNDA_Data_GetContent_Dossiers_Render", param
              , commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// Same three inputs as GetDossiers against the pending procedure; a caller that shows both
        /// the current and the pending dossiers makes two separate round trips.
        /// </summary>
        public List<string> GetDossiersPending(GetContentCommand command)
        {
            var param = new DynamicParameters();
            param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
            param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
            param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);

            return _dbConnection.Query<string>("udsp_UNDA_Data_GetContent_Dossiers_Pending_Render", param
              , commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// Project names for the property set, with the same three inputs and the same error and
        /// empty-result behaviour as GetDossiers.
        /// </summary>
        public List<string> GetProjects(GetContentCommand command)
        {
            var param = new DynamicParameters();
            param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
            param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
            param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);

            return _dbConnection.Query<string>("udsp_UNDA_Data_GetContent_Projects_Render", param
              , commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// Pending counterpart of GetProjects, run against its own procedure with identical inputs.
        /// </summary>
        public List<string> GetProjectsPending(GetContentCommand command)
        {
            var param = new DynamicParameters();
            param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
            param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
            param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);

            return _dbConnection.Query<string>("udsp_UNDA_Data_GetContent_Projects_Pending_Render", param
              , commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// Tag names with the same three inputs; an empty list means the procedure returned no
        /// rows, not a failure.
        /// </summary>
        public List<string> GetTags(GetContentCommand command)
        {
            var param = new DynamicParameters();
            param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
            param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
            param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);

            return _dbConnection.Query<string>("udsp_UNDA_Data_GetContent_Tags_Render", param
              , commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// Pending counterpart of GetTags; errors propagate rather than being turned into null.
        /// </summary>
        public List<string> GetTagsPending(GetContentCommand command)
        {
            var param = new DynamicParameters();
            param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
            param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
            param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);

            return _dbConnection.Query<string>("udsp_UNDA_Data_GetContent_Tags_Pending_Render", param
              , commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// Theme names for the property set, using the same parameter set as the other list
        /// methods.
        /// </summary>
        public List<string> GetThemes(GetContentCommand command)
        {
            var param = new DynamicParameters();
            param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
            param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
            param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);

            return _dbConnection.Query<string>("udsp_UNDA_Data_GetContent_Themes_Render", param
              , commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// Pending counterpart of GetThemes with identical inputs.
        /// </summary>
        public List<string> GetThemesPending(GetContentCommand command)
        {
            var param = new DynamicParameters();
            param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
            param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
            param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);

            return _dbConnection.Query<string>("udsp_UNDA_Data_GetContent_Themes_Pending_Render", param
              , commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// Type names for the property set; each row's first column becomes one entry.
        /// </summary>
        public List<string> GetTypes(GetContentCommand command)
        {
            var param = new DynamicParameters();
            param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
            param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
            param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);

            return _dbConnection.Query<string>("udsp_UNDA_Data_GetContent_Type_Render", param
              , commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// Pending counterpart of GetTypes with identical inputs.
        /// </summary>
        public List<string> GetTypesPending(GetContentCommand command)
        {
            var param = new DynamicParameters();
            param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
            param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
            param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);

            return _dbConnection.Query<string>("udsp_UNDA_Data_GetContent_Type_Pending_Render", param
              , commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// Meeting place names with the same three inputs; there is no pending variant of this
        /// query.
        /// </summary>
        public List<string> GetMeetingPlace(GetContentCommand command)
        {
            var param = new DynamicParameters();
            param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
            param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
            param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);

            return _dbConnection.Query<string>("udsp_UNDA_Data_GetContent_MeetingPlace_Render", param
              , commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// Unlike the list methods above, this one catches every exception and returns null, so
        /// null means the query failed while an empty list means no author rows. Each row maps to a
        /// Contact by column name.
        /// </summary>
        public List<Contact> GetAuthorContacts(GetContentCommand command)
        {
            try
            {
                var param = new DynamicParameters();
                param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
                param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
                param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);

                return _dbConnection.Query<Contact>("udsp_UNDA_Data_GetContent_Author_Contact_Render", param
                  , commandType: CommandType.StoredProcedure).ToList();
            }
            catch (Exception ex)
            {
                // The exception is discarded here; the caller learns nothing about why the lookup
                // failed.
                return null;
            }
        }

        /// <summary>
        /// Sends only PropertiesId, so these names do not depend on language or on the viewing
        /// contact. Failures return null, as in GetAuthorContacts.
        /// </summary>
        public List<string> GetAuthors(GetContentCommand command)
        {
            try
            {
                var param = new DynamicParameters();
                param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);

                return _dbConnection.Query<string>("udsp_UNDA_Data_GetContent_Author_Contact_Name_Render", param
                  , commandType: CommandType.StoredProcedure).ToList();
            }
            catch (Exception ex)
            {
                return null;
            }
        }

        /// <summary>
        /// Returns null both when no row comes back and when the query throws. Because
        /// SingleOrDefault's exception for a second row is caught too, a duplicate contact row also
        /// ends up as null.
        /// </summary>
        public Contact GetContactById(int contactId, int languageId)
        {
            try
            {
                var param = new DynamicParameters();
                param.Add("@LanguageId", languageId, DbType.Int32, ParameterDirection.Input);
                param.Add("@ContactId", contactId, DbType.Int32, ParameterDirection.Input);

                return _dbConnection.Query<Contact>("udsp_UNDA_Data_Get_DataContact_ById", param
                  , commandType: CommandType.StoredProcedure).SingleOrDefault();
            }
            catch (Exception ex)
            {
                return null;
            }
        }

        /// <summary>
        /// Adds IsSelectionDefinition to the usual three inputs and returns one invited entry per
        /// row; any failure gives null.
        /// </summary>
        public List<string> GetAppointmentInvited(GetContentCommand command)
        {
            try
            {
                var param = new DynamicParameters();
                param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
                param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
                param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);
                param.Add("@IsSelectionDefinition", command.IsSelectionDefinition, DbType.Boolean, ParameterDirection.Input);

                return _dbConnection.Query<string>("udsp_UNDA_ObjContent_AppointmentInvited_Render", param
                  , commandType: CommandType.StoredProcedure).ToList();
            }
            catch (Exception ex)
            {
                return null;
            }
        }

        /// <summary>
        /// Same four inputs as GetAppointmentInvited, read from the optional-attendee procedure;
        /// null on failure.
        /// </summary>
        public List<string> GetAppointmentOptionals(GetContentCommand command)
        {
            try
            {
                var param = new DynamicParameters();
                param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
                param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
                param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);
                param.Add("@IsSelectionDefinition", command.IsSelectionDefinition, DbType.Boolean, ParameterDirection.Input);

                return _dbConnection.Query<string>("udsp_UNDA_ObjContent_AppointmentOptional_Render", param
                  , commandType: CommandType.StoredProcedure).ToList();
            }
            catch (Exception ex)
            {
                return null;
            }
        }

        /// <summary>
        /// Returns user group access entries as strings using the four inputs including
        /// IsSelectionDefinition; null on failure.
        /// </summary>
        public List<string> GetUserGroupAccess(GetContentCommand command)
        {
            try
            {
                var param = new DynamicParameters();
                param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
                param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
                param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);
                param.Add("@IsSelectionDefinition", command.IsSelectionDefinition, DbType.Boolean, ParameterDirection.Input);

                return _dbConnection.Query<string>("udsp_UNDA_Data_GetContent_Obj_Access_Render", param
                  , commandType: CommandType.StoredProcedure).ToList();
            }
            catch (Exception ex)
            {
                return null;
            }
        }

        /// <summary>
        /// Returns contact ids instead of names and sends only PropertiesId and
        /// IsSelectionDefinition. Each row's first column must convert to int; if it does not, the
        /// conversion error is caught and null is returned.
        /// </summary>
        public List<int> GetContactIdAccess(GetContentCommand command)
        {
            try
            {
                var param = new DynamicParameters();
                param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
                param.Add("@IsSelectionDefinition", command.IsSelectionDefinition, DbType.Boolean, ParameterDirection.Input);

                return _dbConnection.Query<int>("udsp_UNDA_Data_GetContent_Obj_Access_ContactId_Render", param
                  , commandType: CommandType.StoredProcedure).ToList();
            }
            catch (Exception ex)
            {
                return null;
            }
        }

        /// <summary>
        /// Among the methods taking GetContentCommand, only this one and GetOriginsPending also
        /// send ClientId. Any failure yields null.
        /// </summary>
        public List<string> GetOrigins(GetContentCommand command)
        {
            try
            {
                var param = new DynamicParameters();
                param.Add("@ClientId", command.ClientId, DbType.Int32, ParameterDirection.Input);
                param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
                param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
                param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);
                param.Add("@IsSelectionDefinition", command.IsSelectionDefinition, DbType.Boolean, ParameterDirection.Input);

                return _dbConnection.Query<string>("udsp_UNDA_Data_GetContentOrigin_Render", param
                  , commandType: CommandType.StoredProcedure).ToList();
            }
            catch (Exception ex)
            {
                return null;
            }
        }

        /// <summary>
        /// Pending counterpart of GetOrigins with the same five inputs and the same null-on-failure
        /// rule.
        /// </summary>
        public List<string> GetOriginsPending(GetContentCommand command)
        {
            try
            {
                var param = new DynamicParameters();
                param.Add("@ClientId", command.ClientId, DbType.Int32, ParameterDirection.Input);
                param.Add("@PropertiesId", command.PropertiesId, DbType.Int32, ParameterDirection.Input);
                param.Add("@LanguageId", command.LanguageId, DbType.Int32, ParameterDirection.Input);
                param.Add("@ContactId", command.ContactId, DbType.Int32, ParameterDirection.Input);
                param.Add("@IsSelectionDefinition", command.IsSelectionDefinition, DbType.Boolean, ParameterDirection.Input);

                return _dbConnection.Query<string>("udsp_UNDA_Data_GetContentOrigin_Pending_Render", param
                  , commandType: CommandType.StoredProcedure).ToList();
            }
            catch (Exception ex)
            {
                return null;
            }
        }

        /// <summary>
        /// 获取内容分页列表页
        /// </summary>
        /// <param name="objId">父级Id</param>
        /// <param name="clientId"></param>
        /// <param name="objClassId">内容父产品Id</param>
        public List<int> LoadContentPageList(int objId, int clientId, int objClassId)
        {
            // The anonymous object's property names become the procedure's Client_Id, Obj_Id and
            // Prod_Obj_Id parameters, so they must match it exactly; objClassId travels as
            // Prod_Obj_Id. Returns the matched object ids, or an empty list.
            return _dbConnection.Query<int>("udsp_UNDA_Data_Get_MatchedObjects", new
            {
                Client_Id = clientId,
                Obj_Id = objId,
                Prod_Obj_Id = objClassId
            }, commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 获取内容分页列表页
        /// </summary>
        /// <param name="command">列表页查询参数</param>
        public List<DataPublishListPage> GetList(GetContentListCommand command)
        {
            //页数
            var pageSize = command.PageSize < 0 ? int.MaxValue : command.PageSize;

            // pageSize above turns any negative value into int.MaxValue, so -1 asks for every row
            // on one page, while 0 is sent unchanged. These names carry no leading '@';
            // DynamicParameters accepts them with or without it.
            var paramList = new DynamicParameters();
            paramList.Add("contactId", command.ContactId, DbType.Int32, ParameterDirection.Input);
            paramList.Add("listId", command.ContentListId, DbType.Int32, ParameterDirection.Input);
            paramList.Add("pageIndex", command.PageIndex, DbType.Int32, ParameterDirection.Input);
            paramList.Add("pageSize", pageSize, DbType.Int32, ParameterDirection.Input);
            paramList.Add("langId", command.LangId, DbType.Int32, ParameterDirection.Input);
            paramList.Add("Date_AppointmentFrom", command.DateAppointmentFrom, DbType.DateTime, ParameterDirection.Input);
            paramList.Add("Date_AppointmentTo", command.DateAppointmentTo, DbType.DateTime, ParameterDirection.Input);
            paramList.Add("CheckFlashNews", command.CheckFlashNews, DbType.Boolean, ParameterDirection.Input);
            // totals is registered as an output parameter starting at 0; the method returns only
            // the mapped rows, so the total does not leave this method.
            paramList.Add("totals", 0, DbType.Int32, ParameterDirection.Output);

            // Filter id lists travel as plain strings and are passed through unchanged; their
            // format is whatever the procedure parses.
            paramList.Add("AppointmentTypeIds", command.AppointmentTypeIds, DbType.String, ParameterDirection.Input);
            paramList.Add("InvitationTypeIds", command.InvitationTypeIds, DbType.String, ParameterDirection.Input);
            paramList.Add("InvitedPersonIds", command.InvitedPersonIds, DbType.String, ParameterDirection.Input);
            paramList.Add("OptionalPersonIds", command.OptionalPersonIds, DbType.String, ParameterDirection.Input);
            paramList.Add("MeetingPlaceIds", command.MeetingPlaceIds, DbType.String, ParameterDirection.Input);

            paramList.Add("ProjectIds", command.ProjectIds, DbType.String, ParameterDirection.Input);
            paramList.Add("DossierIds", command.DossierIds, DbType.String, ParameterDirection.Input);
            paramList.Add("ThemeIds", command.ThemeIds, DbType.String, ParameterDirection.Input);
            paramList.Add("TagIds", command.TagIds, DbType.String, ParameterDirection.Input);

            // SortBy must be non-null here, since IndexOf is called on it directly. IndexOf
            // returns -1 when ' desc' is absent, so 'title' gives ascending; 'date desc' finds it
            // at 4 and gives descending. Text that starts with ' desc' returns 0 and still counts
            // as ascending.
            paramList.Add("isAscending", command.SortBy.IndexOf(" desc", StringComparison.OrdinalIgnoreCase) <= 0, DbType.Boolean, ParameterDirection.Input);
            // The column name is the lowercased text with ' asc' and ' desc' removed: 'Date DESC'
            // becomes 'date desc' and then 'date'. Direction and column reach the procedure as two
            // separate parameters.
            paramList.Add("sortBy", command.SortBy.ToLower().Replace(" asc", "").Replace(" desc", ""), DbType.String, ParameterDirection.Input);

            return _dbConnection.Query<DataPublishListPage>("udsp_UNDA_Data_Publish_ListPage_Query", paramList
             , commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 获取内容属性名称
        /// </summary>
        /// <param name="objId">内容Id</param>
        /// <param name="languageId">语言Id</param>
        /// <param name="basicId">属性基础表Id</param>
        /// <returns>内容属性名称</returns>
        public List<ContentPropertyLabelDto> GetContentPropertyLabels(int objId, int languageId, int basicId)
        {
            // Sends basicId as PropertyBasicId together with languageId; labels come back one DTO
            // per row, or an empty list when there are none.
            var paramList = new DynamicParameters();
            paramList.Add("@PropertyBasicId", basicId, DbType.Int32, ParameterDirection.Input);
            paramList.Add("@LanguageId", languageId, DbType.Int32, ParameterDirection.Input);

            return _dbConnection.Query<ContentPropertyLabelDto>("udsp_UNDA_GetContentPropertyLabels", paramList
             , commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 获取内容列表字段值
        /// </summary>
        /// <param name="listId">内容Id</param>
        /// <param name="clientId">租户Id</param>
        /// <param name="languageId">语言Id</param>
        /// <returns>内容列表字段值</returns>
        public List<FieldValue> GetListFieldValues(int listId, int clientId, int languageId)
        {
            // listId is sent as ListObjId alongside client and language; rows map by column name
            // onto FieldValue, and errors propagate.
            var paramList = new DynamicParameters();
            paramList.Add("@ClientId", clientId, DbType.Int32, ParameterDirection.Input);
            paramList.Add("@LanguageId", languageId, DbType.Int32, ParameterDirection.Input);
            paramList.Add("@ListObjId", listId, DbType.Int32, ParameterDirection.Input);

            return _dbConnection.Query<FieldValue>("udsp_UNDA_Data_Get_ListFieldValues", paramList
             , commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 新内容查询
        /// </summary>
        /// <param name="criteria">查询条件</param>
        /// <returns>新内容列表</returns>
        public List<DataPublishListPage> GetNewContentList(NewContentCriteria criteria)
        {
            // Unlike GetList, paging inputs are normalised before use, so a criteria object with
            // missing or negative values still produces a valid call.
            var paramList = new DynamicParameters();

            //页数
            var pageSize = criteria.PageSize < 0 ? int.MaxValue : criteria.PageSize;
            // Negative language and page index both become 0; for example, a PageIndex of -3 is
            // sent as 0, while a page size of -1 still becomes int.MaxValue.
            var langId = criteria.LanguageId < 0 ? 0 : criteria.LanguageId;
            var pageIndex = criteria.PageIndex < 0 ? 0 : criteria.PageIndex;
            // With no SortBy the query sorts by 'date desc', which below becomes sortBy 'date'
            // with isAscending false.
            var sortBy = !string.IsNullOrEmpty(criteria.SortBy) ? criteria.SortBy : "date desc";

            // A null ContactId is sent as 0, not as a database null.
            paramList.Add("contactId", criteria.ContactId.GetValueOrDefault(), DbType.Int32, ParameterDirection.Input);
            paramList.Add("listId", criteria.ContentListId, DbType.Int32, ParameterDirection.Input);
            paramList.Add("pageIndex", pageIndex, DbType.Int32, ParameterDirection.Input);
            paramList.Add("pageSize", pageSize, DbType.Int32, ParameterDirection.Input);
            paramList.Add("langId", langId, DbType.Int32, ParameterDirection.Input);

            // IsTopView, FromLastDay and HideViewed are specific to this procedure and are sent as
            // given, without clamping.
            paramList.Add("IsTopView", criteria.IsTopView, DbType.Boolean, ParameterDirection.Input);
            paramList.Add("FromLastDay", criteria.FromLastDay, DbType.Int32, ParameterDirection.Input);
            paramList.Add("HideViewed", criteria.HideViewed, DbType.Boolean, ParameterDirection.Input);
            //添加更新时间查询条件
            paramList.Add("DateFrom", criteria.DateFrom ?? (DateTime?)null, DbType.DateTime, ParameterDirection.Input);
            // A missing DateFrom or DateTo stays null, and Dapper sends it to the procedure as a
            // database null.
            paramList.Add("DateTo", criteria.DateTo ?? (DateTime?)null, DbType.DateTime, ParameterDirection.Input);

            paramList.Add("totals", 0, DbType.Int32, ParameterDirection.Output);

            paramList.Add("AppointmentTypeIds", criteria.AppointmentTypeIds, DbType.String, ParameterDirection.Input);
            paramList.Add("InvitationTypeIds", criteria.InvitationTypeIds, DbType.String, ParameterDirection.Input);
            paramList.Add("InvitedPersonIds", criteria.InvitedPersonIds, DbType.String, ParameterDirection.Input);
            paramList.Add("OptionalPersonIds", criteria.OptionalPersonIds, DbType.String, ParameterDirection.Input);
            paramList.Add("MeetingPlaceIds", criteria.MeetingPlaceIds, DbType.String, ParameterDirection.Input);

            paramList.Add("ProjectIds", criteria.ProjectIds, DbType.String, ParameterDirection.Input);
            paramList.Add("DossierIds", criteria.DossierIds, DbType.String, ParameterDirection.Input);
            paramList.Add("ThemeIds", criteria.ThemeIds, DbType.String, ParameterDirection.Input);
            paramList.Add("TagIds", criteria.TagIds, DbType.String, ParameterDirection.Input);

            // Same direction and column split as in GetList, applied to the defaulted sortBy, so
            // an empty SortBy can never cause an error here.
            paramList.Add("isAscending", sortBy.IndexOf(" desc", StringComparison.OrdinalIgnoreCase) <= 0, DbType.Boolean, ParameterDirection.Input);
            paramList.Add("sortBy", sortBy.ToLower().Replace(" asc", "").Replace(" desc", ""), DbType.String, ParameterDirection.Input);

            return _dbConnection.Query<DataPublishListPage>("udsp_UNDA_Data_Publish_ListPage_NewContent", paramList
             , commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 获取内容权限
        /// </summary>
        /// <param name="command">查询参数</param>
        /// <returns>内容权限</returns>
        public ObjAccessRoleDto GetObjAccessRole(GetObjAccessRoleCommand command)
        {
            var param = new DynamicParameters();
            param.Add("@ClientId", command.ClientId, DbType.Int32, ParameterDirection.Input);
            param.Add("@contactId", command.ContactId, DbType.Int32, ParameterDirection.Input);
            param.Add("@ObjId", command.ObjId, DbType.Int32, ParameterDirection.Input);

            // FirstOrDefault takes the first row, ignores any further rows and returns null when
            // there is none; this differs from GetContentProperties, which throws on a second row.
            return _dbConnection.Query<ObjAccessRoleDto>("udsp_UNDA_Data_GetObjAccessRole", param
              , commandType: CommandType.StoredProcedure).FirstOrDefault();
        }
    }
}
