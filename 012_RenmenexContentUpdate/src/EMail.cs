/*
 * Sends notification mails for three message kinds. Every per-kind setting comes from
 * MailDefinition, and the SMTP host comes from a settings table. Init loads the host once.
 * SendMessage then checks the kind's on/off flag, builds a MailMessage from the per-kind getters,
 * fills the placeholders in the body and hands the message to an SmtpClient. Init has to run
 * before SendMessage for the table's host to be used; otherwise the field initializer value stays
 * in place. Each outcome is logged through DatabaseManager.
 */
using System;
using System.Data;
using System.Net.Mail;

namespace Renmenex.ContentUpdate
{
    /// <summary>
    /// This class handles all email actions.
    /// All parameters are saved/loaded by named object set.
    /// </summary>
    public static class EMail
    {
        /// <summary>
        /// This is the host handed to SmtpClient in SendMessage. It is public and static, so
        /// whatever assigned it last is what gets used.
        /// </summary>
        public static string strSMTP = "mailrelay.example";
        public static void Init()
        {
            string strQuery = "SELECT cu_value FROM CU_SETTINGS WHERE cu_key = 'SMTP'";
            DataSet tempDataSet = DatabaseManager.GetDataSet(strQuery);
            // The field is reset to the default before the lookup, so a second Init call that
            // finds no row does not keep a host read earlier.
            strSMTP = "mailrelay.example";
            // If several rows have the key 'SMTP', only the first is read. With no row, the
            // default stays and a message records it.
            if (0 < tempDataSet.Tables[0].Rows.Count)
                strSMTP = tempDataSet.Tables[0].Rows[0]["cu_value"].ToString();
            else
                DatabaseManager.WriteMessage("No SMTP defined in CU_SETTINGS. Default to " + strSMTP);
        }

        #region Methods
        /// <summary>
        /// Each of these getters maps a MessageType to the matching MailDefinition property, and
        /// any other kind yields an empty string. SendMessage reaches them only after GetDoSend
        /// returned true, which happens just for the three kinds handled here.
        /// </summary>
        private static string GetRecipient(MessageType iType)
        {
            string strTemp = "";
            
            if (MessageType.Confirmation == iType)
                strTemp = MailDefinition.ConfirmationMailRecipient;
            else if (MessageType.Error == iType)
                strTemp = MailDefinition.ErrorMailRecipient;
            else if (MessageType.GeneralError == iType)
                strTemp = MailDefinition.GeneralErrorMailRecipient;
            
            return strTemp;
        }

        private static string GetFrom(MessageType iType)
        {
            string strTemp = "";

            if (MessageType.Confirmation == iType)
                strTemp = MailDefinition.ConfirmationMailFrom;
            else if (MessageType.Error == iType)
                strTemp = MailDefinition.ErrorMailFrom;
            else if (MessageType.GeneralError == iType)
                strTemp = MailDefinition.GeneralErrorMailFrom;

            return strTemp;
        }

        private static string GetFromAlias(MessageType iType)
        {
            string strTemp = "";

            if (MessageType.Confirmation == iType)
                strTemp = MailDefinition.ConfirmationMailFromAlias;
            else if (MessageType.Error == iType)
                strTemp = MailDefinition.ErrorMailFromAlias;
            else if (MessageType.GeneralError == iType)
                strTemp = MailDefinition.GeneralErrorMailFromAlias;

            return strTemp;
        }

        private static string GetSubject(MessageType iType)
        {
            string strTemp = "";

            if (MessageType.Confirmation == iType)
                strTemp = MailDefinition.ConfirmationMailSubject;
            else if (MessageType.Error == iType)
                strTemp = MailDefinition.ErrorMailSubject;
            else if (MessageType.GeneralError == iType)
                strTemp = MailDefinition.GeneralErrorMailSubject;

            return strTemp;
        }

        private static string GetBody(MessageType iType)
        {
            string strTemp = "";

            if (MessageType.Confirmation == iType)
                strTemp = MailDefinition.ConfirmationMailBody;
            else if (MessageType.Error == iType)
                strTemp = MailDefinition.ErrorMailBody;
            else if (MessageType.GeneralError == iType)
                strTemp = MailDefinition.GeneralErrorMailBody;

            // The placeholders are replaced one after another on the same string, so a value
            // inserted earlier is scanned by the later calls and would be substituted if it
            // contained a later token. The closing brackets keep "[ImportError]" from matching
            // inside "[ImportErrorGeneral]", and the same holds for the two download error tokens.
            strTemp = strTemp.Replace("[ImportLink]", DefaultValue.GetValueFromKey("[ImportLink]"));
            strTemp = strTemp.Replace("[ImportFileName]", DefaultValue.GetValueFromKey("[ImportFileName]"));
            strTemp = strTemp.Replace("[StartDateTime]", DefaultValue.GetValueFromKey("[StartDateTime]"));
            strTemp = strTemp.Replace("[EndDateTime]", DefaultValue.GetValueFromKey("[EndDateTime]"));
            strTemp = strTemp.Replace("[ImportError]", DefaultValue.GetValueFromKey("[ImportError]"));
            strTemp = strTemp.Replace("[NumberOfRecords]", DefaultValue.GetValueFromKey("[NumberOfRecords]"));
            strTemp = strTemp.Replace("[NumberOfInserts]", DefaultValue.GetValueFromKey("[NumberOfInserts]"));
            strTemp = strTemp.Replace("[NumberOfUpdates]", DefaultValue.GetValueFromKey("[NumberOfUpdates]"));
            strTemp = strTemp.Replace("[ImportErrorGeneral]", DefaultValue.GetValueFromKey("[ImportErrorGeneral]"));
            strTemp = strTemp.Replace("[FileDownloadError]", DefaultValue.GetValueFromKey("[FileDownloadError]"));
            strTemp = strTemp.Replace("[WorkflowinfoID]", DefaultValue.GetValueFromKey("[WorkflowinfoID]"));
            strTemp = strTemp.Replace("[FileDownloadErrorSysException]", DefaultValue.GetValueFromKey("[FileDownloadErrorSysException]"));
            
            return strTemp;
        }

        /// <summary>
        /// Unknown kinds give false, so SendMessage logs them as disabled and sends nothing.
        /// </summary>
        private static bool GetDoSend(MessageType iType)
        {
            bool blnRetVal = false;

            if (MessageType.Confirmation == iType)
                blnRetVal = MailDefinition.ConfirmationMailSenden;
            else if (MessageType.Error == iType)
                blnRetVal = MailDefinition.ErrorMailSenden;
            else if (MessageType.GeneralError == iType)
                blnRetVal = MailDefinition.GeneralErrorMailSenden;

            return blnRetVal;
        }

        public static void SendMessage(MessageType iType)
        {
            if (!GetDoSend(iType)) //Switch Deactivated by parameter
            {
                DatabaseManager.WriteMessage("Send mail disabled. (Type: " + iType.ToString() + ")");
                return;
            }
            // Create MailMessage object:
            MailMessage m = new MailMessage();

            // TO-field
            string strRecipient = GetRecipient(iType);

            // Recipients are a semicolon-separated list. Entries are trimmed and blank ones are
            // skipped, so "one; ;two;" gives two To addresses.
            foreach (string tempRecipient in strRecipient.Split(';'))
            {
                if ("" != tempRecipient.Trim())
                {
                    // MailAddress throws on a malformed entry, which ends the whole send before
                    // any mail goes out.
                    MailAddress maTo = new MailAddress(tempRecipient.Trim());
                    m.To.Add(maTo);
                }
            }

            // FROM-field
            MailAddress maFrom = new MailAddress(GetFrom(iType), GetFromAlias(iType));
            m.From = maFrom;

            // Subject-field
            m.Subject = GetSubject(iType);

            // Format as HTML
            m.IsBodyHtml = true;

            // IsBodyHtml is set just above, so the filled template is delivered as HTML markup.
            m.Body = GetBody(iType);

            // Create SmtpClient object:
            SmtpClient s = new SmtpClient();
            // With network delivery the message is handed to the configured relay host.
            s.DeliveryMethod = SmtpDeliveryMethod.Network;
            // This is the host set by Init, or the initializer value if Init never ran.
            s.Host = strSMTP;

            // Send the message:
            s.Send(m);
            // This is logged only after Send returns. An exception from Send skips the log line
            // and propagates to the caller.
            DatabaseManager.WriteMessage("Mail sent. (Type: " + iType.ToString() + ")");
        }
        #endregion
    }
}
