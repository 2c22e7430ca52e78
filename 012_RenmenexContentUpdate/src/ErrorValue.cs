namespace Renmenex.ContentUpdate
{
    /// <summary>
    /// This class is a container for a single error value which contains an identification number and an exception.
    /// </summary>
    public class ErrorValue
    {
        private int mID;
        public int ID
        {
            get { return mID; }
            set { mID = value; }
        }

        private string mExceptionMessage;
        public string ExceptionMessage
        {
            get { return mExceptionMessage; }
            set { mExceptionMessage = value; }
        }
        
        private string mExceptionComplete;
        public string ExceptionComplete
        {
            get { return mExceptionComplete; }
            set { mExceptionComplete = value; }
        }
    }
}
