/*
 * Holds a list of payment methods for one language and fills it from SHOP_PAYMENT, one Payment per
 * row, ordered by paymentMethod. Set the language and the ShowAll flag before calling Load,
 * because Load picks one of two queries from them. By default only rows with status 1 are read.
 */
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Web;

using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Shop
{  
    #region Payments
    public class Payments : CollectionBase
    {  
        #region constructors, properties

        // Constructor
        public Payments()
            :this(Renmenex.ContentUpdate.UtilCommon.GetDefaultLanguage().ToString())                          
        {
                  
        }

        public Payments(string LanguageId)
        {   
            this.LanguageID = LanguageId;
            // The default is false, so Load returns only active methods unless a caller sets
            // ShowAll to true.
            this.ShowAll = false;
        }

        /// <summary>
        /// Wenn show All = true werden alle Zahlungsarten geladen oder auf aktiv (True) oder inaktive (False) eingeschränkt.
        /// </summary>
        public bool ShowAll { get; set; }

        /// <summary>
        /// LanguageID
        /// </summary>
        public string LanguageID { get; set; }

        #endregion constructors, properties


        //Add
        public void Add(Payment payment)
        {
            List.Add(payment);
        }

        /// <summary>
        /// Each call appends the rows it reads and does not clear the list first, so calling Load
        /// twice leaves every method in the list twice.
        /// </summary>
        public void Load()
        {

            string strSQL;
            if (this.ShowAll == true)
            {
                strSQL = "SELECT * FROM SHOP_PAYMENT WHERE fk_Language_id = @LanguageId ORDER BY paymentMethod";
            }
            else
            {
                strSQL = "SELECT * FROM SHOP_PAYMENT WHERE status = 1 AND fk_Language_id = @LanguageId ORDER BY paymentMethod";
            }

            // The language is passed as a parameter, not written into the SQL text, and the reader
            // is closed when the loop ends.
            using (SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, strSQL,
                new SqlParameter[]{new SqlParameter("LanguageId", this.LanguageID)}))
            {
                while (dr.Read())
                {
                    Payment payment = new Payment();
                    payment.ID = DBTools.ToInt32(dr["payment_id"]);
                    payment.PaymentName = DBTools.ToString(dr["paymentMethod"]);
                    payment.Status = DBTools.ToBoolean(dr["status"]);
                    payment.CCard = DBTools.ToBoolean(dr["show_ccard"]);
                    payment.LanguageID = DBTools.ToInt32(dr["fk_language_id"]);
                    this.Add(payment);
                }
            }
        }
    } 
    #endregion
}
