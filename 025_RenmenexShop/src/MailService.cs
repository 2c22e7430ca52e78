/*
 * Sends plain-text mail through SendMessage, without saving it to the database, after normalising
 * line endings in the subject and body.
 */
using System;
using System.Linq;
using Renmenex.MessageHandler;

namespace Renmenex.Shop
{
    public class MailService
    {                  
        public static void SendEMail(String from, String to, String subject, String body)
        {            
            SendMessage send = new SendMessage();
            // Each bare \n becomes \r\n, and the second replace collapses the \r\r that an
            // existing \r\n produces: "a\r\nb" becomes "a\r\r\nb" and then "a\r\nb" again.
            subject = subject.Replace("\n", "\r\n");
            subject = subject.Replace("\r\r", "\r");
            send.Subject = subject;
            body = body.Replace("\n", "\r\n");
            body = body.Replace("\r\r", "\r");
            send.Body = body;
            send.HTML = false;
            send.Sender = from;
            send.Recipient = to;
            send.IsSavedToDB = false;
            send.Send();
        }       
    }
}
