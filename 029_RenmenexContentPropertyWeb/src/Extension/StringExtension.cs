using Renmenex.ContentUpdate;

namespace Renmenex.Utility.Extension
{
    /// <summary>
    /// Extension form of the core's string helpers.
    /// </summary>
    public static class StringExtension
    {
        public static string ReplaceMultiCharactersToOne(this string value, char character)
        {
            return UtilCommon.ReplaceMultiCharactersToOne(value, character);
        }
    }
}
