/*
 * Serves the contact selection screens with lookup data read through DB.GetDataset and
 * DB.GetReader: condition fields and the functions allowed for each field type, dropdown values
 * from lookup tables, and the categories, topics, newsletter outboxes, templates, newsletters and
 * links tied to a selection definition. Most methods run one parameterised query and hand back the
 * first result table, or null when no DataSet or no table comes back. GetLink and
 * GetAllDefinitionLinks return an empty table instead and then relabel rows from a newsletter's
 * profile field. GetContacts and GetConditions flatten stored-procedure rows into delimited
 * strings. Every method is static and keeps no state between calls.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Text.RegularExpressions;
using Renmenex.ContentUpdate;

namespace Renmenex.Contact
{
    /// <summary>
    /// Has no fields. Each method opens its own dataset or reader, so callers may use the methods
    /// in any order and need no instance.
    /// </summary>
    public class Condition
    {
        #region Functions

        /// <summary>
        /// return all SelectionFieldTypes From DB
        /// </summary>
        public static DataTable GetFields(int language_id)
        {
            // Joins each active condition field to its language-specific name and its field type,
            // and orders the fields by position. The trimmed tableName_DropdownValue names the
            // lookup table that the two-argument GetData can later be given. Types whose TypeName
            // contains 'Category_' or 'Newsletter_' anywhere are left out, because
            // GetCategoriesField and GetNewsletterField list those fields separately.
            DataSet ds = DB.GetDataset(
                                "select _CUB_sys_ConditionField_id, ISNULL(name, '') name, fk_CUB_sys_ConditionFieldType_id, ISNULL(TypeName, '') TypeName, ltrim(RTRIM(ISNULL(tableName_DropdownValue,''))) tableName_DropdownValue \r\n" +
                                "            from _CUB_sys_ConditionField inner join \r\n" +
                                "            _CUB_sys_ConditionField_Name on _CUB_sys_ConditionField._CUB_sys_ConditionField_id = _CUB_sys_ConditionField_Name.fk_CUB_sys_ConditionField_id inner join \r\n" +
                                "            _CUB_sys_ConditionFieldType on _CUB_sys_ConditionFieldType._CUB_sys_ConditionFieldType_id = _CUB_sys_ConditionField.fk_CUB_sys_ConditionFieldType_id \r\n" +
                                "            where fk_CUB_Languages_id = @language and _CUB_sys_ConditionField.status = '1' \r\n" +
                                "            and fk_CUB_sys_ConditionFieldType_id in (select _CUB_sys_ConditionFieldType_id from _CUB_sys_ConditionFieldType \r\n" +
                                "            where CHARINDEX('Category_', TypeName) = 0  and  CHARINDEX('Newsletter_', TypeName) = 0) \r\n" +
                                "            order by position asc ",
                                new SqlParameter("@language", language_id));

            return ((ds == null || ds.Tables.Count <= 0) ? null : ds.Tables[0]);
        }

        /// <summary>
        /// return all SelectionFunctions Based On FieldType From DB 
        /// </summary>
        public static DataTable GetFunctions(int conditionFieldType_id, int language_id)
        {
            // Returns the functions for one field type through the relation table. Both the
            // function and the relation row must have status '1', and the function name must exist
            // for the requested language, because of the inner join. A type with no active
            // relations gives an empty table, not null.
            DataSet ds = DB.GetDataset(
                                "select _CUB_sys_ConditionFunction_id, ISNULL(FunctionName, '') FunctionName \r\n" +
                                "            from _CUB_sys_ConditionFunction inner join \r\n" +
                                "            _CUB_sys_ConditionFunction_Name on _CUB_sys_ConditionFunction_id = _CUB_sys_ConditionFunction_Name.fk_CUB_sys_ConditionFunction_id inner join \r\n" +
                                "            _CUB_sys_ConditionFieldFunctionRelation on _CUB_sys_ConditionFieldFunctionRelation.fk_CUB_sys_ConditionFunction_id = _CUB_sys_ConditionFunction_id \r\n" +
                                "            where _CUB_sys_ConditionFieldFunctionRelation.fk_CUB_sys_ConditionFieldType_id = @id and fk_CUB_Languages_id = @language and \r\n" +
                                "            _CUB_sys_ConditionFunction.status = '1' and _CUB_sys_ConditionFieldFunctionRelation.status = '1' ", new SqlParameter("@id", conditionFieldType_id), new SqlParameter("@language", language_id));

            return ((ds == null || ds.Tables.Count <= 0) ? null : ds.Tables[0]);
        }

        /// <summary>
        /// The regex accepts a letter or underscore first, then letters, digits, underscores or
        /// dots. For example, 'NL_TITLE' and 'dbo.NL_TITLE' pass, while 'NL TITLE', '1abc' and ''
        /// fail. A null string fails the IsNullOrEmpty check before the regex runs.
        /// </summary>
        private static bool IsSafeIdentifier(string identifier)
        {
            return !string.IsNullOrEmpty(identifier) && Regex.IsMatch(identifier, @"^[A-Za-z_][A-Za-z0-9_\.]*$");
        }

        /// <summary>
        /// return Table Data From DB
        /// </summary>
        public static DataTable GetData(string tableName, string textField, string valueField, int language_id)
        {
            // The three names are placed straight into the SQL text, because identifiers cannot be
            // passed as SqlParameters. The method therefore returns null before building any SQL
            // unless all three match IsSafeIdentifier.
            if (!IsSafeIdentifier(tableName) || !IsSafeIdentifier(textField) || !IsSafeIdentifier(valueField))
                return null;

            // The format puts valueField at {0}, textField at {1} in two places and tableName at
            // {2}. The target table must have fk_language_id and status columns. Rows whose text
            // is NULL or only blanks are dropped, and the returned name is trimmed.
            string sql = string.Format(
                                "select {0} as id, ltrim(rtrim(isnull({1},''))) as name from {2} where fk_language_id = @language and LTRIM(rtrim(ISNULL({1}, ''))) <> '' and status = '1' ",
                                valueField, textField, tableName);

            // Only the language id is bound as a parameter. The result always has the two columns
            // id and name, so dropdowns can bind to it the same way for any table.
            DataSet ds = DB.GetDataset(sql, new SqlParameter("@language", language_id));

            return ((ds == null || ds.Tables.Count <= 0) ? null : ds.Tables[0]);
        }

        /// <summary>
        /// Maps a lookup table name, as stored in tableName_DropdownValue, to the query for that
        /// table; the name is compared ignoring case. The first group writes its own SQL, because
        /// each table uses different column names and filters such as visible or active. The second
        /// group hands off to the three-argument overload with fixed column names. A null tableName
        /// throws on the first Equals call.
        /// </summary>
        public static DataTable GetData(string tableName, int language_id)
        {
            string sql = string.Empty;

            // The inline queries apply ISNULL to the name but, unlike the three-argument overload,
            // do not trim it. Their filter, however, still drops blank names.
            if (tableName.Equals("NL_CONTACTTYPE", StringComparison.OrdinalIgnoreCase))
                sql =
                    "select contact_type_id as id, ISNULL(type, '') as name from NL_CONTACTTYPE where fk_language_id = @language and LTRIM(rtrim(ISNULL(type, ''))) <> '' ";

            else if (tableName.Equals("NL_COUNTRY", StringComparison.OrdinalIgnoreCase))
                sql =
                    "select country_id as id, ISNULL(country,'') as name from NL_COUNTRY where fk_language_id = @language and LTRIM(rtrim(ISNULL(country, ''))) <> '' and visible = '1' ";

            else if (tableName.Equals("LANGUAGE", StringComparison.OrdinalIgnoreCase))
                sql =
                    "select language_id as id, ISNULL(name, '') as name from LANGUAGE where LTRIM(rtrim(ISNULL(name, ''))) <> '' and active = '1' ";
            
            else if (tableName.Equals("NL_EMPLOYEES", StringComparison.OrdinalIgnoreCase))
                sql =
                    "select employees_id as id, ISNULL(employees, '') as name from NL_EMPLOYEES where LTRIM(rtrim(ISNULL(employees, ''))) <> '' ";

            else if (tableName.Equals("NL_CONTACTSTATUS", StringComparison.OrdinalIgnoreCase))
                sql =
                    "select contactstatus_id as id, ISNULL(contactstatus, '') as name from NL_CONTACTSTATUS where fk_language_id = @language and LTRIM(rtrim(ISNULL(contactstatus, ''))) <> '' ";

            else if (tableName.Equals("NL_MAILFORMAT", StringComparison.OrdinalIgnoreCase))
                sql =
                    "select mailformat_id as id, ISNULL(mailformat, '') as name from NL_MAILFORMAT where LTRIM(rtrim(ISNULL(mailformat, ''))) <> '' and visible = '1' ";
            
            else if (tableName.Equals("NL_DELIVERY_STATUS", StringComparison.OrdinalIgnoreCase))
                sql =
                    "select status_id as id, ISNULL(status_value, '') as name from NL_DELIVERY_STATUS where fk_language_id = @language and LTRIM(rtrim(ISNULL(status_value, ''))) <> '' and status = '1' ";
            
            else if (tableName.Equals("NL_SALUTATION", StringComparison.OrdinalIgnoreCase))
                return GetData("NL_SALUTATION", "salutation", "salutation_id", language_id);
            
            else if (tableName.Equals("NL_TITLE", StringComparison.OrdinalIgnoreCase))
                return GetData("NL_TITLE", "title", "title_id", language_id);
            
            else if (tableName.Equals("NL_REGION", StringComparison.OrdinalIgnoreCase))
                return GetData("NL_REGION", "region", "region_id", language_id);

            else if (tableName.Equals("NL_SEX", StringComparison.OrdinalIgnoreCase))
                return GetData("NL_SEX", "sex", "sex_id", language_id);

            else if (tableName.Equals("NL_MARITALSTATUS", StringComparison.OrdinalIgnoreCase))
                return GetData("NL_MARITALSTATUS", "marital_status", "marital_status_id", language_id);

            else if (tableName.Equals("NL_POSITION", StringComparison.OrdinalIgnoreCase))
                return GetData("NL_POSITION", "position_name", "position_id", language_id);

            else if (tableName.Equals("NL_JOB", StringComparison.OrdinalIgnoreCase))
                return GetData("NL_JOB", "job", "job_id", language_id);
            
            else if(tableName.Equals("NL_BRANCH", StringComparison.OrdinalIgnoreCase))
                return GetData("NL_BRANCH", "branch", "branch_id", language_id);

            else if (tableName.Equals("NL_DEPARTEMENT", StringComparison.OrdinalIgnoreCase))
                return GetData("NL_DEPARTEMENT", "departement", "departement_id", language_id);

            else if (tableName.Equals("NL_SUPPLEMENT1", StringComparison.OrdinalIgnoreCase))
                return GetData("NL_SUPPLEMENT1", "supplement", "supplement_id", language_id);

            else if (tableName.Equals("NL_SUPPLEMENT2", StringComparison.OrdinalIgnoreCase))
                return GetData("NL_SUPPLEMENT2", "supplement", "supplement_id", language_id);

            else if (tableName.Equals("NL_SUPPLEMENT3", StringComparison.OrdinalIgnoreCase))
                return GetData("NL_SUPPLEMENT3", "supplement", "supplement_id", language_id);

            else if (tableName.Equals("NL_SUPPLEMENT4", StringComparison.OrdinalIgnoreCase))
                return GetData("NL_SUPPLEMENT4", "supplement", "supplement_id", language_id);

            else if (tableName.Equals("NL_INVESTORTYPE", StringComparison.OrdinalIgnoreCase))
                return GetData("NL_INVESTORTYPE", "investorType", "investorType_Id", language_id);
            
            // Any table name not in the list leaves sql empty, so no query runs and the method
            // returns null. Callers see the same null they would get from a failed query.
            DataSet ds = null;
            if (sql.Length > 0)
            {
                ds = DB.GetDataset(sql, new SqlParameter("@language", language_id));
            }
            
            return ((ds == null || ds.Tables.Count <= 0) ? null : ds.Tables[0]);
        }

        /// <summary>
        /// return Contacts List 
        /// </summary>
        public static string GetContacts(int obj_id)
        {
            // Builds one string in the form id$contact_id$surname$firstname$email, one record per
            // contact, with records joined by '|'. For example, rows (4,17,Doe,Ann,a@x) and
            // (5,18,Roe,Bo,b@x) give "4$17$Doe$Ann$a@x|5$18$Roe$Bo$b@x". No rows give "".
            string rs = "";
            SqlDataReader reader = null;
            try
            {
                // The stored procedure is called with the object id only. The reader must return
                // the columns OBJ_Allocation_id, contact_id, surname, firstname and email, or
                // GetOrdinal throws.
                reader = DB.GetReader("udsp_GetContact_OBJ_Allocation", new SqlParameter("@fk_obj_id", obj_id));
                int _id = 0;
                int _contact_id = 0;
                string _surname = "";
                string _firstname = "";
                string _email = "";
                while (reader.Read())
                {
                    _id = reader.GetInt32(reader.GetOrdinal("OBJ_Allocation_id"));
                    _contact_id = reader.GetInt32(reader.GetOrdinal("contact_id"));
                    // GetString and GetInt32 throw on a database NULL. Such a row ends the loop
                    // with an exception, which is rethrown after the finally block closes the
                    // reader.
                    _surname = reader.GetString(reader.GetOrdinal("surname"));
                    _firstname = reader.GetString(reader.GetOrdinal("firstname"));
                    _email = reader.GetString(reader.GetOrdinal("email"));
                    // The first record gets no leading separator. Once rs is non-empty, every
                    // later record is prefixed with '|'. A record can never be empty, since it
                    // always holds at least the '$' signs.
                    if (string.IsNullOrEmpty(rs))
                    {
                        rs = string.Format("{0}${1}${2}${3}${4}",
                                           _id,
                                           _contact_id,
                                           _surname,
                                           _firstname,
                                           _email);
                    }
                    else
                    {
                        rs += string.Format("|{0}${1}${2}${3}${4}",
                                           _id,
                                           _contact_id,
                                           _surname,
                                           _firstname,
                                           _email);
                    }
                }
            }
            catch (Exception)
            {
                // The exception is rethrown unchanged. The block exists only so that the finally
                // below closes the reader on both the success path and the failure path.
                throw;
            }
            finally
            {
                // The reader stays null if DB.GetReader threw, so it is checked before Close.
                if (reader != null)
                {
                    reader.Close();
                }
            }
            return rs;
        }

        /// <summary>
        /// return Condidtion values
        /// </summary>
        public static string GetConditions(int obj_id)
        {
            // Encodes each condition as id#field_id#function_id#value. Conditions that follow each
            // other with the same groupNumber are joined by '$', and a change of group starts a
            // new segment after '|'. For example, rows (1,5,2,'a',g1), (2,6,3,'b',g1) and
            // (3,7,2,'c',g2) give "1#5#2#a$2#6#3#b|3#7#2#c".
            string rs = "";
            SqlDataReader reader = null;
            try
            {
                reader = DB.GetReader("udsp_GetCondition_OBJ_Allocation", new SqlParameter("@fk_obj_id", obj_id));
                int _id = 0;
                int _condition_field_id = 0;
                int _condition_function_id = 0;
                string _condition_value = "";
                int _gr_number = 0;
                // _tmp_gn holds the group number of the previous row. It is set only from data, so
                // its initial 0 is never compared against.
                int _tmp_gn = 0;
                string _tmp_val = null;
                while (reader.Read())
                {
                    _id = reader.GetInt32(reader.GetOrdinal("OBJ_Allocation_id"));
                    _condition_field_id = reader.GetInt32(reader.GetOrdinal("fk_CUB_sys_ConditionField_id"));
                    _condition_function_id = reader.GetInt32(reader.GetOrdinal("fk_CUB_sys_ConditionFunction_id"));
                    _condition_value = reader.GetString(reader.GetOrdinal("ConditionValue"));
                    _gr_number = reader.GetInt32(reader.GetOrdinal("groupNumber"));
                    _tmp_val = string.Format("{0}#{1}#{2}#{3}",
                                             _id,
                                             _condition_field_id,
                                             _condition_function_id,
                                             _condition_value);
                    if (string.IsNullOrEmpty(rs))
                    {
                        // The first row fixes the current group. Using rs being empty as the
                        // first-row test works because a record always contains '#', so rs is
                        // never empty after the first row.
                        _tmp_gn = _gr_number;
                        rs = _tmp_val;
                    }
                    else
                    {
                        // Only neighbouring rows are compared. If the procedure returns group 1,
                        // then 2, then 1 again, the result has three segments, so the row order
                        // from udsp_GetCondition_OBJ_Allocation decides the grouping.
                        if (_tmp_gn == _gr_number)
                        {
                            rs += string.Format("${0}", _tmp_val);
                        }
                        else
                        {
                            _tmp_gn = _gr_number;
                            // A new group starts with '|'. The '$' joins inside a group and '#'
                            // separates fields within one condition, so a caller can split the
                            // string in that order. This only holds if ConditionValue itself
                            // contains none of these characters.
                            rs += string.Format("|{0}", _tmp_val);
                        }
                    }
                }
            }
            catch
            {
                throw;
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                }
            }
            return rs;
        }

        /// <summary>
        /// return all SelectionFieldTypes From Selection Defination
        /// </summary>
        public static DataTable GetFieldsBySelectionDefination(int selectionDefination_id, int selectionFieldType, int language_id)
        {
            // Lists the condition fields chosen in one selection definition for one
            // selectionfield_type, leaving out detail rows that are hidden or have a status other
            // than 1. The value column packs field id, type id, TypeName and lookup table name
            // with '|'. For example, field 12, type 3, TypeName 'Text' and no table give
            // "12|3|Text|".
            string strSql = @"
            SELECT     _CUB_sys_ConditionField_Name.name, _CUB_sys_ConditionField._CUB_sys_ConditionField_id,  
                                  _CUB_sys_ConditionFieldType._CUB_sys_ConditionFieldType_id, _CUB_sys_ConditionFieldType.TypeName, 
                                  (
            						convert(nvarchar(20),_CUB_sys_ConditionField._CUB_sys_ConditionField_id) + '|' + 
            						convert(nvarchar(20),_CUB_sys_ConditionFieldType._CUB_sys_ConditionFieldType_id)+ '|' + 
            						_CUB_sys_ConditionFieldType.TypeName + '|' + 
            						ISNULL(_CUB_sys_ConditionField.tableName_DropdownValue,'')
                                  ) as value 
            FROM         _CUB_sys_ConditionField INNER JOIN 
                                  _CUB_sys_ConditionFieldType ON  
                                  _CUB_sys_ConditionField.fk_CUB_sys_ConditionFieldType_id = _CUB_sys_ConditionFieldType._CUB_sys_ConditionFieldType_id INNER JOIN 
                                  _CUB_sys_ConditionField_Name ON  
                                  _CUB_sys_ConditionField._CUB_sys_ConditionField_id = _CUB_sys_ConditionField_Name.fk_CUB_sys_ConditionField_id INNER JOIN 
                                  NL_SELECTION_DEFINITION_DETAIL ON  
                                  _CUB_sys_ConditionField._CUB_sys_ConditionField_id = NL_SELECTION_DEFINITION_DETAIL.fk_CUB_sys_ConditionField_id 
            WHERE     (NL_SELECTION_DEFINITION_DETAIL.selectionfield_type = @selectionFieldType) AND (_CUB_sys_ConditionField_Name.fk_CUB_Languages_id = @language) AND  
                                  (NL_SELECTION_DEFINITION_DETAIL.status = 1) AND (NL_SELECTION_DEFINITION_DETAIL.hide = 0) AND  
                                  (NL_SELECTION_DEFINITION_DETAIL.fk_nl_selection_definition_id = @selectionDefination_id) ";

            // The parameter order does not matter, because SqlClient binds SqlParameters by name.
            DataSet ds = DB.GetDataset(strSql,
                                      new SqlParameter("@selectionDefination_id", selectionDefination_id),
                                        new SqlParameter("@selectionFieldType", selectionFieldType),
                                      new SqlParameter("@language", language_id));
            return ((ds == null || ds.Tables.Count <= 0) ? null : ds.Tables[0]);
        }

        /// <summary>
        /// Get Selected Categories By Defination ID
        /// </summary>
        public static DataTable GetCategories(int language_id, int definitionID)
        {
            // DISTINCT collapses categories that are referenced by several detail rows of the
            // definition. fk_language_id is not qualified with a table name, so it is resolved
            // against whichever joined table has that column.
            string strSql = @"
            SELECT distinct categories_id, categories 
            FROM NL_CATEGORIES inner join NL_SELECTION_DEFINITION_DETAIL on NL_CATEGORIES.categories_id = NL_SELECTION_DEFINITION_DETAIL.fk_categories_id 
            WHERE NL_CATEGORIES.status = 1 AND fk_language_id = @language and NL_SELECTION_DEFINITION_DETAIL.status = 1 and 
            NL_SELECTION_DEFINITION_DETAIL.hide = 0 and NL_SELECTION_DEFINITION_DETAIL.fk_nl_selection_definition_id = @selection_definition_id 
            ORDER BY categories	";

            DataSet ds = DB.GetDataset(strSql, new SqlParameter("@language", language_id), new SqlParameter("@selection_definition_id", definitionID));
            return ((ds == null || ds.Tables.Count <= 0) ? null : ds.Tables[0]);
        }

        /// <summary>
        /// Get Selected TOpics By Categories ID
        /// </summary>
        public static DataTable GetCatTopics(int categories_id, int language_id, int selDefinitionID)
        {
            // Returns the topics of one category that are also referenced by active, visible
            // detail rows of selectionfield_type 2 in the definition. The UNION adds a (0, '')
            // row, and since '' sorts before any other text, that blank entry comes first. UNION
            // also removes duplicate rows.
            string strSql = @"
            SELECT [NL_CATEGORIES_TOPICS].categories_topics_id ,topics 
            FROM [NL_CATEGORIES_TOPICS] INNER JOIN NL_TOPICS 
            ON [NL_CATEGORIES_TOPICS].fk_topics_id = NL_TOPICS.topics_id 
            WHERE [status]=1 AND NL_TOPICS.fk_language_id=@language 
            AND [NL_CATEGORIES_TOPICS].fk_categories_id = @categories_id 
            AND NL_CATEGORIES_TOPICS.categories_topics_id in (select fk_categories_topics_id from NL_SELECTION_DEFINITION_DETAIL 
            where selectionfield_type = 2 and fk_nl_selection_definition_id = @selection_definition_id and status = 1 and hide = 0 ) 
            Union Select 0 as categories_topics_id, '' as topics 
            Order by topics ";

            // The query references no NL_SELECTION_DEFINITION_DETAIL columns outside the subquery,
            // so the category and language filters apply to the topic link and topic tables only.
            DataSet ds = DB.GetDataset(strSql, new SqlParameter("@categories_id", categories_id), new SqlParameter("@language", language_id),
                new SqlParameter("@selection_definition_id", selDefinitionID));
        
            return ((ds == null || ds.Tables.Count <= 0) ? null : ds.Tables[0]);
        }

        /// <summary>
        /// return all SelectionFieldTypes From DB Based on the category id
        /// </summary>
        public static DataTable GetCategoriesField(int language_id)
        {
            // The value column is built like the one in GetFieldsBySelectionDefination, but with
            // 'Category_' removed from TypeName. For example, field 8, type 4, 'Category_Topic'
            // and table 'NL_TOPICS' give "8|4|Topic|NL_TOPICS".
            System.Text.StringBuilder strSql = new System.Text.StringBuilder();
            strSql.Append("SELECT     _CUB_sys_ConditionField_Name.name, _CUB_sys_ConditionField._CUB_sys_ConditionField_id,   ");
            strSql.Append("                      _CUB_sys_ConditionFieldType._CUB_sys_ConditionFieldType_id, _CUB_sys_ConditionFieldType.TypeName,  ");
            strSql.Append("                      ( ");
            strSql.Append("						convert(nvarchar(20),_CUB_sys_ConditionField._CUB_sys_ConditionField_id) + '|' +  ");
            strSql.Append("						convert(nvarchar(20),_CUB_sys_ConditionFieldType._CUB_sys_ConditionFieldType_id)+ '|' +  ");
            strSql.Append("						replace(_CUB_sys_ConditionFieldType.TypeName,'Category_','') + '|' +  ");
            strSql.Append("						ISNULL(_CUB_sys_ConditionField.tableName_DropdownValue,'') ");
            strSql.Append("                      ) as value  ");
            strSql.Append("FROM         _CUB_sys_ConditionField INNER JOIN  ");
            strSql.Append("                      _CUB_sys_ConditionFieldType ON   ");
            strSql.Append("                      _CUB_sys_ConditionField.fk_CUB_sys_ConditionFieldType_id = _CUB_sys_ConditionFieldType._CUB_sys_ConditionFieldType_id INNER JOIN  ");
            strSql.Append("                      _CUB_sys_ConditionField_Name ON   ");
            strSql.Append("                      _CUB_sys_ConditionField._CUB_sys_ConditionField_id = _CUB_sys_ConditionField_Name.fk_CUB_sys_ConditionField_id                        ");
            strSql.Append("WHERE     (_CUB_sys_ConditionField_Name.fk_CUB_Languages_id = @language) ");
            // In LIKE, the underscore matches any single character, so this pattern matches any
            // TypeName that starts with 'Category' and has at least one more character. Unlike
            // GetFields, there is no status filter here.
            strSql.Append("			AND _CUB_sys_ConditionFieldType.TypeName like ('Category_%') ");
            DataSet ds = DB.GetDataset(strSql.ToString(),new SqlParameter("@language", language_id));
            return ((ds == null || ds.Tables.Count <= 0) ? null : ds.Tables[0]);
        }

        public static DataTable GetNewsletterField(int language_id)
        {
            // The value column strips 'Newsletter_' from TypeName, then removes 'Receive', 'Open'
            // and 'Sum' wherever they occur. For example, 'Newsletter_OpenDate' becomes 'Date',
            // which yields a value such as "20|9|Date|".
            string strSql = @"
            SELECT     _CUB_sys_ConditionField_Name.name, _CUB_sys_ConditionField._CUB_sys_ConditionField_id, 
                                  _CUB_sys_ConditionFieldType._CUB_sys_ConditionFieldType_id, _CUB_sys_ConditionFieldType.TypeName, 
                                  (  
            						convert(nvarchar(20),_CUB_sys_ConditionField._CUB_sys_ConditionField_id) + '|' +  
            						convert(nvarchar(20),_CUB_sys_ConditionFieldType._CUB_sys_ConditionFieldType_id)+ '|' +   
            						replace(replace(replace(replace(_CUB_sys_ConditionFieldType.TypeName,'Newsletter_',''), 'Receive',''),'Open',''),'Sum','') + '|' + 
            						ISNULL(_CUB_sys_ConditionField.tableName_DropdownValue,'') 
                                  ) as value 
            FROM         _CUB_sys_ConditionField INNER JOIN 
                                  _CUB_sys_ConditionFieldType ON 
                                  _CUB_sys_ConditionField.fk_CUB_sys_ConditionFieldType_id = _CUB_sys_ConditionFieldType._CUB_sys_ConditionFieldType_id INNER JOIN 
                                  _CUB_sys_ConditionField_Name ON 
                                  _CUB_sys_ConditionField._CUB_sys_ConditionField_id = _CUB_sys_ConditionField_Name.fk_CUB_sys_ConditionField_id 
            WHERE     (_CUB_sys_ConditionField_Name.fk_CUB_Languages_id = @language) 
            			AND _CUB_sys_ConditionFieldType.TypeName like ('Newsletter_%') ";

            // As with GetCategoriesField, the LIKE pattern treats '_' as a single-character
            // wildcard, and rows are not filtered by status. Row order is not fixed, because the
            // query has no ORDER BY.
            DataSet ds = DB.GetDataset(strSql, new SqlParameter("@language", language_id));
            return ((ds == null || ds.Tables.Count <= 0) ? null : ds.Tables[0]);
        }

        /// <summary>
        /// Get OutBox That Send Newsletter Templates Created At DefinationID
        /// </summary>
        public static DataTable GetNewsletterOutbox(int languageId, int defaultLanguageId, int selDefinitionID)
        {
            // The query first collects the distinct templates in the definition's active, visible
            // detail rows of selectionfield_type 3. For each template it then takes the ancestor
            // with obj_class_id 22 that dbo.GetParentObjects returns, and DISTINCT merges
            // templates that share an outbox. The name is property field 0 in the requested
            // language, falling back to the default language when that value is NULL.
            string strSql = @"
            SELECT id, ISNULL((Select ltrim(rtrim(value)) from OBJ_Prop_Value 
            where obj_id = OUTBOX.id and obj_prop_field_id = 0 and language_id = @language_id), 
            (Select ltrim(rtrim(value)) from OBJ_Prop_Value 
            where obj_id = OUTBOX.id and obj_prop_field_id = 0 and language_id = @defaultLanguage)) as name 
            FROM 
            (Select distinct (select obj_Id from dbo.GetParentObjects(0, TEMPLATE.fk_newsletterTemplate_id) where obj_class_id = 22) id 
            From 
            (select distinct fk_newsletterTemplate_id from NL_SELECTION_DEFINITION_DETAIL 
            where selectionfield_type = 3 and fk_nl_selection_definition_id = @selection_definition_id and	status = 1 and hide = 0) TEMPLATE) OUTBOX 
            ORDER BY name ";

            // @language_id and @defaultLanguage are separate parameters, so the ISNULL fallback
            // works even when both ids are equal.
            DataSet ds = DB.GetDataset(strSql, new SqlParameter("@language_id", languageId), 
                new SqlParameter("@defaultLanguage", defaultLanguageId), 
                new SqlParameter("@selection_definition_id", selDefinitionID));

            return ((ds == null || ds.Tables.Count <= 0) ? null : ds.Tables[0]);
        }

        /// <summary>
        /// Get Newsletter Template under the outbox at the definationID
        /// </summary>
        public static DataTable GetNewsletterTemplate(int newsletterOutbox_id, int languageId, int defaultLanguageId, int selDefinitionID)
        {
            // The query picks one child of the outbox: the obj_class_id 2 child with relation type
            // below 2 and the lowest position. It then lists that child's obj_class_id 23 children
            // that also appear as templates in the definition's active, visible detail rows of
            // selectionfield_type 3. A blank (0, '') row is added and sorts first, and names use
            // the same language fallback as GetNewsletterOutbox.
            string strSql = @"
            select OBJ.obj_id as id, ISNULL((select ltrim(rtrim(value)) 
            		from OBJ_Prop_Value 
            		where obj_id = OBJ.obj_id and obj_prop_field_id = 0 and language_id = @language_id),
            		(Select ltrim(rtrim(value)) 
            		from OBJ_Prop_Value 
            		where obj_id = OBJ.obj_id and obj_prop_field_id = 0 and language_id = @defaultLanguage)
            		) as name 
            from OBJ_RELATIONS inner join OBJ on OBJ.obj_id =  OBJ_RELATIONS.child_obj_id 
            where parent_obj_id = ( 
            					select top 1 obj.obj_id 
            					from obj INNER JOIN obj_relations ON  obj.obj_id = obj_relations.child_obj_id and obj.obj_class_id = 2 
            					where obj_relations.parent_obj_id = @newsletterOutbox_id AND obj_relations.type < 2 
            					Order by obj_relations.position 
            					) and OBJ.obj_class_id = 23 
                                and OBJ.obj_id in (select fk_newsletterTemplate_id from NL_SELECTION_DEFINITION_DETAIL 
                                                    where fk_nl_selection_definition_id = @selection_definition_id and status = 1 and hide = 0 and selectionfield_type = 3 ) 
            Union Select 0 as id, '' as name 
            Order by name ";

            // An outbox id with no matching child makes the subquery yield NULL, so parent_obj_id
            // matches nothing and only the blank row is returned.
            DataSet ds = DB.GetDataset(strSql,
                                       new SqlParameter("@newsletterOutbox_id", newsletterOutbox_id),
                                        new SqlParameter("@language_id", languageId),
                                       new SqlParameter("@defaultLanguage", defaultLanguageId),
                                       new SqlParameter("@selection_definition_id", selDefinitionID));
            return ((ds == null || ds.Tables.Count <= 0) ? null : ds.Tables[0]);
        }

        /// <summary>
        /// Get Newsletters Created By TemplateID
        /// </summary>
        public static DataTable GetNewsletter(int newsletterTemplate_id, int language_id)
        {
            // Finds class 23 objects whose ReferenceTemplateID property equals the template id and
            // that have at least one NL_DELIVERY row. Each name is prefixed with the latest
            // delivery time, formatted as dd.mm.yyyy from style 104 plus hh:mi cut from style 13,
            // then a space. A blank (0, '') row is added, and since there is no ORDER BY, row
            // order is not fixed.
            string strSql = @"
            select distinct OBJ.obj_id as id, 
            isnull((select convert(nvarchar(30),MAX(created),104) + ' ' + LTRIM(LEFT(RIGHT(CONVERT(NVARCHAR(26),MAX(created),13),12),5)) + ' ' FROM [dbo].[NL_DELIVERY] WHERE [NL_DELIVERY].newsletter_id=OBJ.obj_id),'') + objname as name 
            from OBJ inner join OBJ_PROP_VALUE on OBJ.obj_id =  OBJ_PROP_VALUE.obj_id 
            where OBJ_PROP_VALUE.obj_prop_field_id = (select obj_prop_field_id from OBJ_PROP_FIELD where LOWER(propertyname) = 'referencetemplateid') 
            and OBJ.obj_class_id = 23 
            and (select dbo.getPropertyByName(OBJ.obj_id,'ReferenceTemplateID',@language_id))= @newsletterTemplate_id 
            and OBJ.obj_id IN (select distinct newsletter_id from NL_DELIVERY) 
            Union Select 0 as id, '' as name ";

            // The template id is compared with the value that dbo.getPropertyByName returns, so a
            // language without that property value excludes the newsletter.
            DataSet ds = DB.GetDataset(strSql,
                                        new SqlParameter("@newsletterTemplate_id", newsletterTemplate_id),
                                        new SqlParameter("@language_id", language_id));

            return ((ds == null || ds.Tables.Count <= 0) ? null : ds.Tables[0]);
        }

        /// <summary>
        /// Get Newsletter's  Links
        /// </summary>
        public static DataTable GetLink(int newsletter_id, int language_id)
        {
            // Builds one row per delivered link of the newsletter in the given language, leaving
            // out obj_type 23. The CASE turns known obj_type codes into caption keys; for example,
            // 103 or 13 gives 'Unsubscribe', while 150 gives 'obj_type 150'. NL_DELIVERY.Titel is
            // then appended. Here id is converted to nvarchar, so the blank UNION row uses '0'.
            string strSql = @"
            select distinct convert(nvarchar(20),[fk_obj_id]) as id, 
            (case   
                when obj_type = 109 then 'Disclaimer'  
                when obj_type = 19 then 'Disclaimer' 
                when obj_type = 108 then 'Password'  
                when obj_type = 18 then 'Password' 
                when obj_type = 104 then 'Categories'  
                when obj_type = 14 then 'Categories'  
                when obj_type = 103 then 'Unsubscribe'  
                when obj_type = 13 then 'Unsubscribe'  
                when obj_type = 102 then 'Forward' 
                when obj_type = 12 then 'Forward' 
                when obj_type = 101 then 'Address'	 
                when obj_type > 100 then 'obj_type ' + convert(nvarchar(10),obj_type) 
                else '' 
            end ) +  
            isnull(NL_DELIVERY.Titel, '') as name 
            from NL_DELIVERY left join OBJ 
            ON NL_DELIVERY.fk_obj_id = OBJ.obj_id 
            where newsletter_id = @newsletter_id and obj_type <> 23 and NL_DELIVERY.fk_language_id = @language_id 
            Union Select '0' as id, '' as name 
            Order by name ";

            // When the query fails, returnTable stays an empty DataTable with no columns, so the
            // loop below does nothing and the caller gets an empty table rather than null.
            DataSet ds = DB.GetDataset(strSql,
                                        new SqlParameter("@newsletter_id", newsletter_id),
                                        new SqlParameter("@language_id", language_id));
            DataTable returnTable = new DataTable();
            if (ds != null && ds.Tables.Count > 0)
                returnTable = ds.Tables[0];

            // Get Newsletter link button/text captions if default language doesn't match UI language
            if (newsletter_id != 0)
            {
                // The newsletter's FormID property selects the profile field 'profile_{FormID}'.
                // Inside it, the container 'nl_common' and its child 'nl_common_B_{FormID}' hold
                // one field per caption key built by the SQL.
                Renmenex.ContentUpdate.Obj objNewsletter = new Renmenex.ContentUpdate.Obj();
                objNewsletter.Load(newsletter_id);
                string formId = objNewsletter.Properties["FormID"].Value;
                Field fldProfile = new Field();
                fldProfile.LoadByName(string.Format("profile_{0}", formId));
                Container conCommon = fldProfile.Containers["nl_common"];
                if (conCommon != null)
                {
                    Container conProfile = conCommon.Containers[string.Format("nl_common_B_{0}", formId)];
                    if (conProfile != null)
                    {
                        // LanguageCode is set on both the container and each field before Value is
                        // read, so the caption comes back in the requested language.
                        conProfile.LanguageCode = language_id;
                        foreach (DataRow dr in returnTable.Rows)
                        {
                            // The blank UNION row has an empty name and is skipped. Other names
                            // are used directly as field keys, including any appended Titel.
                            if (dr["name"].ToString().Length > 0)
                            {
                                Field fldProfileField = conProfile.Fields[dr["name"].ToString()];
                                fldProfileField.LanguageCode = language_id;

                                // A caption replaces the SQL name only when it is non-blank;
                                // otherwise the key stays as the display text. The row is changed
                                // in place in returnTable.
                                if (fldProfileField.Value.Trim().Length > 0)
                                    dr["name"] = fldProfileField.Value;
                            }
                        }
                    }
                }
            }

            return returnTable;
        }

        public static DataTable GetAllDefinitionLinks(int newsletter_id, int language_id)
        {
            // Works like GetLink, but across every newsletter linked to this one through
            // non-hidden NL_OBJ_SelectionDefinition rows. It keeps only the link objects listed
            // there and returns newsletter_id as well, so each row can be relabelled from its own
            // newsletter's profile. The blank UNION row has newsletter_id 0.
            string strSql = @"
            select distinct fk_obj_id as id, 
            (case   
                when obj_type = 109 then 'Disclaimer'  
                when obj_type = 19 then 'Disclaimer' 
                when obj_type = 108 then 'Password'  
                when obj_type = 18 then 'Password' 
                when obj_type = 104 then 'Categories'  
                when obj_type = 14 then 'Categories'  
                when obj_type = 103 then 'Unsubscribe' 
                when obj_type = 13 then 'Unsubscribe' 
                when obj_type = 102 then 'Forward' 
                when obj_type = 12 then 'Forward' 
                when obj_type = 101 then 'Address' 
                when obj_type > 100 then 'obj_type ' + convert(nvarchar(10),obj_type) 
                else '' 
            end ) + 
            isnull(NL_DELIVERY.Titel, '') as name, newsletter_id 
            from NL_DELIVERY left join OBJ 
            ON NL_DELIVERY.fk_obj_id = OBJ.obj_id 
            where obj_type <> 23 and NL_DELIVERY.fk_language_id = @language_id 
            and newsletter_id in (Select fk_newsletter_id from NL_OBJ_SelectionDefinition where hide = 0 and fk_obj_id_Newsletter = @newsletter_id) 
            and (fk_obj_id in (Select fk_obj_link_id from NL_OBJ_SelectionDefinition where hide = 0 and fk_obj_id_Newsletter = @newsletter_id)) 
            Union Select 0 as id, '' as name, 0 as newsletter_id 
            Order by name ";

            DataSet ds = DB.GetDataset(strSql,
                                        new SqlParameter("@newsletter_id", newsletter_id),
                                        new SqlParameter("@language_id", language_id));
            DataTable returnTable = new DataTable();
            if (ds != null && ds.Tables.Count > 0)
                returnTable = ds.Tables[0];

            // Get Newsletter link button/text captions if default language doesn't match UI language
            DataRow[] rs =returnTable.Select("id >= 0", "newsletter_id");
            // The tracking id starts at 0, so the first named row with a non-zero newsletter_id
            // triggers a load. The Obj and Field instances are reused for every newsletter, and
            // each Load or LoadByName call replaces what they held before.
            int tmp_newsletter_id = 0;
            Renmenex.ContentUpdate.Obj objNewsletter = new Renmenex.ContentUpdate.Obj();
            string  formId = string.Empty ;
            Field fldProfile = new Field();
            Container conCommon = new Container();
            foreach (DataRow dr in rs)
            {
                if (dr["name"].ToString().Length > 0)
                {
                    // This branch runs only when the newsletter changes. Rows of the same
                    // newsletter reuse formId and conCommon from the last load, which saves one
                    // Obj and Field load per row.
                    if (tmp_newsletter_id != int.Parse(dr["newsletter_id"].ToString()))
                    {
                        tmp_newsletter_id = int.Parse(dr["newsletter_id"].ToString());
                        objNewsletter.Load(tmp_newsletter_id);
                        formId = objNewsletter.Properties["FormID"].Value;
                        fldProfile.LoadByName(string.Format("profile_{0}", formId));
                        conCommon = fldProfile.Containers["nl_common"];
                    }
                    if (conCommon != null)
                    {
                        // The child container name is rebuilt for each row from the formId that is
                        // current at the time, so it always matches the profile that was loaded
                        // last.
                        Container conProfile = conCommon.Containers[string.Format("nl_common_B_{0}", formId)];
                        if (conProfile != null)
                        {
                            conProfile.LanguageCode = language_id;
                            Field fldProfileField = conProfile.Fields[dr["name"].ToString()];
                            fldProfileField.LanguageCode = language_id;
                            // Empty captions leave the SQL-built name unchanged. The DataRow
                            // objects in rs belong to returnTable, so every change shows up in the
                            // table that is returned.
                            if (fldProfileField.Value.Trim().Length > 0)
                                dr["name"] = fldProfileField.Value;
                        }
                    }
                }
            }

            return returnTable;
        }
        #endregion
    }
}
