/*
 * Carries the ids of the edited object, its parent, class, language and contact, plus the page's
 * yes/no settings, to the editor view. PropertyBasic is the record being edited.
 */
using Renmenex.ContentProperty.Domain.Base;

namespace Renmenex.ContentProperty.Web.Models
{
    /// <summary>
    /// View model of the property editor page (Home/Index).
    /// </summary>
    public class PropertyBasicModel
    {
        public int ObjId { get; set; }
        public int ObjParentId { get; set; }
        /// <summary>
        /// Unlike ObjParentId, this may be null.
        /// </summary>
        public int? ParentPageId { get; set; }
        public int ObjClassId { get; set; }
        public int LanguageId { get; set; }
        public int ContactId { get; set; }
        public bool IsSelectionDefinition { get; set; }
        public bool IsIntranetEnvironment { get; set; }
        public bool IsAllowCalendarImport { get; set; }
        public bool IsAllowShowDeleteCheckbox { get; set; }
        public string UrlPath { get; set; }
        public PropertyBasic PropertyBasic { get; set; }
    }
}
