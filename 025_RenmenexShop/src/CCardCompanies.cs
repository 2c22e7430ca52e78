/*
 * Loads credit-card companies from SHOP_CCARD_COMPANY into a CollectionBase list sorted by company
 * name. By default only rows with status 1 are read, and setting ShowAll includes every row. Load
 * appends to the current contents without clearing them first, so calling it twice lists each
 * company twice.
 */
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Shop
{
    public class CCardCompanies : CollectionBase
    {
        public CCardCompanies()
        {
            this.ShowAll = false;
        }

        public bool ShowAll { get; set; }

        public void Add(CCardCompany cCardCompany)
        {
            this.List.Add(cCardCompany);
        }

        public void Load()
        {
            string selectStatement = (ShowAll)
                                        ? "SELECT * FROM SHOP_CCARD_COMPANY ORDER BY ccard_company"
                                        : "SELECT * FROM SHOP_CCARD_COMPANY WHERE status = 1 ORDER BY ccard_company";
            using (SqlDataReader data = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, selectStatement))
            {
                while (data.Read())
                {
                    // Status is read as a boolean, so a stored 1 becomes true.
                    CCardCompany ccCompany = new CCardCompany(){
                        ID = DBTools.ToInt32(data["ccard_company_id"]),
                        CCardCompanyName = DBTools.ToString(data["ccard_company"]),
                        Status = DBTools.ToBoolean(data["status"]),
                   };
                    this.Add(ccCompany);
                }
            }
        }
    }
}   
