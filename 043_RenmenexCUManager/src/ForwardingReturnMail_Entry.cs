/*
 * Holds one set of mail forwarding settings as plain properties, each reading and writing its own
 * backing field, with no logic or data access of its own.
 */
namespace Renmenex.CUManager
{
    public class ForwardingReturnMail_Entry
    {
        /// <summary>
        /// The empty constructor leaves every field at its default: 0 for ints, false for bools and
        /// null for strings.
        /// </summary>
        public ForwardingReturnMail_Entry()
        {
            
        }

        private int mForwardID;
        private int mDBID;
        /// <summary>
        /// The language is kept twice, as a number and, separately, as a name in
        /// mForwardingMailLanguageName. Nothing here keeps the two in step, so whoever fills the
        /// entry must set both.
        /// </summary>
        private int mForwardingMailLanguage;
        private bool mForwardingMailImmediately;
        private bool mForwardingAsAttachment;
        private bool mForwardMails;
        /// <summary>
        /// A single string, so any list of folders has to be encoded in it by the caller; no format
        /// is enforced here.
        /// </summary>
        private string mForwardFolders;
        private string mSenderDomain;
        private string mForwardingMail;
        private string mForwardingMailLanguageName;
        private string mMailService;

        public int ForwardID { get { return mForwardID; } set { mForwardID = value; } }
        public int DBID { get { return mDBID; } set { mDBID = value; } }
        public string MailService { get { return mMailService; } set { mMailService = value; } }
        public int ForwardingMailLanguage { get { return mForwardingMailLanguage; } set { mForwardingMailLanguage = value; } }

        public bool ForwardingMailImmediately { get { return mForwardingMailImmediately; } set { mForwardingMailImmediately = value; } }

        public bool ForwardingAsAttachment { get { return mForwardingAsAttachment; } set { mForwardingAsAttachment = value; } }

        public bool ForwardMails { get { return mForwardMails; } set { mForwardMails = value; } }

        public string ForwardFolders { get { return mForwardFolders; } set { mForwardFolders = value; } }
        public string SenderDomain { get { return mSenderDomain; } set { mSenderDomain = value; } }

        public string ForwardingMail { get { return mForwardingMail; } set { mForwardingMail = value; } }

        public string ForwardingMailLanguageName { get { return mForwardingMailLanguageName; } set { mForwardingMailLanguageName = value; } }
    }
}
