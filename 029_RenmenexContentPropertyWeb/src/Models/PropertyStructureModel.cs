using System.Collections.Generic;
using Renmenex.ContentProperty.Domain.Base;
using Renmenex.ContentProperty.Domain.Dto;

namespace Renmenex.ContentProperty.Web.Models
{
    /// <summary>
    /// Model of the partial view Partial/Structures: the structures of a property basic with
    /// the page's values and the lists to choose from.
    /// </summary>
    public class PropertyStructureModel
    {
        public ContentObjValueDto ContentObjValue { get; set; }
        public List<ContentSettingsDto> ContentSettings { get; set; }
        public List<PropertyStructure> Structures { get; set; }
        public List<ContentPropertySourceDto> PropertySources { get; set; }
        public ExtendDataSourceDto ExtendDataSources { get; set; }
    }
}
