/*
 * Loads customer installations, support areas and responsibility entries into List<T> subclasses,
 * and reads the first row of any query into name, type and value triples. The list classes clear
 * themselves, call SQLHelper.ExecuteReader and copy columns into small holder classes. Supporters
 * always puts a placeholder with id -1 ahead of the real rows; Support_Areas does so only when
 * loaded through LoadWithEmpty. DBList_Entry keeps one TableSchema per result column and exposes
 * them through a case-insensitive name indexer, which works only after Load has run.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Data.SqlClient;
using System.Data;

namespace Renmenex.CUManager
{

    /// <summary>
    /// Plain get/set holder for a class-property link: ids, name, inheritance mode, language type
    /// and position.
    /// </summary>
    public class Property
    {
        private int _classpropID;
        private int _propertyID;
        private int _position;
        private int _inheritancemode;
        private int _langtype;
        private string _propertyname;

        public int ClassPropertyID
        {
            set { _classpropID = value; }
            get { return _classpropID; }
        }

        public int PropertyID
        {
            set { _propertyID = value; }
            get { return _propertyID; }
        }

        public string PropertyName
        {
            set { _propertyname = value; }
            get { return _propertyname; }
        }

        public int InheritanceMode
        {
            set { _inheritancemode = value; }
            get { return _inheritancemode; }
        }

        public int LanguageType
        {
            set { _langtype = value; }
            get { return _langtype; }
        }

        public int Position
        {
            set { _position = value; }
            get { return _position; }
        }

    }

    /// <summary>
    /// Holds one TableSchema for each column of a query's first row.
    /// </summary>
    public class DBList_Entry
    {
        private List<TableSchema> mTableSchema;
        public List<TableSchema> TableSchemaInfo
        {
            get { return mTableSchema; }
            set { mTableSchema = value; }
        }

        /// <summary>
        /// Matches names case-insensitively after trimming the argument, so this[" cuurl "] finds
        /// column "CUURL"; stored names are not trimmed. Returns the first match or null.
        /// TableSchemaInfo is null until Load or the setter runs, so indexing earlier throws.
        /// </summary>
        public TableSchema this[string fieldname]
        {
            get
            {
                TableSchema schema = null;

                foreach (TableSchema info in TableSchemaInfo)
                {
                    if (info.FieldName.ToLower() == fieldname.Trim().ToLower())
                    {
                        schema = info;
                        break;
                    }
                }

                return schema;
            }
        }

        /// <summary>
        /// Replaces any earlier columns. Only the first row is read. Column names and types are
        /// still recorded when the query returns no rows, and each value is then DBNull.Value.
        /// </summary>
        public void Load(string Constr, string SQL, SqlParameter[] param)
        {
            mTableSchema = new List<TableSchema>();

            SqlDataReader reader;

            using (reader = SQLHelper.ExecuteReader(Constr, SQL, param))
            {
                bool hasRow = reader.Read();

                for (int i = 0; i < reader.FieldCount; i++)
                {
                    TableSchema schema = new TableSchema();
                    schema.FieldName = reader.GetName(i);
                    schema.FieldType = reader.GetFieldType(i);
                    schema.FieldValue = hasRow ? reader[i] : DBNull.Value;

                    // The CUURL value becomes an HTML link that uses it as both href and text, so
                    // "x" becomes an anchor pointing at x that shows x. When there is no row,
                    // DBNull becomes empty text in the concatenation.
                    if (schema.FieldName == "CUURL")
                    {
                        schema.FieldValue = "<a href = " + schema.FieldValue + " target = \"blank\">" + schema.FieldValue + "</a>";
                    }

                    TableSchemaInfo.Add(schema);
                }
            }

            reader.Close();
        }
    }

    /// <summary>
    /// One result column: its name, the .NET type from GetFieldType and the value read from the
    /// first row.
    /// </summary>
    public class TableSchema
    {
        private string mFieldName;
        public string FieldName
        {
            get { return mFieldName; }
            set { mFieldName = value; }
        }

        private Type mFieldType;
        public Type FieldType
        {
            get { return mFieldType; }
            set { mFieldType = value; }
        }

        private object mFieldValue;
        public object FieldValue
        {
            get { return mFieldValue; }
            set { mFieldValue = value; }
        }
    }

    /// <summary>
    /// List of customer installations read from dbo.DBList, sorted by customer name.
    /// </summary>
    public class Installation_Customers : List<Installation_Customer>
    {
        private string SQL = "SELECT * FROM dbo.DBList ORDER BY Customer";
       
        /// <summary>
        /// Unlike the other loaders, this one uses the single-argument ExecuteReader, so it reads
        /// through DB.CUStatsConStr. Each customer's ConnectionString comes from DB.GetConStr
        /// applied to its DBName.
        /// </summary>
        public void Load()
        {
            Clear();

            SqlDataReader reader;

            using (reader = SQLHelper.ExecuteReader(SQL))
            {
                while (reader.Read())
                {
                    Installation_Customer customer = new Installation_Customer();
                    customer.CustomerName = DB.ToString(reader["Customer"]);
                    customer.DBID = DB.ToInt32(reader["DBID"]);
                    customer.DBName = DB.ToString(reader["DBName"]);
                    customer.CUURL = DB.ToString(reader["CUURL"]);
                    customer.ConnectionString = DB.GetConStr(customer.DBName);
                    Add(customer);
                }
            }

            reader.Close();
        }

        /// <summary>
        /// Returns the first loaded customer with that DBID, or null.
        /// </summary>
        public Installation_Customer GetCustomer(int dbid)
        {
            foreach (Installation_Customer customer in this)
            {
                if (customer.DBID == dbid)
                {
                    return customer;
                }
            }

            return null;
        }
    }

    public class Support_Areas : List<Support_Area>
    {
        /// <summary>
        /// One-shot flag set by LoadWithEmpty. Load consumes it and resets it, so a later plain
        /// Load adds no placeholder.
        /// </summary>
        private bool mAddBlank;

        public void Load()
        {
            Clear();

            string SQL = "SELECT area_id, label, created FROM SUPPORT_AREA ORDER BY area_id";

            using (SqlDataReader reader = SQLHelper.ExecuteReader(DB.RenmenexComConStr, SQL))
            {
                // The placeholder is added only after the query has run. If ExecuteReader throws,
                // the flag stays set and the next Load still adds the placeholder.
                if (mAddBlank)
                {
                    Support_Area blankArea = new Support_Area();
                    blankArea.AreaID = -1;
                    blankArea.AreaLabel = "Alle";
                    Add(blankArea);
                    mAddBlank = false;
                }

                while (reader.Read())
                {
                    Support_Area area = new Support_Area();
                    area.AreaID = DB.ToInt32(reader["area_id"]);
                    area.AreaLabel = DB.ToString(reader["label"]);
                    area.DateCreated = DB.ToDateTime(reader["created"]);
                    Add(area);
                }

                reader.Close();
            }
        }

        public void LoadWithEmpty()
        {
            mAddBlank = true;
            Load();
        }
    }

    /// <summary>
    /// List of responsibility entries that always starts with a placeholder.
    /// </summary>
    public class Supporters : List<Supporter>
    {
        public void Load()
        {
            Clear();

            // Rows come ordered by name, then id, then active flag.
            string SQL = "SELECT responsibility_typ_id, name, active FROM dbo.RESPONSIBILITY_TYP ORDER BY name, responsibility_typ_id, active";

            using (SqlDataReader reader = SQLHelper.ExecuteReader(DB.RenmenexComConStr, SQL))
            {

                // A placeholder with id -1 and a null Name goes first on every Load, so Count is
                // the row count plus one.
                Supporter blankSupporter = new Supporter();
                blankSupporter.ResponsibilityTypeID = -1;
                Add(blankSupporter);
                
                while (reader.Read())
                {
                    Supporter supporter = new Supporter();
                    supporter.ResponsibilityTypeID = DB.ToInt32(reader["responsibility_typ_id"]);
                    supporter.Name = DB.ToString(reader["name"]);
                    supporter.Active = DB.ToBoolean(reader["active"]);
                    Add(supporter);
                }

                reader.Close();
            }
        }
    }

    /// <summary>
    /// Holder for one RESPONSIBILITY_TYP row: its id, name and active flag.
    /// </summary>
    public class Supporter
    {
        private int mResponsibilityTypeID;
        public int ResponsibilityTypeID
        {
            get { return mResponsibilityTypeID; }
            set { mResponsibilityTypeID = value; }
        }

        private string mName;
        public string Name
        {
            get { return mName; }
            set { mName = value; }
        }

        private bool mActive;
        public bool Active
        {
            get { return mActive; }
            set { mActive = value; }
        }

    }
}
