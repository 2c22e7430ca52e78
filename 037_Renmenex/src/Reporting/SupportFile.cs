/*
 * Holds one row of dbo.SUPPORT_FILES for a support entry, as filled by SupportFiles; it has no
 * loading code of its own.
 */
using System;
using System.Data.SqlClient;
using Renmenex.Reporting;

namespace Reporting
{
    public class SupportFile
    {
        #region Private Members

        private int mFileID;
        private int mSupportID;
        /// <summary>
        /// A FileIndex of 0 makes PhysicalName equal Filename. Any other value is added in
        /// parentheses before the extension, as SupportFiles sets it.
        /// </summary>
        private int mFileIndex;

        private string mFilename;
        private string mPhysicalName;
        /// <summary>
        /// FullName and DateUploaded are copied straight from the fullname and dateuploaded
        /// columns.
        /// </summary>
        private string mFullName;
        private DateTime mDateUploaded;
        
        #endregion

        #region Public Members

        public int FileID
        { get { return mFileID; } set { mFileID = value; } }

        public int SupportID
        { get { return mSupportID; } set { mSupportID = value; } }

        public int FileIndex
        { get { return mFileIndex; } set { mFileIndex = value; } }

        public string Filename
        { get { return mFilename; } set { mFilename = value; } }

        public string PhysicalName
        { get { return mPhysicalName; } set { mPhysicalName = value; } }

        public string FullName
        { get { return mFullName; } set { mFullName = value; } }

        public DateTime DateUploaded
        { get { return mDateUploaded; } set { mDateUploaded = value; } }

        #endregion
    }
}
