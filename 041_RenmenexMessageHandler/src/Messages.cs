/*
 * Searches the FORM_SENT_MESSAGES table and collects each matching row as a Message in the list
 * itself. The caller sets the filter properties, ConnString and, if wanted, the sort field and
 * direction, then calls Search. Search builds one SELECT from whichever filters differ from their
 * defaults and maps each row onto the same Message properties that Message.Load fills. Subjects
 * reads the distinct subjects, limited to one owner when Owner is set, and hands back the open
 * reader.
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
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.MessageHandler
{
    public class Messages : List<Message>
    {

        #region Variablen

        /// <summary>
        /// Zero, empty strings and the 1900 dates below mean "no filter". Search adds a condition
        /// only for a field that differs from these defaults.
        /// </summary>
        int mID = 0;

        int mStatus = 0;
        int mObjID = 0;
        int mContactID = 0;
        int mLanguageID = 0;
        int mMailFormatID = 0;

        string mSubject = "";
        string mSender = "";
        string mRecipient = "";
        string mForm = "";
        string mOwner = "";

        /// <summary>
        /// A date whose year is 1900 or earlier leaves that bound out of the search, so these
        /// starting values switch both date filters off.
        /// </summary>
        DateTime mDateFrom = Convert.ToDateTime("01.01.1900");
        DateTime mDateTo = Convert.ToDateTime("01.01.1900");

        string mConnString = "";

        //This variable is used to remember the field for sorting
        string mSortingField = "";

        //Stores the Sorting info: ascending or descending
        string mSortingDirection = "";

        #endregion

        #region Properties
        public int ID
        {
            get { return mID; }
            set { mID = value; }
        }
        public int Status
        {
            get { return mStatus; }
            set { mStatus = value; }
        }
        public int ObjID
        {
            get { return mObjID; }
            set { mObjID = value; }
        }
        public int ContactID
        {
            get { return mContactID; }
            set { mContactID = value; }
        }
        public int MailFormatID
        {
            get { return mMailFormatID; }
            set { mMailFormatID = value; }
        }
        public int LanguageID
        {
            get { return mLanguageID; }
            set { mLanguageID = value; }
        }
        public string Subject
        {
            get { return mSubject; }
            set { mSubject = value; }
        }
        public string Sender
        {
            get { return mSender; }
            set { mSender = value; }
        }
        public string Recipient
        {
            get { return mRecipient; }
            set { mRecipient = value; }
        }
        public string Owner
        {
            get { return mOwner; }
            set { mOwner = value; }
        }
        public string Form
        {
            get { return mForm; }
            set { mForm = value; }
        }
        public DateTime DateFrom
        {
            get { return mDateFrom; }
            set { mDateFrom = value; }
        }
        public DateTime DateTo
        {
            get { return mDateTo; }
            set { mDateTo = value; }
        }



        /// <summary>
        /// The three setters below have no getter. Their values are read only by the methods of
        /// this class.
        /// </summary>
        public string ConnString
        {
            set { mConnString = value; }
        }

        public string SortingField
        {
            set { mSortingField = value; }
        }

        public string SortingDirection
        {
            set { mSortingDirection = value; }
        }




        #endregion



        /// <summary>
        /// Returns one row per distinct subject, sorted, with the subject repeated as both the text
        /// and value columns. The reader is left open, so the caller reads and closes it.
        /// </summary>
        public SqlDataReader Subjects()
        {
            string whereSQL = "";
            List<SqlParameter> myParams = new List<SqlParameter>();
            if (mOwner != String.Empty)
            {
                whereSQL += " WHERE (owner = @owner)";
                // Owner is matched exactly here, unlike the wildcard match in Search. A null Owner
                // passes the check above and is sent as a database null.
                myParams.Add(new SqlParameter("@owner", SqlDbType.NVarChar) { Value = (object)mOwner ?? DBNull.Value });
            }
            return SqlHelper.ExecuteReader(mConnString, System.Data.CommandType.Text, "SELECT subject AS text, subject AS value FROM FORM_SENT_MESSAGES " + whereSQL + " GROUP BY subject ORDER BY subject", myParams.ToArray());
        }
        #region Search
        public void Search()
        {
            SqlDataReader rs;

            string whereSQL = "";
            string orderSQL = "";
            List<SqlParameter> myParams = new List<SqlParameter>();

            // A non-zero ID overrides every other filter: only that email_id is searched, still
            // subject to the status > 0 condition of the base query.
            if (mID != 0)
            {
                whereSQL += " AND email_id = " + mID;
            }
            else
            {
                if (mSender != "")
                {
                    whereSQL += " AND sender like @sender ";
                    // Each text filter becomes a prefix match with "*" as a wildcard. Sender
                    // "ann*smith" is sent as "ann%smith%", which matches any sender that starts
                    // with "ann" and contains "smith" somewhere after it.
                    myParams.Add(new SqlParameter("@sender", SqlDbType.NVarChar) { Value = mSender.Replace("*", "%") + "%" });
                }

                if (mRecipient != "")
                {
                    whereSQL += " AND recipient like @recipient ";
                    myParams.Add(new SqlParameter("@recipient", SqlDbType.NVarChar) { Value = mRecipient.Replace("*", "%") + "%" });
                }

                if (mSubject != "")
                {
                    whereSQL += " AND subject like @subject ";
                    myParams.Add(new SqlParameter("@subject", SqlDbType.NVarChar) { Value = mSubject.Replace("*", "%") + "%" });
                }

                if (mForm != "")
                {
                    whereSQL += " AND form like @form ";
                    myParams.Add(new SqlParameter("@form", SqlDbType.NVarChar) { Value = mForm.Replace("*", "%") + "%" });
                }

                if (mOwner != "")
                {
                    whereSQL += " AND owner like @owner ";
                    myParams.Add(new SqlParameter("@owner", SqlDbType.NVarChar) { Value = mOwner.Replace("*", "%") + "%" });
                }
                // The numeric filters are compared exactly and joined as plain numbers. A value of
                // zero cannot be searched for, since zero means the filter is off.
                if (mStatus != 0)
                {
                    whereSQL += " AND status = " + mStatus;
                }
                if (mLanguageID != 0)
                {
                    whereSQL += " AND fk_language_id = " + mLanguageID;
                }
                if (mMailFormatID != 0)
                {
                    whereSQL += " AND fk_mailformat_id = " + mMailFormatID;
                }
                if (mContactID != 0)
                {
                    whereSQL += " AND fk_contact_id = " + mContactID;
                }
                if (mObjID != 0)
                {
                    whereSQL += " AND fk_obj_id = " + mObjID;
                }

                // Both date bounds keep only the date and compare strictly. DateFrom 05.03.2020
                // therefore excludes midnight of that day, and DateTo 05.03.2020 includes that
                // whole day. Style 104 parses the dd.MM.yyyy string that is built here.
                if (mDateFrom.Year > 1900)
                {
                    whereSQL += " AND (created > CONVERT(DATETIME,'" + mDateFrom.ToString("dd.MM.yyyy") + "',104))";
                }

                if (mDateTo.Year > 1900)
                {
                    whereSQL += " AND (created < CONVERT(DATETIME,'" + mDateTo.AddDays(1).ToString("dd.MM.yyyy") + "',104))";
                }

            }

            // The sort field is used only when it is a single run of word characters, such as
            // "created". The direction is trimmed and upper-cased, and anything other than ASC or
            // DESC is dropped, which leaves SQL's default ascending order.
            if (!String.IsNullOrEmpty(mSortingField) && Regex.IsMatch(mSortingField, @"^\w+$"))
            {
                string myDirection = (mSortingDirection ?? "").Trim().ToUpperInvariant();
                if (myDirection != "ASC" && myDirection != "DESC")
                    myDirection = "";
                orderSQL += " ORDER BY " + mSortingField + " " + myDirection;
            }



            // Every condition in whereSQL starts with AND because the base query already has a
            // WHERE. Rows with status zero or below are never returned, whatever the filters.
            rs = SqlHelper.ExecuteReader(mConnString, System.Data.CommandType.Text, "SELECT * FROM FORM_SENT_MESSAGES WHERE (status > 0) " + whereSQL + orderSQL, myParams.ToArray());

            // Rows are appended to the list as it stands. Nothing clears it first, so a second
            // Search adds its results after the first.
            while (rs.Read())
            {
                Message nMessage = new Message();
                nMessage.ID = DBTools.ToInt32(rs[@"email_id"]);
                nMessage.Sender = DBTools.ToString(rs["sender"]);
                nMessage.Recipient = DBTools.ToString(rs["recipient"]);
                nMessage.Subject = DBTools.ToString(rs["subject"]);
                
                nMessage.Body = DBTools.ToString(rs["body"]);
                
                nMessage.IP = DBTools.ToString(rs["ip"]);
                nMessage.Form = DBTools.ToString(rs["form"]);
                
                nMessage.Status = DBTools.ToInt32(rs["status"]);

                nMessage.Language = DBTools.ToString(rs["language"]);
                nMessage.LanguageID = DBTools.ToInt32(rs["fk_language_id"]);

                nMessage.ContactID = DBTools.ToInt32(rs["fk_contact_id"]);
                nMessage.ObjID = DBTools.ToInt32(rs["fk_obj_id"]);
                nMessage.MailFormatID = DBTools.ToInt32(rs["fk_mailformat_id"]);
                
                nMessage.FormURL = DBTools.ToString(rs["FormURL"]);
                nMessage.RedirectURL = DBTools.ToString(rs["RedirectURL"]);
                nMessage.AttachementPath = DBTools.ToString(rs["AttachementPath"]);
                nMessage.Owner = DBTools.ToString(rs["owner"]);

                // As in Message.Load, a null date becomes the current time here.
                nMessage.Created = DBTools.ToDateTime(rs["created"]);
                nMessage.Modified = DBTools.ToDateTime(rs["modified"]);

                this.Add(nMessage);
            }
            rs.Close();
        }
        #endregion
    }
}
