/*
 * Stores and reads the base-content lookup lists (origins, types, themes, tags, projects,
 * dossiers, meeting places) and an object's content properties in the shape used for XML files.
 * InsertBaseContentIntoXml maps a field key to a table name, loads that list through IXmlService
 * or starts an empty one, finds or creates the entry by name and language, and writes the list
 * back. Saving properties works on one ObjFullPropertyDto: ClearData empties the link collections,
 * MakePropertiesDataForXml fills the main and language rows and returns the properties id, and the
 * append-only Make…DataForXml methods stamp that id on each new link row. Reading goes the other
 * way: GetContentObjValues flattens the stored rows, and GetContentPropertyValues labels link rows
 * by matching CombindContentIds keys against data-source entries built with the same call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Renmenex.ContentProperty.Domain.Base;
using Renmenex.ContentProperty.Domain.Code;
using Renmenex.ContentProperty.Domain.Data;
using Renmenex.ContentProperty.Domain.Dto;
using Renmenex.ContentProperty.Domain.Setting;
using Renmenex.ContentProperty.Services;
using Renmenex.ContentProperty.Services.Dto;

namespace Renmenex.ContentProperty.Domain.Xml
{
    /// <summary>
    /// Static helper that keeps no state of its own; every method works only on the lists, DTOs and
    /// services passed in, and the only shared value is ExtendPath. The Add… methods extend
    /// BaseContentList and the Get…BaseContentDataSource methods extend
    /// IBaseContentPropertyService, so both can also be called in instance form.
    /// </summary>
    public static class XmlContentHelper
    {
        /// <summary>
        /// Second argument to every IXmlService call here (ExistPropertyXmlFile, FromXml, ToXml),
        /// paired with the table name, so every base-content list is checked, read and written
        /// under this same value.
        /// </summary>
        public const string ExtendPath = "Base";

        #region get xml content from xml file

        /// <summary>
        /// Maps a field key to the table name that identifies its XML file. A key and its _Pending
        /// twin share one table, e.g. both CoFi_ContentTag and CoFi_ContentTag_Pending give
        /// "UNDA_Base_ContentTags"; meeting place has only the plain key.
        /// </summary>
        public static string GetBaseContentTableName(FieldKey key)
        {
            // Any key not matched below, such as CoFi_Author or CoFi_Responsible, leaves this
            // empty string, which InsertBaseContentIntoXml treats as nothing to store and answers
            // with 0.
            var tableName = string.Empty;

            switch (key)
            {
                case FieldKey.CoFi_ContentOrigin:
                case FieldKey.CoFi_ContentOrigin_Pending:
                    tableName = "UNDA_Base_ContentOrigin";
                    break;
                case FieldKey.CoFi_ContentType:
                case FieldKey.CoFi_ContentType_Pending:
                    tableName = "UNDA_Base_ContentType";
                    break;
                case FieldKey.CoFi_ContentTheme:
                case FieldKey.CoFi_ContentTheme_Pending:
                    tableName = "UNDA_Base_ContentThemes";
                    break;
                case FieldKey.CoFi_ContentTag:
                case FieldKey.CoFi_ContentTag_Pending:
                    tableName = "UNDA_Base_ContentTags";
                    break;
                case FieldKey.CoFi_ContentProject:
                case FieldKey.CoFi_ContentProject_Pending:
                    tableName = "UNDA_Base_ContentProjects";
                    break;
                case FieldKey.CoFi_ContentDossier:
                case FieldKey.CoFi_ContentDossier_Pending:
                    tableName = "UNDA_Base_ContentDossiers";
                    break;
                case FieldKey.CoFi_ContentMeetingPlace:
                    tableName = "UNDA_Base_ContentMeetingPlace";
                    break;
            }

            return tableName;
        }

        /// <summary>
        /// Returns the id of the origin entry named command.Name in command.LanguageId, adding it
        /// to the in-memory list when absent. The list is only changed here, not saved;
        /// InsertBaseContentIntoXml writes it back after this call returns.
        /// </summary>
        public static int AddOriginBaseContent(this BaseContentList<BaseContentOrigin, BaseContentOriginLang> list, InsertBaseContentCommand command)
        {
            var id = 0;

            #region scope check

            // Matching is per language and ignores case and surrounding spaces on both sides: a
            // stored GroupName " Press " in language 1 matches a command name "press" in language
            // 1, but not the same name in language 2, which creates a separate entry. If several
            // entries match, the first one in list order wins.
            var bContent = list.Contents.FirstOrDefault(bc => bc.ContentLanguages.Any(cl =>
                    cl.GroupName.Trim().Equals(command.Name.Trim(), StringComparison.OrdinalIgnoreCase) &&
                    cl.fk_CORE_Code_Language_id == command.LanguageId));

            // An existing entry is reused untouched, so inserting the same name twice returns the
            // same id and never changes flags such as isPublic or the creator fields.
            if (bContent != null)
            {
                id = bContent.Id;
            }
            else
            {
                // One timestamp is taken so the content row and its language row carry the
                // identical creation time.
                var now = DateTime.Now;
                // AddEmptyBaseContent supplies the new entry and its Id; both rows below are built
                // around that Id, so it has to be called before either is filled in.
                bContent = list.AddEmptyBaseContent();
                // The content row's own key is the entry Id; it starts active and visible, and is
                // owned by the command's client and web object, which are exactly the two values
                // GetOriginBaseContentDataSource filters on later.
                bContent.Content = new BaseContentOrigin
                {
                    Active = true,
                    Date_Created = now,
                    Hide = false,
                    UNDA_Base_ContentOrigin_id = bContent.Id,
                    UserID_Created = command.ContactId,
                    fk_CORE_Base_Client_id = command.ClientId,
                    fk_UNDA_Data_Obj_id_Web = command.ObjWebId,
                    isPublic = command.IsPublish
                };

                // The language row keeps the name exactly as given, untrimmed, so the stored label
                // keeps the caller's spacing while lookups still ignore it. Its foreign key points
                // back at the entry Id and its own key is set to 0 here.
                bContent.ContentLanguages.Add(new BaseContentOriginLang
                {
                    Date_Created = now,
                    GroupName = command.Name,
                    Hide = false,
                    UNDA_Base_ContentOrigin_Lang_id = 0,
                    UserID_Created = command.ContactId,
                    fk_CORE_Code_Language_id = command.LanguageId,
                    fk_UNDA_Base_ContentOrigin_id = bContent.Id
                });

                id = bContent.Id;
            }

            #endregion

            // The same id comes back whether the entry was found or created, so the caller cannot
            // tell the two cases apart from the result.
            return id;
        }

        /// <summary>
        /// Same find-or-create as AddOriginBaseContent, but for content types, matching on the
        /// language row's Type text.
        /// </summary>
        public static int AddTypeBaseContent(this BaseContentList<BaseContentType, BaseContentTypeLang> list, InsertBaseContentCommand command)
        {
            var id = 0;

            #region scope check

            // Trimmed, case-insensitive comparison within one language id, so "Report" and "
            // report " in language 3 name the same type.
            var bContent = list.Contents.FirstOrDefault(bc => bc.ContentLanguages.Any(cl =>
                    cl.Type.Trim().Equals(command.Name.Trim(), StringComparison.OrdinalIgnoreCase) &&
                    cl.fk_CORE_Code_Language_id == command.LanguageId));

            if (bContent != null)
            {
                id = bContent.Id;
            }
            else
            {
                // One timestamp shared by both new rows.
                var now = DateTime.Now;
                // The new entry's Id must exist before the rows below copy it into their keys.
                bContent = list.AddEmptyBaseContent();
                // New type rows are active, visible and bound to the command's client and web
                // object; isPublic comes from command.IsPublish.
                bContent.Content = new BaseContentType
                {
                    Active = true,
                    Date_Created = now,
                    Hide = false,
                    UNDA_Base_ContentType_id = bContent.Id,
                    UserID_Created = command.ContactId,
                    fk_CORE_Base_Client_id = command.ClientId,
                    fk_UNDA_Data_Obj_id_Web = command.ObjWebId,
                    isPublic = command.IsPublish
                };

                // Unlike the origin variant, this language row's own key is not set, so it keeps
                // whatever default its type gives it; the name is stored untrimmed.
                bContent.ContentLanguages.Add(new BaseContentTypeLang
                {
                    Date_Created = now,
                    Type = command.Name,
                    Hide = false,
                    UserID_Created = command.ContactId,
                    fk_CORE_Code_Language_id = command.LanguageId,
                    fk_UNDA_Base_ContentType_id = bContent.Id
                });

                id = bContent.Id;
            }

            #endregion

            // Existing or new id; the list still has to be written back by the caller for a new
            // entry to last.
            return id;
        }

        /// <summary>
        /// Find-or-create for themes, matching on the Theme text of a language row in the requested
        /// language.
        /// </summary>
        public static int AddThemeBaseContent(this BaseContentList<BaseContentThemes, BaseContentThemesLang> list, InsertBaseContentCommand command)
        {
            var id = 0;

            #region scope check

            // A theme matches when its trimmed Theme equals the trimmed command name ignoring
            // case, within the same language id; otherwise a new theme is added.
            var bContent = list.Contents.FirstOrDefault(bc => bc.ContentLanguages.Any(cl =>
                    cl.Theme.Trim().Equals(command.Name.Trim(), StringComparison.OrdinalIgnoreCase) &&
                    cl.fk_CORE_Code_Language_id == command.LanguageId));

            if (bContent != null)
            {
                id = bContent.Id;
            }
            else
            {
                // Shared creation time for the theme row and its language row.
                var now = DateTime.Now;
                // New entry first, so its Id is available for both rows.
                bContent = list.AddEmptyBaseContent();
                // The theme's key is the entry Id; client and web object ownership decides where
                // GetThemeBaseContentDataSource will list it.
                bContent.Content = new BaseContentThemes
                {
                    Active = true,
                    Date_Created = now,
                    Hide = false,
                    UNDA_Base_ContentThemes_id = bContent.Id,
                    UserID_Created = command.ContactId,
                    fk_CORE_Base_Client_id = command.ClientId,
                    fk_UNDA_Data_Obj_id_Web = command.ObjWebId,
                    isPublic = command.IsPublish
                };

                // Language row holding the untrimmed theme name, linked to the entry Id.
                bContent.ContentLanguages.Add(new BaseContentThemesLang
                {
                    Date_Created = now,
                    Theme = command.Name,
                    Hide = false,
                    UserID_Created = command.ContactId,
                    fk_CORE_Code_Language_id = command.LanguageId,
                    fk_UNDA_Base_ContentThemes_id = bContent.Id
                });

                id = bContent.Id;
            }

            #endregion

            return id;
        }

        /// <summary>
        /// Find-or-create for tags, matching on the Tag text.
        /// </summary>
        public static int AddTagBaseContent(this BaseContentList<BaseContentTags, BaseContentTagsLang> list, InsertBaseContentCommand command)
        {
            var id = 0;

            #region scope check

            // Trimmed, case-insensitive match on Tag within command.LanguageId; the first matching
            // entry's id is reused.
            var bContent = list.Contents.FirstOrDefault(bc => bc.ContentLanguages.Any(cl =>
                    cl.Tag.Trim().Equals(command.Name.Trim(), StringComparison.OrdinalIgnoreCase) &&
                    cl.fk_CORE_Code_Language_id == command.LanguageId));

            if (bContent != null)
            {
                id = bContent.Id;
            }
            else
            {
                // One timestamp for both tag rows.
                var now = DateTime.Now;
                // Adds the empty entry whose Id the rows below copy.
                bContent = list.AddEmptyBaseContent();
                // The tag row is active and visible, owned by the command's client and web object,
                // with isPublic from IsPublish.
                bContent.Content = new BaseContentTags
                {
                    Active = true,
                    Date_Created = now,
                    Hide = false,
                    UNDA_Base_ContentTags_id = bContent.Id,
                    UserID_Created = command.ContactId,
                    fk_CORE_Base_Client_id = command.ClientId,
                    fk_UNDA_Data_Obj_id_Web = command.ObjWebId,
                    isPublic = command.IsPublish
                };

                // Language row with the untrimmed tag text, pointing back at the entry Id.
                bContent.ContentLanguages.Add(new BaseContentTagsLang
                {
                    Date_Created = now,
                    Tag = command.Name,
                    Hide = false,
                    UserID_Created = command.ContactId,
                    fk_CORE_Code_Language_id = command.LanguageId,
                    fk_UNDA_Base_ContentTags_id = bContent.Id
                });

                id = bContent.Id;
            }

            #endregion

            return id;
        }

        /// <summary>
        /// Find-or-create for projects, matching on ProjectName.
        /// </summary>
        public static int AddProjectBaseContent(this BaseContentList<BaseContentProjects, BaseContentProjectsLang> list, InsertBaseContentCommand command)
        {
            var id = 0;

            #region scope check

            // Same rule as the other Add methods: trimmed, case-insensitive ProjectName within the
            // same language.
            var bContent = list?.Contents.FirstOrDefault(bc => bc.ContentLanguages.Any(cl =>
                    cl.ProjectName.Trim().Equals(command.Name.Trim(), StringComparison.OrdinalIgnoreCase) &&
                    cl.fk_CORE_Code_Language_id == command.LanguageId));

            if (bContent != null)
            {
                id = bContent.Id;
            }
            else
            {
                // One timestamp for both project rows.
                var now = DateTime.Now;
                // The new entry's Id feeds both rows below.
                bContent = list.AddEmptyBaseContent();
                // The project's key is the entry Id; it is active, visible and tied to the
                // command's client and web object.
                bContent.Content = new BaseContentProjects
                {
                    Active = true,
                    Date_Created = now,
                    Hide = false,
                    UNDA_Base_ContentProjects_id = bContent.Id,
                    UserID_Created = command.ContactId,
                    fk_CORE_Base_Client_id = command.ClientId,
                    fk_UNDA_Data_Obj_id_Web = command.ObjWebId,
                    isPublic = command.IsPublish
                };

                // Language row with the untrimmed project name in command.LanguageId.
                bContent.ContentLanguages.Add(new BaseContentProjectsLang
                {
                    Date_Created = now,
                    ProjectName = command.Name,
                    Hide = false,
                    UserID_Created = command.ContactId,
                    fk_CORE_Code_Language_id = command.LanguageId,
                    fk_UNDA_Base_ContentProjects_id = bContent.Id
                });

                id = bContent.Id;
            }

            #endregion

            return id;
        }

        /// <summary>
        /// Find-or-create for dossiers, matching on DossierName.
        /// </summary>
        public static int AddDossierBaseContent(this BaseContentList<BaseContentDossiers, BaseContentDossiersLang> list, InsertBaseContentCommand command)
        {
            var id = 0;

            #region scope check

            // A dossier is reused when a language row in command.LanguageId has the same
            // DossierName, trimmed and ignoring case.
            var bContent = list.Contents.FirstOrDefault(bc => bc.ContentLanguages.Any(cl =>
                    cl.DossierName.Trim().Equals(command.Name.Trim(), StringComparison.OrdinalIgnoreCase) &&
                    cl.fk_CORE_Code_Language_id == command.LanguageId));

            if (bContent != null)
            {
                id = bContent.Id;
            }
            else
            {
                // One timestamp for both dossier rows.
                var now = DateTime.Now;
                // Adds the empty entry whose Id the rows below reuse.
                bContent = list.AddEmptyBaseContent();
                // Dossier row keyed by the entry Id, active and visible, owned by the command's
                // client and web object.
                bContent.Content = new BaseContentDossiers
                {
                    Active = true,
                    Date_Created = now,
                    Hide = false,
                    UNDA_Base_ContentDossiers_id = bContent.Id,
                    UserID_Created = command.ContactId,
                    fk_CORE_Base_Client_id = command.ClientId,
                    fk_UNDA_Data_Obj_id_Web = command.ObjWebId,
                    isPublic = command.IsPublish
                };

                // Language row with the untrimmed dossier name, linked back to the entry Id.
                bContent.ContentLanguages.Add(new BaseContentDossiersLang
                {
                    Date_Created = now,
                    DossierName = command.Name,
                    Hide = false,
                    UserID_Created = command.ContactId,
                    fk_CORE_Code_Language_id = command.LanguageId,
                    fk_UNDA_Base_ContentDossiers_id = bContent.Id
                });

                id = bContent.Id;
            }

            #endregion

            return id;
        }

        /// <summary>
        /// Find-or-create for meeting places, matching on the MeetingPlace text.
        /// </summary>
        public static int AddMeetingPlaceBaseContent(this BaseContentList<BaseContentMeetingPlace, BaseContentMeetingPlaceLang> list, InsertBaseContentCommand command)
        {
            var id = 0;

            #region scope check

            // Trimmed, case-insensitive MeetingPlace match within the requested language.
            var bContent = list.Contents.FirstOrDefault(bc => bc.ContentLanguages.Any(cl =>
                    cl.MeetingPlace.Trim().Equals(command.Name.Trim(), StringComparison.OrdinalIgnoreCase) &&
                    cl.fk_CORE_Code_Language_id == command.LanguageId));

            if (bContent != null)
            {
                id = bContent.Id;
            }
            else
            {
                // One timestamp for both meeting-place rows.
                var now = DateTime.Now;
                // Adds the empty entry first so its Id exists for both rows.
                bContent = list.AddEmptyBaseContent();
                // Meeting-place row keyed by the entry Id, active, visible and owned by the
                // command's client and web object.
                bContent.Content = new BaseContentMeetingPlace
                {
                    Active = true,
                    Date_Created = now,
                    Hide = false,
                    UNDA_Base_ContentMeetingPlace_id = bContent.Id,
                    UserID_Created = command.ContactId,
                    fk_CORE_Base_Client_id = command.ClientId,
                    fk_UNDA_Data_Obj_id_Web = command.ObjWebId,
                    isPublic = command.IsPublish
                };

                // Language row holding the untrimmed meeting-place name in command.LanguageId.
                bContent.ContentLanguages.Add(new BaseContentMeetingPlaceLang
                {
                    Date_Created = now,
                    MeetingPlace = command.Name,
                    Hide = false,
                    UserID_Created = command.ContactId,
                    fk_CORE_Code_Language_id = command.LanguageId,
                    fk_UNDA_Base_ContentMeetingPlace_id = bContent.Id
                });

                id = bContent.Id;
            }

            #endregion

            return id;
        }

        /// <summary>
        /// Builds list entries for origins: one DataSourceDto per entry that belongs to the
        /// command's client and web object and has a row in the requested language. Returns an
        /// empty list, never null, when the list or its Contents are missing.
        /// </summary>
        public static List<DataSourceDto> GetOriginBaseContentDataSource(
            this IBaseContentPropertyService service,
            BaseContentList<BaseContentOrigin, BaseContentOriginLang> list,
            GetBaseContentPropertyCommand command)
        {
            var returnDtos = new List<DataSourceDto>();

            if (list == null || list.Contents == null) return returnDtos;

            // All three conditions must hold; an entry with rows only in other languages is left
            // out rather than shown with a foreign-language label.
            var baseContents = list.Contents.Where(
                bc => bc.Content.fk_CORE_Base_Client_id == command.ClientId &&
                      bc.Content.fk_UNDA_Data_Obj_id_Web == command.ObjWebId &&
                      bc.ContentLanguages.Any(l => l.fk_CORE_Code_Language_id == command.LanguageId)).ToList();

            // Value packs the entry id together with PropertyContentType.Origin.
            // GetContentOriginValues resolves stored origins by recomputing CombindContentIds with
            // the same Origin type, so the two must stay in step or stored origins lose their
            // labels. Label is the GroupName of the requested language's first row.
            returnDtos.AddRange(baseContents
                .Select(baseContent => baseContent.ContentLanguages.FirstOrDefault(l => l.fk_CORE_Code_Language_id == command.LanguageId))
                .Where(source => source != null)
                .Select(source =>
                    new DataSourceDto {Value = service.CombindContentIds(source.fk_UNDA_Base_ContentOrigin_id, PropertyContentType.Origin), Label = source.GroupName}));

            return returnDtos;
        }

        /// <summary>
        /// Lists content types owned by the command's client and web object that have a row in the
        /// requested language; empty list when nothing is loaded.
        /// </summary>
        public static List<DataSourceDto> GetTypeBaseContentDataSource(
            this IBaseContentPropertyService service,
            BaseContentList<BaseContentType, BaseContentTypeLang> list,
            GetBaseContentPropertyCommand command)
        {
            var returnDtos = new List<DataSourceDto>();

            if (list == null || list.Contents == null) return returnDtos;

            // Client, web object and language must all match for a type to appear.
            var baseContents = list.Contents.Where(
                bc => bc.Content.fk_CORE_Base_Client_id == command.ClientId &&
                      bc.Content.fk_UNDA_Data_Obj_id_Web == command.ObjWebId &&
                      bc.ContentLanguages.Any(l => l.fk_CORE_Code_Language_id == command.LanguageId)).ToList();

            // Types are keyed with PropertyContentType.None, the same type GetContentTypeValues
            // passes when it looks up a stored type's name; Label is the Type text.
            returnDtos.AddRange(baseContents
                .Select(baseContent => baseContent.ContentLanguages.FirstOrDefault(l => l.fk_CORE_Code_Language_id == command.LanguageId))
                .Where(source => source != null)
                .Select(source => new DataSourceDto {Value = service.CombindContentIds(source.fk_UNDA_Base_ContentType_id, PropertyContentType.None), Label = source.Type}));

            return returnDtos;
        }

        /// <summary>
        /// Lists themes for the command's client, web object and language; empty list when nothing
        /// is loaded.
        /// </summary>
        public static List<DataSourceDto> GetThemeBaseContentDataSource(
            this IBaseContentPropertyService service,
            BaseContentList<BaseContentThemes, BaseContentThemesLang> list,
            GetBaseContentPropertyCommand command)
        {
            var returnDtos = new List<DataSourceDto>();

            if (list == null || list.Contents == null) return returnDtos;

            // Same three-way filter as the other data-source builders.
            var baseContents = list.Contents.Where(
                bc => bc.Content.fk_CORE_Base_Client_id == command.ClientId &&
                      bc.Content.fk_UNDA_Data_Obj_id_Web == command.ObjWebId &&
                      bc.ContentLanguages.Any(l => l.fk_CORE_Code_Language_id == command.LanguageId)).ToList();

            // Keyed with PropertyContentType.None to match GetContentThemeValues; Label is the
            // Theme text.
            returnDtos.AddRange(baseContents
                .Select(baseContent => baseContent.ContentLanguages.FirstOrDefault(l => l.fk_CORE_Code_Language_id == command.LanguageId))
                .Where(source => source != null)
                .Select(source => new DataSourceDto {Value = service.CombindContentIds(source.fk_UNDA_Base_ContentThemes_id, PropertyContentType.None), Label = source.Theme}));

            return returnDtos;
        }

        /// <summary>
        /// Lists tags for the command's client, web object and language; empty list when nothing is
        /// loaded.
        /// </summary>
        public static List<DataSourceDto> GetTagBaseContentDataSource(
            this IBaseContentPropertyService service,
            BaseContentList<BaseContentTags, BaseContentTagsLang> list,
            GetBaseContentPropertyCommand command)
        {
            var returnDtos = new List<DataSourceDto>();

            if (list == null || list.Contents == null) return returnDtos;

            // Client, web object and a row in the requested language are all required.
            var baseContents = list.Contents.Where(
                bc => bc.Content.fk_CORE_Base_Client_id == command.ClientId &&
                      bc.Content.fk_UNDA_Data_Obj_id_Web == command.ObjWebId &&
                      bc.ContentLanguages.Any(l => l.fk_CORE_Code_Language_id == command.LanguageId)).ToList();

            // Keyed with PropertyContentType.None, matching GetContentTagValues; Label is the Tag
            // text.
            returnDtos.AddRange(baseContents
                .Select(baseContent => baseContent.ContentLanguages.FirstOrDefault(l => l.fk_CORE_Code_Language_id == command.LanguageId))
                .Where(source => source != null)
                .Select(source => new DataSourceDto {Value = service.CombindContentIds(source.fk_UNDA_Base_ContentTags_id, PropertyContentType.None), Label = source.Tag}));

            return returnDtos;
        }

        /// <summary>
        /// Lists projects for the command's client, web object and language; empty list when
        /// nothing is loaded.
        /// </summary>
        public static List<DataSourceDto> GetProjectBaseContentDataSource(
            this IBaseContentPropertyService service,
            BaseContentList<BaseContentProjects, BaseContentProjectsLang> list,
            GetBaseContentPropertyCommand command)
        {
            var returnDtos = new List<DataSourceDto>();

            if (list == null || list.Contents == null) return returnDtos;

            // Same client, web object and language filter.
            var baseContents = list.Contents.Where(
                bc => bc.Content.fk_CORE_Base_Client_id == command.ClientId &&
                      bc.Content.fk_UNDA_Data_Obj_id_Web == command.ObjWebId &&
                      bc.ContentLanguages.Any(l => l.fk_CORE_Code_Language_id == command.LanguageId)).ToList();

            // Keyed with PropertyContentType.None, matching GetContentProjectValues; Label is
            // ProjectName.
            returnDtos.AddRange(baseContents
                .Select(baseContent => baseContent.ContentLanguages.FirstOrDefault(l => l.fk_CORE_Code_Language_id == command.LanguageId))
                .Where(source => source != null)
                .Select(source => new DataSourceDto {Value = service.CombindContentIds(source.fk_UNDA_Base_ContentProjects_id, PropertyContentType.None), Label = source.ProjectName}));

            return returnDtos;
        }

        /// <summary>
        /// Lists dossiers for the command's client, web object and language; empty list when
        /// nothing is loaded.
        /// </summary>
        public static List<DataSourceDto> GetDossierBaseContentDataSource(
            this IBaseContentPropertyService service,
            BaseContentList<BaseContentDossiers, BaseContentDossiersLang> list,
            GetBaseContentPropertyCommand command)
        {
            var returnDtos = new List<DataSourceDto>();

            if (list == null || list.Contents == null) return returnDtos;

            // Same client, web object and language filter.
            var baseContents = list.Contents.Where(
                bc => bc.Content.fk_CORE_Base_Client_id == command.ClientId &&
                      bc.Content.fk_UNDA_Data_Obj_id_Web == command.ObjWebId &&
                      bc.ContentLanguages.Any(l => l.fk_CORE_Code_Language_id == command.LanguageId)).ToList();

            // Keyed with PropertyContentType.None, matching GetContentDossierValues; Label is
            // DossierName.
            returnDtos.AddRange(baseContents
                .Select(baseContent => baseContent.ContentLanguages.FirstOrDefault(l => l.fk_CORE_Code_Language_id == command.LanguageId))
                .Where(source => source != null)
                .Select(source => new DataSourceDto {Value = service.CombindContentIds(source.fk_UNDA_Base_ContentDossiers_id, PropertyContentType.None), Label = source.DossierName}));

            return returnDtos;
        }

        /// <summary>
        /// Lists meeting places for the command's client, web object and language; empty list when
        /// nothing is loaded.
        /// </summary>
        public static List<DataSourceDto> GetMeetingPlaceBaseContentDataSource(
            this IBaseContentPropertyService service,
            BaseContentList<BaseContentMeetingPlace, BaseContentMeetingPlaceLang> list,
            GetBaseContentPropertyCommand command)
        {
            var returnDtos = new List<DataSourceDto>();

            if (list == null || list.Contents == null) return returnDtos;

            // Same client, web object and language filter.
            var baseContents = list.Contents.Where(
                bc => bc.Content.fk_CORE_Base_Client_id == command.ClientId &&
                      bc.Content.fk_UNDA_Data_Obj_id_Web == command.ObjWebId &&
                      bc.ContentLanguages.Any(l => l.fk_CORE_Code_Language_id == command.LanguageId)).ToList();

            // Keyed with PropertyContentType.None, matching GetContentMeetingPlaceValues; Label is
            // the MeetingPlace text.
            returnDtos.AddRange(baseContents
                .Select(baseContent => baseContent.ContentLanguages.FirstOrDefault(l => l.fk_CORE_Code_Language_id == command.LanguageId))
                .Where(source => source != null)
                .Select(source => new DataSourceDto {Value = service.CombindContentIds(source.fk_UNDA_Base_ContentMeetingPlace_id, PropertyContentType.None), Label = source.MeetingPlace}));

            return returnDtos;
        }

        #endregion

        #region insert content into Xml File

        /// <summary>
        /// Stores a base-content entry for command.FieldKey and returns its id, or 0 when nothing
        /// was stored. Each call runs load, find-or-create, then save against one table's file.
        /// </summary>
        public static int InsertBaseContentIntoXml(IXmlService xmlService, InsertBaseContentCommand command)
        {
            var id = 0;
            if (!SettingHelper.IsIntranetEnvironmentRunning(command.ClientId)) return id; // if not intranet not running xml insert.
            // The table name is both the switch guard and the file identity for the XML calls
            // below.
            var tableName = GetBaseContentTableName(command.FieldKey);

            // Keys without a table stop here with 0. Pending keys do get a table name, so they
            // pass this check and trigger the existence check, but the switch below has no case
            // for them and they still end with 0 and no write.
            if (string.IsNullOrWhiteSpace(tableName)) return id;

            // Checked once; each branch uses it to choose between reading the existing file and
            // starting from an empty list, so the first insert for a table creates its file
            // through ToXml.
            var fileExists = xmlService.ExistPropertyXmlFile(tableName, ExtendPath);

            switch (command.FieldKey)
            {
                case FieldKey.CoFi_ContentOrigin:
                    // The list is read from the file on every call, so the name search sees
                    // entries saved by earlier calls.
                    var originBClist = fileExists
                        ? xmlService.FromXml<BaseContentList<BaseContentOrigin, BaseContentOriginLang>>(tableName, ExtendPath)
                        : new BaseContentList<BaseContentOrigin, BaseContentOriginLang>();

                    // Find-or-create runs on the in-memory list; the id is already final here.
                    id = AddOriginBaseContent(originBClist, command);

                    // Written back even when an existing entry was reused, rewriting the file with
                    // unchanged content; the add must come before this write or a new entry would
                    // be lost.
                    xmlService.ToXml(originBClist, tableName, ExtendPath);
                    break;
                case FieldKey.CoFi_ContentType:
                    // Same load, add, save sequence for content types.
                    var typeBClist = fileExists
                        ? xmlService.FromXml<BaseContentList<BaseContentType, BaseContentTypeLang>>(tableName, ExtendPath)
                        : new BaseContentList<BaseContentType, BaseContentTypeLang>();

                    // Returns the found or newly added type id.
                    id = AddTypeBaseContent(typeBClist, command);

                    // Saves the type list, including any entry just added.
                    xmlService.ToXml(typeBClist, tableName, ExtendPath);
                    break;
                case FieldKey.CoFi_ContentTheme:
                    // Same sequence for themes.
                    var themeBClist = fileExists
                        ? xmlService.FromXml<BaseContentList<BaseContentThemes, BaseContentThemesLang>>(tableName, ExtendPath)
                        : new BaseContentList<BaseContentThemes, BaseContentThemesLang>();

                    // Returns the found or newly added theme id.
                    id = AddThemeBaseContent(themeBClist, command);

                    // Saves the theme list back under the themes table name.
                    xmlService.ToXml(themeBClist, tableName, ExtendPath);
                    break;
                case FieldKey.CoFi_ContentTag:
                    // Same sequence for tags.
                    var tagBClist = fileExists
                        ? xmlService.FromXml<BaseContentList<BaseContentTags, BaseContentTagsLang>>(tableName, ExtendPath)
                        : new BaseContentList<BaseContentTags, BaseContentTagsLang>();

                    // Returns the found or newly added tag id.
                    id = AddTagBaseContent(tagBClist, command);

                    // Saves the tag list.
                    xmlService.ToXml(tagBClist, tableName, ExtendPath);
                    break;
                case FieldKey.CoFi_ContentProject:
                    // Same sequence for projects.
                    var projectBClist = fileExists
                        ? xmlService.FromXml<BaseContentList<BaseContentProjects, BaseContentProjectsLang>>(tableName, ExtendPath)
                        : new BaseContentList<BaseContentProjects, BaseContentProjectsLang>();

                    // Returns the found or newly added project id.
                    id = AddProjectBaseContent(projectBClist, command);

                    // Saves the project list.
                    xmlService.ToXml(projectBClist, tableName, ExtendPath);
                    break;
                case FieldKey.CoFi_ContentDossier:
                    // Same sequence for dossiers.
                    var dossierBClist = fileExists
                        ? xmlService.FromXml<BaseContentList<BaseContentDossiers, BaseContentDossiersLang>>(tableName, ExtendPath)
                        : new BaseContentList<BaseContentDossiers, BaseContentDossiersLang>();

                    // Returns the found or newly added dossier id.
                    id = AddDossierBaseContent(dossierBClist, command);

                    // Saves the dossier list.
                    xmlService.ToXml(dossierBClist, tableName, ExtendPath);
                    break;
                case FieldKey.CoFi_ContentMeetingPlace:
                    // Same sequence for meeting places, which have no pending key.
                    var meetingPlaceBClist = fileExists
                        ? xmlService.FromXml<BaseContentList<BaseContentMeetingPlace, BaseContentMeetingPlaceLang>>(tableName, ExtendPath)
                        : new BaseContentList<BaseContentMeetingPlace, BaseContentMeetingPlaceLang>();

                    // Returns the found or newly added meeting-place id.
                    id = AddMeetingPlaceBaseContent(meetingPlaceBClist, command);

                    // Saves the meeting-place list.
                    xmlService.ToXml(meetingPlaceBClist, tableName, ExtendPath);
                    break;
            }

            // 0 for any key the switch does not handle.
            return id;
        }

        #endregion

        #region make data for save Xml file

        /// <summary>
        /// Fills the first properties row and the row for command.LanguageId from the command and
        /// value DTO, creating either when missing, and returns the properties id that the
        /// Make…DataForXml methods take as contentPropertiesId.
        /// </summary>
        public static int MakePropertiesDataForXml(ObjFullPropertyDto fullPropertyDto, ContentObjValueDto data, SaveObjContentPropertiesCommand command)
        {
            // Only the first row is used; a DTO holding several properties rows has just the first
            // one updated.
            var property = fullPropertyDto.Properties?.FirstOrDefault();

            // Without a row, one is created, attached (creating the list when null) and given
            // creator fields; an existing row gets modifier fields instead, so its creation data
            // is kept.
            if (property == null)
            {
                property = new DataObjContentProperties();
                if (fullPropertyDto.Properties == null) fullPropertyDto.Properties = new List<DataObjContentProperties>();
                fullPropertyDto.Properties.Add(property);
                property.UserID_Created = command.ContactId;
                property.Date_Created = DateTime.Now;
            }
            else
            {
                property.UserID_Modified = command.ContactId;
                property.Date_Modified = DateTime.Now;
            }

            // Everything below is overwritten on both paths, so a value missing in data replaces
            // the stored one rather than leaving it as it was.
            property.fk_CORE_Base_Client_id = command.ClientId;
            property.fk_UNDA_Data_Obj_id = command.ObjId;
            property.fk_MEDIA_Data_Files_id = command.FilesId;
            property.fk_MEDIA_Data_Images_id = data.ImagesId;
            property.isSelectionDefinition = command.IsSelectionDefinition;

            property.fk_UNDA_Code_ContentStatus_id = data.ContentStatusId;
            property.fk_UNDA_Code_EditorContentStatus_id = data.EditorContentStatusId;

            property.fk_UNDA_Code_ContentClassification_id = data.ContentClassificationId;
            property.fk_UNDA_Code_ContentPriority_id = data.ContentPriorityId;
            property.Date_PropCreate = data.DatePropertyCreate;
            property.Date_PropLastModify = data.DatePropertyLastModify;
            property.Date_PropLastModify_Display = data.DatePropertyLastModifyDisplay;
            property.Date_Content = data.DateContent;
            property.Date_ValidFrom = data.DateValidFrom;
            property.Date_ValidTo = data.DateValidTo;
            property.Date_AppointmentFrom = data.DateAppointmentFrom;
            property.Date_AppointmentTo = data.DateAppointmentTo;

            property.fk_UNDA_Code_ContentAppointmentType_Id = data.AppointmentTypeId;
            property.fk_UNDA_Code_ContentAppointmentInvitationType_Id = data.AppointmentInvitationTypeId;

            property.Date_ToDo_Begin = data.DateToDoBegin;
            property.Date_ToDo_End = data.DateToDoEnd;
            property.Switch_ToDoClosed = data.SwitchToDoClosed;
            property.Date_ToDo_Closed = data.DateToDoClosed;
            property.UserId_Closed = data.UserIdClosed;

            property.SwitchDelete = data.SwitchDelete;
            // The delete date is kept only while the delete switch is on: SwitchDelete false with
            // a DateDelete present still stores null.
            property.Date_Delete = data.SwitchDelete ? data.DateDelete : (DateTime?) null;
            property.SwitchArchive = data.SwitchArchive;
            // Likewise the version: SwitchArchive false stores 0 whatever data.Version holds.
            property.Version = data.SwitchArchive ? data.Version : 0;
            property.fk_CONT_Data_ContactLogin_id_Author = data.ContactLoginIdAuthor;
            property.FreeMeetingPlace = data.FreeMeetingPlace;
            // Every save marks the row visible.
            property.Hide = false;

            // Created here so the lookup and Add below always have a list to work on.
            if (fullPropertyDto.PropertiesLangs == null)
            {
                fullPropertyDto.PropertiesLangs = new List<DataObjContentPropertiesLang>();
            }
            
            // One language row per language: an existing row for command.LanguageId is reused,
            // otherwise a new one is appended; rows of other languages are left alone.
            var langProperty = fullPropertyDto.PropertiesLangs?.FirstOrDefault(l => l.fk_CORE_Code_Language_id == command.LanguageId);

            if (langProperty == null)
            {
                langProperty = new DataObjContentPropertiesLang();
                fullPropertyDto.PropertiesLangs.Add(langProperty);
            }

            // Links the language row to the properties row. For a newly created properties row
            // this is the id it holds straight after construction, since nothing here assigns one.
            langProperty.fk_UNDA_Data_ObjContent_Properties_id = property.UNDA_Data_ObjContent_Properties_id;
            langProperty.fk_CORE_Code_Language_id = command.LanguageId;
            langProperty.ContentName = data.ContentName;
            // Title, introduction and introduction image are reset on every save, so only
            // ContentName comes from the value DTO; anything stored earlier for them in this
            // language is cleared.
            langProperty.ContentTitle = string.Empty;
            langProperty.ContentIntroduction = string.Empty;
            langProperty.fk_UNDA_Data_Image_id_Introduction = 0;
            langProperty.Hide = false;

            // The same id just written into the language row's foreign key.
            return property.UNDA_Data_ObjContent_Properties_id;
        }
        
        /// <summary>
        /// Empties all thirteen link collections in place, or creates them when null, so the
        /// append-only Make…DataForXml methods start from empty lists and replace earlier links
        /// instead of adding to them. Properties and PropertiesLangs are not touched; a null DTO is
        /// ignored.
        /// </summary>
        public static void ClearData(ObjFullPropertyDto fullPropertyDto)
        {
            if (fullPropertyDto == null) return;

            // RemoveAll on an existing list clears it in place rather than swapping in a new list,
            // so every other reference to that list sees it empty too. After this method none of
            // these collections is null.
            if (fullPropertyDto.Accesses == null) fullPropertyDto.Accesses = new List<DataObjAccess>();
            else fullPropertyDto.Accesses.RemoveAll(a => true);

            if (fullPropertyDto.Origins == null) fullPropertyDto.Origins = new List<DataObjContentOrigin>();
            else fullPropertyDto.Origins.RemoveAll(o => true);

            if (fullPropertyDto.Types == null) fullPropertyDto.Types = new List<DataObjContentType>();
            else fullPropertyDto.Types.RemoveAll(t => true);

            if (fullPropertyDto.Themes == null) fullPropertyDto.Themes = new List<DataObjContentThemes>();
            else fullPropertyDto.Themes.RemoveAll(t => true);

            if (fullPropertyDto.Tags == null) fullPropertyDto.Tags = new List<DataObjContentTags>();
            else fullPropertyDto.Tags.RemoveAll(t => true);

            if (fullPropertyDto.Projects == null) fullPropertyDto.Projects = new List<DataObjContentProjects>();
            else fullPropertyDto.Projects.RemoveAll(p => true);

            if (fullPropertyDto.Dossiers == null) fullPropertyDto.Dossiers = new List<DataObjContentDossiers>();
            else fullPropertyDto.Dossiers.RemoveAll(d => true);

            if (fullPropertyDto.MeetingPlaces == null) fullPropertyDto.MeetingPlaces = new List<DataObjContentMeetingPlace>();
            else fullPropertyDto.MeetingPlaces.RemoveAll(m => true);

            if (fullPropertyDto.Authors == null) fullPropertyDto.Authors = new List<DataObjContentAuthor>();
            else fullPropertyDto.Authors.RemoveAll(a => true);

            if (fullPropertyDto.Publishers == null) fullPropertyDto.Publishers = new List<DataObjContentPublisher>();
            else fullPropertyDto.Publishers.RemoveAll(p => true);

            if (fullPropertyDto.Responsibles == null) fullPropertyDto.Responsibles = new List<DataObjContentResponsible>();
            else fullPropertyDto.Responsibles.RemoveAll(r => true);

            if (fullPropertyDto.AppointmentInviteds == null) fullPropertyDto.AppointmentInviteds = new List<DataObjContentAppointmentInvited>();
            else fullPropertyDto.AppointmentInviteds.RemoveAll(a => true);

            if (fullPropertyDto.AppointmentOptionals == null) fullPropertyDto.AppointmentOptionals = new List<DataObjContentAppointmentOptional>();
            else fullPropertyDto.AppointmentOptionals.RemoveAll(a => true);
        }

        /// <summary>
        /// Appends one access row per content. Accesses is not created here when null, so it must
        /// already exist, as ClearData guarantees; null or empty contents or a null DTO add
        /// nothing.
        /// </summary>
        public static void MakeObjAccessDataForXml(ObjFullPropertyDto fullPropertyDto, SaveObjContentPropertiesCommand command, List<ContentDto> contents, PropertyContentType type, LoginRole? role = null)
        {
            if (contents == null || !contents.Any() || fullPropertyDto == null) return;

            contents.ForEach(c =>
            {
                // All rows share client, creator and object; a missing ObjId becomes 0, and a
                // missing role stores role id 0, otherwise the enum's integer value. Rows stored
                // with 0 only show up in GetObjAccessValues when no role filter applies.
                var access = new DataObjAccess
                {
                    Date_Created = DateTime.Now,
                    UserID_Created = command.ContactId,
                    fk_CORE_Base_Client_id = command.ClientId,
                    fk_UNDA_Data_Obj_id = command.ObjId ?? 0,
                    fk_UNDA_Base_ContactLoginRole_id = role == null ? 0 : (int) role,
                    Hide = false
                };

                // Exactly one of contact and group id receives c.ContentId and the other is
                // zeroed; for any other type neither is assigned and both keep their defaults.
                if (type == PropertyContentType.Contact)
                {
                    access.fk_CONT_Base_ContactLogin_Group_id = 0;
                    access.fk_CONT_Data_Contact_id = c.ContentId;
                }
                else if (type == PropertyContentType.ContactLoginGroup)
                {
                    access.fk_CONT_Base_ContactLogin_Group_id = c.ContentId;
                    access.fk_CONT_Data_Contact_id = 0;
                }

                // Appends only, so calling this twice without ClearData stores duplicate rows.
                fullPropertyDto.Accesses.Add(access);
            });
        }

        /// <summary>
        /// Appends one origin link per content, stamped with contentPropertiesId from
        /// MakePropertiesDataForXml; Origins is created when null.
        /// </summary>
        public static void MakeOriginDataForXml(ObjFullPropertyDto fullPropertyDto, SaveObjContentPropertiesCommand command, PropertyContentType type, List<ContentDto> contents, int contentPropertiesId)
        {
            if (contents == null || !contents.Any() || fullPropertyDto == null) return;
            if (fullPropertyDto.Origins == null) fullPropertyDto.Origins = new List<DataObjContentOrigin>();

            contents.ForEach(c =>
            {
                var origin = new DataObjContentOrigin
                {
                    Date_Created = DateTime.Now,
                    UserID_Created = command.ContactId,
                    fk_CORE_Base_Client_id = command.ClientId,
                    Hide = false,
                    fk_UNDA_Data_ObjContent_Properties_id = contentPropertiesId
                };

                // The type decides which of three foreign keys carries c.ContentId, zeroing the
                // other two: type ContactLogin with ContentId 42 stores 0, 42 and 0 for origin,
                // login and group. Any other type sets none of the three.
                if (type == PropertyContentType.Origin)
                {
                    origin.fk_UNDA_Base_ContentOrigin_id = c.ContentId;
                    origin.fk_CONT_Data_ContactLogin_id = 0;
                    origin.fk_CONT_Base_ContactLogin_Group_id = 0;
                }
                else if (type == PropertyContentType.ContactLogin)
                {
                    origin.fk_UNDA_Base_ContentOrigin_id = 0;
                    origin.fk_CONT_Data_ContactLogin_id = c.ContentId;
                    origin.fk_CONT_Base_ContactLogin_Group_id = 0;
                }
                else if (type == PropertyContentType.ContactLoginGroup)
                {
                    origin.fk_UNDA_Base_ContentOrigin_id = 0;
                    origin.fk_CONT_Data_ContactLogin_id = 0;
                    origin.fk_CONT_Base_ContactLogin_Group_id = c.ContentId;
                }

                // Append-only; relies on an earlier clear to avoid duplicates.
                fullPropertyDto.Origins.Add(origin);
            });
        }

        /// <summary>
        /// Types, and likewise themes, tags, projects, dossiers and meeting places, only link to
        /// base content, so these methods take no type and always write c.ContentId to the single
        /// base-content key.
        /// </summary>
        public static void MakeTypeDataForXml(ObjFullPropertyDto fullPropertyDto, SaveObjContentPropertiesCommand command, List<ContentDto> contents, int contentPropertiesId)
        {
            if (contents == null || !contents.Any() || fullPropertyDto == null) return;
            if (fullPropertyDto.Types == null) fullPropertyDto.Types = new List<DataObjContentType>();

            contents.ForEach(c =>
            {
                // Each link shares creator, client and properties id; rows are appended in the
                // order of contents.
                var type = new DataObjContentType
                {
                    Date_Created = DateTime.Now,
                    UserID_Created = command.ContactId,
                    fk_CORE_Base_Client_id = command.ClientId,
                    Hide = false,
                    fk_UNDA_Data_ObjContent_Properties_id = contentPropertiesId,
                    fk_UNDA_Base_ContentType_id = c.ContentId
                };

                fullPropertyDto.Types.Add(type);
            });
        }

        /// <summary>
        /// Appends one theme link per content with the given properties id; Themes is created when
        /// null.
        /// </summary>
        public static void MakeThemeDataForXml(ObjFullPropertyDto fullPropertyDto, SaveObjContentPropertiesCommand command, List<ContentDto> contents, int contentPropertiesId)
        {
            if (contents == null || !contents.Any() || fullPropertyDto == null) return;
            if (fullPropertyDto.Themes == null) fullPropertyDto.Themes = new List<DataObjContentThemes>();

            contents.ForEach(c =>
            {
                // c.ContentId becomes the theme foreign key directly.
                var theme = new DataObjContentThemes
                {
                    Date_Created = DateTime.Now,
                    UserID_Created = command.ContactId,
                    fk_CORE_Base_Client_id = command.ClientId,
                    Hide = false,
                    fk_UNDA_Data_ObjContent_Properties_id = contentPropertiesId,
                    fk_UNDA_Base_ContentThemes_id = c.ContentId
                };


                fullPropertyDto.Themes.Add(theme);
            });
        }

        /// <summary>
        /// Appends one tag link per content with the given properties id; Tags is created when
        /// null.
        /// </summary>
        public static void MakeTagDataForXml(ObjFullPropertyDto fullPropertyDto, SaveObjContentPropertiesCommand command, List<ContentDto> contents, int contentPropertiesId)
        {
            if (contents == null || !contents.Any() || fullPropertyDto == null) return;
            if (fullPropertyDto.Tags == null) fullPropertyDto.Tags = new List<DataObjContentTags>();

            contents.ForEach(c =>
            {
                // c.ContentId becomes the tag foreign key directly.
                var tag = new DataObjContentTags
                {
                    Date_Created = DateTime.Now,
                    UserID_Created = command.ContactId,
                    fk_CORE_Base_Client_id = command.ClientId,
                    Hide = false,
                    fk_UNDA_Data_ObjContent_Properties_id = contentPropertiesId,
                    fk_UNDA_Base_ContentTags_id = c.ContentId
                };


                fullPropertyDto.Tags.Add(tag);
            });
        }

        /// <summary>
        /// Appends one project link per content with the given properties id; Projects is created
        /// when null.
        /// </summary>
        public static void MakeProjectDataForXml(ObjFullPropertyDto fullPropertyDto, SaveObjContentPropertiesCommand command, List<ContentDto> contents, int contentPropertiesId)
        {
            if (contents == null || !contents.Any() || fullPropertyDto == null) return;
            if (fullPropertyDto.Projects == null) fullPropertyDto.Projects = new List<DataObjContentProjects>();

            contents.ForEach(c =>
            {
                // c.ContentId becomes the project foreign key directly.
                var project = new DataObjContentProjects
                {
                    Date_Created = DateTime.Now,
                    UserID_Created = command.ContactId,
                    fk_CORE_Base_Client_id = command.ClientId,
                    Hide = false,
                    fk_UNDA_Data_ObjContent_Properties_id = contentPropertiesId,
                    fk_UNDA_Base_ContentProjects_id = c.ContentId
                };


                fullPropertyDto.Projects.Add(project);
            });
        }

        /// <summary>
        /// Appends one dossier link per content with the given properties id; Dossiers is created
        /// when null.
        /// </summary>
        public static void MakeDossierDataForXml(ObjFullPropertyDto fullPropertyDto, SaveObjContentPropertiesCommand command, List<ContentDto> contents, int contentPropertiesId)
        {
            if (contents == null || !contents.Any() || fullPropertyDto == null) return;
            if (fullPropertyDto.Dossiers == null) fullPropertyDto.Dossiers = new List<DataObjContentDossiers>();

            contents.ForEach(c =>
            {
                // c.ContentId becomes the dossier foreign key directly.
                var dossier = new DataObjContentDossiers
                {
                    Date_Created = DateTime.Now,
                    UserID_Created = command.ContactId,
                    fk_CORE_Base_Client_id = command.ClientId,
                    Hide = false,
                    fk_UNDA_Data_ObjContent_Properties_id = contentPropertiesId,
                    fk_UNDA_Base_ContentDossiers_id = c.ContentId
                };


                fullPropertyDto.Dossiers.Add(dossier);
            });
        }

        /// <summary>
        /// Appends one meeting-place link per content with the given properties id; MeetingPlaces
        /// is created when null.
        /// </summary>
        public static void MakeMeetingPlaceDataForXml(ObjFullPropertyDto fullPropertyDto, SaveObjContentPropertiesCommand command, List<ContentDto> contents, int contentPropertiesId)
        {
            if (contents == null || !contents.Any() || fullPropertyDto == null) return;
            if (fullPropertyDto.MeetingPlaces == null) fullPropertyDto.MeetingPlaces = new List<DataObjContentMeetingPlace>();

            contents.ForEach(c =>
            {
                // c.ContentId becomes the meeting-place foreign key directly.
                var meetingPlace = new DataObjContentMeetingPlace
                {
                    Date_Created = DateTime.Now,
                    UserID_Created = command.ContactId,
                    fk_CORE_Base_Client_id = command.ClientId,
                    Hide = false,
                    fk_UNDA_Data_ObjContent_Properties_id = contentPropertiesId,
                    fk_UNDA_Base_ContentMeetingPlace_id = c.ContentId
                };

                fullPropertyDto.MeetingPlaces.Add(meetingPlace);
            });
        }

        /// <summary>
        /// Appends author links that point either at a contact or at a contact-login group,
        /// depending on type; Authors is created when null.
        /// </summary>
        public static void MakeAuthorDataForXml(ObjFullPropertyDto fullPropertyDto, SaveObjContentPropertiesCommand command, PropertyContentType type, List<ContentDto> contents, int contentPropertiesId)
        {
            if (contents == null || !contents.Any() || fullPropertyDto == null) return;
            if (fullPropertyDto.Authors == null) fullPropertyDto.Authors = new List<DataObjContentAuthor>();

            contents.ForEach(c =>
            {
                var author = new DataObjContentAuthor
                {
                    Date_Created = DateTime.Now,
                    UserID_Created = command.ContactId,
                    fk_CORE_Base_Client_id = command.ClientId,
                    Hide = false,
                    fk_UNDA_Data_ObjContent_Properties_id = contentPropertiesId
                };

                // Contact fills the contact key and zeroes the group key, ContactLoginGroup does
                // the reverse; any other type leaves both unassigned.
                if (type == PropertyContentType.Contact)
                {
                    author.fk_CONT_Data_Contact_id = c.ContentId;
                    author.fk_CONT_Base_ContactLogin_Group_id = 0;
                }
                else if (type == PropertyContentType.ContactLoginGroup)
                {
                    author.fk_CONT_Data_Contact_id = 0;
                    author.fk_CONT_Base_ContactLogin_Group_id = c.ContentId;
                }

                fullPropertyDto.Authors.Add(author);
            });
        }

        /// <summary>
        /// Appends publisher links to a contact or contact-login group, depending on type;
        /// Publishers is created when null.
        /// </summary>
        public static void MakePublisherDataForXml(ObjFullPropertyDto fullPropertyDto, SaveObjContentPropertiesCommand command, PropertyContentType type, List<ContentDto> contents, int contentPropertiesId)
        {
            if (contents == null || !contents.Any() || fullPropertyDto == null) return;
            if (fullPropertyDto.Publishers == null) fullPropertyDto.Publishers = new List<DataObjContentPublisher>();

            contents.ForEach(c =>
            {
                var publisher = new DataObjContentPublisher
                {
                    Date_Created = DateTime.Now,
                    UserID_Created = command.ContactId,
                    fk_CORE_Base_Client_id = command.ClientId,
                    Hide = false,
                    fk_UNDA_Data_ObjContent_Properties_id = contentPropertiesId
                };

                // Same contact-or-group split as the author links.
                if (type == PropertyContentType.Contact)
                {
                    publisher.fk_CONT_Data_Contact_id = c.ContentId;
                    publisher.fk_CONT_Base_ContactLogin_Group_id = 0;
                }
                else if (type == PropertyContentType.ContactLoginGroup)
                {
                    publisher.fk_CONT_Data_Contact_id = 0;
                    publisher.fk_CONT_Base_ContactLogin_Group_id = c.ContentId;
                }

                fullPropertyDto.Publishers.Add(publisher);
            });
        }

        /// <summary>
        /// Writes into one of three collections chosen by field.FieldKey: Responsible,
        /// InvitedPerson or OptionalPerson. Any other key, a null field, or null or empty contents
        /// adds nothing.
        /// </summary>
        public static void MakeResponsiblePersonDataForXml(ObjFullPropertyDto fullPropertyDto, SaveObjContentPropertiesCommand command, PropertyContentType type,List<ContentDto> contents, int contentPropertiesId, FieldDto field) 
        {
            if (contents == null || !contents.Any() || fullPropertyDto == null || field == null) return;

            if (field.FieldKey == FieldKey.CoFi_Responsible)
            {
                // Each branch creates only its own target list when null; the other two
                // collections are left as they are.
                if (fullPropertyDto.Responsibles == null) fullPropertyDto.Responsibles = new List<DataObjContentResponsible>();

                contents.ForEach(c =>
                {
                    var responsible = new DataObjContentResponsible
                    {
                        Date_Created = DateTime.Now,
                        UserID_Created = command.ContactId,
                        fk_CORE_Base_Client_id = command.ClientId,
                        Hide = false,
                        fk_UNDA_Data_ObjContent_Properties_id = contentPropertiesId
                    };

                    // Contact or group, as in the other person links; other types leave both keys
                    // unset.
                    if (type == PropertyContentType.Contact)
                    {
                        responsible.fk_CONT_Data_Contact_id = c.ContentId;
                        responsible.fk_CONT_Base_ContactLogin_Group_id = 0;
                    }
                    else if (type == PropertyContentType.ContactLoginGroup)
                    {
                        responsible.fk_CONT_Data_Contact_id = 0;
                        responsible.fk_CONT_Base_ContactLogin_Group_id = c.ContentId;
                    }

                    fullPropertyDto.Responsibles.Add(responsible);
                });
            }
            else if (field.FieldKey == FieldKey.CoFi_InvitedPerson)
            {
                // Invited persons go to AppointmentInviteds, read back by
                // GetContentAppointmentInvitedValues.
                if (fullPropertyDto.AppointmentInviteds == null) fullPropertyDto.AppointmentInviteds = new List<DataObjContentAppointmentInvited>();

                contents.ForEach(c =>
                {
                    var appointmentInvited = new DataObjContentAppointmentInvited
                    {
                        Date_Created = DateTime.Now,
                        UserID_Created = command.ContactId,
                        fk_CORE_Base_Client_id = command.ClientId,
                        Hide = false,
                        fk_UNDA_Data_ObjContent_Properties_id = contentPropertiesId
                    };

                    // Same contact-or-group split for invited persons.
                    if (type == PropertyContentType.Contact)
                    {
                        appointmentInvited.fk_CONT_Data_Contact_id = c.ContentId;
                        appointmentInvited.fk_CONT_Base_ContactLogin_Group_id = 0;
                    }
                    else if (type == PropertyContentType.ContactLoginGroup)
                    {
                        appointmentInvited.fk_CONT_Data_Contact_id = 0;
                        appointmentInvited.fk_CONT_Base_ContactLogin_Group_id = c.ContentId;
                    }

                    fullPropertyDto.AppointmentInviteds.Add(appointmentInvited);
                });
            }
            else if (field.FieldKey == FieldKey.CoFi_OptionalPerson)
            {
                // Optional persons go to AppointmentOptionals, read back by
                // GetContentAppointmentOptionalValues.
                if (fullPropertyDto.AppointmentOptionals == null) fullPropertyDto.AppointmentOptionals = new List<DataObjContentAppointmentOptional>();

                contents.ForEach(c =>
                {
                    var appointmentOptional = new DataObjContentAppointmentOptional
                    {
                        Date_Created = DateTime.Now,
                        UserID_Created = command.ContactId,
                        fk_CORE_Base_Client_id = command.ClientId,
                        Hide = false,
                        fk_UNDA_Data_ObjContent_Properties_id = contentPropertiesId
                    };

                    // Same contact-or-group split for optional persons.
                    if (type == PropertyContentType.Contact)
                    {
                        appointmentOptional.fk_CONT_Data_Contact_id = c.ContentId;
                        appointmentOptional.fk_CONT_Base_ContactLogin_Group_id = 0;
                    }
                    else if (type == PropertyContentType.ContactLoginGroup)
                    {
                        appointmentOptional.fk_CONT_Data_Contact_id = 0;
                        appointmentOptional.fk_CONT_Base_ContactLogin_Group_id = c.ContentId;
                    }

                    fullPropertyDto.AppointmentOptionals.Add(appointmentOptional);
                });
            }
        }

        #endregion

        #region get content from Xml file data

        /// <summary>
        /// Turns the first properties row and the row for command.LanguageId into a
        /// ContentObjValueDto; the reverse of MakePropertiesDataForXml.
        /// </summary>
        public static ContentObjValueDto GetContentObjValues(GetContentObjValueCommand command)
        {
            // With no properties rows the result carries only ObjId from the command, and every
            // other field stays at its default.
            if (command.PropertyDataSource == null ||
                command.PropertyDataSource.Properties == null ||
                !command.PropertyDataSource.Properties.Any()) return new ContentObjValueDto {ObjId = command.ObjId};

            // Only the first row is read, matching MakePropertiesDataForXml, which only writes the
            // first.
            var content = command.PropertyDataSource.Properties.First();

            // Nullable ids become 0 and nullable switches false through ToIntValue and
            // ToBoolValue, so a null status id reads as 0; dates pass through as stored. ObjId
            // here comes from the stored row, not from the command.
            var dto = new ContentObjValueDto
            {
                Id = content.UNDA_Data_ObjContent_Properties_id,
                ObjId = ToIntValue(content.fk_UNDA_Data_Obj_id),
                FilesId = ToIntValue(content.fk_MEDIA_Data_Files_id),
                ImagesId = ToIntValue(content.fk_MEDIA_Data_Images_id),
                ContentStatusId = ToIntValue(content.fk_UNDA_Code_ContentStatus_id),
                EditorContentStatusId = ToIntValue(content.fk_UNDA_Code_EditorContentStatus_id),
                ContentClassificationId = ToIntValue(content.fk_UNDA_Code_ContentClassification_id),
                ContentPriorityId = ToIntValue(content.fk_UNDA_Code_ContentPriority_id),
                DatePropertyCreate = content.Date_PropCreate,
                DatePropertyLastModify = content.Date_PropLastModify,
                DatePropertyLastModifyDisplay = content.Date_PropLastModify_Display,
                DateContent = content.Date_Content,
                DateValidFrom = content.Date_ValidFrom,
                DateValidTo = content.Date_ValidTo,
                DateAppointmentFrom = content.Date_AppointmentFrom,
                DateAppointmentTo = content.Date_AppointmentTo,

                AppointmentTypeId = ToIntValue(content.fk_UNDA_Code_ContentAppointmentType_Id),
                AppointmentInvitationTypeId = ToIntValue(content.fk_UNDA_Code_ContentAppointmentInvitationType_Id),

                DateToDoBegin = content.Date_ToDo_Begin,
                DateToDoEnd = content.Date_ToDo_End,
                SwitchToDoClosed = ToBoolValue(content.Switch_ToDoClosed),
                DateToDoClosed = content.Date_ToDo_Closed,
                UserIdClosed = ToIntValue(content.UserId_Closed),

                SwitchDelete = ToBoolValue(content.SwitchDelete),
                DateDelete = content.Date_Delete,
                SwitchArchive = ToBoolValue(content.SwitchArchive),
                Version = ToIntValue(content.Version),
                ContactLoginIdAuthor = ToIntValue(content.fk_CONT_Data_ContactLogin_id_Author),
                FreeMeetingPlace = content.FreeMeetingPlace
            };


            // Without a row in the requested language, name, title, introduction and image stay at
            // their defaults; there is no fallback to another language.
            var langProperty =
                command.PropertyDataSource.PropertiesLangs?.FirstOrDefault(l => l.fk_CORE_Code_Language_id == command.LanguageId);

            if (langProperty != null)
            {
                dto.ContentName = langProperty.ContentName;
                dto.ContentTitle = langProperty.ContentTitle;
                dto.ContentIntroduction = langProperty.ContentIntroduction;
                dto.ImageIdIntroduction = ToIntValue(langProperty.fk_UNDA_Data_Image_id_Introduction);
            }

            return dto;
        }

        /// <summary>
        /// Dispatches by field key to the reader for that link collection. Keys not listed,
        /// including every _Pending key, give null rather than an empty list, so callers have to
        /// handle both.
        /// </summary>
        public static List<ContentPropertyValueDto> GetContentPropertyValues(
            IBaseContentPropertyService baseContentPropertyService, SetDetailValuesCommand command, FieldKey fieldKey, LoginRole? contactLoginRole)
        {
            List<ContentPropertyValueDto> returnDtos = null;

            switch (fieldKey)
            {
                case FieldKey.CoFi_OptionalPerson:
                    returnDtos = GetContentAppointmentOptionalValues(baseContentPropertyService, command);
                    break;
                case FieldKey.CoFi_InvitedPerson:
                    returnDtos = GetContentAppointmentInvitedValues(baseContentPropertyService, command);
                    break;
                case FieldKey.CoFi_ContentOrigin:
                    returnDtos = GetContentOriginValues(baseContentPropertyService, command);
                    break;
                case FieldKey.CoFi_ContentType:
                    returnDtos = GetContentTypeValues(baseContentPropertyService, command);
                    break;
                case FieldKey.CoFi_ContentTheme:
                    returnDtos = GetContentThemeValues(baseContentPropertyService, command);
                    break;
                case FieldKey.CoFi_ContentMeetingPlace:
                    returnDtos = GetContentMeetingPlaceValues(baseContentPropertyService, command);
                    break;
                case FieldKey.CoFi_ContentTag:
                    returnDtos = GetContentTagValues(baseContentPropertyService, command);
                    break;
                case FieldKey.CoFi_ContentProject:
                    returnDtos = GetContentProjectValues(baseContentPropertyService, command);
                    break;
                case FieldKey.CoFi_ContentDossier:
                    returnDtos = GetContentDossierValues(baseContentPropertyService, command);
                    break;
                case FieldKey.CoFi_Author:
                    returnDtos = GetContentAuthorValues(baseContentPropertyService, command);
                    break;
                case FieldKey.CoFi_Publisher:
                    returnDtos = GetContentPublisherValues(baseContentPropertyService, command);
                    break;
                case FieldKey.CoFi_Responsible:
                    returnDtos = GetContentResponsibleValues(baseContentPropertyService, command);
                    break;
                // Plain user-group rights pass null, which turns the role filter in
                // GetObjAccessValues off and shows every access row. The role-based and
                // user-content keys pass the caller's role, and a null role there also shows every
                // row.
                case FieldKey.CoFi_RightsUserGroup:
                    returnDtos = GetObjAccessValues(baseContentPropertyService, command, null);
                    break;
                case FieldKey.CoFi_RightsUserGroupRoleBased:
                case FieldKey.CoFi_RightsUserContent:
                    returnDtos = GetObjAccessValues(baseContentPropertyService, command, contactLoginRole);
                    break;
            }

            return returnDtos;
        }

        /// <summary>
        /// Reads optional attendees: contact links first, then group links, each named from the
        /// contact data sources. Empty list when there is nothing stored.
        /// </summary>
        private static List<ContentPropertyValueDto> GetContentAppointmentOptionalValues(IBaseContentPropertyService baseContentPropertyService, SetDetailValuesCommand command)
        {
            var returnDtos = new List<ContentPropertyValueDto>();

            if (command == null || command.PropertyDataSource == null || command.PropertyDataSource.AppointmentOptionals == null ||
                !command.PropertyDataSource.AppointmentOptionals.Any()) return returnDtos;

            // Either source may be null; GetContentName then gives empty names and those entries
            // are dropped later.
            var contactSource = GetContactSource(command.ContactDataSources);
            var contactLoginGroupSource = GetContactLoginGroupSource(command.ContactDataSources);
            // Rows with a null or zero contact id fail the > 0 test; rows built by
            // MakeResponsiblePersonDataForXml set one id and zero the other, so each lands in at
            // most one of the two lists.
            var contacts = command.PropertyDataSource.AppointmentOptionals.Where(dto => dto.fk_CONT_Data_Contact_id > 0)
                .Select(c => new ContentXmlDto
                {
                    ContentId = c.fk_CONT_Data_Contact_id ?? 0,
                    ContentName = GetContentName(baseContentPropertyService, contactSource, c.fk_CONT_Data_Contact_id, PropertyContentType.Contact)
                }).ToList();

            var contactLoginGroups = command.PropertyDataSource.AppointmentOptionals.Where(dto => dto.fk_CONT_Base_ContactLogin_Group_id > 0)
                .Select(c => new ContentXmlDto
                {
                    ContentId = c.fk_CONT_Base_ContactLogin_Group_id ?? 0,
                    ContentName = GetContentName(baseContentPropertyService, contactLoginGroupSource, c.fk_CONT_Base_ContactLogin_Group_id,
                        PropertyContentType.ContactLoginGroup)
                }).ToList();

            // Contacts come before groups in the result; entries whose name could not be resolved
            // are dropped inside AddContentPropertyValue.
            AddContentPropertyValue(returnDtos, contacts, PropertyContentType.Contact);
            AddContentPropertyValue(returnDtos, contactLoginGroups, PropertyContentType.ContactLoginGroup);

            return returnDtos;
        }

        /// <summary>
        /// Same as the optional reader, but over AppointmentInviteds.
        /// </summary>
        private static List<ContentPropertyValueDto> GetContentAppointmentInvitedValues(IBaseContentPropertyService baseContentPropertyService, SetDetailValuesCommand command)
        {
            var returnDtos = new List<ContentPropertyValueDto>();

            if (command == null || command.PropertyDataSource == null || command.PropertyDataSource.AppointmentInviteds == null ||
                !command.PropertyDataSource.AppointmentInviteds.Any()) return returnDtos;

            var contactSource = GetContactSource(command.ContactDataSources);
            var contactLoginGroupSource = GetContactLoginGroupSource(command.ContactDataSources);
            // Only rows with a positive contact id; ToIntValue turns a null id into 0, the same as
            // ?? 0 in the optional reader.
            var contacts = command.PropertyDataSource.AppointmentInviteds.Where(dto => dto.fk_CONT_Data_Contact_id > 0)
                .Select(c => new ContentXmlDto
                {
                    ContentId = ToIntValue(c.fk_CONT_Data_Contact_id),
                    ContentName = GetContentName(baseContentPropertyService, contactSource, c.fk_CONT_Data_Contact_id, PropertyContentType.Contact)
                }).ToList();

            var contactLoginGroups = command.PropertyDataSource.AppointmentInviteds.Where(dto => dto.fk_CONT_Base_ContactLogin_Group_id > 0)
                .Select(c => new ContentXmlDto
                {
                    ContentId = ToIntValue(c.fk_CONT_Base_ContactLogin_Group_id),
                    ContentName = GetContentName(baseContentPropertyService, contactLoginGroupSource, c.fk_CONT_Base_ContactLogin_Group_id,
                        PropertyContentType.ContactLoginGroup)
                }).ToList();

            // Contacts first, then groups.
            AddContentPropertyValue(returnDtos, contacts, PropertyContentType.Contact);
            AddContentPropertyValue(returnDtos, contactLoginGroups, PropertyContentType.ContactLoginGroup);

            return returnDtos;
        }

        /// <summary>
        /// Reads origin links, which can point at a base origin, a contact login or a contact-login
        /// group; each kind is named from its own source and tagged with its own type.
        /// </summary>
        private static List<ContentPropertyValueDto> GetContentOriginValues(IBaseContentPropertyService baseContentPropertyService, SetDetailValuesCommand command)
        {
            var returnDtos = new List<ContentPropertyValueDto>();

            if (command == null || command.PropertyDataSource == null || command.PropertyDataSource.Origins == null ||
                !command.PropertyDataSource.Origins.Any()) return returnDtos;

            // Origin names come from the content data source registered under CoFi_ContentOrigin.
            var originSource = GetContentSource(command.ContentDataSources, FieldKey.CoFi_ContentOrigin);
            var contactLoginSource = GetContactLoginSource(command.ContactDataSources);
            var contactLoginGroupSource = GetContactLoginGroupSource(command.ContactDataSources);
            // The filter is != 0, not > 0: a null origin id passes and becomes ContentId 0, but
            // GetContentName returns empty for a null id, so the entry is dropped later. Names are
            // resolved with PropertyContentType.Origin, matching GetOriginBaseContentDataSource. A
            // null lock flag reads as false.
            var origins = command.PropertyDataSource.Origins.Where(o => o.fk_UNDA_Base_ContentOrigin_id != 0)
                .Select(o => new ContentXmlDto
                {
                    ContentId = ToIntValue(o.fk_UNDA_Base_ContentOrigin_id),
                    ContentName = GetContentName(baseContentPropertyService, originSource, o.fk_UNDA_Base_ContentOrigin_id, PropertyContentType.Origin),
                    IsLock = o.IsLock ?? false
                }).ToList();

            // Contact-login origins keep their lock flag too.
            var contactLogins = command.PropertyDataSource.Origins.Where(dto => dto.fk_CONT_Data_ContactLogin_id > 0)
                .Select(c => new ContentXmlDto
                {
                    ContentId = ToIntValue(c.fk_CONT_Data_ContactLogin_id),
                    ContentName = GetContentName(baseContentPropertyService, contactLoginSource, c.fk_CONT_Data_ContactLogin_id, PropertyContentType.ContactLogin),
                    IsLock = c.IsLock ?? false
                }).ToList();

            var contactLoginGroups = command.PropertyDataSource.Origins.Where(dto => dto.fk_CONT_Base_ContactLogin_Group_id > 0)
                .Select(c => new ContentXmlDto
                {
                    ContentId = ToIntValue(c.fk_CONT_Base_ContactLogin_Group_id),
                    ContentName = GetContentName(baseContentPropertyService, contactLoginGroupSource, c.fk_CONT_Base_ContactLogin_Group_id,
                        PropertyContentType.ContactLoginGroup),
                    IsLock = c.IsLock ?? false
                }).ToList();

            // Order in the result is base origins, then logins, then groups.
            AddContentPropertyValue(returnDtos, origins, PropertyContentType.Origin);
            AddContentPropertyValue(returnDtos, contactLogins, PropertyContentType.ContactLogin);
            AddContentPropertyValue(returnDtos, contactLoginGroups, PropertyContentType.ContactLoginGroup);

            return returnDtos;
        }

        /// <summary>
        /// Reads type links; no id filter is applied, but a type whose id has no entry in the
        /// CoFi_ContentType source gets an empty name and is dropped. The values carry no
        /// PropertyContentType.
        /// </summary>
        private static List<ContentPropertyValueDto> GetContentTypeValues(IBaseContentPropertyService baseContentPropertyService, SetDetailValuesCommand command)
        {
            var returnDtos = new List<ContentPropertyValueDto>();

            if (command == null || command.PropertyDataSource == null || command.PropertyDataSource.Types == null ||
                !command.PropertyDataSource.Types.Any()) return returnDtos;

            var source = GetContentSource(command.ContentDataSources, FieldKey.CoFi_ContentType);
            // The name lookup uses PropertyContentType.None, the type GetTypeBaseContentDataSource
            // used to build the keys.
            var types = command.PropertyDataSource.Types.Select(c => new ContentXmlDto
            {
                ContentId = c.fk_UNDA_Base_ContentType_id,
                ContentName = GetContentName(baseContentPropertyService, source, c.fk_UNDA_Base_ContentType_id, PropertyContentType.None),
                IsLock = c.IsLock ?? false
            }).ToList();

            AddContentPropertyValue(returnDtos, types);

            return returnDtos;
        }

        /// <summary>
        /// Reads theme links the same way, named from the CoFi_ContentTheme source.
        /// </summary>
        private static List<ContentPropertyValueDto> GetContentThemeValues(IBaseContentPropertyService baseContentPropertyService, SetDetailValuesCommand command)
        {
            var returnDtos = new List<ContentPropertyValueDto>();

            if (command == null || command.PropertyDataSource == null || command.PropertyDataSource.Themes == null ||
                !command.PropertyDataSource.Themes.Any()) return returnDtos;

            var source = GetContentSource(command.ContentDataSources, FieldKey.CoFi_ContentTheme);
            // None-typed key lookup, matching GetThemeBaseContentDataSource.
            var types = command.PropertyDataSource.Themes.Select(c => new ContentXmlDto
            {
                ContentId = c.fk_UNDA_Base_ContentThemes_id,
                ContentName = GetContentName(baseContentPropertyService, source, c.fk_UNDA_Base_ContentThemes_id, PropertyContentType.None),
                IsLock = c.IsLock ?? false
            }).ToList();

            AddContentPropertyValue(returnDtos, types);

            return returnDtos;
        }

        /// <summary>
        /// Reads meeting-place links named from the CoFi_ContentMeetingPlace source.
        /// </summary>
        private static List<ContentPropertyValueDto> GetContentMeetingPlaceValues(IBaseContentPropertyService baseContentPropertyService, SetDetailValuesCommand command)
        {
            var returnDtos = new List<ContentPropertyValueDto>();

            if (command == null || command.PropertyDataSource == null || command.PropertyDataSource.MeetingPlaces == null ||
                !command.PropertyDataSource.MeetingPlaces.Any()) return returnDtos;

            var source = GetContentSource(command.ContentDataSources, FieldKey.CoFi_ContentMeetingPlace);
            // No lock flag is read here, so IsLock keeps its default in the result.
            var types = command.PropertyDataSource.MeetingPlaces.Select(c => new ContentXmlDto
            {
                ContentId = c.fk_UNDA_Base_ContentMeetingPlace_id, ContentName = GetContentName(baseContentPropertyService, source, c.fk_UNDA_Base_ContentMeetingPlace_id, PropertyContentType.None)
            }).ToList();

            AddContentPropertyValue(returnDtos, types);

            return returnDtos;
        }

        /// <summary>
        /// Reads tag links named from the CoFi_ContentTag source.
        /// </summary>
        private static List<ContentPropertyValueDto> GetContentTagValues(IBaseContentPropertyService baseContentPropertyService, SetDetailValuesCommand command)
        {
            var returnDtos = new List<ContentPropertyValueDto>();

            if (command == null || command.PropertyDataSource == null || command.PropertyDataSource.Tags == null ||
                !command.PropertyDataSource.Tags.Any()) return returnDtos;

            var source = GetContentSource(command.ContentDataSources, FieldKey.CoFi_ContentTag);
            // As with meeting places, IsLock is not read from the stored row.
            var types = command.PropertyDataSource.Tags.Select(c => new ContentXmlDto
            {
                ContentId = c.fk_UNDA_Base_ContentTags_id, ContentName = GetContentName(baseContentPropertyService, source, c.fk_UNDA_Base_ContentTags_id, PropertyContentType.None)
            }).ToList();

            AddContentPropertyValue(returnDtos, types);

            return returnDtos;
        }

        /// <summary>
        /// Reads project links named from the CoFi_ContentProject source, keeping each row's lock
        /// flag.
        /// </summary>
        private static List<ContentPropertyValueDto> GetContentProjectValues(IBaseContentPropertyService baseContentPropertyService, SetDetailValuesCommand command)
        {
            var returnDtos = new List<ContentPropertyValueDto>();

            if (command == null || command.PropertyDataSource == null || command.PropertyDataSource.Projects == null ||
                !command.PropertyDataSource.Projects.Any()) return returnDtos;

            var source = GetContentSource(command.ContentDataSources, FieldKey.CoFi_ContentProject);
            // None-typed key lookup, matching GetProjectBaseContentDataSource.
            var types = command.PropertyDataSource.Projects.Select(c => new ContentXmlDto
            {
                ContentId = c.fk_UNDA_Base_ContentProjects_id,
                ContentName = GetContentName(baseContentPropertyService, source, c.fk_UNDA_Base_ContentProjects_id, PropertyContentType.None),
                IsLock = c.IsLock ?? false
            }).ToList();

            AddContentPropertyValue(returnDtos, types);

            return returnDtos;
        }

        /// <summary>
        /// Reads dossier links named from the CoFi_ContentDossier source, keeping each row's lock
        /// flag.
        /// </summary>
        private static List<ContentPropertyValueDto> GetContentDossierValues(IBaseContentPropertyService baseContentPropertyService, SetDetailValuesCommand command)
        {
            var returnDtos = new List<ContentPropertyValueDto>();

            if (command == null || command.PropertyDataSource == null || command.PropertyDataSource.Dossiers == null ||
                !command.PropertyDataSource.Dossiers.Any()) return returnDtos;

            var source = GetContentSource(command.ContentDataSources, FieldKey.CoFi_ContentDossier);
            // None-typed key lookup, matching GetDossierBaseContentDataSource.
            var types = command.PropertyDataSource.Dossiers.Select(c => new ContentXmlDto
            {
                ContentId = c.fk_UNDA_Base_ContentDossiers_id,
                ContentName = GetContentName(baseContentPropertyService, source, c.fk_UNDA_Base_ContentDossiers_id, PropertyContentType.None),
                IsLock = c.IsLock ?? false
            }).ToList();

            AddContentPropertyValue(returnDtos, types);

            return returnDtos;
        }

        /// <summary>
        /// Reads author links: contacts first, then contact-login groups.
        /// </summary>
        private static List<ContentPropertyValueDto> GetContentAuthorValues(IBaseContentPropertyService baseContentPropertyService, SetDetailValuesCommand command)
        {
            var returnDtos = new List<ContentPropertyValueDto>();

            if (command == null || command.PropertyDataSource == null || command.PropertyDataSource.Authors == null ||
                !command.PropertyDataSource.Authors.Any()) return returnDtos;

            var contactSource = GetContactSource(command.ContactDataSources);
            var contactLoginGroupSource = GetContactLoginGroupSource(command.ContactDataSources);
            // Only rows with a positive contact id count as contact authors.
            var contacts = command.PropertyDataSource.Authors.Where(dto => dto.fk_CONT_Data_Contact_id > 0)
                .Select(c => new ContentXmlDto
                {
                    ContentId = ToIntValue(c.fk_CONT_Data_Contact_id),
                    ContentName = GetContentName(baseContentPropertyService, contactSource, c.fk_CONT_Data_Contact_id, PropertyContentType.Contact)
                }).ToList();

            var contactLoginGroups = command.PropertyDataSource.Authors.Where(dto => dto.fk_CONT_Base_ContactLogin_Group_id > 0)
                .Select(c => new ContentXmlDto
                {
                    ContentId = ToIntValue(c.fk_CONT_Base_ContactLogin_Group_id),
                    ContentName = GetContentName(baseContentPropertyService, contactLoginGroupSource, c.fk_CONT_Base_ContactLogin_Group_id,
                        PropertyContentType.ContactLoginGroup)
                }).ToList();

            AddContentPropertyValue(returnDtos, contacts, PropertyContentType.Contact);
            AddContentPropertyValue(returnDtos, contactLoginGroups, PropertyContentType.ContactLoginGroup);

            return returnDtos;
        }

        /// <summary>
        /// Reads publisher links: contacts first, then contact-login groups.
        /// </summary>
        private static List<ContentPropertyValueDto> GetContentPublisherValues(IBaseContentPropertyService baseContentPropertyService, SetDetailValuesCommand command)
        {
            var returnDtos = new List<ContentPropertyValueDto>();

            if (command == null || command.PropertyDataSource == null || command.PropertyDataSource.Publishers == null ||
                !command.PropertyDataSource.Publishers.Any()) return returnDtos;

            var contactSource = GetContactSource(command.ContactDataSources);
            var contactLoginGroupSource = GetContactLoginGroupSource(command.ContactDataSources);
            // Only rows with a positive contact id count as contact publishers.
            var contacts = command.PropertyDataSource.Publishers.Where(dto => dto.fk_CONT_Data_Contact_id > 0)
                .Select(c => new ContentXmlDto
                {
                    ContentId = ToIntValue(c.fk_CONT_Data_Contact_id),
                    ContentName = GetContentName(baseContentPropertyService, contactSource, c.fk_CONT_Data_Contact_id, PropertyContentType.Contact)
                }).ToList();

            var contactLoginGroups = command.PropertyDataSource.Publishers.Where(dto => dto.fk_CONT_Base_ContactLogin_Group_id > 0)
                .Select(c => new ContentXmlDto
                {
                    ContentId = ToIntValue(c.fk_CONT_Base_ContactLogin_Group_id),
                    ContentName = GetContentName(baseContentPropertyService, contactLoginGroupSource, c.fk_CONT_Base_ContactLogin_Group_id,
                        PropertyContentType.ContactLoginGroup)
                }).ToList();

            AddContentPropertyValue(returnDtos, contacts, PropertyContentType.Contact);
            AddContentPropertyValue(returnDtos, contactLoginGroups, PropertyContentType.ContactLoginGroup);

            return returnDtos;
        }

        /// <summary>
        /// Reads responsible-person links: contacts first, then contact-login groups.
        /// </summary>
        private static List<ContentPropertyValueDto> GetContentResponsibleValues(IBaseContentPropertyService baseContentPropertyService, SetDetailValuesCommand command)
        {
            var returnDtos = new List<ContentPropertyValueDto>();

            if (command == null || command.PropertyDataSource == null || command.PropertyDataSource.Responsibles == null ||
                !command.PropertyDataSource.Responsibles.Any()) return returnDtos;

            var contactSource = GetContactSource(command.ContactDataSources);
            var contactLoginGroupSource = GetContactLoginGroupSource(command.ContactDataSources);
            // Only rows with a positive contact id count as responsible contacts.
            var contacts = command.PropertyDataSource.Responsibles.Where(dto => dto.fk_CONT_Data_Contact_id > 0)
                .Select(c => new ContentXmlDto
                {
                    ContentId = ToIntValue(c.fk_CONT_Data_Contact_id),
                    ContentName = GetContentName(baseContentPropertyService, contactSource, c.fk_CONT_Data_Contact_id, PropertyContentType.Contact)
                }).ToList();

            var contactLoginGroups = command.PropertyDataSource.Responsibles.Where(dto => dto.fk_CONT_Base_ContactLogin_Group_id > 0)
                .Select(c => new ContentXmlDto
                {
                    ContentId = ToIntValue(c.fk_CONT_Base_ContactLogin_Group_id),
                    ContentName = GetContentName(baseContentPropertyService, contactLoginGroupSource, c.fk_CONT_Base_ContactLogin_Group_id,
                        PropertyContentType.ContactLoginGroup)
                }).ToList();

            AddContentPropertyValue(returnDtos, contacts, PropertyContentType.Contact);
            AddContentPropertyValue(returnDtos, contactLoginGroups, PropertyContentType.ContactLoginGroup);

            return returnDtos;
        }

        /// <summary>
        /// Reads access rows, optionally only those with a given role, and carries each row's role
        /// and lock flag into the result.
        /// </summary>
        private static List<ContentPropertyValueDto> GetObjAccessValues(IBaseContentPropertyService baseContentPropertyService, SetDetailValuesCommand command, LoginRole? contactLoginRole)
        {
            var returnDtos = new List<ContentPropertyValueDto>();

            if (command == null || command.PropertyDataSource == null || command.PropertyDataSource.Accesses == null ||
                !command.PropertyDataSource.Accesses.Any()) return returnDtos;

            var contactSource = GetContactSource(command.ContactDataSources);
            var contactLoginGroupSource = GetContactLoginGroupSource(command.ContactDataSources);
            // && binds tighter than ||, so with no role every contact row passes; with a role
            // whose value is 3 only rows whose stored role id is non-null and equals 3 pass. Rows
            // stored with role id 0 appear only without a filter or for a role whose value is 0.
            var contacts = command.PropertyDataSource.Accesses.Where(dto => dto.fk_CONT_Data_Contact_id > 0 && (contactLoginRole == null || dto.fk_UNDA_Base_ContactLoginRole_id != null && dto.fk_UNDA_Base_ContactLoginRole_id.Value == (int)contactLoginRole.Value))
                .Select(c => new ContentXmlDto
                {
                    ContentId = ToIntValue(c.fk_CONT_Data_Contact_id),
                    ContentName = GetContentName(baseContentPropertyService, contactSource, c.fk_CONT_Data_Contact_id, PropertyContentType.Contact),
                    Role = ToRole(c.fk_UNDA_Base_ContactLoginRole_id),
                    IsLock = c.IsLock ?? false
                }).ToList();

            // The same role rule applied to group rows.
            var contactLoginGroups = command.PropertyDataSource.Accesses.Where(dto => dto.fk_CONT_Base_ContactLogin_Group_id > 0 && (contactLoginRole == null || dto.fk_UNDA_Base_ContactLoginRole_id != null && dto.fk_UNDA_Base_ContactLoginRole_id.Value == (int)contactLoginRole.Value))
                .Select(c => new ContentXmlDto
                {
                    ContentId = ToIntValue(c.fk_CONT_Base_ContactLogin_Group_id),
                    ContentName = GetContentName(baseContentPropertyService, contactLoginGroupSource, c.fk_CONT_Base_ContactLogin_Group_id,
                        PropertyContentType.ContactLoginGroup),
                    Role = ToRole(c.fk_UNDA_Base_ContactLoginRole_id),
                    IsLock = c.IsLock ?? false
                }).ToList();

            // Contacts first, then groups.
            AddContentPropertyValue(returnDtos, contacts, PropertyContentType.Contact);
            AddContentPropertyValue(returnDtos, contactLoginGroups, PropertyContentType.ContactLoginGroup);

            return returnDtos;
        }

        /// <summary>
        /// Converts looked-up entries to ContentPropertyValueDto and appends them to contents. type
        /// is null for single-kind lists such as types or themes, so their values carry no
        /// PropertyContentType.
        /// </summary>
        private static void AddContentPropertyValue(List<ContentPropertyValueDto> contents, List<ContentXmlDto> dtos, PropertyContentType? type = null)
        {
            if (contents == null) contents = new List<ContentPropertyValueDto>();

            dtos.ForEach(content =>
            {
                // Returning from the lambda skips just this entry: blank names, which is what
                // unresolved ids produce, never reach the result.
                if (string.IsNullOrWhiteSpace(content.ContentName)) return;

                var dto = new ContentPropertyValueDto
                {
                    Id = content.ContentId, ContentValue = content.ContentName, PropertyContentType = type, ContactLoginRole = content.Role, IsLock = content.IsLock
                };

                contents.Add(dto);
            });
        }

        /// <summary>
        /// Null-safe: a missing ExtendDataSourceDto gives a null source, which GetContentName
        /// answers with an empty name.
        /// </summary>
        private static List<DataSourceDto> GetContactSource(ExtendDataSourceDto dto)
        {
            return dto?.Contacts;
        }

        /// <summary>
        /// Same null-safe access for contact logins.
        /// </summary>
        private static List<DataSourceDto> GetContactLoginSource(ExtendDataSourceDto dto)
        {
            return dto?.ContactLogins;
        }

        /// <summary>
        /// Same null-safe access for contact-login groups.
        /// </summary>
        private static List<DataSourceDto> GetContactLoginGroupSource(ExtendDataSourceDto dto)
        {
            return dto?.ContactLoginGroups;
        }

        /// <summary>
        /// First source whose PropertyFieldKey matches key; null when there is no list or no match.
        /// </summary>
        private static List<DataSourceDto> GetContentSource(List<ContentPropertySourceDto> dto, FieldKey key)
        {
            if (dto == null) return null;

            var source = dto.FirstOrDefault(s => s.PropertyFieldKey == key);

            return source?.BaseContentDataSources;
        }

        /// <summary>
        /// Resolves a label by recomputing the combined key for id and type and finding the entry
        /// whose Value equals it. Origin 7 matches only an entry built from CombindContentIds(7,
        /// Origin); the same id combined with None is a different key. Empty string for a null or
        /// empty source, a null id or no match.
        /// </summary>
        private static string GetContentName(IBaseContentPropertyService baseContentPropertyService, List<DataSourceDto> dto, int? id, PropertyContentType type)
        {
            if (dto == null || !dto.Any() || id == null) return string.Empty;

            var source = dto.FirstOrDefault(c => c.Value.Equals(baseContentPropertyService.CombindContentIds(id.Value, type)));

            return source?.Label ?? string.Empty;
        }

        /// <summary>
        /// Null becomes defaultValue, 0 unless given.
        /// </summary>
        private static int ToIntValue(int? val, int defaultValue = 0)
        {
            return val ?? defaultValue;
        }

        /// <summary>
        /// Null becomes defaultValue, false unless given.
        /// </summary>
        private static bool ToBoolValue(bool? val, bool defaultValue = false)
        {
            return val ?? defaultValue;
        }

        /// <summary>
        /// Casts any integer to LoginRole, including values with no named member; null stays null.
        /// </summary>
        private static LoginRole? ToRole(int? roleId)
        {
            return roleId == null ? (LoginRole?) null : (LoginRole) roleId.Value;
        }
        #endregion
    }
}
