/*
 * Reads and writes language-specific quantity units in SHOP_QuantityUnit. QuantityUnit holds one
 * unit and uses ID -1 as its unset marker, so Load and Delete do nothing until an ID is set, while
 * Save passes the ID, including -1, to a stored procedure. QuantityUnits loads the units of one
 * language into a typed list, by default only those with status 1.
 */
using System.Collections.Generic;
using Renmenex.ContentUpdate;
using System.Data.SqlClient;
using System.Data;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Shop
{
    public class QuantityUnit
    {
        /// <summary>
        /// -1 marks a unit with no id yet, and the language starts as UtilCommon's default.
        /// </summary>
        public QuantityUnit()
        {
            this.ID = -1;
            this.LanguageID = UtilCommon.GetDefaultLanguage();
        }
        public string QuantityUnitName
        {
            get;
            set;
        }
        public int Status
        {
            get;
            set;
        }
        public int ID
        {
            get;
            set;
        }
        public int LanguageID
        {
            get;
            set;
        }
        public void Save()
        {
            // The ID is sent as is, so a new unit reaches the procedure with @id = -1; the name is
            // bound as VarChar.
            SqlParameter[] parameters ={ new SqlParameter("@id", SqlDbType.Int){Value =this.ID},
                                         new SqlParameter("@status", SqlDbType.Int){Value=this.Status},
											new SqlParameter("@QuantityUnit", SqlDbType.VarChar){Value=this.QuantityUnitName},
										 new SqlParameter("@language_id", SqlDbType.Int){Value=this.LanguageID}};
            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.StoredProcedure, "SHOP_SaveQuantityUnit", parameters);
        }

        public void Delete()
        {
            if (this.ID > -1)
            {
                SqlParameter[] parameters = { new SqlParameter("Id", this.ID) };
                SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, "delete from Shop_QuantityUnit where quantityunit_id= @Id ", parameters);
            }
        }
        public void Load()
        {
            if (this.ID > -1)
            {
                // Both language and id must match, so an id stored only under another language
                // loads nothing and leaves the properties unchanged.
                SqlParameter[] parameters = { new SqlParameter("LanguageId", this.LanguageID), 
                                            new SqlParameter("Id", this.ID) };
                using (SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, "select * from SHOP_QuantityUnit where fk_language_id=@LanguageId and quantityunit_id= @Id ", parameters))
                {
                    if (dr.Read())
                    {
                        this.QuantityUnitName = DBTools.ToString(dr["quantityunit"]);
                        this.Status = DBTools.ToInt32(dr["status"]);
                        this.LanguageID = DBTools.ToInt32(dr["fk_language_id"]);
                    }
                }
            }
        }
    }
    public class QuantityUnits : System.Collections.CollectionBase
    {
        /// <summary>
        /// False adds status=1 to the query; true returns units of any status.
        /// </summary>
        public bool ShowAll
        {
            get;
            set;
        }
        public int LanguageID
        {
            get;
            set;
        }
        public QuantityUnits()
        {
            this.LanguageID = UtilCommon.GetDefaultLanguage();
            this.ShowAll = false;
        }
        public QuantityUnit this[int index]
        {
            get { return (QuantityUnit)List[index]; }
            set { List[index] = value; }
        }
        public void Add(QuantityUnit quantityUnit)
        {
            List.Add(quantityUnit);
        }

        /// <summary>
        /// Appends to existing items without clearing, so a second call adds the same rows again.
        /// </summary>
        public void Load()
        {
            string sql = "select * from SHOP_QuantityUnit where fk_language_id= @LanguageId ";
            if (!ShowAll)
            {
                sql += " AND status=1 ";
            }
            using (SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, sql, new SqlParameter("LanguageId", this.LanguageID)))
            {
                while (dr.Read())
                {
                    QuantityUnit quantityUnit = new QuantityUnit();
                    quantityUnit.ID = DBTools.ToInt32(dr["quantityunit_id"]);
                    quantityUnit.QuantityUnitName = DBTools.ToString(dr["quantityunit"]);
                    quantityUnit.Status = DBTools.ToInt32(dr["status"]);
                    quantityUnit.LanguageID = DBTools.ToInt32(dr["fk_language_id"]);
                    this.Add(quantityUnit);
                }
            }
        }
    }
}
