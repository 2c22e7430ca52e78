/*
 * Sets detail values of a content object, its files and images for a client, contact, web object
 * and language. The caller supplies the property data, the contact option lists and the content
 * sources together, in one command.
 */
using System.Collections.Generic;
using Renmenex.ContentProperty.Services.Dto;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class SetDetailValuesCommand
    {
        public SetDetailValuesCommand()
        {
            // Defaults to false, so the values count as a selection definition only on request.
            IsSelectionDefinition = false;
        }

        public int ClientId { get; set; }

        public int ContactId { get; set; }

        public int ObjId { get; set; }

        public int FilesId { get; set; }

        public int ImagesId { get; set; }

        public int ObjWebId { get; set; }

        public int LanguageId { get; set; }

        public bool IsSelectionDefinition { get; set; }

        public ObjFullPropertyDto PropertyDataSource { get; set; }

        public ExtendDataSourceDto ContactDataSources { get; set; }

        public List<ContentPropertySourceDto> ContentDataSources { get; set; }
    }
}
