/*
 * Holds the metadata of one uploaded file as filled by Support_Files. PhysicalName is computed
 * there from Filename and FileIndex rather than read from the database, and FileID stays 0 when
 * the entry comes from LoadLast.
 */
using System;

namespace Renmenex.CUManager
{
    public class Support_File
    {
        public Support_File()
        {

        }

        private int mFileID;
        private int mSupportID;
        /// <summary>
        /// 0 for the first copy of a name; a higher index makes Support_Files add " (n)" to
        /// PhysicalName.
        /// </summary>
        private int mFileIndex;
        private string mFilename;
        private string mPhysicalName;
        private string mFullName;
        private DateTime mDateUploaded;

        public int FileID { get { return mFileID; } set { mFileID = value; } }
        public int SupportID { get { return mSupportID; } set { mSupportID = value; } }
        public int FileIndex { get { return mFileIndex; } set { mFileIndex = value; } }
        public string Filename { get { return mFilename; } set { mFilename = value; } }
        public string PhysicalName { get { return mPhysicalName; } set { mPhysicalName = value; } }
        public string FullName { get { return mFullName; } set { mFullName = value; } }
        public DateTime DateUploaded { get { return mDateUploaded; } set { mDateUploaded = value; } }

    }
}
