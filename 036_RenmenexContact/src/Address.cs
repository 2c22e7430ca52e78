using System;
using System.Data.SqlClient;
using Renmenex.Utility;


namespace Renmenex.Contact
{
	public class Address
	{
          //This Mehtod chekc if there is a mail double in contact db
        public Boolean checkSetCode(string Email)
        {
            int count = 0;
            bool returnValue = false;

            SqlParameter[] Params = new SqlParameter[1];
            Params[0] = new SqlParameter("@Email", Email);

            string sql = "SELECT code FROM NL_CONTACT WHERE (email = @Email AND fk_contactstatus_id < 11)";

            SqlDataReader r = DB.ExecuteReader(sql, Params);

           
            // Rows are counted one at a time because only the count is needed, not the code
            // values.
            while (r.Read())
            {
                count += 1;
            }

            if (count != 1)
            {
                returnValue = true;
            }

            r.Close();



            return returnValue;
        }

        /// <summary>
        /// Defaults to "1" when no active public form has this id.
        /// </summary>
        public static string GetOptInMode(int Form)
        {
            string returnValue = "1";

            SqlParameter[] Params = new SqlParameter[1];
            Params[0] = new SqlParameter("@Form", Form);

            // The form must be active and public; TOP (1) takes a single row even if several
            // match.
            string sql = "SELECT TOP (1) optIn FROM NL_FORM WHERE (form_id = @Form) AND (status = 1) AND (publicForm = 1)";

            SqlDataReader r = DB.ExecuteReader(sql, Params);


            if (r.Read())
            {
                returnValue = r["optIn"].ToString();
            
            }

            r.Close();



            return returnValue;
        }

        // The members below are the ones the public forms (019) call on Address; they hand on to
        // Contact and Utility of this part.

        /// <summary>Id of the active contact with this e-mail, "0" when there is none.</summary>
        public string GetContactID(string email)
        {
            return Contact.GetContactID(email).ToString();
        }

        /// <summary>True when no active contact has this e-mail yet.</summary>
        public bool CheckISNewUser(string email)
        {
            return Contact.CheckEmail(email);
        }

        /// <summary>Id of the active contact with this user name or e-mail and password (the login), or with this user name and
        /// e-mail (the request for the login data); "0" when none.</summary>
        public string CheckUserEMail(string user, string passwordOrEmail)
        {
            string id = DB.ExecuteScalar("SELECT TOP 1 contact_id FROM NL_CONTACT WHERE ((username = @User OR email = @User) AND password = @Value OR username = @User AND email = @Value) AND fk_contactstatus_id < 11",
                new SqlParameter("@User", user), new SqlParameter("@Value", passwordOrEmail));
            return id == "" ? "0" : id;
        }

        /// <summary>True when the contact with this e-mail is not yet subscribed to one of the comma-separated category topics.</summary>
        public bool CheckUserCategoriesOptIn(string email, string catTopicIDs)
        {
            var subscribed = Utility.GetCategoriesTopicsIdByContact(GetContactID(email));
            foreach (string id in (catTopicIDs ?? "").Split(','))
            {
                int topicId;
                if (int.TryParse(id.Trim(), out topicId) && topicId > 0 && !subscribed.Contains(topicId))
                    return true;
            }
            return false;
        }

        /// <summary>True when the form maps its own field names to contact fields (NL_FORMULARFIELDS).</summary>
        public bool getCompareFormFields(string formId)
        {
            return DB.ExecuteScalar("SELECT COUNT(*) FROM NL_FORMULARFIELDS WHERE fk_formularID = @FormularID", new SqlParameter("@FormularID", formId)) != "0";
        }

        public string getCode()
        {
            return new Contact().getCode();
        }

        public string getPassword()
        {
            Contact contact = new Contact();
            contact.generatePassword();
            return contact.Password;
        }

        public void saveParentRelation(string parentContactId, string contactId)
        {
            new Contact().CreateRelation(contactId, parentContactId);
        }

        public string ReplaceContact(Contact contact, string value, string url, string formId)
        {
            return Utility.ReplaceContact(contact, value, url, formId);
        }

        /// <summary>Replaces only the contact's own fields, without the language lookups of ReplaceContact.</summary>
        public string ReplaceContactLite(Contact contact, string value, string url, string formId)
        {
            return value.Replace("[ContactID]", contact.ContactID).Replace("[Salutation]", contact.Salutation)
                .Replace("[SurName]", contact.SurName).Replace("[LastName]", contact.SurName).Replace("[FirstName]", contact.FirstName)
                .Replace("[Email]", contact.Email).Replace("[Code]", contact.Code).Replace("[Password]", contact.Password)
                .Replace("[ContactHash]", contact.GetContactHash()).Replace("[ContactHashDate]", contact.GetContactHashDate());
        }
    }
}
