// Stand-in for the aspNetEmail component (EmailMessage and its enums), which no registry serves. Only the
// members this project calls, written from them. Send() goes over SMTP to Server (System.Net.Mail);
// SendToMSPickup() writes the message into the pickup folder that the configuration's
// system.net/mailSettings/smtp/specifiedPickupDirectory names.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Net;
using System.Net.Configuration;
using System.Net.Mail;
using System.Net.Mime;
using System.Text;
using AdvancedIntellect.Ssl;

namespace aspNetEmail
{
    public enum MailFormat { Text = 0, Html = 1 }

    public enum MailEncoding { SevenBit = 0, EightBit = 1, QuotedPrintable = 2, Base64 = 3 }

    public enum SmtpAuthentication { None = 0, AuthLogin = 1, AuthPlain = 2 }

    public enum MailPriority { Normal = 0, Low = 1, High = 2 }

    public class EmailMessage
    {
        private readonly List<KeyValuePair<string, string>> headers = new List<KeyValuePair<string, string>>();
        private readonly List<string> attachments = new List<string>();
        private SslSocket sslSocket;

        public EmailMessage()
        {
            Port = 25;
            CharSet = "windows-1252";
            ContentTransferEncoding = MailEncoding.QuotedPrintable;
            ValidateAddress = true;
        }

        public string Server { get; set; }
        public int Port { get; set; }
        public string Username { get; set; }
        public string Password { get; set; }
        public SmtpAuthentication SmtpAuthentication { get; set; }
        public MailEncoding ContentTransferEncoding { get; set; }
        public string CharSet { get; set; }
        public MailPriority Priority { get; set; }
        public MailPriority PriorityMS { get; set; }
        public MailPriority PriorityX { get; set; }
        public string UrlContentBase { get; set; }
        public string ContentLocation { get; set; }
        public string FromAddress { get; set; }
        public string FromName { get; set; }
        public string To { get; set; }
        public string Cc { get; set; }
        public string Bcc { get; set; }
        public string Subject { get; set; }
        public string Body { get; set; }
        public MailFormat BodyFormat { get; set; }
        public string HtmlBodyPart { get; set; }
        public string TextBodyPart { get; set; }
        public bool ValidateAddress { get; set; }

        public void AddHeader(string name, string value)
        {
            headers.Add(new KeyValuePair<string, string>(name, value));
        }

        public void AddAttachment(string path)
        {
            attachments.Add(path);
        }

        // The message is then sent over SMTP with TLS.
        public void LoadSslSocket(SslSocket socket)
        {
            // Only whether a socket was given matters here. It turns on SmtpClient.EnableSsl,
            // which asks for STARTTLS on the plain connection, and none of the socket's own
            // settings are used. The component itself does the TLS through the socket it is given.
            sslSocket = socket;
        }

        public bool Send()
        {
            if (string.IsNullOrEmpty(Server)) throw new InvalidOperationException("No SMTP server is set.");
            using (MailMessage mail = Build())
            using (SmtpClient smtp = new SmtpClient(Server, Port > 0 ? Port : 25))
            {
                smtp.DeliveryMethod = SmtpDeliveryMethod.Network;
                smtp.EnableSsl = sslSocket != null;
                // AuthLogin and AuthPlain are treated alike: the credentials go to SmtpClient,
                // which chooses its mechanism from what the server offers. The component uses the
                // mechanism that is named.
                if (!string.IsNullOrEmpty(Username) && SmtpAuthentication != SmtpAuthentication.None)
                    smtp.Credentials = new NetworkCredential(Username, Password ?? "");
                smtp.Send(mail);
            }
            return true;
        }

        public bool SendToMSPickup()
        {
            using (MailMessage mail = Build())
            using (SmtpClient smtp = new SmtpClient())
            {
                // read here: Mono's SmtpClient does not take the delivery method from the configuration
                SmtpSection cfg = ConfigurationManager.GetSection("system.net/mailSettings/smtp") as SmtpSection;
                string dir = cfg == null ? null : cfg.SpecifiedPickupDirectory.PickupDirectoryLocation;
                if (string.IsNullOrEmpty(dir))
                    throw new InvalidOperationException("No pickup directory is configured (system.net/mailSettings/smtp/specifiedPickupDirectory).");
                smtp.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory;
                smtp.PickupDirectoryLocation = dir;
                smtp.Send(mail);
            }
            return true;
        }

        private Encoding GetEncoding()
        {
            try { return string.IsNullOrEmpty(CharSet) ? Encoding.UTF8 : Encoding.GetEncoding(CharSet); }
            catch (ArgumentException) { return Encoding.UTF8; }
        }

        private TransferEncoding GetTransferEncoding()
        {
            switch (ContentTransferEncoding)
            {
                case MailEncoding.SevenBit: return TransferEncoding.SevenBit;
                case MailEncoding.EightBit: return TransferEncoding.EightBit;
                case MailEncoding.Base64: return TransferEncoding.Base64;
                default: return TransferEncoding.QuotedPrintable;
            }
        }

        private static void AddAddresses(MailAddressCollection to, string list)
        {
            if (string.IsNullOrEmpty(list)) return;
            foreach (string a in list.Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
                if (a.Trim().Length > 0) to.Add(a.Trim());
        }

        private MailMessage Build()
        {
            Encoding enc = GetEncoding();
            MailMessage mail = new MailMessage();
            mail.From = new MailAddress(FromAddress, FromName ?? "", enc);
            AddAddresses(mail.To, To);
            AddAddresses(mail.CC, Cc);
            AddAddresses(mail.Bcc, Bcc);
            mail.Subject = Subject ?? "";
            mail.SubjectEncoding = enc;
            mail.BodyEncoding = enc;
            mail.Priority = Priority == MailPriority.High ? System.Net.Mail.MailPriority.High
                : Priority == MailPriority.Low ? System.Net.Mail.MailPriority.Low : System.Net.Mail.MailPriority.Normal;
            foreach (KeyValuePair<string, string> h in headers) mail.Headers.Add(h.Key, h.Value);
            if (!string.IsNullOrEmpty(UrlContentBase)) mail.Headers.Add("Content-Base", UrlContentBase);
            if (!string.IsNullOrEmpty(ContentLocation)) mail.Headers.Add("Content-Location", ContentLocation);

            TransferEncoding te = GetTransferEncoding();
            foreach (string path in attachments)
                if (!string.IsNullOrEmpty(path)) mail.Attachments.Add(new Attachment(path));
            // beside an attachment Mono writes the message's first view without its opening boundary (mail readers
            // skip it as the preamble): there the message's own body carries the text
            bool attached = mail.Attachments.Count > 0;
            if (string.IsNullOrEmpty(Body) && (!string.IsNullOrEmpty(TextBodyPart) || !string.IsNullOrEmpty(HtmlBodyPart)))
            {
                // multipart/alternative: the text part first, then the HTML part
                if (attached) mail.Body = TextBodyPart ?? "";
                else
                {
                    AlternateView text = AlternateView.CreateAlternateViewFromString(TextBodyPart ?? "", enc, MediaTypeNames.Text.Plain);
                    text.TransferEncoding = te;
                    mail.AlternateViews.Add(text);
                }
                AlternateView html = AlternateView.CreateAlternateViewFromString(HtmlBodyPart ?? "", enc, MediaTypeNames.Text.Html);
                html.TransferEncoding = te;
                mail.AlternateViews.Add(html);
            }
            else if (attached)
            {
                mail.Body = Body ?? "";
                mail.IsBodyHtml = BodyFormat == MailFormat.Html;
            }
            else
            {
                // a view carries the transfer encoding (Mono's MailMessage.BodyTransferEncoding is not implemented)
                AlternateView body = AlternateView.CreateAlternateViewFromString(Body ?? "", enc,
                    BodyFormat == MailFormat.Html ? MediaTypeNames.Text.Html : MediaTypeNames.Text.Plain);
                body.TransferEncoding = te;
                mail.AlternateViews.Add(body);
            }
            return mail;
        }
    }
}
