/*
 * Reads and writes rows of the contact-log topic-category table and moves them onto a real
 * contact. Loading merges the stored rows with ids split from the log contact's
 * CategoriesToAddOnApproval column, and maps every row through
 * CreateTopicCategoryForContactLogFromSqlReader. SaveToRealContact runs
 * udsp_SaveTopicCategoriesToContactFromLog and then the delete procedure that DeleteByContactLogId
 * uses, both inside one transaction. SaveToRealContact and DeleteByContactLogId report failure by
 * returning false. The insert and load paths have no try block, so their exceptions reach the
 * caller.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Data;

namespace Renmenex.Contact
{
    public class ContactLogDataAccess : IContactLogDataAccess
    {
        /// <summary>
        /// The second half of the UNION turns the comma-separated CategoriesToAddOnApproval column
        /// into extra rows with id 0 and a null language. For example, "3,7" yields two rows with
        /// categoryTopicId 3 and 7. UNION also drops exact duplicate rows. The reader is disposed
        /// once reading ends.
        /// </summary>
        public List<ITopicCategoryForContactLogData> LoadAllTopicCategories(int contactLogId)
        {
            List<ITopicCategoryForContactLogData> results = new List<ITopicCategoryForContactLogData>();
            System.Data.SqlClient.SqlParameter[] parameters = (new System.Collections.Generic.List<System.Data.SqlClient.SqlParameter>() { 
								  new System.Data.SqlClient.SqlParameter("@p0", contactLogId)}).ToArray();
            
            using (SqlDataReader toCategoryReader = DB.ExecuteReader(
				"SELECT [_CUB_log_NL_Contact_Categories_Id]\r\n\t\t\t\t  ,[_CUB_log_NL_Contact_id]\r\n\t\t\t\t  ,[categoryTopicId]\r\n\t\t\t\t  ,[language]\r\n\t\t\t\tFROM [_CUB_log_NL_Contact_Categories]\r\n\t\t\t\tWHERE [_CUB_log_NL_Contact_id] = @p0 \r\n                UNION\r\n                SELECT 0,@p0,categories.Value,null\r\n                FROM _CUB_log_NL_CONTACT\r\n\t                CROSS APPLY [dbo].[udfn_SplitStringList](CategoriesToAddOnApproval,',') as categories\r\n                WHERE [_CUB_log_NL_Contact_id] = @p0", parameters))
            {
            if (toCategoryReader.HasRows)
            {
                while (toCategoryReader.Read())
                {
                    // Rows from the split half of the UNION take the first SELECT's column names,
                    // so the same mapper reads both kinds of row.
                    results.Add(CreateTopicCategoryForContactLogFromSqlReader(toCategoryReader));
                }
            }
            }
            return results;
        }

        public bool SaveToRealContact(int contactLogId, int contactId)
        {
             bool returnValue = false;
             // Both commands share this connection and the transaction begun on it, so the
             // procedure call and the delete commit or roll back together.
             SqlConnection sqlconn = new SqlConnection(DB.Connection);
		    SqlTransaction trans = null;
		    try 
		    {
			    sqlconn.Open();
			    trans = sqlconn.BeginTransaction();
			
			    System.Data.SqlClient.SqlCommand sqlcmd = new System.Data.SqlClient.SqlCommand();
			    sqlcmd.CommandType = System.Data.CommandType.StoredProcedure;
			    sqlcmd.Connection = sqlconn;
                sqlcmd.CommandText = "udsp_SaveTopicCategoriesToContactFromLog";
			    sqlcmd.Transaction = trans;
                sqlcmd.Parameters.Add(new SqlParameter("@contactLogId", contactLogId));
                sqlcmd.Parameters.Add(new SqlParameter("@contactId", contactId));
                int result = sqlcmd.ExecuteNonQuery();
			
			    System.Data.SqlClient.SqlCommand sqlcmd2 = new System.Data.SqlClient.SqlCommand();
			    sqlcmd2.CommandType = System.Data.CommandType.StoredProcedure;
			    sqlcmd2.Connection = sqlconn;
                sqlcmd2.CommandText = "udsp_DeleteLogContactTopicCategoriesByContactLogId";
                sqlcmd2.Transaction = trans;
                sqlcmd2.Parameters.Add(new SqlParameter("@contactLogId", contactLogId));
                int result2 = sqlcmd2.ExecuteNonQuery();
                            
                // The transaction rolls back only when the first procedure reports affected rows
                // but the delete reports none. Example: result 3 with result2 0 rolls back and
                // returns false. Result 0 with result2 0 commits and returns true, and so does
                // result 2 with result2 2.
                if(result > 0 && result2 <= 0)
                {
                   trans.Rollback();
                }
                else
                {
                    trans.Commit();
                    returnValue = true;
                }
            }
		    catch(SqlException)
		    {
			    if (trans != null)
			    {
				    trans.Rollback();
			    }
		    }
		    catch(Exception)
		    {
                
		    }
		    finally
		    {
			    sqlconn.Close();
		    }
            return returnValue;
        }

        /// <summary>
        /// Runs the same delete procedure as SaveToRealContact's second step, but outside a
        /// transaction. It returns false only when an exception is thrown, so deleting nothing
        /// still returns true.
        /// </summary>
        public bool DeleteByContactLogId(int id)
        {
            bool returnValue = true;
            try
            {
                DB.ExecuteNonQuerySP(
                 "udsp_DeleteLogContactTopicCategoriesByContactLogId", new List<SqlParameter>
             {
                 new SqlParameter("@contactLogId", id)
             }.ToArray());
            }
            catch (Exception)
            {
                returnValue = false;
            }
            return returnValue;
        }

        public bool SaveToContactLog(ITopicCategoryForContactLogData dataItem)
        {
            // A null item returns false without touching the database. Otherwise the method
            // returns true once the insert returns; an exception from the insert is not caught
            // here.
            if (dataItem == null) return false;
            
            DB.ExecuteNonQuery(
					" INSERT INTO [_CUB_log_NL_Contact_Categories]\r\n\t\t\t\t\t([_CUB_log_NL_Contact_id]\r\n\t\t\t\t\t  ,[categoryTopicId]\r\n\t\t\t\t\t  ,[language])\r\n\t\t\t\t VALUES (@logContactId, @categoryTopicId, @languageId) ",     
					new SqlParameter("logContactId", DBTools.GetDataValue(dataItem.CubLogNlContactId)),
					new SqlParameter("categoryTopicId", DBTools.GetDataValue(dataItem.categoryTopicId)),
					new SqlParameter("languageId", DBTools.GetDataValue(dataItem.language)));

             return true;
        }

        /// <summary>
        /// The nullable int columns map DBNull to null. The two id columns are cast directly, so a
        /// DBNull in either would throw InvalidCastException.
        /// </summary>
        private static ITopicCategoryForContactLogData CreateTopicCategoryForContactLogFromSqlReader(SqlDataReader reader)
        {
            return new TopicCategoryForContactLog()
            {
                 categoryTopicId = reader["categoryTopicId"] is DBNull ? (int?)null : (int?)reader["categoryTopicId"],
                        CubLogNlContactCategoriesId = (int)reader["_CUB_log_NL_Contact_Categories_Id"],
                        CubLogNlContactId = (int)reader["_CUB_log_NL_Contact_id"],
                        language = reader["language"] is DBNull ? (int?)null : (int?)reader["language"]
            };
        }

    }
}
