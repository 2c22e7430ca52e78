/*
 * Reads NL_CONTACT rows into Contact objects with Dapper over one SqlConnection per instance. Conn
 * opens that connection on first use, and the same open connection serves every later query until
 * Dispose closes and releases it, so each instance should be disposed once its queries are done.
 */
using System;
using System.Linq;
using System.Data.SqlClient;
using System.Data;
using Dapper;

namespace Renmenex.ProductManagement.Core.DAL
{
    public class ContactDataPool : IDisposable
    {
        /// <summary>
        /// Built from DatabaseHelper.ConnectionString; when the DSN setting is absent that string
        /// is empty, and the first open fails.
        /// </summary>
        readonly SqlConnection _conn = new SqlConnection(DatabaseHelper.ConnectionString);

        protected SqlConnection Conn
        {
            get
            {
                if (_conn.State != ConnectionState.Open) _conn.Open();
                return _conn;
            }
        }

        /// <summary>
        /// Returns the first row that matches both email and password, or null when no row matches.
        /// </summary>
        public Contact LoadContact(string email, string password)
        {
            return Conn.Query<Contact>("SELECT * FROM NL_CONTACT WHERE email=@email AND password=@password", new { email, password }).FirstOrDefault();
        }

        /// <summary>
        /// The left outer joins keep the contact even when no salutation or country row exists for
        /// languageId; salutation and country are then null.
        /// </summary>
        public Contact LoadContactById(int contact_id, int languageId = 0)
        {
            return Conn.Query<Contact>(
                "SELECT NL_CONTACT.*, NL_SALUTATION.salutation,NL_COUNTRY.country " +
                " FROM NL_CONTACT " +
                " LEFT OUTER JOIN NL_SALUTATION ON NL_CONTACT.fk_salutation_id = NL_SALUTATION.salutation_id " +
                "AND NL_SALUTATION.fk_language_id = @languageId " +
                " LEFT OUTER JOIN NL_COUNTRY ON NL_CONTACT.countrycode = NL_COUNTRY.country_id " +
                "AND NL_COUNTRY.fk_language_id = @languageId " +
                " WHERE contact_id = @contact_id",
                new { contact_id, languageId })
                .FirstOrDefault();
        }

        /// <summary>
        /// Only rows with a non-null, non-empty password count, so an email stored without a
        /// password reports false.
        /// </summary>
        public bool IsAccountExisting(string email)
        {
            var contact = Conn.Query<Contact>("SELECT * FROM NL_CONTACT WHERE email=@email AND password is not null AND password <> ''", new { email }).FirstOrDefault();
            return contact != null;
        }

        public void Dispose()
        {
            if (_conn != null)
            {
                if (_conn.State != ConnectionState.Closed)
                    _conn.Close();
                _conn.Dispose();
            }
            GC.SuppressFinalize(this);
        }
    }
}
