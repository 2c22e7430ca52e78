/*
 * Reads content-property lookup lists, contact data and code tables from the database through
 * named stored procedures via Dapper, and turns them into label/value lists or group trees for
 * property fields. Public getters send command fields as parameters and return the rows as lists.
 * GetBaseContentDataSource picks a getter by FieldKey, converts the rows into DataSourceDto items
 * and, in an intranet environment, appends items read from XML files through IXmlService and
 * XmlContentHelper. Values built by CombindContentIds join a row id and a PropertyContentType
 * number, so the same id from different kinds of rows gives different values.
 */
using Dapper;
using Renmenex.ContentProperty.Domain.Base;
using Renmenex.ContentProperty.Domain.Code;
using Renmenex.ContentProperty.Domain.Dto;
using Renmenex.ContentProperty.Domain.Setting;
using Renmenex.ContentProperty.Domain.Xml;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace Renmenex.ContentProperty.Services
{
    /// <summary>
    /// Holds one database connection and one XML service for its whole lifetime and keeps no other
    /// state between calls, so every method works only from its arguments plus whatever the stored
    /// procedures or XML files return.
    /// </summary>
    public class BaseContentPropertyService : IBaseContentPropertyService
    {
        #region ctor

        /// <summary>
        /// Shared by every query in this class; Dapper opens it for the duration of a query when it
        /// is closed, and this class never disposes it.
        /// </summary>
        private IDbConnection _dbConnection;
        /// <summary>
        /// Used only by GetBaseContentFromXml, to check whether a property XML file exists and to
        /// load it.
        /// </summary>
        private readonly IXmlService _xmlService;

        public BaseContentPropertyService(IDbConnection dbConnection, IXmlService xmlService)
        {
            _dbConnection = dbConnection;
            _xmlService = xmlService;
        }

        #endregion

        #region IBaseContentService Implemention

        /// <summary>
        /// 取得內容類別清單
        /// </summary>
        /// <param name="propertyCommand"></param>
        /// <returns></returns>
        public List<BaseContentProperty> GetContentTypes(GetBaseContentPropertyCommand propertyCommand)
        {
            // The same five parameters (client, contact, language, web object id, active flag)
            // feed all seven base-content list queries, so a change to MakeBaseContentParameters
            // affects every one of them.
            var parameters = MakeBaseContentParameters(propertyCommand);

            // Query buffers all rows before ToList, so the result is a fully loaded list; a
            // procedure that returns no rows gives an empty list, not null.
            return _dbConnection.Query<BaseContentProperty>("udsp_UNDA_Base_GetContentTypes", parameters, commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 取得主題領域清單
        /// </summary>
        /// <param name="propertyCommand"></param>
        /// <returns></returns>
        public List<BaseContentProperty> GetContentThemes(GetBaseContentPropertyCommand propertyCommand)
        {
            var parameters = MakeBaseContentParameters(propertyCommand);

            return _dbConnection.Query<BaseContentProperty>("udsp_UNDA_Base_GetContentThemes", parameters, commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 取得會面地點清單
        /// </summary>
        /// <param name="propertyCommand"></param>
        /// <returns></returns>
        public List<BaseContentProperty> GetContentMeetingPlaces(GetBaseContentPropertyCommand propertyCommand)
        {
            var parameters = MakeBaseContentParameters(propertyCommand);

            // The procedure name here is singular, unlike the plural names of the other list
            // queries.
            return _dbConnection.Query<BaseContentProperty>("udsp_UNDA_Base_GetContentMeetingPlace", parameters, commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 取得標籤(Tag)清單
        /// </summary>
        /// <param name="propertyCommand"></param>
        /// <returns></returns>
        public List<BaseContentProperty> GetContentTags(GetBaseContentPropertyCommand propertyCommand)
        {
            var parameters = MakeBaseContentParameters(propertyCommand);

            return _dbConnection.Query<BaseContentProperty>("udsp_UNDA_Base_GetContentTags", parameters, commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 取得專案本位清單
        /// </summary>
        /// <param name="propertyCommand"></param>
        /// <returns></returns>
        public List<BaseContentProperty> GetContentProjects(GetBaseContentPropertyCommand propertyCommand)
        {
            var parameters = MakeBaseContentParameters(propertyCommand);

            return _dbConnection.Query<BaseContentProperty>("udsp_UNDA_Base_GetContentProjects", parameters, commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 取得檔名清單
        /// </summary>
        /// <param name="propertyCommand"></param>
        /// <returns></returns>
        public List<BaseContentProperty> GetContentDossiers(GetBaseContentPropertyCommand propertyCommand)
        {
            var parameters = MakeBaseContentParameters(propertyCommand);

            return _dbConnection.Query<BaseContentProperty>("udsp_UNDA_Base_GetContentDossiers", parameters, commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 取得內容來源(新聞社)清單
        /// </summary>
        /// <param name="propertyCommand"></param>
        /// <returns></returns>
        public List<BaseContentProperty> GetContentOrigins(GetBaseContentPropertyCommand propertyCommand)
        {
            var parameters = MakeBaseContentParameters(propertyCommand);

            return _dbConnection.Query<BaseContentProperty>("udsp_UNDA_Base_GetContentOrigins", parameters, commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 取得內容聯播關係清單
        /// </summary>
        /// <param name="command"></param>
        /// <returns></returns>
        public List<BaseContentExpressionProperty> GetContentExpressionLinks(GetBaseContentExpressionCommand command)
        {
            // Expression queries use the smaller parameter set without a contact id.
            var parameters = MakeBaseContentExpressionParameters(command);

            return _dbConnection.Query<BaseContentExpressionProperty>("udsp_UNDA_Base_GetContentExpressionLinks", parameters, commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 取得內容聯播關係—詞庫資料
        /// </summary>
        /// <param name="command"></param>
        /// <returns></returns>
        public List<BaseContentExpressionProperty> GetContentExpressionGlossary(GetBaseContentExpressionCommand command)
        {
            var parameters = MakeBaseContentExpressionParameters(command);

            return _dbConnection.Query<BaseContentExpressionProperty>("udsp_UNDA_Base_GetContentExpressionGlossary", parameters, commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 取得聯絡人名單
        /// </summary>
        /// <param name="command"></param>
        /// <returns></returns>
        public List<ContactDto> GetContacts(GetContactCommand command)
        {
            // Dapper maps anonymous-object property names to procedure parameters, so renaming
            // ClientId or LanguageId here changes which parameter gets the value.
            var parameters = new
            {
                ClientId = command.ClientId,
                LanguageId = command.LanguageId
            };

            return _dbConnection.Query<ContactDto>(@"udsp_UNDA_Data_GetContacts", parameters, commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 取得連絡人登入資訊
        /// </summary>
        /// <param name="command"></param>
        /// <returns></returns>
        public List<ContactLoginDto> GetContactLogins(GetContactLoginCommand command)
        {
            // Only client and web object id are sent; language and active flag are not part of
            // this lookup.
            var parameters = new DynamicParameters();
            parameters.Add("@ClientId", command.ClientId);
            parameters.Add("@ObjWebId", command.ObjWebId);

            return _dbConnection.Query<ContactLoginDto>(@"udsp_UNDA_Data_GetContactLogins", parameters, commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 取得連絡人登入群組
        /// </summary>
        /// <param name="command"></param>
        /// <returns></returns>
        public List<ContactLoginGroupDto> GetContactLoginGroups(GetContactLoginGroupCommand command)
        {
            // All five command fields go to the procedure; IsActive is passed as given, so how a
            // null or false flag filters rows depends on the procedure.
            var parameters = new DynamicParameters();
            parameters.Add("@ClientId", command.ClientId);
            parameters.Add("@ContactId", command.ContactId);
            parameters.Add("@ObjWebId", command.ObjWebId);
            parameters.Add("@LanguageId", command.LanguageId);
            parameters.Add("@IsActive", command.IsActive);

            return _dbConnection.Query<ContactLoginGroupDto>(@"udsp_UNDA_Data_GetContactLoginGroups", parameters, commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 取得編碼內容屬性外掛值(COFI)
        /// </summary>
        /// <param name="command"></param>
        /// <returns></returns>
        public List<ContentPropertyValueDto> GetCodeContentProperties(GetCodeContentPropertyCommand command, FieldKey fieldKey)
        {
            // Stays empty when fieldKey matches none of the six cases below, and that empty value
            // is what selects the no-query branch.
            var sp = string.Empty;
            switch (fieldKey)
            {
                case FieldKey.CoFi_EditorStatus:
                    sp = "udsp_UNDA_Code_GetEditorContentStatus";
                    break;
                case FieldKey.CoFi_ContentStatus:
                    sp = "udsp_UNDA_Code_GetContentStatus";
                    break;
                case FieldKey.CoFi_Classification:
                    sp = "udsp_UNDA_Code_GetContentClassifications";
                    break;
                case FieldKey.CoFi_Priority:
                    sp = "udsp_UNDA_Code_GetContentPriorities";
                    break;
                case FieldKey.CoFi_AppointmentType:
                    sp = "udsp_UNDA_Code_GetContentAppointmentTypes";
                    break;
                case FieldKey.CoFi_InvitationType:
                    sp = "udsp_UNDA_Code_GetContentAppointmentInvitationTypes";
                    break;
            }

            // Guards against calling Dapper with an empty command text for an unsupported
            // FieldKey.
            if (!string.IsNullOrWhiteSpace(sp))
            {
                // All six procedures receive the same four parameters, so they must each accept
                // client, web object id, language and active flag.
                var dtos = _dbConnection.Query<ContentPropertyValueDto>(
                        sp
                        , new
                        {
                            ClientId = command.ClientId,
                            ObjWebId = command.ObjWebId,
                            LanguageId = command.LanguageId,
                            IsActive = command.IsActive
                        }
                        , commandType: CommandType.StoredProcedure).ToList();

                return dtos;
            }
            else
            {
                // An unsupported FieldKey returns an empty list without touching the database, so
                // callers never get null from this method.
                return new List<ContentPropertyValueDto>();
            }
        }


        /// <summary>
        /// 取得內容屬性欄位Mapping
        /// </summary>
        /// <param name="languageId"></param>
        /// <returns></returns>
        public List<ContentPropertyFieldDto> GetCodeContentPropertyFields(int languageId)
        {
            // Loads the field-name mapping for one language; MakeAllowFilterDataSource filters
            // this list to decide which fields can be offered as filters.
            var dtos = _dbConnection.Query<ContentPropertyFieldDto>(@"udsp_UNDA_Code_GetContentPropFields"
                        , new
                        {
                            LanguageId = languageId
                        }
                        , commandType: CommandType.StoredProcedure).ToList();

            return dtos;
        }


        /// <summary>
        /// 取得內容屬性資料(參考BaseContentPropertyService)
        /// </summary>
        /// <param name="propertyCommand"></param>
        /// <param name="fieldKey"></param>
        /// <returns></returns>
        public List<DataSourceDto> GetBaseContentDataSource(GetBaseContentPropertyCommand propertyCommand, FieldKey fieldKey)
        {
            // Left null when fieldKey matches none of the cases below; the XML step may still fill
            // it, and otherwise null is returned.
            List<DataSourceDto> dataSource = null;
            switch (fieldKey)
            {
                case FieldKey.CoFi_ContentExpressionLinking:
                    // The expression command copies four fields from the property command;
                    // ContactId is not carried over because the expression queries do not send it.
                    var linkCmd = new GetBaseContentExpressionCommand()
                    {
                        ClientId = propertyCommand.ClientId,
                        LanguageId = propertyCommand.LanguageId,
                        IsActive = propertyCommand.IsActive,
                        ObjWebId = propertyCommand.ObjWebId
                    };
                    // Expression rows are converted with ToDataSource, so their values are the
                    // bare id without the ":type" suffix used by the other cases.
                    dataSource = ToDataSource(GetContentExpressionLinks(linkCmd));
                    break;
                case FieldKey.CoFi_ContentExpressionGlossary:
                    var glossaryCmd = new GetBaseContentExpressionCommand()
                    {
                        ClientId = propertyCommand.ClientId,
                        LanguageId = propertyCommand.LanguageId,
                        IsActive = propertyCommand.IsActive,
                        ObjWebId = propertyCommand.ObjWebId
                    };
                    dataSource = ToDataSource(GetContentExpressionGlossary(glossaryCmd));
                    break;
                // Each pending key shares its plain key's query, so both return the same database
                // rows.
                case FieldKey.CoFi_ContentOrigin:
                case FieldKey.CoFi_ContentOrigin_Pending:
                    // Only origins are tagged with PropertyContentType.Origin; the other base
                    // lists below use None, so their values differ from origin values only by that
                    // type number.
                    dataSource = MakeContentPropertyDataSource(GetContentOrigins(propertyCommand), PropertyContentType.Origin);
                    break;
                case FieldKey.CoFi_ContentType:
                case FieldKey.CoFi_ContentType_Pending:
                    dataSource = MakeContentPropertyDataSource(GetContentTypes(propertyCommand), PropertyContentType.None);
                    break;
                case FieldKey.CoFi_ContentTheme:
                case FieldKey.CoFi_ContentTheme_Pending:
                    dataSource = MakeContentPropertyDataSource(GetContentThemes(propertyCommand), PropertyContentType.None);
                    break;
                case FieldKey.CoFi_ContentTag:
                case FieldKey.CoFi_ContentTag_Pending:
                    dataSource = MakeContentPropertyDataSource(GetContentTags(propertyCommand), PropertyContentType.None);
                    break;
                case FieldKey.CoFi_ContentProject:
                case FieldKey.CoFi_ContentProject_Pending:
                    dataSource = MakeContentPropertyDataSource(GetContentProjects(propertyCommand), PropertyContentType.None);
                    break;
                case FieldKey.CoFi_ContentDossier:
                case FieldKey.CoFi_ContentDossier_Pending:
                    dataSource = MakeContentPropertyDataSource(GetContentDossiers(propertyCommand), PropertyContentType.None);
                    break;
                case FieldKey.CoFi_ContentMeetingPlace:
                    dataSource = MakeContentPropertyDataSource(GetContentMeetingPlaces(propertyCommand), PropertyContentType.None);
                    break;
                // This case reads field definitions rather than base content, so its values are
                // field ids rather than combined id strings.
                case FieldKey.CoFi_Settings_AllowFilterBy:
                    dataSource = MakeAllowFilterDataSource(propertyCommand.LanguageId);
                    break;
            }

            // Runs for every key, including keys that matched no case above; in that case the XML
            // list alone can become the result.
            var newsList = GetBaseContentFromXml(propertyCommand, fieldKey);

            // An empty XML list is treated like null and leaves the database result untouched.
            if (newsList != null && newsList.Any())
            {
                // XML items are appended after the database items, and neither list is checked
                // against the other, so an id present in both appears twice.
                if (dataSource != null)
                    dataSource.AddRange(newsList);
                else
                    dataSource = newsList;
            }

            // May be null: when no case above matched and the XML step added nothing.
            return dataSource;
        }

        /// <summary>
        /// 取得群組類別
        /// </summary>
        /// <param name="clientId"></param>
        /// <param name="languageId"></param>
        public List<GroupTypeDto> GetGroupTypes(int clientId, int languageId)
        {
            // Parameters are added with explicit "@" names through DynamicParameters, the same
            // style as the contact queries above.
            var parameters = new DynamicParameters();
            parameters.Add("@ClientId", clientId);
            parameters.Add("@LanguageId", languageId);

            return _dbConnection.Query<GroupTypeDto>(@"udsp_UNDA_Base_GetContactLogin_Group_Types", parameters, commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 取得權限
        /// </summary>
        /// <param name="clientId"></param>
        /// <param name="languageId"></param>
        public List<RightDto> GetRights(int clientId, int languageId)
        {
            var parameters = new DynamicParameters();
            parameters.Add("@ClientId", clientId);
            parameters.Add("@LanguageId", languageId);

            return _dbConnection.Query<RightDto>(@"udsp_UNDA_Code_Rights", parameters, commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 將Id與屬性類別組合為字串
        /// </summary>
        /// <param name="id"></param>
        /// <param name="type"></param>
        /// <returns></returns>
        public string CombindContentIds(object id, PropertyContentType type)
        {
            // Formats as "id:type" with the enum's numeric value; an id of 42 with a type whose
            // underlying value is 3 yields "42:3", and a null id yields ":3".
            return string.Format("{0}:{1}", id, (int)type);
        }

        /// <summary>
        /// 將聯絡人資料轉換為內容屬性欄位資料
        /// </summary>
        /// <param name="contacts"></param>
        public List<DataSourceDto> MakeContactsDataSource(List<ContactDto> contacts)
        {
            var datasources = new List<DataSourceDto>();
            // A null contact list gives an empty result rather than null, matching the other
            // Make…DataSource methods.
            if (contacts != null)
            {
                contacts.ForEach(c =>
                {
                    // Label is the contact's full name and the value carries the Contact type, so
                    // a contact id and a login id with the same number still produce different
                    // values.
                    var ds = new DataSourceDto
                    {
                        Label = c.Fullname,
                        Value = CombindContentIds(c.ContactId, PropertyContentType.Contact)
                    };
                    datasources.Add(ds);
                });
            }

            return datasources;
        }

        /// <summary>
        /// 將連絡人登入資料轉換為內容屬性欄位資料
        /// </summary>
        /// <param name="contactLogins"></param>
        public List<DataSourceDto> MakeContactLoginsDataSource(List<ContactLoginDto> contactLogins)
        {
            var datasources = new List<DataSourceDto>();
            if (contactLogins != null)
            {
                contactLogins.ForEach(c =>
                {
                    // Uses ContactLoginId with the ContactLogin type, so these values match the
                    // ones built for logins elsewhere in this class.
                    var ds = new DataSourceDto
                    {
                        Label = c.Fullname,
                        Value = CombindContentIds(c.ContactLoginId, PropertyContentType.ContactLogin)
                    };
                    datasources.Add(ds);
                });
            }

            return datasources;
        }

        /// <summary>
        /// 將連絡人群組資料轉換為內容屬性欄位資料
        /// </summary>
        /// <param name="contactLoginGroups"></param>
        public List<DataSourceDto> MakeContactLoginGroupsDataSource(List<ContactLoginGroupDto> contactLoginGroups)
        {
            var datasources = new List<DataSourceDto>();
            if (contactLoginGroups != null)
            {
                contactLoginGroups.ForEach(g =>
                {
                    // Values use the same id and type as the tree nodes built in
                    // MakeGroupTypeTree, so a flat group list and the tree produce matching values
                    // for the same group.
                    var ds = new DataSourceDto
                    {
                        Label = g.GroupName,
                        Value = CombindContentIds(g.ContBaseContactLoginGroupId, PropertyContentType.ContactLoginGroup)
                    };
                    datasources.Add(ds);
                });
            }

            return datasources;
        }

        /// <summary>
        /// 製作連絡人群組樹狀結構
        /// </summary>
        /// <param name="contactLoginGroups"></param>
        public List<GroupTypeTree> MakeGroupTypeTree(List<ContactLoginGroupDto> contactLoginGroups)
        {
            // Null input gives an empty tree instead of throwing inside ForEach.
            if (contactLoginGroups == null) return new List<GroupTypeTree>();

            var groupTypes = new List<GroupTypeTree>();
            contactLoginGroups.ForEach(c =>
            {
                // Collects distinct group types in the order they first appear in the input; a
                // linear All check per row keeps that order without a dictionary.
                if (groupTypes.All(g => g.Id != c.GroupTypeId))
                {
                    var groupType = new GroupTypeTree
                    {
                        Id = c.GroupTypeId,
                        GroupTypeName = c.GroupTypeName
                    };
                    groupTypes.Add(groupType);
                }
            });

            foreach (var groupType in groupTypes)
            {
                // Sorting by OrderNo here fixes sibling order at every depth, because AddChildNode
                // scans this already sorted list.
                var groupsDto = contactLoginGroups.Where(g => g.GroupTypeId == groupType.Id)
                    .OrderBy(g => g.OrderNo)
                    .ToList();
                // Only rows whose parent id is 0 become roots. Example: rows A (id 1, parent 0,
                // order 2), B (id 2, parent 0, order 1) and C (id 3, parent 1) give roots B then
                // A, with C under A.
                var rootNodes = groupsDto.Where(g => g.ContBaseContactLoginGroupIdParent == 0).ToList();
                rootNodes.ForEach(r =>
                {
                    var rootNode = new ContactLoginGroupTree
                    {
                        ParentId = r.ContBaseContactLoginGroupIdParent,
                        Id = r.ContBaseContactLoginGroupId,
                        Value = CombindContentIds(r.ContBaseContactLoginGroupId, PropertyContentType.ContactLoginGroup),
                        Label = r.GroupName
                    };
                    groupType.Groups.Add(rootNode);
                    // Children are looked up only within this group type's rows, so a row whose
                    // parent belongs to another type, or is absent, is never attached to the tree.
                    AddChildNode(rootNode, groupsDto);
                });
            }

            return groupTypes;
        }


        /// <summary>
        /// 打包內容類別清單為內容屬性
        /// </summary>
        /// <param name="properties"></param>
        /// <param name="type"></param>
        public List<DataSourceDto> MakeContentPropertyDataSource(List<BaseContentProperty> properties, PropertyContentType type)
        {
            // A null list yields an empty list; each row keeps ContentValue as the label and gets
            // a combined "id:type" value.
            return properties?.Select(p => new DataSourceDto
            {
                Label = p.ContentValue,
                Value = CombindContentIds(p.Id, type)
            }).ToList() ?? new List<DataSourceDto>();
        }

        /// <summary>
        /// 打包選擇條件清單為資料源格式
        /// </summary>
        /// <param name="languageId"></param>
        public List<DataSourceDto> MakeAllowFilterDataSource(int languageId)
        {
            var dataSource = new List<DataSourceDto>();

            // Fields come back in the procedure's order, and that order is kept in the filter
            // list.
            var fields = GetCodeContentPropertyFields(languageId);
            if (fields != null && fields.Any())
            {
                fields.ForEach(dto =>
                {
                    // Only these thirteen field keys are offered as filters; any other key
                    // returned by the procedure is skipped.
                    if (dto.FieldKey == FieldKey.CoFi_AppointmentType ||
                        dto.FieldKey == FieldKey.CoFi_InvitedPerson ||
                        dto.FieldKey == FieldKey.CoFi_InvitationType ||
                        dto.FieldKey == FieldKey.CoFi_OptionalPerson ||
                        dto.FieldKey == FieldKey.CoFi_ContentMeetingPlace ||
                        dto.FieldKey == FieldKey.CoFi_ContentProject ||
                        dto.FieldKey == FieldKey.CoFi_ContentProject_Pending ||
                        dto.FieldKey == FieldKey.CoFi_ContentDossier ||
                        dto.FieldKey == FieldKey.CoFi_ContentDossier_Pending ||
                        dto.FieldKey == FieldKey.CoFi_ContentTheme ||
                        dto.FieldKey == FieldKey.CoFi_ContentTheme_Pending ||
                        dto.FieldKey == FieldKey.CoFi_ContentTag ||
                        dto.FieldKey == FieldKey.CoFi_ContentTag_Pending)
                    {
                        // Value is the field's own id as plain text, not a combined "id:type"
                        // string, so callers must not parse it with the ':' format.
                        dataSource.Add(new DataSourceDto
                        {
                            Label = dto.FieldName,
                            Value = dto.Id.ToString()
                        });
                    }
                });
            }
            return dataSource;
        }

        #endregion

        #region private methods

        /// <summary>
        /// Attaches, depth first, every row in dtos whose parent id equals parentNode.Id, then
        /// recurses into each new node.
        /// </summary>
        private void AddChildNode(ContactLoginGroupTree parentNode, List<ContactLoginGroupDto> dtos)
        {
            // The scan keeps the order of dtos, which MakeGroupTypeTree has already sorted by
            // OrderNo, so children come out in OrderNo order.
            var contactLoginGroups = dtos.Where(dto => dto.ContBaseContactLoginGroupIdParent == parentNode.Id).ToList();

            contactLoginGroups.ForEach(c =>
            {
                var node = new ContactLoginGroupTree
                {
                    ParentId = c.ContBaseContactLoginGroupIdParent,
                    Id = c.ContBaseContactLoginGroupId,
                    Value = CombindContentIds(c.ContBaseContactLoginGroupId, PropertyContentType.ContactLoginGroup),
                    Label = c.GroupName
                };
                parentNode.Children.Add(node);
                // Recursion passes the full per-type list again, so each level rescans all rows;
                // it stops on a node that no row names as its parent.
                AddChildNode(node, dtos);
            });
        }

        /// <summary>
        /// BaseProperty資料集轉 ContentPropertyData型別
        /// </summary>
        /// <param name="properties"></param>
        /// <returns></returns>
        private List<DataSourceDto> ToDataSource(List<BaseContentExpressionProperty> properties)
        {
            // Unlike MakeContentPropertyDataSource, the value is the bare id with no type suffix.
            return properties?.Select(p => new DataSourceDto
            {
                Label = p.ContentValue,
                Value = p.Id.ToString()
            }).ToList() ?? new List<DataSourceDto>();
        }

        private DynamicParameters MakeBaseContentParameters(GetBaseContentPropertyCommand propertyCommand)
        {
            var parameters = new DynamicParameters();
            parameters.Add("@ClientId", propertyCommand.ClientId);
            parameters.Add("@ContactId", propertyCommand.ContactId);
            parameters.Add("@LanguageId", propertyCommand.LanguageId);
            parameters.Add("@ObjWebId", propertyCommand.ObjWebId);
            parameters.Add("@IsActive", propertyCommand.IsActive);

            return parameters;
        }

        private DynamicParameters MakeBaseContentExpressionParameters(GetBaseContentExpressionCommand command)
        {
            var parameters = new DynamicParameters();
            parameters.Add("@ClientId", command.ClientId);
            parameters.Add("@LanguageId", command.LanguageId);
            parameters.Add("@ObjWebId", command.ObjWebId);
            parameters.Add("@IsActive", command.IsActive);

            return parameters;
        }

        private List<DataSourceDto> GetBaseContentFromXml(GetBaseContentPropertyCommand command, FieldKey fieldKey)
        {
            // Outside an intranet environment XML files are never read, and null makes the caller
            // keep only the database rows.
            if (!SettingHelper.IsIntranetEnvironmentRunning(0))
                return null;

            // The table name is derived from the field key and is used both to test for the file
            // and to load it, under the same "Base" argument.
            string tableName = XmlContentHelper.GetBaseContentTableName(fieldKey);
            if (_xmlService.ExistPropertyXmlFile(tableName, "Base"))
            {
                // Only the seven plain base-content keys load XML; pending keys, expression keys
                // and the filter-settings key fall through and get null.
                switch (fieldKey)
                {
                    case FieldKey.CoFi_ContentOrigin:
                        var origins = _xmlService.FromXml<BaseContentList<BaseContentOrigin, BaseContentOriginLang>>(tableName, "Base");
                        // Each helper receives this service along with the loaded list and the
                        // original command.
                        return XmlContentHelper.GetOriginBaseContentDataSource(this, origins, command);

                    case FieldKey.CoFi_ContentType:
                        var types = _xmlService.FromXml<BaseContentList<BaseContentType, BaseContentTypeLang>>(tableName, "Base");
                        return XmlContentHelper.GetTypeBaseContentDataSource(this, types, command);

                    case FieldKey.CoFi_ContentTheme:
                        var themes = _xmlService.FromXml<BaseContentList<BaseContentThemes, BaseContentThemesLang>>(tableName, "Base");
                        return XmlContentHelper.GetThemeBaseContentDataSource(this, themes, command);

                    case FieldKey.CoFi_ContentTag:
                        var tags = _xmlService.FromXml<BaseContentList<BaseContentTags, BaseContentTagsLang>>(tableName, "Base");
                        return XmlContentHelper.GetTagBaseContentDataSource(this, tags, command);

                    case FieldKey.CoFi_ContentProject:
                        var projects = _xmlService.FromXml<BaseContentList<BaseContentProjects, BaseContentProjectsLang>>(tableName, "Base");
                        return XmlContentHelper.GetProjectBaseContentDataSource(this, projects, command);

                    case FieldKey.CoFi_ContentDossier:
                        var dossiers = _xmlService.FromXml<BaseContentList<BaseContentDossiers, BaseContentDossiersLang>>(tableName, "Base");
                        return XmlContentHelper.GetDossierBaseContentDataSource(this, dossiers, command);

                    case FieldKey.CoFi_ContentMeetingPlace:
                        var meetings = _xmlService.FromXml<BaseContentList<BaseContentMeetingPlace, BaseContentMeetingPlaceLang>>(tableName, "Base");
                        return XmlContentHelper.GetMeetingPlaceBaseContentDataSource(this, meetings, command);
                }
            }

            // Reached when the file does not exist or the key has no XML case; the caller treats
            // null the same as an empty list.
            return null;
        }

        #endregion
    }
}
