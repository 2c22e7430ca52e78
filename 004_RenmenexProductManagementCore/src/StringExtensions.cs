namespace Renmenex.ProductManagement.Core
{
    /// <summary>
    /// The catalogue's texts as the data pools read them: value.EditorReplaceUmlaut() hands on to the CU's
    /// Utility.EditorReplaceUmlaut.
    /// </summary>
    public static class StringExtensions
    {
        public static string EditorReplaceUmlaut(this string value)
        {
            return Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(value);
        }
    }
}
