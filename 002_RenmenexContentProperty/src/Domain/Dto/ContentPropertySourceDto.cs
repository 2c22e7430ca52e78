/*
 * Links one property field key to its list of data sources, which stays null until assigned.
 */
using Renmenex.ContentProperty.Domain.Code;
using System.Collections.Generic;


namespace Renmenex.ContentProperty.Domain.Dto
{
    public class ContentPropertySourceDto
    {
        public FieldKey PropertyFieldKey { get; set; }
        public List<DataSourceDto> BaseContentDataSources { get; set; }
    }
}
