/*
 * Saves a content object's fields for a client, web object, page, class and parent page. The
 * object, file and image ids are nullable, so they can be left unset, and the values arrive as a
 * list of FieldDto.
 */
using System.Collections.Generic;
using Renmenex.ContentProperty.Domain.Code;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class SaveObjContentPropertiesCommand
    {
        public int  ClientId { get; set; }

        public int  ObjWebId { get; set; }

        /// <summary>
        /// Nullable, like FilesId and ImagesId, so a request can leave the object id unset.
        /// </summary>
        public int? ObjId { get; set; }

        public int? FilesId { get; set; }

        public int? ImagesId { get; set; }

        public int  ContactId { get; set; }

        public int LanguageId { get; set; }

        public bool IsSelectionDefinition { get; set; }

        public int ObjPageId { get; set; }

        public List<FieldDto> Fields { get; set; }

        public int ClassId { get; set; }

        public int ParentPageId { get; set; }
    }
}
