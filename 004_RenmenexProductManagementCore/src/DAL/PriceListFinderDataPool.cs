/*
 * Looks up price lists and customer details in SQL Server through Dapper, sharing one connection
 * per instance that opens on first use. Each lookup runs either inline parameterized SQL or a
 * stored procedure, keeps only the first returned row, and maps its named columns into a list of
 * strings, an ObjPriceListFinder or a plain string. Most lookups return null when nothing matches,
 * but GetPriceListWithBaseCustomerInside returns an empty object and GetCustomerCardWithContactID
 * returns an empty string. The lookups need no particular call order, because each goes through
 * Conn. Dispose closes and releases the connection, so an instance is not meant to be queried
 * after it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using Renmenex.ContentUpdate;
using System.Data.SqlClient;
using System.Data;
using Dapper;

namespace Renmenex.ProductManagement.Core.DAL
{
    public class PriceListFinderDataPool : IDisposable
    {
        /// <summary>
        /// Created from the shared connection string but not opened here; the same connection
        /// serves every query this instance runs.
        /// </summary>
        private readonly SqlConnection _conn = new SqlConnection(DatabaseHelper.ConnectionString);

        protected SqlConnection Conn
        {
            get
            {
                // Any state other than Open triggers Open, so the first query opens the connection
                // and later queries reuse it.
                if (_conn.State != ConnectionState.Open)
                    _conn.Open();

                return _conn;
            }
        }


        #region Get BaseCustomerInsideID With HashValue

        /// <summary>
        /// Returns a two-element list, with index 0 holding the customer id as a string and index 1
        /// holding IPCheck after umlaut replacement, or null when no row matches, so callers must
        /// check for null before indexing.
        /// </summary>
        public List<string> GetBaseCustomerInsideID(string hashValue)
        {
            List<string> dinBaseCustomerList = new List<string>();
            StringBuilder sbSQL = new StringBuilder();
            sbSQL.Append("Select SHOP_Base_CustomerInside_id, IPCheck ");
            sbSQL.Append("from SHOP_Base_CustomerInside ");
            // A null Date_ValidFrom or Date_ValidTo counts as an open bound, so a row with both
            // dates null passes the validity check as long as it is not hidden.
            sbSQL.Append("where  Hide = 0 and (Date_ValidFrom is null or Date_ValidFrom <= getDate()) and (Date_ValidTo is null or Date_ValidTo >= getDate()) ");
            sbSQL.Append("and fk_SHOP_code_CustomerInsideState_id = 3 ");
            sbSQL.Append("and HashValue = @HashValue ");

            // With no ORDER BY, if several rows share the hash, FirstOrDefault takes whichever row
            // the server returns first.
            var obj = Conn.Query(sbSQL.ToString(), new { @HashValue = hashValue }, commandType: CommandType.Text).FirstOrDefault();

            if (obj != null)
            {
                dinBaseCustomerList.Add(DatabaseHelper.ToInt32(obj["SHOP_Base_CustomerInside_id"]).ToString());
                dinBaseCustomerList.Add(Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(DatabaseHelper.ToString(obj["IPCheck"]), true));
                return dinBaseCustomerList;
            }
            else
                return null;
        }

        #endregion

        #region Count BaseCustomerInside_IP

        /// <summary>
        /// Returns 0 when no ranges match. Unlike the customer query, the dates are compared
        /// directly, so a row with a null Date_ValidFrom or Date_ValidTo yields an unknown
        /// comparison and is left out of the count.
        /// </summary>
        public int CountBaseCustomerInside_Ip(int baseCustomerInsideId)
        {
            StringBuilder sbSQL = new StringBuilder();
            sbSQL.Append("Select SHOP_Base_CustomerInside_IP_id ");
            sbSQL.Append("from SHOP_Base_CustomerInside_IP ");
            sbSQL.Append("where Active = 1 and Hide = 0 and Date_ValidFrom <= getDate() and Date_ValidTo >= getDate() ");
            sbSQL.Append("and IPAddress_From is not null and IPAddress_To is not null ");
            sbSQL.Append("and fk_SHOP_Base_CustomerInside_id = @BaseCustomerId ");

            // Every matching id is read into memory and then counted on the client.
            var obj = Conn.Query<int>(sbSQL.ToString(), new { @BaseCustomerId = baseCustomerInsideId }, commandType: CommandType.Text);
            return obj.Count();
        }

        #endregion

        #region Get PriceListID And CompanyName From BaseCustomerList

        /// <summary>
        /// Never returns null: for an unknown id the object keeps its default field values, so
        /// callers detect a miss from the fields. No Hide or date filter is applied here, unlike in
        /// GetBaseCustomerInsideID.
        /// </summary>
        public ObjPriceListFinder GetPriceListWithBaseCustomerInside(int baseCustomerInsideId)
        {
            ObjPriceListFinder obj = new ObjPriceListFinder();
            StringBuilder sbSQL = new StringBuilder();
            sbSQL.Append("Select fk_PROD_Base_PriceList_id, ReferenceCompany ");
            sbSQL.Append("from SHOP_Base_CustomerInside ");
            sbSQL.Append("where SHOP_Base_CustomerInside_id = @SHOP_Base_CustomerInside_id ");

            var dbResult = Conn.Query(sbSQL.ToString(), new { SHOP_Base_CustomerInside_id = baseCustomerInsideId }, commandType: CommandType.Text).FirstOrDefault();
            if (dbResult != null)
            {
                obj.PriceListId = DatabaseHelper.ToInt32(dbResult["fk_PROD_Base_PriceList_id"]);
                obj.CompanyName = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(DatabaseHelper.ToString(dbResult["ReferenceCompany"]), true);
            }

            return obj;
        }

        #endregion

        #region Get PriceListID And CompanyName From Client IP

        /// <summary>
        /// Get PriceListID And CompanyName from the Client Ip
        /// </summary>
        public ObjPriceListFinder GetPriceListWithCustomerIP(int customerInsideId, string clientIP)
        {
            ObjPriceListFinder obj = new ObjPriceListFinder();

            // Matching the client IP against the customer's ranges happens inside the stored
            // procedure; this method only reads the first row it returns.
            var dbResult = Conn.Query("udsp_PROD_WS_Select_PriceList_By_ClientIP", new { pCustomerInsideID = customerInsideId,
                pClientIP = clientIP }, commandType: CommandType.StoredProcedure).FirstOrDefault();
            if (dbResult != null)
            {
                obj.PriceListId = DatabaseHelper.ToInt32(dbResult["fk_PROD_Base_PriceList_id"]);
                obj.CompanyName = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(DatabaseHelper.ToString(dbResult["ReferenceCompany"]), true);
                return obj;
            }

            return null;
        }

        #endregion

        #region Get PriceListID from ContactID

        /// <summary>
        /// Fills CustomerName rather than CompanyName, and returns null when the procedure yields
        /// no row.
        /// </summary>
        public ObjPriceListFinder GetPriceListWithContactID(string contactID)
        {
            ObjPriceListFinder obj = new ObjPriceListFinder();

            var dbResult = Conn.Query("udsp_PROD_WS_Select_PriceList_By_ContacID", new { pContactID = contactID }, commandType: CommandType.StoredProcedure).FirstOrDefault();
            if (dbResult != null)
            {
                obj.PriceListId = DatabaseHelper.ToInt32(dbResult["fk_PROD_Base_PriceList_id"]);
                obj.CustomerName = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(DatabaseHelper.ToString(dbResult["CustomerName"]), true);
                return obj;
            }
            else
                return null;
        }

        #endregion

        /// <summary>
        /// Calls the same procedure as GetPriceListWithContactID but reads only its CustomerCard
        /// column; it returns an empty string when no row comes back.
        /// </summary>
        public string GetCustomerCardWithContactID(int contactID)
        {
            string postcode = string.Empty;

            var dbResult = Conn.Query("udsp_PROD_WS_Select_PriceList_By_ContacID", new { pContactID = contactID }, commandType: CommandType.StoredProcedure).FirstOrDefault();
            if (dbResult != null)
            {
                postcode = DatabaseHelper.ToString(dbResult["CustomerCard"]);
            }

            return postcode;
        }

        #region Get CustomerName from ContactID

        /// <summary>
        /// Same list shape as GetBaseCustomerInsideID: the contact id as a string at index 0 and
        /// the converted customer name at index 1, or null on no match.
        /// </summary>
        public List<string> GetCustomerNameWithContactId(string contactId)
        {
            List<string> customerInfo = new List<string>();

            var dbResult = Conn.Query("udsp_PROD_WS_Select_CustomerName_By_ContacID", new { pContactID = contactId }, commandType: CommandType.StoredProcedure).FirstOrDefault();
            if (dbResult != null)
            {
                customerInfo.Add(DatabaseHelper.ToInt32(dbResult["contact_id"]).ToString());
                customerInfo.Add(Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(DatabaseHelper.ToString(dbResult["CustomerName"]), true));
                return customerInfo;
            }
            return null;
        }

        #endregion

        #region Get PriceListID from CustomerCard

        public ObjPriceListFinder GetPriceListWithCustomerCard(string customerCard, string contactId)
        {
            ObjPriceListFinder obj = new ObjPriceListFinder();

            // Both the card and the contact id go to the procedure, but only the price list id is
            // read from its first row.
            var dbResult = Conn.Query("udsp_PROD_WS_Select_PriceList_By_CustomerCard", new { @pCustomerCard = customerCard, @pContactID = contactId }, commandType: CommandType.StoredProcedure).FirstOrDefault();
            if (dbResult != null)
            {
                obj.PriceListId = DatabaseHelper.ToInt32(dbResult["fk_PROD_Base_PriceList_id"]);
                return obj;
            }
            else
                return null;
       }

        #endregion

        #region Get the BasicPriceListId

        public ObjPriceListFinder GetBasicPriceList()
        {
            ObjPriceListFinder obj = new ObjPriceListFinder();

            // The empty anonymous object sends no parameters; a null result means the procedure
            // returned no row.
            var dbResult = Conn.Query("udsp_PROD_WS_Select_BasicPriceListID", new { }, commandType: CommandType.StoredProcedure).FirstOrDefault();
            if (dbResult != null)
            {
                obj.PriceListId = DatabaseHelper.ToInt32(dbResult["PROD_base_Pricelist_id"]);
                return obj;
            }
            else
                return null;
        }

        #endregion

        /// <summary>
        /// Closes the connection if it is not already closed, then releases it.
        /// </summary>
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
