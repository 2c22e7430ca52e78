/*
 * This part of ContentPropertyService runs Dapper stored procedures on _dbConnection to read
 * structure details, insert base content entries and check or save object access. It also merges
 * one client's content properties from a source object into a destination object through
 * _xmlService. CopyPropertiesForFrontend loads both property sets and ensures the destination has
 * a property row. It then adds each category the command selects without duplicating existing
 * keys, and saves the destination once at the end. InsertBaseContent picks a procedure from the
 * field key and writes a history log before the insert, unless the intranet setting sends the
 * insert to XML. GetStructureDetails, SaveObjUserAccess and AllowLoadPanelContacts log exceptions
 * and return an empty list or false instead of throwing.
 */
using Dapper;
using Renmenex.ContentProperty.Domain.Code;
using Renmenex.ContentProperty.Domain.Data;
using Renmenex.ContentProperty.Domain.Dto;
using Renmenex.ContentProperty.Domain.Setting;
using Renmenex.ContentProperty.Domain.Xml;
using Renmenex.ContentProperty.Services.Dto;
using NLog;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace Renmenex.ContentProperty.Services
{
    public partial class ContentPropertyService : IContentPropertyService
    {
        #region Structure

        /// <summary>
        /// Gets the structure details.
        /// </summary>
        /// <param name="basicId">The basic identifier.</param>
        /// <returns></returns>
        public List<StructureDetailDto> GetStructureDetails(int basicId)
        {

            // The list starts empty so a failed query returns an empty list rather than null,
            // which means a caller cannot tell a database error from a structure that simply has
            // no details.
            var objCol = new List<StructureDetailDto>();
            var param = new DynamicParameters();
            param.Add("@BasicId", basicId);

            try
            {
                // The positional arguments are transaction null, buffered true, timeout null and
                // the stored-procedure command type, so all rows are read into memory before
                // ToList runs.
                objCol = _dbConnection.Query<StructureDetailDto>("udsp_UNDA_Base_Get_StructureDetail", param, null, true, null, CommandType.StoredProcedure).ToList();
            }
            catch (Exception ex)
            {
                // Only the exception message is logged and the exception is swallowed, so
                // execution falls through to return the empty list.
                _logger.Error("GetStructureDetails({0}: {1}", basicId, ex.Message);
            }
            return objCol;
        }
        #endregion Structure

        #region ContentProperty

        /// <summary>
        /// Copies the properties for frontend.
        /// </summary>
        /// <param name="commandCopy">The command copy.</param>
        public void CopyPropertiesForFrontend(CopyContentPropertyCommand commandCopy)
        {
            // The parent id sent to the final save depends on the source definition value, not the
            // destination one. For example, SourceDefinitionValue 0 with DestinationParentId 42
            // gives 42, while SourceDefinitionValue 3 gives 0.
            var parentId = commandCopy.SourceDefinitionValue == 0 ? commandCopy.DestinationParentId : 0;

            int sourcePropertyId = 0;
            // This stays 0 when the destination has no property row for the client, or when that
            // row is the placeholder added below. Every child row added later then links to
            // property id 0.
            int destinationPropertyId = 0;

            // Step 1: Load Properies from XML or SQL
            var sourceProperties = _xmlService.LoadProperty(commandCopy.SourceObjId,
                        commandCopy.SourceDefinitionValue == 0 ? false : true, 0);


            // Only the destination gets a fallback to an empty ObjFullPropertyDto, so the later
            // steps can fill in a destination that did not exist yet.
            var destinationProperties = _xmlService.LoadProperty(commandCopy.DestinationObjId,
                        commandCopy.DestinationDefinitionValue == 0 ? false : true, 0) ?? new ObjFullPropertyDto();



            #region Create nessassery null List

            // The Properties list must exist before the Count check below and the FirstOrDefault
            // lookup further down.
            if (destinationProperties.Properties == null)
                destinationProperties.Properties = new List<DataObjContentProperties>();

            #endregion Create nessassery null List

            #region Add only if not exist

            // The placeholder is added only when the destination has no property rows at all. It
            // carries ClientId, so the destination lookup below finds it and reads its id of 0.
            if (destinationProperties.Properties.Count == 0)
            {
                destinationProperties.Properties.Add(new DataObjContentProperties
                {
                    UNDA_Data_ObjContent_Properties_id = 0,
                    Date_Content = DateTime.Now,
                    fk_UNDA_Data_Obj_id = commandCopy.DestinationObjId,
                    fk_CORE_Base_Client_id = commandCopy.ClientId,
                    isSelectionDefinition = false,
                });
            }

            #endregion Add only if not exist

            DataObjContentProperties property;

            // This takes the first source property row of the requesting client. When there is
            // none, the method returns before any save, so the in-memory changes to the
            // destination, such as the placeholder, are dropped.
            property = sourceProperties.Properties.FirstOrDefault(f => f.fk_CORE_Base_Client_id == commandCopy.ClientId);
            if (property != null)
            {
                sourcePropertyId = property.UNDA_Data_ObjContent_Properties_id;
            }
            else
            {
                return;
            }

            // If the destination has rows but none for this client, property is null,
            // destinationPropertyId stays 0 and nothing is unhidden.
            property = destinationProperties.Properties.FirstOrDefault(f => f.fk_CORE_Base_Client_id == commandCopy.ClientId);
            if (property != null)
            {
                destinationPropertyId = property.UNDA_Data_ObjContent_Properties_id;

                // The client's destination row is made visible again, because the copy is saved
                // with Hide false.
                property.Hide = false;
            }

            // The default name is used only when the destination has no language entries at all,
            // so existing language rows are never overwritten. The new entry uses language id 0.
            if (!string.IsNullOrWhiteSpace(commandCopy.DefaultContentName) &&
               (destinationProperties.PropertiesLangs == null || !destinationProperties.PropertiesLangs.Any()))
            {
                var propertyLang = new DataObjContentPropertiesLang
                {
                    ContentName = commandCopy.DefaultContentName,
                    fk_CORE_Code_Language_id = 0,
                    Hide = false,
                };

                // This replaces the null or empty list with a single-entry list.
                destinationProperties.PropertiesLangs = new List<DataObjContentPropertiesLang>() { propertyLang };
            }

            // Step: Dossiers
            if (commandCopy.SetDossiers)
            {
                // Each category step below follows the same pattern. It runs only when its command
                // flag is set and the source list is not null, and it creates the destination list
                // lazily. It copies only source rows of ClientId and stamps each new row with
                // ContactId, the current time, the command's IsLock, Hide false and
                // destinationPropertyId.
                if (sourceProperties.Dossiers != null)
                {
                    if (destinationProperties.Dossiers == null)
                    {
                        destinationProperties.Dossiers = new List<DataObjContentDossiers>();
                    }
                    // Suppose the client's source dossiers have ids 5 and 7 and the destination
                    // already holds 7. Then only 5 is added.
                    foreach (var s in sourceProperties.Dossiers.Where(w => w.fk_CORE_Base_Client_id == commandCopy.ClientId))
                    {
                        // The duplicate check compares only the dossier id, not the client. A
                        // destination row of any client with the same dossier id therefore blocks
                        // the add.
                        if (!destinationProperties.Dossiers.Exists(it => it.fk_UNDA_Base_ContentDossiers_id == s.fk_UNDA_Base_ContentDossiers_id))
                        {
                            destinationProperties.Dossiers.Add(new DataObjContentDossiers
                            {
                                fk_UNDA_Data_ObjContent_Properties_id = destinationPropertyId,
                                fk_CORE_Base_Client_id = s.fk_CORE_Base_Client_id,
                                fk_UNDA_Base_ContentDossiers_id = s.fk_UNDA_Base_ContentDossiers_id,
                                fk_UNDA_Base_ContentProp_Detail_DefaultValues_id = s.fk_UNDA_Base_ContentProp_Detail_DefaultValues_id,

                                UserID_Created = commandCopy.ContactId,
                                Date_Created = DateTime.Now,
                                IsLock = commandCopy.IsLock,
                                Hide = false,
                            });
                        }
                    }
                }


            }
            // Step: Origin
            if (commandCopy.SetOrigin)
            {
                // Origins follow the dossier pattern but also carry the login group and contact
                // login ids from the source row.
                if (sourceProperties.Origins != null)
                {
                    if (destinationProperties.Origins == null)
                    {
                        destinationProperties.Origins = new List<DataObjContentOrigin>();
                    }
                    foreach (var s in sourceProperties.Origins.Where(w => w.fk_CORE_Base_Client_id == commandCopy.ClientId))
                    {
                        if (!destinationProperties.Origins.Exists(it => it.fk_UNDA_Base_ContentOrigin_id == s.fk_UNDA_Base_ContentOrigin_id))
                        {
                            destinationProperties.Origins.Add(new DataObjContentOrigin
                            {
                                fk_UNDA_Data_ObjContent_Properties_id = destinationPropertyId,
                                fk_CORE_Base_Client_id = s.fk_CORE_Base_Client_id,
                                fk_UNDA_Base_ContentOrigin_id = s.fk_UNDA_Base_ContentOrigin_id,
                                fk_UNDA_Base_ContentProp_Detail_DefaultValues_id = s.fk_UNDA_Base_ContentProp_Detail_DefaultValues_id,
                                fk_CONT_Base_ContactLogin_Group_id = s.fk_CONT_Base_ContactLogin_Group_id,
                                fk_CONT_Data_ContactLogin_id = s.fk_CONT_Data_ContactLogin_id,

                                UserID_Created = commandCopy.ContactId,
                                Date_Created = DateTime.Now,
                                IsLock = commandCopy.IsLock,
                                Hide = false,
                            });
                        }
                    }
                }


            }
            // Step: Projects
            if (commandCopy.SetProjects)
            {
                // Projects follow the dossier pattern, with duplicates detected by project id
                // alone.
                if (sourceProperties.Projects != null)
                {
                    if (destinationProperties.Projects == null)
                    {
                        destinationProperties.Projects = new List<DataObjContentProjects>();
                    }
                    foreach (var s in sourceProperties.Projects.Where(w => w.fk_CORE_Base_Client_id == commandCopy.ClientId))
                    {
                        if (!destinationProperties.Projects.Exists(it => it.fk_UNDA_Base_ContentProjects_id == s.fk_UNDA_Base_ContentProjects_id))
                        {
                            destinationProperties.Projects.Add(new DataObjContentProjects
                            {
                                fk_UNDA_Data_ObjContent_Properties_id = destinationPropertyId,
                                fk_CORE_Base_Client_id = s.fk_CORE_Base_Client_id,
                                fk_UNDA_Base_ContentProjects_id = s.fk_UNDA_Base_ContentProjects_id,
                                fk_UNDA_Base_ContentProp_Detail_DefaultValues_id = s.fk_UNDA_Base_ContentProp_Detail_DefaultValues_id,

                                UserID_Created = commandCopy.ContactId,
                                Date_Created = DateTime.Now,
                                IsLock = commandCopy.IsLock,
                                Hide = false,
                            });
                        }
                    }
                }
            }
            // Step: Themes
            if (commandCopy.SetThemes)
            {
                // Themes follow the dossier pattern, with duplicates detected by theme id alone.
                if (sourceProperties.Themes != null)
                {
                    if (destinationProperties.Themes == null)
                    {
                        destinationProperties.Themes = new List<DataObjContentThemes>();
                    }
                    foreach (var s in sourceProperties.Themes.Where(w => w.fk_CORE_Base_Client_id == commandCopy.ClientId))
                    {
                        if (!destinationProperties.Themes.Exists(it => it.fk_UNDA_Base_ContentThemes_id == s.fk_UNDA_Base_ContentThemes_id))
                        {
                            destinationProperties.Themes.Add(new DataObjContentThemes
                            {
                                fk_UNDA_Data_ObjContent_Properties_id = destinationPropertyId,
                                fk_CORE_Base_Client_id = s.fk_CORE_Base_Client_id,
                                fk_UNDA_Base_ContentThemes_id = s.fk_UNDA_Base_ContentThemes_id,
                                fk_UNDA_Base_ContentProp_Detail_DefaultValues_id = s.fk_UNDA_Base_ContentProp_Detail_DefaultValues_id,

                                UserID_Created = commandCopy.ContactId,
                                Date_Created = DateTime.Now,
                                IsLock = commandCopy.IsLock,
                                Hide = false,
                            });
                        }
                    }
                }
            }
            // Step: Type
            if (commandCopy.SetType)
            {
                // Types follow the dossier pattern. The duplicate check here also guards the extra
                // type added just below.
                if (sourceProperties.Types != null)
                {
                    if (destinationProperties.Types == null)
                    {
                        destinationProperties.Types = new List<DataObjContentType>();
                    }
                    foreach (var s in sourceProperties.Types.Where(w => w.fk_CORE_Base_Client_id == commandCopy.ClientId))
                    {
                        if (!destinationProperties.Types.Exists(it => it.fk_UNDA_Base_ContentType_id == s.fk_UNDA_Base_ContentType_id))
                        {
                            destinationProperties.Types.Add(new DataObjContentType
                            {
                                fk_UNDA_Data_ObjContent_Properties_id = destinationPropertyId,
                                fk_CORE_Base_Client_id = s.fk_CORE_Base_Client_id,
                                fk_UNDA_Base_ContentType_id = s.fk_UNDA_Base_ContentType_id,
                                fk_UNDA_Base_ContentProp_Detail_DefaultValues_id = s.fk_UNDA_Base_ContentProp_Detail_DefaultValues_id,

                                UserID_Created = commandCopy.ContactId,
                                Date_Created = DateTime.Now,
                                IsLock = commandCopy.IsLock,
                                Hide = false,
                            });
                        }
                    }
                }

                #region IsDocument

                // This block runs only inside the SetType step and only when DestinationClassId is
                // 9. It adds the client's document content type from SettingHelper even when the
                // source had no types.
                if (commandCopy.DestinationClassId == 9)
                {
                    var documentContentTypeId = SettingHelper.ContentTypeDocumentId(commandCopy.ClientId);
                    // The block above only creates the list when the source has types, so a
                    // destination that still has no type list gets one here.
                    if (destinationProperties.Types == null)
                    {
                        destinationProperties.Types = new List<DataObjContentType>();
                    }
                    // If the types copied above already contain the document type id, nothing is
                    // added. Otherwise the new row is locked regardless of command.IsLock and has
                    // no default-value id.
                    if (!destinationProperties.Types.Exists(it => it.fk_UNDA_Base_ContentType_id == documentContentTypeId))
                    {
                        destinationProperties.Types.Add(new DataObjContentType
                        {
                            fk_UNDA_Data_ObjContent_Properties_id = destinationPropertyId,
                            fk_CORE_Base_Client_id = commandCopy.ClientId,
                            fk_UNDA_Base_ContentType_id = documentContentTypeId,

                            UserID_Created = commandCopy.ContactId,
                            Date_Created = DateTime.Now,
                            IsLock = true,
                            Hide = false,
                        });
                    }
                }

                #endregion IsDocument
            }
            // Step: Access
            if (commandCopy.SetAccess)
            {
                // Unlike the other categories, accesses also require a non-empty source list. Each
                // new row links to the destination object id rather than the property id, takes
                // ClientId from the command, and is never locked.
                if (sourceProperties.Accesses != null && sourceProperties.Accesses.Any())
                {
                    if (destinationProperties.Accesses == null) destinationProperties.Accesses = new List<DataObjAccess>();
                    // ToList is needed because ForEach is defined on List, not on the filtered
                    // sequence.
                    sourceProperties.Accesses.Where(f => f.fk_CORE_Base_Client_id == commandCopy.ClientId).ToList().ForEach(s =>
                    {
                        // An access counts as a duplicate only when role, contact and login group
                        // all match. For example, the same contact with the same role but a
                        // different group is added as a second row.
                        if (!destinationProperties.Accesses.Exists(it => it.fk_UNDA_Base_ContactLoginRole_id == s.fk_UNDA_Base_ContactLoginRole_id &&
                                                                        it.fk_CONT_Data_Contact_id == s.fk_CONT_Data_Contact_id &&
                                                                        it.fk_CONT_Base_ContactLogin_Group_id == s.fk_CONT_Base_ContactLogin_Group_id))
                        {
                            destinationProperties.Accesses.Add(new DataObjAccess
                            {
                                fk_UNDA_Data_Obj_id = commandCopy.DestinationObjId,
                                fk_CORE_Base_Client_id = commandCopy.ClientId,
                                fk_CONT_Base_ContactLogin_Group_id = s.fk_CONT_Base_ContactLogin_Group_id,
                                fk_CONT_Data_Contact_id = s.fk_CONT_Data_Contact_id,
                                fk_UNDA_Base_ContactLoginRole_id = s.fk_UNDA_Base_ContactLoginRole_id,

                                UserID_Created = commandCopy.ContactId,
                                Date_Created = DateTime.Now,
                                IsLock = false,
                                Hide = false,
                            });
                        }
                    });
                }
            }

            // Step: Author
            if (commandCopy.SetCurrentContactAsAuthor)
            {
                // Authors are not read from the source. The current contact is added once, with
                // login group 0, and the author list is created even when nothing else is copied.
                if (destinationProperties.Authors == null)
                {
                    destinationProperties.Authors = new List<DataObjContentAuthor>();
                }
                if (!destinationProperties.Authors.Exists(it => it.fk_CONT_Data_Contact_id == commandCopy.ContactId))
                {
                    destinationProperties.Authors.Add(new DataObjContentAuthor
                    {
                        fk_UNDA_Data_ObjContent_Properties_id = destinationPropertyId,
                        fk_CORE_Base_Client_id = commandCopy.ClientId,
                        fk_CONT_Base_ContactLogin_Group_id = 0,
                        fk_CONT_Data_Contact_id = commandCopy.ContactId,

                        UserID_Created = commandCopy.ContactId,
                        Date_Created = DateTime.Now,
                        Hide = false,
                    });
                }
            }

            // Step: CurrentContactAsOwner
            if (commandCopy.SetCurrentContactAsOwner)
            {
                // Running after the access copy means an Owner access for this contact that was
                // already copied prevents a second one. The contact can still hold both an Owner
                // and a Visitor entry.
                if (destinationProperties.Accesses == null)
                {
                    destinationProperties.Accesses = new List<DataObjAccess>();
                }
                // Only contact and Owner role are compared, so an existing Owner row for this
                // contact under any login group or client counts as present.
                if (!destinationProperties.Accesses.Exists(
                        it => it.fk_CONT_Data_Contact_id == commandCopy.ContactId
                        && it.fk_UNDA_Base_ContactLoginRole_id == (int)LoginRole.Owner))
                {
                    destinationProperties.Accesses.Add(new DataObjAccess
                    {
                        fk_UNDA_Data_Obj_id = commandCopy.DestinationObjId,
                        fk_CORE_Base_Client_id = commandCopy.ClientId,
                        fk_CONT_Base_ContactLogin_Group_id = 0,
                        fk_CONT_Data_Contact_id = commandCopy.ContactId,
                        fk_UNDA_Base_ContactLoginRole_id = (int)LoginRole.Owner,
                        UserID_Created = commandCopy.ContactId,
                        Date_Created = DateTime.Now,
                        IsLock = false,
                        Hide = false,
                    });
                }
            }

            // Step: CurrentContactAsVisitor
            if (commandCopy.SetCurrentContactAsVisitor)
            {
                // This mirrors the owner step with the Visitor role. When both flags are set, two
                // separate access rows are added for the same contact.
                if (destinationProperties.Accesses == null)
                {
                    destinationProperties.Accesses = new List<DataObjAccess>();
                }
                if (!destinationProperties.Accesses.Exists(
                        it => it.fk_CONT_Data_Contact_id == commandCopy.ContactId
                        && it.fk_UNDA_Base_ContactLoginRole_id == (int)LoginRole.Visitor))
                {
                    destinationProperties.Accesses.Add(new DataObjAccess
                    {
                        fk_UNDA_Data_Obj_id = commandCopy.DestinationObjId,
                        fk_CORE_Base_Client_id = commandCopy.ClientId,
                        fk_CONT_Base_ContactLogin_Group_id = 0,
                        fk_CONT_Data_Contact_id = commandCopy.ContactId,
                        fk_UNDA_Base_ContactLoginRole_id = (int)LoginRole.Visitor,
                        UserID_Created = commandCopy.ContactId,
                        Date_Created = DateTime.Now,
                        IsLock = false,
                        Hide = false,
                    });
                }
            }

            // Step: Save
            _xmlService.SavePropertyToXml(destinationProperties,
                                          commandCopy.DestinationDefinitionValue == 0 ? false : true,
                                          parentId);
        }
        #endregion ContentProperty

        #region Base

        /// <summary>
        /// Returns the id of the new base entry. In the intranet environment the whole insert goes
        /// to XmlContentHelper, and no history log or stored procedure is used.
        /// </summary>
        public int InsertBaseContent(InsertBaseContentCommand command)
        {
            if (SettingHelper.IsIntranetEnvironmentRunning(command.ClientId))
                return XmlContentHelper.InsertBaseContentIntoXml(_xmlService, command);

            var result = 0;

            var procName = string.Empty;
            // Each pending key maps to the same procedure as its non-pending key. Meeting place
            // has no pending variant, and any other key leaves procName empty, so the method
            // returns 0 without touching the database.
            switch (command.FieldKey)
            {
                case FieldKey.CoFi_ContentOrigin:
                case FieldKey.CoFi_ContentOrigin_Pending:
                    procName = "udsp_UNDA_Insert_Base_ContentOrigin";
                    break;

                case FieldKey.CoFi_ContentType:
                case FieldKey.CoFi_ContentType_Pending:
                    procName = "udsp_UNDA_Insert_Base_ContentType";
                    break;

                case FieldKey.CoFi_ContentTheme:
                case FieldKey.CoFi_ContentTheme_Pending:
                    procName = "udsp_UNDA_Insert_Base_ContentThemes";
                    break;

                case FieldKey.CoFi_ContentTag:
                case FieldKey.CoFi_ContentTag_Pending:
                    procName = "udsp_UNDA_Insert_Base_ContentTags";
                    break;

                case FieldKey.CoFi_ContentProject:
                case FieldKey.CoFi_ContentProject_Pending:
                    procName = "udsp_UNDA_Insert_Base_ContentProjects";
                    break;

                case FieldKey.CoFi_ContentDossier:
                case FieldKey.CoFi_ContentDossier_Pending:
                    procName = "udsp_UNDA_Insert_Base_ContentDossiers";
                    break;

                case FieldKey.CoFi_ContentMeetingPlace:
                    procName = "udsp_UNDA_Insert_Base_ContentMeetingPlace";
                    break;
            }
            if (!string.IsNullOrWhiteSpace(procName))
            {
                // The history log is written before the insert. If it does not return a positive
                // id, nothing is inserted and the result stays 0.
                var historyLogId = InsertHistoryLog(command.ObjPageId, command.ContactId);

                if (historyLogId > 0)
                {
                    var param = new DynamicParameters();
                    param.Add("@ClientId", command.ClientId);
                    param.Add("@ObjWebId", command.ObjWebId);
                    param.Add("@Name", command.Name);
                    param.Add("@Active", command.Active);

                    param.Add("@IsPublish", command.IsPublish);
                    param.Add("@StructureId", command.StructureId);

                    param.Add("@ContactId", command.ContactId);
                    param.Add("@ContactLoginGroupId", command.ContactLoginGroupId);
                    param.Add("@LanguageId", command.LanguageId);

                    param.Add("@HistoryLogId", historyLogId);
                    // @NewId is an output parameter that the procedure fills in. It is read back
                    // only after Execute returns.
                    param.Add("@NewId", dbType: DbType.Int32, direction: ParameterDirection.Output);
                    _dbConnection.Execute(procName, param, null, null, CommandType.StoredProcedure);
                    result = param.Get<int>("@NewId");
                    // The history log id is written back onto the command only on the
                    // stored-procedure path, after a successful insert.
                    command.HistoryLogId = historyLogId;
                }

            }
            // A result of 0 means no matching procedure or no history log; otherwise the value is
            // whatever the procedure wrote to @NewId.
            return result;
        }
        #endregion Base

        #region User Access BaseObj

        /// <summary>
        /// Returns true when the procedure completes without an exception. Any exception is logged
        /// at Debug level and turned into false, so callers cannot see the cause.
        /// </summary>
        public bool SaveObjUserAccess(int objId, int clientId, int userId)
        {
            var param = new DynamicParameters();
            param.Add("@ObjId", objId);
            param.Add("@ClientId", clientId);
            param.Add("@UserId", userId);
            try
            {
                _dbConnection.Execute("udsp_UNDA_Data_Obj_UserAccess_SaveByObj", param, null, null, CommandType.StoredProcedure);
                return true;
            }
            catch (Exception ex)
            {
                _logger.Debug(string.Format("SaveObjUserAccess: {0}", ex.Message));
                return false;
            }

        }

        /// <summary>
        /// Dapper maps the anonymous object's property names, objId and clientId, to the procedure
        /// parameters. A scalar result above 0 gives true, while 0, a negative value or any
        /// exception gives false.
        /// </summary>
        public bool AllowLoadPanelContacts(int objId, int clientId)
        {
            try
            {
                var result = _dbConnection.ExecuteScalar<int>("udsp_UNDA_CheckAllow_LoadPanelContactAccess", new { objId, clientId }, null, null, CommandType.StoredProcedure);
                if (result > 0)
                    return true;
                return false;
            }
            catch (Exception ex)
            {
                _logger.Debug(string.Format("AllowLoadPanelContacts: {0}", ex.Message));
                return false;
            }

        }
        #endregion User Access BaseObj
    }
}
