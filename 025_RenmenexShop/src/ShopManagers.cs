/*
 * Maps rows of the SHOP_Manufacturer table to objects and back. Manufacturer loads and deletes a
 * single record by its ID with inline SQL, and saves it through a stored procedure. Manufacturers
 * reads many rows at once, building a Manufacturer for each and adding it to its list, filtered by
 * ShowAll. Both connect through DBTools.DSN.
 */
using System.Collections.Generic;
using System.Linq;
using Microsoft.ApplicationBlocks.Data;
using System.Data;
using System.Data.SqlClient;

namespace Renmenex.Shop
{
  public class Manufacturer
  {
    public Manufacturer() { ID = -1; }  // -1 given to Stored Procedure, if record should be added

    public string Manufacturername { get; set; }
    public int Status { get; set; }
    public int ID { get; set; }

    /// <summary>
    /// Sends ID, status and name to SHOP_SaveManufacturer, which decides from the ID whether a row
    /// is inserted or updated.
    /// </summary>
    public void Save()
    {
      SqlParameter[] parameters = {
        new SqlParameter("@id", SqlDbType.Int) { Value = ID },
        new SqlParameter("@status", SqlDbType.Int) {Value=Status},
        new SqlParameter("@Manufacturer", SqlDbType.VarChar) {Value=Manufacturername }        
      };

      SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.StoredProcedure, "SHOP_SaveManufacturer", parameters);
    }

    public void Delete()
    {
      // A record still at the default -1 has no row yet, so no delete is sent.
      if (ID > -1)
        SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, "delete from SHOP_Manufacturer where manufacturer_id= @Id "
          , new SqlParameter("Id", ID));
    }

    public void Load()
    {
      if (ID > -1)
        using (SqlDataReader reader = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, "select manufacturer, status from SHOP_Manufacturer where manufacturer_id= @Id "
          , new SqlParameter("Id", ID)))
        {
          // If no row matches, the name and status keep their current values.
          if (reader.Read())
          {
            Manufacturername = DBTools.ToString(reader["manufacturer"]);
            Status = DBTools.ToInt32(reader["status"]);
          }
        }
    }
  }

  public class Manufacturers : System.Collections.CollectionBase
  {

    public Manufacturers()
    {
      ShowAll = false;
    }

    public Manufacturer this[int index]
    {
      get { return (Manufacturer)List[index]; }
      set { List[index] = value; }
    }

    public bool ShowAll { get; set; }

    public void Add(Manufacturer manufacturer) { List.Add(manufacturer); }

    /// <summary>
    /// Rows are appended to items already held, so calling Load twice without clearing adds each
    /// manufacturer again.
    /// </summary>
    public void Load()
    {
      string sql;

      // With ShowAll false, the default, only rows with status 1 are read.
      if (ShowAll)
        sql= "select * from SHOP_MANUFACTURER";
      else
        sql = "select * from SHOP_MANUFACTURER where status=1";

      using (SqlDataReader reader = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, sql))
      {
        while (reader.Read())
        {
          Manufacturer manufacturer = new Manufacturer();
          manufacturer.ID = DBTools.ToInt32(reader["manufacturer_id"]);
          manufacturer.Manufacturername = DBTools.ToString(reader["manufacturer"]);
          manufacturer.Status = DBTools.ToInt32(reader["status"]);

          Add(manufacturer);
        }
      }
    }


  }
}
