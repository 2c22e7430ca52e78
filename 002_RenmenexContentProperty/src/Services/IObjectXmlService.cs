namespace Renmenex.ContentProperty.Services
{
    /// <summary>
    /// Both methods return the generated XML as a string.
    /// </summary>
    public interface IObjectXmlService
    {
        /// <summary>
        /// Gets the xml object preview.
        /// </summary>
        /// <param name="id">The object id</param>
        /// <param name="includeRoot">if set to <c>true</c> include root.</param>
        /// <returns></returns>
        string GenerateXml(int id, bool includeRoot, bool withPages = false);

        /// <summary>
        /// Export xml page library.
        /// </summary>
        /// <param name="id">The page object id</param>
        /// <returns></returns>
        string GenerateXmlPageLib(int id);
    }
}
