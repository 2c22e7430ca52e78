namespace Renmenex.ContentUpdate.CUBusinessLogic
{
    using Renmenex.ContentUpdate.CUBusinessLogic.Entity;
    using System.Collections.Generic;

    /// <summary>
    /// A right that may be assigned to users.
    /// </summary>
    public class Right
    {
        #region Nested Types

        /// <summary>
        /// Enumeration of rights that may be assigned to users.
        /// </summary>
        public enum RightEnum
        {
            /// <summary>
            /// Right to download.
            /// </summary>
            Download = 1,

            /// <summary>
            /// Right to upload.
            /// </summary>
            Upload = 2,

            /// <summary>
            /// Right to modify.
            /// </summary>
            Modify = 3,

            /// <summary>
            /// Right to delete.
            /// </summary>
            Delete = 4
        }

        #endregion


        #region Fields

        /// <summary>
        /// The right id.
        /// </summary>
        private int rightId;

        /// <summary>
        /// The rights.
        /// </summary>
        private string rightsText;

        #endregion
        #region Properties
        /// <summary>
        /// Gets or sets RightsId.
        /// </summary>
        public int rights_id
        {
            // The raw id is stored unchecked, so values outside RightEnum are kept as they are.
            get { return this.rightId; }
            set { this.rightId = value; }
        }

        /// <summary>
        /// Gets or sets Rights.
        /// </summary>
        public string rights
        {
            get { return this.rightsText; }
            set { this.rightsText = value; }
        }

        #endregion

        #region Methods
        /// <summary>
        /// To retrieve list of document management action ids depending on the right
        /// </summary>
        /// <returns>list of doc management action ids</returns>
        public List<int> GetDocumentManagementActionIds()
        {
            List<int> docManagementActionIds = new List<int>();
            // Any id outside 1 to 4, including the default 0, matches no case and yields an empty
            // list, so an unset right grants no actions.
            switch (this.rightId)
            {
                case (int)RightEnum.Download:
                    docManagementActionIds.Add((int)DocumentManagement.DocumentManagementActions.Download);
                    break;
                // One upload right covers three actions: new upload, version upload and plain
                // upload. Leaving one out would block that kind of upload for holders of this
                // right.
                case (int)RightEnum.Upload:
                    docManagementActionIds.Add((int)DocumentManagement.DocumentManagementActions.NewUpload);
                    docManagementActionIds.Add((int)DocumentManagement.DocumentManagementActions.VersionUpload);
                    docManagementActionIds.Add((int)DocumentManagement.DocumentManagementActions.Upload);
                    break;
                case (int)RightEnum.Delete:
                    docManagementActionIds.Add((int)DocumentManagement.DocumentManagementActions.Delete);
                    break;
                // Modify covers renaming and versioning only. Upload and delete actions come from
                // their own rights.
                case (int)RightEnum.Modify:
                    docManagementActionIds.Add((int)DocumentManagement.DocumentManagementActions.Rename);
                    docManagementActionIds.Add((int)DocumentManagement.DocumentManagementActions.Versionise);
                    break;                
            }
            return docManagementActionIds;
        }
        #endregion
    }
}
