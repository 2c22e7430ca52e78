/*
 * Holds one row of the FORM_SENT_MESSAGES table, fills it from that table by its email_id, and
 * writes it back through the FORM_SAVE_SENT_MESSAGE stored procedure. The caller sets ConnString
 * first. Then it either sets ID and calls Load, or sets the fields and calls Save. Load turns
 * database nulls into empty strings, zeros or the current time through DBTools. Save may fold
 * separate HTML and text parts into one stored body.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using aspNetEmail;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.MessageHandler
{
    public class Message
    {
        #region Constructor
        /// <summary>
        /// Starts every string as empty and every id at zero, so the Equals calls in Save do not
        /// meet null unless a caller assigns one. Status begins at 3 and MailFormatID at 1.
        /// NotifyContactDeliveryID, Created and Modified keep their type defaults.
        /// </summary>
        public Message()
        {
            ConnString = "";

            Form = "";

            Status = 3;

            IP = "";

            Owner = "";

            AttachementPath = "";

            RedirectURL = "";

            FormURL = "";

            TextBodyPart = string.Empty;

            HtmlBodyPart = string.Empty;

            Body = "";

            Subject = "";

            BccRecipient = "";

            CcRecipient = "";

            RecipientAlias = "";

            Recipient = "";

            SenderAlias = "";

            Sender = "";

            LanguageID = 0;

            Language = "";

            MailFormatID = 1;

            ContactDeliveryID = 0;

            ContactID = 0;

            ObjID = 0;

            ID = 0;
        }

        #endregion

        #region Properties


        public int ID { get; set; }

        public int ObjID { get; set; }
        public int ContactID { get; set; }
        public int ContactDeliveryID { get; set; }
        public int NotifyContactDeliveryID { get; set; }
        public int MailFormatID { get; set; }

        public string Language { get; set; }
        public int LanguageID { get; set; }

        public string Sender { get; set; }
        public string SenderAlias { get; set; }
        public string Recipient { get; set; }
        public string RecipientAlias { get; set; }
        public string CcRecipient { get; set; }
        public string BccRecipient { get; set; }

        public string Subject { get; set; }
        public string Body { get; set; }
        public string HtmlBodyPart { get; set; }
        public string TextBodyPart { get; set; }




        public string FormURL { get; set; }
        public string RedirectURL { get; set; }
        public string AttachementPath { get; set; }

        
        public string Owner { get; set; }
        public string IP { get; set; }

        public int Status { get; set; }
        public DateTime Created { get; set; }
        public DateTime Modified { get; set; }

        public string Form { get; set; }

        

        /// <summary>
        /// Only this class and classes derived from it can read the connection string. It must hold
        /// a usable value before Load or Save, since both hand it straight to SqlHelper.
        /// </summary>
        public string ConnString
        {protected get; set; }
        #endregion

        #region Functions

        #region Load
        public void Load()
        {
            SqlDataReader rs;
            // ID is an int, so the text built here is a plain number: ID 42 gives "... WHERE
            // email_id = 42".
            string mySQL = "SELECT * FROM FORM_SENT_MESSAGES WHERE email_id = " + ID.ToString();
            
            rs = SqlHelper.ExecuteReader(ConnString, System.Data.CommandType.Text, mySQL);

            // Only the first row is read. If no row matches, every property keeps the value it had
            // before the call.
            if (rs.Read())
            {
                ID = DBTools.ToInt32(rs[@"email_id"]);
                Sender = DBTools.ToString(rs["sender"]);
                Recipient = DBTools.ToString(rs["recipient"]);
                Subject = DBTools.ToString(rs["subject"]);
                Body = DBTools.ToString(rs["body"]);
                Form = DBTools.ToString(rs["form"]);

                IP = DBTools.ToString(rs["ip"]);

                Status = DBTools.ToInt32(rs["status"]);

                Language = DBTools.ToString(rs["language"]);
                LanguageID = DBTools.ToInt32(rs["fk_language_id"]);
                
                ContactID =  DBTools.ToInt32(rs["fk_contact_id"]);
                ObjID = DBTools.ToInt32(rs["fk_obj_id"]);
                MailFormatID = DBTools.ToInt32(rs["fk_mailformat_id"]);
                FormURL = DBTools.ToString(rs["FormURL"]);
                RedirectURL = DBTools.ToString(rs["RedirectURL"]);
                AttachementPath = DBTools.ToString(rs["AttachementPath"]);
                Owner = DBTools.ToString(rs["owner"]);
                // DBTools.ToDateTime returns the current time for a null column, so a missing
                // created or modified date shows up as the moment of loading.
                Created = DBTools.ToDateTime(rs["created"]);
                Modified = DBTools.ToDateTime(rs["modified"]);
            }
            rs.Close();
            
        }
        #endregion
        #region Save
        public void Save()
        {
            string mybody = Body;

            // When Body is empty but both parts are present, they are joined into one stored body.
            // HtmlBodyPart "<p>Hi</p>" and TextBodyPart "Hi" become "Multipart:HTML", "<p>Hi</p>",
            // an empty line, "Multipart:Text" and "Hi" on separate lines. If either part is empty,
            // the empty Body is stored as it is. Body must not be null, since Equals is called on
            // it first.
            if (Body.Equals("") && !HtmlBodyPart.Equals("") && !TextBodyPart.Equals(""))
                mybody = "Multipart:HTML" + Environment.NewLine + HtmlBodyPart + Environment.NewLine + Environment.NewLine + "Multipart:Text" + Environment.NewLine + TextBodyPart;

            // The array has exactly seventeen slots, one per stored procedure parameter filled
            // below, so adding a parameter means raising this size too.
            SqlParameter[] Params = new SqlParameter[17];

            Params[0] = new SqlParameter("@mail_id", SqlDbType.Int);
            Params[0].Value = ID;

            Params[1] = new SqlParameter("@sender", SqlDbType.NVarChar, 128);
            Params[1].Value = Sender;

            Params[2] = new SqlParameter("@recipient", SqlDbType.NVarChar, 128);
            Params[2].Value = Recipient;

            Params[3] = new SqlParameter("@subject", SqlDbType.NVarChar, 256);
            Params[3].Value = Subject;

            Params[4] = new SqlParameter("@body", SqlDbType.Text);
            Params[4].Value = mybody; 

            Params[5] = new SqlParameter("@ip", SqlDbType.NChar, 30);
            Params[5].Value = IP;

            Params[6] = new SqlParameter("@language", SqlDbType.NVarChar, 10);
            Params[6].Value = Language;
            Params[7] = new SqlParameter("@language_id", SqlDbType.Int);
            Params[7].Value = LanguageID;

            Params[8] = new SqlParameter("@contact_id", SqlDbType.Int);
            Params[8].Value = ContactID;

            Params[9] = new SqlParameter("@obj_id", SqlDbType.Int);
            Params[9].Value = ObjID;

            Params[10] = new SqlParameter("@mailformat_id", SqlDbType.SmallInt);
            Params[10].Value = MailFormatID;

            Params[11] = new SqlParameter("@formurl", SqlDbType.NVarChar, 256);
            Params[11].Value = FormURL;
            Params[12] = new SqlParameter("@redirecturl", SqlDbType.NVarChar, 256);
            Params[12].Value = RedirectURL;

            // No size is given here, so SqlClient derives it from the length of the value sent.
            Params[13] = new SqlParameter("@attachementpath", SqlDbType.NVarChar);
            Params[13].Value = AttachementPath;

            Params[14] = new SqlParameter("@owner", SqlDbType.NVarChar, 100);
            Params[14].Value = Owner;

            Params[15] = new SqlParameter("@form", SqlDbType.NVarChar, 100);
            Params[15].Value = Form;

            Params[16] = new SqlParameter("@Status", SqlDbType.SmallInt);
            Params[16].Value = Status;


            // The server-side procedure decides what to do with @mail_id. This method passes ID
            // along with the other fields and discards the affected-row count.
            string myProcedure = "FORM_SAVE_SENT_MESSAGE";
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, myProcedure, Params);
        }
        #endregion

        #endregion
    }
}
