using System.Configuration; //Needed for web.config configtools

namespace Renmenex.ContentUpdate
{
	/// <summary>
	/// This subobject is for saving all parameters (Import Path, Table column, Target column, Target
    /// column type and a default field) about mapping target db columns.
	/// </summary>
	public class TableDescription
	{
        /// <summary>
        /// One mapping row from the settings list. An empty ImportField means the value comes from
        /// DefaultValue.
        /// </summary>
        private string mImportField;
        /// <summary>
        /// Contains the 'xpath' to the data which has to be imported.
        /// </summary>
        public string ImportField
        {
            get { return mImportField; }
            set { mImportField = value; }
        }

        private string mDatabaseField;
        /// <summary>
        /// Contains the db column where data should be imported.
        /// </summary>
        public string DatabaseField
        {
            get { return mDatabaseField; }
            set { mDatabaseField = value; }
        }

        private string mDataType;
        public string DataType
        {
            get { return mDataType; }
            set { mDataType = value; }
        }

        /// <summary>
        /// Key passed to DefaultValue.GetValueFromKey, not a literal value.
        /// </summary>
        private string mDefaultValue;
        public string DefaultValue
        {
            get { return mDefaultValue; }
            set { mDefaultValue = value; }
        }
        
        /// <summary>
        /// Flagged columns form the Where clause that matches existing rows; at least one is needed
        /// for the import to work.
        /// </summary>
        private bool mIdentification;
        /// <summary>
        /// Contains the Information if this field should be used to identify a record.
        /// </summary>
        public bool Identification
        {
            get { return mIdentification; }
            set { mIdentification = value; }
        }

        private bool mPrimaryKey;
        /// <summary>
        /// Only consulted for unmapped columns, which are then left out of the record.
        /// </summary>
        public bool PrimaryKey
        {
            get { return mPrimaryKey; }
            set { mPrimaryKey = value; }
        }
	}
}
