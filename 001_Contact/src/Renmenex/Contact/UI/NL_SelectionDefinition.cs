/*
 * Reads and writes newsletter selection definitions in SQL Server, and generates JavaScript lookup
 * tables for a browser-side selection editor. Each static method opens its own command through DB
 * or SqlHelper with the shared connection string, so no state is kept between calls. On the write
 * path, saveFromJson first hides every stored row of one newsletter and definition. Each
 * "##"-separated base64 JSON row is then decoded by base64Decode, parsed by cleanUp and turned
 * into one UPDATE or INSERT by ConvertToSQL, and updateSummary runs last. On the read path,
 * loadJson returns stored rows as JSON text, and getJSLabels returns label, field, function,
 * category, object and link name maps in one script.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.ContentUpdate;
using Renmenex.ContentUpdate.UI;
using Renmenex.ContentUpdate.UI.EditorControls;
using Renmenex.Labelling;
using System.Text;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace Renmenex.Contact.UI
{
    public class NL_SelectionDefinition
    {
        /// <summary>
        /// Returns one row with the status and the name in the requested language. ISNULL falls
        /// back to the name stored for UtilCommon.GetDefaultLanguage() when no name exists in that
        /// language, so the name is null only when neither row exists. An unknown definition_id
        /// yields an empty table.
        /// </summary>
        public static DataSet LoadDefinition(int definition_id, int cub_language_id)
        {
            string sql = @"
            select status, 
            Isnull((select definition_name 
            from NL_SELECTION_DEFINITION_NAME 
            where fk_nl_selection_definition_id = @nl_selection_definition_id and fk_CUB_Language_id = @fk_CUB_Language_id), 
            (select definition_name 
            from NL_SELECTION_DEFINITION_NAME 
            where fk_nl_selection_definition_id = @nl_selection_definition_id and fk_CUB_Language_id = @defaultLanguage)) definition_name 
            from NL_SELECTION_DEFINITION 
            where nl_selection_definition_id = @nl_selection_definition_id ";

            // The parameters are bound by name, so their order in the array does not need to match
            // their order in the SQL text.
            SqlParameter[] param = new SqlParameter[3];
            SqlParameter p = new SqlParameter("@defaultLanguage", SqlDbType.Int);
            p.Value = UtilCommon.GetDefaultLanguage();
            param[0] = p;
            p = new SqlParameter("@fk_CUB_Language_id", SqlDbType.Int);
            p.Value = cub_language_id;
            param[1] = p;
            p = new SqlParameter("@nl_selection_definition_id", SqlDbType.Int);
            p.Value = definition_id;
            param[2] = p;

            return DB.GetDataset(sql, param);
        }

        /// <summary>
        /// Removal is left entirely to the stored procedure; this method only binds the id.
        /// </summary>
        public static void DeleteDefinition(int definition_id)
        {
            SqlParameter[] param = new SqlParameter[1];
            SqlParameter p = new SqlParameter("@nl_selection_definition_id", SqlDbType.Int);
            p.Value = definition_id;
            param[0] = p;

            DB.ExecuteNonQuery("exec udsp_NL_DeleteDefinition @nl_selection_definition_id", param);
        }

        /// <summary>
        /// The name parameter is typed NVarChar with a length of 50. Values are passed to the
        /// procedure positionally in the order written in the exec text.
        /// </summary>
        public static void UpdateDefinition(int definitionID, string name, bool status, int language_id)
        {
            SqlParameter[] param = new SqlParameter[4];
            SqlParameter p = new SqlParameter("@definition_name", SqlDbType.NVarChar, 50);
            p.Value = name;
            param[0] = p;
            p = new SqlParameter("@fk_cub_language_id", SqlDbType.Int);
            p.Value = language_id;
            param[1] = p;
            p = new SqlParameter("@status", SqlDbType.Bit);
            p.Value = status;
            param[2] = p;
            p = new SqlParameter("@nl_selection_definition_id", SqlDbType.Int);
            p.Value = definitionID;
            param[3] = p;
            DB.ExecuteNonQuery("exec udsp_NL_UpdateDefinition @definition_name,@fk_cub_language_id,@status, @nl_selection_definition_id", param);
        }

        /// <summary>
        /// The procedure's scalar result is converted through Utility.ToInt32 with 0 as the
        /// fallback argument, and that converted value is returned as the new definition id.
        /// </summary>
        public static int InsertDefinition(string name, bool status, int language_id, int defaultLanguage)
        {
            SqlParameter[] param = new SqlParameter[4];
            SqlParameter p = new SqlParameter("@definition_name", SqlDbType.NVarChar, 50);
            p.Value = name;
            param[0] = p;
            p = new SqlParameter("@fk_cub_language_id", SqlDbType.Int);
            p.Value = language_id;
            param[1] = p;
            p = new SqlParameter("@status", SqlDbType.Bit);
            p.Value = status;
            param[2] = p;
            p = new SqlParameter("@defaultLanguage", SqlDbType.Int);
            p.Value = defaultLanguage;
            param[3] = p;
            return Utility.ToInt32(DB.ExecuteScalar("exec udsp_NL_InsertDefinition @definition_name,@fk_cub_language_id,@status,@defaultLanguage", param), 0).Value;
        }

        /// <summary>
        /// Links or unlinks one address selection field for a definition, depending on status.
        /// </summary>
        public static void SaveDefinitionDetailByAddress(int sel_def_id, int sel_field_id, bool status)
        {
            SqlParameter[] param = new SqlParameter[3];
            SqlParameter p = new SqlParameter("@nl_selection_definition_id", SqlDbType.Int);
            p.Value = sel_def_id;
            param[0] = p;
            p = new SqlParameter("@nl_selectionfield_id", SqlDbType.Int);
            p.Value = sel_field_id;
            param[1] = p;
            p = new SqlParameter("@status", SqlDbType.Bit);
            p.Value = status;
            param[2] = p;

            DB.ExecuteNonQuery(@"Exec udsp_NL_SaveSelectionDefinitionDetailByAddressField @nl_selection_definition_id, 
                                    @nl_selectionfield_id, @status", param);
        }

        /// <summary>
        /// The exec text passes the topic id before the category id. This is the reverse of the
        /// method's argument order, so callers must keep cat_id and cat_top_id distinct.
        /// </summary>
        public static void SaveDefinitionDetailByCategories(int sel_def_id, int cat_id, int cat_top_id, bool status)
        {
            SqlParameter[] param = new SqlParameter[4];
            SqlParameter p = new SqlParameter("@nl_selection_definition_id", SqlDbType.Int);
            p.Value = sel_def_id;
            param[0] = p;
            p = new SqlParameter("@categories_topics_id", SqlDbType.Int);
            p.Value = cat_top_id;
            param[1] = p; 
            p = new SqlParameter("@categories_id", SqlDbType.Int);
            p.Value = cat_id;
            param[2] = p;
            p = new SqlParameter("@status", SqlDbType.Bit);
            p.Value = status;
            param[3] = p;

            DB.ExecuteNonQuery(@"Exec udsp_NL_SaveSelectionDefinitionDetailByCategoryField @nl_selection_definition_id, 
                                    @categories_topics_id, @categories_id, @status", param);
        }

        /// <summary>
        /// Links or unlinks one newsletter template for a definition, depending on status.
        /// </summary>
        public static void SaveDefinitionDetailByNewsletter(int sel_def_id, int newsletter_id, bool status)
        {
            SqlParameter[] param = new SqlParameter[3];
            SqlParameter p = new SqlParameter("@nl_selection_definition_id", SqlDbType.Int);
            p.Value = sel_def_id;
            param[0] = p;
            p = new SqlParameter("@newsletterTemplate_id", SqlDbType.Int);
            p.Value = newsletter_id;
            param[1] = p;
            p = new SqlParameter("@status", SqlDbType.Bit);
            p.Value = status;
            param[2] = p;

            DB.ExecuteNonQuery(@"Exec udsp_NL_SaveSelectionDefinitionDetailByNewsletter @nl_selection_definition_id, 
                                    @newsletterTemplate_id, @status", param);
        }

        /// <summary>
        /// Returns false when the procedure yields null or DBNull, and true only when the scalar
        /// converts to an int greater than 0, for example 3 gives true and 0 gives false.
        /// </summary>
        public static bool CheckSectionDefinitionUsedInTemplate(int selDefinitionID)
        {
            bool ret = false;

            SqlParameter[] parameters = new SqlParameter[1];
            parameters[0] = new SqlParameter("@nl_selection_definition_id", selDefinitionID);

            object r = SqlHelper.ExecuteScalar(Renmenex.ContentUpdate.Utility.ConnString, System.Data.CommandType.StoredProcedure, "udsp_CheckSelectionDefinitionUsedInTemplate", parameters);
            if (r != null && !Convert.IsDBNull(r))
            {
                ret = Convert.ToInt32(r) > 0;
            }

            return ret;
        }

        /// <summary>
        /// Joins the first column of every row with ",\r\n" to build a JSON-array body without
        /// brackets. An empty result set gives "".
        /// </summary>
        public static string loadJson(int newsletter_id)
        {
            StringBuilder strJson = new StringBuilder();

            SqlParameter[] sqlParam = new SqlParameter[1];
            sqlParam[0] = new SqlParameter("@newsletter_id", newsletter_id);

            SqlDataReader dr = SqlHelper.ExecuteReader(Renmenex.ContentUpdate.Utility.ConnString, System.Data.CommandType.StoredProcedure, "udsp_NL_Get_Json_DefinitionSelection", sqlParam);
            while (dr.Read())
            {
                strJson.Append(dr[0].ToString() + ",\r\n");
            }
            dr.Close();
            
            // TrimEnd removes any trailing run of the characters ',', '\r' and '\n', not just the
            // one exact separator. For example "{a},\r\n{b},\r\n" becomes "{a},\r\n{b}".
            return strJson.ToString().TrimEnd(",\r\n".ToCharArray());
        }

        /// <summary>
        /// Saves the editor's rows for one newsletter and definition. Each "##"-separated chunk is
        /// base64 UTF-8 JSON for one row, and empty chunks are dropped by the split.
        /// </summary>
        public static void saveFromJson(int newsletter_id, string definition_id, string strJson)
        {
            // Hiding every existing row first means that rows missing from strJson stay hidden.
            // Each UPDATE from ConvertToSQL sets Hide = 0 again for the rows that are sent.
            hideAll(newsletter_id, definition_id);
            string[] separators = { "##" };
            string[] json_rows = strJson.Split(separators, StringSplitOptions.RemoveEmptyEntries);
            // Only the first exception is kept, so later rows still run after a failure and
            // updateSummary still executes. That first exception is thrown only after both have
            // finished.
            Exception failed = null;
            foreach (string j in json_rows)
            {
                try
                {
                    string Sql = ConvertToSQL(base64Decode(j));
                    // ConvertToSQL returns "" for a new row whose condition field or function is
                    // "null", and such rows are skipped.
                    if (Sql != "")
                    {
                        SqlHelper.ExecuteNonQuery(Renmenex.ContentUpdate.Utility.ConnString, System.Data.CommandType.Text, Sql);
                    }
                }catch(Exception ex){ if (failed == null) failed = ex; }
            }
            updateSummary(newsletter_id, definition_id);
            if (failed != null) throw failed;
        }

        /// <summary>
        /// Records selection history for one delivery of a newsletter through a stored procedure,
        /// with no parameters other than the two ids.
        /// </summary>
        public static int makeSelectionHistory(int newsletter_id, int delivery_id)
        {
            int ret = 0;
            SqlHelper.ExecuteNonQuery(Renmenex.ContentUpdate.Utility.ConnString, System.Data.CommandType.StoredProcedure, "udsp_NL_Make_Selection_History",
                new SqlParameter("@fk_NL_Delivery_id", delivery_id),
                new SqlParameter("@fk_obj_id_Newsletter", newsletter_id));
            return ret;
        }

        /// <summary>
        /// Refreshes the stored selection summary for the newsletter and definition. Any error is
        /// discarded, so a summary failure never replaces the row error that saveFromJson may
        /// rethrow.
        /// </summary>
        private static void updateSummary(int newsletter_id, string definition_id)
        {
            string sql = @"exec udsp_Save_Obj_SelectionSummary @obj_id_Newsletter, @nl_selection_definition_id";
            try
            {
                SqlHelper.ExecuteNonQuery(Renmenex.ContentUpdate.Utility.ConnString, System.Data.CommandType.Text, sql,
                new SqlParameter("@obj_id_Newsletter", newsletter_id),
                new SqlParameter("@nl_selection_definition_id", definition_id));
            }
            catch { }
        }

        /// <summary>
        /// Marks all rows of this definition and newsletter as hidden. Errors are discarded, and in
        /// that case rows left out of the save would stay visible.
        /// </summary>
        private static void hideAll(int newsletter_id, string definition_id)
        {
            SqlParameter[] parameter = new SqlParameter[2];

            parameter[0] = new SqlParameter("@newsletter_id", newsletter_id);
            parameter[1] = new SqlParameter("@def_id", definition_id);

            string sql = @"UPDATE nl_OBJ_SelectionDefinition SET Hide = 1
								WHERE fk_nl_selection_definition_id= @def_id
									AND fk_obj_id_Newsletter = @newsletter_id";
            try
            {
                SqlHelper.ExecuteNonQuery(Renmenex.ContentUpdate.Utility.ConnString, System.Data.CommandType.Text, sql, parameter);
            }catch{}
        }

        /// <summary>
        /// Returns "" for null or empty input. Otherwise it decodes base64 to bytes and then UTF-8
        /// to text. Malformed base64 makes Convert.FromBase64String throw a FormatException, which
        /// saveFromJson records as a row failure.
        /// </summary>
        public static string base64Decode(string data)
        {
            string result = "";
            if (data != null)
            {
                if (!string.IsNullOrEmpty(data))
                {
                    System.Text.UTF8Encoding encoder = null;
                    System.Text.Decoder utf8Decode = null;
                    encoder = new System.Text.UTF8Encoding();
                    utf8Decode = encoder.GetDecoder();
                    byte[] todecode_byte = Convert.FromBase64String(data);
                    // The character count is measured first, so the char array is sized exactly
                    // for the decoded text.
                    int charCount = utf8Decode.GetCharCount(todecode_byte, 0, todecode_byte.Length);
                    char[] decoded_char = new char[charCount];
                    utf8Decode.GetChars(todecode_byte, 0, todecode_byte.Length, decoded_char, 0);
                    result = new String(decoded_char);
                }
            }
            return result;
        }
        
        public static string decodeUnicodeChars(string str)
        {
            string tempstr = str;
            // A throwaway instance is created only because doUnicodeUnescape is an instance method
            // and is needed as the MatchEvaluator.
            NL_SelectionDefinition definition = new NL_SelectionDefinition();
            MatchEvaluator eval = new MatchEvaluator(definition.doUnicodeUnescape);
            Regex regx = new Regex(@"\\u[0-9a-f]{4,5}");
            tempstr = regx.Replace(tempstr, eval);
            tempstr = String.Format("{0}", tempstr);
            return tempstr;
        }
        
        public string doUnicodeUnescape(Match m)
        {
            int dec = int.Parse(m.Value.Replace(@"\u", ""), System.Globalization.NumberStyles.AllowHexSpecifier);
            return ((char)dec).ToString();
        }

        // private functions
        private static string ConvertToSQL(string json)
        {
            // Builds one SQL statement for one JSON row. Text containing "status":"new" produces
            // an INSERT, and any other row produces an UPDATE keyed by
            // nl_OBJ_SelectionDefinition_id. Keys are looked up lowercased because cleanUp
            // lowercases them, and a key that is absent from the JSON throws KeyNotFoundException.
            string sql = "";
            bool allowUpdateLinkStruc = true;
            // check if a new selection
            if (json.IndexOf("\"status\":\"new\"") > 0)
            {
                allowUpdateLinkStruc = false;
            }
            // Parsing happens after the status check, which looks at the raw JSON text rather than
            // at the parsed value.
            Dictionary<string, string> ht = cleanUp(json);
            if (allowUpdateLinkStruc)
            {
                // Placeholders {0} to {19} are filled in the order of the arguments below.
                // Changing a column in the template requires the matching argument position to
                // change too.
                string FORMAT_INSERT_STATMENT = @"UPDATE nl_OBJ_SelectionDefinition SET 
								ConditionInPanel = {0}, 
								ConditionOutPanel = {1}, 
								fk_categories_id = {2}, 
								fk_categories_topics_id = {3}, 
								fk_CUB_sys_ConditionField_id = {4}, 
								fk_CUB_sys_ConditionFunction_id = {5}, 
								fk_nl_selection_definition_id = {6}, 
								fk_obj_id_Newsletter = {7}, 
								fk_obj_id_NewsletterOutbox = {8}, 
								fk_obj_id_NewsletterTemplate = {9}, 
								Hide = 0, 
								Panel_Id = {10}, 
								Panel_Id_Parent = {11}, 
								Position_Id = {12}, 
								searchValue_number = {13}, 
								searchValue_Text = {14}, 
								searchValue_Date = {15},
								Selectionfield_type = {16},
								fk_newsletter_id = {17},
								fk_obj_link_id = {18}

								WHERE nl_OBJ_SelectionDefinition_id = {19}
								";
                // A date that is empty or "null" becomes SQL null. Any other date goes into
                // CONVERT style 104 (dd.mm.yyyy) with single quotes doubled, so "01.02.2024"
                // becomes CONVERT(DATETIME, N'01.02.2024', 104).
                string dtVal = "null";
                if (ht["searchValue_Date".ToLower()]!= "" && ht["searchValue_Date".ToLower()] != "null")
                    dtVal = "CONVERT(DATETIME, N'" + ht["searchValue_Date".ToLower()].Replace("'", "''") + "', 104)";
                // Every numeric column passes through sqlNumber, which throws on anything other
                // than a number or null. The text column is wrapped as N'...' with single quotes
                // doubled, so O'Neil becomes N'O''Neil'.
                sql = String.Format(FORMAT_INSERT_STATMENT,
                /* col00*/        sqlNumber(ht["ConditionInPanel".ToLower()]),
                /* col01*/        sqlNumber(ht["ConditionOutPanel".ToLower()]),
                /* col02*/        sqlNumber(ht["fk_categories_id".ToLower()]),
                /* col03*/        sqlNumber(ht["fk_categories_topics_id".ToLower()]),
                /* col04*/        sqlNumber(ht["fk_CUB_sys_ConditionField_id".ToLower()]),
                /* col05*/        sqlNumber(ht["fk_CUB_sys_ConditionFunction_id".ToLower()]),
                /* col06*/        sqlNumber(ht["fk_NL_SELECTION_DEFINITION_id".ToLower()]),
                /* col07*/        sqlNumber(ht["fk_obj_id_Newsletter".ToLower()]),
                /* col08*/        sqlNumber(ht["fk_obj_id_NewsletterOutbox".ToLower()]),
                /* col09*/        sqlNumber(ht["fk_obj_id_NewsletterTemplate".ToLower()]),
                /* col10*/        sqlNumber(ht["Panel_Id".ToLower()]),
                /* col11*/        sqlNumber(ht["Panel_Id_Parent".ToLower()]),
                /* col12*/        sqlNumber(ht["Position_Id".ToLower()]),
                /* col13*/        sqlNumber(ht["searchValue_number".ToLower()]),
                /* col14*/        string.Format("N'{0}'", ht["searchValue_Text".ToLower()].Replace("'", "''")),
                /* col15*/        dtVal,
                /* col16*/        sqlNumber(ht["Selectionfield_type".ToLower()]),
                /* col17*/        sqlNumber(ht["fk_newsletter_id".ToLower()]),
                /* col18*/        sqlNumber(ht["fk_obj_link_id".ToLower()].Replace("profile","-")),
                /* col19*/        sqlNumber(ht["nl_OBJ_SelectionDefinition_id".ToLower()])
                            );
            }
            else
            {
                // The INSERT lists Selectionfield_type before searchValue_Date, so the arguments
                // below place the type at col16 and the date at col17, in reverse of the UPDATE
                // order.
                string FORMAT_INSERT_STATMENT = @"INSERT INTO nl_OBJ_SelectionDefinition (
					fk_obj_id_Newsletter,
					fk_NL_SELECTION_DEFINITION_id,
					Position_Id,
					Hide,
					ConditionInPanel,
					ConditionOutPanel,
					fk_categories_id,
					fk_categories_topics_id,
					fk_CUB_sys_ConditionField_id,
					fk_CUB_sys_ConditionFunction_id,
					fk_obj_id_NewsletterOutbox,
					fk_obj_id_NewsletterTemplate,
					Panel_Id ,
					Panel_Id_Parent,
					searchValue_number ,
					searchValue_Text,
					Selectionfield_type,
					searchValue_Date,
					fk_newsletter_id,
					fk_obj_link_id
				)
				VALUES(
					{0}, {1}, {2} , {3}, {4}, {5} , {6}, {7}, {8} , {9}, {10}, {11} , {12}, {13}, {14}, {15}, {16}, {17}, {18}, {19} )
				";
                string dtVal = "null";
                if (ht["searchValue_Date".ToLower()] != "" && ht["searchValue_Date".ToLower()] != "null")
                    dtVal = "CONVERT(DATETIME, N'" + ht["searchValue_Date".ToLower()].Replace("'", "''") + "', 104)";
                // don't save blank values
                if (ht["fk_CUB_sys_ConditionField_id".ToLower()] != "null" && ht["fk_CUB_sys_ConditionFunction_id".ToLower()] != "null")
                {
                    sql = String.Format(FORMAT_INSERT_STATMENT,
                    /* col00*/        sqlNumber(ht["fk_obj_id_Newsletter".ToLower()]),
                    /* col01*/        sqlNumber(ht["fk_NL_SELECTION_DEFINITION_id".ToLower()]),
                    /* col02*/        sqlNumber(ht["Position_Id".ToLower()]),
                    /* col03*/        sqlNumber(ht["Hide".ToLower()]),
                    /* col04*/        sqlNumber(ht["ConditionInPanel".ToLower()]),
                    /* col05*/        sqlNumber(ht["ConditionOutPanel".ToLower()]),
                    /* col06*/        sqlNumber(ht["fk_categories_id".ToLower()]),
                    /* col07*/        sqlNumber(ht["fk_categories_topics_id".ToLower()]),
                    /* col08*/        sqlNumber(ht["fk_CUB_sys_ConditionField_id".ToLower()]),
                    /* col09*/        sqlNumber(ht["fk_CUB_sys_ConditionFunction_id".ToLower()]),
                    /* col10*/        sqlNumber(ht["fk_obj_id_NewsletterOutbox".ToLower()]),
                    /* col11*/        sqlNumber(ht["fk_obj_id_NewsletterTemplate".ToLower()]),
                    /* col12*/        sqlNumber(ht["Panel_Id".ToLower()]),
                    /* col13*/        sqlNumber(ht["Panel_Id_Parent".ToLower()]),
                    /* col14*/        sqlNumber(ht["searchValue_number".ToLower()]),
                    /* col15*/        string.Format("N'{0}'", ht["searchValue_Text".ToLower()].Replace("'", "''")),
                    /* col16*/        sqlNumber(ht["Selectionfield_type".ToLower()]),
                    /* col17*/        dtVal,
                    /* col18*/        sqlNumber(ht["fk_newsletter_id".ToLower()]),
                    /* col19*/        sqlNumber(ht["fk_obj_link_id".ToLower()].Replace("profile", "-"))
                                );
                }
                else
                {
                    return "";
                }
            }
            return sql;
        }

        /// <summary>
        /// Accepts "null" in any case, or a decimal with an optional sign, optionally surrounded by
        /// whitespace, and returns it trimmed. " -12.5 " gives "-12.5" and ".5" is accepted. Null
        /// input, "" and "abc" throw FormatException.
        /// </summary>
        private static string sqlNumber(string value)
        {
            if (value == null || !Regex.IsMatch(value, @"^\s*(null|[-+]?([0-9]+(\.[0-9]*)?|\.[0-9]+))\s*$", RegexOptions.IgnoreCase))
            {
                throw new FormatException("Invalid numeric value in selection definition.");
            }
            return value.Trim();
        }

        /// <summary>
        /// Parses a flat JSON object into a dictionary of lowercased keys and raw string values
        /// without a JSON library. All braces are removed first, which also removes any braces
        /// inside values. A quoted value is kept with its backslash escapes intact, and an unquoted
        /// value runs to the next comma. When a key repeats, the first value wins.
        /// </summary>
        private static Dictionary<string, string> cleanUp(string str)
        {
            Dictionary<string, string> ht = new Dictionary<string, string>();
            str = str.Replace("{", "");
            str = str.Replace("}", "");
            MatchCollection posts = Regex.Matches(str, @"""([^""]*)""\s*:\s*(?:""((?:[^""\\]|\\.)*)""|([^,]*))");
            string field;
            string val;
            foreach (Match attr in posts)
            {
                field = attr.Groups[1].Value.ToLower().Trim();
                val = attr.Groups[2].Success ? attr.Groups[2].Value : attr.Groups[3].Value;
                if (!ht.ContainsKey(field))
                {
                    ht.Add(field, val);
                }
            }
            if (ht.ContainsKey("searchValue_Text".ToLower()))
            {
                ht["searchValue_Text".ToLower()] = decodeUnicodeChars(ht["searchValue_Text".ToLower()]);
            }
            return ht;
        }

        /// <summary>
        /// Asks the procedure for the contact total. Any exception, including an
        /// InvalidCastException when the scalar is DBNull or not an int, yields 0, as does a null
        /// result.
        /// </summary>
        public static int getNumberOfRecipient(int obj_id, int nl_selection_definition_id, int language_id, int RoleId)
        {
            int result = 0;

            SqlParameter[] parameter = new SqlParameter[4];

            parameter[0] = new SqlParameter("@Obj_id", obj_id);
            parameter[1] = new SqlParameter("@nl_selection_definition_id", nl_selection_definition_id);
            parameter[2] = new SqlParameter("@language_id", language_id);
            parameter[3] = new SqlParameter("@RoleId", RoleId);

            try
            {
                object val = SqlHelper.ExecuteScalar(Renmenex.ContentUpdate.Utility.ConnString, CommandType.StoredProcedure, "udsp_NL_GetTotalContacts", parameter);
                if (val != null) result = (int)val;
            }
            catch { }

            return result;
        }

        /// <summary>
        /// Builds one JavaScript block: the defLabels object in the user's interface language, then
        /// the function, field, category, object and link maps. All but the objName map are loaded
        /// for fk_language_id.
        /// </summary>
        public static string getJSLabels(int newsletter_id, int fk_language_id)
        {
            int interfaceLanguage = 0;
            interfaceLanguage = Identity.UILanguageId;
            Renmenex.Labelling.Labelling Labels = new Renmenex.Labelling.Labelling(interfaceLanguage);
            StringBuilder strLabels = new StringBuilder();

            strLabels.Append("var defLabels = {\r\n");
            strLabels.AppendFormat("orLabel:                \"{0}\",\r\n", Labels.getString("OrLabel"));
            strLabels.AppendFormat("andLabel:               \"{0}\",\r\n", Labels.getString("AndLabel"));
            strLabels.AppendFormat("relationOutter:         \"{0}\",\r\n", Labels.getString("RelationOutterLabel"));
            strLabels.AppendFormat("relationInnner:         \"{0}\",\r\n", Labels.getString("RelationInnerLabel"));
            strLabels.AppendFormat("selectionGroup:         \"{0}\",\r\n", Labels.getString("SelectionsGroupLabel"));
            strLabels.AppendFormat("newSelectionLong:       \"{0}\",\r\n", Labels.getString("NewSelectionLabel"));
            strLabels.AppendFormat("newSubGroupLong:        \"{0}\",\r\n", Labels.getString("NewSubGroupLabel"));
            strLabels.AppendFormat("newGroupLong:           \"{0}\",\r\n", Labels.getString("NewGroupLabel"));
            // The confirm text has its "{0}" placeholder removed, together with a following space
            // where present, so the message reads without an item name.
            strLabels.AppendFormat("confirmDelete:\t\t\t \"{0}\",\r\n", Labels.getString("ConfirmDeleteItemLabel").Replace("{0} ", "").Replace("{0}", ""));
            strLabels.AppendFormat("addressLabel:\t\t\t \"{0}\",\r\n", Labels.getString("AddressLabel"));
            strLabels.AppendFormat("categoryLabel:\t\t\t \"{0}\",\r\n", Labels.getString("CategoryLabel"));
            strLabels.AppendFormat("newsletterLabel:\t\t \"{0}\"", Labels.getString("NewsletterLabel"));
            strLabels.Append("\r\n} // end of defLabels\r\n\r\n");

            strLabels.Append(getFunctionName(fk_language_id));
            strLabels.Append(getFieldName(fk_language_id));
            strLabels.Append(getCategoryTopicName(fk_language_id));
            strLabels.Append(getObjName());
            strLabels.Append(getLinkName(newsletter_id,fk_language_id));

            return strLabels.ToString();
        }

        /// <summary>
        /// Emits "var functionName = {" with one "id: \"name\"," line per function in the given
        /// language. The final Replace removes the trailing comma before the closing brace, so
        /// "\t1: \"X\",\r\n};" becomes "\t1: \"X\"};". With no rows, the object stays empty.
        /// </summary>
        private static string getFunctionName(int fk_language_id)
        {
            StringBuilder script = new StringBuilder();
            SqlParameter[] parameter = new SqlParameter[1];
            parameter[0] = new SqlParameter("@fk_language_id", fk_language_id);

            string sql = @"SELECT fk_CUB_sys_ConditionFunction_id AS FuncID,
								FunctionName AS FuncName

								FROM _CUB_sys_ConditionFunction_Name
									WHERE fk_CUB_Languages_id = @fk_language_id
									ORDER BY fk_CUB_sys_ConditionFunction_id ";

            SqlDataReader dr = SqlHelper.ExecuteReader(Renmenex.ContentUpdate.Utility.ConnString, CommandType.Text, sql, parameter);
            script.AppendLine("var functionName = {");
            while (dr.Read())
            {
                script.AppendFormat("\t{0}: \"{1}\",\r\n", dr[0], dr[1]);
            }
            dr.Close();
            script.AppendLine("};\r\n// end of functionName");
            return script.ToString().Replace(",\r\n}","}");
        }

        /// <summary>
        /// Builds the fieldName map of condition field ids to names in the given language, with the
        /// same trailing-comma trim as getFunctionName.
        /// </summary>
        private static string getFieldName(int fk_language_id)
        {
            StringBuilder script = new StringBuilder();
            SqlParameter[] parameter = new SqlParameter[1];
            parameter[0] = new SqlParameter("@fk_language_id", fk_language_id);

            string sql = @"SELECT fk_CUB_sys_ConditionField_id, name
										 FROM _CUB_sys_ConditionField_Name
										WHERE fk_CUB_Languages_id = @fk_language_id
										ORDER BY fk_CUB_sys_ConditionField_id";

            SqlDataReader dr = SqlHelper.ExecuteReader(Renmenex.ContentUpdate.Utility.ConnString, CommandType.Text, sql, parameter);
            script.AppendLine("\r\n\r\nvar fieldName = {");
            while (dr.Read())
            {
                script.AppendFormat("\t{0}: \"{1}\",\r\n",dr[0], dr[1]);
            }
            dr.Close();
            script.AppendLine("};\r\n// end of fieldName");
            return script.ToString().Replace(",\r\n}","}");
        }

        /// <summary>
        /// Makes two maps from a single read. myCategoryName maps each category-topic id to its
        /// topic name. myDimensionName maps each category id to its category name once, and the cat
        /// list prevents duplicates because one category spans several rows. Both joined tables are
        /// filtered to the same language.
        /// </summary>
        private static string getCategoryTopicName(int fk_language_id)
        {
            StringBuilder script = new StringBuilder();
            StringBuilder script2 = new StringBuilder();
               SqlParameter[] parameter = new SqlParameter[1];
            parameter[0] = new SqlParameter("@fk_language_id", fk_language_id);

            string sql = @"SELECT  NL_CATEGORIES_TOPICS.categories_topics_id cattop_id,
							NL_CATEGORIES.categories_id cat_id, NL_TOPICS.topics_id top_id,
							NL_CATEGORIES.categories category , NL_TOPICS.topics topic
	
							FROM    NL_CATEGORIES_TOPICS
									INNER JOIN NL_TOPICS ON NL_CATEGORIES_TOPICS.fk_topics_id = NL_TOPICS.topics_id
									INNER JOIN NL_CATEGORIES ON NL_CATEGORIES_TOPICS.fk_categories_id = NL_CATEGORIES.categories_id
							WHERE   NL_CATEGORIES.fk_language_id = @fk_language_id
									AND dbo.NL_TOPICS.fk_language_id = @fk_language_id
							ORDER BY NL_CATEGORIES.categories_id, NL_TOPICS.topics_id";

            SqlDataReader dr = SqlHelper.ExecuteReader(Renmenex.ContentUpdate.Utility.ConnString, CommandType.Text, sql, parameter);
            script.AppendLine("\r\n\r\nvar myCategoryName = {");
            script2.AppendLine("\r\n\r\nvar myDimensionName = {");
            List<string> cat = new List<string>();
            while (dr.Read())
            {
                script.AppendFormat("\t{0}: \"{1}\",\r\n", dr["cattop_id"], System.Web.HttpUtility.JavaScriptStringEncode(dr["topic"].ToString()));
                if (!cat.Contains(dr["cat_id"].ToString()))
                {
                    script2.AppendFormat("\t{0}: \"{1}\",\r\n", dr["cat_id"], System.Web.HttpUtility.JavaScriptStringEncode(dr["category"].ToString()));
                    cat.Add(dr["cat_id"].ToString());
                }
            }
            dr.Close();
            script.AppendLine("};\r\n// end of myCategoryName");
            script2.AppendLine("};\r\n// end of myDimensionName");
            // Each map is trimmed separately before the two are joined, so each closing brace
            // loses its own trailing comma.
            return script.ToString().Replace(",\r\n}", "}") + script2.ToString().Replace(",\r\n}", "}");
        }

        /// <summary>
        /// Maps object ids of classes 22 and 23 to display names. For class 23, the name is
        /// prefixed with the latest NL_DELIVERY created time, formatted as the style 104 date plus
        /// "hh:mi" cut from style 13. When there is no delivery, the prefix is empty.
        /// </summary>
        private static string getObjName()
        {
            StringBuilder script2 = new StringBuilder();
            string sql = @"SELECT OBJ.obj_id, (case obj_class_id when 23 then isnull((select convert(nvarchar(30),MAX(created),104) + ' ' + LTRIM(LEFT(RIGHT(CONVERT(NVARCHAR(26),MAX(created),13),12),5)) + ' ' FROM [dbo].[NL_DELIVERY] WHERE [NL_DELIVERY].newsletter_id=OBJ_PROP_VALUE.obj_id),'') + objname else objname end) as value, language_id 
                            FROM OBJ inner join OBJ_PROP_VALUE on OBJ.obj_id =  OBJ_PROP_VALUE.obj_id
							WHERE obj_prop_field_id = 0
							AND  obj_class_id IN (22, 23)
                            ORDER BY obj_id";

            SqlDataReader dr = SqlHelper.ExecuteReader(Renmenex.ContentUpdate.Utility.ConnString, CommandType.Text, sql);

            script2.AppendLine("\r\n\r\nvar objName = {");
            while (dr.Read())
            {
                script2.AppendFormat("\t\t{0}: \"{1}\",\r\n", dr["obj_id"], System.Web.HttpUtility.JavaScriptStringEncode(dr["value"].ToString()));
            }
            dr.Close();
            script2.AppendLine("};\r\n// end of objName");
            return script2.ToString().Replace(",\r\n}", "}");
        }

        /// <summary>
        /// Maps link ids from Condition.GetAllDefinitionLinks to names, skipping rows whose id is
        /// blank. A "-" in an id becomes "L_&lt;newsletter_id&gt;_", so id "-12" with newsletter_id
        /// 7 gives the key L_7_12.
        /// </summary>
        private static string getLinkName(int newsletter_id, int language_id)
        {
            StringBuilder script = new StringBuilder();
            DataTable dt = Condition.GetAllDefinitionLinks(newsletter_id, language_id);
            script.AppendLine("\r\n\r\nvar linkObjName = {");
            foreach (DataRow dr in dt.Rows)
            {
                if (dr["id"].ToString().Trim() != "")
                {
                    script.AppendFormat("\t\t{0}: \"{1}\",\r\n", dr["id"].ToString().Replace("-","L_"+dr["newsletter_id"].ToString()+"_"), System.Web.HttpUtility.JavaScriptStringEncode(dr["name"].ToString()));
                }
            }
            script.AppendLine("};\r\n// end of linkObjName");
            return script.ToString().Replace(",\r\n}", "}");
        }


    }
}
