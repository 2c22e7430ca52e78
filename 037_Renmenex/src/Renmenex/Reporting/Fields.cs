/*
 * Builds a list of Field descriptions for the columns a SELECT query would return, reading only
 * the schema. The list can be limited to columns whose names begin with FieldKeyWord, with that
 * keyword stripped from the label.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace Renmenex.Reporting
{
    [Serializable]
    public class Fields : List<Field>
    {

        #region Private Memebers

        private string mFieldword = string.Empty;

        #endregion

        #region Public Memebers

        public string FieldKeyWord
        {
            get { return mFieldword;}
            set { mFieldword = value; }
        }

        #endregion

        #region Load

        /// <summary>
        /// Each call clears the list first, then walks the reader's columns in order. FieldID is
        /// the list count before Add, so kept fields are numbered 0, 1, 2 with no gaps even when
        /// columns are skipped.
        /// </summary>
        public void Load(string SelectQry)
        {

            Clear();

            DataTable schemaTable;
            using (SqlDataReader rdr = SQLHelper.GetSchemaOnly(SelectQry))
            {
                schemaTable = rdr.GetSchemaTable();

                for (int item = 0; item < rdr.FieldCount; item++)
                {
                    string column_name = rdr.GetName(item);
                    Field field = new Field();
                    Type type = (Type)DB.GetType(schemaTable.Rows[item]["DataType"].ToString());

                    if (FieldKeyWord != string.Empty)
                    {
                        // With keyword "rpt_", columns rpt_Name, id and rpt_Total give two fields,
                        // with IDs 0 and 1 and labels Name and Total. Replace removes every
                        // occurrence of the keyword, not only the leading one.
                        if (column_name.Contains(mFieldword) && column_name.IndexOf(mFieldword) == 0)
                        {
                            field.FieldID = this.Count;
                            field.FieldName = column_name;
                            field.FieldLabel = column_name.Replace(mFieldword, string.Empty);
                            field.FieldType = type;
                            Add(field);
                        }
                    }
                    else
                    {
                        field.FieldID = this.Count;
                        field.FieldName = column_name;
                        field.FieldLabel = column_name;
                        field.FieldType = type;
                        Add(field);
                    }                    
                }
                rdr.Close();
            }
        }

        #endregion

    }
}
