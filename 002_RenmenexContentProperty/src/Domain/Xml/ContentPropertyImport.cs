/*
 * Bundles the data of one import: a list of save-properties commands and seven BaseContentList
 * collections. Each collection pairs a content type with its matching language type, covering
 * origins, types, themes, tags, projects, dossiers and meeting places.
 */
using Renmenex.ContentProperty.Domain.Base;
using Renmenex.ContentProperty.Domain.Dto;
using System.Collections.Generic;

namespace Renmenex.ContentProperty.Domain.Xml
{
    public class ContentPropertyImport
    {
        /// <summary>
        /// Every collection starts out empty rather than null, so callers can add items straight
        /// after construction. The public setters can still replace any of them.
        /// </summary>
        public ContentPropertyImport()
        {
            SavePropertiesCommandList = new List<SaveObjContentPropertiesCommand>();
            BaseOriginList = new BaseContentList<BaseContentOrigin, BaseContentOriginLang>();
            BaseTypeList = new BaseContentList<BaseContentType, BaseContentTypeLang>();
            BaseThemeList = new BaseContentList<BaseContentThemes, BaseContentThemesLang>();
            BaseTagList = new BaseContentList<BaseContentTags, BaseContentTagsLang>();
            BaseProjectList = new BaseContentList<BaseContentProjects, BaseContentProjectsLang>();
            BaseDossierList = new BaseContentList<BaseContentDossiers, BaseContentDossiersLang>();
            BaseMeetingPlaceList = new BaseContentList<BaseContentMeetingPlace, BaseContentMeetingPlaceLang>();
        }

        public List<SaveObjContentPropertiesCommand> SavePropertiesCommandList { get; set; }
        public BaseContentList<BaseContentOrigin, BaseContentOriginLang> BaseOriginList { get; set; }
        public BaseContentList<BaseContentType, BaseContentTypeLang> BaseTypeList { get; set; }
        public BaseContentList<BaseContentThemes, BaseContentThemesLang> BaseThemeList { get; set; }
        public BaseContentList<BaseContentTags, BaseContentTagsLang> BaseTagList { get; set; }
        public BaseContentList<BaseContentProjects, BaseContentProjectsLang> BaseProjectList { get; set; }
        public BaseContentList<BaseContentDossiers, BaseContentDossiersLang> BaseDossierList { get; set; }
        public BaseContentList<BaseContentMeetingPlace, BaseContentMeetingPlaceLang> BaseMeetingPlaceList { get; set; }
    }
}
