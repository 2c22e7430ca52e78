/*
 * Holds, as static state, the sender, display alias, recipients, subject, body template and on/off
 * flag for each of three mail kinds: import error, confirmation and general error. Settings.Load
 * fills every property from the loaded page, and EMail reads them when it composes a message. They
 * must therefore be loaded before any SendMessage call.
 */
using System.Configuration; //Needed for web.config configtools

namespace Renmenex.ContentUpdate
{
    /// <summary>
    /// This is a structure for all email definitions we need in case of import success, import failure and
    /// for success and failure emails for the file downloading process.
    /// All parameters are saved/loaded by using ncd-files (xml-files for the data-part with special meaning to Renmenex ContentUpdate).
    /// </summary>
    public static class MailDefinition
    {
        /// <summary>
        /// Settings.Load sets this through ParseBool, so only the stored text "1" turns it on.
        /// EMail.GetDoSend checks it before anything else is built.
        /// </summary>
        private static bool mErrorMailSenden;
        /// <summary>
        /// If set to false, error mail will NOT be sent.
        /// </summary>
        public static bool ErrorMailSenden
        {
            get { return mErrorMailSenden; }
            set { mErrorMailSenden = value; }
        }

        /// <summary>
        /// Used as the display name next to the sender address in the From field.
        /// </summary>
        private static string mErrorMailFromAlias;
        public static string ErrorMailFromAlias
        {
            get { return mErrorMailFromAlias; }
            set { mErrorMailFromAlias = value; }
        }

        /// <summary>
        /// This must be a valid address whenever the flag is on, since EMail builds a MailAddress
        /// from it.
        /// </summary>
        private static string mErrorMailFrom;
        public static string ErrorMailFrom
        {
            get { return mErrorMailFrom; }
            set { mErrorMailFrom = value; }
        }

        /// <summary>
        /// A semicolon-separated list; EMail splits it, trims each entry and drops blank ones.
        /// </summary>
        private static string mErrorMailRecipient;
        public static string ErrorMailRecipient
        {
            get { return mErrorMailRecipient; }
            set { mErrorMailRecipient = value; }
        }

        private static string mErrorMailSubject;
        public static string ErrorMailSubject
        {
            get { return mErrorMailSubject; }
            set { mErrorMailSubject = value; }
        }

        /// <summary>
        /// This template is read from the stored long value, not the short one. EMail.GetBody fills
        /// bracketed placeholders such as [ImportFileName] at send time.
        /// </summary>
        private static string mErrorMailBody;
        public static string ErrorMailBody
        {
            get { return mErrorMailBody; }
            set { mErrorMailBody = value; }
        }
        
        /// <summary>
        /// Follows the same "1"-only rule as the error flag and is read when EMail sends a
        /// Confirmation message.
        /// </summary>
        private static bool mConfirmationMailSenden;
        /// <summary>
        /// If set to false, confirmation mail will NOT be sent.
        /// </summary>
        public static bool ConfirmationMailSenden
        {
            get { return mConfirmationMailSenden; }
            set { mConfirmationMailSenden = value; }
        }

        private static string mConfirmationMailFromAlias;
        public static string ConfirmationMailFromAlias
        {
            get { return mConfirmationMailFromAlias; }
            set { mConfirmationMailFromAlias = value; }
        }

        private static string mConfirmationMailFrom;
        public static string ConfirmationMailFrom
        {
            get { return mConfirmationMailFrom; }
            set { mConfirmationMailFrom = value; }
        }

        /// <summary>
        /// This one is loaded from the item whose name contains "Recipient", while the other two
        /// kinds read theirs from items whose names contain "Receiver".
        /// </summary>
        private static string mConfirmationMailRecipient;
        public static string ConfirmationMailRecipient
        {
            get { return mConfirmationMailRecipient; }
            set { mConfirmationMailRecipient = value; }
        }

        private static string mConfirmationMailSubject;
        public static string ConfirmationMailSubject
        {
            get { return mConfirmationMailSubject; }
            set { mConfirmationMailSubject = value; }
        }

        private static string mConfirmationMailBody;
        public static string ConfirmationMailBody
        {
            get { return mConfirmationMailBody; }
            set { mConfirmationMailBody = value; }
        }

        /// <summary>
        /// Governs mails of kind GeneralError, whose settings come from the third sub-container of
        /// the mail section.
        /// </summary>
        private static bool mGeneralErrorMailSenden;
        /// <summary>
        /// If set to false, GeneraleError mail will NOT be sent.
        /// </summary>
        public static bool GeneralErrorMailSenden
        {
            get { return mGeneralErrorMailSenden; }
            set { mGeneralErrorMailSenden = value; }
        }

        private static string mGeneralErrorMailFromAlias;
        public static string GeneralErrorMailFromAlias
        {
            get { return mGeneralErrorMailFromAlias; }
            set { mGeneralErrorMailFromAlias = value; }
        }

        private static string mGeneralErrorMailFrom;
        public static string GeneralErrorMailFrom
        {
            get { return mGeneralErrorMailFrom; }
            set { mGeneralErrorMailFrom = value; }
        }

        private static string mGeneralErrorMailRecipient;
        public static string GeneralErrorMailRecipient
        {
            get { return mGeneralErrorMailRecipient; }
            set { mGeneralErrorMailRecipient = value; }
        }

        private static string mGeneralErrorMailSubject;
        public static string GeneralErrorMailSubject
        {
            get { return mGeneralErrorMailSubject; }
            set { mGeneralErrorMailSubject = value; }
        }

        /// <summary>
        /// Like the other bodies, this is taken from the long value and has its placeholders filled
        /// before sending.
        /// </summary>
        private static string mGeneralErrorMailBody;
        public static string GeneralErrorMailBody
        {
            get { return mGeneralErrorMailBody; }
            set { mGeneralErrorMailBody = value; }
        }
    }
}
