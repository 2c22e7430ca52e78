/*
 * A string key paired with a string value.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class KeyValueDto
    {
        public string Key { get; set; }

        public string Value { get; set; }
    }
}
