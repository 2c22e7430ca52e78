/*
 * Reads, inserts and deletes rows of CONT_Data_OldAddress. Every read selects the same ten columns
 * and maps rows through CreatOldAddressFromSqlReader. The single-row loaders return the first row
 * or null; the list loaders return the rows read or an empty list. Writes go through the
 * udsp_AddOldAddress procedure and a parameterised DELETE, and they report failure as null or
 * false instead of throwing. Every reader is disposed in a finally block.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;

namespace Renmenex.Contact
{
    [Serializable()]
    public class OldAddressDataAccess : IOldAddressDataAccess
    {
        #region IOldAddressDataAccess Members

        /// <summary>
        /// Returns null both when no row is found and when mapping the row fails; the reader is
        /// closed before returning.
        /// </summary>
        public IOldAddressData LoadById(int id)
        {
            // The reader is opened before the try block, so an exception from DB.ExecuteReader
            // itself reaches the caller instead of becoming null.
            SqlDataReader iDataReader = DB.ExecuteReader("SELECT [t0].[oldaddress_id] AS [Oldaddress_id], [t0].[fk_CUB_log_NL_Contact_referenced] AS [Fk_CUB_log_NL_Contact_referenced], [t0].[firstname] AS [Firstname], [t0].[surname] AS [Surname], [t0].[address_1] AS [Address_1], [t0].[postalcode] AS [Postalcode], [t0].[city] AS [City], [t0].[phone] AS [Phone], [t0].[email] AS [Email], [t0].[comment] AS [Comment]\r\n\t\t\t\t\tFROM [CONT_Data_OldAddress] AS [t0]\r\n\t\t\t\t\tWHERE [t0].[oldaddress_id] = @p0 ", (new System.Collections.Generic.List<System.Data.SqlClient.SqlParameter>() { 
								  new System.Data.SqlClient.SqlParameter("@p0", id)}).ToArray());               

            try
            {
                if (iDataReader.HasRows)
                {
                    iDataReader.Read();
                    return CreatOldAddressFromSqlReader(iDataReader);
                }
            }
            catch { }
            finally
            {
                // The finally block runs after the mapped object has been built, so the object is
                // handed back with the reader already disposed.
                if (iDataReader != null) iDataReader.Dispose();
            }
            return null;
        }

        public IOldAddressData LoadByContactLogId(int id)
        {
            // Matches on the contact-log reference rather than the row id. If several rows share
            // that reference, only the first row the server returns is mapped.
            SqlDataReader iDataReader = DB.ExecuteReader("SELECT [t0].[oldaddress_id] AS [Oldaddress_id], [t0].[fk_CUB_log_NL_Contact_referenced] AS [Fk_CUB_log_NL_Contact_referenced], [t0].[firstname] AS [Firstname], [t0].[surname] AS [Surname], [t0].[address_1] AS [Address_1], [t0].[postalcode] AS [Postalcode], [t0].[city] AS [City], [t0].[phone] AS [Phone], [t0].[email] AS [Email], [t0].[comment] AS [Comment]\r\n\t\t\t\t\tFROM [CONT_Data_OldAddress] AS [t0]\r\n\t\t\t\t\tWHERE [t0].[fk_CUB_log_NL_Contact_referenced] = @p0 ", (new System.Collections.Generic.List<System.Data.SqlClient.SqlParameter>() { 
								  new System.Data.SqlClient.SqlParameter("@p0", id)}).ToArray());  

            try
            {
                // An exception thrown while mapping is swallowed by the empty catch, so null means
                // either no matching row or a row that could not be mapped.
                if(iDataReader.HasRows)
                {
                    iDataReader.Read();
                    return CreatOldAddressFromSqlReader(iDataReader);
                }
            }
            catch { }
            finally
            {
                if (iDataReader != null) iDataReader.Dispose();
            }
            return null;
        }

        public List<IOldAddressData> LoadAll()
        {
            var returnValue = new List<IOldAddressData>();
            // There is no WHERE clause, so every row of the table is loaded.
            SqlDataReader iDataReader = DB.ExecuteReader("SELECT [t0].[oldaddress_id] AS [Oldaddress_id], [t0].[fk_CUB_log_NL_Contact_referenced] AS [Fk_CUB_log_NL_Contact_referenced], [t0].[firstname] AS [Firstname], [t0].[surname] AS [Surname], [t0].[address_1] AS [Address_1], [t0].[postalcode] AS [Postalcode], [t0].[city] AS [City], [t0].[phone] AS [Phone], [t0].[email] AS [Email], [t0].[comment] AS [Comment]\r\n\t\t\t\t\tFROM [CONT_Data_OldAddress] AS [t0]");

            try
            {

                if (iDataReader.HasRows)
                {
                    // If mapping fails partway, the empty catch below returns the rows collected
                    // so far, so a short list does not prove the table is short.
                    while (iDataReader.Read())
                    {
                        returnValue.Add(CreatOldAddressFromSqlReader(iDataReader));
                    }
                }
            }
            catch { }
            finally
            {
                if (iDataReader != null) iDataReader.Dispose();
            }
            return returnValue;
        }

        public List<IOldAddressData> LoadAllDeletions()
        {
            var returnValue = new List<IOldAddressData>();
            // Selects the rows with no contact-log reference; OldAddress exposes them as
            // deletions.
            SqlDataReader iDataReader = DB.ExecuteReader("SELECT [t0].[oldaddress_id] AS [Oldaddress_id], [t0].[fk_CUB_log_NL_Contact_referenced] AS [Fk_CUB_log_NL_Contact_referenced], [t0].[firstname] AS [Firstname], [t0].[surname] AS [Surname], [t0].[address_1] AS [Address_1], [t0].[postalcode] AS [Postalcode], [t0].[city] AS [City], [t0].[phone] AS [Phone], [t0].[email] AS [Email], [t0].[comment] AS [Comment]\r\n\t\t\t\t\tFROM [CONT_Data_OldAddress] AS [t0]\r\n\t\t\t\t\tWHERE [t0].[fk_CUB_log_NL_Contact_referenced] IS NULL");

            try
            {

                if (iDataReader.HasRows)
                {
                    // Same partial-result behaviour as LoadAll: a mapping exception ends the loop,
                    // and the rows read so far are returned.
                    while (iDataReader.Read())
                    {
                        returnValue.Add(CreatOldAddressFromSqlReader(iDataReader));
                    }
                }
            }
            catch { }
            finally
            {
                if (iDataReader != null) iDataReader.Dispose();
            }
            return returnValue;
        }

        /// <summary>
        /// The SQL aliases differ in case from the names used here, but the reader's name lookup
        /// falls back to a case-insensitive match, so they still resolve. DBNull becomes 0 for the
        /// id, null for the reference and an empty string for each text column.
        /// </summary>
        private static IOldAddressData CreatOldAddressFromSqlReader(SqlDataReader reader)
        {
            return new OldAddressData()
            {
                oldaddress_id = reader["oldaddress_id"] is DBNull ? 0 : (int)reader["oldaddress_id"],
                fk_CUB_log_NL_Contact_referenced = reader["fk_CUB_log_NL_Contact_referenced"] is DBNull ? null : (Nullable<int>)reader["fk_CUB_log_NL_Contact_referenced"],
                address_1 = reader["address_1"] is DBNull ? String.Empty : (String)reader["address_1"],
                city = reader["city"] is DBNull ? string.Empty : (string)reader["city"],
                comment = reader["comment"] is DBNull ? String.Empty : (String)reader["comment"],
                email = reader["email"] is DBNull ? String.Empty : (String)reader["email"],
                firstname = reader["firstname"] is DBNull ? String.Empty : (String)reader["firstname"],
                phone = reader["phone"] is DBNull ? String.Empty : (String)reader["phone"],
                postalcode = reader["postalcode"] is DBNull ? String.Empty : (String)reader["postalcode"],
                surname = reader["surname"] is DBNull ? String.Empty : (String)reader["surname"]
            };
        }

        public int? Save(IOldAddressData oldAddressData)
        {
            // retVal stays null unless both the procedure call and the parse succeed.
            int? retVal = null;
            object objRetVal = null;
            try 
            {
                // The scalar returned by the procedure is taken as the new row's id;
                // OldAddress.Save writes it into oldaddress_id. Any exception in this block,
                // including one from parsing, leaves retVal null.
                objRetVal = DB.ExecuteScalarSP("udsp_AddOldAddress", (new System.Collections.Generic.List<System.Data.SqlClient.SqlParameter>() { 
								  new System.Data.SqlClient.SqlParameter("@fk_contact_id_referenced", oldAddressData.fk_CUB_log_NL_Contact_referenced), 
								  new System.Data.SqlClient.SqlParameter("@firstname", oldAddressData.firstname), 
								  new System.Data.SqlClient.SqlParameter("@surname", oldAddressData.surname), 
								  new System.Data.SqlClient.SqlParameter("@address_1", oldAddressData.address_1), 
								  new System.Data.SqlClient.SqlParameter("@postalcode", oldAddressData.postalcode), 
								  new System.Data.SqlClient.SqlParameter("@city", oldAddressData.city), 
								  new System.Data.SqlClient.SqlParameter("@phone", oldAddressData.phone), 
								  new System.Data.SqlClient.SqlParameter("@email", oldAddressData.email), 
								  new System.Data.SqlClient.SqlParameter("@comment", oldAddressData.comment)}).ToArray());
                retVal = Utility.ParseNullableInt(objRetVal);
            }
            catch { }
            return retVal;
        }

        public bool Delete(int id)
        {
            bool returnValue = true;
            try
            {
                // Returns true whenever the DELETE runs without an exception, even if no row had
                // that id.
                DB.ExecuteNonQuery(
"DELETE FROM [CONT_Data_OldAddress]\r\n\t\t\t\t\tWHERE [oldaddress_id] = @Id ", (new System.Collections.Generic.List<System.Data.SqlClient.SqlParameter>() { 
								  new System.Data.SqlClient.SqlParameter("@Id", id)}).ToArray());
            }
            catch 
            {

                returnValue = false;
            }
            return returnValue;
        }

        #endregion
    }

   
}
