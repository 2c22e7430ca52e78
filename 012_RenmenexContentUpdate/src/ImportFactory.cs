namespace Renmenex.ContentUpdate
{
	/// <summary>
	/// Liefert den konkreten Import Manager.
	/// </summary>
    public static class ImportFactory
    {
        public static ImportManager GetImportManager()
        {
            ImportManager curretnImportManager = null;

            // Every known file type currently returns ImportXML. Any other type returns null.
            if ("xml" == BasicDefinition.GetFileType())
                curretnImportManager = new ImportXML();
            
            if ("txt" == BasicDefinition.GetFileType())
                curretnImportManager = new ImportXML();

            if ("csv" == BasicDefinition.GetFileType())
                curretnImportManager = new ImportXML();

            if ("xls" == BasicDefinition.GetFileType())
                curretnImportManager = new ImportXML();

            return curretnImportManager;
        }
    }
}
