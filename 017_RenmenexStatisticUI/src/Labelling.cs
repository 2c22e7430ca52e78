/*
 * Looks up translated UI label strings for one language in STAT_Base_Label and caches them in the
 * web session, with static helpers that add or update labels and register languages. An instance
 * takes the current session when it is built, or one given through SetSession. On the first
 * getString call in a session it loads every label for its language and stores the dictionary
 * under "statlabels"; later calls reuse that dictionary. A missing key comes back wrapped in
 * square brackets, and any failure returns an empty string.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Microsoft.ApplicationBlocks.Data;
using System.Data.SqlClient;
using System.Data;
using Renmenex.ContentUpdate;
using System.Web.SessionState;

using System.Web;

namespace Renmenex.StatisticUI
{
    public class Labelling
    {
        private const String LABEL_TABLE = "STAT_Base_Label";

        /// <summary>
        /// Language id that LoadLabels filters rows by; only the constructors set it.
        /// </summary>
        private int LanguageCode;
        /// <summary>
        /// Instance copy of the session dictionary, filled by the first getString call that finds
        /// "statlabels" already in the session.
        /// </summary>
        private Dictionary<string, string> labels;

        /// <summary>
        /// Session that holds the cached dictionary; while it is null, getString throws inside its
        /// try and returns "".
        /// </summary>
        private HttpSessionState _SessionLabel = null;

        /// <summary>
        /// Uses the language id from Identity.UILanguageId.
        /// </summary>
        public Labelling()
            : this(Identity.UILanguageId)
        {
        }

        public Labelling(int language)
        {
            LanguageCode = language;
            // HttpContext.Current must be non-null here; the session is only taken when one
            // exists.
            if (HttpContext.Current.Session != null && _SessionLabel == null)
            {
                _SessionLabel = HttpContext.Current.Session;
            }
        }

        /// <summary>
        /// Replaces whatever session the constructor took from the current context.
        /// </summary>
        public void SetSession(HttpSessionState session)
        {
            _SessionLabel = session;
        }

        /// <summary>
        /// Inserts one label row, throwing if a row with the same module key, key and language
        /// already exists; null strings are stored as empty strings.
        /// </summary>
        public static void addLabel(String modulkey, String key, String val, int language)
        {
            DataSet ds = SqlHelper.ExecuteDataset(DB.Connection, CommandType.Text, "select count(*) from "
                            + LABEL_TABLE
                            + " where Label_ModulKey=@modulkey"
                            + " and label_key=@key"
                            + " and fk__cub_languages_id = @language",
                            new SqlParameter("@modulkey", (object)modulkey ?? String.Empty),
                            new SqlParameter("@key", (object)key ?? String.Empty),
                            new SqlParameter("@language", language));

            // The count comes back as a single cell, and any value above zero means a duplicate.
            if (Convert.ToInt32(ds.Tables[0].Rows[0][0].ToString()) > 0)
                throw ExistingLabelException();

            StringBuilder sb = new StringBuilder();
            // The id and the language are written into the SQL text itself, and the id comes from
            // getLabelId, so a key already stored under another language reuses that id.
            sb.AppendFormat("insert into {0} (label_id, Label_ModulKey, label_key, label_value, fk__CUB_LANGUAGES_ID) "
                            + "VALUES ({1}, @modulkey, @key, @val, {2})"
                            , LABEL_TABLE, getLabelId(modulkey, key), language);
            SqlHelper.ExecuteNonQuery(DB.Connection, CommandType.Text, sb.ToString(),
                            new SqlParameter("@modulkey", (object)modulkey ?? String.Empty),
                            new SqlParameter("@key", (object)key ?? String.Empty),
                            new SqlParameter("@val", (object)val ?? String.Empty));
        }

        public static void addLanguage(int id, String language, Boolean active)
        {
            SqlParameter[] p = new SqlParameter[3];
            p[0] = new SqlParameter("@language_id",id);
            p[1] = new SqlParameter("@bezeichnung",language);
            
            // If active is true, @active carries 1; otherwise it is created with type BigInt and
            // no value assigned.
            if(active)
                p[2] = new SqlParameter("@active",1);
            else
                p[2] = new SqlParameter("@active", SqlDbType.BigInt);

            DB.Execute("CU_AddLanguage",p);
        }

        /// <summary>
        /// The dictionary uses OrdinalIgnoreCase, so "total" finds "Total"; an absent key such as
        /// "Sum" returns "[Sum]".
        /// </summary>
        public String getString(String key)
        {
            try
            {

                // The session slot is shared by every Labelling on this session, so the first
                // caller's language decides what is cached.
                if (_SessionLabel["statlabels"] == null)
                {
                    Dictionary<string, string> tmp_labels = LoadLabels();
                    _SessionLabel["statlabels"] = tmp_labels;

                    if (tmp_labels.ContainsKey(key))
                    {
                        return tmp_labels[key];
                    }
                    else
                    {
                        return "[" + key + "]";
                    }

                }
                else
                {
                    // After this, the instance keeps using its own reference and stops reading the
                    // session slot.
                    if (labels == null)
                    {
                        Dictionary<string, string> tmp_labels = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                        tmp_labels = (Dictionary<string, string>)_SessionLabel["statlabels"];
                        labels = tmp_labels;
                    }
                    if (labels.ContainsKey(key))
                    {
                        return labels[key];
                    }
                    else
                    {
                        return "[" + key + "]";
                    }
                }
            }
            catch (Exception)
            {
                // This also covers the case of no session, so callers get "" rather than the
                // bracketed key.
                return "";
            }
            
        }
        /// <summary>
        /// Builds a case-insensitive map of label_key to label_value for LanguageCode.
        /// Dictionary.Add throws ArgumentException on a repeated key, and that is swallowed, so the
        /// first row read wins; "Title" and "title" count as the same key.
        /// </summary>
        private Dictionary<string, string> LoadLabels()
        {
            Dictionary<string, string> labels = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            SqlDataReader reader;
            StringBuilder sb = new StringBuilder();

            sb.Append("select label_key, label_value from ").Append(LABEL_TABLE);
            sb.Append(" where fk__cub_languages_id=").Append(LanguageCode);

            reader = SqlHelper.ExecuteReader(DB.Connection, CommandType.Text, sb.ToString());

            while (reader.Read())
            {               
       
                try
                {
                    // A database NULL arrives as DBNull, whose ToString gives an empty string.
                    labels.Add(reader["label_key"] == null ? "" : reader["label_key"].ToString(), reader["label_value"] == null ? "" : reader["label_value"].ToString());
                }
                catch (ArgumentException )
                {
                    //labels not added if duplicate key
                }
                catch (Exception e)
                {
                    throw e;
                }
            }
            reader.Close();

            return labels;
        }

        public static DataSet getLanguages()
        {
            // Returns the name and language_id of every LANGUAGE row.
            return DB.GetDataset("select name, language_id from LANGUAGE");
        }

        /// <summary>
        /// Updates every row with this key in the given language, whatever its module key; if no
        /// row matches, nothing is inserted.
        /// </summary>
        public static void saveLabel(int languageID, String bezeichnung, String val)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendFormat("Update {0} Set label_value=@val where {1}={2} and label_key=@key ", LABEL_TABLE, "fk__cub_languages_id", languageID) ;
            SqlHelper.ExecuteNonQuery(DB.Connection, CommandType.Text, sb.ToString(),
                            new SqlParameter("@val", (object)val ?? String.Empty),
                            new SqlParameter("@key", (object)bezeichnung ?? String.Empty));
        }

        private static Exception ExistingLabelException()
        {
            return new Exception("Eine Beschriftung mit dieser Bezeichnung existiert bereits.");
        }

        /// <summary>
        /// Turns the listed accented letters and double quotes into HTML entities, for example
        /// "Grün" becomes "Gr&amp;uuml;n".
        /// </summary>
        private String replaceSpecialCharacters(String input)
        {
            String temp = input.Replace("ä", "&auml;");
            temp = temp.Replace("ö", "&ouml;");
            temp = temp.Replace("ü", "&uuml;");
            temp = temp.Replace("Ä", "&Auml;");
            temp = temp.Replace("Ö", "&Ouml;");
            temp = temp.Replace("Ü", "&Uuml;");
            temp = temp.Replace("\"", "&quot;");
            temp = temp.Replace("â", "&acirc;");
            temp = temp.Replace("ã", "&atilde;");
            temp = temp.Replace("è", "&egrave;");
            temp = temp.Replace("é", "&eacute;");
            temp = temp.Replace("ê", "&ecirc;");
            temp = temp.Replace("ù", "&ugrave;");
            temp = temp.Replace("ú", "&uacute;");
            temp = temp.Replace("û", "&ucirc;");
            return temp;
        }

        /// <summary>
        /// The WHERE clause filters on label_key alone, so every row with that key gets the same
        /// id.
        /// </summary>
        private static int getLabelId(String module_key, String label_key)
        {
            int no = -1;

            StringBuilder sql = new StringBuilder();
            // The outer MAX is the key's existing id; if the key is absent, the inner query gives
            // the table maximum plus one, or 1 for an empty table. Example: absent key with table
            // max 41 gives 42.
            sql.Append(" SELECT ISNULL(MAX(Label_Id), (SELECT ISNULL(MAX(Label_Id)+1,1) FROM ").Append(LABEL_TABLE).Append(" )) label_id ");
            sql.Append(" FROM ").Append(LABEL_TABLE).Append(" WHERE 1=1");
            sql.Append(" AND Label_Key=@label_key");

            SqlDataReader reader = SqlHelper.ExecuteReader(DB.Connection, CommandType.Text, sql.ToString(),
                            new SqlParameter("@label_key", (object)label_key ?? String.Empty));

            try
            {
                reader.Read();
                // The cast needs Label_Id to be a SQL int.
                no = (int) reader["Label_Id"];

            }
            catch (Exception e)
            {
                throw e;
            }
            finally
            {
                // Runs whether or not the read and cast succeed, so the reader is always closed.
                reader.Close();
            }

            return no;
        }

    }
}
