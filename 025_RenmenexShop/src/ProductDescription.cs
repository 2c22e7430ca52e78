/*
 * Holds one product's texts in one language and writes them with the SHOP_SaveProductDescription
 * stored procedure; Product.Save sets ProductID on each instance before calling Save.
 */
using System.Data;
using System.Data.SqlClient;
using System.Web.Services;
using System.Web;
using Microsoft.ApplicationBlocks.Data;

using Renmenex.ContentUpdate;


namespace Renmenex.Shop
{
    public class ProductDescription
    {
        /// <summary>
        /// All texts start as empty strings rather than null, and the language is the site default.
        /// A description saved without further setup therefore stores empty texts under product 0
        /// unless ProductID is set.
        /// </summary>
        public ProductDescription()
        {
            Text2 = "";
            Text1 = "";
            Description3 = "";
            Description2 = "";
            Description1 = "";
            ProductID = 0;
            LanguageID = UtilCommon.GetDefaultLanguage();
        }


        public int LanguageID { get; set; }
        public int ProductID { get; set; }
        public string Description1 { get; set; }
        public string Description2 { get; set; }
        public string Description3 { get; set; }
        public string Text1 { get; set; }
        public string Text2 { get; set; }

        /// <summary>
        /// Parameters are declared with fixed types and sizes: 1000 characters for description1,
        /// 500 each for description2 and description3, and 2000 for each text. Values are assigned
        /// in the same order as the parameters are declared.
        /// </summary>
        public void Save()
        {

            SqlParameter[] parameters = {
                                new SqlParameter("@product_id", SqlDbType.Int), 
                                new SqlParameter("@language_id", SqlDbType.Int),
                                new SqlParameter("@description1", SqlDbType.NVarChar, 1000),
                                new SqlParameter("@description2", SqlDbType.NVarChar, 500),
                                new SqlParameter("@description3", SqlDbType.NVarChar, 500),
                                new SqlParameter("@text1", SqlDbType.NVarChar, 2000),
                                new SqlParameter("@text2", SqlDbType.NVarChar, 2000),
                            };

            parameters[0].Value = ProductID;
            parameters[1].Value = LanguageID;
            parameters[2].Value = Description1;
            parameters[3].Value = Description2;
            parameters[4].Value = Description3;
            parameters[5].Value = Text1;
            parameters[6].Value = Text2;

            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.StoredProcedure, "SHOP_SaveProductDescription", parameters);

        }

    } // EOF ProductDescription
}
