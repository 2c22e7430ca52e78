/*
 * Asks for a content object's values by client, object, parent object and language, optionally
 * with property data already loaded.
 */
using Renmenex.ContentProperty.Services.Dto;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class GetContentObjValueCommand
    {
        public GetContentObjValueCommand()
        {
            // Makes it explicit that a selection definition is only requested when the caller opts
            // in.
            IsSelectionDefinition = false;
        }

        public int ClientId { get; set; }

        public int ObjId { get; set; }

        public int ObjParentId { get; set; }

        public int LanguageId { get; set; }

        public bool IsSelectionDefinition { get; set; }

        /// <summary>
        /// Property data supplied by the caller along with the query.
        /// </summary>
        public ObjFullPropertyDto PropertyDataSource { get; set; }
    }
}
