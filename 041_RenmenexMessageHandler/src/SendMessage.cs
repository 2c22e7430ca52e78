/*
 * Builds an outgoing e-mail from application settings and caller-assigned values, and sends it
 * through the aspNetEmail EmailMessage type. The constructor loads SMTP and storage options from
 * AppSettings. Callers then set addresses, subject and bodies; these are decoded as they are
 * assigned and stored on one shared Message instance. Send first passes that message to
 * Message.Save when database saving is enabled and a connection string exists. It then builds an
 * EmailMessage and sends it once per recipient. Send failures are caught and reported through
 * Error and ErrorMessage instead of being thrown.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.SqlClient;
using System.Web;
using AdvancedIntellect.Ssl;
using aspNetEmail;
using System.Configuration;
using System.Text.RegularExpressions;

namespace Renmenex.MessageHandler
{
    /// <summary>
    /// One instance holds the state for one message. Both saving and sending read the message field
    /// and the format flags, so set every property before calling Send.
    /// </summary>
    public class SendMessage
    {
        #region protected properties

        /// <summary>
        /// Character set for the outgoing mail. Setting it to an empty string makes sending fall
        /// back to this same default.
        /// </summary>
        private string mCharset = "windows-1252";
        /// <summary>
        /// Format flags. mHtml takes priority over mMultipart, which takes priority over mText,
        /// both when choosing the stored MailFormatID and when building the body. mText only
        /// affects the stored format ID: sending treats any message that is neither HTML nor
        /// multipart as plain text.
        /// </summary>
        protected bool mHtml = false;
        protected bool mText = false;
        protected bool mMultipart = false;
        /// <summary>
        /// An empty string means not configured. Send_FormSentMessage only copies non-empty values
        /// onto the EmailMessage, so the library keeps its own setting otherwise.
        /// </summary>
        private string mSmtpBodyEncoding = string.Empty;
        private string mSmtpBodyFormat = string.Empty;
        private string mSmtpUrlContentBase = string.Empty;
        private string mSmtpUrlContentLocation = string.Empty;
        private string mSmtpAuthenticate = string.Empty;
        private string mSmtpUsername = string.Empty;
        private string mSmtpPassword = string.Empty;
        /// <summary>
        /// Zero means no port is configured, and the EmailMessage then keeps its own port.
        /// </summary>
        private int mSmtpServerPort = 0;
        private string mSmtpServer = string.Empty;
        private string mSmtpPriority = string.Empty;
        private bool mSmtpIsUsingSsl = false;
        /// <summary>
        /// Kept equal to message.ConnString by the ConnString setter. Send only saves when this is
        /// non-empty.
        /// </summary>
        protected string mConnString = "";
        /// <summary>
        /// Shared Message that every pass-through setter writes to, and that SaveMessage and
        /// Send_FormSentMessage read.
        /// </summary>
        protected Message message = new Message();
        /// <summary>
        /// This flag alone does not trigger Message.Save; Send also needs a non-empty connection
        /// string.
        /// </summary>
        private bool mIsSaveToDB = false;
        private bool mIsSaveToDebugFile = false;
        private string mIsSaveToDebugFilePath = "";
        private string mErrorMessage = "";
        /// <summary>
        /// Set only in Send_FormSentMessage's catch and never cleared here. Once true, it stays
        /// true for this instance even if a later Send succeeds.
        /// </summary>
        private bool mError = false;
        /// <summary>
        /// When true, SaveMessage skips reading the client IP from the current HTTP request.
        /// </summary>
        private bool mRunAtService = false;
        #endregion
        /// <summary>
        /// Each setting is applied only when its key exists. Numeric and boolean keys are applied
        /// only if they also parse, so "abc" for SmtpServerPort leaves the port at 0. The
        /// assignments go through the properties, so SmtpBodyFormat can switch the HTML flag and
        /// DSNSmtp also reaches the message's connection string.
        /// </summary>
        public SendMessage()
        {
            #region SMTP config
            if (ConfigurationManager.AppSettings["SmtpBodyEncoding"] != null)
            {
                SmtpBodyEncoding = ConfigurationManager.AppSettings["SmtpBodyEncoding"];
            }
            if (ConfigurationManager.AppSettings["SmtpBodyFormat"] != null)
            {
                SmtpBodyFormat = ConfigurationManager.AppSettings["SmtpBodyFormat"];
            }
            if (ConfigurationManager.AppSettings["SmtpUrlContentBase"] != null)
            {
                SmtpUrlContentBase = ConfigurationManager.AppSettings["SmtpUrlContentBase"];
            }
            if (ConfigurationManager.AppSettings["SmtpUrlContentLocation"] != null)
            {
                SmtpUrlContentLocation = ConfigurationManager.AppSettings["SmtpUrlContentLocation"];
            }
            if (ConfigurationManager.AppSettings["SmtpAuthenticate"] != null)
            {
                SmtpAuthenticate = ConfigurationManager.AppSettings["SmtpAuthenticate"];
            }
            if (ConfigurationManager.AppSettings["SmtpUsername"] != null)
            {
                SmtpUsername = ConfigurationManager.AppSettings["SmtpUsername"];
            }
            if (ConfigurationManager.AppSettings["SmtpPassword"] != null)
            {
                SmtpPassword = ConfigurationManager.AppSettings["SmtpPassword"];
            }
            if (ConfigurationManager.AppSettings["SmtpServerPort"] != null)
            {
                int serverport;
                if (int.TryParse(ConfigurationManager.AppSettings["SmtpServerPort"], out serverport))
                    SmtpServerPort = serverport;
            }
            if (ConfigurationManager.AppSettings["SmtpServer"] != null)
            {
                SmtpServer = ConfigurationManager.AppSettings["SmtpServer"];
            }
            if (ConfigurationManager.AppSettings["SmtpPriority"] != null)
            {
                SmtpPriority = ConfigurationManager.AppSettings["SmtpPriority"];
            }
            if (ConfigurationManager.AppSettings["SmtpIsUsingSsl"] != null)
            {
                bool isssl;
                // bool.TryParse accepts "true" or "False" in any letter case. Values such as "1"
                // or "yes" fail and leave the flag false.
                if (bool.TryParse(ConfigurationManager.AppSettings["SmtpIsUsingSsl"], out isssl))
                    SmtpIsUsingSsl = isssl;
            }
            // Assigned through the ConnString setter, which also copies the value onto the
            // message.
            if (ConfigurationManager.AppSettings["DSNSmtp"] != null)
            {
                ConnString = ConfigurationManager.AppSettings["DSNSmtp"];
            }
            if (ConfigurationManager.AppSettings["SmtpIsSavedToDB"] != null)
            {
                bool issaved;
                if (bool.TryParse(ConfigurationManager.AppSettings["SmtpIsSavedToDB"], out issaved))
                    IsSavedToDB = issaved;
            }
            if (ConfigurationManager.AppSettings["SmtpIsSavedToDebugFile"] != null)
            {
                bool issavedDebugFile;
                if (bool.TryParse(ConfigurationManager.AppSettings["SmtpIsSavedToDebugFile"], out issavedDebugFile))
                    IsSaveToDebugFile = issavedDebugFile;
            }
            if (ConfigurationManager.AppSettings["SmtpIsSavedToDebugFilePath"] != null)
            {
                IsSaveToDebugFilePath = ConfigurationManager.AppSettings["SmtpIsSavedToDebugFilePath"];
            }
            #endregion
        }

        #region public properties
        /// <summary>
        /// Most of the following properties are write-only and store straight onto the shared
        /// message. This class reads them back only through that message.
        /// </summary>
        public int MailID
        {
            set
            {
                message.ID = value;
            }
        }
        public int ObjID
        {
            set
            {
                message.ObjID = value;
            }
        }
        public string Charset
        {
            get
            {
                return mCharset;
            }
            set
            {
                mCharset = value;
            }
        }
        public int ContactID
        {
            set
            {
                message.ContactID = value;
            }
        }
        public int ContactDeliveryID
        {
            set
            {
                message.ContactDeliveryID = value;
            }
        }
        public int NotifyContactDeliveryID
        {
            set
            {
                message.NotifyContactDeliveryID = value;
            }
        }
        public int MailFormatID
        {
            set
            {
                message.MailFormatID = value;
            }
        }
        public string Language
        {
            set
            {
                message.Language = value;
            }
        }
        public int LanguageID
        {
            set
            {
                message.LanguageID = value;
            }
        }
        /// <summary>
        /// Decoded when assigned, so the message only ever holds the decoded form. A null value
        /// throws from the regex match inside DecryptEmail.
        /// </summary>
        public string Sender
        {
            set
            {
                message.Sender = DecryptEmail(value);
            }
        }
        public string SenderAlias
        {
            set
            {
                message.SenderAlias = value;
            }
        }
        /// <summary>
        /// May hold several addresses separated by semicolons. Send_FormSentMessage splits it and
        /// sends once per address.
        /// </summary>
        public string Recipient
        {
            set
            {
                message.Recipient = DecryptEmail(value);
            }
        }
        public string RecipientAlias
        {
            set
            {
                message.RecipientAlias = value;
            }
        }
        /// <summary>
        /// Unlike Recipient, the CC and BCC strings are passed to the mail as one value each, and
        /// they are included in every per-recipient send.
        /// </summary>
        public string CCRecipient
        {
            set
            {
                message.CcRecipient = DecryptEmail(value);
            }
        }
        public string BCCRecipient
        {

            set
            {
                message.BccRecipient = DecryptEmail(value);
            }
        }
        public string Subject
        {
            set
            {
                // HTML entities are turned back into characters first (for example "&auml;"
                // becomes "ä"). Any encoded addresses in the result are then decoded.
                message.Subject = DecryptBody(EditorReplaceUmlaut(value, true));
            }
        }
        public string Body
        {
            set
            {
                // Used by the HTML and plain-text formats. Multipart mails use HtmlBodyPart and
                // TextBodyPart instead.
                message.Body = DecryptBody(value);
            }
        }
        public string HtmlBodyPart
        {
            set
            {
                message.HtmlBodyPart = DecryptBody(value);
            }
        }
        public string TextBodyPart
        {
            set
            {
                message.TextBodyPart = DecryptBody(value);
            }
        }
        public string Form
        {
            set
            {
                message.Form = value;
            }
        }
        public string FormURL
        {
            set
            {
                message.FormURL = value;
            }
        }
        public string RedirectURL
        {
            set
            {
                message.RedirectURL = value;
            }
        }
        /// <summary>
        /// Semicolon-separated list of file paths. Each entry is passed to AddAttachment as
        /// written, without trimming.
        /// </summary>
        public string AttachementPath
        {
            set
            {
                message.AttachementPath = value;
            }
        }
        public string Owner
        {
            set
            {
                message.Owner = value;
            }
        }
        /// <summary>
        /// The getter returns the local copy, while the setter keeps it and message.ConnString in
        /// step.
        /// </summary>
        public string ConnString
        {
            get
            {
                return mConnString;
            }
            set
            {
                message.ConnString = value;
                mConnString = value;
            }
        }

        /// <summary>
        /// Writes the same flag that SmtpBodyFormat sets in the constructor, so assigning it
        /// afterwards overrides the configured format.
        /// </summary>
        public bool HTML
        {
            set
            {
                mHtml = value;
            }
        }
        public bool Text
        {
            set
            {
                mText = value;
            }
        }
        public bool Multipart
        {
            set
            {
                mMultipart = value;
            }
        }

        public string SmtpBodyEncoding
        {
            get
            {
                return mSmtpBodyEncoding;
            }
            set
            {
                mSmtpBodyEncoding = value;
            }
        }
        public string SmtpBodyFormat
        {
            get
            {
                return mSmtpBodyFormat;
            }
            set
            {
                mSmtpBodyFormat = value;

                // The comparison ignores case: "HTML" or "Html" turns HTML mode on, "text" turns
                // it off, and any other value leaves the flag unchanged. A null value throws at
                // ToLower.
                if (mSmtpBodyFormat.ToLower().Equals("html"))
                    mHtml = true;
                else if (mSmtpBodyFormat.ToLower().Equals("text"))
                    mHtml = false;
            }
        }
        public string SmtpUrlContentBase
        {
            get
            {
                return mSmtpUrlContentBase;
            }
            set
            {
                mSmtpUrlContentBase = value;
            }
        }
        public string SmtpUrlContentLocation
        {
            get
            {
                return mSmtpUrlContentLocation;
            }
            set
            {
                mSmtpUrlContentLocation = value;
            }
        }
        public string SmtpAuthenticate
        {
            get
            {
                return mSmtpAuthenticate;
            }
            set
            {
                mSmtpAuthenticate = value;
            }
        }
        public string SmtpUsername
        {
            get
            {
                return mSmtpUsername;
            }
            set
            {
                mSmtpUsername = value;
            }
        }
        public string SmtpPassword
        {
            get
            {
                return mSmtpPassword;
            }
            set
            {
                mSmtpPassword = value;
            }
        }
        public int SmtpServerPort
        {
            get
            {
                return mSmtpServerPort;
            }
            set
            {
                mSmtpServerPort = value;
            }
        }
        public string SmtpServer
        {
            get
            {
                return mSmtpServer;
            }
            set
            {
                mSmtpServer = value;
            }
        }
        public string SmtpPriority
        {
            get
            {
                return mSmtpPriority;
            }
            set
            {
                mSmtpPriority = value;
            }
        }
        public bool SmtpIsUsingSsl
        {
            get
            {
                return mSmtpIsUsingSsl;
            }
            set
            {
                mSmtpIsUsingSsl = value;
            }
        }
        public bool IsSavedToDB
        {
            get
            {
                return mIsSaveToDB;
            }
            set
            {
                mIsSaveToDB = value;
            }
        }
        public bool IsSaveToDebugFile
        {
            get
            {
                return mIsSaveToDebugFile;
            }
            set
            {
                mIsSaveToDebugFile = value;
            }
        }
        public string IsSaveToDebugFilePath
        {
            get
            {
                return mIsSaveToDebugFilePath;
            }
            set
            {
                mIsSaveToDebugFilePath = value;
            }
        }
        /// <summary>
        /// True after a send attempt threw an exception; ErrorMessage then holds that exception's
        /// message.
        /// </summary>
        public bool Error
        {
            get
            {
                return mError;
            }
        }
        public string ErrorMessage
        {
            get
            {
                return mErrorMessage;
            }
        }
        public bool RunAtService
        {
            set
            {
                mRunAtService = value;
            }
        }
        #endregion

        /// <summary>
        /// Saving comes first and sits outside any try block. An exception from Message.Save
        /// therefore reaches the caller, and the mail is not sent. The sending step never throws to
        /// the caller, so check Error afterwards.
        /// </summary>
        public void Send()
        {
            if (IsSavedToDB && !string.IsNullOrEmpty(ConnString))
            {
                SaveMessage();
            }
            Send_FormSentMessage();
        }

        /// <summary>
        /// Does nothing when Sender or Recipient is empty. Otherwise it picks the stored format ID
        /// by flag priority: HTML true gives 1 whatever the other flags are, multipart alone gives
        /// 4, text alone gives 2, and no flag gives 0. This overwrites any MailFormatID the caller
        /// assigned.
        /// </summary>
        private void SaveMessage()
        {
            if (message.Sender != "" && message.Recipient != "")
            {
                if (mHtml)
                {
                    message.MailFormatID = 1;
                }
                else if (mMultipart)
                {
                    message.MailFormatID = 4;
                }
                else if (mText)
                {
                    message.MailFormatID = 2;
                }
                else
                    message.MailFormatID = 0;

                // Outside an HTTP request HttpContext.Current is null, so reading Request throws.
                // The empty catch lets the save continue with the IP left as it was.
                if (!mRunAtService)
                {
                    try
                    {
                        HttpRequest r;
                        r = HttpContext.Current.Request;
                        if (r != null) { message.IP = r.UserHostAddress; }
                    }
                    catch
                    {

                    }
                }
                // Runs after the format ID and IP have been set, so both are on the message when
                // Save is called.
                message.Save();
            }
        }

        /// <summary>
        /// Builds one EmailMessage and applies each configured SMTP option only when it has a
        /// value. It then adds tracking headers, sender, copies, subject, body and attachments. The
        /// same object is reused for every recipient by changing To and sending again. Any
        /// exception, even one from a recipient partway through, stops the loop and is recorded in
        /// mError and mErrorMessage, so earlier recipients may already have been sent.
        /// </summary>
        private void Send_FormSentMessage()
        {
            try
            {
                if (message.Sender != "" && message.Recipient != "")
                {
                    EmailMessage emailMessage = new EmailMessage();

                    #region SMTP Config

                    // Enum settings are matched by member name through Enum.IsDefined, which is
                    // case-sensitive and rejects numeric strings. An unrecognised value is
                    // ignored, and the EmailMessage keeps its own setting.
                    if (!string.IsNullOrEmpty(SmtpBodyEncoding))
                    {
                        if (Enum.IsDefined(typeof(MailEncoding), SmtpBodyEncoding))
                            emailMessage.ContentTransferEncoding = (MailEncoding)Enum.Parse(typeof(MailEncoding), SmtpBodyEncoding);
                    }
                    if (!string.IsNullOrEmpty(SmtpAuthenticate))
                    {
                        if (Enum.IsDefined(typeof(SmtpAuthentication), SmtpAuthenticate))
                            emailMessage.SmtpAuthentication = (SmtpAuthentication)Enum.Parse(typeof(SmtpAuthentication), SmtpAuthenticate);
                    }
                    if (!string.IsNullOrEmpty(SmtpUsername))
                    {
                        emailMessage.Username = SmtpUsername;
                    }
                    if (!string.IsNullOrEmpty(SmtpPassword))
                    {
                        emailMessage.Password = SmtpPassword;
                    }
                    if (SmtpServerPort != 0)
                    {
                        emailMessage.Port = SmtpServerPort;
                    }
                    if (!string.IsNullOrEmpty(SmtpServer))
                    {
                        emailMessage.Server = SmtpServer;
                    }
                    if (!string.IsNullOrEmpty(SmtpPriority))
                    {
                        if (Enum.IsDefined(typeof(MailPriority), SmtpPriority))
                        {
                            emailMessage.Priority = (MailPriority)Enum.Parse(typeof(MailPriority), SmtpPriority);
                            // The parsed priority is copied into PriorityMS and PriorityX so that
                            // all three priority fields on the EmailMessage agree.
                            emailMessage.PriorityMS = emailMessage.Priority;
                            emailMessage.PriorityX = emailMessage.Priority;
                        }
                    }
                    if (!string.IsNullOrEmpty(SmtpUrlContentBase))
                    {
                        emailMessage.UrlContentBase = SmtpUrlContentBase;
                    }
                    if (!string.IsNullOrEmpty(SmtpUrlContentLocation))
                    {
                        emailMessage.ContentLocation = SmtpUrlContentLocation;
                    }
                    #endregion

                    #region others

                    // An empty Charset falls back to the same default the field starts with.
                    if (mCharset != "")
                    {
                        emailMessage.CharSet = mCharset;
                    }
                    else
                    {
                        emailMessage.CharSet = "windows-1252";
                    }

                    if (message.ContactDeliveryID != 0)
                    {
                    }

                    #endregion

                    #region Headers
                    // Comments and Keywords both carry ContactDeliveryID as a decimal string, and
                    // Notify carries NotifyContactDeliveryID. Owner is passed through
                    // DBTools.Base64Encode before being set as a header.
                    emailMessage.AddHeader("Comments", message.ContactDeliveryID.ToString());
                    emailMessage.AddHeader("Keywords", message.ContactDeliveryID.ToString());
                    emailMessage.AddHeader("Notify", message.NotifyContactDeliveryID.ToString());
                    emailMessage.AddHeader("Owner", DBTools.Base64Encode(message.Owner));

                    #endregion

                    // Sender and alias are trimmed. A null SenderAlias throws here, which ends the
                    // send and is reported through ErrorMessage.
                    emailMessage.FromAddress = message.Sender.Trim();
                    emailMessage.FromName = (message.SenderAlias).Trim();

                    if (message.CcRecipient != "")
                    {
                        emailMessage.Cc = message.CcRecipient.Trim();
                    }
                    if (message.BccRecipient != "")
                    {
                        emailMessage.Bcc = message.BccRecipient.Trim();
                    }
                    // Trace: "Hi\r\n\r\nthere" first loses both "\n", giving "Hi\r\rthere".
                    // Removing "\r\r" then leaves "Hithere". A single "\r\n" leaves a lone "\r".
                    emailMessage.Subject = message.Subject.Replace("\n", "").Replace("\r\r", "");

                    #region BodyFormat
                    if (mHtml)
                    {
                        emailMessage.BodyFormat = MailFormat.Html;
                        // Each "\n" becomes "\r\n". An existing CRLF turns into "\r\r\n" and then
                        // collapses back, so "a\nb" and "a\r\nb" both end as "a\r\nb". "&grave;"
                        // and "&apos;" are then turned back into characters.
                        emailMessage.Body = message.Body.Replace("\n", "\r\n").Replace("\r\r", "\r").Replace("&grave;", "`").Replace("&apos;", "'");
                    }
                    else if (mMultipart)
                    {
                        // Multipart sets both parts and leaves BodyFormat untouched. Only the text
                        // part also decodes "&quot;" and "&Quot;".
                        emailMessage.TextBodyPart = message.TextBodyPart.Replace("&Quot;", "\"").Replace("&quot;", "\"").Replace("&grave;", "`").Replace("&apos;", "'");
                        emailMessage.HtmlBodyPart = message.HtmlBodyPart.Replace("&grave;", "`").Replace("&apos;", "'");
                    }
                    else
                    {
                        emailMessage.BodyFormat = MailFormat.Text;
                        // Uses the same line-ending normalisation as the HTML branch. It then
                        // drops "<br/>" tags and decodes the quote, grave and apostrophe entities,
                        // so they appear as plain characters.
                        emailMessage.Body = message.Body.Replace("\n", "\r\n").Replace("\r\r", "\r").Replace("<br/>", "").Replace("&Quot;", "\"").Replace("&quot;", "\"").Replace("&grave;", "`").Replace("&apos;", "'");
                    }
                    #endregion

                    if (!string.IsNullOrEmpty(message.AttachementPath))
                    {
                        // Split keeps empty entries, so a trailing ";" yields an empty path, which
                        // is also passed to AddAttachment.
                        string[] paths = message.AttachementPath.Split(';');
                        foreach (string path in paths)
                        {
                            emailMessage.AddAttachment(path);
                        }
                    }
                    emailMessage.ValidateAddress = false;

                    string[] recipients = message.Recipient.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                    for (int i = 0; i < recipients.Length; i++)
                    {
                        // To is overwritten on each pass, so each send has exactly one primary
                        // recipient.
                        emailMessage.To = recipients[i].Trim();

                        // This check decides, for each recipient, between an SMTP send and
                        // SendToMSPickup. When SSL is configured, a new SslSocket is loaded before
                        // each SMTP send.
                        if (emailMessage.Server != null)
                        {
                            if (SmtpIsUsingSsl)
                            {
                                SslSocket sslSocket = new SslSocket();
                                emailMessage.LoadSslSocket(sslSocket);
                            }
                            emailMessage.Send();
                        }
                        else
                        {
                            emailMessage.SendToMSPickup();
                        }

                    }


                }
            }
            catch (Exception ex)
            {
                // Only this one message is kept, because the whole loop ends at the first failure.
                mErrorMessage = ex.Message;
                mError = true;
            }
        }

        /// <summary>
        /// 还原加密的邮箱地址
        /// </summary>
        /// <param name="encryptEmail"></param>
        /// <returns></returns>
        private string DecryptEmail(string encryptEmail)
        {
            // Collects the distinct encoded tokens first. With exactly one token, the whole input
            // is replaced by it, so any text around it is dropped. With several tokens, they are
            // joined with ";" in the order found.
            List<string> list = MatchEncryptEmail(encryptEmail);
            if (list.Count > 0)
            {
                if (list.Count == 1)
                {
                    encryptEmail = list[0];
                }
                else//保留多个邮件收件人后缀
                {
                    encryptEmail = string.Empty;
                    foreach (var item in list)
                    {
                        encryptEmail += item+";";
                    }
                    encryptEmail = encryptEmail.Trim(";".ToCharArray());
                }
            }
            if (encryptEmail.IndexOf("L_") >= 0)
            {
                string result = string.Empty;
                result = encryptEmail.Replace("L_", "");
                result = result.Replace("__", ".");
                result = result.Replace("--", "@");
                char[] chr = result.ToCharArray();
                Array.Reverse(chr);
                result = new string(chr);
                return result;
            }
            else
                return encryptEmail;

        }
        /// <summary>
        /// 还原带有 “L_[\d\w_-]+--[\d\w_-]+” 形式的邮箱地址的内容字符串
        /// </summary>
        /// <param name="emailBody"></param>
        /// <returns></returns>
        private string DecryptBody(string emailBody)
        {
            // Each distinct token is replaced everywhere it occurs by its decoded address, and the
            // rest of the text stays intact. A body with no tokens comes back unchanged, and a
            // null body throws from the regex match.
            List<string> list = MatchEncryptEmail(emailBody);
            foreach (var item in list)
            {
                emailBody = emailBody.Replace(item, DecryptEmail(item));
            }
            return emailBody;
        }
        /// <summary>
        /// 查找内容中加密的邮箱地址
        /// </summary>
        /// <param name="content"></param>
        /// <returns></returns>
        private List<string> MatchEncryptEmail(string content)
        {
            List<string> list = new List<string>();
            // Matches "L_", then word characters, underscores or hyphens, then "--", then more of
            // the same; \w also covers letters outside ASCII. Each duplicate match is kept only
            // once, in first-seen order.
            Regex regex = new Regex(@"L_[\d\w_-]+--[\d\w_-]+");
            foreach (Match m in regex.Matches(content))
            {
                if (!list.Contains(m.Value))
                    list.Add(m.Value);

            }

            return list;
        }

        /// <summary>
        /// 替换特殊内容
        /// </summary>
        /// <param name="str">要替换的字符串</param>
        /// <param name="isReverse">是否反过来替换</param>
        /// <returns></returns>
        private string EditorReplaceUmlaut(string str, bool isReverse)
        {
            // A duplicate key in the table below makes Add throw before any replacement happens,
            // and the catch then returns the input unchanged. An exception partway through the
            // loops returns the string with the replacements made so far.
            try
            {
                // Maps single characters to their HTML entity names. Each pair is applied as a
                // separate regex replacement over the whole string, in dictionary enumeration
                // order.
                Dictionary<string, string> dictionary = new Dictionary<string, string>();
                dictionary.Add(@"Â", @"&Acirc;");
                dictionary.Add(@"â", @"&acirc;");
                dictionary.Add(@"´", @"&acute;");
                dictionary.Add(@"Æ", @"&AElig;");
                dictionary.Add(@"æ", @"&aelig;");
                dictionary.Add(@"À", @"&Agrave;");
                dictionary.Add(@"à", @"&agrave;");
                dictionary.Add(@"Α", @"&Alpha;");
                dictionary.Add(@"α", @"&alpha;");
                dictionary.Add(@"'", @"&#39;");
                dictionary.Add(@"Å", @"&Aring;");
                dictionary.Add(@"å", @"&aring;");
                dictionary.Add(@"≈", @"&asymp;");
                dictionary.Add(@"Ã", @"&Atilde;");
                dictionary.Add(@"ã", @"&atilde;");
                dictionary.Add(@"Ä", @"&Auml;");
                dictionary.Add(@"ä", @"&auml;");
                dictionary.Add(@"„", @"&bdquo;");
                dictionary.Add(@"Β", @"&Beta;");
                dictionary.Add(@"β", @"&beta;");
                dictionary.Add(@"¦", @"&brvbar;");
                dictionary.Add(@"•", @"&bull;");
                dictionary.Add(@"∩", @"&cap;");
                dictionary.Add(@"Ç", @"&Ccedil;");
                dictionary.Add(@"ç", @"&ccedil;");
                dictionary.Add(@"¸", @"&cedil;");
                dictionary.Add(@"¢", @"&cent;");
                dictionary.Add(@"Χ", @"&Chi;");
                dictionary.Add(@"χ", @"&chi;");
                dictionary.Add(@"ˆ", @"&circ;");
                dictionary.Add(@"♣", @"&clubs;");
                dictionary.Add(@"©", @"&copy;");
                dictionary.Add(@"¤", @"&curren;");
                dictionary.Add(@"‡", @"&Dagger;");
                dictionary.Add(@"†", @"&dagger;");
                dictionary.Add(@"↓", @"&darr;");
                dictionary.Add(@"°", @"&deg;");
                dictionary.Add(@"Δ", @"&Delta;");
                dictionary.Add(@"δ", @"&delta;");
                dictionary.Add(@"♦", @"&diams;");
                dictionary.Add(@"÷", @"&divide;");
                dictionary.Add(@"É", @"&Eacute;");
                dictionary.Add(@"é", @"&eacute;");
                dictionary.Add(@"Ê", @"&Ecirc;");
                dictionary.Add(@"ê", @"&ecirc;");
                dictionary.Add(@"È", @"&Egrave;");
                dictionary.Add(@"è", @"&egrave;");
                dictionary.Add(@"Ε", @"&Epsilon;");
                dictionary.Add(@"ε", @"&epsilon;");
                dictionary.Add(@"≡", @"&equiv;");
                dictionary.Add(@"Η", @"&Eta;");
                dictionary.Add(@"η", @"&eta;");
                dictionary.Add(@"Ð", @"&ETH;");
                dictionary.Add(@"ð", @"&eth;");
                dictionary.Add(@"Ë", @"&Euml;");
                dictionary.Add(@"ë", @"&euml;");
                dictionary.Add(@"€", @"&euro;");
                dictionary.Add(@"ƒ", @"&fnof;");
                dictionary.Add(@"½", @"&frac12;");
                dictionary.Add(@"¼", @"&frac14;");
                dictionary.Add(@"¾", @"&frac34;");
                dictionary.Add(@"⁄", @"&frasl;");
                dictionary.Add(@"Γ", @"&Gamma;");
                dictionary.Add(@"γ", @"&gamma;");
                dictionary.Add(@"`", @"&grave;"); // unspported HTML Tag
                dictionary.Add(@"≥", @"&ge;");
                dictionary.Add(@"↔", @"&harr;");
                dictionary.Add(@"♥", @"&hearts;");
                dictionary.Add(@"…", @"&hellip;");
                dictionary.Add(@"Í", @"&Iacute;");
                dictionary.Add(@"í", @"&iacute;");
                dictionary.Add(@"Î", @"&Icirc;");
                dictionary.Add(@"î", @"&icirc;");
                dictionary.Add(@"¡", @"&iexcl;");
                dictionary.Add(@"Ì", @"&Igrave;");
                dictionary.Add(@"ì", @"&igrave;");
                dictionary.Add(@"∞", @"&infin;");
                dictionary.Add(@"∫", @"&int;");
                dictionary.Add(@"Ι", @"&Iota;");
                dictionary.Add(@"ι", @"&iota;");
                dictionary.Add(@"¿", @"&iquest;");
                dictionary.Add(@"Ï", @"&Iuml;");
                dictionary.Add(@"ï", @"&iuml;");
                dictionary.Add(@"Κ", @"&Kappa;");
                dictionary.Add(@"κ", @"&kappa;");
                dictionary.Add(@"Λ", @"&Lambda;");
                dictionary.Add(@"λ", @"&lambda;");
                dictionary.Add(@"«", @"&laquo;");
                dictionary.Add(@"←", @"&larr;");
                dictionary.Add(@"≤", @"&le;");
                dictionary.Add(@"◊", @"&loz;");
                dictionary.Add("\u200E", @"&lrm;");
                dictionary.Add(@"‹", @"&lsaquo;");
                dictionary.Add(@"‘", @"&lsquo;");
                // This key is "<" followed by a space. In forward mode only a "<" with a space
                // after it is encoded, and reverse mode turns "&lt;" into "< ".
                dictionary.Add(@"< ", @"&lt;");
                dictionary.Add(@"¯", @"&macr;");
                dictionary.Add(@"—", @"&mdash;");
                dictionary.Add(@"µ", @"&micro;");
                dictionary.Add(@"·", @"&middot;");
                dictionary.Add(@"−", @"&minus;");
                dictionary.Add(@"Μ", @"&Mu;");
                dictionary.Add(@"μ", @"&mu;");
                dictionary.Add(@"–", @"&ndash;");
                dictionary.Add(@"≠", @"&ne;");
                dictionary.Add(@"¬", @"&not;");
                dictionary.Add(@"Ñ", @"&Ntilde;");
                dictionary.Add(@"ñ", @"&ntilde;");
                dictionary.Add(@"Ν", @"&Nu;");
                dictionary.Add(@"ν", @"&nu;");
                dictionary.Add(@"Ó", @"&Oacute;");
                dictionary.Add(@"ó", @"&oacute;");
                dictionary.Add(@"Ô", @"&Ocirc;");
                dictionary.Add(@"ô", @"&ocirc;");
                dictionary.Add(@"Œ", @"&OElig;");
                dictionary.Add(@"œ", @"&oelig;");
                dictionary.Add(@"Ò", @"&Ograve;");
                dictionary.Add(@"ò", @"&ograve;");
                dictionary.Add(@"‾", @"&oline;");
                dictionary.Add(@"Ω", @"&Omega;");
                dictionary.Add(@"ω", @"&omega;");
                dictionary.Add(@"ª", @"&ordf;");
                dictionary.Add(@"º", @"&ordm;");
                dictionary.Add(@"Ø", @"&Oslash;");
                dictionary.Add(@"ø", @"&oslash;");
                dictionary.Add(@"Õ", @"&Otilde;");
                dictionary.Add(@"õ", @"&otilde;");
                dictionary.Add(@"Ö", @"&Ouml;");
                dictionary.Add(@"ö", @"&ouml;");
                dictionary.Add(@"¶", @"&para;");
                dictionary.Add(@"∂", @"&part;");
                dictionary.Add(@"‰", @"&permil;");
                dictionary.Add(@"Φ", @"&Phi;");
                dictionary.Add(@"φ", @"&phi;");
                dictionary.Add(@"Π", @"&Pi;");
                dictionary.Add(@"π", @"&pi;");
                dictionary.Add(@"±", @"&plusmn;");
                dictionary.Add(@"£", @"&pound;");
                dictionary.Add(@"″", @"&Prime;");
                dictionary.Add(@"′", @"&prime;");
                dictionary.Add(@"∏", @"&prod;");
                dictionary.Add(@"Ψ", @"&Psi;");
                dictionary.Add(@"ψ", @"&psi;");
                dictionary.Add("\"", @"&quot;");
                dictionary.Add(@"√", @"&radic;");
                dictionary.Add(@"»", @"&raquo;");
                dictionary.Add(@"→", @"&rarr;");
                dictionary.Add(@"®", @"&reg;");
                dictionary.Add(@"Ρ", @"&Rho;");
                dictionary.Add(@"ρ", @"&rho;");
                dictionary.Add("\u200F", @"&rlm;");
                dictionary.Add(@"›", @"&rsaquo;");
                dictionary.Add(@"’", @"&rsquo;");
                dictionary.Add(@"‚", @"&sbquo;");
                dictionary.Add(@"Š", @"&Scaron;");
                dictionary.Add(@"š", @"&scaron;");
                dictionary.Add(@"§", @"&sect;");
                dictionary.Add("\u00AD", @"&shy;");
                dictionary.Add(@"Σ", @"&Sigma;");
                dictionary.Add(@"σ", @"&sigma;");
                dictionary.Add(@"ς", @"&sigmaf;");
                dictionary.Add(@"♠", @"&spades;");
                dictionary.Add(@"∑", @"&sum;");
                dictionary.Add(@"¹", @"&sup1;");
                dictionary.Add(@"²", @"&sup2;");
                dictionary.Add(@"³", @"&sup3;");
                dictionary.Add(@"ß", @"&szlig;");
                dictionary.Add(@"Τ", @"&Tau;");
                dictionary.Add(@"τ", @"&tau;");
                dictionary.Add(@"Θ", @"&Theta;");
                dictionary.Add(@"θ", @"&theta;");
                dictionary.Add(@"Þ", @"&THORN;");
                dictionary.Add(@"þ", @"&thorn;");
                dictionary.Add(@"˜", @"&tilde;");
                dictionary.Add(@"×", @"&times;");
                dictionary.Add(@"™", @"&trade;");
                dictionary.Add(@"Ú", @"&Uacute;");
                dictionary.Add(@"ú", @"&uacute;");
                dictionary.Add(@"↑", @"&uarr;");
                dictionary.Add(@"Û", @"&Ucirc;");
                dictionary.Add(@"û", @"&ucirc;");
                dictionary.Add(@"Ù", @"&Ugrave;");
                dictionary.Add(@"ù", @"&ugrave;");
                dictionary.Add(@"¨", @"&uml;");
                dictionary.Add(@"Υ", @"&Upsilon;");
                dictionary.Add(@"υ", @"&upsilon;");
                dictionary.Add(@"Ü", @"&Uuml;");
                dictionary.Add(@"ü", @"&uuml;");
                dictionary.Add(@"Ξ", @"&Xi;");
                dictionary.Add(@"ξ", @"&xi;");
                dictionary.Add(@"Ý", @"&Yacute;");
                dictionary.Add(@"ý", @"&yacute;");
                dictionary.Add(@"¥", @"&yen;");
                dictionary.Add(@"Ÿ", @"&Yuml;");
                dictionary.Add(@"ÿ", @"&yuml;");
                dictionary.Add(@"Ζ", @"&Zeta;");
                dictionary.Add(@"ζ", @"&zeta;");
                // Unlike the entries above, these keys are regular expressions with optional sup
                // tags and trailing whitespace, and their values are literal markup.
                dictionary.Add(@"(<sup>)?©\s*(</sup>)?", @"<sup>&copy;</sup>");
                dictionary.Add(@"(<sup>)?®\s*(</sup>)?", @"<sup>&reg;</sup>");
                dictionary.Add(@"(<sup>)?™\s*(</sup>)?", @"<sup>TM</sup>");

                Regex reg = null;
                // In reverse mode each entity value is compiled as the pattern and its character
                // key is the replacement, so "&euml;" becomes "ë". Subject is the only caller in
                // this class, and it uses this mode.
                if (isReverse)//反替换
                {
                    foreach (KeyValuePair<string, string> pair in dictionary)
                    {
                        reg = new Regex(pair.Value);
                        str = reg.Replace(str, pair.Key);
                    }
                }
                else
                {
                    // Forward mode turns each matched character into its entity, for example "é"
                    // into "&eacute;".
                    foreach (KeyValuePair<string, string> pair in dictionary)
                    {
                        reg = new Regex(pair.Key);
                        str = reg.Replace(str, pair.Value);
                    }
                }
            }
            catch (Exception)
            {
            }

            // Returns the string as converted so far. With a null input, Replace throws, the catch
            // swallows it, and null is returned.
            return str;
        }
    }
}
