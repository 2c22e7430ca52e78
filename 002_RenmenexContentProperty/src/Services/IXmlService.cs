using Renmenex.ContentProperty.Domain.Xml;
using Renmenex.ContentProperty.Services.Dto;
using System.Collections.Generic;

namespace Renmenex.ContentProperty.Services
{
    /// <summary>
    /// Lists the kinds of object data: object, property, relation and language.
    /// </summary>
    public enum ObjDataType
    {
        Object,
        Property,
        Relation,
        Language
    };

    /// <summary>
    /// The isSelectionDefinition flag chooses between the selection definition and the ordinary
    /// property definition, so reads and writes must pass the same value.
    /// </summary>
    public interface IXmlService
    {

        /// <summary>
        /// Creates the Property xml file.
        /// </summary>
        /// <param name="objId">The object identifier.</param>
        /// <param name="isSelectionDefinition">if set to <c>true</c> [is selection definition].</param>
        /// <returns>true, if success. else, false.</returns>
        bool CreatePropertyXmlFile(int objId, bool isSelectionDefinition);

        /// <summary>
        /// Loads the content property for selection from XML.
        /// </summary>
        /// <param name="objId">The object identifier.</param>
        /// <returns></returns>
        ObjFullPropertyDto LoadPropertyFromXml(int objId, bool isSelectionDefinition, int parentPageId = 0, string filename = "");

        /// <summary>
        /// Loads the content property for selection from database.
        /// </summary>
        /// <param name="objId">The object identifier.</param>
        /// <returns></returns>
        ObjFullPropertyDto LoadPropertyFromDatabase(int objId, bool isSelectionDefinition);

        /// <summary>
        /// Loads the content property for selection.
        /// </summary>
        /// <param name="objId">The object identifier.</param>
        /// <returns></returns>
        ObjFullPropertyDto LoadProperty(int objId, bool isSelectionDefinition, int parentPageId = 0);

        /// <summary>
        /// Saves the property to XML.
        /// </summary>
        /// <param name="fullProperty">The full property.</param>
        /// <returns></returns>
        bool SavePropertyToXml(ObjFullPropertyDto fullProperty, bool isSelectionDefinition, int parentPageId = 0);

        /// <summary>
        /// Takes no arguments, so the source of the XML is fixed by the implementation.
        /// </summary>
        List<ContentPropertyImport> LoadXmlToContentProperty();

        #region xml file

        /// <summary>
        /// Checks whether the property XML file exists.
        /// </summary>
        /// <param name="name">The name of file.</param>
        /// <param name="extendPath">The extend path.</param>
        /// <returns>true, if success. else, false.</returns>
        bool ExistPropertyXmlFile(string name, string extendPath = null);

        /// <summary>
        /// Gets the name of the XML property file.
        /// </summary>
        /// <param name="objId">The object identifier.</param>
        /// <param name="parentPageId">The parent page identifier.</param>
        /// <returns></returns>
        string GetXmlPropertyFileName(int objId, int parentPageId);

        /// <summary>
        /// The name and optional extendPath passed here must match those given to FromXml to read
        /// the same file back.
        /// </summary>
        void ToXml<T>(T dto, string name, string extendPath = null);
        T FromXml<T>(string name, string extendPath = null);
        /// <summary>
        /// Extracts every entry of the archive at filepath into dest.
        /// </summary>
        void ExtractAll(string filepath, string dest);

        #endregion
    }
}
