using System;
using System.Data.SqlClient;

namespace Renmenex.Reporting
{
    /// <summary>
    /// Plain data holder for one uploaded support file in the Renmenex.Reporting namespace; it has
    /// the same members as Reporting.SupportFile but is a separate type.
    /// </summary>
    public class SupportFile
    {
        #region Private Members

        private int mFileID;
        private int mSupportID;
        private int mFileIndex;

        private string mFilename;
        /// <summary>
        /// Display or disk name set by the loader; a file index above zero adds a numbered suffix.
        /// </summary>
        private string mPhysicalName;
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
