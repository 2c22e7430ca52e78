/*
 * Maps one row that links a product to a specification code onto fields, and stores, reads and
 * deletes it through stored procedures. It also keeps each product's specifications numbered 1 to
 * n without gaps. _Save picks _Create or _Update by whether the key is above zero. Both send
 * fields through _FillParams, and _Create reads the new key back from an InputOutput parameter.
 * After every write, including _Delete, _UpdatePosition renumbers the product's rows with hide = 0
 * on a connection of its own. Reads fill fields through _FillFields and send __fk_language_id, so
 * it must be set first. The conn, cmd and reader fields are shared by every method, so calls on
 * one instance overwrite each other's handles.
 */
using System;
using System.Data;
using System.Linq;
using System.Data.SqlClient;

namespace Renmenex.Product
{
    public class Model_PROD_base_Product_Specification : ModelBase
    {
        #region - properties -


        /// <summary>
        /// Row key; zero or less means the row is not stored yet, which sends _Save to _Create.
        /// </summary>
        private int mPROD_base_Product_Specification_id;
        /// <summary>
        /// The product whose specification list _UpdatePosition renumbers after each write.
        /// </summary>
        private int mfk_PROD_base_Product_id;
        private int mfk_PROD_code_Specification_id;
        private bool mactive;
        /// <summary>
        /// The value set before a save decides where the row lands among the product's other rows;
        /// after _UpdatePosition runs, the stored value is the row's 1-based rank.
        /// </summary>
        private int mposition;
        /// <summary>
        /// Sent by _Read and _GetSpecificationByProductID but not by _FillParams, so it only
        /// affects which language the read results come in.
        /// </summary>
        private int mfk_language_id;
        /// <summary>
        /// This field, the next one and mfk_PROD_code_Specification_Type_id are filled only from
        /// read results; _FillParams sends none of them, so setting them changes nothing that is
        /// stored.
        /// </summary>
        private string mspecificationName;
        private string mspecificationTypeName;
        private int mfk_PROD_code_Specification_Type_id;
        public int __PROD_base_Product_Specification_id
        {
            get
            {
                return mPROD_base_Product_Specification_id;
            }
            set
            {
                mPROD_base_Product_Specification_id = value;
            }
        }
        public int __fk_PROD_base_Product_id
        {
            get
            {
                return mfk_PROD_base_Product_id;
            }
            set
            {
                mfk_PROD_base_Product_id = value;
            }
        }
        public int __fk_PROD_code_Specification_id
        {
            get
            {
                return mfk_PROD_code_Specification_id;
            }
            set
            {
                mfk_PROD_code_Specification_id = value;
            }
        }
        public bool __active
        {
            get
            {
                return mactive;
            }
            set
            {
                mactive = value;
            }
        }
        public int __fk_language_id
        {
            get
            {
                return mfk_language_id;
            }
            set
            {
                mfk_language_id = value;
            }
        }
        public int __position
        {
            get
            {
                return mposition;
            }
            set
            {
                mposition = value;
            }
        }
        public int __fk_PROD_code_Specification_Type_id
        {
            get
            {
                return mfk_PROD_code_Specification_Type_id;
            }
            set
            {
                mfk_PROD_code_Specification_Type_id = value;
            }
        }
        public string __specificationName
        {
            get
            {
                return mspecificationName;
            }
            set
            {
                mspecificationName = value;
            }
        }
        public string __specificationTypeName
        {
            get
            {
                return mspecificationTypeName;
            }
            set
            {
                mspecificationTypeName = value;
            }
        }


        #endregion

        /// <summary>
        ///     insert a new item
        /// </summary>
        /// <returns></returns>
        public bool _Create()
        {
            bool result = false;

            conn = DBManager.GetConnection();
            // _UpdatePosition assigns its own connection to the shared conn field and closes it,
            // so this local copy lets the finally block close the connection this method opened.
            var ownConn = conn;

            try
            {
                cmd = new SqlCommand("udsp_PROD_Insert_Product_Specification", conn);
                cmd.CommandType = CommandType.StoredProcedure;
                _FillParams(cmd);
                cmd.ExecuteNonQuery();


                // The insert procedure writes the new key into the InputOutput parameter; keeping
                // it makes a later _Save take the update path and tells _UpdatePosition which row
                // was added.
                __PROD_base_Product_Specification_id = Utility.ToInt32(cmd.Parameters["@PROD_base_Product_Specification_id"].Value);
                // The bool from this call is not used, so _Create reports the outcome of the
                // insert only.
                _UpdatePosition(mfk_PROD_base_Product_id,__PROD_base_Product_Specification_id);


                // Reached only when no step above threw; any exception goes to the empty catch and
                // leaves result false.
                result = true;

            }
            catch (Exception ex) { }
            finally
            {
                // This closes ownConn and not the field, because the field now points at the
                // connection _UpdatePosition already closed.
                if (ownConn != null && ownConn.State != ConnectionState.Closed) ownConn.Close();
            }

            return result;
        }
        /// <summary>
        ///     update an item
        /// </summary>
        /// <returns></returns>
        public bool _Update()
        {
            bool result = false;

            conn = DBManager.GetConnection();
            // This is kept for the same reason as in _Create: _UpdatePosition replaces the shared
            // conn field.
            var ownConn = conn;

            try
            {
                cmd = new SqlCommand("udsp_PROD_Update_Product_Specification", conn);
                cmd.CommandType = CommandType.StoredProcedure;
                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                // The updated row is passed as the changed row, so the other rows are compacted
                // first and the new __position is then placed among them.
                _UpdatePosition(mfk_PROD_base_Product_id, __PROD_base_Product_Specification_id);

                result = true;

            }
            catch (Exception ex) { }
            finally
            {
                if (ownConn != null && ownConn.State != ConnectionState.Closed) ownConn.Close();
            }

            return result;
        }
        /// <summary>
        ///     Load an item
        /// </summary>
        /// <param name="product_specification_id"></param>
        /// <returns></returns>
        public bool _Read(int product_specification_id)
        {
            // Stays false when the procedure returns no row or any step throws.
            bool result = false;

            try
            {
                //creates new db connection
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_Product_Specification", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    // The key comes from the argument, not from the field; _FillFields then
                    // overwrites mPROD_base_Product_Specification_id with the key in the returned
                    // row.
                    Utility.AddParam(cmd, "@PROD_base_Product_Specification_id", SqlDbType.Int, product_specification_id);
                    // If __fk_language_id was never set, 0 is sent.
                    Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, mfk_language_id);



                    reader = cmd.ExecuteReader();
                    // Only the first row is used; with no rows the fields keep their earlier
                    // values and the method returns false.
                    if (reader.HasRows)
                    {
                        reader.Read();
                        _FillFields(reader);
                        result = true;
                    }
                    // This normal-path close runs before the using block disposes cmd.
                    reader.Close();
                }

            }
            catch (Exception ex)
            {
                result = false;
            }
            finally
            {
                // This covers an exception between ExecuteReader and the close above; reader is a
                // shared field, so an already closed reader from an earlier call is skipped by the
                // IsClosed check.
                if (reader != null && !reader.IsClosed) reader.Close();
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
            }


            return result;
        }

        /// <summary>
        ///     load the specifications of a product to a datatable
        /// </summary>
        /// <returns></returns>
        public DataTable _GetSpecificationByProductID(int product_id)
        {
            // The table is created before the try, so callers always get a table, with no rows if
            // the call fails before Fill adds any.
            DataTable table = new DataTable();

            try
            {
                //creates new db connection
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_Product_Specification_By_Product_ID", conn))
                {
                    Utility.AddParam(cmd, "@product_id", SqlDbType.Int, product_id);
                    Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, mfk_language_id);
                    cmd.CommandType = CommandType.StoredProcedure;
                    // SqlDataAdapter.Fill opens a closed connection and closes it again, but
                    // leaves an open one open; the finally closes it in that case.
                    SqlDataAdapter sqlda = new SqlDataAdapter(cmd);
                    sqlda.Fill(table);

                }

            }
            catch (Exception ex)
            {
            }
            finally
            {
                // An exception never reaches the caller; the table is returned as it stands.
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
            }


            return table;
        }



        /// <summary>
        /// Delete an item
        /// </summary>
        /// <returns></returns>
        public bool _Delete()
        {
            bool result = false;

            conn = DBManager.GetConnection();
            // This is kept for the same reason as in _Create, since _UpdatePosition runs after the
            // delete.
            var ownConn = conn;

            try
            {
                cmd = new SqlCommand("udsp_PROD_Delete_Product_Specification", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                // The stored key is used, so the object must have been read or saved first; with 0
                // the procedure still runs with that value.
                Utility.AddParam(cmd, "@PROD_base_Product_Specification_id", SqlDbType.Int, mPROD_base_Product_Specification_id);
                Utility.AddParam(cmd, "@fk_Contact_Id_Modified", SqlDbType.Int, mfk_Contact_Id_Modified);


                cmd.ExecuteNonQuery();

                // The deleted row is passed as changed_id, so the first pass renumbers every other
                // visible row of the product from 1 and closes the gap; the second pass includes
                // the deleted row only if it still has hide = 0.
                _UpdatePosition(mfk_PROD_base_Product_id, __PROD_base_Product_Specification_id);

                result = true;

            }
            catch (Exception ex) { }
            finally
            {
                if (ownConn != null && ownConn.State != ConnectionState.Closed) ownConn.Close();
            }

            return result;
        }




        #region - private functions -

        private void _FillParams(SqlCommand cmd)
        {
            parameterizeCommonInfo();



            // InputOutput lets one parameter carry the existing key into the update procedure and
            // bring the generated key back from the insert procedure, where _Create reads it.
            Utility.AddParam(cmd, "@PROD_base_Product_Specification_id", SqlDbType.Int, ParameterDirection.InputOutput, mPROD_base_Product_Specification_id);
            Utility.AddParam(cmd, "@fk_PROD_base_Product_id", SqlDbType.Int, mfk_PROD_base_Product_id);
            Utility.AddParam(cmd, "@fk_PROD_code_Specification_id", SqlDbType.Int, mfk_PROD_code_Specification_id);
            // The caller's requested position; the final stored value is set afterwards by
            // _UpdatePosition.
            Utility.AddParam(cmd, "@position", SqlDbType.Int, mposition);
            Utility.AddParam(cmd, "@active", SqlDbType.Bit, mactive);




        }
        private void _FillFields(SqlDataReader reader)
        {
            readCommon();


            // These column names must be in the row the select procedure returns; a missing name
            // makes the reader indexer throw, which _Read turns into false.
            mPROD_base_Product_Specification_id = Utility.ToInt32(reader["PROD_base_Product_Specification_id"]);
            mfk_PROD_base_Product_id = Utility.ToInt32(reader["fk_PROD_base_Product_id"]);
            mfk_PROD_code_Specification_id = Utility.ToInt32(reader["fk_PROD_code_Specification_id"]);
            mposition = Utility.ToInt32(reader["position"]);
            mactive = Utility.ToBoolean(reader["active"]);
            mspecificationName = Utility.ToString(reader["specificationName"]);
            mspecificationTypeName = Utility.ToString(reader["specificationTypeName"]);
            mfk_PROD_code_Specification_Type_id = Utility.ToInt32(reader["fk_PROD_code_Specification_Type_id"]);
            

        }
        #endregion

        public bool _Save()
        {
            // A fresh object has key 0 and is inserted; after _Create stores the returned key, for
            // example 15, the next _Save on the same object updates row 15.
            if (mPROD_base_Product_Specification_id > 0)
            {
                return _Update();
            }
            else
            {
                return _Create();
            }
        }

        /// <summary>
        /// Renumbers the product's rows with hide = 0 in two passes sent as one batch. The first
        /// pass leaves changed_id out and ranks the rest by position, with older date_Modified
        /// first on ties, removing gaps and duplicates. The second pass ranks every row again with
        /// changed_id included, and ties on position go to the more recently modified row. Example:
        /// A=1, B=2, C=3, and X is saved with position 2. Pass one keeps A=1, B=2, C=3; pass two
        /// gives A=1, X=2, B=3, C=4 when X has the later date_Modified.
        /// </summary>
        public bool _UpdatePosition(int product_id, int changed_id)
        {
            bool result = false;
            // A row saved with position 0, which a new instance has unless set, sorts ahead of
            // every row at 1 or above in the second pass and becomes number 1.
            string query = @"
update 
PROD_base_Product_Specification

set position = num
from PROD_base_Product_Specification d1
inner join 
(
select 
PROD_base_Product_Specification_id,
position,
row_number() over (order by position asc, date_Modified asc) as num

from PROD_base_Product_Specification
where 
    hide = 0 and fk_PROD_base_Product_id=@fk_PROD_base_Product_id
    and PROD_base_Product_Specification_id <> @changed_id
) as d2

on d1.PROD_base_Product_Specification_id = d2.PROD_base_Product_Specification_id


update 
PROD_base_Product_Specification

set position = num
from PROD_base_Product_Specification d1
inner join 
(
select 
PROD_base_Product_Specification_id,
position,
row_number() over (order by position asc, date_Modified desc) as num

from PROD_base_Product_Specification
where 
    hide = 0 and fk_PROD_base_Product_id=@fk_PROD_base_Product_id
) as d2

on d1.PROD_base_Product_Specification_id = d2.PROD_base_Product_Specification_id


";
            // This overwrites the shared conn field; the three write methods keep their own copy
            // so they still close the connection they opened.
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand(query, conn);
                Utility.AddParam(cmd, "@fk_PROD_base_Product_id", SqlDbType.Int, product_id);
                Utility.AddParam(cmd, "@changed_id", SqlDbType.Int, changed_id);


                cmd.ExecuteNonQuery();

                result = true;

            }
            catch (Exception ex) { }
            finally
            {
                // Closes only the connection opened here; on failure the method returns false and
                // the caller carries on.
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
            }

            return result;
        }
    }
}
