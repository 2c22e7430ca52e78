using System;
using System.Collections.Generic;
using System.Web;
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Contact.UI
{
    /// <summary>
    /// Eine klasse, welche das Senen und Erstellen eines SMSses regelt.
    /// </summary>
    public class SMS
    {
        private List<Int32> mTopicIDs = new List<int>();
        /// <summary>
        /// Die IDs der Topics, an deren Empfänger das SMS verschickt wird.
        /// </summary>
        public List<Int32> TopicIDs
        {
            get { return mTopicIDs; }
            set { mTopicIDs = value; }
        }

        private string mText;
        /// <summary>
        /// Der Text des SMSses
        /// </summary>
        public string Text
        {
            get { return mText; }
            set { mText = value; }
        }

        private int mSMSID;
        /// <summary>
        /// Die ID des SMSses in der Datenbank
        /// </summary>
        public int SMSID
        {
            get { return mSMSID; }
            set { mSMSID = value; }
        }
        /// <summary>
        /// Instanziert einen neuen SMS-Text
        /// </summary>
        /// <param name="text">Der Text, den man verschicken will</param>
        /// <param name="topics">Die Topics des Senders.</param>
        public SMS(string text, List<Int32> topics)
        {
            this.Text = text;
            this.mTopicIDs = topics;
        }

        /// <summary>
        /// Lädt einen bestehend SMS-Text
        /// </summary>
        /// <param name="id">Die ID des Textes, welcher neu geladen weden soll.</param>
        public SMS(int id)
        {
            this.SMSID = id;
        }

        /// <summary>
        /// Erstellt das SMS, bzw. die einzelnen Versionen für die Empfänger. Gebe ausserdem die Anzahl Empfänger des SMSses bzw. deren Mehrfachnennungen an
        /// </summary>
        /// <returns>array mit [0] = Anzahl Empfaenger, [1] = ID des neuen SMS Datensaetzes</returns>
        public int[] CreateSMS()
        {
            SqlConnection con = new SqlConnection(ContentUpdate.Utility.ConnString);
            try
            {
                //Verbindung öffnen
                con.Open();

                //Erstelle eine neue db-Zeile mit dem Text
                string insert = "insert into SMS_Delivery (text, status, created, changed, sender) values (@text, 0, getdate(), getdate(), @sender) select @@identity";
                SqlParameter[] sqlParameterArray = { new SqlParameter("@text", SqlDbType.VarChar, 160), new SqlParameter("@sender", (object)ContentUpdate.Identity.ContactId) };
                sqlParameterArray[0].Value = this.mText;
                SqlCommand sqlCmd = new SqlCommand(insert, con);
                sqlCmd.CommandType = CommandType.Text;
                sqlCmd.Parameters.Add(sqlParameterArray[0]);
                sqlCmd.Parameters.Add(sqlParameterArray[1]);
                int sms_id = int.Parse(sqlCmd.ExecuteScalar().ToString());

                // erstelle die Topics
                String tmp_topics = "";
                foreach (int topic_id in this.TopicIDs)
                {
                    tmp_topics += topic_id + ",";
                    String insert_topics = "insert into SMS_Delivery_Topics (topics_id, sms_id) VALUES (" + topic_id + ", " + sms_id + ")";
                    SqlCommand sqlCmd_topics = new SqlCommand(insert_topics, con);
                    sqlCmd_topics.ExecuteNonQuery();
                }

                if (tmp_topics.EndsWith(","))
                {
                    tmp_topics = tmp_topics.Substring(0, tmp_topics.Length - 1);
                }
                

                //Die Abfrage, die die ID der Zeile mit dem Telephon-Wert selektiert. Abfragen nach dem Telefonwert, da 
                //dann die Ausführung einfacher wird, da ich hier nur dief mobile-Nummern ausgeben möchte
                string insertSql = @"  insert into SMS_Delivery_Contact
                                    SELECT     NL_CONTACT.contact_id, @delivery_id, 0, getdate(), getdate(), NL_CONTACT.mobile
                                    FROM         NL_CONTACT  
                                    where contact_id in (
                                    SELECT     NL_CONTACT.contact_id
                                    FROM         NL_CONTACT INNER JOIN
                                    NL_CONTACT_CATEGORIES_TOPICS ON NL_CONTACT.contact_id = NL_CONTACT_CATEGORIES_TOPICS.fk_contact_id INNER JOIN
                                    NL_CATEGORIES_TOPICS ON NL_CONTACT_CATEGORIES_TOPICS.fk_categories_topics_id = NL_CATEGORIES_TOPICS.categories_topics_id
                                    WHERE     (NL_CATEGORIES_TOPICS.fk_topics_id in (" + tmp_topics + ") ) AND (NL_CONTACT.fk_contactstatus_id = 3) and NL_Contact.mobile <> ''\r\n                                    )";

                SqlParameter param = new SqlParameter("@delivery_id", sms_id);

                //Führe Befehl aus
                SqlCommand sqlCmd1 = new SqlCommand(insertSql, con);
                sqlCmd1.CommandType = CommandType.Text;
                sqlCmd1.Parameters.Add(param);
                int recipientCount = sqlCmd1.ExecuteNonQuery();                

                /*
                 * Füge die Empfäger mit Festnetznummern ein
                 */
                insertSql = @"  insert into SMS_Delivery_Contact
                                    SELECT     NL_CONTACT.contact_id, @delivery_id, 0, getdate(), getdate(), NL_CONTACT.phone5
                                    FROM         NL_CONTACT  
                                    where contact_id in (
                                    SELECT     NL_CONTACT.contact_id
                                    FROM         NL_CONTACT INNER JOIN
                                    NL_CONTACT_CATEGORIES_TOPICS ON NL_CONTACT.contact_id = NL_CONTACT_CATEGORIES_TOPICS.fk_contact_id INNER JOIN
                                    NL_CATEGORIES_TOPICS ON NL_CONTACT_CATEGORIES_TOPICS.fk_categories_topics_id = NL_CATEGORIES_TOPICS.categories_topics_id
                                    WHERE     (NL_CATEGORIES_TOPICS.fk_topics_id in (" + tmp_topics + ") ) AND (NL_CONTACT.fk_contactstatus_id = 3) and NL_Contact.phone5 <> ''\r\n                                    )";

                sqlCmd1.CommandText = insertSql;
                recipientCount += sqlCmd1.ExecuteNonQuery();

                con.Close();
                return new int[]{ recipientCount , sms_id};
            }
            catch (Exception )
            {
                
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Dispose();
            }
            return new int[2];
        }

        /// <summary>
        /// Setzen die Flag, dass das SMS von der CU gesendet werden soll
        /// </summary>
        public void SendSMS()
        {
            SqlConnection con = new SqlConnection(ContentUpdate.Utility.ConnString);
            try
             {
                //Verbindung öffnen
                 con.Open();

               string update = "update SMS_Delivery set status=1 where sms_id=@id";

               SqlParameter param = new SqlParameter("@id", this.SMSID);

               //Führe Befehl aus
               SqlCommand sqlCmd1 = new SqlCommand(update, con);
               sqlCmd1.CommandType = CommandType.Text;
               sqlCmd1.Parameters.Add(param);
               int tmp = int.Parse(sqlCmd1.ExecuteScalar().ToString());
             }
             catch (Exception)
             {

             }
             finally
             {
                con.Close();
             }
        }  


        /// <summary>
        /// Gibt die Anzahl an eingegangenen Texten zurück
        /// </summary>
        /// <returns>return Anzahl SMS to be send </returns>
        public static int AnzSMS ()
        {
             string  getRecievedSms =  "select count(*) from sms_delivery_contact where status=9";
             return int.Parse(SqlHelper.ExecuteScalar(ContentUpdate.Utility.ConnString,
                   CommandType.Text , getRecievedSms).ToString());


        }

        public static int AnzSMSThisMonth()
        {
            string getRecievedSms = " select count(*) \r\n                            from SMS_Delivery_contact \r\n                            where status=9 and Month(created)=Month(getdate()) and year(created)=year(getdate())";
             return int.Parse(SqlHelper.ExecuteScalar(ContentUpdate.Utility.ConnString,
                   CommandType.Text , getRecievedSms).ToString());

        }
    }
}
