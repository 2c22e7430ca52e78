/*
 * Holds one setting as a key and its string value.
 */
namespace Renmenex.ContentProperty.Domain.Setting
{
    public class SettingDto
    {
        public string SettingKey { get; set; }
        public string SettingValue { get; set; }
    }
}
