/*
 * Groups two key-value lists, page types and meeting places. The constructor starts both as empty
 * lists, so a new instance never exposes null lists.
 */
using System.Collections.Generic;
using Renmenex.ContentProperty.Domain.Dto;

namespace Renmenex.ContentProperty.Web.Dto
{
    public class ImportContentLibraryDto
    {
        public ImportContentLibraryDto()
        {
            PageTypes = new List<KeyValueDto>();
            MeetingPlaces = new List<KeyValueDto>();
        }

        public List<KeyValueDto> PageTypes { get; set; }

        public List<KeyValueDto> MeetingPlaces { get; set; }
    }
}
