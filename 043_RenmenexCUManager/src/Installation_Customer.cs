/*
 * Gathers the settings of one customer installation from two databases. Object classes come from
 * the installation's own ConnectionString, while its DBList row and its forwarding and return mail
 * rules are looked up by DBID in the database at DB.CUStatsConStr. Callers set DBID and
 * ConnectionString, then call Load, which fills the object class list, the DBList entry and the
 * mail list in that order. GetCU_Contacts is called separately: it takes the DBName field of the
 * loaded DBList entry to reach the installation database by name, and keeps the contacts it
 * returns in CU_Contacts. The object class and contact reads catch and discard exceptions, while
 * the mail read lets them reach the caller.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace Renmenex.CUManager
{
    public class Installation_Customer
    {
        private List<ObjectClass> objectclasslist;
        private List<ForwardingReturnMail_Entry> mForwardingReturnMails;
        private DBList_Entry mDBlistEntry ;

        /// <summary>
        /// Null until GetCU_Contacts runs; each call to it replaces this list with a new one.
        /// </summary>
        private List<CU_Contact> mCU_Contacts;


        public List<CU_Contact> CU_Contacts
        {
            get
            {
                return mCU_Contacts;
            }
        }

        /// <summary>
        ///  Returns the DBList_Entry object for the DBID
        /// </summary>
        public DBList_Entry DBListEntry
        {
            get
            {
                return mDBlistEntry;
            }
        }

        public List<ForwardingReturnMail_Entry> ForwardingReturnMails
        {
            get
            {
                return mForwardingReturnMails;
            }
        }
        public List<ObjectClass> ObjectClasses
        {
            get
            {
                return objectclasslist;
            }
        }

        /// <summary>
        /// Key that filters both the DBList query and the forwarding mail query, so it must be set
        /// before Load is called.
        /// </summary>
        private int _dbID;
        public int DBID
        {
            get { return _dbID; }
            set { _dbID = value; }
        }

        private string _dbname;
        public string DBName
        {
            get { return _dbname; }
            set { _dbname = value; }
        }

        private string _custname;
        public string CustomerName
        {
            get { return _custname; }
            set { _custname = value; }
        }

        private string _cuurl;
        public string CUURL
        {
            get { return _cuurl; }
            set { _cuurl = value; }
        }

        /// <summary>
        /// Connection to the installation database, used only by GetObjectClasses and copied into
        /// every ObjectClass built there; GetCU_Contacts builds its own connection string from
        /// DBName instead.
        /// </summary>
        private string _constr;
        public string ConnectionString
        {
            get { return _constr; }
            set { _constr = value; }
        }

        /// <summary>
        /// Each call replaces all three collections rather than adding to them. If the forwarding
        /// mail query throws, the object classes and DBList entry have already been replaced.
        /// </summary>
        public void Load()
        {
            this.GetObjectClasses();
            this.GetDBListEntries();
            this.GetForwardingReturnmails();
        }
        /// <summary>
        /// Loads the Objectclasses used by this installation
        /// </summary>
        private void GetObjectClasses()
        {

            // The list is created before the query, so ObjectClasses is an empty list rather than
            // null if the query fails, and rows read before a failure stay in it.
            objectclasslist = new List<ObjectClass>();
            try
            {
                String sql = "SELECT * FROM dbo.OBJ_CLASS ORDER BY classname";
                using (SqlDataReader sre = SQLHelper.ExecuteReader(ConnectionString, sql))
                {
                    while (sre.Read())
                    {
                        ObjectClass oc = new ObjectClass();
                        oc.ClassID = DB.ToInt32(sre["obj_class_id"]);
                        oc.ClassName = DB.ToString(sre["classname"]);
                        oc.IconName = DB.ToString(sre["icon"]);
                        oc.ConnectionString = ConnectionString;
                        // The property returns the list assigned above, so rows go into the new
                        // list.
                        ObjectClasses.Add(oc);
                    }
                }
            }
            catch
            {

            }

        }

        /// <summary>
        /// Loads the DBList entry of this installation
        /// </summary>
        private void GetDBListEntries()
        {
            // A new entry is created on every load and fills itself through its own Load call;
            // there is no try block here, so any exception it raises reaches the caller of Load.
            mDBlistEntry = new DBList_Entry();

            string sql = "SELECT * FROM dbo.DBList WHERE DBID = @dbid ";
            SqlParameter[] sp = new SqlParameter[1];

            sp[0] = new SqlParameter("@dbid", SqlDbType.Int);
            sp[0].Value = this.DBID;
            // Reads from the stats database at DB.CUStatsConStr, not from this installation's
            // ConnectionString.
            mDBlistEntry.Load(DB.CUStatsConStr, sql, sp);

        }

        private void GetForwardingReturnmails()
        {

            mForwardingReturnMails = new List<ForwardingReturnMail_Entry>();


            // The RIGHT OUTER JOIN keeps every mail row for the DBID even when
            // forwardingMailLanguage matches no LANGUAGE row; languagename is then NULL for that
            // row. Rows come back in forward_id order.
            string sql =
            @"
            SELECT dbo.ForwardingReturnMails.*, dbo.LANGUAGE.name AS languagename
            FROM   dbo.LANGUAGE RIGHT OUTER JOIN
                   dbo.ForwardingReturnMails ON dbo.LANGUAGE.language_id = dbo.ForwardingReturnMails.forwardingMailLanguage
            WHERE  DBID = @dbid
            ORDER BY forward_id";

            SqlParameter[] sp = new SqlParameter[1];

            sp[0] = new SqlParameter("@dbid", SqlDbType.Int);
            sp[0].Value = this.DBID;

            // With no try block, a failed query or a missing column ends Load with an exception
            // after the earlier steps have run.
            using (SqlDataReader sre = SQLHelper.ExecuteReader(DB.CUStatsConStr, sql, sp))
            {
                while (sre.Read())
                {
                    ForwardingReturnMail_Entry frm = new ForwardingReturnMail_Entry();

                    frm.ForwardID = DB.ToInt32(sre["forward_id"]);
                    frm.DBID = DB.ToInt32(sre["DBID"]);
                    frm.MailService = DB.ToString(sre["mailservice"]);
                    frm.ForwardingMailLanguage = DB.ToInt32(sre["forwardingMailLanguage"]);
                    frm.ForwardingMailImmediately = DB.ToBoolean(sre["forwardingmailimmediatly"]);
                    frm.ForwardingAsAttachment = DB.ToBoolean(sre["forwardingAsAttachment"]);
                    frm.ForwardMails = DB.ToBoolean(sre["forwardMails"]);
                    frm.ForwardFolders = DB.ToString(sre["forwardFolders"]);
                    frm.SenderDomain = DB.ToString(sre["senderDomain"]);
                    frm.ForwardingMail = DB.ToString(sre["forwardingMail"]);

                    // Comes from the joined LANGUAGE table through the languagename alias, not
                    // from ForwardingReturnMails itself.
                    frm.ForwardingMailLanguageName = DB.ToString(sre["languagename"]);

                    ForwardingReturnMails.Add(frm);
                }
            }

        }

        /// <summary>
        /// SortExpression is put into ORDER BY as given only when it is non-empty and made up of
        /// word characters, dots, square brackets, commas and spaces. For example,
        /// "dbo.CU_CONTACT.username, status" is used as given, while "username;" contains ';' and
        /// falls back to ordering by role name.
        /// </summary>
        public List<CU_Contact> GetCU_Contacts(string SortExpression)
        {
            mCU_Contacts = new List<CU_Contact>();

            try
            {
                // The inner joins drop contacts whose UI or content language id has no LANGUAGE
                // row. The LEFT join keeps contacts without a role and leaves rolename NULL.
                // LANGUAGE is joined twice, as LANGUAGE_1 for the content language.
                String sql = @"
                SELECT  dbo.CU_CONTACT.contact_id, dbo.CU_CONTACT.role_id, dbo.CU_CONTACT.username, dbo.CU_CONTACT.password, dbo.CU_CONTACT.UILanguage_id, 
                        dbo.CU_CONTACT.ContentLanguage_id, dbo.CU_CONTACT.status, dbo.ROLE.rolename, dbo.LANGUAGE.name AS UILanguage, 
                        LANGUAGE_1.name AS ContentLanguage
                FROM    dbo.CU_CONTACT INNER JOIN
                        dbo.LANGUAGE ON dbo.CU_CONTACT.UILanguage_id = dbo.LANGUAGE.language_id INNER JOIN
                        dbo.LANGUAGE AS LANGUAGE_1 ON dbo.CU_CONTACT.ContentLanguage_id = LANGUAGE_1.language_id LEFT OUTER JOIN
                        dbo.ROLE ON dbo.CU_CONTACT.role_id = dbo.ROLE.role_id";

                if (!string.IsNullOrEmpty(SortExpression) && Regex.IsMatch(SortExpression, @"^[\w\.\[\], ]+$"))
                {
                    sql = sql + " ORDER BY " + SortExpression;
                }
                else
                {
                    sql += " ORDER BY dbo.ROLE.rolename";
                }

                // Needs the DBList entry filled by Load. If Load has not run, DBListEntry is null,
                // the exception is caught below, and an empty list is returned. The DBName field
                // picks the database through DB.GetConStr.
                string installationdbname = this.DBListEntry["DBName"].FieldValue.ToString();
                using (SqlDataReader sre = SQLHelper.ExecuteReader(DB.GetConStr(installationdbname), sql))
                {
                    while (sre.Read())
                    {
                        CU_Contact cu_contact = new CU_Contact();

                        cu_contact.ContactID = DB.ToInt32(sre["contact_id"]);
                        cu_contact.RoleID = DB.ToInt32(sre["role_id"]);
                        cu_contact.Username = DB.ToString(sre["username"]);
                        cu_contact.Password = DB.ToString(sre["password"]);
                        cu_contact.UILanguageID = DB.ToInt32(sre["UILanguage_id"]);
                        cu_contact.ContentLanguageID = DB.ToInt32(sre["ContentLanguage_id"]);
                        cu_contact.Status = DB.ToInt32(sre["status"]);
                        cu_contact.RoleName = DB.ToString(sre["rolename"]);
                        cu_contact.UILanguageName = DB.ToString(sre["UILanguage"]);
                        cu_contact.ContentLanguageName = DB.ToString(sre["ContentLanguage"]);

                        this.CU_Contacts.Add(cu_contact);
                    }
                }
            }
            catch
            {

            }

            // Returns the same list held in CU_Contacts, including any rows read before an error.
            return this.CU_Contacts;
        }

    }
}
