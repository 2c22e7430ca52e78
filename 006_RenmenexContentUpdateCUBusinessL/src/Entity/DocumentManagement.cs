namespace Renmenex.ContentUpdate.CUBusinessLogic.Entity
{
    /// <summary>
    /// Document management entities.
    /// </summary>
    public class DocumentManagement
    {
        /// <summary>
        /// The document management actions a right grants. Action compares these ids with
        /// Action.ActionEnum, so each id is the value of the ActionEnum member it stands for.
        /// </summary>
        public enum DocumentManagementActions
        {
            /// <summary>Download for viewing (ActionEnum.DowloadingForViewing).</summary>
            Download = 1,
            /// <summary>Download for editing: check out to make a new version (ActionEnum.DownloadForEditing).</summary>
            Versionise = 2,
            /// <summary>Replace the document with a new version (ActionEnum.ReplaceWithNewDocument).</summary>
            VersionUpload = 3,
            /// <summary>Edit the document information (ActionEnum.EditDocumentInformation).</summary>
            Rename = 4,
            /// <summary>Delete or unlink the document (ActionEnum.DeleteDocument).</summary>
            Delete = 5,
            /// <summary>Upload a single new document (ActionEnum.UploadSingleDocument).</summary>
            NewUpload = 6,
            /// <summary>Upload several documents (ActionEnum.UploadMultipleDocuments).</summary>
            Upload = 7
        }
    }
}
