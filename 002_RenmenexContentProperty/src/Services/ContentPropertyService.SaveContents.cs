/*
 * Saves an object's content properties by calling stored procedures through Dapper on the shared
 * _dbConnection. SaveObjContents goes through each field of a command and routes it by FieldKey.
 * Individual rights go to SaveObjAccessRightIndividual. Role-based rights and user content go to
 * SaveObjAccess once for each distinct role. Every other recognised key maps to one stored
 * procedure that receives the field's selected ids from GetContentIds. The other methods each wrap
 * a single stored procedure call, for list page publishing or for per-language content text.
 */
using Dapper;
using Renmenex.ContentProperty.Domain.Code;
using Renmenex.ContentProperty.Domain.Dto;
using Renmenex.ContentProperty.Services;
using System.Linq;

namespace Renmenex.ContentProperty.Services
{
    public partial class ContentPropertyService : IContentPropertyService
    {
        /// <summary>
        /// Writes the access rows of one rights field for one role. It asks GetContentIds for the
        /// field's Contact ids and ContactLoginGroup ids, passing the role along. Both lists go to
        /// the procedure together with the object, structure and history log identifiers.
        /// SaveObjContents calls it once for each distinct role in the field's contents.
        /// </summary>
        private void SaveObjAccess(SaveObjContentPropertiesCommand command, FieldDto field, LoginRole role, int historyLogId)
        {
            var listContent = GetContentIds(field, PropertyContentType.Contact, role);
            var listContentLoginGroups = GetContentIds(field, PropertyContentType.ContactLoginGroup, role);
            var param = new DynamicParameters();
            param.Add("@ClientId", command.ClientId);
            param.Add("@ObjWebId", command.ObjWebId);
            param.Add("@ObjId", command.ObjId);
            param.Add("@ContactId", command.ContactId);
            param.Add("@ContactLoginGroupId", 0);
            param.Add("@SelectedDataContactIds", listContent);
            param.Add("@SelectedContactLoginGroupIds", listContentLoginGroups);
            // The role is sent as its underlying integer value, not as a name.
            param.Add("@ContactLoginRoleId", (int)role);
            param.Add("@StructureId", field.StructureId);
            // ToString on the enum sends the member name, such as "CoFi_RightsUserContent", rather
            // than its numeric value.
            param.Add("@FieldKey", field.FieldKey.ToString());
            param.Add("@HistoryLogId", historyLogId);
            _dbConnection.Execute("udsp_UNDA_Save_UNDA_Data_Obj_Access", param, commandType: System.Data.CommandType.StoredProcedure);
        }
        /// <summary>
        /// Writes every field of the command in turn, each with its own stored procedure call. A
        /// null or empty Fields collection writes nothing at all. The objContentPropertiesId value
        /// is used only by the non-rights fields in the switch, while historyLogId reaches every
        /// branch.
        /// </summary>
        public void SaveObjContents(SaveObjContentPropertiesCommand command, int objContentPropertiesId, int historyLogId)
        {
            if (command.Fields != null && command.Fields.Any())
            {
                foreach (var field in command.Fields)
                {
                    // The procedure name stays empty unless the switch below matches the field's
                    // key. An empty name makes the field a silent no-op at the check after the
                    // switch.
                    string sp = string.Empty;
                    // A fresh parameter set is built for each field, so values added for one
                    // field's procedure never carry over to the next. The two rights branches
                    // ignore this set and build their own.
                    var param = new DynamicParameters();
                    param.Add("@ClientId", command.ClientId);
                    param.Add("@ObjWebId", command.ObjWebId);
                    param.Add("@ContactId", command.ContactId);
                    param.Add("@ContactLoginGroupId", 0);
                    // Individual rights are saved in one call, with no split by role.
                    if (field.FieldKey == FieldKey.CoFi_RightsUserGroup)
                    {
                        SaveObjAccessRightIndividual(command, field, historyLogId);
                    }
                    else if (field.FieldKey == FieldKey.CoFi_RightsUserGroupRoleBased || field.FieldKey == FieldKey.CoFi_RightsUserContent)
                    {
                        // A role-based field with no contents writes nothing here, so no access
                        // procedure runs for it.
                        if (field.Contents != null && field.Contents.Any())
                        {
                            // Entries without a role are skipped, and duplicate roles are
                            // collapsed. For example, contents with roles A, B, A and none give
                            // [A, B], so SaveObjAccess runs twice.
                            var listLoginRoles = field.Contents.Where(c => c.Role.HasValue).Select(r => r.Role.Value).Distinct().ToList();
                            listLoginRoles.ForEach(role => SaveObjAccess(command, field, role, historyLogId));
                        }
                    }
                    else
                    {
                        // These two parameters are added only for the non-rights keys that go
                        // through the switch.
                        param.Add("@ObjContentPropertiesId", objContentPropertiesId);
                        param.Add("@HistoryLogId", historyLogId);
                        // Most content kinds come in pairs: a live key and a _Pending key. Both
                        // keys in a pair build the same parameters and differ only in the
                        // procedure name.
                        switch (field.FieldKey)
                        {
                            #region Contents

                            // Origin needs three separate id lists, one each for the Origin,
                            // ContactLogin and ContactLoginGroup content types, sent as three
                            // parameters.
                            case FieldKey.CoFi_ContentOrigin:
                                var listOriginedContent = GetContentIds(field, PropertyContentType.Origin);
                                var listOriginedContentLogins = GetContentIds(field, PropertyContentType.ContactLogin);
                                var listOriginedContentLoginGroups = GetContentIds(field, PropertyContentType.ContactLoginGroup);
                                param.Add("@SelectedIds", listOriginedContent);
                                param.Add("@SelectedContactLoginIds", listOriginedContentLogins);
                                param.Add("@SelectedContactLoginGroupIds", listOriginedContentLoginGroups);
                                sp = "udsp_UNDA_Save_Data_ObjContent_Origin";
                                break;
                            case FieldKey.CoFi_ContentOrigin_Pending:
                                var listOriginedContentPending = GetContentIds(field, PropertyContentType.Origin);
                                var listOriginedContentLoginsPending = GetContentIds(field, PropertyContentType.ContactLogin);
                                var listOriginedContentLoginGroupsPending = GetContentIds(field, PropertyContentType.ContactLoginGroup);
                                param.Add("@SelectedIds", listOriginedContentPending);
                                param.Add("@SelectedContactLoginIds", listOriginedContentLoginsPending);
                                param.Add("@SelectedContactLoginGroupIds", listOriginedContentLoginGroupsPending);
                                sp = "udsp_UNDA_Save_Data_ObjContent_Origin_Pending";
                                break;

                            // Types, themes, tags, projects, dossiers and the meeting place call
                            // GetContentIds without a type filter. Each sends its single list as
                            // @SelectedIds.
                            case FieldKey.CoFi_ContentType:
                                var listContentTypes = GetContentIds(field);
                                param.Add("@SelectedIds", listContentTypes);
                                sp = "udsp_UNDA_Save_Data_ObjContent_Type";
                                break;
                            case FieldKey.CoFi_ContentType_Pending:
                                var listContentTypesPending = GetContentIds(field);
                                param.Add("@SelectedIds", listContentTypesPending);
                                sp = "udsp_UNDA_Save_Data_ObjContent_Type_Pending";
                                break;
                            case FieldKey.CoFi_ContentTheme:
                                var listThemes = GetContentIds(field);
                                param.Add("@SelectedIds", listThemes);
                                sp = "udsp_UNDA_Save_Data_ObjContent_Themes";
                                break;
                            case FieldKey.CoFi_ContentTheme_Pending:
                                var listThemesPending = GetContentIds(field);
                                param.Add("@SelectedIds", listThemesPending);
                                sp = "udsp_UNDA_Save_Data_ObjContent_Themes_Pending";
                                break;
                            case FieldKey.CoFi_ContentTag:
                                var listTags = GetContentIds(field);
                                param.Add("@SelectedIds", listTags);
                                sp = "udsp_UNDA_Save_Data_ObjContent_Tags";
                                break;
                            case FieldKey.CoFi_ContentTag_Pending:
                                var listTagsPending = GetContentIds(field);
                                param.Add("@SelectedIds", listTagsPending);
                                sp = "udsp_UNDA_Save_Data_ObjContent_Tags_Pending";
                                break;
                            case FieldKey.CoFi_ContentProject:
                                var listProjects = GetContentIds(field);
                                param.Add("@SelectedIds", listProjects);
                                sp = "udsp_UNDA_Save_Data_ObjContent_Projects";
                                break;
                            case FieldKey.CoFi_ContentProject_Pending:
                                var listProjectsPending = GetContentIds(field);
                                param.Add("@SelectedIds", listProjectsPending);
                                sp = "udsp_UNDA_Save_Data_ObjContent_Projects_Pending";
                                break;
                            case FieldKey.CoFi_ContentDossier:
                                var listDossiers = GetContentIds(field);
                                param.Add("@SelectedIds", listDossiers);
                                sp = "udsp_UNDA_Save_Data_ObjContent_Dossiers";
                                break;

                            case FieldKey.CoFi_ContentDossier_Pending:
                                var listDossiersPending = GetContentIds(field);
                                param.Add("@SelectedIds", listDossiersPending);
                                sp = "udsp_UNDA_Save_Data_ObjContent_Dossiers_Pending";
                                break;

                            case FieldKey.CoFi_ContentMeetingPlace:
                                var listMeetingPlaces = GetContentIds(field);
                                param.Add("@SelectedIds", listMeetingPlaces);
                                sp = "udsp_UNDA_Save_Data_ObjContent_MeetingPlace";
                                break;
                            // Author and publisher split the field's contents into contacts and
                            // contact login groups. They also pass the field's StructureId, which
                            // the simple id-list keys do not send.
                            case FieldKey.CoFi_Author:
                                var listAuthors = GetContentIds(field, PropertyContentType.Contact);
                                var listAuthorsLoginGroups = GetContentIds(field, PropertyContentType.ContactLoginGroup);
                                param.Add("@SelectedDataContactIds", listAuthors);
                                param.Add("@SelectedContactLoginGroupIds", listAuthorsLoginGroups);
                                param.Add("@StructureId", field.StructureId);
                                sp = "udsp_UNDA_Save_Data_ObjContent_Author";
                                break;
                            case FieldKey.CoFi_Publisher:
                                var listPublishers = GetContentIds(field, PropertyContentType.Contact);
                                var listPublishersLoginGroups = GetContentIds(field, PropertyContentType.ContactLoginGroup);
                                param.Add("@SelectedDataContactIds", listPublishers);
                                param.Add("@SelectedContactLoginGroupIds", listPublishersLoginGroups);
                                param.Add("@StructureId", field.StructureId);
                                sp = "udsp_UNDA_Save_Data_ObjContent_Publisher";
                                break;
                            // The three appointment-related keys share the same parameter
                            // building. The if chain below then picks the procedure for the
                            // specific key.
                            case FieldKey.CoFi_OptionalPerson:
                            case FieldKey.CoFi_InvitedPerson:
                            case FieldKey.CoFi_Responsible:
                                var listAppointment = GetContentIds(field, PropertyContentType.Contact);
                                var listAppointmentLoginGroups = GetContentIds(field, PropertyContentType.ContactLoginGroup);
                                param.Add("@SelectedDataContactIds", listAppointment);
                                param.Add("@SelectedContactLoginGroupIds", listAppointmentLoginGroups);
                                param.Add("@StructureId", field.StructureId);
                                if (field.FieldKey == FieldKey.CoFi_Responsible)
                                    sp = "udsp_UNDA_Save_Data_ObjContent_Responsible";
                                else if (field.FieldKey == FieldKey.CoFi_InvitedPerson)
                                    sp = "udsp_UNDA_Save_Data_ObjContent_AppointmentInvited";
                                else if (field.FieldKey == FieldKey.CoFi_OptionalPerson)
                                    sp = "udsp_UNDA_Save_Data_ObjContent_AppointmentOptional";
                                break;
                                #endregion
                        }
                        // Keys the switch does not handle leave the name empty, and no database
                        // call is made for them.
                        if (!string.IsNullOrWhiteSpace(sp))
                        {
                            _dbConnection.Execute(sp, param, commandType: System.Data.CommandType.StoredProcedure);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Saves the publish list page settings of one object. The values come from the command,
        /// and the history log id is supplied by the caller.
        /// </summary>
        public void SavePublishListPage(SaveObjContentPropertiesCommand command, int historyLogId)
        {
            var param = new DynamicParameters();
            param.Add("@ClientId", command.ClientId);
            param.Add("@ContactId", command.ContactId);
            param.Add("@LanguageId", command.LanguageId);
            param.Add("@ObjId", command.ObjId);
            param.Add("@IsSelectionDefinition", command.IsSelectionDefinition);
            param.Add("@HistoryLogId", historyLogId);
            _dbConnection.Execute("udsp_UNDA_Save_Data_Publish_ListPage", param, commandType: System.Data.CommandType.StoredProcedure);
        }
        public void UpdatePublishListPageDetailPathToPublish(int clientId, int contactId, int pageId)
        {
            var param = new DynamicParameters();
            param.Add("@ClientId", clientId);
            param.Add("@ContactId", contactId);
            param.Add("@ObjId", pageId);
            _dbConnection.Execute("udsp_UNDA_Update_Data_Publish_ListPage_DetailPathToPublish", param, commandType: System.Data.CommandType.StoredProcedure);
        }
        public void SaveContentPropertyLanguage(SaveContentPropertyLanguageCommand command)
        {
            var param = new DynamicParameters();
            param.Add("@ObjContentPropertiesId", command.ContentPropertiesId);
            param.Add("@LanguageId", command.LanguageId);
            param.Add("@ContentName", command.ContentName);
            param.Add("@ContentTitle", command.ContentTitle);
            param.Add("@ContentIntroduction", command.ContentIntroduction);
            param.Add("@ImageIdIntroduction", command.ImageIdIntroduction);
            param.Add("@HistoryLogId", command.HistoryLogId);
            param.Add("@UserId", command.ContactId);
            _dbConnection.Execute("udsp_UNDA_Save_Data_ObjContent_Properties_Lang", param, commandType: System.Data.CommandType.StoredProcedure);
        }
    }
}
