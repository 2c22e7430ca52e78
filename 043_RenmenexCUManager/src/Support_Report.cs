/*
 * Holds one support report as plain properties with no logic of its own; each property reads and
 * writes its own backing field.
 */
namespace Renmenex.CUManager
{
    public class Support_Report
    {
        /// <summary>
        /// The empty constructor leaves every int at 0, the bool at false, and every string and
        /// Stamp at null.
        /// </summary>
        public Support_Report()
        { }


        private int mReportID;
        private int mMainProjectID;
        private int mSubProjectID;
        private int mServiceTypeID;
        private int mSupportID;
        /// <summary>
        /// State, responsibility and service type are stored as numeric IDs, while
        /// ResponsibilityName and ServiceName hold display text separately; nothing here links an
        /// ID to its name.
        /// </summary>
        private int mReportStateTypeID;
        private int mResponsibilityTypeID;
        private int mReportedTime;


        /// <summary>
        /// Dates and times are kept as strings rather than DateTime values, so nothing here checks
        /// their format. DB.IsDate, DB.IsTime and DB.ToDateTime accept such strings when they need
        /// checking or converting.
        /// </summary>
        private string mStartDate;
        private string mEndDate;
        private string mReportText;
       
        private string mResponsibilityName;
        private string mServiceName;
        private string mDateCreated;
        private string mStartTime;
        private string mEndTime;

        private bool mClearable;

        /// <summary>
        /// The getter returns the same array reference that was stored, so changing the returned
        /// array changes the report's value as well.
        /// </summary>
        private byte[] mStamp;



        public int ReportID { get { return mReportID; } set { mReportID = value; } }
        public int MainProjectID { get { return mMainProjectID; } set { mMainProjectID = value; } }
        public int SubProjectID { get { return mSubProjectID; } set { mSubProjectID = value; } }
        public int ServiceTypeID { get { return mServiceTypeID; } set { mServiceTypeID = value; } }
        public int SupportID { get { return mSupportID; } set { mSupportID = value; } }
        public int ReportStateTypeID { get { return mReportStateTypeID; } set { mReportStateTypeID = value; } }
        public int ResponsibilityTypeID { get { return mResponsibilityTypeID; } set { mResponsibilityTypeID = value; } }
        public int ReportedTime { get { return mReportedTime; } set { mReportedTime = value; } }
        

        public string StartDate { get { return mStartDate; } set { mStartDate = value; } }
        public string EndDate { get { return mEndDate; } set { mEndDate = value; } }
        public string DateCreated { get { return mDateCreated; } set { mDateCreated = value; } }
        public string StartTime { get { return mStartTime; } set { mStartTime = value; } }
        public string EndTime { get { return mEndTime; } set { mEndTime = value; } }
        public string ReportText { get { return mReportText; } set { mReportText = value; } }
        public string ResponsibilityName { get { return mResponsibilityName; } set { mResponsibilityName = value; } }
        public string ServiceName { get { return mServiceName; } set { mServiceName = value; } }

        public bool Clearable { get { return mClearable; } set { mClearable = value; } }

        public byte[] Stamp { get { return mStamp; } set { mStamp = value; } }
    }
}
