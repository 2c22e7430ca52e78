/*
 * A label and value pair used as one option of a data source.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class DataSourceDto
    {
        public string Label { get; set; }
        public string Value { get; set; }
    }
}
