/*
 * Chooses the import manager from BasicDefinition.GetFileType(). The values "xml", "txt", "csv"
 * and "xls", compared case-sensitively, each give a new ImportXML. Any other value returns null.
 */
namespace Renmenex.ContentUpdate
{
	/// <summary>
	/// Liefert den konkreten Import Manager.
	/// </summary>
    public static class ImportFactory
    {
        public static ImportManager GetImportManager()
        {
            ImportManager currentImportManager = null;

            if ("xml" == BasicDefinition.GetFileType())
                currentImportManager = new ImportXML();
            
            if ("txt" == BasicDefinition.GetFileType())
                currentImportManager = new ImportXML();

            if ("csv" == BasicDefinition.GetFileType())
                currentImportManager = new ImportXML();

            if ("xls" == BasicDefinition.GetFileType())
                currentImportManager = new ImportXML();

            return currentImportManager;
        }
    }
}
