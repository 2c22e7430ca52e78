/*
 * Holds one field of a data row: the target table column, the value and the data type. All three
 * are plain strings, stored and returned as given, with no checks or conversion.
 */
using System;

namespace Renmenex.ContentUpdate
{
    /// <summary>
	/// <summary>
    /// Ist die Repräsentation einzelner Felder einer Datenzeile.
    /// </summary>
	/// </summary>
    public class DataElement
    {
        #region private Members

        private String mTableColumn;
        private String mValue;
        private String mDataType;

        #endregion

        #region Public Members

        public String TableColumn{ 
            set { mTableColumn = value; } 
            get { return mTableColumn; }
        }

        public String Value { 
            set { mValue = value; }
            get { return mValue; }
        }

        public String DataType
        {
            set { mDataType = value; }
            get { return mDataType; }
        }

        #endregion
    }
}
